' Stores routes as an IPOSRoute list for the contract, while showing XmlSerializer a concrete
' List(Of POSRoute) through POSRoutes.
Imports System.Collections.Generic
Imports PaymentManagerContracts

Public Class POSRouteCollection
    Implements IPOSRoutes

    <System.Xml.Serialization.XmlIgnore> _
    Private Property mPOSRouteCollection As List(Of IPOSRoute) Implements IPOSRoutes.POSRouteCollection


    Public Property POSRoutes As List(Of POSRoute)
        Get
            Return GetPOSRouteCollection()
        End Get
        Set(value As List(Of POSRoute))
            SetPOSRouteCollection(value)
        End Set
    End Property

    ''' <summary>
    ''' Builds a fresh copy on every read, so adding to the returned list leaves the collection
    ''' unchanged; an item that is not a POSRoute makes DirectCast throw.
    ''' </summary>
    Private Function GetPOSRouteCollection() As List(Of POSRoute)
        Dim temp As New List(Of POSRoute)()
        For Each route As IPOSRoute In Me.mPOSRouteCollection
            temp.Add(DirectCast(route, POSRoute))
        Next
        Return temp
    End Function

    ''' <summary>
    ''' Replaces the whole stored list with the given routes; passing Nothing makes the loop throw.
    ''' </summary>
    Private Sub SetPOSRouteCollection(value As List(Of POSRoute))
        Me.mPOSRouteCollection = New List(Of IPOSRoute)()
        For Each route As IPOSRoute In value
            Me.mPOSRouteCollection.Add(route)
        Next
    End Sub

    Public Sub New()
        Me.mPOSRouteCollection = New List(Of IPOSRoute)()
    End Sub
End Class
