Option Explicit On

Imports System.ServiceProcess
Imports PaymentManagerCore
Imports System.ServiceModel
Imports PaymentManagerAPI


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class PaymentManagerService
    Inherits System.ServiceProcess.ServiceBase

    Private mProcessor As Processor
    Private mServiceApi As ClientService
    Private mServiceHost As ServiceHost

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    'UserService overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' More than one NT Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object. For example,
        '
        '   ServicesToRun = New System.ServiceProcess.ServiceBase () {New Service1, New MySecondUserService}
        '
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New PaymentManagerService}

        ' This blocks until every service in the array has stopped.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.ServiceName = "Service1"
    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)

        'Add code here to start your service. Processor.Start() starts a separate thread that does most of the actual processing.
        mProcessor = New Processor
        ' The handler is attached before Start, so a Shutdown raised while the processor is
        ' starting is still caught.
        AddHandler mProcessor.Shutdown, AddressOf ShutdownEventHandler
        mProcessor.Start()

        ' WCF Service for other processes to use
        mServiceApi = New ClientService
        ' The host serves this one instance to every caller, so it gets the processor's UI
        ' client before the host opens.
        mServiceApi.UserInterfaceManager = mProcessor.UIClient

        ' The address must match the one in the .config files. Because the installer runs the
        ' service as LocalSystem, it can listen on this HTTP port.
        mServiceHost = New ServiceHost(mServiceApi, New Uri("http://localhost:29001/PaymentManagerAPI/")) 'Must be the same as was used in the .config files

        ' Enable metadata publishing so that service reference dialogs can import the PMAPI description
        Dim smb = New System.ServiceModel.Description.ServiceMetadataBehavior
        ' Metadata is served at the base address, since no separate metadata URL is set.
        smb.HttpGetEnabled = True
        mServiceHost.Description.Behaviors.Add(smb)

        Try
            mServiceHost.Open()
        Catch ex As Exception
            ' OnStop is not called after a failed start, so the processor started above stops here.
            mProcessor.Stop(True)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' The host closes first, so no new requests reach the processor while it stops.
    ''' </summary>
    Protected Overrides Sub OnStop()

        ' Add code here to perform any tear-down necessary to stop your service.
        If mServiceHost IsNot Nothing Then
            mServiceHost.Close()
        End If

        ' Both fields may be Nothing if OnStart failed partway. OnStop can also run twice,
        ' once from a stop request and once from Shutdown.
        If mProcessor IsNot Nothing Then
            ' Stop the processor. If the next statement is replaced by "mProcessor.Stop()" then Stop will raise its own Shutdown event, get the 
            ' event handler above to call Me.OnStop() and this subroutine will be re-entered.
            mProcessor.Stop(True)
        End If

    End Sub

    ''' <summary>
    ''' A Shutdown raised by the processor stops the service as a stop request does, so the
    ''' service manager is told and OnStop tears down the web service and the processor.
    ''' </summary>
    Private Sub ShutdownEventHandler()
        Me.Stop()
    End Sub

End Class
