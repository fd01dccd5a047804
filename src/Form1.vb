Imports System.IO

''' <summary>
''' The settings window. VS_Images picks the picture shown when not random (0 is random) and
''' VS_Wallpaper the background (0 is none fixed).
''' </summary>
Public Class Form1

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Form1_open = True
        Charger_Configuration()
        chargerFond()
        Label_Images.Text = Trad_Lang(17)
        Label_Wallpaper.Text = Trad_Lang(17)
    End Sub

    Private Sub Form1_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        Form1_open = False
        Save_config()
    End Sub

    Private Sub VS_Images_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles VS_Images.ValueChanged
        If VS_Images.Value = 0 Then
            Random = True
            Label_Images.Text = Trad_Lang(17)
        Else
            Random = False
            Fichier_Image = xFile_CyneDor_Pictures.GetElementValue("xml/Chemin", "Img" & VS_Images.Value, 0)
            Label_Images.Text = Path.GetFileName(Fichier_Image)
        End If
    End Sub

    Private Sub VS_Wallpaper_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles VS_Wallpaper.ValueChanged
        index_Fond = VS_Wallpaper.Value
        Wallpaper_fix = (index_Fond > 0)
        If Wallpaper_fix Then Label_Wallpaper.Text = Path.GetFileName(Fond(index_Fond)) Else Label_Wallpaper.Text = Trad_Lang(17)
    End Sub
End Class
