' Loads updater XML text and parses it, retrying from the first <Updater tag when the whole text
' is not well-formed, such as when stray content precedes the root.
Imports System.IO

Public NotInheritable Class UpdaterXmlLoader
    Private Sub New()
    End Sub

    Public Shared Function Load(filePath As String) As XDocument
        If String.IsNullOrWhiteSpace(filePath) OrElse Not File.Exists(filePath) Then
            Throw New FileNotFoundException("Updater XML file not found.", filePath)
        End If

        Dim xmlText = File.ReadAllText(filePath)
        Return Parse(xmlText)
    End Function

    Public Shared Function Parse(xmlText As String) As XDocument
        If String.IsNullOrWhiteSpace(xmlText) Then
            Throw New InvalidDataException("Updater XML content is empty.")
        End If

        Try
            Return XDocument.Parse(xmlText)
        Catch
            ' Matched ignoring case; without it the original parse error is rethrown, and a
            ' failure of the second parse propagates as is.
            Dim startIndex = xmlText.IndexOf("<Updater", StringComparison.OrdinalIgnoreCase)
            If startIndex < 0 Then
                Throw
            End If

            Dim patchedXml = xmlText.Substring(startIndex)
            Return XDocument.Parse(patchedXml)
        End Try
    End Function
End Class
