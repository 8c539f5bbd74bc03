Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Stand-in for the Windows COM object Scripting.FileSystemObject, which CreateObject finds by
''' this ProgId when Scripting.dll lies beside the program. Only the members the program calls,
''' doing the real file work.
''' </summary>
<ProgId("Scripting.FileSystemObject")>
Public Class FileSystemObject
    Public Function FolderExists(folderPath As String) As Boolean
        Return Directory.Exists(folderPath)
    End Function

    Public Sub CreateFolder(folderPath As String)
        Directory.CreateDirectory(folderPath)
    End Sub

    Public Function FileExists(filePath As String) As Boolean
        Return File.Exists(filePath)
    End Function

    ''' <summary>
    ''' Without overwrite an existing file is an error, as with the COM object.
    ''' </summary>
    Public Function CreateTextFile(filePath As String, overwrite As Boolean) As TextStream
        If Not overwrite AndAlso File.Exists(filePath) Then Throw New IOException("File already exists: " & filePath)
        Return New TextStream(New StreamWriter(filePath, False))
    End Function
End Class

''' <summary>
''' The text file that CreateTextFile returns.
''' </summary>
Public Class TextStream
    Private ReadOnly _writer As StreamWriter

    Friend Sub New(writer As StreamWriter)
        _writer = writer
    End Sub

    Public Sub WriteLine(text As String)
        _writer.Write(text & vbCrLf)
    End Sub

    Public Sub Close()
        _writer.Close()
    End Sub
End Class
