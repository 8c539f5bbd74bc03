''' <summary>
''' Header strip of both forms; the designers set only PictureBox properties on it.
''' </summary>
Public Class TopheaderTheam
    Inherits PictureBox
End Class
