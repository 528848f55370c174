<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucTerminalPanel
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
        Me.TerminalListPanel = New PaymentManagerUI.ucTerminalListPanel()
        Me.ScrollPanel = New System.Windows.Forms.Panel()
        Me.UcTerminalListPanel1 = New PaymentManagerUI.ucTerminalListPanel()
        Me.ScrollPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'TerminalListPanel
        '
        Me.TerminalListPanel.AutoSize = True
        Me.TerminalListPanel.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.TerminalListPanel.Location = New System.Drawing.Point(3, 3)
        Me.TerminalListPanel.MaximumSize = New System.Drawing.Size(297, 0)
        Me.TerminalListPanel.Name = "TerminalListPanel"
        Me.TerminalListPanel.SelectedItem = Nothing
        Me.TerminalListPanel.Size = New System.Drawing.Size(297, 0)
        Me.TerminalListPanel.TabIndex = 0
        '
        'ScrollPanel
        '
        Me.ScrollPanel.AutoScroll = True
        Me.ScrollPanel.Controls.Add(Me.UcTerminalListPanel1)
        Me.ScrollPanel.Controls.Add(Me.TerminalListPanel)
        Me.ScrollPanel.Location = New System.Drawing.Point(12, 23)
        Me.ScrollPanel.Name = "ScrollPanel"
        Me.ScrollPanel.Size = New System.Drawing.Size(346, 369)
        Me.ScrollPanel.TabIndex = 9
        '
        'UcTerminalListPanel1
        '
        Me.UcTerminalListPanel1.Location = New System.Drawing.Point(3, 3)
        Me.UcTerminalListPanel1.MaximumSize = New System.Drawing.Size(297, 0)
        Me.UcTerminalListPanel1.Name = "UcTerminalListPanel1"
        Me.UcTerminalListPanel1.SelectedItem = Nothing
        Me.UcTerminalListPanel1.Size = New System.Drawing.Size(297, 0)
        Me.UcTerminalListPanel1.TabIndex = 1
        '
        'ucTerminalPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ScrollPanel)
        Me.Name = "ucTerminalPanel"
        Me.Size = New System.Drawing.Size(758, 415)
        Me.ScrollPanel.ResumeLayout(False)
        Me.ScrollPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TerminalListPanel As PaymentManagerUI.ucTerminalListPanel
    Friend WithEvents ScrollPanel As System.Windows.Forms.Panel
    Friend WithEvents UcTerminalListPanel1 As PaymentManagerUI.ucTerminalListPanel

End Class
