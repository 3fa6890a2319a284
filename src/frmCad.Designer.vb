<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCad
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCad))
        Me.border = New Atalasoft.Imaging.WinControls.BorderContainer
        Me.img1 = New Atalasoft.Imaging.WinControls.BitmapViewer
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument
        Me.SuspendLayout()
        '
        'border
        '
        Me.border.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.border.Location = New System.Drawing.Point(3, 40)
        Me.border.Margin = New System.Windows.Forms.Padding(4)
        Me.border.Name = "border"
        Me.border.Size = New System.Drawing.Size(746, 525)
        Me.border.TabIndex = 3
        Me.border.Text = "BorderContainer1"
        '
        'img1
        '
        Me.img1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.img1.BackColor = System.Drawing.Color.White
        Me.img1.Location = New System.Drawing.Point(4, 43)
        Me.img1.Magnifier.BackColor = System.Drawing.Color.White
        Me.img1.Magnifier.BorderColor = System.Drawing.Color.Black
        Me.img1.Magnifier.Size = New System.Drawing.Size(100, 100)
        Me.img1.Margin = New System.Windows.Forms.Padding(4)
        Me.img1.Name = "img1"
        Me.img1.ScrollBarStyle = Atalasoft.Imaging.WinControls.ScrollBarVisibility.Auto
        Me.img1.Selection = Nothing
        Me.img1.Size = New System.Drawing.Size(745, 516)
        Me.img1.TabIndex = 4
        Me.img1.Text = "BitmapViewer1"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Magenta
        Me.ImageList1.Images.SetKeyName(0, "Arrow.PNG")
        Me.ImageList1.Images.SetKeyName(1, "Hand_Pan.PNG")
        Me.ImageList1.Images.SetKeyName(2, "Zoom_Mouse.PNG")
        Me.ImageList1.Images.SetKeyName(3, "Zoom_Area.PNG")
        Me.ImageList1.Images.SetKeyName(4, "Zoom_Full.PNG")
        Me.ImageList1.Images.SetKeyName(5, "Zoom_Width.PNG")
        Me.ImageList1.Images.SetKeyName(6, "Zoom_Height.PNG")
        Me.ImageList1.Images.SetKeyName(7, "Cad_Options.PNG")
        Me.ImageList1.Images.SetKeyName(8, "Redraw.PNG")
        '
        'frmCad
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(753, 566)
        Me.Controls.Add(Me.img1)
        Me.Controls.Add(Me.border)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCad"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmCad"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents border As Atalasoft.Imaging.WinControls.BorderContainer
    Friend WithEvents img1 As Atalasoft.Imaging.WinControls.BitmapViewer
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents PrintDocument1 As System.Drawing.Printing.PrintDocument
End Class
