''' <summary>
''' Hidden work form: its picture boxes load and redraw pictures for the image steps.
''' </summary>
Public Class Form5

End Class
