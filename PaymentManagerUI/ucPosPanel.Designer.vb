<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucPosPanel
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
        Me.ScrollPanel = New System.Windows.Forms.Panel()
        Me.PosDetailsPanel = New System.Windows.Forms.Panel()
        Me.PosListPanel = New PaymentManagerUI.ucPosListPanel(Me.components)
        Me.ScrollPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ScrollPanel
        '
        Me.ScrollPanel.AutoScroll = True
        Me.ScrollPanel.Controls.Add(Me.PosListPanel)
        Me.ScrollPanel.Location = New System.Drawing.Point(11, 23)
        Me.ScrollPanel.Name = "ScrollPanel"
        Me.ScrollPanel.Size = New System.Drawing.Size(346, 369)
        Me.ScrollPanel.TabIndex = 6
        '
        'PosDetailsPanel
        '
        Me.PosDetailsPanel.Location = New System.Drawing.Point(423, 53)
        Me.PosDetailsPanel.Name = "PosDetailsPanel"
        Me.PosDetailsPanel.Size = New System.Drawing.Size(323, 284)
        Me.PosDetailsPanel.TabIndex = 5
        '
        'PosListPanel
        '
        Me.PosListPanel.AutoSize = True
        Me.PosListPanel.Location = New System.Drawing.Point(3, 3)
        Me.PosListPanel.Name = "PosListPanel"
        Me.PosListPanel.Padding = New System.Windows.Forms.Padding(0, 0, 0, 1)
        Me.PosListPanel.SelectedItem = Nothing
        Me.PosListPanel.Size = New System.Drawing.Size(297, 311)
        Me.PosListPanel.TabIndex = 3
        '
        'ucPosPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ScrollPanel)
        Me.Controls.Add(Me.PosDetailsPanel)
        Me.Name = "ucPosPanel"
        Me.Size = New System.Drawing.Size(758, 415)
        Me.ScrollPanel.ResumeLayout(False)
        Me.ScrollPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ScrollPanel As System.Windows.Forms.Panel
    Friend WithEvents PosListPanel As PaymentManagerUI.ucPosListPanel
    Friend WithEvents PosDetailsPanel As Panel
End Class
