' Schedules a file replacement that Windows performs at the next restart, using MoveFileEx with
' the delay-until-reboot flag, and appends the outcome to an optional log file. Nothing on disk
' changes now, and queuing such operations generally needs administrator rights.
Imports System.IO
Imports System.Runtime.InteropServices

Public Module RebootFileReplace
    Private Const MOVEFILE_REPLACE_EXISTING As Integer = &H1
    Private Const MOVEFILE_DELAY_UNTIL_REBOOT As Integer = &H4

    <DllImport("kernel32.dll", SetLastError:=True, CharSet:=CharSet.Unicode)>
    Private Function MoveFileEx(existingFileName As String, newFileName As String, flags As Integer) As Boolean
    End Function

    Public Function ScheduleReplaceOnReboot(sourceFilePath As String, targetFilePath As String, Optional logFilePath As String = "") As Boolean
        Try
            If String.IsNullOrWhiteSpace(sourceFilePath) OrElse String.IsNullOrWhiteSpace(targetFilePath) Then
                Return False
            End If
            If Not File.Exists(sourceFilePath) Then
                Return False
            End If

            Dim deleteOk As Boolean = True
            If File.Exists(targetFilePath) Then
                ' A Nothing destination queues the target for deletion. It is queued before the
                ' move, and boot-time operations run in queue order. If the delete cannot be
                ' queued, the move is still queued, yet the method returns False.
                deleteOk = MoveFileEx(targetFilePath, Nothing, MOVEFILE_DELAY_UNTIL_REBOOT)
            End If

            Dim moveOk As Boolean = MoveFileEx(sourceFilePath, targetFilePath, MOVEFILE_REPLACE_EXISTING Or MOVEFILE_DELAY_UNTIL_REBOOT)
            Dim scheduled As Boolean = deleteOk AndAlso moveOk

            WriteScheduleLog(logFilePath, sourceFilePath, targetFilePath, scheduled)
            Return scheduled
        Catch ex As Exception
            Try
                If Not String.IsNullOrWhiteSpace(logFilePath) Then
                    File.AppendAllText(logFilePath, Environment.NewLine & "MoveFileEx schedule failed: " & ex.Message)
                End If
            Catch
            End Try
            ' Any exception returns False after a best-effort note to the log.
            Return False
        End Try
    End Function

    Private Sub WriteScheduleLog(logFilePath As String, sourceFilePath As String, targetFilePath As String, success As Boolean)
        Try
            If String.IsNullOrWhiteSpace(logFilePath) Then Return

            Dim message As String =
                Environment.NewLine & "MoveFileEx reboot replace scheduled=" & success.ToString() &
                " source=" & sourceFilePath &
                " target=" & targetFilePath

            File.AppendAllText(logFilePath, message)
        Catch
        End Try
    End Sub
End Module
