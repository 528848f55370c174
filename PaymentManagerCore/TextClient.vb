' Handles one text-file exchange with the point of sale. The file-based constructor reads a
' request file into memory, ProcessFile announces it through MessageReceived and then deletes it,
' and Send writes a reply as a new file. Reply names come from InputFileName, which Send may first
' point at a numbered CloseBill or waiter-validation file built from settings. Name collisions are
' resolved by appending a counter, and the search gives up with a logged exception when the
' counter runs out.
Imports System.Text
Imports LogServiceLibrary
Imports System.IO
Imports PaymentManagerContracts
Imports System.Globalization

Public Class TextClient
    Implements PaymentManagerContracts.ITextClient

    Public Event MessageReceived As EventHandler(Of PaymentManagerContracts.MessageReceivedEventArgs) Implements IClient.MessageReceived

    Private mLogger As PaymentManagerContracts.ILogger

    ''' <summary>
    ''' Holds the request body read by the file constructor. It stays Nothing when the file is empty
    ''' or another constructor was used.
    ''' </summary>
    Private mMessage As String

#Region "Properties"


    Public Property LastReceived As String Implements PaymentManagerContracts.ITextClient.LastReceived

    Public Property InputFileName As String Implements PaymentManagerContracts.ITextClient.InputFileName


    Public Property Settings As PaymentManagerContracts.ISettings Implements PaymentManagerContracts.ITextClient.Settings

    Public ReadOnly Property ClientType As PaymentManagerContracts.ClientType Implements PaymentManagerContracts.ITextClient.ClientType
        Get
            Return PaymentManagerContracts.ClientType.Text
        End Get
    End Property

    Public Property LastSent As String Implements PaymentManagerContracts.ITextClient.LastSent


