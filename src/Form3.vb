Imports System.IO

''' <summary>
''' The start form. It shows no window: the program lives in the tray icon ntInc, its menu and
''' the wallpaper timer.
''' </summary>
Public Class Form3

    Private Sub Form3_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' The INI, both XML lists and the work folder are all set before Load_Config and the calls
        ' after it. The user name is the section passed to every ecrireINI call in Form1.
        exedir = Application.StartupPath & Path.DirectorySeparatorChar
        Utilisateur = Environment.UserName
        Fich_CyneDor_INI = exedir & "CyneDor.ini"
        Fich_CyneDor_Pictures_XML = exedir & "CyneDor_Pictures.xml"
        Fich_CyneDor_Random_XML = exedir & "CyneDor_Random.xml"
        repfond_TMP = Path.Combine(Path.GetTempPath(), "CyneDor") & Path.DirectorySeparatorChar
        ' Runs before any wallpaper is built, so the work folder exists for WallPaper.jpg and
        ' WallPaper.bmp.
        Creation_repertoire(repfond_TMP)

        Load_Config()
        ' Comes after Load_Config so the loaded Choix_Langue picks the texts used from here on,
        ' the balloon below included.
        Change_Trad_Lang()
        Auto_Start_Windows()
        Cocher_Mode()

        ntInc.Icon = My.Resources.CyneDor
        ' NotifyIcon.Text accepts at most 63 characters.
        ntInc.Text = "CyneDor [" & Nb_CyneDor_Pictures & "]"
        ntInc.Visible = True
        ntInc.ShowBalloonTip(5000, "CyneDor", Trad_Lang(30), ToolTipIcon.Info)

        ' Minutes to milliseconds, using the value Load_Config just read.
        Timer_Wallpaper.Interval = Wallpaper_Time * 60000
        Timer_Wallpaper.Start()
        ' Form1 is its default instance, the same object the tests reach through My.Forms.
        If StartMin = False Then Form1.Show()
    End Sub

    Private Sub Form3_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        ' Hidden once shown, so only the tray icon, its menu and the timer remain.
        Me.Hide()
    End Sub

    ''' <summary>
    ''' One handler serves both a double-click on the icon and every tick. A tick that arrives while
    ''' b_change_en_cours is set is dropped, not deferred.
    ''' </summary>
    Private Sub Changer_Fond(ByVal sender As Object, ByVal e As EventArgs) Handles ntInc.DoubleClick, Timer_Wallpaper.Tick
        If b_change_en_cours = False Then
            ntInc.ShowBalloonTip(5000, "CyneDor", Trad_Lang(29), ToolTipIcon.Info)
            SetWallpaper_now()
        End If
    End Sub

    ''' <summary>
    ''' Closes the balloon shown by Changer_Fond once the change is done.
    ''' </summary>
    Public Sub Fermer_Info_Bull()
        ' Hiding and showing the icon takes it out of the tray and back, which removes an open
        ' balloon.
        ntInc.Visible = False
        ntInc.Visible = True
    End Sub

    ''' <summary>
    ''' Each Mode item holds its Choix_wallpaper value in its Tag; only the current one is checked.
    ''' </summary>
    Private Sub Cocher_Mode()
        ' Every entry of the Mode drop-down must be a ToolStripMenuItem for this loop. Tag is
        ' compared late-bound with the Integer mode; the tests use tags 0, 1, 2, 4 and 5.
        For Each item As ToolStripMenuItem In ModeToolStripMenuItem.DropDownItems
            item.Checked = (item.Tag = Choix_wallpaper)
        Next
    End Sub

    Private Sub Mode_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BordureToolStripMenuItem.Click, PolaroidToolStripMenuItem.Click, PileToolStripMenuItem.Click, OptimiserToolStripMenuItem.Click, PleinÉcranToolStripMenuItem.Click
        ' sender.Tag is read late-bound. Only mode 2 calls Reset_Pile_Total, which the tests see
        ' set Reset_pile.
        Choix_wallpaper = sender.Tag
        If Choix_wallpaper = 2 Then Reset_Pile_Total()
        Cocher_Mode()
    End Sub

    Private Sub EnglishToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles EnglishToolStripMenuItem.Click
        ' The tests see the menu texts, the check marks and the INI Language key follow this
        ' choice.
        Choix_Langue = "En"
        Change_Trad_Lang()
    End Sub

    Private Sub FrenchToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FrenchToolStripMenuItem.Click
        Choix_Langue = "Fr"
        Change_Trad_Lang()
    End Sub

    Private Sub OuvrirToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OuvrirToolStripMenuItem.Click
        Form1.Show()
        Form1.Activate()
    End Sub

    Private Sub AProposToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AProposToolStripMenuItem.Click
        MsgBox(Trad_Lang(15), MsgBoxStyle.Information, Trad_Lang(14))
    End Sub

    Private Sub QuitterToolStripMenuItem2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles QuitterToolStripMenuItem2.Click
        ' Settings are saved before the icon is hidden and the loop ends. Hiding the icon keeps it
        ' from lingering in the tray after exit.
        Save_config()
        ntInc.Visible = False
        Application.Exit()
    End Sub
End Class
