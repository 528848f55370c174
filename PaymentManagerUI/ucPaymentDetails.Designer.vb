<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucPaymentDetails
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucPaymentDetails))
        Me.tbProcessedBy = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tbLodgedBy = New System.Windows.Forms.TextBox()
        Me.tbStatus = New System.Windows.Forms.TextBox()
        Me.tbBillAmount = New System.Windows.Forms.TextBox()
        Me.tbReference = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblPosName = New System.Windows.Forms.Label()
        Me.pbPaymentStatus = New System.Windows.Forms.PictureBox()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnUnlock = New System.Windows.Forms.Button()
        Me.btnLock = New System.Windows.Forms.Button()
        CType(Me.pbPaymentStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tbProcessedBy
        '
        Me.tbProcessedBy.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbProcessedBy.Location = New System.Drawing.Point(121, 185)
        Me.tbProcessedBy.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.tbProcessedBy.Name = "tbProcessedBy"
        Me.tbProcessedBy.ReadOnly = True
        Me.tbProcessedBy.Size = New System.Drawing.Size(174, 25)
        Me.tbProcessedBy.TabIndex = 30
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(17, 188)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(85, 17)
        Me.Label4.TabIndex = 29
        Me.Label4.Text = "Processed By"
        '
        'tbLodgedBy
        '
        Me.tbLodgedBy.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbLodgedBy.Location = New System.Drawing.Point(121, 144)
        Me.tbLodgedBy.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.tbLodgedBy.Name = "tbLodgedBy"
        Me.tbLodgedBy.ReadOnly = True
        Me.tbLodgedBy.Size = New System.Drawing.Size(174, 25)
        Me.tbLodgedBy.TabIndex = 28
        '
        'tbStatus
        '
        Me.tbStatus.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbStatus.Location = New System.Drawing.Point(121, 107)
        Me.tbStatus.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.tbStatus.Name = "tbStatus"
        Me.tbStatus.ReadOnly = True
        Me.tbStatus.Size = New System.Drawing.Size(139, 25)
        Me.tbStatus.TabIndex = 27
        '
        'tbBillAmount
        '
        Me.tbBillAmount.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbBillAmount.Location = New System.Drawing.Point(121, 68)
        Me.tbBillAmount.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.tbBillAmount.Name = "tbBillAmount"
        Me.tbBillAmount.ReadOnly = True
        Me.tbBillAmount.Size = New System.Drawing.Size(174, 25)
        Me.tbBillAmount.TabIndex = 26
        '
        'tbReference
        '
        Me.tbReference.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbReference.Location = New System.Drawing.Point(121, 30)
        Me.tbReference.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.tbReference.Name = "tbReference"
        Me.tbReference.ReadOnly = True
        Me.tbReference.Size = New System.Drawing.Size(174, 25)
        Me.tbReference.TabIndex = 25
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(17, 147)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(70, 17)
        Me.Label3.TabIndex = 24
        Me.Label3.Text = "Lodged By"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(17, 109)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(43, 17)
        Me.Label2.TabIndex = 23
        Me.Label2.Text = "Status"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(17, 71)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(73, 17)
        Me.Label1.TabIndex = 22
        Me.Label1.Text = "Bill Amount"
        '
        'lblPosName
        '
        Me.lblPosName.AutoSize = True
        Me.lblPosName.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPosName.Location = New System.Drawing.Point(17, 33)
        Me.lblPosName.Name = "lblPosName"
        Me.lblPosName.Size = New System.Drawing.Size(66, 17)
        Me.lblPosName.TabIndex = 21
        Me.lblPosName.Text = "Reference"
        '
        'pbPaymentStatus
        '
        Me.pbPaymentStatus.Image = CType(resources.GetObject("pbPaymentStatus.Image"), System.Drawing.Image)
        Me.pbPaymentStatus.Location = New System.Drawing.Point(266, 106)
        Me.pbPaymentStatus.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.pbPaymentStatus.Name = "pbPaymentStatus"
        Me.pbPaymentStatus.Size = New System.Drawing.Size(29, 25)
        Me.pbPaymentStatus.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbPaymentStatus.TabIndex = 31
        Me.pbPaymentStatus.TabStop = False
        '
        'btnDelete
        '
        Me.btnDelete.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelete.Location = New System.Drawing.Point(213, 227)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(84, 23)
        Me.btnDelete.TabIndex = 34
        Me.btnDelete.Text = "Delete"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnUnlock
        '
        Me.btnUnlock.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUnlock.Location = New System.Drawing.Point(115, 227)
        Me.btnUnlock.Name = "btnUnlock"
        Me.btnUnlock.Size = New System.Drawing.Size(84, 23)
        Me.btnUnlock.TabIndex = 33
        Me.btnUnlock.Text = "Unlock"
        Me.btnUnlock.UseVisualStyleBackColor = True
        '
        'btnLock
        '
        Me.btnLock.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLock.Location = New System.Drawing.Point(15, 227)
        Me.btnLock.Name = "btnLock"
        Me.btnLock.Size = New System.Drawing.Size(84, 23)
        Me.btnLock.TabIndex = 32
        Me.btnLock.Text = "Lock"
        Me.btnLock.UseVisualStyleBackColor = True
        '
        'ucPaymentDetails
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 17.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnUnlock)
        Me.Controls.Add(Me.btnLock)
        Me.Controls.Add(Me.pbPaymentStatus)
        Me.Controls.Add(Me.tbProcessedBy)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.tbLodgedBy)
        Me.Controls.Add(Me.tbStatus)
        Me.Controls.Add(Me.tbBillAmount)
        Me.Controls.Add(Me.tbReference)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblPosName)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "ucPaymentDetails"
        Me.Size = New System.Drawing.Size(313, 274)
        CType(Me.pbPaymentStatus, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbProcessedBy As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents tbLodgedBy As System.Windows.Forms.TextBox
    Friend WithEvents tbStatus As System.Windows.Forms.TextBox
    Friend WithEvents tbBillAmount As System.Windows.Forms.TextBox
    Friend WithEvents tbReference As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblPosName As System.Windows.Forms.Label
    Friend WithEvents pbPaymentStatus As System.Windows.Forms.PictureBox
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnUnlock As System.Windows.Forms.Button
    Friend WithEvents btnLock As System.Windows.Forms.Button

End Class