#End Region

    Public Sub New()
    End Sub

    Public Sub New(logger As PaymentManagerContracts.ILogger, textSettings As PaymentManagerContracts.ISettings)
        mLogger = logger
        Me.Settings = textSettings
    End Sub

    ''' <summary>
    ''' Logs and throws on a null or empty name, so logger must be supplied here. The whole file is
    ''' read once, using the system default code page.
    ''' </summary>
    Public Sub New(fileName As String, logger As PaymentManagerContracts.ILogger, settings As PaymentManagerContracts.ISettings)
        mLogger = logger
        Me.Settings = settings

        If Not (fileName Is Nothing OrElse fileName Is String.Empty) Then
            Me.InputFileName = fileName
        Else
            mLogger.WriteLog("Invalid file name", 1, LogLevelType.ErrorMessage)

            Throw New ArgumentException("File name is invalid")
        End If

        Dim content As String = System.IO.File.ReadAllText(Me.InputFileName, Encoding.Default)

        If Not (content Is Nothing OrElse content.Length <= 0) Then

            Me.mMessage = content

        End If
    End Sub

    Public Sub ProcessFile() Implements PaymentManagerContracts.ITextClient.ProcessFile

        mLogger.WriteLog("RX : " & Me.InputFileName & " message : " & Me.mMessage, 0, LogLevelType.Info)
        ' Kept here, because a handler that replies through Send replaces InputFileName.
        Dim inputFileName As String = Me.InputFileName
        ' Handlers run synchronously, so any reply they send is written before the request file is
        ' deleted on the next line.
        RaiseEvent MessageReceived(Me, New PaymentManagerContracts.MessageReceivedEventArgs With {.Client = Me, .Message = mMessage, .InputFileName = inputFileName})
        System.IO.File.Delete(inputFileName)

    End Sub

    Public Function Send(message As String) As Boolean Implements PaymentManagerContracts.ITextClient.Send

        If Not (message Is Nothing OrElse message Is String.Empty) Then

            ' Only the first comma-separated field picks the reply kind, but the whole message is
            ' written. Split always returns at least one element, so tokens(0) exists.
            Dim tokens() As String = Split(message.Trim, ",")

            Dim expectedExtension As String = String.Empty

            Dim extension As String = tokens(0)

            ' CLOSEBILL and WAITER replies go to a fresh numbered file in their own configured
            ' folder. GETVAT and any other keyword reuse the current input file's folder and base
            ' name with a different extension.
            Select Case extension.Trim.ToUpper(CultureInfo.InvariantCulture)

                Case "CLOSEBILL"

                    Me.InputFileName = Me.CloseBillFileName()

                    expectedExtension = "." + Me.Settings.CloseBillSettings.FileExtension

                Case "GETVAT"

                    expectedExtension = "." + Me.Settings.VATSettings.FileExtension

                Case "WAITER"

                    Me.InputFileName = Me.WaiterValidationFileName()

                    expectedExtension = "." + Me.Settings.WaiterValidationSettings.FileExtension


                Case Else

                    expectedExtension = "." + Me.Settings.TextSettings.OutputExtension

            End Select


            If Me.WriteFile(message, expectedExtension, False) Then

                Return True

            Else

                Return False

            End If

        End If

        Return False
    End Function

    ''' <summary>
    ''' Builds the output path from InputFileName's folder and base name plus fileExtension. For
    ''' example, C:\pos\ORD7.req with .out gives C:\pos\ORD7.out, or ORD7.out1 when that exists. I/O
    ''' errors inside the Try become False, but a throw from GetOutputFileName happens before the
    ''' Try and propagates.
    ''' </summary>
    Private Function WriteFile(message As String, fileExtension As String, createNew As Boolean) As Boolean

        Dim f As FileStream = Nothing

        Dim folder As String = System.IO.Path.GetDirectoryName(Me.InputFileName)

        Dim fileName As String = Path.GetFileNameWithoutExtension(Me.InputFileName)

        Dim fullName As String = Me.GetOutputFileName(Path.Combine(folder, fileName & fileExtension))

        mLogger.WriteLog("TX : " & fullName & " - " & message, 0, LogLevelType.Info)
        Try

            If (createNew) Then
                f = New FileStream(fullName, FileMode.CreateNew, FileAccess.Write, FileShare.None)
            Else
                f = New FileStream(fullName, FileMode.Create, FileAccess.Write, FileShare.None)

            End If

            Using sw As New StreamWriter(f)

                ' The StreamWriter now owns the stream and disposes it when the Using block ends.
                ' Clearing f stops the Finally block from disposing it twice, while Finally still
                ' closes the stream if the writer's constructor fails.
                f = Nothing

                ' WriteLine adds its own terminator after the appended one, so the file ends with
                ' an empty line.
                sw.WriteLine(message & ControlChars.NewLine)

            End Using

        Catch ex As Exception

            Return False

        Finally
            If Not (f Is Nothing) Then

                f.Dispose()

            End If

        End Try

        Return True
    End Function

    Private Function CloseBillFileName() As String

        Dim i As Integer = 0

        ' FilePath is joined without a separator, so it must end with one. For example, C:\pos\
        ' with Wildcard CB and extension txt gives C:\pos\CB0.txt, then CB1.txt while those exist.
        Dim sampleFileName As String = Me.Settings.CloseBillSettings.FilePath + Me.Settings.CloseBillSettings.Wildcard & i & "." & Me.Settings.CloseBillSettings.FileExtension

        While System.IO.File.Exists(sampleFileName)

            i = i + 1

            sampleFileName = Me.Settings.CloseBillSettings.FilePath + Me.Settings.CloseBillSettings.Wildcard & i & "." & Me.Settings.CloseBillSettings.FileExtension

            ' Indices 0 through 98 are probed. If all of them exist, the counter reaches 99 and
            ' the method logs and throws.
            If (i = 99) Then

                Me.mLogger.WriteLog("CLOSEBILL POS seems to be broken, please check!", 2, LogServiceLibrary.LogLevelType.ErrorMessage)
                Throw New Exception("CLOSEBILL POS seems to be broken, please check!")

            End If

        End While

        Return sampleFileName

    End Function

    ''' <summary>
    ''' Uses the same numbered-name search as CloseBillFileName, with the waiter-validation settings
    ''' and the same limit.
    ''' </summary>
    Private Function WaiterValidationFileName() As String

        Dim i As Integer = 0

        Dim sampleFileName As String = Me.Settings.WaiterValidationSettings.FilePath + Me.Settings.WaiterValidationSettings.Wildcard & i & "." & Me.Settings.WaiterValidationSettings.FileExtension

        While System.IO.File.Exists(sampleFileName)

            i = i + 1

            sampleFileName = Me.Settings.WaiterValidationSettings.FilePath + Me.Settings.WaiterValidationSettings.Wildcard & i & "." & Me.Settings.WaiterValidationSettings.FileExtension

            If (i = 99) Then

                Me.mLogger.WriteLog("WAITER VALIDATION POS seems to be broken, please check!", 2, LogServiceLibrary.LogLevelType.ErrorMessage)
                Throw New Exception("WAITER VALIDATION POS seems to be broken, please check!")

            End If

        End While

        Return sampleFileName

    End Function


    ''' <summary>
    ''' Appends a counter directly after the extension, for example out.txt, out.txt1, out.txt2. The
    ''' base name and suffixes 1 to 9 are checked, and if all ten exist it logs and throws.
    ''' </summary>
    Private Function GetOutputFileName(filename As String) As String

        Dim j As Integer = 0

        Dim fileNameBase As String = filename

        While System.IO.File.Exists(filename)

            j = j + 1

            filename = fileNameBase & j

            If (j = 10) Then

                Me.mLogger.WriteLog("POS seems to be broken, please check!", 2, LogLevelType.ErrorMessage)
                Throw New Exception("POS seems to be broken, please check!")

            End If

        End While

        Return filename

    End Function

End Class
