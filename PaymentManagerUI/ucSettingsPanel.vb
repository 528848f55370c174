' Edits the application's settings in a user control. LoadValues copies the current Settings into
' the controls. btnSave_Click builds a new PaymentManagerCore.Settings from the controls, and when
' it differs from the current one, hands it through the shared mNewSettings field to
' UpdateSettings on a background thread. Meanwhile ShowProgress polls the GUIController for a
' percentage on the UI thread. Two checkboxes switch each POS route between text-file fields and
' IP/port fields, and Validating handlers check extensions, paths and prefixes, marking bad fields
' through ErrorProvider1 and cancelling the focus change.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Threading.Thread
Imports PaymentManagerContracts
Imports PaymentManagerCore
Imports PaymentManagerAPIWrapper

Public Class ucSettingsPanel

    Public Event SettingsUpdated(ByVal newSettings As PaymentManagerCore.Settings)


    ''' <summary>
    ''' Settings currently in effect: LoadValues reads it, btnSave_Click compares the edited values
    ''' against it, and ShowProgress replaces it with the saved settings once polling ends.
    ''' </summary>
    Public Property Settings As ISettings

    ''' <summary>
    ''' Used both to send serialized settings and to poll update progress; assigned once in the
    ''' constructor.
    ''' </summary>
    Private mGuiController As GUIController
    ''' <summary>
    ''' Handoff slot between btnSave_Click and the UpdateSettings thread; UpdateSettings sets it
    ''' back to Nothing after a successful or failed send, so a Nothing value means no pending
    ''' change.
    ''' </summary>
    Private mNewSettings As ISettings

    Sub New(ByVal currentSettings As PaymentManagerCore.Settings, ByVal guiController As GUIController)

        ' This call is required by the designer.
        InitializeComponent()

        ' Settings must be assigned before LoadValues, which reads every section of it.
        Me.Settings = currentSettings
        Me.mGuiController = guiController
        ' Add any initialization after the InitializeComponent() call.
        LoadValues()

    End Sub


    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click

        'Prevent any of the main button clicks while running
        Me.btnSave.Enabled = False
        Me.btnCancel.Enabled = False

        ' A fresh object is filled, so Settings stays untouched until ShowProgress finishes, and
        ' the Equals test below decides whether anything is sent.
        Dim newSettings As New PaymentManagerCore.Settings
        newSettings.CloseBillSettings.FileExtension = Me.tbCloseBillExtension.Text
        newSettings.CloseBillSettings.IPAddress = Me.ucCloseBillIp.IPAddress
        ' A checked box selects TEXT routing and an unchecked one SOCKET; the fields of the unused
        ' method are copied all the same.
        If Me.cbUseTextCloseBill.Checked Then
            newSettings.CloseBillSettings.Method = POSRouteType.TEXT
        Else
            newSettings.CloseBillSettings.Method = POSRouteType.SOCKET
        End If
        ' NumericUpDown.Value is Decimal, so Convert.ToInt32 rounds it to the nearest even integer
        ' on a tie, e.g. 8080.5 becomes 8080.
        newSettings.CloseBillSettings.PortNumber = Convert.ToInt32(Me.numCloseBillPort.Value)
        newSettings.CloseBillSettings.Wildcard = Me.tbCloseBillPrefix.Text
        newSettings.CloseBillSettings.FilePath = Me.tbCloseBillPath.Text

        newSettings.WaiterValidationSettings.FileExtension = Me.tbWaiterValidationExtension.Text
        newSettings.WaiterValidationSettings.IPAddress = Me.ucWaiterValIp.IPAddress
        If Me.cbUseTextWaiterValidation.Checked Then
            newSettings.WaiterValidationSettings.Method = POSRouteType.TEXT
        Else
            newSettings.WaiterValidationSettings.Method = POSRouteType.SOCKET
        End If
        newSettings.WaiterValidationSettings.PortNumber = Convert.ToInt32(Me.numWaiterValidationPort.Value)
        newSettings.WaiterValidationSettings.Wildcard = Me.tbWaiterValidationPrefix.Text
        newSettings.WaiterValidationSettings.FilePath = Me.tbWaiterValidationPath.Text

        newSettings.VATSettings.FileExtension = Me.tbVatExtension.Text
        newSettings.VATSettings.PortNumber = Convert.ToInt32(Me.numVatPort.Value)

        newSettings.EntrypointSettings.PortNumber = Convert.ToInt32(Me.numEntrypointPort.Value)
        newSettings.EntrypointSettings.LegacyMode = Me.cbLegacyMode.Checked

        newSettings.TextSettings.FilePath = Me.tbInputFilePath.Text
        newSettings.TextSettings.InputExtension = Me.tbInputFileExtension.Text
        newSettings.TextSettings.OutputExtension = Me.tbOutputExtension.Text

        newSettings.LogPath = Me.tbLoggingPath.Text

        'Only apply when the settings differ from the current ones
        If newSettings.Equals(Me.Settings) = False Then
            ' Stored before the thread starts, because UpdateSettings reads this field rather than
            ' taking a parameter.
            Me.mNewSettings = newSettings
            'run in a new thread to avoid UI blocking
            Dim sendNewSettingsThread As New System.Threading.Thread(AddressOf UpdateSettings)
            ' A background thread does not keep the process alive if the application closes
            ' mid-update.
            sendNewSettingsThread.IsBackground = True
            sendNewSettingsThread.Priority = ThreadPriority.Lowest
            sendNewSettingsThread.Start()
            'show progress to capture first progress percentage
            ShowProgress(newSettings)
        Else
            ' On equal settings, the controls are reset to the stored values and any error marks
            ' are dropped.
            MessageBox.Show("Settings have not changed!")
            LoadValues()
            Me.ErrorProvider1.Clear()
        End If

        'Restore the main buttons
        Me.btnSave.Enabled = True
        Me.btnCancel.Enabled = True

    End Sub

    ''' <summary>
    ''' Polls GetProgressPercentage every 400 ms, then waits and records appliedSettings as current.
    ''' If the first poll returns 100, the UI is still held about 7.4 seconds (400 + 2000 + 5000
    ''' ms); a service that never reaches 100 holds it roughly 37 seconds.
    ''' </summary>
    Private Sub ShowProgress(ByVal appliedSettings As PaymentManagerCore.Settings)

        Dim startTime As DateTime = DateTime.Now
        Me.gbProgress.Visible = True
        ' Refresh paints the group box at once, since the UI thread stays in this method and would
        ' not repaint on its own.
        Me.Refresh()
        Me.ProgressBar1.Value = 0
        ' The loop runs on the UI thread, so the form handles no input until it ends. The service
        ' reports how far the update has got, so each poll's value is shown as it is.
        While Me.ProgressBar1.Value < 100
            ' ProgressBar.Value throws when set outside the bar's Minimum..Maximum, so the
            ' reported percentage must fall in that range.
            Dim percentage As Integer = Convert.ToInt32(Me.mGuiController.GetProgressPercentage())
            Me.ProgressBar1.Value = percentage

            'Prevent from looping forever
            If DateTime.Now > startTime.AddSeconds(30) Then
                Exit While
            End If
            Sleep(400)
        End While
        'Wait after completion
        Sleep(2000)

        'hide gbProgress group box
        Me.gbProgress.Visible = False
        ' Settings becomes appliedSettings however the loop ended, so later Save clicks compare
        ' against these values.
        Me.Settings = appliedSettings
        Sleep(5000)

    End Sub

    ''' <summary>
    ''' Send new settings to Guicontroller
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateSettings()
        Dim settingsString As String
        'check that new settings are ready
        If Not Me.mNewSettings Is Nothing Then
            ' The settings travel to the controller as an XML string produced by
            ' Utilities.XmlSerializeObject.
            settingsString = Utilities.XmlSerializeObject(Me.mNewSettings)
            Try
                Me.mGuiController.UpdateSettings(settingsString)
            Catch ex As Exception
                ' This runs on a worker thread, where an exception would end the monitor.
                MessageBox.Show("Settings could not be saved : " & ex.Message)
                ' Clears the pending value and returns before the success flag below can be set.
                Me.mNewSettings = Nothing
                Return
            End Try
            ' Recorded in My.Settings only after the controller call returned without throwing.
            My.Settings.Item("bolSettingsChanged") = True
            Me.mNewSettings = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Discards edits by reloading every control from Settings and clearing error marks.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        LoadValues()
        Me.ErrorProvider1.Clear()
    End Sub

    ''' <summary>
    ''' Copies each section of Settings into its controls, the reverse of the mapping in
    ''' btnSave_Click.
    ''' </summary>
    Private Sub LoadValues()
        'Populate UI Controls with the current settings
        Me.ucCloseBillIp.IPAddress = Me.Settings.CloseBillSettings.IPAddress
        Me.tbCloseBillPath.Text = Me.Settings.CloseBillSettings.FilePath
        Me.tbCloseBillExtension.Text = Me.Settings.CloseBillSettings.FileExtension
        ' Assigning a NumericUpDown value outside its Minimum..Maximum throws, so stored ports
        ' must fit the control's range.
        Me.numCloseBillPort.Value = Me.Settings.CloseBillSettings.PortNumber
        Me.tbCloseBillPrefix.Text = Me.Settings.CloseBillSettings.Wildcard
        ' Setting Checked to True raises CheckedChanged only when the value changes, which then
        ' sets the enabled fields. Setting False when it is already False raises nothing, so the
        ' else branch calls SetCloseBillControls directly.
        If Me.Settings.CloseBillSettings.Method = POSRouteType.TEXT Then
            Me.cbUseTextCloseBill.Checked = True
        Else
            Me.cbUseTextCloseBill.Checked = False
            Me.SetCloseBillControls()
        End If

        Me.ucWaiterValIp.IPAddress = Me.Settings.WaiterValidationSettings.IPAddress
        Me.numWaiterValidationPort.Value = Me.Settings.WaiterValidationSettings.PortNumber
        Me.tbWaiterValidationExtension.Text = Me.Settings.WaiterValidationSettings.FileExtension
        Me.tbWaiterValidationPath.Text = Me.Settings.WaiterValidationSettings.FilePath
        Me.tbWaiterValidationPrefix.Text = Me.Settings.WaiterValidationSettings.Wildcard
        ' Same pattern as the close bill route: the else branch sets the enabled fields itself in
        ' case Checked was already False.
        If Me.Settings.WaiterValidationSettings.Method = POSRouteType.TEXT Then
            Me.cbUseTextWaiterValidation.Checked = True
        Else
            Me.cbUseTextWaiterValidation.Checked = False
            Me.SetWaiterValidationControls()
        End If

        Me.tbVatExtension.Text = Me.Settings.VATSettings.FileExtension
        Me.numVatPort.Value = Me.Settings.VATSettings.PortNumber

        Me.tbInputFileExtension.Text = Me.Settings.TextSettings.InputExtension
        Me.tbOutputExtension.Text = Me.Settings.TextSettings.OutputExtension
        Me.tbInputFilePath.Text = Me.Settings.TextSettings.FilePath

        Me.numEntrypointPort.Value = Me.Settings.EntryPointSettings.PortNumber
        Me.cbLegacyMode.Checked = Me.Settings.EntryPointSettings.LegacyMode
        Me.tbLoggingPath.Text = Me.Settings.LogPath

    End Sub

    Private Sub cbUseTextWaiterValidation_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbUseTextWaiterValidation.CheckedChanged
        Me.SetWaiterValidationControls()
    End Sub

    ''' <summary>
    ''' Text routing enables path, extension and prefix and disables IP and port; socket routing
    ''' does the reverse, so only the chosen method's fields are editable.
    ''' </summary>
    Private Sub SetWaiterValidationControls()
        If Me.cbUseTextWaiterValidation.Checked Then
            Me.tbWaiterValidationExtension.Enabled = True
            Me.tbWaiterValidationPath.Enabled = True
            Me.tbWaiterValidationPrefix.Enabled = True
            Me.ucWaiterValIp.Enabled = False
            Me.numWaiterValidationPort.Enabled = False
        Else
            Me.tbWaiterValidationExtension.Enabled = False
            Me.tbWaiterValidationPath.Enabled = False
            Me.tbWaiterValidationPrefix.Enabled = False
            Me.ucWaiterValIp.Enabled = True
            Me.numWaiterValidationPort.Enabled = True
        End If
    End Sub

    Private Sub cbUseTextCloseBill_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbUseTextCloseBill.CheckedChanged
        Me.SetCloseBillControls()
    End Sub

    ''' <summary>
    ''' Mirror of SetWaiterValidationControls for the close bill route.
    ''' </summary>
    Private Sub SetCloseBillControls()
        If Me.cbUseTextCloseBill.Checked Then
            Me.tbCloseBillExtension.Enabled = True
            Me.tbCloseBillPath.Enabled = True
            Me.tbCloseBillPrefix.Enabled = True
            Me.ucCloseBillIp.Enabled = False
            Me.numCloseBillPort.Enabled = False
        Else
            Me.tbCloseBillExtension.Enabled = False
            Me.tbCloseBillPath.Enabled = False
            Me.tbCloseBillPrefix.Enabled = False
            Me.ucCloseBillIp.Enabled = True
            Me.numCloseBillPort.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Both IP controls get the panel's ErrorProvider1. Every Validate function below calls Clear
    ''' on it first, so a new check removes any mark left by an earlier one.
    ''' </summary>
    Private Sub ucSettingsPanel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.ucCloseBillIp.ErrorProvider = Me.ErrorProvider1
        Me.ucWaiterValIp.ErrorProvider = Me.ErrorProvider1
    End Sub

#Region "Field validation routines"

    ''' <summary>
    ''' Setting e.Cancel keeps focus in the box until the value passes.
    ''' </summary>
    Private Sub tbCloseBillExtension_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles tbCloseBillExtension.Validating

        If Me.ValidateExtension(CType(sender, TextBox)) = False Then
            e.Cancel = True
        End If

    End Sub


    ''' <summary>
    ''' Path and prefix are checked only in text mode, while the extension handlers run in both
    ''' modes.
    ''' </summary>
    Private Sub tbCloseBillPath_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles tbCloseBillPath.Validating

        If Me.cbUseTextCloseBill.Checked = True Then
            If Me.ValidateFilePath(CType(sender, TextBox)) = False Then
                e.Cancel = True
            End If
        End If

    End Sub

    Private Sub tbCloseBillPrefix_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles tbCloseBillPrefix.Validating

        If Me.cbUseTextCloseBill.Checked = True Then
            If Me.ValidatePrefix(CType(sender, TextBox)) = False Then
                e.Cancel = True
            End If
        End If

    End Sub

    Private Sub tbWaiterValidationExtension_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles tbWaiterValidationExtension.Validating

        If Me.ValidateExtension(CType(sender, TextBox)) = False Then
            e.Cancel = True
        End If

    End Sub

    Private Sub tbWaiterValidationPath_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles tbWaiterValidationPath.Validating

        If Me.cbUseTextWaiterValidation.Checked = True Then
            If Me.ValidateFilePath(CType(sender, TextBox)) = False Then
                e.Cancel = True
            End If
        End If

    End Sub

    Private Sub tbWaiterValidationPrefix_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles tbWaiterValidationPrefix.Validating

        If Me.cbUseTextWaiterValidation.Checked = True Then
            If Me.ValidatePrefix(CType(sender, TextBox)) = False Then
                e.Cancel = True
            End If
        End If

    End Sub

    Private Sub tbVatExtension_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles tbVatExtension.Validating

        If Me.ValidateExtension(CType(sender, TextBox)) = False Then
            e.Cancel = True
        End If

    End Sub


    ''' <summary>
    ''' These text-file and logging fields have no mode switch, so they are checked whenever they
    ''' are validated.
    ''' </summary>
    Private Sub tbInputFileExtension_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles tbInputFileExtension.Validating

        If Me.ValidateExtension(Me.tbInputFileExtension) = False Then
            e.Cancel = True
        End If

    End Sub

    Private Sub tbInputFilePath_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles tbInputFilePath.Validating

        If Me.ValidateFilePath(Me.tbInputFilePath) = False Then
            e.Cancel = True
        End If

    End Sub

    Private Sub tbOutputExtension_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles tbOutputExtension.Validating

        If Me.ValidateExtension(Me.tbOutputExtension) = False Then
            e.Cancel = True
        End If

    End Sub


    Private Sub tbLoggingPath_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles tbLoggingPath.Validating

        If Me.ValidateFilePath(Me.tbLoggingPath) = False Then
            e.Cancel = True
        End If

    End Sub

    ''' <summary>
    ''' Strips leading dots, then applies the pattern, which needs one character followed by a
    ''' letter. For example, '..txt' becomes 'txt' and passes, while 'c' alone or an empty box
    ''' fails.
    ''' </summary>
    Private Function ValidateExtension(ByVal control As TextBox) As Boolean

        Me.ErrorProvider1.Clear()
        ' When the panel does not contain focus, no check runs and the field passes.
        If Me.ContainsFocus = True Then

            If control.Text Is String.Empty = False Then
                ' A loop rather than one Substring removes every leading dot; text made only of
                ' dots ends empty, which the pattern then rejects.
                Do While control.Text.StartsWith(".") = True
                    control.Text = control.Text.Substring(1)
                Loop
                Dim rx As New Regex("^.+(?:[A-z])+")
                Dim result As Match

                result = rx.Match(control.Text)

                If result.Success = False Then
                    Me.ErrorProvider1.SetError(control, "Invalid extension")
                    Return False
                End If
            Else
                Me.ErrorProvider1.SetError(control, "Invalid extension")
                Return False
            End If
        End If

        Return True

    End Function


    ''' <summary>
    ''' Requires the text to start with a drive letter and colon. For example, 'C:\data' passes and
    ''' becomes 'C:\data\', while a relative path such as 'data' or a path starting with '\\' fails.
    ''' </summary>
    Private Function ValidateFilePath(ByVal control As TextBox) As Boolean

        Me.ErrorProvider1.Clear()
        If Me.ContainsFocus = True Then

            If control.Text Is String.Empty = False Then
                Try
                    Dim rx As New Regex("^(?:[A-z]\:)+")
                    Dim result As Match

                    result = rx.Match(control.Text)

                    If result.Success = False Then
                        Me.ErrorProvider1.SetError(control, "Invalid file path")
                        Return False
                    End If

                    ' The trailing backslash is written back into the box, so a valid path reaches
                    ' Settings ending in '\' when saved.
                    If control.Text.EndsWith("\") = False Then
                        control.Text = control.Text & "\"
                    End If
                Catch ex As Exception
                    Me.ErrorProvider1.SetError(control, "Invalid file path")
                    Return False
                End Try
            Else
                Me.ErrorProvider1.SetError(control, "Invalid file path")
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Upper-cases the text before the focus check, so the change happens even when no check runs;
    ''' for example, 'ab' becomes 'AB'. Only an empty prefix fails.
    ''' </summary>
    Private Function ValidatePrefix(ByVal control As TextBox) As Boolean

        Me.ErrorProvider1.Clear()

        control.Text = control.Text.ToUpperInvariant

        If Me.ContainsFocus = True Then

            If control.Text Is String.Empty = True Then
                Me.ErrorProvider1.SetError(control, "Invalid prefix")
                Return False
            End If

        End If

        Return True

    End Function

#End Region

End Class
