Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports PaymentManagerCore
Imports PaymentManagerAPI

''' <summary>
''' Runs the service's Processor and ClientService as its OnStart joins them, in an application
''' domain of their own whose configuration file is the service's (Mono reads the configuration
''' of the domain, not of a file set later).
''' </summary>
Public Class ServiceRunner
    Inherits MarshalByRefObject

    Private mProcessor As Processor
    Private mApi As ClientService
    Private mHost As ServiceModel.ServiceHost

    Public Property ShutdownRaised As Boolean

    Public Sub Start(host As Boolean)
        mProcessor = New Processor
        AddHandler mProcessor.Shutdown, Sub()
                                            ShutdownRaised = True
                                            mProcessor.Stop(True)
                                        End Sub
        mProcessor.Start()
        mApi = New ClientService
        mApi.UserInterfaceManager = mProcessor.UIClient
        If host Then
            mHost = New ServiceModel.ServiceHost(mApi, New Uri("http://localhost:29001/PaymentManagerAPI/"))
            mHost.Open()
        End If
        Thread.Sleep(500)
    End Sub

    Public Function Api(operation As String, ParamArray args() As Object) As Object
        Return CallByName(mApi, operation, CallType.Method, args)
    End Function

    Public Sub [Stop]()
        If mHost IsNot Nothing Then mHost.Close()
        mProcessor.Stop(True)
    End Sub

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function
End Class

''' <summary>
''' The service in a domain of its own, with the shipped configuration or a changed copy of it.
''' </summary>
Public NotInheritable Class ServiceDomain
    Implements IDisposable

    Public Shared ReadOnly TextFolder As String = "/tmp/PaymentManager/Text/"
    Public Shared ReadOnly TempFile As String = Path.Combine(Path.GetTempPath(), "PaymentManager.temp")
    Public Shared ReadOnly ConfigFile As String = Path.Combine(Path.GetTempPath(), "PaymentManagerTests.config")

    Private mDomain As AppDomain
    Private mHosted As Boolean
    Public ReadOnly Runner As ServiceRunner

    Public Sub New(Optional edit As Func(Of String, String) = Nothing, Optional keepPayments As Boolean = False, Optional host As Boolean = False)
        If Not keepPayments Then File.Delete(TempFile)
        Directory.CreateDirectory(TextFolder)
        For Each f In Directory.GetFiles(TextFolder) : File.Delete(f) : Next
        Dim config = ServiceConfig()
        If edit IsNot Nothing Then config = edit(config)
        mDomain = CreateDomain(config)
        Runner = CType(mDomain.CreateInstanceAndUnwrap(GetType(ServiceRunner).Assembly.FullName, GetType(ServiceRunner).FullName), ServiceRunner)
        Runner.Start(host)
        mHosted = host
    End Sub

    Friend Shared ReadOnly Folder As String = Path.GetDirectoryName(GetType(ServiceDomain).Assembly.Location)

    ''' <summary>The shipped configuration (the service's App.config).</summary>
    Friend Shared Function ServiceConfig() As String
        Return File.ReadAllText(Path.Combine(Folder, "service.config"))
    End Function

    ''' <summary>
    ''' A domain with the given configuration. The service's Main makes its exe the entry assembly
    ''' that LogManager reads; outside mono-service its ServiceBase.Run returns without starting
    ''' anything.
    ''' </summary>
    Friend Shared Function CreateDomain(config As String) As AppDomain
        File.WriteAllText(ConfigFile, config)
        Dim setup As New AppDomainSetup()
        setup.ApplicationBase = Folder
        setup.ConfigurationFile = ConfigFile
        Dim domain = AppDomain.CreateDomain("PaymentManagerService", Nothing, setup)
        domain.ExecuteAssembly(Path.Combine(Folder, "PaymentManagerService.exe"))
        Return domain
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Runner.Stop()
        Catch
        End Try
        ' Mono aborts when a domain that hosted the WCF API is unloaded; a stopped one stays.
        If Not mHosted Then AppDomain.Unload(mDomain)
    End Sub
End Class

