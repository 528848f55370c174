Imports System.Messaging
Imports System.Net.Sockets
Imports System.Text
Imports LogServiceLibrary

''' <summary>
''' LogManager in a domain whose configuration is the service's, with its LogWriterConfig
''' changed per test.
''' </summary>
Public Class LogRunner
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Start sets this field and Write and Stop use it, so Start must be called first.
    ''' </summary>
    Private mManager As LogManager

    ''' <summary>
    ''' The test calls this through a proxy from its own domain, so it returns plain type names
    ''' rather than the writers; they show which entries of the configuration's writer list were
    ''' built.
    ''' </summary>
    Public Function Start() As String()
        mManager = New LogManager()
        Return mManager.LogWriterList.Select(Function(w) w.GetType().Name).ToArray()
    End Function

    Public Sub Write(text As String, level As LogLevelType)
        ' The assertions below read Error back as 2 and Debug as 0, each followed by this Category
        ' of 0, as in "|2|0|".
        mManager.WriteLog(New LogEntry With {.LogText = text, .LogLevel = level, .Category = 0, .InstanceName = String.Empty})
    End Sub

    ''' <summary>The texts of the entries in the queue, until it stays empty for two seconds.</summary>
    Public Function Receive(queuePath As String) As String()
        Dim texts As New List(Of String)
        ' Each Receive waits up to two seconds. The timeout raises MessageQueueException, which
        ' ends the loop, and so does any other queue error, leaving what was read so far.
        Using queue As New MessageQueue(queuePath)
            ' The formatter is told the LogEntry type so that Body can be read back as a LogEntry.
            queue.Formatter = New XmlMessageFormatter({GetType(LogEntry)})
            Try
                Do
                    texts.Add(CType(queue.Receive(TimeSpan.FromSeconds(2)).Body, LogEntry).LogText)
                Loop
            Catch ex As MessageQueueException
            End Try
        End Using
        Return texts.ToArray()
    End Function

    Public Sub [Stop]()
        ' Each writer is stopped here, before Run unloads the domain.
        For Each writer In mManager.LogWriterList
            writer.StopWriter()
        Next
    End Sub
End Class

Public Class LogTests
    Private Const LogFolder As String = "/tmp/PaymentManagerLogTests/"

    Private Shared Function Run(writers As String, test As Action(Of LogRunner, String()), Optional edit As Func(Of String, String) = Nothing) As String
        ' Clearing the folder means the file read at the end holds only this test's lines.
        If Directory.Exists(LogFolder) Then Directory.Delete(LogFolder, True)
        ' The service's own configuration text is edited with plain Replace calls: the writer
        ' list, the file settings (pointed at LogFolder with the name Test), a 3-second
        ' IdleTimeout on socket port 7175, and the queue name. A pattern that does not match
        ' leaves the text as it was, with no error.
        Dim config = ServiceDomain.ServiceConfig().
            Replace("<LogWriter WriterType=""FileWriter"" />", writers).
            Replace("FilePath="""" FileName=""PaymentManager"" IsEncrypted=""false""", "FilePath=""" & LogFolder & """ FileName=""Test"" IsEncrypted=""false""").
            Replace("Port=""7175""", "Port=""7175"" IdleTimeout=""00:00:03""").
            Replace("paymentlog", "paymentlogtests")
        ' The edit sees the text after these replacements, so its patterns must match their
        ' results, as the FileSettings pattern in
        ' WithoutItsSectionTheFileWriterLogsBesideTheLibrary does.
        If edit IsNot Nothing Then config = edit(config)
        Dim domain = ServiceDomain.CreateDomain(config)
        Try
            ' The runner is created inside the new domain, so the LogManager there reads the
            ' edited configuration; the test holds only a proxy.
            Dim runner = CType(domain.CreateInstanceAndUnwrap(GetType(LogRunner).Assembly.FullName, GetType(LogRunner).FullName), LogRunner)
            Dim names = runner.Start()
            test(runner, names)
            runner.Stop()
        Finally
            ' The domain is unloaded in Finally, so it goes even when the test action throws; in
            ' that case Stop is skipped.
            AppDomain.Unload(domain)
        End Try
        ' The file name is Test, then the two-digit day, month and year, a dash and the 24-hour
        ' hour, with the extension .salf.
        Dim logFile = Path.Combine(LogFolder, "Test" & Date.Now.ToString("ddMMyy-HH") & ".salf")
        ' A missing file gives an empty string, so the assertions fail on its content rather than
        ' on an exception.
        Return If(File.Exists(logFile), File.ReadAllText(logFile), "")
    End Function

    <Fact>
    Public Sub FileLogWritesOneLinePerEntryAndEncryptsTheTextWhenSet()
        Dim log = Run("<LogWriter WriterType=""FileWriter"" />", Sub(runner, names) runner.Write("CARD 4111", LogLevelType.Error),
                      Function(c) c.Replace("IsEncrypted=""false""", "IsEncrypted=""true"""))
        ' Lines are split on either CRLF or LF, and only the last non-empty one is checked.
        Dim line = log.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).Last()
        Dim fields = line.Split("|"c)
        ' Field 1 holds the level (2 for Error). Field 3 holds the text, which is stored encrypted
        ' and decrypts with the built-in key.
        Assert.Equal("2", fields(1))
        Assert.DoesNotContain("CARD 4111", log)
        Assert.Equal("CARD 4111", New Encryption().DecryptString(fields(3)))
    End Sub

    <Fact>
    Public Sub LevelAndFiltersChooseTheEntries()
        Dim log = Run("<LogWriter WriterType=""FileWriter"" />",
                      Sub(runner, names)
                          runner.Write("BELOW LEVEL", LogLevelType.Debug)
                          runner.Write("AT LEVEL", LogLevelType.Error)
                          runner.Write("TX : FILTERED IN", LogLevelType.Debug)
                      End Sub,
                      Function(c) c.Replace("<LogWriters LogLevel=""0"">", "<LogWriters LogLevel=""2"">").Replace("<FilterList />", "<FilterList><Filter RegEx=""^TX"" /></FilterList>"))
        Assert.DoesNotContain("BELOW LEVEL", log)
        Assert.Contains("|2|0|AT LEVEL", log)
        Assert.Contains("|0|0|TX : FILTERED IN", log)
    End Sub

    <Fact>
    Public Sub AnUnknownWriterTypeEndsTheListOfWriters()
        ' The unknown type ends the list at that point, so the SocketWriter after it is never
        ' built.
        Run("<LogWriter WriterType=""FileWriter"" /><LogWriter WriterType=""NoSuchWriter"" /><LogWriter WriterType=""SocketWriter"" />",
            Sub(runner, names) Assert.Equal({"FileWriter"}, names))
    End Sub

    <Fact>
    Public Sub WithoutItsSectionTheFileWriterLogsBesideTheLibrary()
        Dim logs = Path.Combine(ServiceDomain.Folder, "Logs")
        Dim logFile = Path.Combine(logs, "PaymentManagerService" & Date.Now.ToString("ddMMyy-HH") & ".salf")
        ' The hour's file is deleted first so that the line found must come from this run.
        If File.Exists(logFile) Then File.Delete(logFile)
        ' Both the section declaration and the FileSettings element (already pointed at LogFolder)
        ' are removed. The file writer then uses a Logs folder beside the library and the name
        ' PaymentManagerService.
        Run("<LogWriter WriterType=""FileWriter"" />", Sub(runner, names) runner.Write("NO SECTION", LogLevelType.Error),
            Function(c) c.Replace("<section name=""FileSettings"" type=""LogServiceLibrary.FileSettings, LogServiceLibrary"" />", "").Replace("<FileSettings FilePath=""" & LogFolder & """ FileName=""Test"" IsEncrypted=""false"" />", ""))
        Assert.Contains("|2|0|", File.ReadAllText(logFile))
    End Sub

    <Fact>
    Public Sub SocketViewersGetEachEntryAsXmlAndIdleOnesAreClosed()
        Run("<LogWriter WriterType=""SocketWriter"" />",
            Sub(runner, names)
                ' Two viewers connect. Closing one before the write checks that the entry still
                ' reaches the other; the pause gives the close time to arrive.
                Using gone As New TcpClient("127.0.0.1", 7175), viewer As New TcpClient("127.0.0.1", 7175)
                    gone.Close()
                    Threading.Thread.Sleep(300)
                    runner.Write("TO THE VIEWER", LogLevelType.Error)
                    Dim stream = viewer.GetStream()
                    stream.ReadTimeout = 10000
                    Dim received As New List(Of Byte)
                    Dim b = stream.ReadByte()
                    ' An entry ends at byte 3, and -1 means the stream closed before that byte
                    ' arrived.
                    Do Until b = 3 OrElse b = -1
                        received.Add(CByte(b))
                        b = stream.ReadByte()
                    Loop
                    Assert.Equal(3, b)
                    Assert.Contains("<LogText>TO THE VIEWER</LogText>", Encoding.UTF8.GetString(received.ToArray()))
                    ' Five seconds outlasts the 3-second IdleTimeout set in Run. After it,
                    ' ReadByte's -1 shows the service has closed the idle viewer.
                    Threading.Thread.Sleep(5000)
                    Assert.Equal(-1, stream.ReadByte())
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub MessageQueueWriterSendsEachEntryToTheQueue()
        Run("<LogWriter WriterType=""MSMQWriter"" />",
            Sub(runner, names)
                runner.Write("TO THE QUEUE", LogLevelType.Error)
                ' The path names the private queue that Run renames from paymentlog to
                ' paymentlogtests.
                Assert.Contains("TO THE QUEUE", runner.Receive(".\private$\paymentlogtests"))
            End Sub)
    End Sub
End Class
