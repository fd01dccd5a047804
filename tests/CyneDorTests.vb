Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml
Imports Microsoft.Win32
Imports NUnit.Framework
Imports CyneDor

''' <summary>
''' Each test starts on a fresh folder: three pictures of mixed sizes (one in a subfolder) and a
''' file that is not a picture, scanned into the list, an empty background folder and the INI,
''' the XML files and the work folder beside them.
''' </summary>
Public MustInherit Class Base
    ''' <summary>
    ''' Every test works under this one temp folder, which Preparer deletes and rebuilds, so nothing
    ''' carries over between tests.
    ''' </summary>
    Protected dir As String = Path.Combine(Path.GetTempPath(), "CyneDorTests")
    Protected pics As String = Path.Combine(dir, "pics")
    Protected bgs As String = Path.Combine(dir, "bgs")
    Protected ini As String = Path.Combine(dir, "CyneDor.ini")

    ''' <summary>
    ''' These libc calls let Bureau swap file descriptor 1, the process's standard output, for a
    ''' file and back.
    ''' </summary>
    Private Declare Function dup Lib "libc" (ByVal fd As Integer) As Integer
    Private Declare Function dup2 Lib "libc" (ByVal fd As Integer, ByVal fd2 As Integer) As Integer
    Private Declare Function close Lib "libc" (ByVal fd As Integer) As Integer
    Private Declare Function open Lib "libc" (ByVal path As String, ByVal flags As Integer, ByVal mode As Integer) As Integer

    <SetUp> Public Sub Preparer()
        ' Deleting first clears whatever a previous test or the program left behind.
        If Directory.Exists(dir) Then Directory.Delete(dir, True)
        Directory.CreateDirectory(Path.Combine(pics, "sub"))
        Directory.CreateDirectory(bgs)
        Dessiner(Path.Combine(pics, "a.jpg"), 800, 600, Color.Red)
        Dessiner(Path.Combine(pics, "sub", "b.png"), 600, 900, Color.Green)
        Dessiner(Path.Combine(pics, "C.JPG"), 2000, 1000, Color.Blue)
        ' The text file checks that only picture extensions are listed: the scan must find three
        ' entries.
        File.WriteAllText(Path.Combine(pics, "notes.txt"), "not a picture")
        ' exedir points at the test output folder, while the INI, the lists and the work folder
        ' point into dir.
        exedir = TestContext.CurrentContext.TestDirectory & Path.DirectorySeparatorChar
        ' Utilisateur is the INI section, which is why the tests read keys with lireINI(ini,
        ' "test", ...).
        Utilisateur = "test"
        Fich_CyneDor_INI = ini
        Fich_CyneDor_Pictures_XML = Path.Combine(dir, "CyneDor_Pictures.xml")
        Fich_CyneDor_Random_XML = Path.Combine(dir, "CyneDor_Random.xml")
        repfond_TMP = Path.Combine(dir, "tmp") & Path.DirectorySeparatorChar
        Directory.CreateDirectory(repfond_TMP)
        Image_size_pile = 40
        Random_wallpaper = True
        b_Filtre_NB_wallpaper = False
        b_Filtre_OP_wallpaper = False
        b_Filtre_NE_wallpaper = False
        Repertorie_Wallpapers = bgs
        ' The background folder is still empty here, so each test starts with no backgrounds
        ' unless it draws some and calls chargerFond again.
        chargerFond()
        Repertorie_Images = pics
        ' Scans pics into the sorted list and the random order before any test body runs.
        Sauvegarder_Configuration(pics)
        Choix_Langue = "En"
        Change_Trad_Lang()
    End Sub

    <TearDown> Public Sub Fermer()
        ' Stopping the timer keeps a late tick from one test from changing the wallpaper in the
        ' next. Closing Form1 runs its FormClosed handler, which clears Form1_open and saves.
        F3.Timer_Wallpaper.Stop()
        If Form1_open Then F1.Close()
    End Sub

    Protected Shared Function F3() As Form3
        ' These are the My.Forms default instances, the very objects the program's code reaches as
        ' Form3 and Form1; each is created on first access.
        Return Global.CyneDor.My.MyProject.Forms.Form3
    End Function

    Protected Shared Function F1() As Form1
        Return Global.CyneDor.My.MyProject.Forms.Form1
    End Function

    Protected Shared Sub Dessiner(ByVal f As String, ByVal w As Integer, ByVal h As Integer, ByVal c As Color)
        Using b As New Bitmap(w, h), g As Graphics = Graphics.FromImage(b)
            g.Clear(c)
            b.Save(f)
        End Using
    End Sub

    Protected Shared Function Taille(ByVal f As String) As Size
        Using i As Image = Image.FromFile(f)
            ' Image.FromFile keeps the file open until disposed, so the Using block frees it for
            ' the program to overwrite in a later step.
            Return i.Size
        End Using
    End Function

    ''' <summary>What the desktop stand-in prints while the job runs.</summary>
    Protected Function Bureau(ByVal job As Action) As String
        Dim f As String = Path.Combine(dir, "desktop.txt")
        ' Standard output is duplicated first so Finally can put it back even when the job throws.
        Dim saved As Integer = dup(1)
        Dim fd As Integer = open(f, 577, 420)
        ' After dup2 the file is also descriptor 1, so the separate descriptor from open is closed
        ' at once.
        dup2(fd, 1)
        close(fd)
        Try
            job()
        Finally
            dup2(saved, 1)
            close(saved)
        End Try
        ' Read only after descriptor 1 is restored.
        Return File.ReadAllText(f)
    End Function
