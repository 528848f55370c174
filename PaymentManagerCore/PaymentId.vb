''' <summary>
''' PaymentId class used to automatically assign a paymentID for every new payment
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class PaymentId

    ''' <summary>
    ''' mId to hold current paymentId value
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly mId As Integer

    ''' <summary>
    ''' shared variable to keep track of next available PaymentId value
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared mNextId As Integer = 0

    ''' <summary>
    ''' Creates a new instance of PaymentId class and assigns the next available PaymentId
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        SyncLock GetType(PaymentId)
            mId = Math.Max(System.Threading.Interlocked.Increment(mNextId), mNextId - 1)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Resets the value of the next available Id
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Shared Sub ResetValue(ByVal value As Integer)
        mNextId = value
    End Sub

    ''' <summary>
    ''' public read only property use to access current paymentId value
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
