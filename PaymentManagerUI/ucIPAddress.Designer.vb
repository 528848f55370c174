<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucIPAddress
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
        Me.tbDot3 = New System.Windows.Forms.TextBox
        Me.tbDot2 = New System.Windows.Forms.TextBox
        Me.tbDot1 = New System.Windows.Forms.TextBox
        Me.tbBlock4 = New System.Windows.Forms.TextBox
        Me.tbBlock3 = New System.Windows.Forms.TextBox
        Me.tbBlock2 = New System.Windows.Forms.TextBox
        Me.tbBlock1 = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'tbDot3
        '
        Me.tbDot3.BackColor = System.Drawing.SystemColors.Window
        Me.tbDot3.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbDot3.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbDot3.Location = New System.Drawing.Point(110, 0)
        Me.tbDot3.Multiline = True
        Me.tbDot3.Name = "tbDot3"
        Me.tbDot3.ReadOnly = True
        Me.tbDot3.Size = New System.Drawing.Size(10, 25)
        Me.tbDot3.TabIndex = 13
        Me.tbDot3.TabStop = False
        Me.tbDot3.Text = "."
        Me.tbDot3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'tbDot2
        '
        Me.tbDot2.BackColor = System.Drawing.SystemColors.Window
        Me.tbDot2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbDot2.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbDot2.Location = New System.Drawing.Point(70, 0)
        Me.tbDot2.Multiline = True
        Me.tbDot2.Name = "tbDot2"
        Me.tbDot2.ReadOnly = True
        Me.tbDot2.Size = New System.Drawing.Size(10, 25)
        Me.tbDot2.TabIndex = 12
        Me.tbDot2.TabStop = False
        Me.tbDot2.Text = "."
        Me.tbDot2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'tbDot1
        '
        Me.tbDot1.BackColor = System.Drawing.SystemColors.Window
        Me.tbDot1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbDot1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbDot1.Location = New System.Drawing.Point(30, 0)
        Me.tbDot1.Multiline = True
        Me.tbDot1.Name = "tbDot1"
        Me.tbDot1.ReadOnly = True
        Me.tbDot1.Size = New System.Drawing.Size(10, 25)
        Me.tbDot1.TabIndex = 11
        Me.tbDot1.TabStop = False
        Me.tbDot1.Text = "."
        Me.tbDot1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'tbBlock4
        '
        Me.tbBlock4.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbBlock4.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbBlock4.Location = New System.Drawing.Point(120, 0)
        Me.tbBlock4.Multiline = True
        Me.tbBlock4.Name = "tbBlock4"
        Me.tbBlock4.Size = New System.Drawing.Size(30, 25)
        Me.tbBlock4.TabIndex = 4
        Me.tbBlock4.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'tbBlock3
        '
        Me.tbBlock3.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbBlock3.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbBlock3.Location = New System.Drawing.Point(80, 0)
        Me.tbBlock3.Multiline = True
        Me.tbBlock3.Name = "tbBlock3"
        Me.tbBlock3.Size = New System.Drawing.Size(30, 25)
        Me.tbBlock3.TabIndex = 3
        Me.tbBlock3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'tbBlock2
        '
        Me.tbBlock2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbBlock2.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbBlock2.Location = New System.Drawing.Point(40, 0)
        Me.tbBlock2.Multiline = True
        Me.tbBlock2.Name = "tbBlock2"
        Me.tbBlock2.Size = New System.Drawing.Size(30, 25)
        Me.tbBlock2.TabIndex = 2
        Me.tbBlock2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'tbBlock1
        '
        Me.tbBlock1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbBlock1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbBlock1.Location = New System.Drawing.Point(0, 0)
        Me.tbBlock1.Multiline = True
        Me.tbBlock1.Name = "tbBlock1"
        Me.tbBlock1.Size = New System.Drawing.Size(30, 25)
        Me.tbBlock1.TabIndex = 1
        Me.tbBlock1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'ucIPAddress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.tbDot3)
        Me.Controls.Add(Me.tbDot2)
        Me.Controls.Add(Me.tbDot1)
        Me.Controls.Add(Me.tbBlock4)
        Me.Controls.Add(Me.tbBlock3)
        Me.Controls.Add(Me.tbBlock2)
        Me.Controls.Add(Me.tbBlock1)
        Me.Name = "ucIPAddress"
        Me.Size = New System.Drawing.Size(175, 25)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbDot3 As System.Windows.Forms.TextBox
    Friend WithEvents tbDot2 As System.Windows.Forms.TextBox
    Friend WithEvents tbDot1 As System.Windows.Forms.TextBox
    Friend WithEvents tbBlock4 As System.Windows.Forms.TextBox
    Friend WithEvents tbBlock3 As System.Windows.Forms.TextBox
    Friend WithEvents tbBlock2 As System.Windows.Forms.TextBox
    Friend WithEvents tbBlock1 As System.Windows.Forms.TextBox

End Class
