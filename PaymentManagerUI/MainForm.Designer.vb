<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.pnlMenu = New System.Windows.Forms.Panel()
        Me.pbPaymentManagerLogo = New System.Windows.Forms.PictureBox()
        Me.spltBtnMenuPos = New VIBlend.WinForms.Controls.vSplitButton()
        Me.btnMenuTerminals = New VIBlend.WinForms.Controls.vButton()
        Me.btnMenuPayments = New VIBlend.WinForms.Controls.vButton()
        Me.btnMenuLog = New VIBlend.WinForms.Controls.vButton()
        Me.btnMenuSettings = New VIBlend.WinForms.Controls.vButton()
        Me.pnlContent = New System.Windows.Forms.Panel()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.pnlLogContentHolder = New System.Windows.Forms.Panel()
        Me.pnlContentHolder = New System.Windows.Forms.Panel()
        Me.pnlMenu.SuspendLayout()
        CType(Me.pbPaymentManagerLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlContent.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlLogContentHolder.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlMenu
        '
        Me.pnlMenu.Controls.Add(Me.pbPaymentManagerLogo)
        Me.pnlMenu.Controls.Add(Me.spltBtnMenuPos)
        Me.pnlMenu.Controls.Add(Me.btnMenuTerminals)
        Me.pnlMenu.Controls.Add(Me.btnMenuPayments)
        Me.pnlMenu.Controls.Add(Me.btnMenuLog)
        Me.pnlMenu.Controls.Add(Me.btnMenuSettings)
        Me.pnlMenu.Location = New System.Drawing.Point(-1, -1)
        Me.pnlMenu.Name = "pnlMenu"
        Me.pnlMenu.Size = New System.Drawing.Size(796, 94)
        Me.pnlMenu.TabIndex = 0
        '
        'pbPaymentManagerLogo
        '
        Me.pbPaymentManagerLogo.BackColor = System.Drawing.Color.Transparent
        Me.pbPaymentManagerLogo.Image = CType(resources.GetObject("pbPaymentManagerLogo.Image"), System.Drawing.Image)
        Me.pbPaymentManagerLogo.Location = New System.Drawing.Point(641, 25)
        Me.pbPaymentManagerLogo.Name = "pbPaymentManagerLogo"
        Me.pbPaymentManagerLogo.Size = New System.Drawing.Size(142, 45)
        Me.pbPaymentManagerLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbPaymentManagerLogo.TabIndex = 4
        Me.pbPaymentManagerLogo.TabStop = False
        '
        'spltBtnMenuPos
        '
        Me.spltBtnMenuPos.BackColor = System.Drawing.Color.Transparent
        Me.spltBtnMenuPos.BorderStyle = VIBlend.WinForms.Controls.ButtonBorderStyle.Sharp
        Me.spltBtnMenuPos.DropDownButtonWidth = 12
        Me.spltBtnMenuPos.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.spltBtnMenuPos.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.spltBtnMenuPos.HoverEffectsEnabled = True
        Me.spltBtnMenuPos.Image = CType(resources.GetObject("spltBtnMenuPos.Image"), System.Drawing.Image)
        Me.spltBtnMenuPos.ImageAbsolutePosition = New System.Drawing.Point(0, 0)
        Me.spltBtnMenuPos.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.spltBtnMenuPos.Location = New System.Drawing.Point(18, 13)
        Me.spltBtnMenuPos.Name = "spltBtnMenuPos"
        Me.spltBtnMenuPos.PaintDefaultStateFill = False
        Me.spltBtnMenuPos.RoundedCornersMask = CType(15, Byte)
        Me.spltBtnMenuPos.RoundedCornersRadius = 1
        Me.spltBtnMenuPos.Size = New System.Drawing.Size(75, 70)
        Me.spltBtnMenuPos.StyleKey = "SplitButton"
        Me.spltBtnMenuPos.TabIndex = 21
        Me.spltBtnMenuPos.Text = "POS"
        Me.spltBtnMenuPos.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.spltBtnMenuPos.UseThemeTextColor = False
        Me.spltBtnMenuPos.UseVisualStyleBackColor = False
        Me.spltBtnMenuPos.VIBlendTheme = VIBlend.Utilities.VIBLEND_THEME.[DEFAULT]
        '
        'btnMenuTerminals
        '
        Me.btnMenuTerminals.AllowAnimations = True
        Me.btnMenuTerminals.BackColor = System.Drawing.Color.Transparent
        Me.btnMenuTerminals.BorderStyle = VIBlend.WinForms.Controls.ButtonBorderStyle.Sharp
        Me.btnMenuTerminals.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMenuTerminals.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMenuTerminals.HoverEffectsEnabled = True
        Me.btnMenuTerminals.Image = CType(resources.GetObject("btnMenuTerminals.Image"), System.Drawing.Image)
        Me.btnMenuTerminals.ImageAbsolutePosition = New System.Drawing.Point(0, 0)
        Me.btnMenuTerminals.ImageAlign = System.Drawing.ContentAlignment.TopRight
        Me.btnMenuTerminals.Location = New System.Drawing.Point(332, 13)
        Me.btnMenuTerminals.Name = "btnMenuTerminals"
        Me.btnMenuTerminals.PaintDefaultFill = False
        Me.btnMenuTerminals.RoundedCornersMask = CType(15, Byte)
        Me.btnMenuTerminals.RoundedCornersRadius = 1
        Me.btnMenuTerminals.Size = New System.Drawing.Size(75, 70)
        Me.btnMenuTerminals.TabIndex = 19
        Me.btnMenuTerminals.Text = "   Terminals"
        Me.btnMenuTerminals.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnMenuTerminals.UseThemeTextColor = False
        Me.btnMenuTerminals.UseVisualStyleBackColor = False
        Me.btnMenuTerminals.VIBlendTheme = VIBlend.Utilities.VIBLEND_THEME.[DEFAULT]
        '
        'btnMenuPayments
        '
        Me.btnMenuPayments.AllowAnimations = True
        Me.btnMenuPayments.BackColor = System.Drawing.Color.Transparent
        Me.btnMenuPayments.BorderStyle = VIBlend.WinForms.Controls.ButtonBorderStyle.Sharp
        Me.btnMenuPayments.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMenuPayments.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMenuPayments.HoverEffectsEnabled = True
        Me.btnMenuPayments.Image = CType(resources.GetObject("btnMenuPayments.Image"), System.Drawing.Image)
        Me.btnMenuPayments.ImageAbsolutePosition = New System.Drawing.Point(0, 0)
        Me.btnMenuPayments.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnMenuPayments.Location = New System.Drawing.Point(95, 13)
        Me.btnMenuPayments.Name = "btnMenuPayments"
        Me.btnMenuPayments.PaintDefaultFill = False
        Me.btnMenuPayments.RoundedCornersMask = CType(15, Byte)
        Me.btnMenuPayments.RoundedCornersRadius = 1
        Me.btnMenuPayments.Size = New System.Drawing.Size(75, 70)
        Me.btnMenuPayments.TabIndex = 15
        Me.btnMenuPayments.Text = "Payments"
        Me.btnMenuPayments.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnMenuPayments.UseThemeTextColor = False
        Me.btnMenuPayments.UseVisualStyleBackColor = False
        Me.btnMenuPayments.VIBlendTheme = VIBlend.Utilities.VIBLEND_THEME.[DEFAULT]
        '
        'btnMenuLog
        '
        Me.btnMenuLog.AllowAnimations = True
        Me.btnMenuLog.BackColor = System.Drawing.Color.Transparent
        Me.btnMenuLog.BorderStyle = VIBlend.WinForms.Controls.ButtonBorderStyle.Sharp
        Me.btnMenuLog.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMenuLog.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMenuLog.HoverEffectsEnabled = True
        Me.btnMenuLog.Image = CType(resources.GetObject("btnMenuLog.Image"), System.Drawing.Image)
        Me.btnMenuLog.ImageAbsolutePosition = New System.Drawing.Point(0, 0)
        Me.btnMenuLog.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnMenuLog.Location = New System.Drawing.Point(252, 13)
        Me.btnMenuLog.Name = "btnMenuLog"
        Me.btnMenuLog.PaintDefaultFill = False
        Me.btnMenuLog.RoundedCornersMask = CType(15, Byte)
        Me.btnMenuLog.RoundedCornersRadius = 1
        Me.btnMenuLog.Size = New System.Drawing.Size(75, 70)
        Me.btnMenuLog.TabIndex = 18
        Me.btnMenuLog.Text = "Logs"
        Me.btnMenuLog.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnMenuLog.UseThemeTextColor = False
        Me.btnMenuLog.UseVisualStyleBackColor = False
        Me.btnMenuLog.VIBlendTheme = VIBlend.Utilities.VIBLEND_THEME.[DEFAULT]
        '
        'btnMenuSettings
        '
        Me.btnMenuSettings.AllowAnimations = True
        Me.btnMenuSettings.BackColor = System.Drawing.Color.Transparent
        Me.btnMenuSettings.BorderStyle = VIBlend.WinForms.Controls.ButtonBorderStyle.Sharp
        Me.btnMenuSettings.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMenuSettings.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMenuSettings.HoverEffectsEnabled = True
        Me.btnMenuSettings.Image = CType(resources.GetObject("btnMenuSettings.Image"), System.Drawing.Image)
        Me.btnMenuSettings.ImageAbsolutePosition = New System.Drawing.Point(0, 0)
        Me.btnMenuSettings.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnMenuSettings.Location = New System.Drawing.Point(176, 13)
        Me.btnMenuSettings.Name = "btnMenuSettings"
        Me.btnMenuSettings.PaintDefaultFill = False
        Me.btnMenuSettings.RoundedCornersMask = CType(15, Byte)
        Me.btnMenuSettings.RoundedCornersRadius = 1
        Me.btnMenuSettings.Size = New System.Drawing.Size(75, 70)
        Me.btnMenuSettings.TabIndex = 17
        Me.btnMenuSettings.Text = "Settings"
        Me.btnMenuSettings.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnMenuSettings.UseThemeTextColor = False
        Me.btnMenuSettings.UseVisualStyleBackColor = False
        Me.btnMenuSettings.VIBlendTheme = VIBlend.Utilities.VIBLEND_THEME.[DEFAULT]
        '
        'pnlContent
        '
        Me.pnlContent.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlContent.Controls.Add(Me.PictureBox2)
        Me.pnlContent.Controls.Add(Me.pnlLogContentHolder)
        Me.pnlContent.Location = New System.Drawing.Point(-2, 91)
        Me.pnlContent.Name = "pnlContent"
        Me.pnlContent.Size = New System.Drawing.Size(796, 432)
        Me.pnlContent.TabIndex = 1
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(601, 356)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(181, 61)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 0
        Me.PictureBox2.TabStop = False
        '
        'pnlLogContentHolder
        '
        Me.pnlLogContentHolder.Controls.Add(Me.pnlContentHolder)
        Me.pnlLogContentHolder.Location = New System.Drawing.Point(24, 3)
        Me.pnlLogContentHolder.Name = "pnlLogContentHolder"
        Me.pnlLogContentHolder.Size = New System.Drawing.Size(758, 414)
        Me.pnlLogContentHolder.TabIndex = 3
        '
        'pnlContentHolder
        '
        Me.pnlContentHolder.Location = New System.Drawing.Point(0, 2)
        Me.pnlContentHolder.Name = "pnlContentHolder"
        Me.pnlContentHolder.Size = New System.Drawing.Size(758, 412)
        Me.pnlContentHolder.TabIndex = 2
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(794, 522)
        Me.Controls.Add(Me.pnlContent)
        Me.Controls.Add(Me.pnlMenu)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Payment Manager"
        Me.pnlMenu.ResumeLayout(False)
        CType(Me.pbPaymentManagerLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlContent.ResumeLayout(False)
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlLogContentHolder.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlMenu As System.Windows.Forms.Panel
    Friend WithEvents pnlContent As System.Windows.Forms.Panel
    Friend WithEvents UcMenuIcon4 As PaymentManagerUI.ucMenuPos
    Friend WithEvents UcMenuIcon3 As PaymentManagerUI.ucMenuPos
    Friend WithEvents UcMenuIcon2 As PaymentManagerUI.ucMenuPos
    Friend WithEvents UcMenuIcon1 As PaymentManagerUI.ucMenuPos
    Friend WithEvents pbPaymentManagerLogo As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents btnMenuPayments As VIBlend.WinForms.Controls.vButton
    Friend WithEvents btnMenuTerminals As VIBlend.WinForms.Controls.vButton
    Friend WithEvents btnMenuLog As VIBlend.WinForms.Controls.vButton
    Friend WithEvents btnMenuSettings As VIBlend.WinForms.Controls.vButton
    Friend WithEvents pnlContentHolder As System.Windows.Forms.Panel
    Friend WithEvents pnlLogContentHolder As System.Windows.Forms.Panel
    Friend WithEvents spltBtnMenuPos As VIBlend.WinForms.Controls.vSplitButton

End Class