''' <summary>
''' Plays a device over loopback: a till or terminal that sends one line from its own address, or
''' a PED / terminal listening on port 25000 that acknowledges every block and keeps what arrives.
''' </summary>
Public NotInheritable Class Device
    Implements IDisposable

    Private mListener As TcpListener
    Private mReceived As New StringBuilder()
    Public Property Reply As String
    ''' <summary>A till's port takes no ACK: a one-byte read is a disconnection to it.</summary>
    Public Property Acknowledge As Boolean = True

    Public Sub New(ipAddress As String, Optional port As Integer = 25000)
        mListener = New TcpListener(Net.IPAddress.Parse(ipAddress), port)
        mListener.Start()
        Dim t As New Thread(AddressOf Listen)
        t.IsBackground = True
        t.Start()
    End Sub

    Private Sub Listen()
        Try
            Do
                Dim client = mListener.AcceptTcpClient()
                Dim t As New Thread(Sub() Serve(client))
                t.IsBackground = True
                t.Start()
            Loop
        Catch
        End Try
    End Sub

    Private Sub Serve(client As TcpClient)
        Dim buffer(4095) As Byte
        Try
            Using client
                Dim stream = client.GetStream()
                Do
                    Dim length = stream.Read(buffer, 0, buffer.Length)
                    If length = 0 Then Exit Do
                    SyncLock mReceived
                        mReceived.Append(Encoding.Default.GetString(buffer, 0, length).Replace(ChrW(0), ""))
                    End SyncLock
                    ' The ACK and the reply go out in one write, as one read on the other side.
                    Dim data = Encoding.Default.GetBytes(If(Acknowledge, ChrW(6), "") & Reply)
                    If data.Length > 0 Then stream.Write(data, 0, data.Length)
                Loop
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>What has arrived, once it holds the expected text or the time is up.</summary>
    Public Function WaitFor(text As String, Optional seconds As Integer = 20) As String
        Dim until = Date.Now.AddSeconds(seconds)
        Do
            SyncLock mReceived
                If mReceived.ToString().Contains(text) OrElse Date.Now > until Then Return mReceived.ToString()
            End SyncLock
            Thread.Sleep(100)
        Loop
    End Function

    ''' <summary>Sends one message from the given address to the entry point and returns the reply.</summary>
    Public Shared Function Send(fromAddress As String, message As String, Optional timeout As Integer = 20000) As String
        Return Converse(fromAddress, timeout, message)(0)
    End Function

    ''' <summary>Sends each message on one connection and returns each reply ("" when none came in time).</summary>
    Public Shared Function Converse(fromAddress As String, timeout As Integer, ParamArray messages() As String) As String()
        Dim replies As New List(Of String)
        Using socket As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            socket.Bind(New IPEndPoint(IPAddress.Parse(fromAddress), 0))
            socket.Connect(New IPEndPoint(IPAddress.Loopback, 29100))
            socket.ReceiveTimeout = timeout
            For Each message In messages
                socket.Send(Encoding.Default.GetBytes(message))
                Dim buffer(8191) As Byte
                Try
                    Dim length = socket.Receive(buffer)
                    replies.Add(Encoding.Default.GetString(buffer, 0, length))
                Catch ex As SocketException
                    replies.Add("")
                End Try
            Next
        End Using
        Return replies.ToArray()
    End Function

    ''' <summary>A text till's request: a file in the watched folder.</summary>
    Public Shared Sub Drop(fileName As String, message As String)
        File.WriteAllText(Path.Combine(ServiceDomain.TextFolder, fileName & ".tmp"), message)
        File.Move(Path.Combine(ServiceDomain.TextFolder, fileName & ".tmp"), Path.Combine(ServiceDomain.TextFolder, fileName))
    End Sub

    ''' <summary>Reads and removes the first file matching the pattern, or Nothing when none came in time.</summary>
    Public Shared Function WaitForFile(pattern As String, Optional seconds As Integer = 20) As String
        Dim until = Date.Now.AddSeconds(seconds)
        Do
            Dim found = Directory.GetFiles(ServiceDomain.TextFolder, pattern)
            If found.Length > 0 Then
                Thread.Sleep(300)
                Dim text = File.ReadAllText(found(0))
                File.Delete(found(0))
                Return text
            End If
            If Date.Now > until Then Return Nothing
            Thread.Sleep(200)
        Loop
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        mListener.Stop()
    End Sub
End Class
