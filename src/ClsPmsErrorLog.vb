''' <summary>
''' Deletes the caller-named file, with ".txt" appended, from OPERATION\errorlog under the
''' application startup folder when it exists, and ignores any error from the check or the delete.
''' </summary>
Public Class clsPmsErrorLog
    Public Function pmsDeleteExceptionTrackerFilejk(ByVal fileName As String) As Integer
        Try
            If My.Computer.FileSystem.FileExists(Application.StartupPath & "\OPERATION\errorlog\" & fileName & ".txt") Then
                My.Computer.FileSystem.DeleteFile(Application.StartupPath & "\OPERATION\errorlog\" & fileName & ".txt")
            End If
        Catch ex As Exception
        End Try
    End Function

    Friend Sub pmsRuntimeExceptionTracker(err As ErrObject, v1 As String, v2 As Boolean)
    End Sub
End Class
