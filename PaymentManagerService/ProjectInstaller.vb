' Installer hooks that stop the Windows service before it is installed or uninstalled, then start
' it once installation is committed. Both before-hooks find the service by ServiceInstaller1's
' name and act only if it exists.
Option Explicit On

Imports System.ServiceProcess
Imports System.ComponentModel
Imports System.Configuration.Install

Public Class ProjectInstaller

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Sub OnBeforeInstall(ByVal savedState As IDictionary)
        MyBase.OnBeforeInstall(savedState)

        Dim serviceController As ServiceController = ServiceController.GetServices().Where(Function(s) s.ServiceName = ServiceInstaller1.ServiceName).FirstOrDefault()
        ' Only a service that is neither Stopped nor StopPending is asked to stop. WaitForStatus
        ' has no timeout here, so it blocks until the service reports Stopped. One already in
        ' StopPending is not waited for.
        If serviceController IsNot Nothing AndAlso serviceController.Status <> ServiceControllerStatus.Stopped AndAlso serviceController.Status <> ServiceControllerStatus.StopPending Then
            serviceController.Stop()
            serviceController.WaitForStatus(ServiceControllerStatus.Stopped)
        End If
    End Sub

    Protected Overrides Sub OnBeforeUninstall(ByVal savedState As IDictionary)
        MyBase.OnBeforeUninstall(savedState)

        Dim serviceController As ServiceController = ServiceController.GetServices().Where(Function(s) s.ServiceName = ServiceInstaller1.ServiceName).FirstOrDefault()
        If serviceController IsNot Nothing AndAlso serviceController.Status <> ServiceControllerStatus.Stopped AndAlso serviceController.Status <> ServiceControllerStatus.StopPending Then
            serviceController.Stop()
            serviceController.WaitForStatus(ServiceControllerStatus.Stopped)
        End If
    End Sub

    ''' <summary>
    ''' This runs after the whole install has been committed, so the service is registered before
    ''' the start request.
    ''' </summary>
    Protected Overrides Sub OnCommitted(ByVal savedState As IDictionary)
        MyBase.OnCommitted(savedState)

        ' Start only sends the request and returns without waiting for Running. Using disposes the
        ' controller afterwards.
        Using serviceController As New ServiceController(ServiceInstaller1.ServiceName)
            serviceController.Start()
        End Using
    End Sub
End Class
