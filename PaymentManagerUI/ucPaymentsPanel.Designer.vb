<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucPaymentsPanel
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
        Me.PaymentDetailsPanel = New System.Windows.Forms.Panel()
        Me.PaymentListPanel = New PaymentManagerUI.ucPaymentListPanel(Me.components)
        Me.ScrollPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ScrollPanel
        '
        Me.ScrollPanel.AutoScroll = True
        Me.ScrollPanel.Controls.Add(Me.PaymentListPanel)
        Me.ScrollPanel.Location = New System.Drawing.Point(12, 23)
        Me.ScrollPanel.Name = "ScrollPanel"
        Me.ScrollPanel.Size = New System.Drawing.Size(346, 369)
        Me.ScrollPanel.TabIndex = 8
        '
        'PaymentDetailsPanel
        '
        Me.PaymentDetailsPanel.Location = New System.Drawing.Point(384, 53)
        Me.PaymentDetailsPanel.Name = "PaymentDetailsPanel"
        Me.PaymentDetailsPanel.Size = New System.Drawing.Size(363, 284)
        Me.PaymentDetailsPanel.TabIndex = 7
        '
        'PaymentListPanel
        '
        Me.PaymentListPanel.AutoSize = True
        Me.PaymentListPanel.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.PaymentListPanel.Location = New System.Drawing.Point(4, 4)
        Me.PaymentListPanel.MaximumSize = New System.Drawing.Size(297, 0)
        Me.PaymentListPanel.Name = "PaymentListPanel"
        Me.PaymentListPanel.SelectedItem = Nothing
        Me.PaymentListPanel.Size = New System.Drawing.Size(297, 0)
        Me.PaymentListPanel.TabIndex = 0
        '
        'ucPaymentsPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ScrollPanel)
        Me.Controls.Add(Me.PaymentDetailsPanel)
        Me.Name = "ucPaymentsPanel"
        Me.Size = New System.Drawing.Size(758, 415)
        Me.ScrollPanel.ResumeLayout(False)
        Me.ScrollPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ScrollPanel As System.Windows.Forms.Panel
    Friend WithEvents PaymentDetailsPanel As System.Windows.Forms.Panel
    Friend WithEvents PaymentListPanel As PaymentManagerUI.ucPaymentListPanel

End Class
