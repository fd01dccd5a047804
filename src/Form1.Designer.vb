<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents VS_Images As System.Windows.Forms.VScrollBar
    Friend WithEvents Label_Images As System.Windows.Forms.Label
    Friend WithEvents VS_Wallpaper As System.Windows.Forms.VScrollBar
    Friend WithEvents Label_Wallpaper As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.VS_Images = New System.Windows.Forms.VScrollBar()
        Me.Label_Images = New System.Windows.Forms.Label()
        Me.VS_Wallpaper = New System.Windows.Forms.VScrollBar()
        Me.Label_Wallpaper = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'VS_Images
        '
        Me.VS_Images.LargeChange = 1
        Me.VS_Images.Location = New System.Drawing.Point(12, 12)
        Me.VS_Images.Size = New System.Drawing.Size(17, 80)
        '
        'Label_Images
        '
        Me.Label_Images.Location = New System.Drawing.Point(35, 12)
        Me.Label_Images.Size = New System.Drawing.Size(380, 80)
        '
        'VS_Wallpaper
        '
        Me.VS_Wallpaper.LargeChange = 1
        Me.VS_Wallpaper.Location = New System.Drawing.Point(12, 100)
        Me.VS_Wallpaper.Size = New System.Drawing.Size(17, 80)
        '
        'Label_Wallpaper
        '
        Me.Label_Wallpaper.Location = New System.Drawing.Point(35, 100)
        Me.Label_Wallpaper.Size = New System.Drawing.Size(380, 80)
        '
        'Form1
        '
        Me.ClientSize = New System.Drawing.Size(430, 192)
        Me.Controls.Add(Me.VS_Images)
        Me.Controls.Add(Me.Label_Images)
        Me.Controls.Add(Me.VS_Wallpaper)
        Me.Controls.Add(Me.Label_Wallpaper)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Text = "CyneDor"
        Me.ResumeLayout(False)
    End Sub
End Class
