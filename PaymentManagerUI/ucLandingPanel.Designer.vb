<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucLandingPanel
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
        Me.gbContact = New System.Windows.Forms.GroupBox()
        Me.tbContactInformation = New System.Windows.Forms.TextBox()
        Me.gbAbout = New System.Windows.Forms.GroupBox()
        Me.lblAbout = New System.Windows.Forms.Label()
        Me.gbContact.SuspendLayout()
        Me.gbAbout.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbContact
        '
        Me.gbContact.Controls.Add(Me.tbContactInformation)
        Me.gbContact.Location = New System.Drawing.Point(46, 165)
        Me.gbContact.Name = "gbContact"
        Me.gbContact.Size = New System.Drawing.Size(235, 125)
        Me.gbContact.TabIndex = 3
        Me.gbContact.TabStop = False
        Me.gbContact.Text = "Contact"
        '
        'tbContactInformation
        '
        Me.tbContactInformation.AcceptsReturn = True
        Me.tbContactInformation.Location = New System.Drawing.Point(6, 16)
        Me.tbContactInformation.Multiline = True
        Me.tbContactInformation.Name = "tbContactInformation"
        Me.tbContactInformation.ReadOnly = True
        Me.tbContactInformation.Size = New System.Drawing.Size(223, 104)
        Me.tbContactInformation.TabIndex = 0
        '
        'gbAbout
        '
        Me.gbAbout.Controls.Add(Me.lblAbout)
        Me.gbAbout.Location = New System.Drawing.Point(46, 69)
        Me.gbAbout.Name = "gbAbout"
        Me.gbAbout.Size = New System.Drawing.Size(235, 76)
        Me.gbAbout.TabIndex = 5
        Me.gbAbout.TabStop = False
        Me.gbAbout.Text = "About"
        '
        'lblAbout
        '
        Me.lblAbout.AutoSize = True
        Me.lblAbout.Location = New System.Drawing.Point(7, 22)
        Me.lblAbout.Name = "lblAbout"
        Me.lblAbout.Size = New System.Drawing.Size(0, 13)
        Me.lblAbout.TabIndex = 0
        '
        'ucLandingPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Controls.Add(Me.gbAbout)
        Me.Controls.Add(Me.gbContact)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "ucLandingPanel"
        Me.Size = New System.Drawing.Size(758, 415)
        Me.gbContact.ResumeLayout(False)
        Me.gbContact.PerformLayout()
        Me.gbAbout.ResumeLayout(False)
        Me.gbAbout.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbContact As System.Windows.Forms.GroupBox
    Friend WithEvents tbContactInformation As System.Windows.Forms.TextBox
    Friend WithEvents gbAbout As System.Windows.Forms.GroupBox
    Friend WithEvents lblAbout As System.Windows.Forms.Label

End Class
