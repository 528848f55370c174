<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSettingsPanel
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.pnlSettings = New System.Windows.Forms.Panel()
        Me.gbProgress = New System.Windows.Forms.GroupBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.tbLoggingPath = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cbLegacyMode = New System.Windows.Forms.CheckBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.tbOutputExtension = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.tbInputFileExtension = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.tbInputFilePath = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.numEntrypointPort = New System.Windows.Forms.NumericUpDown()
        Me.gbPosSettings = New System.Windows.Forms.GroupBox()
        Me.ucCloseBillIp = New PaymentManagerUI.ucIPAddress()
        Me.ucWaiterValIp = New PaymentManagerUI.ucIPAddress()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.tbVatExtension = New System.Windows.Forms.TextBox()
        Me.lblWaiterValPrefix = New System.Windows.Forms.Label()
        Me.tbWaiterValidationPrefix = New System.Windows.Forms.TextBox()
        Me.lblCloseBillPrefix = New System.Windows.Forms.Label()
        Me.tbCloseBillPrefix = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.numWaiterValidationPort = New System.Windows.Forms.NumericUpDown()
        Me.lblWaiterValExtn = New System.Windows.Forms.Label()
        Me.tbWaiterValidationExtension = New System.Windows.Forms.TextBox()
        Me.lblCloseBillExtn = New System.Windows.Forms.Label()
        Me.tbCloseBillExtension = New System.Windows.Forms.TextBox()
        Me.lblWaiterValPath = New System.Windows.Forms.Label()
        Me.tbWaiterValidationPath = New System.Windows.Forms.TextBox()
        Me.lblCloseBillPath = New System.Windows.Forms.Label()
        Me.tbCloseBillPath = New System.Windows.Forms.TextBox()
        Me.cbUseTextWaiterValidation = New System.Windows.Forms.CheckBox()
        Me.cbUseTextCloseBill = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.numVatPort = New System.Windows.Forms.NumericUpDown()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.numCloseBillPort = New System.Windows.Forms.NumericUpDown()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.pnlSettings.SuspendLayout()
        Me.gbProgress.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.numEntrypointPort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbPosSettings.SuspendLayout()
        CType(Me.numWaiterValidationPort, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numVatPort, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numCloseBillPort, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlSettings
        '
        Me.pnlSettings.Controls.Add(Me.gbProgress)
        Me.pnlSettings.Controls.Add(Me.btnCancel)
        Me.pnlSettings.Controls.Add(Me.btnSave)
        Me.pnlSettings.Controls.Add(Me.GroupBox3)
        Me.pnlSettings.Controls.Add(Me.GroupBox1)
        Me.pnlSettings.Controls.Add(Me.gbPosSettings)
        Me.pnlSettings.Location = New System.Drawing.Point(3, 3)
        Me.pnlSettings.Name = "pnlSettings"
        Me.pnlSettings.Size = New System.Drawing.Size(753, 410)
        Me.pnlSettings.TabIndex = 6
        '
        'gbProgress
        '
        Me.gbProgress.Controls.Add(Me.Label20)
        Me.gbProgress.Controls.Add(Me.ProgressBar1)
        Me.gbProgress.Location = New System.Drawing.Point(4, 375)
        Me.gbProgress.Name = "gbProgress"
        Me.gbProgress.Size = New System.Drawing.Size(365, 31)
        Me.gbProgress.TabIndex = 26
        Me.gbProgress.TabStop = False
        Me.gbProgress.Visible = False
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(141, 9)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(216, 17)
        Me.Label20.TabIndex = 25
        Me.Label20.Text = "Applying new settings... Please wait!"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(6, 8)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(127, 21)
        Me.ProgressBar1.TabIndex = 24
        '
        'btnCancel
        '
        Me.btnCancel.CausesValidation = False
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(379, 345)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 27)
        Me.btnCancel.TabIndex = 21
        Me.btnCancel.Text = "Clear"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSave.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSave.Location = New System.Drawing.Point(298, 345)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 27)
        Me.btnSave.TabIndex = 20
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label16)
        Me.GroupBox3.Controls.Add(Me.tbLoggingPath)
        Me.GroupBox3.Font = New System.Drawing.Font("Segoe UI Semibold", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(4, 292)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(746, 49)
        Me.GroupBox3.TabIndex = 19
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Log"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(16, 22)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(54, 15)
        Me.Label16.TabIndex = 19
        Me.Label16.Text = "Log Path"
        '
        'tbLoggingPath
        '
        Me.tbLoggingPath.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbLoggingPath.Location = New System.Drawing.Point(136, 17)
        Me.tbLoggingPath.Name = "tbLoggingPath"
        Me.tbLoggingPath.Size = New System.Drawing.Size(566, 23)
        Me.tbLoggingPath.TabIndex = 19
        Me.tbLoggingPath.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbLegacyMode)
        Me.GroupBox1.Controls.Add(Me.Label17)
        Me.GroupBox1.Controls.Add(Me.tbOutputExtension)
        Me.GroupBox1.Controls.Add(Me.Label13)
        Me.GroupBox1.Controls.Add(Me.tbInputFileExtension)
        Me.GroupBox1.Controls.Add(Me.Label12)
        Me.GroupBox1.Controls.Add(Me.tbInputFilePath)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.numEntrypointPort)
        Me.GroupBox1.Font = New System.Drawing.Font("Segoe UI Semibold", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(3, 180)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(747, 111)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Entrypoint"
        '
        'cbLegacyMode
        '
        Me.cbLegacyMode.AutoSize = True
        Me.cbLegacyMode.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbLegacyMode.Location = New System.Drawing.Point(137, 67)
        Me.cbLegacyMode.Name = "cbLegacyMode"
        Me.cbLegacyMode.Size = New System.Drawing.Size(135, 19)
        Me.cbLegacyMode.TabIndex = 26
        Me.cbLegacyMode.Text = "Enable Legacy mode"
        Me.cbLegacyMode.UseVisualStyleBackColor = True
        Me.cbLegacyMode.Visible = False
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(561, 69)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(70, 15)
        Me.Label17.TabIndex = 25
        Me.Label17.Text = "Output Extn"
        '
        'tbOutputExtension
        '
        Me.tbOutputExtension.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbOutputExtension.Location = New System.Drawing.Point(644, 66)
        Me.tbOutputExtension.Name = "tbOutputExtension"
        Me.tbOutputExtension.Size = New System.Drawing.Size(58, 23)
        Me.tbOutputExtension.TabIndex = 18
        Me.tbOutputExtension.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(351, 69)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(60, 15)
        Me.Label13.TabIndex = 19
        Me.Label13.Text = "Input Extn"
        '
        'tbInputFileExtension
        '
        Me.tbInputFileExtension.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbInputFileExtension.Location = New System.Drawing.Point(469, 66)
        Me.tbInputFileExtension.Name = "tbInputFileExtension"
        Me.tbInputFileExtension.Size = New System.Drawing.Size(60, 23)
        Me.tbInputFileExtension.TabIndex = 17
        Me.tbInputFileExtension.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(351, 38)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(81, 15)
        Me.Label12.TabIndex = 15
        Me.Label12.Text = "Input file path"
        '
        'tbInputFilePath
        '
        Me.tbInputFilePath.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbInputFilePath.Location = New System.Drawing.Point(469, 33)
        Me.tbInputFilePath.Name = "tbInputFilePath"
        Me.tbInputFilePath.Size = New System.Drawing.Size(234, 23)
        Me.tbInputFilePath.TabIndex = 15
        Me.tbInputFilePath.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(14, 39)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(74, 15)
        Me.Label10.TabIndex = 8
        Me.Label10.Text = "Port number"
        '
        'numEntrypointPort
        '
        Me.numEntrypointPort.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.numEntrypointPort.Location = New System.Drawing.Point(137, 36)
        Me.numEntrypointPort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.numEntrypointPort.Name = "numEntrypointPort"
        Me.numEntrypointPort.Size = New System.Drawing.Size(113, 23)
        Me.numEntrypointPort.TabIndex = 14
        Me.numEntrypointPort.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.numEntrypointPort.Value = New Decimal(New Integer() {29000, 0, 0, 0})
        '
        'gbPosSettings
        '
        Me.gbPosSettings.Controls.Add(Me.ucCloseBillIp)
        Me.gbPosSettings.Controls.Add(Me.ucWaiterValIp)
        Me.gbPosSettings.Controls.Add(Me.Label21)
        Me.gbPosSettings.Controls.Add(Me.tbVatExtension)
        Me.gbPosSettings.Controls.Add(Me.lblWaiterValPrefix)
        Me.gbPosSettings.Controls.Add(Me.tbWaiterValidationPrefix)
        Me.gbPosSettings.Controls.Add(Me.lblCloseBillPrefix)
        Me.gbPosSettings.Controls.Add(Me.tbCloseBillPrefix)
        Me.gbPosSettings.Controls.Add(Me.Label9)
        Me.gbPosSettings.Controls.Add(Me.numWaiterValidationPort)
        Me.gbPosSettings.Controls.Add(Me.lblWaiterValExtn)
        Me.gbPosSettings.Controls.Add(Me.tbWaiterValidationExtension)
        Me.gbPosSettings.Controls.Add(Me.lblCloseBillExtn)
        Me.gbPosSettings.Controls.Add(Me.tbCloseBillExtension)
        Me.gbPosSettings.Controls.Add(Me.lblWaiterValPath)
        Me.gbPosSettings.Controls.Add(Me.tbWaiterValidationPath)
        Me.gbPosSettings.Controls.Add(Me.lblCloseBillPath)
        Me.gbPosSettings.Controls.Add(Me.tbCloseBillPath)
        Me.gbPosSettings.Controls.Add(Me.cbUseTextWaiterValidation)
        Me.gbPosSettings.Controls.Add(Me.cbUseTextCloseBill)
        Me.gbPosSettings.Controls.Add(Me.Label1)
        Me.gbPosSettings.Controls.Add(Me.Label2)
        Me.gbPosSettings.Controls.Add(Me.numVatPort)
        Me.gbPosSettings.Controls.Add(Me.Label4)
        Me.gbPosSettings.Controls.Add(Me.Label3)
        Me.gbPosSettings.Controls.Add(Me.numCloseBillPort)
        Me.gbPosSettings.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbPosSettings.Location = New System.Drawing.Point(3, 3)
        Me.gbPosSettings.Name = "gbPosSettings"
        Me.gbPosSettings.Size = New System.Drawing.Size(747, 176)
        Me.gbPosSettings.TabIndex = 0
        Me.gbPosSettings.TabStop = False
        Me.gbPosSettings.Text = "POS"
        '
        'ucCloseBillIp
        '
        Me.ucCloseBillIp.BackColor = System.Drawing.Color.White
        Me.ucCloseBillIp.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ucCloseBillIp.ErrorProvider = Nothing
        Me.ucCloseBillIp.IPAddress = "..."
        Me.ucCloseBillIp.Location = New System.Drawing.Point(134, 15)
        Me.ucCloseBillIp.Name = "ucCloseBillIp"
        Me.ucCloseBillIp.Size = New System.Drawing.Size(175, 25)
        Me.ucCloseBillIp.TabIndex = 28
        '
        'ucWaiterValIp
        '
        Me.ucWaiterValIp.BackColor = System.Drawing.Color.White
        Me.ucWaiterValIp.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ucWaiterValIp.ErrorProvider = Nothing
        Me.ucWaiterValIp.IPAddress = "..."
        Me.ucWaiterValIp.Location = New System.Drawing.Point(134, 80)
        Me.ucWaiterValIp.Margin = New System.Windows.Forms.Padding(4)
        Me.ucWaiterValIp.Name = "ucWaiterValIp"
        Me.ucWaiterValIp.Size = New System.Drawing.Size(175, 25)
        Me.ucWaiterValIp.TabIndex = 3
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(351, 144)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(49, 15)
        Me.Label21.TabIndex = 27
        Me.Label21.Text = "Vat Extn"
        '
        'tbVatExtension
        '
        Me.tbVatExtension.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbVatExtension.Location = New System.Drawing.Point(469, 140)
        Me.tbVatExtension.Name = "tbVatExtension"
        Me.tbVatExtension.Size = New System.Drawing.Size(62, 23)
        Me.tbVatExtension.TabIndex = 13
        Me.tbVatExtension.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblWaiterValPrefix
        '
        Me.lblWaiterValPrefix.AutoSize = True
        Me.lblWaiterValPrefix.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWaiterValPrefix.Location = New System.Drawing.Point(595, 114)
        Me.lblWaiterValPrefix.Name = "lblWaiterValPrefix"
        Me.lblWaiterValPrefix.Size = New System.Drawing.Size(36, 15)
        Me.lblWaiterValPrefix.TabIndex = 25
        Me.lblWaiterValPrefix.Text = "Prefix"
        '
        'tbWaiterValidationPrefix
        '
        Me.tbWaiterValidationPrefix.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbWaiterValidationPrefix.Location = New System.Drawing.Point(640, 111)
        Me.tbWaiterValidationPrefix.Name = "tbWaiterValidationPrefix"
        Me.tbWaiterValidationPrefix.Size = New System.Drawing.Size(62, 23)
        Me.tbWaiterValidationPrefix.TabIndex = 11
        Me.tbWaiterValidationPrefix.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblCloseBillPrefix
        '
        Me.lblCloseBillPrefix.AutoSize = True
        Me.lblCloseBillPrefix.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCloseBillPrefix.Location = New System.Drawing.Point(595, 54)
        Me.lblCloseBillPrefix.Name = "lblCloseBillPrefix"
        Me.lblCloseBillPrefix.Size = New System.Drawing.Size(36, 15)
        Me.lblCloseBillPrefix.TabIndex = 23
        Me.lblCloseBillPrefix.Text = "Prefix"
        '
        'tbCloseBillPrefix
        '
        Me.tbCloseBillPrefix.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbCloseBillPrefix.Location = New System.Drawing.Point(640, 51)
        Me.tbCloseBillPrefix.Name = "tbCloseBillPrefix"
        Me.tbCloseBillPrefix.Size = New System.Drawing.Size(62, 23)
        Me.tbCloseBillPrefix.TabIndex = 8
        Me.tbCloseBillPrefix.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(14, 113)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(85, 15)
        Me.Label9.TabIndex = 20
        Me.Label9.Text = "Waiter Val Port"
        '
        'numWaiterValidationPort
        '
        Me.numWaiterValidationPort.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.numWaiterValidationPort.Location = New System.Drawing.Point(134, 111)
        Me.numWaiterValidationPort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.numWaiterValidationPort.Name = "numWaiterValidationPort"
        Me.numWaiterValidationPort.Size = New System.Drawing.Size(113, 23)
        Me.numWaiterValidationPort.TabIndex = 4
        Me.numWaiterValidationPort.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.numWaiterValidationPort.Value = New Decimal(New Integer() {29000, 0, 0, 0})
        '
        'lblWaiterValExtn
        '
        Me.lblWaiterValExtn.AutoSize = True
        Me.lblWaiterValExtn.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWaiterValExtn.Location = New System.Drawing.Point(351, 113)
        Me.lblWaiterValExtn.Name = "lblWaiterValExtn"
        Me.lblWaiterValExtn.Size = New System.Drawing.Size(85, 15)
        Me.lblWaiterValExtn.TabIndex = 19
        Me.lblWaiterValExtn.Text = "Waiter Val Extn"
        '
        'tbWaiterValidationExtension
        '
        Me.tbWaiterValidationExtension.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbWaiterValidationExtension.Location = New System.Drawing.Point(469, 109)
        Me.tbWaiterValidationExtension.Name = "tbWaiterValidationExtension"
        Me.tbWaiterValidationExtension.Size = New System.Drawing.Size(62, 23)
        Me.tbWaiterValidationExtension.TabIndex = 10
        Me.tbWaiterValidationExtension.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblCloseBillExtn
        '
        Me.lblCloseBillExtn.AutoSize = True
        Me.lblCloseBillExtn.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCloseBillExtn.Location = New System.Drawing.Point(351, 54)
        Me.lblCloseBillExtn.Name = "lblCloseBillExtn"
        Me.lblCloseBillExtn.Size = New System.Drawing.Size(80, 15)
        Me.lblCloseBillExtn.TabIndex = 17
        Me.lblCloseBillExtn.Text = "Close Bill Extn"
        '
        'tbCloseBillExtension
        '
        Me.tbCloseBillExtension.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbCloseBillExtension.Location = New System.Drawing.Point(469, 51)
        Me.tbCloseBillExtension.Name = "tbCloseBillExtension"
        Me.tbCloseBillExtension.Size = New System.Drawing.Size(62, 23)
        Me.tbCloseBillExtension.TabIndex = 7
        Me.tbCloseBillExtension.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblWaiterValPath
        '
        Me.lblWaiterValPath.AutoSize = True
        Me.lblWaiterValPath.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWaiterValPath.Location = New System.Drawing.Point(351, 83)
        Me.lblWaiterValPath.Name = "lblWaiterValPath"
        Me.lblWaiterValPath.Size = New System.Drawing.Size(87, 15)
        Me.lblWaiterValPath.TabIndex = 15
        Me.lblWaiterValPath.Text = "Waiter Val Path"
        '
        'tbWaiterValidationPath
        '
        Me.tbWaiterValidationPath.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbWaiterValidationPath.Location = New System.Drawing.Point(469, 80)
        Me.tbWaiterValidationPath.Name = "tbWaiterValidationPath"
        Me.tbWaiterValidationPath.Size = New System.Drawing.Size(234, 23)
        Me.tbWaiterValidationPath.TabIndex = 9
        Me.tbWaiterValidationPath.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblCloseBillPath
        '
        Me.lblCloseBillPath.AutoSize = True
        Me.lblCloseBillPath.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCloseBillPath.Location = New System.Drawing.Point(351, 26)
        Me.lblCloseBillPath.Name = "lblCloseBillPath"
        Me.lblCloseBillPath.Size = New System.Drawing.Size(82, 15)
        Me.lblCloseBillPath.TabIndex = 13
        Me.lblCloseBillPath.Text = "Close Bill Path"
        '
        'tbCloseBillPath
        '
        Me.tbCloseBillPath.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbCloseBillPath.Location = New System.Drawing.Point(469, 22)
        Me.tbCloseBillPath.Name = "tbCloseBillPath"
        Me.tbCloseBillPath.Size = New System.Drawing.Size(234, 23)
        Me.tbCloseBillPath.TabIndex = 6
        Me.tbCloseBillPath.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'cbUseTextWaiterValidation
        '
        Me.cbUseTextWaiterValidation.AutoSize = True
        Me.cbUseTextWaiterValidation.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbUseTextWaiterValidation.Location = New System.Drawing.Point(257, 113)
        Me.cbUseTextWaiterValidation.Name = "cbUseTextWaiterValidation"
        Me.cbUseTextWaiterValidation.Size = New System.Drawing.Size(70, 19)
        Me.cbUseTextWaiterValidation.TabIndex = 5
        Me.cbUseTextWaiterValidation.Text = "Use Text"
        Me.cbUseTextWaiterValidation.UseVisualStyleBackColor = True
        '
        'cbUseTextCloseBill
        '
        Me.cbUseTextCloseBill.AutoSize = True
        Me.cbUseTextCloseBill.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbUseTextCloseBill.Location = New System.Drawing.Point(257, 54)
        Me.cbUseTextCloseBill.Name = "cbUseTextCloseBill"
        Me.cbUseTextCloseBill.Size = New System.Drawing.Size(70, 19)
        Me.cbUseTextCloseBill.TabIndex = 2
        Me.cbUseTextCloseBill.Text = "Use Text"
        Me.cbUseTextCloseBill.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(14, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(68, 15)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Close Bill IP"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(14, 55)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 15)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Close Bill Port"
        '
        'numVatPort
        '
        Me.numVatPort.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.numVatPort.Location = New System.Drawing.Point(134, 142)
        Me.numVatPort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.numVatPort.Name = "numVatPort"
        Me.numVatPort.Size = New System.Drawing.Size(113, 23)
        Me.numVatPort.TabIndex = 12
        Me.numVatPort.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.numVatPort.Value = New Decimal(New Integer() {29000, 0, 0, 0})
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(14, 83)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(73, 15)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Waiter Val IP"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(14, 144)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(54, 15)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "VAT Port"
        '
        'numCloseBillPort
        '
        Me.numCloseBillPort.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.numCloseBillPort.Location = New System.Drawing.Point(134, 51)
        Me.numCloseBillPort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.numCloseBillPort.Name = "numCloseBillPort"
        Me.numCloseBillPort.Size = New System.Drawing.Size(113, 23)
        Me.numCloseBillPort.TabIndex = 1
        Me.numCloseBillPort.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.numCloseBillPort.Value = New Decimal(New Integer() {29000, 0, 0, 0})
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'ucSettingsPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.pnlSettings)
        Me.Name = "ucSettingsPanel"
        Me.Size = New System.Drawing.Size(758, 415)
        Me.pnlSettings.ResumeLayout(False)
        Me.gbProgress.ResumeLayout(False)
        Me.gbProgress.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.numEntrypointPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbPosSettings.ResumeLayout(False)
        Me.gbPosSettings.PerformLayout()
        CType(Me.numWaiterValidationPort, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numVatPort, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numCloseBillPort, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlSettings As System.Windows.Forms.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents tbInputFileExtension As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents tbInputFilePath As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents numEntrypointPort As System.Windows.Forms.NumericUpDown
    Friend WithEvents gbPosSettings As System.Windows.Forms.GroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents numWaiterValidationPort As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblCloseBillExtn As System.Windows.Forms.Label
    Friend WithEvents tbCloseBillExtension As System.Windows.Forms.TextBox
    Friend WithEvents lblCloseBillPath As System.Windows.Forms.Label
    Friend WithEvents tbCloseBillPath As System.Windows.Forms.TextBox
    Friend WithEvents cbUseTextWaiterValidation As System.Windows.Forms.CheckBox
    Friend WithEvents cbUseTextCloseBill As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents numVatPort As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents numCloseBillPort As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents tbOutputExtension As System.Windows.Forms.TextBox
    Friend WithEvents lblCloseBillPrefix As System.Windows.Forms.Label
    Friend WithEvents tbCloseBillPrefix As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents tbVatExtension As System.Windows.Forms.TextBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents gbProgress As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents tbLoggingPath As System.Windows.Forms.TextBox
    Friend WithEvents lblWaiterValPrefix As System.Windows.Forms.Label
    Friend WithEvents tbWaiterValidationPrefix As System.Windows.Forms.TextBox
    Friend WithEvents lblWaiterValExtn As System.Windows.Forms.Label
    Friend WithEvents tbWaiterValidationExtension As System.Windows.Forms.TextBox
    Friend WithEvents lblWaiterValPath As System.Windows.Forms.Label
    Friend WithEvents tbWaiterValidationPath As System.Windows.Forms.TextBox
    Friend WithEvents ucWaiterValIp As PaymentManagerUI.ucIPAddress
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents ucCloseBillIp As PaymentManagerUI.ucIPAddress
    Friend WithEvents cbLegacyMode As System.Windows.Forms.CheckBox

End Class
