Imports PaymentManagerCore
Imports PaymentManagerContracts
Imports PaymentManagerAPIWrapper
Imports LogServiceLibrary

''' <summary>
''' Main window that swaps views into pnlContentHolder and turns comma-separated status lines pushed
''' over a socket into updates for the open views or the log panel.
''' </summary>
Public Class MainForm

    ''' <summary>
    ''' Records which view is on screen; ProcessLine checks it to decide whether a pushed update
    ''' reaches a panel.
    ''' </summary>
    Private Enum PanelTypes
        None
        POS
        Settings
        Log
        Terminals
        Payments
        About
    End Enum

    Private mGuiController As GUIController
    Private mLoggingPanel As ucLogPanel
    Private mCurrentPanel As PanelTypes
    ''' <summary>
    ''' The panel fields keep the last panel built for each view, so ProcessLine can still reach it
    ''' after another view has replaced it in the holder.
    ''' </summary>
    Private mPosPanel As ucPosPanel
    Private mPaymentPanel As ucPaymentsPanel
    Private mTerminalPanel As ucTerminalPanel
    Private mSocketServer As PaymentManagerCore.SocketServer
    Private mLogger As New Logger(New LogManager(), "Monitor")
    ''' <summary>
    ''' Holds only the most recent connection; each new connection overwrites it.
    ''' </summary>
    Private mClient As PaymentManagerCore.SocketClient

    Public Sub New()
        InitializeComponent()

        mLoggingPanel = New ucLogPanel
        ' The log panel sits in its own holder and is never rebuilt, so it keeps collecting lines
        ' whichever view is showing.
        pnlLogContentHolder.Controls.Add(mLoggingPanel)
        mCurrentPanel = PanelTypes.None
    End Sub

    Private Sub MainForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
    End Sub

    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        System.Threading.Thread.Sleep(1000)

        ' Both handlers are attached before the socket server starts, so failures on its threads
        ' are also reported.
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf UnhandledNonUIExceptionHandler
        AddHandler Application.ThreadException, AddressOf UnhandledUIExceptionHandler

        Try
            ' Any exception in this block, from building the controller, starting the server or
            ' registering, is reported as the service being unavailable and closes the form.
            mGuiController = New GUIController

            mSocketServer = New PaymentManagerCore.SocketServer(29050, mLogger)
            AddHandler mSocketServer.ClientConnected, AddressOf ClientConnectedEventHandler
            ' The server is already listening when its address is handed to the service, so a
            ' connection back cannot arrive before the listener exists.
            mSocketServer.StartServer()

            'Add current ip-port to payment manager service
            Dim hostName = System.Net.Dns.GetHostName
            ' Only the first address the lookup returns is registered, and the port must match the
            ' one the server was started on.
            Dim ipAddress = System.Net.Dns.GetHostByName(hostName).AddressList.GetValue(0).ToString
            mGuiController.RegisterClient(ipAddress, 29050)

            ' The menu entry is added only when startup succeeded.
            spltBtnMenuPos.DropDownMenu.Items.Add("Add new POS", Nothing, AddressOf AddNewPosHandler)
        Catch ex As Exception
            MessageBox.Show("The payment service is not running or there is a inter-process communication failure!")
            ' Close raises FormClosing, which stops the server only if it was created before the
            ' failure.
            Me.Close()
            Exit Sub
        End Try
    End Sub

    Private Sub MainForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' mSocketServer is Nothing when the controller failed before the server was constructed.
        If mSocketServer IsNot Nothing Then
            mSocketServer.StopServer()
        End If
    End Sub

    Private Sub pnlMenu_Paint(sender As Object, e As PaintEventArgs) Handles pnlMenu.Paint
        ' An angle of 90 runs the gradient from white at the top to light grey at the bottom.
        Using brush As New System.Drawing.Drawing2D.LinearGradientBrush(pnlMenu.ClientRectangle, Color.White, Color.FromArgb(212, 212, 212), 90)
            e.Graphics.FillRectangle(brush, pnlMenu.ClientRectangle)
        End Using
    End Sub

    Private Sub spltBtnMenuPos_Click(sender As Object, e As EventArgs) Handles spltBtnMenuPos.Click
        ' Each click fetches the current list as XML and builds a new panel, so the view always
        ' starts from fresh data.
        Dim posStr = mGuiController.GetPos()
        Dim positions = Utilities.XmlDeserializeObject(Of List(Of Pos))(posStr)

        mPosPanel = New ucPosPanel(positions, mGuiController)

        ' The panel's Reload event reruns this click handler, which rebuilds the page.
        AddHandler mPosPanel.Reload, AddressOf ReloadPosPage

        pnlContentHolder.Controls.Clear()
        pnlContentHolder.Controls.Add(mPosPanel)
        pnlContentHolder.Visible = True
        mCurrentPanel = PanelTypes.POS
    End Sub

    Private Sub btnMenuPayments_Click(sender As Object, e As EventArgs) Handles btnMenuPayments.Click
        Dim paymentsStr = mGuiController.GetPayments()
        Dim payments = Utilities.XmlDeserializeObject(Of List(Of Payment))(paymentsStr)

        mPaymentPanel = New ucPaymentsPanel(payments, mGuiController)
        AddHandler mPaymentPanel.Reload, AddressOf ReloadPaymentsPage

        pnlContentHolder.Controls.Clear()
        pnlContentHolder.Controls.Add(mPaymentPanel)
        pnlContentHolder.Visible = True
        mCurrentPanel = PanelTypes.Payments
    End Sub

    Private Sub btnMenuSettings_Click(sender As Object, e As EventArgs) Handles btnMenuSettings.Click
        Dim settingsStr = mGuiController.GetSettings()
        Dim currentSettings = Utilities.XmlDeserializeObject(Of Settings)(settingsStr)
        Dim settingsPanel As New ucSettingsPanel(currentSettings, mGuiController)
        pnlContentHolder.Controls.Clear()
        pnlContentHolder.Controls.Add(settingsPanel)
        pnlContentHolder.Visible = True
        mCurrentPanel = PanelTypes.Settings
    End Sub

    Private Sub btnMenuLog_Click(sender As Object, e As EventArgs) Handles btnMenuLog.Click
        ' Hiding the content holder uncovers the log panel beneath it instead of building a new
        ' view.
        pnlContentHolder.Visible = False
        mCurrentPanel = PanelTypes.Log
    End Sub

    Private Sub btnMenuTerminals_Click(sender As Object, e As EventArgs) Handles btnMenuTerminals.Click
        Dim terminalStr = mGuiController.GetTerminals()
        Dim terminals = Utilities.XmlDeserializeObject(Of List(Of Terminal))(terminalStr)

        mTerminalPanel = New ucTerminalPanel(terminals, mGuiController)
        pnlContentHolder.Controls.Clear()
        pnlContentHolder.Controls.Add(mTerminalPanel)
        pnlContentHolder.Visible = True
        mCurrentPanel = PanelTypes.Terminals
    End Sub

    Private Sub AddNewPosHandler()
        Dim addPosForm As New AddPosForm(mGuiController)
        addPosForm.ShowDialog()
        ' Rerunning the POS click after the dialog closes rebuilds the list so it includes any
        ' entry just added.
        spltBtnMenuPos.PerformClick()
    End Sub

    'Payment Manager events
    Private Sub ClientConnectedEventHandler(ByVal sender As Object, ByVal e As ClientConnectedEventArgs)
        ' Handlers are attached before StartReceiving, so no message arrives before it can be
        ' handled.
        mClient = New GUIClient(e.Socket, 29050, mLogger)
        AddHandler mClient.ClientDisconnected, AddressOf ClientDisconnectedEventHandler
        AddHandler mClient.MessageReceived, AddressOf MessageReceivedEventHandler
        mClient.StartReceiving()
    End Sub

    Private Sub MessageReceivedEventHandler(ByVal sender As Object, ByVal e As MessageReceivedEventArgs)
        ' One message can carry several CRLF-separated lines; "POS,3,Online" followed by CRLF and
        ' "SHUTDOWN" yields two lines, and the empty piece after a trailing CRLF is skipped. A
        ' message without CRLF is passed on whole.
        Dim lines = Strings.Split(e.Message, vbCrLf)
        If lines.Count > 1 Then
            For Each line In lines
                If line IsNot Nothing AndAlso Not line Is String.Empty Then
                    ProcessLine(line)
                End If
            Next
        Else
            ProcessLine(e.Message)
        End If
    End Sub

    Private Sub ClientDisconnectedEventHandler(ByVal sender As Object, ByVal e As PaymentManagerContracts.ClientDisconnectedEventArgs)
        ' Only the message handler is detached; the disconnect handler stays attached to the
        ' client.
        RemoveHandler mClient.MessageReceived, AddressOf MessageReceivedEventHandler
    End Sub

    Private Sub UnhandledUIExceptionHandler(ByVal sender As Object, ByVal t As Threading.ThreadExceptionEventArgs)
        MessageBox.Show("An application error occurred. Message - " & t.Exception.Message)
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Writes exceptions from non-UI threads to the Windows Application event log under the source
    ''' "ThreadException", creating the source first if it is missing.
    ''' </summary>
    Private Sub UnhandledNonUIExceptionHandler(sender As Object, e As UnhandledExceptionEventArgs)
        Try
            Dim ex As Exception = e.ExceptionObject
            Dim Msg As String = "An application error occurred. Please check the service and start the UI again."
            If Not System.Diagnostics.EventLog.SourceExists("ThreadException") Then
                System.Diagnostics.EventLog.CreateEventSource("ThreadException", "Application")
            End If
            Dim EventLogger As New System.Diagnostics.EventLog
            EventLogger.Source = "ThreadException"
            EventLogger.WriteEntry(Msg & ex.Message & vbLf & vbLf & "Stack Trace:" & vbLf & ex.StackTrace)
            MessageBox.Show(Msg & vbCrLf + vbCrLf + "Please see event log for more information")
            Application.Exit()
        Catch exc As Exception
            ' If logging or showing the message fails, a fallback box is shown and Finally still
            ' exits the application.
            Try
                MessageBox.Show("Fatal Non-UI Error. Could not write the error to the event log. Reason: " & exc.Message, "Fatal Non-UI Error", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Finally
                Application.Exit()
            End Try

        End Try
    End Sub

    ''' <summary>
    ''' The first comma-separated field picks the target. A line with one field that is not SHUTDOWN
    ''' is dropped without logging, and an unknown first field such as "INFO,started" goes to the
    ''' log panel.
    ''' </summary>
    Private Sub ProcessLine(ByVal line As String)
        Dim split = Strings.Split(line, ",")
        Try
            If split.Length = 1 AndAlso split(0) = "SHUTDOWN" Then
                MessageBox.Show("Payment manager service has been shutdown. Closing GUI now.")
                Application.Exit()
            End If

            If split.Length > 1 Then
                Select Case split(0).ToUpperInvariant.Trim
                    Case "POS"
                        If mPosPanel IsNot Nothing Then
                            If mCurrentPanel = PanelTypes.POS Then
                                'Update now
                                mPosPanel.UpdatePosStatus(CDec(split(1)), [Enum].Parse(GetType(POSStatus), split(2)), True)
                            Else
                                ' A POS line with fewer than three fields, a non-numeric id or an
                                ' unknown status name throws, and the Catch below drops it.
                                mPosPanel.UpdatePosStatus(CDec(split(1)), [Enum].Parse(GetType(POSStatus), split(2)))
                            End If
                        End If
                    Case "PAYMENT"
                        If mPaymentPanel IsNot Nothing Then
                            If mCurrentPanel = PanelTypes.Payments Then
                                ' Payment and terminal lines are forwarded whole, only while their
                                ' own view is current; otherwise they are dropped.
                                mPaymentPanel.ProcessLine(line)
                            End If
                        End If
                    Case "TERMINAL"
                        If mTerminalPanel IsNot Nothing Then
                            If mCurrentPanel = PanelTypes.Terminals Then
                                mTerminalPanel.ProcessLine(line)
                            End If
                        End If
                    Case Else
                        mLoggingPanel.WriteLog(line)
                End Select
            End If
        Catch ex As Exception
            'Do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Both reload handlers rerun the menu clicks, so a panel's Reload rebuilds its view from
    ''' freshly fetched data.
    ''' </summary>
    Private Sub ReloadPosPage()
        spltBtnMenuPos.PerformClick()
    End Sub

    Private Sub ReloadPaymentsPage()
        btnMenuPayments.PerformClick()
    End Sub

    Private Sub pbPaymentManagerLogo_MouseClick(sender As Object, e As MouseEventArgs) Handles pbPaymentManagerLogo.MouseClick
        ' Clicking the logo shows a new landing panel and marks the view as About, so pushed
        ' updates for the other views are ignored.
        Dim aboutPanel As New ucLandingPanel()
        pnlContentHolder.Controls.Clear()
        pnlContentHolder.Controls.Add(aboutPanel)
        pnlContentHolder.Visible = True
        mCurrentPanel = PanelTypes.About
    End Sub

    Private Sub pbPaymentManagerLogo_MouseEnter(sender As Object, e As EventArgs) Handles pbPaymentManagerLogo.MouseEnter
        ' The hand cursor shows the logo can be clicked; MouseLeave restores the default.
        Me.Cursor = Cursors.Hand
    End Sub

    Private Sub pbPaymentManagerLogo_MouseLeave(sender As Object, e As EventArgs) Handles pbPaymentManagerLogo.MouseLeave
        Me.Cursor = Cursors.Default
    End Sub
End Class
