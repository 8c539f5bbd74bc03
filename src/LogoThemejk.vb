''' <summary>
''' Logo band of both forms; the designers set only PictureBox properties on it.
''' </summary>
Public Class LogoThemejk
    Inherits PictureBox
End Class
