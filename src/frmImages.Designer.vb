<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImages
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
        Me.IconList = New System.Windows.Forms.ImageList(Me.components)
        Me.Loads = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'IconList
        '
        Me.IconList.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.IconList.ImageSize = New System.Drawing.Size(16, 16)
        Me.IconList.TransparentColor = System.Drawing.Color.Transparent
        '
        'Loads
        '
        Me.Loads.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit
        Me.Loads.ImageSize = New System.Drawing.Size(256, 192)
        Me.Loads.TransparentColor = System.Drawing.Color.Transparent
        '
        'frmImages
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.Name = "frmImages"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "frmImages"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents IconList As System.Windows.Forms.ImageList
    Friend WithEvents Loads As System.Windows.Forms.ImageList
End Class
