' Declares the UI event callbacks an implementer handles for buttons, radio buttons, combo boxes,
' check boxes and row selection, each given only the sender.
Imports Microsoft.VisualBasic

Namespace controller
    Public Interface IControl

        Sub Buttons_Clicked(ByVal sender As Object)

        Sub radioButton_Clicked(ByVal sender As Object)

        Sub comboBox_Clicked(ByVal sender As Object)

        Sub checkBox_Clicked(ByVal sender As Object)

        Sub row_Selected(ByVal sender As Object)

    End Interface
End Namespace
