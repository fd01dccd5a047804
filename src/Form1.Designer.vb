<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents CB_AutoStart As System.Windows.Forms.CheckBox
    Friend WithEvents CB_StartMin As System.Windows.Forms.CheckBox
    Friend WithEvents Label_Time As System.Windows.Forms.Label
    Friend WithEvents NUD_Time As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label_Size As System.Windows.Forms.Label
    Friend WithEvents NUD_Size As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label_Border As System.Windows.Forms.Label
    Friend WithEvents CB_Color As System.Windows.Forms.ComboBox
    Friend WithEvents NUD_Border As System.Windows.Forms.NumericUpDown
    Friend WithEvents CB_Rotate As System.Windows.Forms.CheckBox
    Friend WithEvents CB_Random_wallpaper As System.Windows.Forms.CheckBox
    Friend WithEvents CB_NB As System.Windows.Forms.CheckBox
    Friend WithEvents CB_OP As System.Windows.Forms.CheckBox
    Friend WithEvents CB_NE As System.Windows.Forms.CheckBox
    Friend WithEvents BT_Images As System.Windows.Forms.Button
    Friend WithEvents VS_Images As System.Windows.Forms.VScrollBar
    Friend WithEvents Label_Images As System.Windows.Forms.Label
    Friend WithEvents BT_Wallpapers As System.Windows.Forms.Button
    Friend WithEvents VS_Wallpaper As System.Windows.Forms.VScrollBar
    Friend WithEvents Label_Wallpaper As System.Windows.Forms.Label
    Friend WithEvents BT_Change As System.Windows.Forms.Button
    Friend WithEvents BT_Choose As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CB_AutoStart = New System.Windows.Forms.CheckBox()
        Me.CB_StartMin = New System.Windows.Forms.CheckBox()
        Me.Label_Time = New System.Windows.Forms.Label()
        Me.NUD_Time = New System.Windows.Forms.NumericUpDown()
        Me.Label_Size = New System.Windows.Forms.Label()
        Me.NUD_Size = New System.Windows.Forms.NumericUpDown()
        Me.Label_Border = New System.Windows.Forms.Label()
        Me.CB_Color = New System.Windows.Forms.ComboBox()
        Me.NUD_Border = New System.Windows.Forms.NumericUpDown()
        Me.CB_Rotate = New System.Windows.Forms.CheckBox()
        Me.CB_Random_wallpaper = New System.Windows.Forms.CheckBox()
        Me.CB_NB = New System.Windows.Forms.CheckBox()
        Me.CB_OP = New System.Windows.Forms.CheckBox()
        Me.CB_NE = New System.Windows.Forms.CheckBox()
        Me.BT_Images = New System.Windows.Forms.Button()
        Me.VS_Images = New System.Windows.Forms.VScrollBar()
        Me.Label_Images = New System.Windows.Forms.Label()
        Me.BT_Wallpapers = New System.Windows.Forms.Button()
        Me.VS_Wallpaper = New System.Windows.Forms.VScrollBar()
        Me.Label_Wallpaper = New System.Windows.Forms.Label()
        Me.BT_Change = New System.Windows.Forms.Button()
        Me.BT_Choose = New System.Windows.Forms.Button()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.SuspendLayout()
        '
        'CB_AutoStart
        '
        Me.CB_AutoStart.Location = New System.Drawing.Point(12, 12)
        Me.CB_AutoStart.AutoSize = True
        Me.Controls.Add(Me.CB_AutoStart)
        '
        'CB_StartMin
        '
        Me.CB_StartMin.Location = New System.Drawing.Point(12, 36)
        Me.CB_StartMin.AutoSize = True
        Me.Controls.Add(Me.CB_StartMin)
        '
        'Label_Time
        '
        Me.Label_Time.Location = New System.Drawing.Point(12, 64)
        Me.Label_Time.Size = New System.Drawing.Size(200, 20)
        Me.Controls.Add(Me.Label_Time)
        '
        'NUD_Time
        '
        Me.NUD_Time.Location = New System.Drawing.Point(220, 62)
        Me.NUD_Time.Size = New System.Drawing.Size(80, 20)
        Me.NUD_Time.Minimum = 1
        Me.NUD_Time.Maximum = 100000
        Me.Controls.Add(Me.NUD_Time)
        '
        'Label_Size
        '
        Me.Label_Size.Location = New System.Drawing.Point(12, 90)
        Me.Label_Size.Size = New System.Drawing.Size(200, 20)
        Me.Controls.Add(Me.Label_Size)
        '
        'NUD_Size
        '
        Me.NUD_Size.Location = New System.Drawing.Point(220, 88)
        Me.NUD_Size.Size = New System.Drawing.Size(80, 20)
        Me.Controls.Add(Me.NUD_Size)
        '
        'Label_Border
        '
        Me.Label_Border.Location = New System.Drawing.Point(12, 116)
        Me.Label_Border.Size = New System.Drawing.Size(200, 20)
        Me.Controls.Add(Me.Label_Border)
        '
        'CB_Color
        '
        Me.CB_Color.Location = New System.Drawing.Point(220, 114)
        Me.CB_Color.Size = New System.Drawing.Size(100, 21)
        Me.CB_Color.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_Color.Items.AddRange(New Object() {"White", "Black", "Gray", "Red3", "Yellow3", "Blue3", "Pink3", "Green3", "Random"})
        Me.Controls.Add(Me.CB_Color)
        '
        'NUD_Border
        '
        Me.NUD_Border.Location = New System.Drawing.Point(330, 114)
        Me.NUD_Border.Size = New System.Drawing.Size(60, 20)
        Me.Controls.Add(Me.NUD_Border)
        '
        'CB_Rotate
        '
        Me.CB_Rotate.Location = New System.Drawing.Point(12, 142)
        Me.CB_Rotate.AutoSize = True
        Me.Controls.Add(Me.CB_Rotate)
        '
        'CB_Random_wallpaper
        '
        Me.CB_Random_wallpaper.Location = New System.Drawing.Point(12, 166)
        Me.CB_Random_wallpaper.AutoSize = True
        Me.Controls.Add(Me.CB_Random_wallpaper)
        '
        'CB_NB
        '
        Me.CB_NB.Location = New System.Drawing.Point(12, 190)
        Me.CB_NB.AutoSize = True
        Me.Controls.Add(Me.CB_NB)
        '
        'CB_OP
        '
        Me.CB_OP.Location = New System.Drawing.Point(150, 190)
        Me.CB_OP.AutoSize = True
        Me.Controls.Add(Me.CB_OP)
        '
        'CB_NE
        '
        Me.CB_NE.Location = New System.Drawing.Point(288, 190)
        Me.CB_NE.AutoSize = True
        Me.Controls.Add(Me.CB_NE)
        '
        'BT_Images
        '
        Me.BT_Images.Location = New System.Drawing.Point(12, 218)
        Me.BT_Images.Size = New System.Drawing.Size(406, 24)
        Me.Controls.Add(Me.BT_Images)
        '
        'VS_Images
        '
        Me.VS_Images.Location = New System.Drawing.Point(12, 248)
        Me.VS_Images.Size = New System.Drawing.Size(17, 80)
        Me.VS_Images.LargeChange = 1
        Me.Controls.Add(Me.VS_Images)
        '
        'Label_Images
        '
        Me.Label_Images.Location = New System.Drawing.Point(35, 248)
        Me.Label_Images.Size = New System.Drawing.Size(383, 80)
        Me.Controls.Add(Me.Label_Images)
        '
        'BT_Wallpapers
        '
        Me.BT_Wallpapers.Location = New System.Drawing.Point(12, 336)
        Me.BT_Wallpapers.Size = New System.Drawing.Size(406, 24)
        Me.Controls.Add(Me.BT_Wallpapers)
        '
        'VS_Wallpaper
        '
        Me.VS_Wallpaper.Location = New System.Drawing.Point(12, 366)
        Me.VS_Wallpaper.Size = New System.Drawing.Size(17, 80)
        Me.VS_Wallpaper.LargeChange = 1
        Me.Controls.Add(Me.VS_Wallpaper)
        '
        'Label_Wallpaper
        '
        Me.Label_Wallpaper.Location = New System.Drawing.Point(35, 366)
        Me.Label_Wallpaper.Size = New System.Drawing.Size(383, 80)
        Me.Controls.Add(Me.Label_Wallpaper)
        '
        'BT_Change
        '
        Me.BT_Change.Location = New System.Drawing.Point(12, 454)
        Me.BT_Change.Size = New System.Drawing.Size(200, 24)
        Me.Controls.Add(Me.BT_Change)
        '
        'BT_Choose
        '
        Me.BT_Choose.Location = New System.Drawing.Point(218, 454)
        Me.BT_Choose.Size = New System.Drawing.Size(200, 24)
        Me.Controls.Add(Me.BT_Choose)
        '
        'Form1
        '
        Me.ClientSize = New System.Drawing.Size(430, 490)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Text = "CyneDor"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
