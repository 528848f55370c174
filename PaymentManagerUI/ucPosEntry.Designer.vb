<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucPosEntry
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucPosEntry))
        Me.lblPosName = New System.Windows.Forms.Label()
        Me.lblPosId = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.shapeStatus = New Microsoft.VisualBasic.PowerPacks.OvalShape()
        Me.pbxDelete = New System.Windows.Forms.PictureBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbxDelete, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblPosName
        '
        Me.lblPosName.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPosName.Location = New System.Drawing.Point(52, 29)
        Me.lblPosName.Name = "lblPosName"
        Me.lblPosName.Size = New System.Drawing.Size(145, 26)
        Me.lblPosName.TabIndex = 0
        Me.lblPosName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPosId
        '
        Me.lblPosId.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPosId.Location = New System.Drawing.Point(52, 6)
        Me.lblPosId.Name = "lblPosId"
        Me.lblPosId.Size = New System.Drawing.Size(57, 23)
        Me.lblPosId.TabIndex = 1
        Me.lblPosId.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(4, 8)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 31)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 2
        Me.PictureBox1.TabStop = False
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.shapeStatus})
        Me.ShapeContainer1.Size = New System.Drawing.Size(279, 55)
        Me.ShapeContainer1.TabIndex = 3
        Me.ShapeContainer1.TabStop = False
        '
        'shapeStatus
        '
        Me.shapeStatus.BorderColor = System.Drawing.Color.Gray
        Me.shapeStatus.FillColor = System.Drawing.Color.Gray
        Me.shapeStatus.FillGradientColor = System.Drawing.Color.White
        Me.shapeStatus.FillGradientStyle = Microsoft.VisualBasic.PowerPacks.FillGradientStyle.BackwardDiagonal
        Me.shapeStatus.FillStyle = Microsoft.VisualBasic.PowerPacks.FillStyle.Solid
        Me.shapeStatus.Location = New System.Drawing.Point(217, 16)
        Me.shapeStatus.Name = "shapeStatus"
        Me.shapeStatus.Size = New System.Drawing.Size(21, 21)
        '
        'pbxDelete
        '
        Me.pbxDelete.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbxDelete.Image = CType(resources.GetObject("pbxDelete.Image"), System.Drawing.Image)
        Me.pbxDelete.Location = New System.Drawing.Point(250, 16)
        Me.pbxDelete.Name = "pbxDelete"
        Me.pbxDelete.Size = New System.Drawing.Size(22, 22)
        Me.pbxDelete.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbxDelete.TabIndex = 4
        Me.pbxDelete.TabStop = False
        '
        'ucPosEntry
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pbxDelete)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.lblPosId)
        Me.Controls.Add(Me.lblPosName)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.Name = "ucPosEntry"
        Me.Size = New System.Drawing.Size(279, 55)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbxDelete, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblPosName As System.Windows.Forms.Label
    Friend WithEvents lblPosId As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents shapeStatus As Microsoft.VisualBasic.PowerPacks.OvalShape
    Friend WithEvents pbxDelete As System.Windows.Forms.PictureBox

End Class
