' Changes the desktop wallpaper from a picture folder. The folder is scanned into one XML list of
' paths, and a shuffled order of that list goes into a second XML file. On each change the next
' picture in that order is rendered in the chosen mode into WallPaper.jpg under repfond_TMP, then
' applied through a BMP copy. Settings live in the Utilisateur section of Fich_CyneDor_INI;
' Load_Config reads them and Save_config writes them, and forms share the public fields.
' Load_Config needs Fich_CyneDor_INI, Utilisateur and both XML paths set first, since it reopens
' or rebuilds the lists. Most methods catch their own exceptions, so a failing step stops quietly
' instead of reaching the caller.
Imports System.IO
Imports Microsoft.Win32
Imports System
Imports System.Text
Imports System.Math

Module Module1


    Public exedir As String
    ''' <summary>
    ''' Read at startup by code outside this module; Load_Config overwrites it from the INI, where a
    ''' missing key reads as True.
    ''' </summary>
    Public StartMin As Boolean = True
    Public AutoStart As Boolean = True
    ''' <summary>
    ''' Load_Config clamps negative stored values to 0.
    ''' </summary>
    Public type_time As Integer = 0

    ''' <summary>
    ''' Set True for the whole of SetWallpaper_now and back to False at its end, so other code can
    ''' tell a change is running.
    ''' </summary>
    Public b_change_en_cours As Boolean = False
    ''' <summary>
    ''' Charger_Configuration only touches Form1's scrollbar while this is True.
    ''' </summary>
    Public Form1_open As Boolean = False
    Public Wallpaper As Boolean = True
    ''' <summary>
    ''' When True, Load_Config reads index_Fond from the INI and the background helpers use
    ''' Fond(index_Fond) instead of a random background; when False, index_Fond is forced to 0.
    ''' </summary>
    Public Wallpaper_fix As Boolean = False
    ''' <summary>
    ''' A missing or non-positive INI value becomes 5 in Load_Config, not this initial 15.
    ''' </summary>
    Public Wallpaper_Time As Integer = 15
    ''' <summary>
    ''' Rendering mode read by SetWallpaper and InitializePictureBox: 0 border, 1 Polaroid, 2
    ''' stacked pile, 3 original size, 4 fit the longer side, any other value cover the screen.
    ''' </summary>
    Public Choix_wallpaper As Integer = 4
    ''' <summary>
    ''' Load_Config replaces values outside 0..100 with 50.
    ''' </summary>
    Public Image_size_pile As Integer = 40
    ''' <summary>
    ''' Chooses in SetWallpaper_now between the next shuffled picture (True) and the single
    ''' Fichier_Image (False). Because this field is named Random, the generators in this module are
    ''' declared as System.Random.
    ''' </summary>
    Public Random As Boolean = True

    ''' <summary>
    ''' When False, framed and stacked images sit on the photo itself or on the previous pile rather
    ''' than on a background from Fond.
    ''' </summary>
    Public Random_wallpaper As Boolean = True
    Public t_wallpaper As Integer = 0
    Public Utilisateur As String
    Public Fich_CyneDor_INI As String
    Public Fich_Fond_JPG As String
    Public Repertorie_Images As String
    Public Repertorie_Images_DEF As String
    Public Repertorie_Wallpapers As String

    Public Fichier_Image As String
    Public b_Images As Boolean
    ''' <summary>
    ''' Index 0 through 46 are filled by Change_Trad_Lang; several entries stay empty in both
    ''' languages.
    ''' </summary>
    Public Traduction(1) As String
    Public Nb_Traductions As Integer = 1
    Public Choix_Langue As String
    Public Trad_Lang(46) As String
    Public Fich_CyneDor_Pictures_XML As String
    Public Fich_CyneDor_Random_XML As String
    ''' <summary>
    ''' Number of entries in the picture list. Sauvegarder_Configuration resets it to 0 and counts
    ''' up during a scan; Charger_Configuration reads it back from the "nb" attribute.
    ''' </summary>
    Public Nb_CyneDor_Pictures As Integer
    ''' <summary>
    ''' Kept open between calls so Rand can look up paths without reopening the file;
    ''' Charger_Configuration (re)opens it.
    ''' </summary>
    Public xFile_CyneDor_Pictures As New XMLFile()
    Public xFile_CyneDor_Random As New XMLFile()
    ''' <summary>
    ''' One-based list of scanned picture paths; index 0 is never filled.
    ''' </summary>
    Public fichier() As String
    ''' <summary>
    ''' Shuffled permutation of 1..t_max built by Generer_tableau_Aleatoire, one-based, e.g. for 3
    ''' pictures it might hold 2, 3, 1 at indices 1..3.
    ''' </summary>
    Public t_rnd() As Integer
    ''' <summary>
    ''' Position in the shuffled order. It is persisted in the random XML, so the sequence resumes
    ''' where it left off after a restart.
    ''' </summary>
    Public t_rnd_index As Integer
    Public t_max As Integer
    Public t_max_old As Integer
    Public nb_pile As Integer
    Public Nom_pile As String
    ''' <summary>
    ''' One-shot switch: the first stacked change after start goes through
    ''' Ajouter_New_image_pile_random and clears it.
    ''' </summary>
    Public start_pile As Boolean = True
    ''' <summary>
    ''' One-shot request consumed by the pile builders: when True, the base image is rebuilt from a
    ''' background before the next picture is stacked, and the flag is cleared.
    ''' </summary>
    Public Reset_pile As Boolean = False
    Public Reset_pile_preset As Boolean = False
    Public b_rotate_Images As Boolean = True
    ''' <summary>
    ''' The comparison runs on the lower-cased extension, so "PHOTO.JPG" passes; a path with no
    ''' extension gives an empty extension and returns False.
    ''' </summary>
    Function Extention_OK(ByVal ipath As String) As Boolean '* Cette d?n querry permet d?ermine l'extension du ficher s?ctionner
        Dim file_extention As String
        file_extention = Path.GetExtension(ipath) 'Retourne la valeur d?extentionn du chemin sp?if?
        file_extention = LCase(file_extention) '* LCase permet de forcer un str?g ?out en miniscule
        Select Case file_extention '* Selection case permet de vérifie chaque étant si l'extension du fichier s?ections? correspond ? la liste
            Case ".bmp"
                Return True 'return true s'il correspond ? une des extension list?'s
            Case ".gif"
                Return True 'return true s'il correspond ? une des extension list?'s
            Case ".jpe"
                Return True 'return true s'il correspond ? une des extension list?'s
            Case ".jpg"
                Return True 'return true s'il correspond ? une des extension list?'s
            Case ".jpeg"
                Return True 'return true s'il correspond ? une des extension list?'s
            Case ".jfif"
                Return True 'return true s'il correspond ? une des extension list?'s
            Case ".tif"
                Return True 'return true s'il correspond ? une des extension list?'s
            Case ".tiff"
                Return True 'return true s'il correspond ? une des extension list?'s
            Case ".png"
                Return True 'return true s'il correspond ? une des extension list?'s
            Case ".tga"
                Return True 'return true s'il correspond ? une des extension list?'s
            Case Else
                Return False 'return False s'il correspond ? aucune des extensions list?'s
        End Select
    End Function
    ''' <summary>
    ''' Rebuilds the UI strings for the language in Choix_Langue and pushes them onto Form3's menu.
    ''' Any value other than "Fr", including the empty string of a missing INI key, is turned into
    ''' "En", so the saved language is always one of the two.
    ''' </summary>
    Sub Change_Trad_Lang()
        Try
            ' Form1 is closed so it is built again with the new strings next time it opens.
            Form1.Close()
            ' Both language items are cleared first; the chosen branch then checks exactly one.
            Form3.EnglishToolStripMenuItem.Checked = False
            Form3.FrenchToolStripMenuItem.Checked = False
            Select Case Choix_Langue
                Case "Fr"
                    Trad_Lang(0) = "Démarrage automatique avec Windows"
                    Trad_Lang(1) = "Minimisé au démarrage"
                    Trad_Lang(2) = ""
                    Trad_Lang(3) = "Défaut"
                    Trad_Lang(4) = ""
                    Trad_Lang(5) = ""
                    Trad_Lang(6) = "Français"
                    Trad_Lang(7) = ""
                    Trad_Lang(8) = "Réglage du programme..."
                    Trad_Lang(9) = "Langue"
                    Trad_Lang(10) = "A propos"
                    Trad_Lang(11) = "Quitter"
                    Trad_Lang(12) = "Chargement de la page en cours..."
                    Trad_Lang(13) = "Terminé"
                    Trad_Lang(14) = "A propos"
                    Trad_Lang(15) = "CyneDor, est un logiciel open source développé avec Windows Visual basic Express 2008 et basé sur ImageMagick."
                    Trad_Lang(16) = "Changer le fond d'écran"
                    Trad_Lang(17) = "Aléatoire"
                    Trad_Lang(18) = "Choisir ce fond d'écran"
                    Trad_Lang(19) = "Modes Prédéfinis"
                    Trad_Lang(20) = "Plein écran"
                    Trad_Lang(21) = "Fond d'écran"
                    Trad_Lang(22) = "Identique"
                    Trad_Lang(23) = "Mode"
                    Trad_Lang(24) = "Polaroid"
                    Trad_Lang(25) = "Identique"
                    Trad_Lang(26) = "Rotation image"
                    Trad_Lang(27) = "Bordure"
                    Trad_Lang(28) = "Noir et blanc"
                    Trad_Lang(29) = "Changement du fond d'écran en cours..."
                    Trad_Lang(30) = "Double Clique gauche pour changer le fond d'écran ou clique-droit pour contrôler le logiciel."
                    Trad_Lang(31) = "Peinture à l'huile"
                    Trad_Lang(32) = "Fond d'écran"
                    Trad_Lang(33) = ""
                    Trad_Lang(34) = ""
                    Trad_Lang(35) = ""
                    Trad_Lang(36) = "Centrer"
                    Trad_Lang(37) = "Taille (% de l'écran)"
                    Trad_Lang(38) = "Changement dans"
                    Trad_Lang(39) = ""
                    Trad_Lang(40) = ""
                    Trad_Lang(41) = "En négatif"
                    Trad_Lang(42) = "Wallpaper par défaut à la fermeture"
                    Trad_Lang(43) = "Pile"
                    Trad_Lang(44) = "Bordure (Couleur/Taille)"
                    Trad_Lang(45) = "Optimiser"
                    Trad_Lang(46) = "Choix du fond d'écran impossible dans ce mode !"

                    Form3.FrenchToolStripMenuItem.Checked = True
                Case Else
                    Choix_Langue = "En"
                    Trad_Lang(0) = "Auto Start with Windows"
                    Trad_Lang(1) = "Start minimized"
                    Trad_Lang(2) = ""
                    Trad_Lang(3) = "Default"
                    Trad_Lang(4) = ""
                    Trad_Lang(5) = ""
                    Trad_Lang(6) = "French"
                    Trad_Lang(7) = ""
                    Trad_Lang(8) = "Setting the program ... '"
                    Trad_Lang(9) = "Language"
                    Trad_Lang(10) = "About"
                    Trad_Lang(11) = "Exit"
                    Trad_Lang(12) = "Page loading in progress ..."
                    Trad_Lang(13) = "Done"
                    Trad_Lang(14) = "About"
                    Trad_Lang(15) = "CyneDor is an open source software developed with Visual Basic Express Windows 2008 and based on ImageMagick."
                    Trad_Lang(16) = "Change Background"
                    Trad_Lang(17) = "Random"
                    Trad_Lang(18) = "Choose this background"
                    Trad_Lang(19) = "Preset Modes"
                    Trad_Lang(20) = "Full Screen"
                    Trad_Lang(21) = "Wallpaper"
                    Trad_Lang(22) = "Same"
                    Trad_Lang(23) = "Mode"
                    Trad_Lang(24) = "Polaroid"
                    Trad_Lang(25) = "Same"
                    Trad_Lang(26) = "image rotation"
                    Trad_Lang(27) = "Border"
                    Trad_Lang(28) = "Black and White"
                    Trad_Lang(29) = "Changing the wallpaper in progress ..."
                    Trad_Lang(30) = "Double Click the left for changing the wallpaper or click-right to control the software."
                    Trad_Lang(31) = "Oil"
                    Trad_Lang(32) = "Wallpaper"
                    Trad_Lang(33) = ""
                    Trad_Lang(34) = ""
                    Trad_Lang(35) = ""
                    Trad_Lang(36) = "Center"
                    Trad_Lang(37) = "Size (% of the screen)"
                    Trad_Lang(38) = "Change"
                    Trad_Lang(39) = ""
                    Trad_Lang(40) = ""
                    Trad_Lang(41) = "On the negative"
                    Trad_Lang(42) = "Restore default wallpaper at close"
                    Trad_Lang(43) = "Battery"
                    Trad_Lang(44) = "Border (Color / Size)"
                    Trad_Lang(45) = "Optimize"
                    Trad_Lang(46) = "Choice of wallpaper impossible in this mode !"

                    Form3.EnglishToolStripMenuItem.Checked = True
            End Select

            ' Only these entries of Trad_Lang are applied here; the rest are read by code outside
            ' this module.
            Form3.OuvrirToolStripMenuItem.Text = Trad_Lang(8)
            Form3.ModeToolStripMenuItem.Text = Trad_Lang(19)
            Form3.BordureToolStripMenuItem.Text = Trad_Lang(27)
            Form3.PolaroidToolStripMenuItem.Text = Trad_Lang(24)
            Form3.PileToolStripMenuItem.Text = Trad_Lang(43)
            Form3.OptimiserToolStripMenuItem.Text = Trad_Lang(45)

            Form3.PleinÉcranToolStripMenuItem.Text = Trad_Lang(20)
            Form3.LangueToolStripMenuItem.Text = Trad_Lang(9)
            Form3.AProposToolStripMenuItem.Text = Trad_Lang(10)
            Form3.QuitterToolStripMenuItem2.Text = Trad_Lang(11)

            ' The choice is saved at once, so it survives even without a later Save_config. An
            ' exception in any earlier step skips this write.
            ecrireINI(Fich_CyneDor_INI, Utilisateur, "Language", Choix_Langue)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' ANSI entry point, so section, key and value strings are converted to the system code page.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA"( _
ByVal lpApplicationName As String, _
ByVal lpKeyName As String, _
ByVal lpDefault As String, _
ByVal lpReturnedString As System.Text.StringBuilder, _
ByVal nSize As Int32, _
ByVal lpFileName As String) As Int32

    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA"( _
ByVal lpApplicationName As String, _
ByVal lpKeyName As String, _
ByVal lpString As String, _
ByVal lpFileName As String) As Int32

    ''' <summary>
    ''' Declared Auto, so the runtime picks the wide or ANSI variant and marshals lpvParam to match.
    ''' </summary>
    Private Declare Auto Function SystemParametersInfo Lib "user32.dll" (ByVal uAction As Integer, ByVal uParam As Integer, ByVal lpvParam As String, ByVal fuWinIni As Integer) As Integer


    ''' <summary>
    ''' A missing key or file gives an empty string, because the default passed is empty. Values
    ''' longer than the 32768-character buffer are cut.
    ''' </summary>
    Public Function lireINI(ByVal fichier As String, ByVal Entete As String, ByVal Variable As String) As String
        ' The same 32768 figure is passed as nSize below; the two must agree or the API could
        ' write past the buffer.
        Dim texteRecupere As New System.Text.StringBuilder(32768)
        Dim valeurDefaut As String = ""
        Try
            GetPrivateProfileString(Entete, Variable, valeurDefaut, texteRecupere, 32768, fichier)
            Return texteRecupere.ToString
        Catch
            Return valeurDefaut
        End Try
    End Function
    ''' <summary>
    ''' The API's return value is not checked, so a failed write goes unnoticed, just as any
    ''' exception is discarded.
    ''' </summary>
    Public Sub ecrireINI(ByVal fichier As String, ByVal entete As String, ByVal variable As String, ByVal valeur As String)
        Try
            WritePrivateProfileString(entete, variable, valeur, fichier)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Only the exact texts "0" and "False" (written by Str) read as False. Anything else, including
    ''' the empty string of a missing key, reads as True.
    ''' </summary>
    Public Function string_boolean(ByVal s As String) As Boolean
        Try
            If s = "0" Or s = "False" Then Return False
            Return True
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Val reads the leading number and ignores the rest, e.g. " 15" gives 15, "12abc" gives 12 and
    ''' "" gives 0. CInt then rounds half to even, so "2.5" gives 2. If CInt overflows, the catch
    ''' falls through and the function returns its default 0.
    ''' </summary>
    Public Function string_integer(ByVal s As String) As Integer
        Try
            Return CInt(Val(s))
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Same name as the parameterless Sub below; the calls are told apart by their arguments.
    ''' </summary>
    Private Declare Auto Function SetProcessWorkingSetSize Lib "kernel32.dll" (ByVal procHandle As IntPtr, ByVal min As Int32, ByVal max As Int32) As Boolean
    ''' <summary>
    ''' Calls the kernel32 routine for the current process with -1 for both limits, after each
    ''' wallpaper is applied. Errors are ignored.
    ''' </summary>
    Public Sub SetProcessWorkingSetSize()
        Try
            Dim proc As System.Diagnostics.Process = System.Diagnostics.Process.GetCurrentProcess
            SetProcessWorkingSetSize(proc.Handle, -1, -1)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the path of the next picture in the shuffled order, or Nothing. The index wraps from
    ''' past the end back to 1: with 7 pictures, index 7 becomes 8 and then 1. The new index is
    ''' saved before the lookup, so it is on disk even if the lookup fails.
    ''' </summary>
    Public Function Rand() As String
        Dim rnd As String
        Try
            If Nb_CyneDor_Pictures > 0 Then
                t_rnd_index = t_rnd_index + 1
                If t_rnd_index > Nb_CyneDor_Pictures Then t_rnd_index = 1
                xFile_CyneDor_Random.SetElementValue("xml/IMG", "Index", CStr(t_rnd_index), 0)
                xFile_CyneDor_Random.SaveFile(Fich_CyneDor_Random_XML)
                ' Keys are five-digit padded, e.g. index 42 reads "TAB00042", matching what
                ' Ecrire_NEW_Aleatoire wrote; the value is a position in the sorted list.
                rnd = xFile_CyneDor_Random.GetElementValue("xml/RND", "TAB" & Format(t_rnd_index, "00000"), 0)
                Dim chemin As String = xFile_CyneDor_Pictures.GetElementValue("xml/Chemin", "Img" & rnd, 0)
                ' A listed file that no longer exists makes the whole folder be rescanned, and
                ' this call yields Nothing so nothing is applied this time.
                If File.Exists(chemin) Then Return chemin Else Sauvegarder_Configuration(Repertorie_Images) : Return Nothing
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Does nothing when the list is empty. When Rand returns Nothing, SetWallpaper finds no file
    ''' and starts a rescan.
    ''' </summary>
    Public Sub CyneDor()
        Try
            If Nb_CyneDor_Pictures > 0 Then SetWallpaper(Rand(), Choix_wallpaper)
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Chooses the background that the framed photo in s_Images_temp is laid on, stores it in the
    ''' module field Fich_Fond_JPG, and hands both to Image_Fond_Photo with s_JPG as the output.
    ''' generator.Next(1, NB_Fond + 1) yields 1..NB_Fond inclusive, e.g. 1..3 for three backgrounds.
    ''' </summary>
    Private Sub Choix_fond_ecran(ByVal s_Images As String, ByVal s_Images_temp As String, ByVal s_JPG As String)
        Dim generator As New System.Random

        If Random_wallpaper = True Then
            If NB_Fond > 0 Then
                If Wallpaper_fix = True Then
                    ' A fixed background is used only if index_Fond is in 1..NB_Fond and its file
                    ' exists; otherwise the photo itself becomes the background.
                    If index_Fond > 0 And index_Fond <= NB_Fond Then
                        Fich_Fond_JPG = Fond(index_Fond)
                        If Not File.Exists(Fich_Fond_JPG) Then Fich_Fond_JPG = s_Images
                    Else
                        Fich_Fond_JPG = s_Images
                    End If
                Else
                    Fich_Fond_JPG = Fond(generator.Next(1, NB_Fond + 1))
                    If Not File.Exists(Fich_Fond_JPG) Then
                        ' Falls back to a black mask the size of the primary screen, created on
                        ' first use by Masque_Noir.
                        Fich_Fond_JPG = repfond_TMP & "MASK_noir.jpg"
                        If Not File.Exists(Fich_Fond_JPG) Then Masque_Noir(CStr(desktopW), CStr(desktopH))
                    End If
                End If
            Else
                Fich_Fond_JPG = repfond_TMP & "MASK_noir.jpg"
                If Not File.Exists(Fich_Fond_JPG) Then Masque_Noir(CStr(desktopW), CStr(desktopH))
            End If
        Else
            ' With random backgrounds off, the original photo serves as its own background.
            Fich_Fond_JPG = s_Images
            If Not File.Exists(Fich_Fond_JPG) Then
                Fich_Fond_JPG = repfond_TMP & "MASK_noir.jpg"
                If Not File.Exists(Fich_Fond_JPG) Then Masque_Noir(CStr(desktopW), CStr(desktopH))
            End If
        End If


        Image_Fond_Photo(s_Images_temp, s_JPG, Fich_Fond_JPG)
    End Sub
    ''' <summary>
    ''' Writes a bare background into s_JPG, trying the given background file, then the photo, then
    ''' a black screen. The parameter Fich_Fond_JPG hides the module field, so changing it here does
    ''' not touch the field.
    ''' </summary>
    Private Sub Choix_fond_ecran_seul(ByVal s_Images As String, ByVal Fich_Fond_JPG As String, ByVal s_JPG As String)
        If File.Exists(Fich_Fond_JPG) Then
            Image_Fond_seule(Fich_Fond_JPG, s_JPG)
        Else
            Fich_Fond_JPG = s_Images
            If File.Exists(Fich_Fond_JPG) Then
                Image_Fond_seule(Fich_Fond_JPG, s_JPG)
            Else
                Fond_ecran_noir()
            End If

        End If
    End Sub
    ''' <summary>
    ''' Output goes to repfond_TMP WallPaper.jpg, the same path SetWallpaper uses for s_JPG.
    ''' </summary>
    Private Sub Fond_ecran_noir()
        If Not File.Exists(repfond_TMP & "MASK_noir.jpg") Then Masque_Noir(CStr(desktopW), CStr(desktopH))
        Image_Fond_seule(repfond_TMP & "MASK_noir.jpg", repfond_TMP & "WallPaper.jpg")
    End Sub

    ''' <summary>
    ''' Stacks one more picture on the current pile. If Reset_pile is set, the base is first redrawn
    ''' from a background into s_JPG. Then the photo is resized, turned into a pile element and
    ''' composited onto s_JPG, and the result is copied to s_Pile so the next call can start from
    ''' it.
    ''' </summary>
    Private Sub Ajouter_New_image_pile(ByVal s_Images As String, ByVal s_Images_temp As String, ByVal s_Images_resize As String, ByVal s_Pile As String, ByVal s_JPG As String)
        Dim generator As New System.Random

        If Random_wallpaper = True Then
            If NB_Fond > 0 Then
                Fich_Fond_JPG = Fond(generator.Next(1, NB_Fond + 1))
                ' Reset_pile is cleared as soon as it is seen, so the base is rebuilt only once
                ' per request.
                If Reset_pile = True Then
                    Reset_pile = False
                    If Wallpaper_fix = True Then
                        Fich_Fond_JPG = Fond(index_Fond)
                    Else
                        Fich_Fond_JPG = Fond(generator.Next(1, NB_Fond + 1))
                    End If
                    Choix_fond_ecran_seul(s_Images, Fich_Fond_JPG, s_JPG)
                Else
                    Fich_Fond_JPG = Fond(generator.Next(1, NB_Fond + 1))
                End If
            Else
                If Reset_pile = True Then
                    Reset_pile = False
                    Fond_ecran_noir()
                End If

                ' Without backgrounds the pile keeps growing on the existing WallPaper.jpg.
                Fich_Fond_JPG = repfond_TMP & "WallPaper.jpg"
            End If
        Else
            If index_Fond > 0 And index_Fond <= NB_Fond Then
                If Reset_pile = True Then
                    Reset_pile = False
                    Fich_Fond_JPG = Fond(index_Fond)
                    Choix_fond_ecran_seul(s_Images, Fich_Fond_JPG, s_JPG)
                Else
                    Fich_Fond_JPG = Fond(index_Fond)
                End If

            Else
                If Reset_pile = True Then
                    Reset_pile = False
                    Fich_Fond_JPG = s_Images
                    Choix_fond_ecran_seul(s_Images, Fich_Fond_JPG, s_JPG)
                Else
                    ' With no valid fixed background the previous pile, WallPaper_old.jpg, is the
                    ' base.
                    Fich_Fond_JPG = s_Pile
                End If
            End If
        End If

        Redimentionner_Image_finale(s_Images, s_Images_resize)
        Pile_image(s_Images_resize, s_Images_temp, Choix_wallpaper)
        ' s_JPG is both the base and the output, so each call adds to what the previous call left
        ' there.
        Image_Fond_Photo_XY(s_Images_temp, s_JPG, s_JPG)
        ' The old copy is deleted first because File.Copy without overwrite throws when the target
        ' exists.
        If File.Exists(s_Pile) Then File.Delete(s_Pile)
        File.Copy(s_JPG, s_Pile)
    End Sub
    ''' <summary>
    ''' Its body matches Ajouter_New_image_pile step for step. SetWallpaper calls it only for the
    ''' first stacked change after start_pile was set.
    ''' </summary>
    Private Sub Ajouter_New_image_pile_random(ByVal s_Images As String, ByVal s_Images_temp As String, ByVal s_Images_resize As String, ByVal s_Pile As String, ByVal s_JPG As String)

        Dim generator As New System.Random
        If Random_wallpaper = True Then
            If NB_Fond > 0 Then
                Fich_Fond_JPG = Fond(generator.Next(1, NB_Fond + 1))
                If Reset_pile = True Then
                    Reset_pile = False
                    If Wallpaper_fix = True Then
                        Fich_Fond_JPG = Fond(index_Fond)
                    Else
                        Fich_Fond_JPG = Fond(generator.Next(1, NB_Fond + 1))
                    End If
                    Choix_fond_ecran_seul(s_Images, Fich_Fond_JPG, s_JPG)
                Else
                    Fich_Fond_JPG = Fond(generator.Next(1, NB_Fond + 1))
                End If
            Else
                If Reset_pile = True Then
                    Reset_pile = False
                    Fond_ecran_noir()

                End If
                Fich_Fond_JPG = repfond_TMP & "WallPaper.jpg"
            End If
        Else
            If index_Fond > 0 And index_Fond <= NB_Fond Then
                If Reset_pile = True Then
                    Reset_pile = False
                    Fich_Fond_JPG = Fond(index_Fond)
                    Choix_fond_ecran_seul(s_Images, Fich_Fond_JPG, s_JPG)
                Else
                    Fich_Fond_JPG = Fond(index_Fond)
                End If
            Else
                If Reset_pile = True Then
                    Reset_pile = False
                    Fich_Fond_JPG = s_Images
                    Choix_fond_ecran_seul(s_Images, Fich_Fond_JPG, s_JPG)
                Else
                    Fich_Fond_JPG = s_Pile
                End If
            End If
        End If

        Redimentionner_Image_finale(s_Images, s_Images_resize)
        Pile_image(s_Images_resize, s_Images_temp, Choix_wallpaper)
        Image_Fond_Photo_XY(s_Images_temp, s_JPG, s_JPG)
        If File.Exists(s_Pile) Then File.Delete(s_Pile)
        File.Copy(s_JPG, s_Pile)
    End Sub
    ''' <summary>
    ''' Renders s_Images in mode choix into WallPaper.jpg under repfond_TMP. Modes 0 to 2 only build
    ''' the file, and the caller applies it with SetWallpaper_temp; other modes build and apply it
    ''' here. All intermediate files share the fixed names below, so two calls must not overlap.
    ''' </summary>
    Public Sub SetWallpaper(ByVal s_Images As String, ByVal choix As Integer)
        Try
            Dim s_Images_resize As String
            Dim s_Images_temp As String
            Dim s_JPG As String
            Dim s_Pile As String

            s_Images_resize = repfond_TMP & "Bing-resize.jpg"
            s_Images_temp = repfond_TMP & "Bing-temp.png"
            s_JPG = repfond_TMP & "WallPaper.jpg"
            s_Pile = repfond_TMP & "WallPaper_old.jpg"

            ' Stored in the module-level desktopW and desktopH, which the background helpers read
            ' for the black mask size.
            desktopW = Screen.PrimaryScreen.Bounds.Width
            desktopH = Screen.PrimaryScreen.Bounds.Height
            If File.Exists(s_Images) Then '*recupere le chemin vers le fichier image d?ir? par l'utilisateur
                ' First pass handles the one-time start of a pile: the first stacked picture after
                ' start_pile goes through the random variant and returns, skipping the second
                ' Select.
                Select Case choix
                    Case 0

                    Case 1

                    Case 2
                        If start_pile = True Then
                            start_pile = False

                            Ajouter_New_image_pile_random(s_Images, s_Images_temp, s_Images_resize, s_Pile, s_JPG)

                            Exit Sub
                        End If

                End Select
                Select Case choix
                    Case 0

                        Redimentionner_Image_finale(s_Images, s_Images_resize)
                        Border2_image(s_Images_resize, s_Images_temp, color_border)

                        Choix_fond_ecran(s_Images, s_Images_temp, s_JPG)
                    Case 1

                        Redimentionner_Image_finale(s_Images, s_Images_resize)
                        Polaroid_image(s_Images_resize, s_Images_temp, "CyneDor")
                        Choix_fond_ecran(s_Images, s_Images_temp, s_JPG)
                    Case 2

                        Ajouter_New_image_pile(s_Images, s_Images_temp, s_Images_resize, s_Pile, s_JPG)


                    ' Any mode other than 0 to 2 is resized by InitializePictureBox and applied
                    ' immediately.
                    Case Else
                        InitializePictureBox(s_Images, s_JPG)
                        SetWallpaper_temp()
                End Select


            Else
                ' A missing source file, including a Nothing path from Rand, triggers a full
                ' rescan of Repertorie_Images.
                Sauvegarder_Configuration(Repertorie_Images)
            End If
        Catch e As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Applies ipath directly without any rendering: it sets the Desktop registry style values,
    ''' writes a BMP copy to repfond_TMP WallPaper.bmp and passes that path to SystemParametersInfo.
    ''' Nothing happens when the file does not exist.
    ''' </summary>
    Sub SetWallpaper_DEF(ByVal ipath As String) '* initialisation du changement de fond d'?rand de l'utilisateur
        Try
            Dim newImage As System.Drawing.Image

            If File.Exists(ipath) Then '*recupere le chemin vers le fichier image d?ir? par l'utilisateur
                Dim regkey As RegistryKey
                regkey = Registry.CurrentUser.OpenSubKey("Control Panel\\Desktop", True)
                regkey.SetValue("WallpaperStyle", "2")
                regkey.SetValue("TileWallpaper", "0")
                regkey.Close()

                newImage = System.Drawing.Image.FromFile(ipath)
                newImage.Save(repfond_TMP & "WallPaper.bmp", System.Drawing.Imaging.ImageFormat.Bmp)
                ' Disposing releases the lock Image.FromFile holds on the source file.
                newImage.Dispose()

                SystemParametersInfo(20, 0, repfond_TMP & "WallPaper.bmp", 3)
                SetProcessWorkingSetSize()
            End If
        Catch e As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Applies repfond_TMP WallPaper.jpg as the desktop. It converts the file to WallPaper.bmp and
    ''' passes that to SystemParametersInfo, then closes Form3's info balloon. It assumes
    ''' WallPaper.jpg was already built by SetWallpaper; if it is missing, FromFile throws and the
    ''' change is dropped.
    ''' </summary>
    Public Sub SetWallpaper_temp()
        Try
            Dim s_JPG As String '*variable pour le ficher jpg ? changer
            Dim newImage As System.Drawing.Image '* permet l'appel a la class drawing.image

            If Form3.Timer_Wallpaper.Enabled = True Then
                Form3.ntInc.Icon = My.Resources.CyneDor
            End If
            s_JPG = repfond_TMP & "WallPaper.jpg"
            Dim regkey As RegistryKey
            regkey = Registry.CurrentUser.OpenSubKey("Control Panel\\Desktop", True)
            regkey.SetValue("WallpaperStyle", "1")
            regkey.SetValue("TileWallpaper", "0")
            regkey.Close()
            newImage = System.Drawing.Image.FromFile(s_JPG)
            newImage.Save(repfond_TMP & "WallPaper.bmp", System.Drawing.Imaging.ImageFormat.Bmp)
            ' Disposed before the system call so WallPaper.jpg is unlocked and the next build can
            ' overwrite it.
            newImage.Dispose()
            SystemParametersInfo(20, 0, repfond_TMP & "WallPaper.bmp", 3)

            ' Lets pending window messages run so the icon and desktop repaint before the
            ' working-set call.
            Application.DoEvents()
            If Form3.Timer_Wallpaper.Enabled = True Then
                If Wallpaper = True Then
                    Form3.ntInc.Icon = My.Resources.CyneDor
                Else
                    Form3.ntInc.Icon = My.Resources.CyneDor
                End If
            End If
            SetProcessWorkingSetSize()
            Form3.Fermer_Info_Bull()
        Catch e As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Writes FichierSource, resized, into FichierDestination. The image's pixel size gives x_i
    ''' and y_i. Mode 3 keeps that size. Mode 4 sets the longer
    ''' side to the matching screen side, e.g. 2000x1000 on 1920x1080 gives 1920x960. Other modes
    ''' compare aspect ratios and match the side that makes the picture cover the screen, e.g.
    ''' 3000x1000 (ratio 3) against 1.78 gives 3240x1080.
    ''' </summary>
    Private Sub InitializePictureBox(ByVal FichierSource As String, ByVal FichierDestination As String)
        Try
            Form5.PictureBox1.Visible = False
            Form5.PictureBox1.SizeMode = PictureBoxSizeMode.AutoSize
            ' Loaded through PictureBox1 in AutoSize mode, and its Width and Height are the source
            ' pixel size used below.
            Form5.PictureBox1.Image = System.Drawing.Image.FromFile(FichierSource)

            Dim x_i As Integer = Form5.PictureBox1.Image.Width
            Dim y_i As Integer = Form5.PictureBox1.Image.Height

            Dim New_x As Integer
            Dim New_y As Integer

            Select Case Choix_wallpaper
                Case 3
                    New_y = y_i
                    New_x = x_i
                Case 4
                    If x_i < y_i Then
                        New_y = Screen.PrimaryScreen.Bounds.Height
                        ' "/" divides in floating point and the Integer assignment rounds, e.g.
                        ' 1000x2000 on a 1080-high screen gives 540x1080.
                        New_x = New_y * x_i / y_i
                    Else
                        New_x = Screen.PrimaryScreen.Bounds.Width
                        New_y = New_x * y_i / x_i
                    End If
                Case Else
                    Dim ratioDesktop As Double = Screen.PrimaryScreen.Bounds.Width / Screen.PrimaryScreen.Bounds.Height
                    Dim ratioImage As Double = x_i / y_i
                    If ratioImage > ratioDesktop Then
                        New_y = Screen.PrimaryScreen.Bounds.Height
                        New_x = New_y * x_i / y_i
                    Else
                        New_x = Screen.PrimaryScreen.Bounds.Width
                        New_y = New_x * y_i / x_i
                    End If
            End Select


            'Create the source bitmap
            Dim bmpNewSource As New Bitmap(Form5.PictureBox1.Image)
            ' The target is drawn at the new size in one DrawImage call, which both scales the
            ' picture and fixes its pixel size.
            Dim bmpNewTarget As New Bitmap(New_x, New_y)
            Dim g As Graphics
            g = Graphics.FromImage(bmpNewTarget)
            g.DrawImage(bmpNewSource, 0, 0, New_x, New_y)
            g.Dispose()
            bmpNewSource.Dispose()
            Form5.PictureBox2.Left = 5
            Form5.PictureBox2.Top = 5
            Form5.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
            Form5.PictureBox2.Width = New_x
            Form5.PictureBox2.Height = New_y

            Form5.PictureBox2.Image = bmpNewTarget
            ' Saved in BMP format even though SetWallpaper passes a .jpg path; Image.FromFile in
            ' SetWallpaper_temp reads the file by its content.
            Form5.PictureBox2.Image.Save(FichierDestination, System.Drawing.Imaging.ImageFormat.Bmp)

            bmpNewSource = Nothing
            bmpNewTarget = Nothing

            ' Disposing both images frees the source file and the bitmap memory once the file is
            ' written.
            Form5.PictureBox1.Image.Dispose()
            Form5.PictureBox2.Image.Dispose()

        Catch e As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Runs one wallpaper change: either the next shuffled picture or the fixed Fichier_Image in
    ''' the current mode, then SetWallpaper_temp applies the file. For modes other than 0 to 2 the
    ''' file is applied twice, once inside SetWallpaper and once here.
    ''' </summary>
    Public Sub SetWallpaper_now()
        b_change_en_cours = True
        Form3.ntInc.Icon = My.Resources.CyneDor
        If Random = True Then

            CyneDor()
        Else
            SetWallpaper(Fichier_Image, Choix_wallpaper)

        End If

        SetWallpaper_temp()
        b_change_en_cours = False
    End Sub

    ''' <summary>
    ''' Adds or removes a value named after the product under the current user's Run key, pointing
    ''' at this executable. Removing a value that is not there throws, and that is swallowed.
    ''' </summary>
    Public Sub Auto_Start_Windows()
        Try
            Dim reg As Microsoft.Win32.RegistryKey

            reg = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run", True)

            If AutoStart = True Then
                reg.SetValue(Application.ProductName, System.Windows.Forms.Application.ExecutablePath)
            Else
                reg.DeleteValue(Application.ProductName)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' An empty or Nothing path is skipped, since VB compares "" equal to Nothing. Unlike most of
    ''' this module, errors are shown to the user in a message box.
    ''' </summary>
    Public Sub Creation_repertoire(ByVal ipath As String)
        Try
            If Not ipath = Nothing Then
                If Not Directory.Exists(ipath) Then
                    Good_DIR(ipath)
                    Directory.CreateDirectory(ipath)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Adds a trailing backslash only when one is missing, e.g. "C:\Img" gives "C:\Img\" and
    ''' "C:\Img\" comes back unchanged.
    ''' </summary>
    Function Good_DIR(ByVal ipath As String) As String
        If ipath.EndsWith("\") = False Then '*Cherche en bout de ligne dans le chemin s'il y a un backslash
            Return ipath & "\" '* cr?me le chemin avec le backslash
        Else
            Return ipath '* retourne la même ligne de caract?s
        End If
    End Function
    ''' <summary>
    ''' Restores all settings from the user's INI section and then loads or rebuilds the picture and
    ''' background lists. On Error Resume Next lets a failing line be skipped while the rest still
    ''' loads.
    ''' </summary>
    Public Sub Load_Config()
        On Error Resume Next
        Choix_Langue = lireINI(Fich_CyneDor_INI, Utilisateur, "Language")
        ' A negative stored pile index makes the pile be fully reset before anything else loads.
        nb_pile = string_integer(lireINI(Fich_CyneDor_INI, Utilisateur, "Index_Pile"))

        If nb_pile < 0 Then Reset_Pile_Total()

        AutoStart = string_boolean(lireINI(Fich_CyneDor_INI, Utilisateur, "AutoStart"))
        StartMin = string_boolean(lireINI(Fich_CyneDor_INI, Utilisateur, "StartMin"))
        Wallpaper = string_boolean(lireINI(Fich_CyneDor_INI, Utilisateur, "Wallpaper"))

        ' INI key lookup ignores case, so this reads the "WallPaperTime" key that Save_config
        ' writes.
        Wallpaper_Time = string_integer(lireINI(Fich_CyneDor_INI, Utilisateur, "WallpaperTime"))
        If Wallpaper_Time <= 0 Then Wallpaper_Time = 5
        type_time = string_integer(lireINI(Fich_CyneDor_INI, Utilisateur, "Type_Time"))
        If type_time <= 0 Then type_time = 0

        ' A missing key gives 0, which passes the range check and stays 0.
        Image_size_pile = string_integer(lireINI(Fich_CyneDor_INI, Utilisateur, "Size"))

        If Image_size_pile < 0 Or Image_size_pile > 100 Then Image_size_pile = 50

        color_border = lireINI(Fich_CyneDor_INI, Utilisateur, "color_border")
        ' VB treats "" as equal to Nothing, so a missing key also falls back to "white";
        ' size_border below works the same way with "4".
        If color_border = Nothing Then color_border = "white"

        size_border = lireINI(Fich_CyneDor_INI, Utilisateur, "size_border")
        If size_border = Nothing Then size_border = "4"

        b_rotate_Images = string_boolean(lireINI(Fich_CyneDor_INI, Utilisateur, "b_rotate_Images"))

        Repertorie_Images = lireINI(Fich_CyneDor_INI, Utilisateur, "Destination")

        ' A saved folder that exists reuses the existing XML lists. Otherwise the user's Pictures
        ' folder is scanned and the lists are rebuilt, which can take a while on a large folder.
        If Directory.Exists(Repertorie_Images) Then
            Charger_Configuration()
        Else
            Repertorie_Images_DEF = My.Computer.FileSystem.SpecialDirectories.MyPictures
            Repertorie_Images = Repertorie_Images_DEF
            Sauvegarder_Configuration(Repertorie_Images)
        End If

        Repertorie_Wallpapers = lireINI(Fich_CyneDor_INI, Utilisateur, "Wallpapers")

        ' Backgrounds are always loaded, from My Pictures when the saved folder is gone; the
        ' fallback path is not written back here.
        If Directory.Exists(Repertorie_Wallpapers) Then
            chargerFond()
        Else
            Repertorie_Wallpapers = My.Computer.FileSystem.SpecialDirectories.MyPictures
            chargerFond()
        End If

        Choix_wallpaper = string_integer(lireINI(Fich_CyneDor_INI, Utilisateur, "Choix_wallpaper"))

        Random_wallpaper = string_boolean(lireINI(Fich_CyneDor_INI, Utilisateur, "Random_wallpaper"))

        Wallpaper_fix = string_boolean(lireINI(Fich_CyneDor_INI, Utilisateur, "Wallpaper_fix"))

        If Wallpaper_fix = True Then index_Fond = string_integer(lireINI(Fich_CyneDor_INI, Utilisateur, "index_Fond")) Else index_Fond = 0

        b_Filtre_NB_wallpaper = string_boolean(lireINI(Fich_CyneDor_INI, Utilisateur, "Filtre_NB_wallpaper"))
        b_Filtre_OP_wallpaper = string_boolean(lireINI(Fich_CyneDor_INI, Utilisateur, "Filtre_OP_wallpaper"))
        b_Filtre_NE_wallpaper = string_boolean(lireINI(Fich_CyneDor_INI, Utilisateur, "Filtre_NE_wallpaper"))


    End Sub

    ''' <summary>
    ''' Writes the settings read by Load_Config back to the INI. Str gives a leading space for
    ''' non-negative numbers (" 15"), which Val in string_integer ignores, and "True" or "False" for
    ''' Booleans, which string_boolean reads back.
    ''' </summary>
    Public Sub Save_config()
        On Error Resume Next

        ecrireINI(Fich_CyneDor_INI, Utilisateur, "Language", Choix_Langue)
        ecrireINI(Fich_CyneDor_INI, Utilisateur, "AutoStart", Str(AutoStart))
        ecrireINI(Fich_CyneDor_INI, Utilisateur, "StartMin", Str(StartMin))
        ecrireINI(Fich_CyneDor_INI, Utilisateur, "Type_Time", CStr(type_time))

        ecrireINI(Fich_CyneDor_INI, Utilisateur, "Wallpaper", Str(Wallpaper))
        ecrireINI(Fich_CyneDor_INI, Utilisateur, "Size", Str(Image_size_pile))
        ecrireINI(Fich_CyneDor_INI, Utilisateur, "color_border", color_border)
        ecrireINI(Fich_CyneDor_INI, Utilisateur, "size_border", size_border)

        ecrireINI(Fich_CyneDor_INI, Utilisateur, "b_rotate_Images", Str(b_rotate_Images))

        ecrireINI(Fich_CyneDor_INI, Utilisateur, "WallPaperTime", Str(Wallpaper_Time))

        ecrireINI(Fich_CyneDor_INI, Utilisateur, "Choix_wallpaper", Str(Choix_wallpaper))

        ecrireINI(Fich_CyneDor_INI, Utilisateur, "Random_wallpaper", Str(Random_wallpaper))
        ecrireINI(Fich_CyneDor_INI, Utilisateur, "Wallpaper_fix", Str(Wallpaper_fix))
        ecrireINI(Fich_CyneDor_INI, Utilisateur, "index_Fond", Str(index_Fond))

        ecrireINI(Fich_CyneDor_INI, Utilisateur, "Filtre_NB_wallpaper", Str(b_Filtre_NB_wallpaper))
        ecrireINI(Fich_CyneDor_INI, Utilisateur, "Filtre_OP_wallpaper", Str(b_Filtre_OP_wallpaper))
        ecrireINI(Fich_CyneDor_INI, Utilisateur, "Filtre_NE_wallpaper", Str(b_Filtre_NE_wallpaper))
    End Sub
    ''' <summary>
    ''' Opens both XML files into the module-level objects and reads the picture count and the saved
    ''' position. If either open or conversion throws, the remaining fields keep their earlier
    ''' values.
    ''' </summary>
    Public Sub Charger_Configuration()
        Try
            xFile_CyneDor_Pictures.OpenFile(Fich_CyneDor_Pictures_XML)
            Nb_CyneDor_Pictures = CInt(xFile_CyneDor_Pictures.GetAttribute("xml/Chemin", "nb", 0))
            xFile_CyneDor_Random.OpenFile(Fich_CyneDor_Random_XML)

            t_rnd_index = CInt(xFile_CyneDor_Random.GetElementValue("xml/IMG", "Index", 0))
            If Form1_open Then
                ' The scrollbar is reset to 0 and its range is set to the new count whenever Form1
                ' is open.
                Form1.VS_Images.Maximum = Nb_CyneDor_Pictures
                Form1.VS_Images.Minimum = 0
                Form1.VS_Images.Value = 0
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds both XML files from a recursive scan of ipath. Every file with an accepted
    ''' extension goes into fichier(1..N), and the list is sorted. It is then written as Img1..ImgN,
    ''' with N in the "nb" attribute. A fresh random order of 1..N is written next, and both files
    ''' are reopened. Nb_CyneDor_Pictures stays 0 until the scan ends. If the scan throws, it stays 0
    ''' and the files on disk keep their previous contents. A subfolder that cannot be read is skipped.
    ''' </summary>
    Public Sub Sauvegarder_Configuration(ByVal ipath As String)
        Try

            Dim I As Integer
            Dim TEXTE As String
            Dim p_search As SearchOption
            p_search = SearchOption.AllDirectories
            Dim CyneDor_Pictures_XML As New XMLFile()
            Dim t_i As Integer = 0
            ' Lets the UI handle messages before the scan starts.
            Application.DoEvents()
            CyneDor_Pictures_XML.CreateRoot("xml")
            CyneDor_Pictures_XML.CreateAttribute("xml", "fr", "ZapWallPaper", 0)
            CyneDor_Pictures_XML.CreateElement("xml", "config", Nothing, 0)
            CyneDor_Pictures_XML.CreateElement("xml", "Chemin", Nothing, 0)
            ' Reset before scanning so the count only reflects this scan.
            Nb_CyneDor_Pictures = 0

            For Each TEXTE In Lister_Fichiers(ipath, "*", p_search)
                If Extention_OK(TEXTE) Then

                    Nb_CyneDor_Pictures += 1
                    ' Grown by one each time so the index matches the count, keeping fichier
                    ' one-based.
                    ReDim Preserve fichier(Nb_CyneDor_Pictures)
                    fichier(Nb_CyneDor_Pictures) = TEXTE
                    t_i += 1
                    ' Every 500 accepted files the UI gets to process messages so the window stays
                    ' responsive during long scans.
                    If t_i > 500 Then
                        t_i = 0
                        Application.DoEvents()
                    End If
                End If
            Next
            ' Sorts entries 1..N in place, so Img1..ImgN are written in sorted path order.
            TrierRapide_TEXTE(1, Nb_CyneDor_Pictures, fichier)
            Application.DoEvents()
            CyneDor_Pictures_XML.CreateAttribute("xml/Chemin", "nb", CStr(Nb_CyneDor_Pictures), 0)
            For I = 1 To Nb_CyneDor_Pictures
                CyneDor_Pictures_XML.CreateElement("xml/Chemin", "Img" & I, fichier(I), 0)
            Next
            CyneDor_Pictures_XML.SaveFile(Fich_CyneDor_Pictures_XML)
            CyneDor_Pictures_XML.CloseFile()
            Application.DoEvents()
            ' Shuffle, write and reopen must run in this order: Ecrire_NEW_Aleatoire writes t_rnd
            ' and t_max set by the shuffle, and Charger_Configuration then reads both new files.
            Generer_tableau_Aleatoire(Nb_CyneDor_Pictures)
            Application.DoEvents()
            Ecrire_NEW_Aleatoire()
            Charger_Configuration()

            ' Shows the new picture count in the text of Form3's icon, e.g. "CyneDor [250]".
            Form3.ntInc.Text = "CyneDor [" & Nb_CyneDor_Pictures & "]"

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes the random XML from the shuffle: the current t_rnd_index under xml/IMG, then
    ''' t_rnd(1..t_max) as TAB00001, TAB00002 and so on under xml/RND. With t_max 0 only the index
    ''' is written.
    ''' </summary>
    Public Sub Ecrire_NEW_Aleatoire()
        Try
            Dim i As Integer
            Dim CyneDor_Random_XML As New XMLFile()
            Dim t_i As Integer

            CyneDor_Random_XML.CreateRoot("xml")
            CyneDor_Random_XML.CreateAttribute("xml", "fr", "ZapWallPaper", 0)
            CyneDor_Random_XML.CreateElement("xml", "Info", "Random Index", 0)
            CyneDor_Random_XML.CreateElement("xml", "IMG", Nothing, 0)
            CyneDor_Random_XML.CreateElement("xml/IMG", "Index", CStr(t_rnd_index), 0)
            CyneDor_Random_XML.CreateElement("xml", "RND", Nothing, 0)
            For i = 1 To t_max
                t_i += 1
                If t_i > 500 Then
                    t_i = 0
                    Application.DoEvents()
                End If
                ' Format(i, "00000") pads to five digits, e.g. i = 42 gives "TAB00042"; Rand
                ' builds the same key to read it.
                CyneDor_Random_XML.CreateElement("xml/RND", "TAB" & Format(i, "00000"), CStr(t_rnd(i)), 0)
            Next
            CyneDor_Random_XML.SaveFile(Fich_CyneDor_Random_XML)
            CyneDor_Random_XML.CloseFile()
            CyneDor_Random_XML = Nothing
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Builds t_rnd(1..nb) as a random permutation of 1..nb by drawing from a shrinking pool. With
    ''' nb = 3 and a pool of 1, 2, 3: a draw of 2 takes 2 and leaves 1, 3; a draw of 2 then takes 3
    ''' and leaves 1; the last draw takes 1, giving 2, 3, 1. nb = 0 gives an empty order.
    ''' </summary>
    Private Sub Generer_tableau_Aleatoire(ByVal nb As Integer)
        Dim i, j, Nalea, Ntot As Integer
        Dim generator As New System.Random
        Dim tableau() As Integer
        Try

            t_max = nb
            ReDim tableau(nb)
            ReDim t_rnd(nb)

            For i = 1 To nb
                tableau(i) = i
            Next

            Ntot = nb

            For i = 1 To nb
                ' Next(1, Ntot + 1) picks a position 1..Ntot in the remaining pool.
                Nalea = generator.Next(1, Ntot + 1)
                t_rnd(i) = tableau(Nalea)
                ' Shifting the tail left removes the drawn value, so no number can be drawn twice.
                For j = Nalea To Ntot - 1
                    tableau(j) = tableau(j + 1)
                Next
                Ntot = Ntot - 1

                ReDim Preserve tableau(Ntot)
            Next
            ' Every new order starts again at position 1.
            t_rnd_index = 1
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Recursive quicksort of Tableau(Debut..fin), both ends inclusive, by string comparison with
    ''' the middle element as pivot, e.g. Debut 1 and fin 4 pivot on index 2. Arrays are reference
    ''' types in .NET, so the caller's array is sorted even though the parameter is ByVal.
    ''' </summary>
    Public Sub TrierRapide_TEXTE(ByVal Debut As Integer, ByVal fin As Integer, ByVal Tableau() As String)
        Dim indexmaximal As Integer
        Dim indexminimal As Integer
        Dim variableTemporaire As String
        Dim variableCentrale As String
        Try
            ' A range of zero or one element is already sorted and ends the recursion.
            If fin > Debut Then
                indexminimal = Debut
                indexmaximal = fin
                variableCentrale = Tableau((Debut + fin) \ 2)
                Do While indexminimal <= indexmaximal

                    ' The scans stop at elements equal to the pivot, so equal values can be
                    ' swapped to either side.
                    Do While variableCentrale > Tableau(indexminimal)
                        indexminimal = indexminimal + 1
                    Loop
                    Do While variableCentrale < Tableau(indexmaximal)
                        indexmaximal = indexmaximal - 1
                    Loop
                    ' Swapping and then moving both indices past each other splits the range into
                    ' a left part no greater than the pivot and a right part no smaller.
                    If indexminimal <= indexmaximal Then
                        variableTemporaire = Tableau(indexminimal)
                        Tableau(indexminimal) = Tableau(indexmaximal)
                        Tableau(indexmaximal) = variableTemporaire
                        indexminimal = indexminimal + 1
                        indexmaximal = indexmaximal - 1
                    End If
                Loop
                ' Each side is sorted only if it still holds more than one element.
                If Debut < indexmaximal Then
                    TrierRapide_TEXTE(Debut, indexmaximal, Tableau)
                End If
                If indexminimal < fin Then
                    TrierRapide_TEXTE(indexminimal, fin, Tableau)
                End If
            End If


        Catch ex As Exception
        End Try
    End Sub
End Module