End Class

<TestFixture> Public Class Jobs
    Inherits Base

    <Test> Public Sub Start_ScansMyPicturesIntoTheListBesideTheProgram()
        Dim home As String = Path.Combine(dir, "home")
        Directory.CreateDirectory(home)
        ' Moving the pictures to home/Pictures and setting HOME below gives the child process its
        ' own picture folder. The test expects a first start, with no list and no INI, to scan it.
        Directory.Move(pics, Path.Combine(home, "Pictures"))
        Dim td As String = TestContext.CurrentContext.TestDirectory
        Dim liste As String = Path.Combine(td, "CyneDor_Pictures.xml")
        Dim reglages As String = Path.Combine(td, "CyneDor.ini")
        ' Deleting both files beside the exe makes this a first start.
        File.Delete(liste)
        File.Delete(reglages)
        ' Runs the built program under mono as a separate process, so its Load runs as on a real
        ' start.
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(td, "CyneDor.exe") & """") With {.UseShellExecute = False}
        info.EnvironmentVariables("HOME") = home
        Dim fin As Date = Now.AddSeconds(60)
        Using p As Process = Process.Start(info)
            ' Polls every 200 ms for up to 60 s until the list holds all three pictures and the
            ' INI has the language, then stops the program. A timeout falls through to the
            ' asserts.
            Do Until (File.Exists(liste) AndAlso File.ReadAllText(liste).Contains("nb=""3""") AndAlso File.Exists(reglages) AndAlso File.ReadAllText(reglages).Contains("Language=En")) OrElse Now > fin
                Threading.Thread.Sleep(200)
            Loop
            p.Kill()
        End Using
        ' The full path under the moved folder, subfolder included, shows that the scan goes into
        ' subfolders and stores absolute paths.
        StringAssert.Contains(Path.Combine(home, "Pictures", "sub", "b.png"), File.ReadAllText(liste))
        StringAssert.Contains("Language=En", File.ReadAllText(reglages))
    End Sub

    <Test> Public Sub Scan_WritesTheSortedListAndARandomOrderHoldingEachPictureOnce()
        Dim liste As New XmlDocument()
        liste.Load(Fich_CyneDor_Pictures_XML)
        Dim chemin As XmlElement = liste.SelectSingleNode("xml/Chemin")
        Assert.AreEqual("3", chemin.GetAttribute("nb"))
        ' Binary order puts upper-case C.JPG before a.jpg, and the subfolder path sorts after
        ' both; notes.txt is absent.
        CollectionAssert.AreEqual({Path.Combine(pics, "C.JPG"), Path.Combine(pics, "a.jpg"), Path.Combine(pics, "sub", "b.png")},
                                  chemin.ChildNodes.Cast(Of XmlNode).Select(Function(n) n.InnerText))
        Dim ordre As New XmlDocument()
        ordre.Load(Fich_CyneDor_Random_XML)
        ' AreEquivalent ignores order: whatever the shuffle, the random order must hold each index
        ' 1 to 3 once.
        CollectionAssert.AreEquivalent({"1", "2", "3"}, ordre.SelectNodes("xml/RND/*").Cast(Of XmlNode).Select(Function(n) n.InnerText))
    End Sub

    <Test> Public Sub Rand_WalksTheRandomOrderWrapsAndKeepsItsPlaceAcrossALoad()
        Dim vus As New List(Of String)
        For i As Integer = 1 To 3
            vus.Add(Rand())
        Next
        ' Three calls return every listed picture once; fichier slot 0 holds no picture, hence
        ' Skip(1).
        CollectionAssert.AreEquivalent(fichier.Skip(1), vus)
        ' After a full round the index has wrapped back to 1. One more call moves it to 2, and
        ' Charger_Configuration must bring the 2 back after it is zeroed.
        Assert.AreEqual(1, t_rnd_index)
        Rand()
        t_rnd_index = 0
        Charger_Configuration()
        Assert.AreEqual(2, t_rnd_index)
    End Sub

    <Test> Public Sub Rand_StartsARescanWhenAPictureIsMissing()
        ' With a.jpg gone, the walk meets the missing file within three calls. Rand then returns
        ' Nothing and the list is rescanned down to two.
        File.Delete(Path.Combine(pics, "a.jpg"))
        Dim vu As String = ""
        For i As Integer = 1 To 3
            vu = Rand()
            If vu Is Nothing Then Exit For
        Next
        Assert.IsNull(vu)
        Assert.AreEqual(2, Nb_CyneDor_Pictures)
        StringAssert.Contains("nb=""2""", File.ReadAllText(Fich_CyneDor_Pictures_XML))
    End Sub

    <Test> Public Sub SaveConfig_ThenLoadConfig_GivesBackEverySetting()
        Dessiner(Path.Combine(bgs, "f.jpg"), 100, 100, Color.Gray)
        ecrireINI(ini, "test", "Destination", pics)
        ecrireINI(ini, "test", "Wallpapers", bgs)
        ' Each setting is given a value, saved, then scrambled to a different value. Load_Config
        ' must therefore bring every expected value back from the INI.
        Choix_Langue = "Fr" : AutoStart = False : StartMin = False : Wallpaper = False : type_time = 2
        Wallpaper_Time = 7 : Image_size_pile = 33 : color_border = "Red3" : size_border = "6"
        b_rotate_Images = False : Choix_wallpaper = 1 : Random_wallpaper = False : Wallpaper_fix = True : index_Fond = 1
        b_Filtre_NB_wallpaper = True : b_Filtre_OP_wallpaper = False : b_Filtre_NE_wallpaper = True
        Save_config()
        Choix_Langue = "" : AutoStart = True : StartMin = True : Wallpaper = True : type_time = 0
        Wallpaper_Time = 0 : Image_size_pile = 0 : color_border = "" : size_border = ""
        b_rotate_Images = True : Choix_wallpaper = 0 : Random_wallpaper = True : Wallpaper_fix = False : index_Fond = 0
        b_Filtre_NB_wallpaper = False : b_Filtre_OP_wallpaper = True : b_Filtre_NE_wallpaper = False
        Load_Config()
        Assert.AreEqual({"Fr", False, False, False, 2, 7, 33, "Red3", "6", False, 1, False, True, 1, True, False, True},
                        {Choix_Langue, AutoStart, StartMin, Wallpaper, type_time, Wallpaper_Time, Image_size_pile, color_border, size_border,
                         b_rotate_Images, Choix_wallpaper, Random_wallpaper, Wallpaper_fix, index_Fond, b_Filtre_NB_wallpaper, b_Filtre_OP_wallpaper, b_Filtre_NE_wallpaper})
        ' The f.jpg drawn above is the only background.
        Assert.AreEqual(1, NB_Fond)
    End Sub

    <Test> Public Sub LanguageMenu_SetsTheMenuTextsAndSavesTheChoice()
        ' PerformClick runs the real menu handler. The texts, the check marks and the Language key
        ' are checked after it.
        F3.FrenchToolStripMenuItem.PerformClick()
        Assert.AreEqual("Réglage du programme...", F3.OuvrirToolStripMenuItem.Text)
        Assert.AreEqual("Quitter", F3.QuitterToolStripMenuItem2.Text)
        Assert.IsTrue(F3.FrenchToolStripMenuItem.Checked)
        Assert.IsFalse(F3.EnglishToolStripMenuItem.Checked)
        Assert.AreEqual("Fr", lireINI(ini, "test", "Language"))
        F3.EnglishToolStripMenuItem.PerformClick()
        Assert.AreEqual("Exit", F3.QuitterToolStripMenuItem2.Text)
        Assert.AreEqual("En", lireINI(ini, "test", "Language"))
    End Sub

    ''' <summary>
    ''' C.JPG is 2000×1000. Modes 0–2 give 1920×1080 and mode 3 keeps the picture's size. Mode 4
    ''' scales to width 1920 (×0.96 gives 1920×960), and mode 5 to height 1080 (×1.08 gives
    ''' 2160×1080).
    ''' </summary>
    <TestCase(0, 1920, 1080), TestCase(1, 1920, 1080), TestCase(2, 1920, 1080), TestCase(3, 2000, 1000), TestCase(4, 1920, 960), TestCase(5, 2160, 1080)>
    Public Sub SetWallpaperNow_WritesTheWallpaperOfEachModeAndHandsItToTheDesktop(ByVal mode As Integer, ByVal w As Integer, ByVal h As Integer)
        Choix_wallpaper = mode
        Reset_Pile_Total()
        Module1.Random = False
        Fichier_Image = Path.Combine(pics, "C.JPG")
        Dim sortie As String = Bureau(AddressOf SetWallpaper_now)
        Assert.AreEqual(New Size(w, h), Taille(repfond_TMP & "WallPaper.jpg"))
        ' Bureau captures "wallpaper" followed by the BMP path handed to the desktop, so this
        ' checks the hand-off rather than the screen.
        StringAssert.Contains("wallpaper " & repfond_TMP & "WallPaper.bmp", sortie)
    End Sub

    <Test> Public Sub StackedChange_AdvancesTheSlotAndSavesItWrappingAfterSlot17()
        Choix_wallpaper = 2
        Reset_Pile_Total()
        Module1.Random = False
        Fichier_Image = Path.Combine(pics, "C.JPG")
        SetWallpaper_now()
        ' The first change moves slot 0 to 1 and writes it to Index_Pile at once.
        Assert.AreEqual(1, nb_pile)
        Assert.AreEqual("1", lireINI(ini, "test", "Index_Pile"))
        ' From slot 17 the next change wraps to 0, so the slots run 0 to 17.
        nb_pile = 17
        SetWallpaper_now()
        Assert.AreEqual(0, nb_pile)
        Assert.AreEqual("0", lireINI(ini, "test", "Index_Pile"))
        Assert.AreEqual("CyneDor", Nom_pile)
    End Sub

    <Test> Public Sub ModeMenu_EachItemSetsItsModeAndIsTheOnlyOneChecked()
        Dim items As ToolStripMenuItem() = {F3.BordureToolStripMenuItem, F3.PolaroidToolStripMenuItem, F3.PileToolStripMenuItem, F3.OptimiserToolStripMenuItem, F3.PleinÉcranToolStripMenuItem}
        ' Mode 3 has no menu item; the items' tags must match this list in order.
        Dim modes As Integer() = {0, 1, 2, 4, 5}
        For i As Integer = 0 To 4
            Reset_pile = False
            items(i).PerformClick()
            Assert.AreEqual(modes(i), Choix_wallpaper)
            ' Reset_pile is cleared before each click, so only the Pile item, mode 2, may set it.
            Assert.AreEqual(modes(i) = 2, Reset_pile)
            For j As Integer = 0 To 4
                Assert.AreEqual(i = j, items(j).Checked)
            Next
        Next
    End Sub

    <Test> Public Sub TimerTick_ChangesTheWallpaperUnlessAChangeIsUnderWay()
        Choix_wallpaper = 4
        Module1.Random = False
        Fichier_Image = Path.Combine(pics, "a.jpg")
        Dim jpg As String = repfond_TMP & "WallPaper.jpg"
        ' A 10 ms interval, with DoEvents pumping messages, lets the forms timer tick on this
        ' thread many times within a second.
        F3.Timer_Wallpaper.Interval = 10
        F3.Timer_Wallpaper.Start()
        ' With the flag set, every tick is dropped, so no WallPaper.jpg appears during the first
        ' second.
        b_change_en_cours = True
        Dim fin As Date = Now.AddSeconds(1)
        Do While Now < fin
            Application.DoEvents()
        Loop
        Assert.IsFalse(File.Exists(jpg))
        b_change_en_cours = False
        fin = Now.AddSeconds(30)
        Do Until File.Exists(jpg) OrElse Now > fin
            Application.DoEvents()
        Loop
        F3.Timer_Wallpaper.Stop()
        ' Mode 4 scales a.jpg, 800×600, by 2.4 to width 1920, giving 1920×1440.
        Assert.AreEqual(New Size(1920, 1440), Taille(jpg))
    End Sub

    <Test> Public Sub SettingsScrollBars_PickThePictureAndTheBackground()
        Dessiner(Path.Combine(bgs, "f.jpg"), 100, 100, Color.Gray)
        chargerFond()
        F3.OuvrirToolStripMenuItem.PerformClick()
        Assert.IsTrue(Form1_open)
        ' The maximums follow the counts: three pictures and one background.
        Assert.AreEqual(3, F1.VS_Images.Maximum)
        Assert.AreEqual(1, F1.VS_Wallpaper.Maximum)
        F1.VS_Images.Value = 2
        Assert.IsFalse(Module1.Random)
        ' Value 2 is the second entry of the sorted list, a.jpg.
        Assert.AreEqual(Path.Combine(pics, "a.jpg"), Fichier_Image)
        F1.VS_Wallpaper.Value = 1
        Assert.IsTrue(Wallpaper_fix)
        Assert.AreEqual(1, index_Fond)
        F1.VS_Images.Value = 0
        Assert.IsTrue(Module1.Random)
        F1.Close()
        Assert.IsFalse(Form1_open)
        ' Wallpaper_fix reaches the INI through Save_config in FormClosed.
        Assert.AreEqual("True", lireINI(ini, "test", "Wallpaper_fix"))
    End Sub

    <Test> Public Sub SettingsWindow_AutoStartStartMinAndIntervalTakeEffectAndComeBack()
        AutoStart = False
        StartMin = True
        Wallpaper_Time = 15
        ' Dropping the default instance makes the next access create a new Form1, so its Load runs
        ' again with the values set above.
        Global.CyneDor.My.MyProject.Forms.Form1 = Nothing
        F3.OuvrirToolStripMenuItem.PerformClick()
        Assert.AreEqual(15, F1.NUD_Time.Value)
        F1.CB_AutoStart.Checked = True
        ' The Run key under the current user holds the program's path while the box is checked.
        ' GetValue reads the current value on each call.
        Dim run As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run")
        Assert.AreEqual(Application.ExecutablePath, run.GetValue("CyneDor"))
        F1.CB_AutoStart.Checked = False
        Assert.IsNull(run.GetValue("CyneDor"))
        F1.CB_StartMin.Checked = False
        F1.NUD_Time.Value = 3
        ' 3 minutes × 60000 = 180000 ms.
        Assert.AreEqual(180000, F3.Timer_Wallpaper.Interval)
        F1.Close()
        StartMin = True
        Wallpaper_Time = 15
        ' Reads back what FormClosed saved, overwriting the values set just before.
        Load_Config()
        Assert.IsFalse(StartMin)
        Assert.IsFalse(AutoStart)
        Assert.AreEqual(3, Wallpaper_Time)
    End Sub

    <Test> Public Sub SettingsWindow_PictureAndBackgroundSettingsReachTheIniAndComeBack()
        b_rotate_Images = True
        F3.OuvrirToolStripMenuItem.PerformClick()
        F1.NUD_Size.Value = 25
        F1.CB_Color.SelectedItem = "Blue3"
        F1.NUD_Border.Value = 7
        F1.CB_Rotate.Checked = False
        F1.CB_Random_wallpaper.Checked = False
        F1.CB_NB.Checked = True
        F1.CB_NE.Checked = True
        F1.Close()
        ' Scrambled before the load so every asserted value must come from the INI.
        Image_size_pile = 40 : color_border = "" : size_border = "" : b_rotate_Images = True : Random_wallpaper = True
        Load_Config()
        Assert.AreEqual({25, "Blue3", "7", False, False, True, False, True},
                        {Image_size_pile, color_border, size_border, b_rotate_Images, Random_wallpaper, b_Filtre_NB_wallpaper, b_Filtre_OP_wallpaper, b_Filtre_NE_wallpaper})
    End Sub

    <Test> Public Sub SettingsWindow_FolderChoicesAreScannedAndKept()
        Dim autre As String = Path.Combine(dir, "autre")
        Directory.CreateDirectory(Path.Combine(bgs, "sub"))
        Directory.CreateDirectory(autre)
        Dessiner(Path.Combine(autre, "x.png"), 50, 50, Color.Gray)
        Dessiner(Path.Combine(bgs, "f.jpg"), 50, 50, Color.Gray)
        Dessiner(Path.Combine(bgs, "sub", "g.jpg"), 50, 50, Color.Gray)
        Dessiner(Path.Combine(bgs, "h.png"), 50, 50, Color.Gray)
        F3.OuvrirToolStripMenuItem.PerformClick()
        ' Called directly, skipping the folder dialog the buttons open.
        F1.Choisir_Images(autre)
        Assert.AreEqual(1, Nb_CyneDor_Pictures)
        Assert.AreEqual(1, F1.VS_Images.Maximum)
        Assert.AreEqual(autre, lireINI(ini, "test", "Destination"))
        F1.Choisir_Wallpapers(bgs)
        ' bgs now holds three pictures, one of them in a subfolder, and two are expected to count.
        Assert.AreEqual(2, NB_Fond)
        Assert.AreEqual(2, F1.VS_Wallpaper.Maximum)
        Assert.AreEqual(bgs, lireINI(ini, "test", "Wallpapers"))
    End Sub

    <Test> Public Sub SettingsWindow_ButtonsHandThePictureToTheDesktop()
        Choix_wallpaper = 4
        F3.OuvrirToolStripMenuItem.PerformClick()
        ' With VS_Images at 0 the button prints nothing and only shows the message.
        Assert.AreEqual("", Bureau(Sub() F1.BT_Choose.PerformClick()))
        Assert.AreEqual(Trad_Lang(46), F1.Label_Images.Text)
        F1.VS_Images.Value = 1
        StringAssert.Contains("wallpaper " & repfond_TMP & "WallPaper.bmp", Bureau(Sub() F1.BT_Choose.PerformClick()))
        ' SetWallpaper_DEF leaves C.JPG, the first sorted entry, at 2000×1000; BT_Change in mode 4
        ' then scales it to 1920×960.
        Assert.AreEqual(New Size(2000, 1000), Taille(repfond_TMP & "WallPaper.bmp"))
        StringAssert.Contains("wallpaper " & repfond_TMP & "WallPaper.bmp", Bureau(Sub() F1.BT_Change.PerformClick()))
        Assert.AreEqual(New Size(1920, 960), Taille(repfond_TMP & "WallPaper.jpg"))
    End Sub
End Class

<TestFixture> Public Class Rules
    Inherits Base

    ''' <summary>
    ''' setfsuid changes only the identity used for file-access checks, so the scans see the disk as
    ''' another user while the process keeps its own identity.
    ''' </summary>
    Private Declare Function setfsuid Lib "libc" (ByVal uid As Integer) As Integer
    Private Declare Function chmod Lib "libc" (ByVal path As String, ByVal mode As Integer) As Integer

    ''' <summary>Scans with an ordinary user's file rights (nobody's when the tests run as root), which cannot read "verrou".</summary>
    <Test> Public Sub Scans_SkipASubfolderTheUserCannotRead()
        For Each d As String In {pics, bgs}
            Directory.CreateDirectory(Path.Combine(d, "verrou"))
            Dessiner(Path.Combine(d, "verrou", "d.jpg"), 50, 50, Color.Gray)
            ' Mode 0 removes all rights, so that user cannot list verrou.
            chmod(Path.Combine(d, "verrou"), 0)
        Next
        Dessiner(Path.Combine(bgs, "f.jpg"), 50, 50, Color.Gray)
        ' Open rights on dir let that user write the two XML files again after they are deleted.
        chmod(dir, &O777)
        File.Delete(Fich_CyneDor_Pictures_XML)
        File.Delete(Fich_CyneDor_Random_XML)
        ' Under this identity both scans must skip the locked folders instead of failing.
        setfsuid(65534)
        Try
            Sauvegarder_Configuration(pics)
            chargerFond()
        Finally
            ' The identity and the folder rights come back in Finally, so the next SetUp can
            ' delete the tree even if a scan throws.
            setfsuid(0)
            For Each d As String In {pics, bgs}
                chmod(Path.Combine(d, "verrou"), &O755)
            Next
        End Try
        Assert.AreEqual(3, Nb_CyneDor_Pictures)
        StringAssert.Contains("nb=""3""", File.ReadAllText(Fich_CyneDor_Pictures_XML))
        ' Fond keeps slot 0 empty, and f.jpg is the only readable background.
        CollectionAssert.AreEqual({Nothing, Path.Combine(bgs, "f.jpg")}, Fond)
    End Sub

    <Test> Public Sub ExtentionOK_AcceptsPictureExtensionsInAnyCaseOnly()
        ' The case of the extension does not matter: JPG and Tiff pass.
        For Each f As String In {"a.JPG", "b.jpeg", "c.Tiff", "d.png", "e.tga", "f.bmp", "g.gif", "h.jfif", "i.jpe", "j.tif"}
            Assert.IsTrue(Extention_OK(f), f)
        Next
        ' Only the last extension counts, so a.jpg.bak fails.
        For Each f As String In {"a.txt", "noext", "a.jpg.bak", "a.psd"}
            Assert.IsFalse(Extention_OK(f), f)
        Next
    End Sub

    <Test> Public Sub TrierRapide_SortsFromSlotOneInBinaryOrderLeavingSlotZero()
        Dim t As String() = {"zero", "d", "b", "a", "C", "b"}
        ' Sorts slots 1 to 5 inclusive by code point. Upper-case "C" sorts before "a", both "b"s
        ' stay, and slot 0 keeps "zero".
        TrierRapide_TEXTE(1, 5, t)
        CollectionAssert.AreEqual({"zero", "C", "a", "b", "b", "d"}, t)
        ' An already sorted run, with Nothing in slot 0, must come back unchanged.
        t = {Nothing, "a", "b", "c"}
        TrierRapide_TEXTE(1, 3, t)
        CollectionAssert.AreEqual({Nothing, "a", "b", "c"}, t)
    End Sub

    <Test> Public Sub LoadConfig_ReplacesMissingAndOutOfRangeValues()
        ' The expected replacements are: Size 150 gives 50, WallpaperTime 0 gives 5, and the
        ' missing colour and border give "white" and "4". index_Fond 3 without Wallpaper_fix gives
        ' 0, StartMin defaults to True, and Index_Pile -1 sets Reset_pile and slot 0.
        ecrireINI(ini, "test", "Size", "150")
        ecrireINI(ini, "test", "WallpaperTime", "0")
        ecrireINI(ini, "test", "Wallpaper_fix", "False")
        ecrireINI(ini, "test", "index_Fond", "3")
        ecrireINI(ini, "test", "Index_Pile", "-1")
        Reset_pile = False
        Load_Config()
        Assert.AreEqual(50, Image_size_pile)
        Assert.AreEqual(5, Wallpaper_Time)
        Assert.AreEqual("white", color_border)
        Assert.AreEqual("4", size_border)
        Assert.AreEqual(0, index_Fond)
        Assert.IsTrue(StartMin)
        Assert.IsTrue(Reset_pile)
        Assert.AreEqual(0, nb_pile)
    End Sub

    <Test> Public Sub RandomPicks_ReachTheLastBackgroundAndEveryBorderColour()
        Dessiner(Path.Combine(bgs, "grey.jpg"), 100, 100, Color.Gray)
        Dessiner(Path.Combine(bgs, "navy.jpg"), 100, 100, Color.Navy)
        chargerFond()
        Choix_wallpaper = 0
        Wallpaper_fix = False
        Module1.Random = False
        Fichier_Image = Path.Combine(pics, "a.jpg")
        Dim fonds As New List(Of String)
        For i As Integer = 1 To 30
            ' Up to 30 changes, stopping once both backgrounds have been used, so the random pick
            ' must reach the last index as well as the first.
            If fonds.Count = 2 Then Exit For
            SetWallpaper_now()
            If Not fonds.Contains(Fich_Fond_JPG) Then fonds.Add(Fich_Fond_JPG)
        Next
        CollectionAssert.AreEquivalent({Fond(1), Fond(2)}, fonds)
        Dim couleurs As New List(Of String)
        ' With 2000 draws, a colour stays unseen only if picks are heavily skewed. All eight names
        ' must appear, and no others.
        For i As Integer = 1 To 2000
            Dim c As String = color_border_random()
            If Not couleurs.Contains(c) Then couleurs.Add(c)
        Next
        CollectionAssert.AreEquivalent({"White", "Black", "Gray", "Red3", "Yellow3", "Blue3", "Pink3", "Green3"}, couleurs)
    End Sub

    ''' <summary>
    ''' On 1920×1080 a 100×100 photo sits at corners, edge middles and centre. The centre is
    ''' ((1920−100)/2, (1080−100)/2) = (910, 490), 1532 = 1920−288−100 and 926 = 1080−54−100. On
    ''' 2120×1280, slot 0 moves by half the extra size, 100 each way, to (388, 154).
    ''' </summary>
    <TestCase(0, 1920, 1080, 288, 54), TestCase(1, 1920, 1080, 1532, 54), TestCase(2, 1920, 1080, 1532, 926),
     TestCase(3, 1920, 1080, 288, 926), TestCase(4, 1920, 1080, 910, 490), TestCase(5, 1920, 1080, 1532, 490),
     TestCase(6, 1920, 1080, 288, 490), TestCase(7, 1920, 1080, 910, 54), TestCase(8, 1920, 1080, 910, 926),
     TestCase(0, 2120, 1280, 388, 154)>
    Public Sub ImageFondPhotoXY_PlacesEachFixedSlot(ByVal slot As Integer, ByVal w As Integer, ByVal h As Integer, ByVal x As Integer, ByVal y As Integer)
        Dim fond As String = Path.Combine(dir, "fond.png")
        Dim photo As String = Path.Combine(dir, "photo.png")
        Dim sortie As String = Path.Combine(dir, "sortie.png")
        Dessiner(fond, w, h, Color.Black)
        Dessiner(photo, 100, 100, Color.White)
        ' The slot reaches Image_Fond_Photo_XY through nb_pile.
        nb_pile = slot
        Image_Fond_Photo_XY(photo, sortie, fond)
        Using b As New Bitmap(sortie)
            ' The photo's first and last pixels must be white and the pixels just outside its
            ' corners black, so the placement is exact to the pixel and the photo is not scaled.
            Assert.AreEqual(Color.White.ToArgb(), b.GetPixel(x, y).ToArgb())
            Assert.AreEqual(Color.White.ToArgb(), b.GetPixel(x + 99, y + 99).ToArgb())
            Assert.AreEqual(Color.Black.ToArgb(), b.GetPixel(x - 1, y - 1).ToArgb())
            Assert.AreEqual(Color.Black.ToArgb(), b.GetPixel(x + 100, y + 100).ToArgb())
        End Using
    End Sub
End Class
