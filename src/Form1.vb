Imports System.IO

''' <summary>
''' The settings window. Each control is filled from its setting when the window opens, and a
''' change takes effect at once; closing the window saves them. VS_Images picks the picture shown
''' when not random (0 is random) and VS_Wallpaper the background (0 is none fixed).
''' </summary>
Public Class Form1

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Set before the controls are filled, so the NUD_Time handler's guard lets the assignment
        ' below reach the timer; FormClosed clears it again.
        Form1_open = True
        ' Both calls come before the controls are filled from the globals below, so anything they
        ' set in those globals is what the window shows.
        Charger_Configuration()
        chargerFond()
        Label_Images.Text = Trad_Lang(17)
        Label_Wallpaper.Text = Trad_Lang(17)

        CB_AutoStart.Text = Trad_Lang(0)
        CB_StartMin.Text = Trad_Lang(1)
        Label_Time.Text = Trad_Lang(38)
        Label_Size.Text = Trad_Lang(37)
        Label_Border.Text = Trad_Lang(44)
        CB_Rotate.Text = Trad_Lang(26)
        CB_Random_wallpaper.Text = Trad_Lang(32)
        CB_NB.Text = Trad_Lang(28)
        CB_OP.Text = Trad_Lang(31)
        CB_NE.Text = Trad_Lang(41)
        BT_Change.Text = Trad_Lang(16)
        BT_Choose.Text = Trad_Lang(18)
        BT_Images.Text = Repertorie_Images
        BT_Wallpapers.Text = Repertorie_Wallpapers

        ' Each assignment raises that control's changed handler when the value differs from the
        ' designer's. Most handlers only write the same value back. CB_AutoStart's also calls
        ' Auto_Start_Windows, and NUD_Time's also sets the timer interval.
        CB_AutoStart.Checked = AutoStart
        CB_StartMin.Checked = StartMin
        ' NumericUpDown.Value throws ArgumentOutOfRangeException for a value outside its
        ' Minimum–Maximum range, so Wallpaper_Time and Image_size_pile must already lie inside the
        ' designer's ranges.
        NUD_Time.Value = Wallpaper_Time
        NUD_Size.Value = Image_size_pile
        ' FindStringExact gives -1 when color_border matches no item exactly, and that leaves
        ' nothing selected.
        CB_Color.SelectedIndex = CB_Color.FindStringExact(color_border)
        ' size_border is kept as a string, and Val reads its leading number: "6" gives 6, and text
        ' without a leading number gives 0.
        NUD_Border.Value = Val(size_border)
        CB_Rotate.Checked = b_rotate_Images
        CB_Random_wallpaper.Checked = Random_wallpaper
        CB_NB.Checked = b_Filtre_NB_wallpaper
        CB_OP.Checked = b_Filtre_OP_wallpaper
        CB_NE.Checked = b_Filtre_NE_wallpaper
    End Sub

    Private Sub Form1_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' Cleared first so a NUD_Time change raised during teardown no longer touches the timer.
        ' Save_config then runs once for all the changes made while the window was open.
        Form1_open = False
        Save_config()
    End Sub

    Private Sub CB_AutoStart_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CB_AutoStart.CheckedChanged
        AutoStart = CB_AutoStart.Checked
        ' Auto_Start_Windows takes no argument, so AutoStart is assigned before the call. The
        ' tests see the Run key gain or lose the program's path with each toggle.
        Auto_Start_Windows()
    End Sub

    Private Sub CB_StartMin_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CB_StartMin.CheckedChanged
        StartMin = CB_StartMin.Checked
    End Sub

    Private Sub NUD_Size_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles NUD_Size.ValueChanged
        Image_size_pile = NUD_Size.Value
    End Sub

    Private Sub CB_Color_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CB_Color.SelectedIndexChanged
        color_border = CB_Color.Text
    End Sub

    Private Sub NUD_Border_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles NUD_Border.ValueChanged
        ' Kept as a string: 7 becomes "7", and the tests expect that text back unchanged from the
        ' INI.
        size_border = CStr(NUD_Border.Value)
    End Sub

    Private Sub CB_Rotate_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CB_Rotate.CheckedChanged
        b_rotate_Images = CB_Rotate.Checked
    End Sub

    Private Sub CB_Random_wallpaper_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CB_Random_wallpaper.CheckedChanged
        Random_wallpaper = CB_Random_wallpaper.Checked
    End Sub

    Private Sub CB_NB_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CB_NB.CheckedChanged
        b_Filtre_NB_wallpaper = CB_NB.Checked
    End Sub

    Private Sub CB_OP_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CB_OP.CheckedChanged
        b_Filtre_OP_wallpaper = CB_OP.Checked
    End Sub

    Private Sub CB_NE_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CB_NE.CheckedChanged
        b_Filtre_NE_wallpaper = CB_NE.Checked
    End Sub

    Private Sub NUD_Time_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles NUD_Time.ValueChanged
        ' Mono raises ValueChanged while the designer sets the minimum, before the window opens.
        If Form1_open = False Then Exit Sub
        Wallpaper_Time = NUD_Time.Value
        ' The interval is in milliseconds and Wallpaper_Time in minutes, so 3 gives 3 × 60000 =
        ' 180000. Form3 here is its default instance, whose timer drives the changes.
        Form3.Timer_Wallpaper.Interval = Wallpaper_Time * 60000
    End Sub

    Private Sub BT_Images_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_Images.Click
        ' The dialog opens at the current folder; on Cancel nothing changes.
        FolderBrowserDialog1.SelectedPath = Repertorie_Images
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then Choisir_Images(FolderBrowserDialog1.SelectedPath)
    End Sub

    ''' <summary>
    ''' Keeps the new picture folder under "Destination", which Load_Config reads, and scans it.
    ''' </summary>
    Friend Sub Choisir_Images(ByVal ipath As String)
        ' The global is set before the scan and the button, and the INI key is written at once
        ' rather than waiting for Save_config on close.
        Repertorie_Images = ipath
        ecrireINI(Fich_CyneDor_INI, Utilisateur, "Destination", Repertorie_Images)
        ' Rescans the new folder into the picture list. The tests expect Nb_CyneDor_Pictures and
        ' VS_Images.Maximum to follow the new count.
        Sauvegarder_Configuration(Repertorie_Images)
        BT_Images.Text = Repertorie_Images
    End Sub

    Private Sub BT_Wallpapers_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_Wallpapers.Click
        FolderBrowserDialog1.SelectedPath = Repertorie_Wallpapers
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then Choisir_Wallpapers(FolderBrowserDialog1.SelectedPath)
    End Sub

    Friend Sub Choisir_Wallpapers(ByVal ipath As String)
        Repertorie_Wallpapers = ipath
        ecrireINI(Fich_CyneDor_INI, Utilisateur, "Wallpapers", Repertorie_Wallpapers)
        ' chargerFond takes no argument, so Repertorie_Wallpapers is assigned before it is called.
        chargerFond()
        BT_Wallpapers.Text = Repertorie_Wallpapers
    End Sub

    Private Sub BT_Change_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_Change.Click
        ' The same change a timer tick makes, but without the balloon and without the
        ' b_change_en_cours check that Changer_Fond in Form3 applies.
        SetWallpaper_now()
    End Sub

    Private Sub BT_Choose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BT_Choose.Click
        ' At 0 no picture is chosen, so the label shows a message and nothing reaches the desktop.
        ' Otherwise the file picked by VS_Images goes to SetWallpaper_DEF, which the tests see
        ' keep its own size: C.JPG stays 2000×1000.
        If VS_Images.Value = 0 Then Label_Images.Text = Trad_Lang(46) Else SetWallpaper_DEF(Fichier_Image)
    End Sub

    Private Sub VS_Images_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles VS_Images.ValueChanged
        If VS_Images.Value = 0 Then
            ' Random is the module-level flag, which the tests reach as Module1.Random.
            Random = True
            Label_Images.Text = Trad_Lang(17)
        Else
            Random = False
            ' Value n reads element "Img" & n under the first xml/Chemin node. The list is sorted,
            ' so with C.JPG, a.jpg and sub/b.png, value 2 gives a.jpg. An Img element with that
            ' number must exist for the lookup to return text.
            Fichier_Image = xFile_CyneDor_Pictures.GetElementValue("xml/Chemin", "Img" & VS_Images.Value, 0)
            Label_Images.Text = Path.GetFileName(Fichier_Image)
        End If
    End Sub

    Private Sub VS_Wallpaper_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles VS_Wallpaper.ValueChanged
        ' Fond is filled from slot 1 and slot 0 stays empty, so index_Fond 0 doubles as "no chosen
        ' background" and 1 picks Fond(1).
        index_Fond = VS_Wallpaper.Value
        Wallpaper_fix = (index_Fond > 0)
        If Wallpaper_fix Then Label_Wallpaper.Text = Path.GetFileName(Fond(index_Fond)) Else Label_Wallpaper.Text = Trad_Lang(17)
    End Sub
End Class
