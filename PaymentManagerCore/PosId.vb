''' <summary>
''' PosId class used to automatically assign a posID for every new pos
''' </summary>
''' <remarks></remarks>
Public Class PosId

    ''' <summary>
    ''' mId to hold current posId value
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly mId As Integer

    ''' <summary>
    ''' mNextId shared variable to keep track of next available posId
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared mNextId As Integer = 0

    ''' <summary>
    ''' Creates a new instance of PosId class that assigns the next available posId
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        SyncLock GetType(PosId)
            mId = Math.Max(System.Threading.Interlocked.Increment(mNextId), mNextId - 1)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Resets the value of the next available ID
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Shared Sub ResetValue(ByVal value As Integer)
        mNextId = value
    End Sub

    ''' <summary>
    ''' public readonly property to access current PosId Id
    ''' </summary>
    ''' <value>Integer</value>
    ''' <returns>Integer</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Id() As Integer
        Get
            Return mId
        End Get
    End Property
End Class
