''' <summary>
''' Keeps string histories in .dat files under the application folder's downloadFolderName
''' subfolder, one value per line, with history.dat used when no name is given. JK_LoadValues fills
''' an array from such a file, growing it one slot per line; blank lines leave their slot Nothing,
''' and a missing file leaves the array as it was. JK_saveValues skips a value already in the array
''' (exact ordinal match), otherwise appends it to both the array and the file, so the array should
''' be loaded first to catch duplicates already on disk. JK_CheckUpdateState reads trimmed lines
''' from aucheckstate.dat by default, and if the file is missing it puts "STOP" in slot 0.
''' </summary>
Module JK_ModAutoComplete
    Public arrValues As String()
    Public Sub JK_saveValues(ByRef pArrValues() As String, NewValue As String, Optional fname As String = "")
        On Error Resume Next
        Dim i As Integer, l As Long
        If JK_CheckValues(pArrValues, NewValue) = True Then Exit Sub
        l = pArrValues.Length
        ReDim Preserve pArrValues(l)
        pArrValues(l) = NewValue
        Dim writer = New IO.StreamWriter(My.Application.Info.DirectoryPath + "\" + downloadFolderName & IIf(fname = "", "\history.dat", "\" & fname & ".dat"), True)
        For i = l To pArrValues.Length - 1
            If pArrValues(i) <> "" Then
                writer.Write(pArrValues(i))
                writer.WriteLine()
            End If
        Next
        writer.Close()
    End Sub
    Public Function JK_CheckValues(pArrValues() As String, NewValue As String)
        On Error Resume Next
        Dim i As Long
        JK_CheckValues = False
        For i = 0 To pArrValues.Length - 1
            If String.CompareOrdinal(pArrValues(i), NewValue) = 0 Then
                JK_CheckValues = True
                Exit For
            End If
        Next
    End Function
    Public Sub JK_LoadValues(ByRef pArrValues() As String, Optional fname As String = "")
        On Error Resume Next
        Dim i As Long
        i = 0
        Dim savedValue As String
        savedValue = ""
        Dim pFilename As String
        If fname = "" Then
            pFilename = My.Application.Info.DirectoryPath + "\" + downloadFolderName + "\history.dat"
        Else
            pFilename = My.Application.Info.DirectoryPath + "\" + downloadFolderName + "\" + fname + ".dat"
        End If
        If Not IO.File.Exists(pFilename) Then
            Exit Sub
        End If
        Dim reader = New IO.StreamReader(pFilename, True)
        Do While reader.EndOfStream = False
            savedValue = reader.ReadLine()
            ReDim Preserve pArrValues(i)
            If savedValue <> "" Then
                pArrValues(i) = savedValue
            End If
            i = i + 1
        Loop
        reader.Close()
    End Sub

    Public Sub JK_CheckUpdateState(ByRef pArrValues() As String, Optional fname As String = "aucheckstate")
        On Error Resume Next
        Dim i As Long
        i = 0
        Dim savedValue As String
        savedValue = ""
        Dim pFilename As String
        If fname = "" Then
            pFilename = My.Application.Info.DirectoryPath + "\" + downloadFolderName + "\history.dat"
        Else
            pFilename = My.Application.Info.DirectoryPath + "\" + downloadFolderName + "\" + fname + ".dat"

        End If
        If Not IO.File.Exists(pFilename) Then
            ReDim Preserve pArrValues(i)
            pArrValues(i) = "STOP"
            Exit Sub
        End If
        Dim reader = New IO.StreamReader(pFilename, True)
        Do While reader.EndOfStream = False
            savedValue = reader.ReadLine.Trim
            ReDim Preserve pArrValues(i)
            If savedValue <> "" Then
                pArrValues(i) = savedValue
            End If
            i = i + 1
        Loop
        reader.Close()
    End Sub

End Module
