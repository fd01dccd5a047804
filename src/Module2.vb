' Builds desktop wallpaper images by running the external convert.exe and composite.exe tools,
' which take ImageMagick-style arguments, and waiting for each run to finish. A background is
' scaled so it covers the screen and is then optionally filtered in place. A photo is resized and
' framed through Pile_image, the border helpers and Rotate_image, then composited onto the
' background at a random position or at the slot given by the nb_pile counter. The module fields
' hold the shared state: screen size, filter flags, rotation direction and the Fond list. Form5's
' picture boxes serve as scratch loaders whenever a size is read or an image is stretched.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports Microsoft.Win32


Module Module2

    ''' <summary>
    ''' Read once, when the module is first used, and only from the primary screen; every size and
    ''' position below is computed from these two values.
    ''' </summary>
    Public desktopW As Integer = Screen.PrimaryScreen.Bounds.Width
    Public desktopH As Integer = Screen.PrimaryScreen.Bounds.Height
    ''' <summary>
    ''' The integer 9 is stored as the string "9". Border2_image inserts it directly into a geometry
    ''' such as "9x9+0+0".
    ''' </summary>
    Public size_border As String = 9
    ''' <summary>
    ''' Either a colour name passed to the tool or "Random", which makes each framed photo draw its
    ''' own colour from color_border_random.
    ''' </summary>
    Public color_border As String = "white"
    ''' <summary>
    ''' Filled from index 1 upward; index 0 is left empty by ReDim Fond(0). NB_Fond is both the
    ''' count and the last used index.
    ''' </summary>
    Public Fond() As String
    Public NB_Fond As Integer
    Public index_Fond As Integer
    ''' <summary>
    ''' Joined directly to file names such as "MASK_noir.jpg", so it must end with a path separator.
    ''' </summary>
    Public repfond_TMP As String

    ''' <summary>
    ''' Image_Fond_seule applies these three filters to the scaled background in a fixed order:
    ''' grayscale, then oil paint, then negative.
    ''' </summary>
    Public b_Filtre_NB_wallpaper As Boolean = False
    Public b_Filtre_OP_wallpaper As Boolean = False
    Public b_Filtre_NE_wallpaper As Boolean = False
    ''' <summary>
    ''' Rotate_image toggles this flag on every rotation, so successive framed photos tilt in
    ''' alternate directions.
    ''' </summary>
    Public b_rotate As Boolean = False


    ''' <summary>
    ''' Blocks until the tool exits, so the next step can read the file this run wrote. Any
    ''' exception, such as a missing executable, is discarded, and the exit code is never read.
    ''' </summary>
    Private Sub image_convert(ByVal arguments As String)
        Try
            Dim oProcess As New System.Diagnostics.Process()
            oProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            oProcess.StartInfo.FileName = exedir + "convert.exe"
            oProcess.StartInfo.Arguments = arguments
            oProcess.Start()
            oProcess.WaitForExit()
            oProcess.Close()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as image_convert. Callers pass "-geometry +x+y overlay background output",
    ''' which places the overlay's top-left corner at x,y on the background.
    ''' </summary>
    Private Sub image_composite(ByVal arguments As String)
        Try
            Dim oProcess As New System.Diagnostics.Process()
            oProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            oProcess.StartInfo.FileName = exedir + "composite.exe"
            oProcess.StartInfo.Arguments = arguments
            oProcess.Start()
            oProcess.WaitForExit()
            oProcess.Close()
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Returns "WxH" in pixels, read from the loaded image, or Nothing when the file is
    ''' missing or cannot be loaded. The image is disposed afterwards so the file is not held open.
    ''' </summary>
    Private Function Size_Image(FichierSource As String) As String
        Dim WSource As Integer
        Dim HSource As Integer
        Dim WxH As String

        Try
            If File.Exists(FichierSource) Then
                ' The hidden AutoSize box only loads the file. Disposing the image right after the
                ' size is read releases the file lock that Bitmap.FromFile takes.
                Form5.PictureBox1.Visible = False
                Form5.PictureBox1.SizeMode = PictureBoxSizeMode.AutoSize
                Form5.PictureBox1.Image = System.Drawing.Bitmap.FromFile(FichierSource)

                WSource = Form5.PictureBox1.Image.Width
                HSource = Form5.PictureBox1.Image.Height
                ' For example, a 1920 by 1080 image yields "1920x1080". Callers split this on "x"
                ' and convert both parts back to integers.
                WxH = CStr(WSource) & "x" & CStr(HSource)
                Form5.PictureBox1.Image.Dispose()
                Return WxH
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Resizes the photo to fit a box that is Image_size_pile percent of the screen. With a
    ''' 1920x1080 screen and 50, the box is 960x540; -resize keeps the aspect ratio inside that box.
    ''' </summary>
    Public Sub Redimentionner_Image_finale(path_source As String, path_destination As String)
        Dim NewW As Integer
        Dim NewH As Integer

        Try
            NewW = desktopW * Image_size_pile / 100
            NewH = desktopH * Image_size_pile / 100

            Dim namein As String = """" & path_source & """" & " -resize " & NewW & "x" & NewH & " """ & path_destination & """"

            image_convert(namein)
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' desktopW divided by twice the aspect ratio works out to half the screen height. On 1920x1080
    ''' the ratio is 1.777…, so NewW is 1920/3.555 = 540 and NewH is 1080/3.555 = 303.75, which
    ''' rounds to 304 when assigned.
    ''' </summary>
    Public Sub Redimentionner_Image_Pile(path_source As String, path_destination As String)
        Dim NewW As Integer
        Dim NewH As Integer

        Try
            NewW = desktopW / ((desktopW / desktopH) * 2)
            NewH = desktopH / ((desktopW / desktopH) * 2)

            Dim namein As String = """" & path_source & """" & " -resize " & NewW & "x" & NewH & " """ & path_destination & """"
            image_convert(namein)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Stretches the source to exactly W by H pixels, ignoring its aspect ratio, and saves the
    ''' result as JPEG. The source stays locked until PictureBox1's image is disposed after the
    ''' save, so FichierDestination must be a different file. On any failure nothing is written.
    ''' </summary>
    Public Sub Deformer_Image(FichierSource As String, W As Integer, H As Integer, FichierDestination As String)
        Dim newimage As Bitmap
        Dim bmp As Bitmap
        Dim newgraphics As Graphics

        Try
            Form5.PictureBox1.Visible = False
            Form5.PictureBox1.SizeMode = PictureBoxSizeMode.AutoSize
            Form5.PictureBox1.Image = System.Drawing.Bitmap.FromFile(FichierSource)

            ' Drawing from a copy means the new bitmap does not depend on the loaded image, which
            ' is disposed separately at the end.
            bmp = New Bitmap(Form5.PictureBox1.Image)

            newimage = New Bitmap(W, H)
            newgraphics = Graphics.FromImage(newimage)
            newgraphics.DrawImage(bmp, 0, 0, W, H)
            newgraphics.Dispose()
            bmp.Dispose()

            Form5.PictureBox2.Left = 5
            Form5.PictureBox2.Top = 5
            Form5.PictureBox2.SizeMode = PictureBoxSizeMode.StretchImage

            Form5.PictureBox2.Width = W
            Form5.PictureBox2.Height = H
            Form5.PictureBox2.Image = newimage
            Form5.PictureBox2.Image.Save(FichierDestination, Imaging.ImageFormat.Jpeg)
            Form5.PictureBox1.Image.Dispose()
            Form5.PictureBox2.Image.Dispose()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Scales first, then runs each enabled filter with the destination as both input and output,
    ''' so the filters stack. When the background file is missing, nothing is written and any
    ''' earlier destination file is left as it was.
    ''' </summary>
    Public Sub Image_Fond_seule(Image_Fond As String, Destination_path As String)
        Try
            If File.Exists(Image_Fond) Then
                Image_Fond_seule_sans_deformation(Image_Fond, Destination_path)


                If b_Filtre_NB_wallpaper = True Then
                    Noir_et_blanc(Destination_path, Destination_path)
                End If

                If b_Filtre_OP_wallpaper = True Then
                    OilPaint_image(Destination_path, Destination_path)
                End If

                If b_Filtre_NE_wallpaper = True Then
                    Negatif(Destination_path, Destination_path)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Picks a size that keeps the background's aspect ratio and then lets Deformer_Image draw it
    ''' at that size. This method has no Try, so an unreadable file raises to the caller;
    ''' Image_Fond_seule catches it.
    ''' </summary>
    Public Sub Image_Fond_seule_sans_deformation(Image_Fond As String, Destination_path As String)
        Dim WFond As Integer
        Dim HFond As Integer
        Dim WNew As Integer
        Dim HNew As Integer
        Dim ratioResize As Double
        Dim ratioDesktop As Double
        Dim imgFond As Image


        If File.Exists(Image_Fond) Then

            imgFond = Image.FromFile(Image_Fond)
            HFond = imgFond.Height
            WFond = imgFond.Width
            ' Disposed before Deformer_Image opens the same file again.
            imgFond.Dispose()

            ' A portrait background is matched to the screen height only. A 1000x2000 image on a
            ' 1080-high screen becomes 540x1080 and does not cover the full width.
            If WFond < HFond Then
                HNew = desktopH
                WNew = (HNew * WFond) / HFond
            Else

                ratioDesktop = desktopW / desktopH
                ratioResize = WFond / HFond

                ' A background wider than the screen ratio matches the height, and its width
                ' overflows: 4000x2000 (ratio 2 against 1.778) gives 2160x1080. A narrower one
                ' matches the width, and its height overflows: 1600x1200 gives 1920x1440.
                If ratioResize > ratioDesktop Then
                    HNew = desktopH
                    WNew = (HNew * WFond) / HFond
                Else
                    WNew = desktopW
                    HNew = (WNew * HFond) / WFond
                End If
            End If

            Call Deformer_Image(Image_Fond, WNew, HNew, Destination_path)
        End If
    End Sub

    ''' <summary>
    ''' Places a photo at a random spot on a scaled copy of the background. The scaled copy is
    ''' always written to Fond-resize.jpg in the temp folder and is overwritten on each call.
    ''' Exceptions here are not caught, so they reach the caller.
    ''' </summary>
    Public Sub Image_Fond_Photo(Source_path As String, Destination_path As String, Image_Fond As String)
        Dim Random As New Random()
        Dim Image_Fond_defo As String
        Dim WFond As Integer
        Dim HFond As Integer
        Dim WImage As Integer
        Dim HImage As Integer
        Dim x As String
        Dim y As String
        Dim decalage_x As Integer = 150
        Dim decalage_y As Integer = 150
        Dim SplitWxH() As String
        Dim WxH As String

        If File.Exists(Source_path) Then
            Image_Fond_defo = repfond_TMP & "Fond-resize.jpg"

            ' With no usable background, a screen-sized black canvas is used instead. It is
            ' generated only if it is not already in the temp folder.
            If Not File.Exists(Image_Fond) Then
                Image_Fond = repfond_TMP & "MASK_noir.jpg"
                If Not File.Exists(Image_Fond) Then
                    Call Masque_Noir(desktopW, desktopH)
                End If
            End If

            Call Image_Fond_seule(Image_Fond, Image_Fond_defo)

            WxH = Size_Image(Image_Fond_defo)
            SplitWxH = Split(WxH, "x")
            WFond = CInt(SplitWxH(0))
            HFond = CInt(SplitWxH(1))

            ' This is how far the scaled background exceeds the screen. Half of it is added to
            ' each position, which moves the photo into the screen-sized region centred on the
            ' larger background.
            Dim Decalage_image_W As Integer = WFond - desktopW
            If (Decalage_image_W < 0) Then Decalage_image_W = 0

            Dim Decalage_image_H As Integer = HFond - desktopH
            If (Decalage_image_H < 0) Then Decalage_image_H = 0


            WxH = Size_Image(Source_path)
            SplitWxH = Split(WxH, "x")
            WImage = CInt(SplitWxH(0))
            HImage = CInt(SplitWxH(1))

            ' The photo keeps a 150-pixel margin on each side when the screen has room for it, and
            ' otherwise may go anywhere it fits. Random.Next excludes its upper bound and raises
            ' an error when the photo is wider than the screen.
            If (desktopW - WImage - decalage_x > decalage_x) Then
                ' The + operator binds tighter than &, so the offset and the random value are
                ' added as numbers first. For example, an overflow of 240 with a draw of 150 gives
                ' "+270".
                x = "+" & Int(Decalage_image_W / 2) + Random.Next(decalage_x, desktopW - WImage - decalage_x)
            Else
                x = "+" & Int(Decalage_image_W / 2) + Random.Next(0, desktopW - WImage)
            End If

            If (desktopH - HImage - decalage_y > decalage_y) Then
                y = "+" & Int(Decalage_image_H / 2) + Random.Next(decalage_y, desktopH - HImage - decalage_y)
            Else
                y = "+" & Int(Decalage_image_H / 2) + Random.Next(0, desktopH - HImage)
            End If

            Dim namein As String = "-geometry " + x + y + " """ + Source_path + """ """ + Image_Fond_defo + """ """ + Destination_path + """"
            image_composite(namein)
        End If


    End Sub

    ''' <summary>
    ''' Restarts the slot cycle at 0 and restores the caption name, so the next Polaroid photo is
    ''' captioned.
    ''' </summary>
    Public Sub Reset_Pile_Total()
        nb_pile = 0
        start_pile = True
        Reset_pile = True
        Nom_pile = "CyneDor"
    End Sub

    ''' <summary>
    ''' Values 5 and 6 select a bevelled frame and a Polaroid captioned with Nom_pile; 4 and every
    ''' other value select the coloured border. Only the two border styles go through Rotate_image.
    ''' </summary>
    Public Sub Pile_image(Source_path As String, Destination_path As String, choix As Integer)
        Select Case choix
            Case 4
                If color_border = "Random" Then
                    Call Border2_image(Source_path, Destination_path, color_border_random)
                Else
                    Call Border2_image(Source_path, Destination_path, color_border)
                End If

            Case 5
                Call Border1_image(Source_path, Destination_path)

            Case 6
                Call Polaroid_image(Source_path, Destination_path, Nom_pile)

            Case Else
                If color_border = "Random" Then
                    Call Border2_image(Source_path, Destination_path, color_border_random)
                Else
                    Call Border2_image(Source_path, Destination_path, color_border)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Positions a photo on a background that is used as it stands, without scaling, according to
    ''' the slot in nb_pile. Slots 0 to 3 are the corners clockwise from top-left, 4 is the centre,
    ''' 5 and 6 are the right and left middles, 7 and 8 the top and bottom centres, and any other
    ''' value is a random spot inside the margins.
    ''' </summary>
    Public Sub Image_Fond_Photo_XY(Source_path As String, Destination_path As String, Image_Fond As String)
        Dim Random As New Random()
        Dim WFond As Integer
        Dim HFond As Integer
        Dim WImage As Integer
        Dim HImage As Integer
        Dim x As String
        Dim y As String
        Dim SplitWxH() As String
        Dim WxH As String
        Dim DecalageXImage As Integer
        Dim DecalageYImage As Integer

        Try
            WxH = Size_Image(Image_Fond)
            SplitWxH = Split(WxH, "x")
            WFond = CInt(SplitWxH(0))
            HFond = CInt(SplitWxH(1))

            Dim Decalage_image_W As Integer = WFond - desktopW
            If (Decalage_image_W < 0) Then Decalage_image_W = 0

            Dim Decalage_image_H As Integer = HFond - desktopH
            If (Decalage_image_H < 0) Then Decalage_image_H = 0


            WxH = Size_Image(Source_path)
            SplitWxH = Split(WxH, "x")
            WImage = CInt(SplitWxH(0))
            HImage = CInt(SplitWxH(1))


            ' Wide screens get a larger horizontal margin. On 1920x1080 the ratio is about 1.78,
            ' so DecalageXImage is 288 and DecalageYImage is 54.
            If (desktopW / desktopH) >= 1.6 Then
                DecalageXImage = desktopW * 15 / 100
                DecalageYImage = desktopH * 5 / 100
            Else
                DecalageXImage = desktopW * 5 / 100
                DecalageYImage = desktopH * 5 / 100
            End If

            ' In every slot, the Else branch only drops the half-overflow term, which would be
            ' zero there. For slot 2 with a 2160x1080 background and a 540x304 photo, x is
            ' 120+1920-540-288 = 1212 and y is 1080-304-54 = 722.
            Select Case nb_pile

                Case 0
                    If (WFond - desktopW > 0) Then
                        x = "+" + CStr(Int(Decalage_image_W / 2 + DecalageXImage))
                    Else
                        x = "+" + CStr(DecalageXImage)
                    End If
                    If (HFond - desktopH > 0) Then
                        y = "+" + CStr(Int(Decalage_image_H / 2 + DecalageYImage))
                    Else
                        y = "+" + CStr(DecalageYImage)
                    End If


                Case 1
                    If (WFond - desktopW > 0) Then
                        x = "+" + CStr(Int(Decalage_image_W / 2 + desktopW - WImage - DecalageXImage))
                    Else
                        x = "+" + CStr(desktopW - WImage - DecalageXImage)
                    End If
                    If (HFond - desktopH > 0) Then
                        y = "+" + CStr(Int(Decalage_image_H / 2 + DecalageYImage))
                    Else
                        y = "+" + CStr(DecalageYImage)
                    End If

                Case 2
                    If (WFond - desktopW > 0) Then
                        x = "+" + CStr(Int(Decalage_image_W / 2 + desktopW - WImage - DecalageXImage))
                    Else
                        x = "+" + CStr(desktopW - WImage - DecalageXImage)
                    End If
                    If (HFond - desktopH > 0) Then
                        y = "+" + CStr(Int(Decalage_image_H / 2 + desktopH - HImage - DecalageYImage))
                    Else
                        y = "+" + CStr(desktopH - HImage - DecalageYImage)
                    End If

                Case 3
                    If (WFond - desktopW > 0) Then
                        x = "+" + CStr(Int(Decalage_image_W / 2 + DecalageXImage))
                    Else
                        x = "+" + CStr(DecalageXImage)
                    End If

                    If (HFond - desktopH > 0) Then
                        y = "+" + CStr(Int(Decalage_image_H / 2 + desktopH - HImage - DecalageYImage))
                    Else
                        y = "+" + CStr(desktopH - HImage - DecalageYImage)
                    End If

                Case 4
                    If (WFond - desktopW > 0) Then
                        x = "+" + CStr(Int(Decalage_image_W / 2 + desktopW / 2 - WImage / 2))
                    Else
                        x = "+" + CStr(Int(desktopW / 2 - WImage / 2))
                    End If

                    If (HFond - desktopH > 0) Then
                        y = "+" + CStr(Int(Decalage_image_H / 2 + desktopH / 2 - HImage / 2))
                    Else
                        y = "+" + CStr(Int(desktopH / 2 - HImage / 2))
                    End If

                Case 5
                    If (WFond - desktopW > 0) Then
                        x = "+" + CStr(Int(Decalage_image_W / 2 + desktopW - WImage - DecalageXImage))
                    Else
                        x = "+" + CStr(desktopW - WImage - DecalageXImage)
                    End If
                    If (HFond - desktopH > 0) Then
                        y = "+" + CStr(Int(Decalage_image_H / 2 + desktopH / 2 - HImage / 2))
                    Else
                        y = "+" + CStr(Int(desktopH / 2 - HImage / 2))
                    End If

                Case 6
                    If (WFond - desktopW > 0) Then
                        x = "+" + CStr(Int(Decalage_image_W / 2 + DecalageXImage))
                    Else
                        x = "+" + CStr(DecalageXImage)
                    End If
                    If (HFond - desktopH > 0) Then
                        y = "+" + CStr(Int(Decalage_image_H / 2 + desktopH / 2 - HImage / 2))
                    Else
                        y = "+" + CStr(Int(desktopH / 2 - HImage / 2))
                    End If

                Case 7
                    If (WFond - desktopW > 0) Then
                        x = "+" + CStr(Int(Decalage_image_W / 2 + desktopW / 2 - WImage / 2))
                    Else
                        x = "+" + CStr(Int(desktopW / 2 - WImage / 2))
                    End If
                    If (HFond - desktopH > 0) Then
                        y = "+" + CStr(Int(Decalage_image_H / 2 + DecalageYImage))
                    Else
                        y = "+" + CStr(DecalageYImage)
                    End If

                Case 8
                    If (WFond - desktopW > 0) Then
                        x = "+" + CStr(Int(Decalage_image_W / 2 + desktopW / 2 - WImage / 2))
                    Else
                        x = "+" + CStr(Int(desktopW / 2 - WImage / 2))
                    End If

                    If (HFond - desktopH > 0) Then
                        y = "+" + CStr(Int(Decalage_image_H / 2 + desktopH - HImage - DecalageYImage))
                    Else
                        y = "+" + CStr(desktopH - HImage - DecalageYImage)
                    End If

                Case Else
                    ' When the photo is too large for the range, Random.Next raises an error. The
                    ' Catch then skips compositing, and nb_pile is not advanced.
                    x = "+" + CStr(Random.Next(CInt(Int(Decalage_image_W / 2 + DecalageXImage)), CInt(Int(Decalage_image_W / 2 + desktopW - WImage - DecalageXImage))))
                    y = "+" + CStr(Random.Next(CInt(Int(Decalage_image_H / 2 + DecalageYImage)), CInt(Int(Decalage_image_H / 2 + desktopH - HImage - DecalageYImage))))
            End Select


            ' nb_pile runs 0 to 17 and then wraps, so a cycle is 18 photos: slots 0-8 are fixed
            ' and 9-17 random. The "CyneDor" name is set only on the wrap, so only the next photo
            ' gets it as a caption.
            If nb_pile > 16 Then
                nb_pile = 0
                Nom_pile = "CyneDor"
            Else
                ' The counter advances before compositing, so a failed composite still uses up its
                ' slot.
                nb_pile += 1
                Nom_pile = ""
            End If

            Dim namein As String = "-geometry " + x + y + " """ + Source_path + """ """ + Image_Fond + """ """ + Destination_path + """"
            image_composite(namein)


            ' The stored value is the slot the next photo will use, so a restart resumes the
            ' cycle. Str adds a leading space to non-negative numbers, giving " 5", for example.
            ecrireINI(Fich_CyneDor_INI, Utilisateur, "Index_Pile", Str(nb_pile))

        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' W and H arrive as strings, so integer callers are converted implicitly. xc:black creates a
    ''' solid canvas, which is always written to MASK_noir.jpg in the temp folder.
    ''' </summary>
    Public Sub Masque_Noir(W As String, H As String)
        Dim namein As String = "-size " & W & "x" & H & " xc:black " & """" & repfond_TMP & "MASK_noir.jpg" & """"
        image_convert(namein)
    End Sub

    ''' <summary>
    ''' Like the grayscale and oil-paint helpers below, this can be called with the same path as
    ''' source and destination, and Image_Fond_seule does exactly that.
    ''' </summary>
    Public Sub Negatif(Source_path As String, Destination_path As String)
        Dim namein As String = """" + Source_path + """" & " -negate " & """" & Destination_path & """"
        image_convert(namein)
    End Sub

    Public Sub Noir_et_blanc(Source_path As String, Destination_path As String)
        Dim namein As String = """" + Source_path + """" & " -type GrayScale " & """" & Destination_path & """"
        image_convert(namein)
    End Sub

    Public Sub OilPaint_image(Source_path As String, Destination_path As String)
        'convert - paint 4 test-noir-blanc.jpg test-noir-blanc-deuxiemeessai.jpg
        Dim namein As String = """" + Source_path + """" & " -paint 4 " & """" & Destination_path & """"
        image_convert(namein)
    End Sub

    Public Sub Border1_image(Source_path As String, Destination_path As String)
        ' +raise draws a 3D bevel 6 pixels wide into the photo's edge. The framed result is then
        ' rotated in place.
        Dim namein As String = """" & Source_path & """" & " -background black +raise 6 " & """" & Destination_path & """"
        image_convert(namein)
        Rotate_image(Destination_path)
    End Sub

    ''' <summary>
    ''' Each chop removes a strip from one edge, and the splice that follows puts back a strip of
    ''' the same size in the background colour. The photo keeps its size, so a 540x304 photo stays
    ''' 540x304 with its outer 9 pixels replaced by the frame.
    ''' </summary>
    Public Sub Border2_image(Source_path As String, Destination_path As String, color As String)
        If color = "Random" Then color = color_border_random()

        Dim paramBorder As String
        Dim namein As String

        paramBorder = size_border & "x" & size_border & "+0+0"
        namein = """" & Source_path & """" & " -background " & color & " -chop " & paramBorder + " -splice " & paramBorder & " -gravity SouthEast -chop " & paramBorder + " -splice " & paramBorder + " +gravity " & """" & Destination_path & """"
        image_convert(namein)

        ' A second pass over the result adds a 2-pixel black outline outside the coloured frame,
        ' again without changing the size.
        paramBorder = "2x2+0+0"
        namein = """" & Destination_path & """" & " -background black" & " -chop " & paramBorder + " -splice " & paramBorder & " -gravity SouthEast -chop " & paramBorder + " -splice " & paramBorder + " +gravity " & """" & Destination_path & """"
        image_convert(namein)

        Rotate_image(Destination_path)
    End Sub

    ''' <summary>
    ''' Does nothing unless b_rotate_Images is set. Random.Next(3, 8) gives 3 to 7 degrees, and the
    ''' sign alternates through b_rotate. The corners uncovered by the turn are filled with the
    ''' transparent background.
    ''' </summary>
    Public Sub Rotate_image(Source_path As String)
        Dim Random As New Random()
        Dim param As String

        If b_rotate_Images = True Then
            If b_rotate = True Then
                b_rotate = False
                param = "-rotate +" + CStr(Random.Next(3, 8))
            Else
                b_rotate = True
                param = "-rotate -" + CStr(Random.Next(3, 8))
            End If

            Dim namein As String = """" & Source_path & """" & " -background transparent " & param & " """ & Source_path & """"
            image_convert(namein)
        End If
    End Sub

    Public Sub Polaroid_image(Source_path As String, Destination_path As String, Legende As String)
        Dim namein As String
        ' Nom_pile is empty for every photo except the one after a reset or wrap, so most
        ' Polaroids get an empty caption.
        namein = "-caption " + """" + Legende + """" + " " + """" + Source_path + """ -gravity center -background xc:transparent +polaroid " + """" + Destination_path + """"
        image_convert(namein)
    End Sub

    Public Function color_border_random() As String
        Dim Random_C As New Random()
        Dim color As Integer

        ' Next(1, 9) yields 1 to 8, one value for each named colour, so each colour is equally
        ' likely.
        color = Random_C.Next(1, 9)
        Select Case color
            Case 1
                color_border_random = "White"
            Case 2
                color_border_random = "Black"
            Case 3
                color_border_random = "Gray"
            Case 4
                color_border_random = "Red3"
            Case 5
                color_border_random = "Yellow3"
            Case 6
                color_border_random = "Blue3"
            Case 7
                color_border_random = "Pink3"
            Case 8
                color_border_random = "Green3"
            Case Else
                color_border_random = "White"
        End Select
    End Function


    ' Charger les différents fonds
    Public Sub chargerFond()
        Try
            ' The list is reset to its single empty slot before scanning, because
            ' scan_fichier_fonds only appends. The scroll bar's 0 to NB_Fond range matches the
            ' indices of Fond.
            NB_Fond = 0
            ReDim Fond(NB_Fond)
            Charger_fond_Repertoire(Repertorie_Wallpapers)
            If Form1_open Then
                Form1.VS_Wallpaper.Maximum = NB_Fond
                Form1.VS_Wallpaper.Minimum = 0
                Form1.VS_Wallpaper.Value = 0
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub Charger_fond_Repertoire(ByVal ipath As String)
        Try
            ' Only files matching *.jpg are collected.
            scan_fichier_fonds(ipath, "*.jpg")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Appends to Fond and NB_Fond without clearing them. An error on the root folder is discarded,
    ''' and in that case nothing is added.
    ''' </summary>
    Public Sub scan_fichier_fonds(ByVal ipath As String, ByVal ext As String)
        Try
            Dim aryfiles() As String
            Dim fichier As String
            Dim sopt As IO.SearchOption

            If Directory.Exists(ipath) Then
                sopt = SearchOption.AllDirectories

                If Directory.Exists(ipath) Then
                    ' Searches every subfolder; one that cannot be read is skipped.
                    aryfiles = Lister_Fichiers(ipath, ext, sopt)
                    For Each fichier In aryfiles
                        NB_Fond = NB_Fond + 1
                        ReDim Preserve Fond(NB_Fond)
                        Fond(NB_Fond) = fichier
                    Next
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Directory.GetFiles, except that a subfolder the user cannot read is skipped instead of
    ''' making the whole search fail.
    ''' </summary>
    Public Function Lister_Fichiers(ByVal ipath As String, ByVal ext As String, ByVal sopt As SearchOption) As String()
        ' Collects this folder's own files first, then recurses depth-first into each subfolder.
        ' Only UnauthorizedAccessException is caught for a subfolder, and an error on ipath itself
        ' reaches the caller.
        Dim liste As New List(Of String)(Directory.GetFiles(ipath, ext))
        If sopt = SearchOption.AllDirectories Then
            For Each dossier As String In Directory.GetDirectories(ipath)
                Try
                    liste.AddRange(Lister_Fichiers(dossier, ext, sopt))
                Catch ex As UnauthorizedAccessException
                End Try
            Next
        End If
        Return liste.ToArray()
    End Function

End Module
