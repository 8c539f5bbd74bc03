' Mirrors an update folder into a working directory and manages the AutoBackupService Windows
' service around that copy. CopyFileInWorkingdir recurses through subfolders before files and
' skips files whose names contain certain markers. When both the old and new file carry a file
' version, it decides by version; otherwise it copies the file regardless of size. A file that
' cannot be deleted or copied is handed to ScheduleLockedFileForRestart for replacement at reboot.
' The shared _stopRequested flag is checked before each folder and file, and the other members
' stop, inspect or delete the service's executable or launch processes elevated.
Imports System.Data.OleDb
Imports System.Data.SqlClient

Imports System.IO
Imports System.Threading
Imports System.Drawing.Imaging

Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Security.AccessControl
Imports System.ServiceProcess

Partial Public Class FrmUpdationStart
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Window-class style bit that CreateParams ORs into the form's class style so Windows draws a
    ''' drop shadow under it.
    ''' </summary>
    Private Const CS_DROPSHADOW As Integer = &H20000
    ''' <summary>
    ''' Returns True when anything in this folder or any subfolder failed or was deferred to reboot,
    ''' and False when every file was copied or skipped cleanly. A stop request returns whatever has
    ''' been gathered so far.
    ''' </summary>
    Private Function CopyFileInWorkingdir(sdirstr As String, ddirstr As String) As Boolean
        CopyFileInWorkingdir = False
        Try
            If _stopRequested Then Return CopyFileInWorkingdir

            Dim sdir As New IO.DirectoryInfo(sdirstr)
            Dim ddir As New IO.DirectoryInfo(ddirstr)
            Dim destinationSubdir As IO.DirectoryInfo
            Dim destinationFile As IO.FileInfo

            ' Subfolders are handled before the files at this level, so the whole tree below is
            ' done first.
            For Each s As IO.DirectoryInfo In sdir.GetDirectories
                If _stopRequested Then Return CopyFileInWorkingdir

                Try
                    ' If CreateSubdirectory throws, a DirectoryInfo for the expected path is used
                    ' anyway, so the recursive call still runs and any copy failures there are
                    ' reported through its own result.
                    destinationSubdir = ddir.CreateSubdirectory(s.Name)
                Catch ex As Exception
                    destinationSubdir = New IO.DirectoryInfo(ddir.FullName & "\" & s.Name)
                End Try

                ' A child's True is carried upward, but a child's False never clears a True
                ' already set here.
                If CopyFileInWorkingdir(s.FullName, destinationSubdir.FullName) Then CopyFileInWorkingdir = True
            Next

            Dim handled As Integer
            For Each f As IO.FileInfo In sdir.GetFiles
                If _stopRequested Then Return CopyFileInWorkingdir

                ' Reset for each file. If the name checks below throw before assigning it, it
                ' stays 0 and the file goes on to be copied.
                handled = 0

                destinationFile = New IO.FileInfo(IO.Path.Combine(ddir.FullName, f.Name))
                GlobalErrorHandler.LogMessage(GlobalErrorHandler.BuildFileDiagnosticMessage(
                    "CopyFileInWorkingdir.Source",
                    f.FullName),
                    "CopyFileInWorkingdir.Source", "PmsUpdater", My.Application.Info.DirectoryPath)
                GlobalErrorHandler.LogMessage(GlobalErrorHandler.BuildFileDiagnosticMessage(
                    "CopyFileInWorkingdir.Destination",
                    destinationFile.FullName),
                    "CopyFileInWorkingdir.Destination", "PmsUpdater", My.Application.Info.DirectoryPath)

                Try
                    ' Matching is a case-insensitive substring test on the file name. For example,
                    ' "PmsUpdater.exe" and "MyPmsPlugin.Core.dll" are both skipped, whatever their
                    ' folder.
                    If f.Name.ToUpper.Contains("ICSHARPCODE.SHARPZIPLIB") Then
                        handled = 1
                        GlobalErrorHandler.LogMessage("CopyFileInWorkingdir.SkipRule | File=" + f.FullName + " | Reason=ICSHARPCODE.SHARPZIPLIB", My.Application.Info.DirectoryPath)
                    ElseIf f.Name.ToUpper.Contains("PMSPLUGIN") Then
                        handled = 1
                        GlobalErrorHandler.LogMessage("CopyFileInWorkingdir.SkipRule | File=" + f.FullName + " | Reason=PMSPLUGIN", My.Application.Info.DirectoryPath)
                    ElseIf f.Name.ToUpper.Contains("PMSUPDATER") Then
                        handled = 1
                        GlobalErrorHandler.LogMessage("CopyFileInWorkingdir.SkipRule | File=" + f.FullName + " | Reason=PMSUPDATER", My.Application.Info.DirectoryPath)
                    ElseIf f.Name.ToUpper.Contains("AUTOBACKUPSERVICE") Then
                        handled = 1
                        GlobalErrorHandler.LogMessage("CopyFileInWorkingdir.SkipRule | File=" + f.FullName + " | Reason=AUTOBACKUPSERVICE", My.Application.Info.DirectoryPath)
                    Else
                        handled = 0
                    End If
                Catch ex As Exception
                    ModComman.JK_LogWritterText(ex, "FrmUpdationStart_CopyFileInWorkingdir")

                End Try

                ' Here handled = 0 means the file is not handled yet and handled = 1 means it was
                ' copied or skipped. The size-based block below runs only while handled is still 0.
                Try
                    '_____________________________________________________________________
                    If handled = 0 Then
                        If IO.File.Exists(destinationFile.FullName) Then
                            ' A version string that is present but blank passes this test.
                            ' ShouldCopyVersionedFile then returns False, so the file is skipped
                            ' rather than sent to the size-based copy.
                            If Not IsNothing(FileVersionInfo.GetVersionInfo(destinationFile.FullName).FileVersion) And Not IsNothing(FileVersionInfo.GetVersionInfo(f.FullName).FileVersion) Then
                                If ShouldCopyVersionedFile(destinationFile.FullName, f.FullName) Then

                                    GlobalErrorHandler.LogMessage("CopyFileInWorkingdir.CopyVersioned | Source=" + f.FullName + " | Destination=" + destinationFile.FullName, My.Application.Info.DirectoryPath)
                                    Try
                                        ' A failed delete schedules a reboot replacement but still
                                        ' falls through to CopyTo with overwrite, which may
                                        ' succeed anyway. The result stays True either way.
                                        destinationFile.Delete()
                                    Catch ex As Exception
                                        CopyFileInWorkingdir = True
                                        ScheduleLockedFileForRestart(f.FullName, destinationFile.FullName)
                                    End Try

                                    Try
                                        f.CopyTo(IO.Path.Combine(ddir.FullName, f.Name), True)
                                        GlobalErrorHandler.LogMessage(GlobalErrorHandler.BuildFileDiagnosticMessage(
                                            "CopyFileInWorkingdir.CopiedDestination",
                                            IO.Path.Combine(ddir.FullName, f.Name)),
                                            "CopyFileInWorkingdir.CopiedDestination", "PmsUpdater", My.Application.Info.DirectoryPath)

                                        ' Lets the form process pending messages between files so
                                        ' the UI stays responsive during long copies.
                                        Application.DoEvents()
                                        handled = 1

                                    Catch ex As Exception
                                        CopyFileInWorkingdir = True
                                        ' handled stays 0 here, so the size-based block below
                                        ' tries the same copy again and may schedule it a second
                                        ' time.
                                        ScheduleLockedFileForRestart(f.FullName, destinationFile.FullName)
                                        ModComman.JK_LogWritterText(ex, "FrmUpdationStart_CopyFileInWorkingdir1")
                                    End Try

                                Else
                                    ' The version check came back negative, so the existing file
                                    ' is kept. Both versions are read again only for the log line.
                                    GlobalErrorHandler.LogMessage("CopyFileInWorkingdir.SkipVersioned | Source=" + f.FullName + " | Destination=" + destinationFile.FullName + " | ExistingVersion=" + FileVersionInfo.GetVersionInfo(destinationFile.FullName).FileVersion + " | IncomingVersion=" + FileVersionInfo.GetVersionInfo(f.FullName).FileVersion, My.Application.Info.DirectoryPath)
                                    handled = 1
                                End If

                            Else
                                ' If either file has no version, handled stays 0 and the file
                                ' falls through to the size-based copy below.
                                handled = 0
                            End If

                        Else
                            ' The destination does not exist yet, so the file is copied straight
                            ' over. If that fails, handled stays 0 and the size block below makes
                            ' another attempt.
                            Try
                                f.CopyTo(IO.Path.Combine(ddir.FullName, f.Name), True)
                                GlobalErrorHandler.LogMessage(GlobalErrorHandler.BuildFileDiagnosticMessage(
                                    "CopyFileInWorkingdir.CopiedDestination",
                                    IO.Path.Combine(ddir.FullName, f.Name)),
                                    "CopyFileInWorkingdir.CopiedDestination", "PmsUpdater", My.Application.Info.DirectoryPath)

                                Application.DoEvents()
                                handled = 1

                            Catch ex As Exception
                                CopyFileInWorkingdir = True
                                ScheduleLockedFileForRestart(f.FullName, destinationFile.FullName)
                            End Try


                        End If
                    End If
                    '_____________________________________________________________________
                Catch ex As Exception
                    CopyFileInWorkingdir = True
                    ModComman.JK_LogWritterText(ex, "FrmUpdationStart_CopyFileInWorkingdir2")
                    ' Any failure in the version path resets handled to 0, so the size-based block
                    ' still tries the copy.
                    handled = 0
                End Try

                Try
                    If handled = 0 Then
                        ' Both branches copy; they differ only in whether the old file is deleted
                        ' first. For example, incoming 10 KB over existing 12 KB deletes and then
                        ' copies, while incoming 12 KB over existing 10 KB overwrites in place.
                        If Not f.Length > destinationFile.Length Then
                            Try
                                Try
                                    destinationFile.Delete()
                                Catch ex As Exception
                                    CopyFileInWorkingdir = True
                                    ScheduleLockedFileForRestart(f.FullName, destinationFile.FullName)
                                End Try

                                f.CopyTo(IO.Path.Combine(ddir.FullName, f.Name), True)
                                GlobalErrorHandler.LogMessage(GlobalErrorHandler.BuildFileDiagnosticMessage(
                                    "CopyFileInWorkingdir.CopiedDestination",
                                    IO.Path.Combine(ddir.FullName, f.Name)),
                                    "CopyFileInWorkingdir.CopiedDestination", "PmsUpdater", My.Application.Info.DirectoryPath)

                                Application.DoEvents()
                                handled = 1

                            Catch ex As Exception
                                CopyFileInWorkingdir = True
                                ScheduleLockedFileForRestart(f.FullName, destinationFile.FullName)
                                ModComman.JK_LogWritterText(ex, "FrmUpdationStart_CopyFileInWorkingdir3")
                            End Try
                        Else
                            Try
                                f.CopyTo(IO.Path.Combine(ddir.FullName, f.Name), True)
                                GlobalErrorHandler.LogMessage(GlobalErrorHandler.BuildFileDiagnosticMessage(
                                    "CopyFileInWorkingdir.CopiedDestination",
                                    IO.Path.Combine(ddir.FullName, f.Name)),
                                    "CopyFileInWorkingdir.CopiedDestination", "PmsUpdater", My.Application.Info.DirectoryPath)

                                Application.DoEvents()
                                handled = 1

                            Catch ex As Exception
                                CopyFileInWorkingdir = True
                                ScheduleLockedFileForRestart(f.FullName, destinationFile.FullName)
                                ModComman.JK_LogWritterText(ex, "FrmUpdationStart_CopyFileInWorkingdir3")
                            End Try
                        End If
                    End If
                Catch ex As Exception
                    ' Errors here, including reading the length of a destination that does not
                    ' exist, mark the run as incomplete and move on to the next file.
                    CopyFileInWorkingdir = True
                    ModComman.JK_LogWritterText(ex, "FrmUpdationStart_CopyFileInWorkingdir4")
                End Try
                '_______________________________________________________________________________________________
            Next

        Catch ex As Exception
            ' Any failure outside the per-file handlers, such as the source folder being
            ' unreadable, ends this level and reports True.
            CopyFileInWorkingdir = True

        End Try

    End Function
    ''' <summary>
    ''' Delegates to RebootFileReplace with the form's Logfilename. Failures are only logged, so the
    ''' copy loop keeps going.
    ''' </summary>
    Private Sub ScheduleLockedFileForRestart(sourceFilePath As String, targetFilePath As String)
        Try
            RebootFileReplace.ScheduleReplaceOnReboot(sourceFilePath, targetFilePath, Logfilename)
        Catch ex As Exception
            ModComman.JK_LogWritterText(ex, "FrmUpdationStart_ScheduleLockedFileForRestart")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True, meaning copy, when UpdateManifestComparer.CompareVersions gives zero or more
    ''' for the existing version followed by the incoming one. A blank version or any exception
    ''' gives False, which the caller treats as a skip.
    ''' </summary>
    Private Function ShouldCopyVersionedFile(existingFilePath As String, incomingFilePath As String) As Boolean
        Try
            Dim existingFileVersion As String = FileVersionInfo.GetVersionInfo(existingFilePath).FileVersion
            Dim incomingFileVersion As String = FileVersionInfo.GetVersionInfo(incomingFilePath).FileVersion

            If String.IsNullOrWhiteSpace(existingFileVersion) OrElse String.IsNullOrWhiteSpace(incomingFileVersion) Then
                Return False
            End If

            Return UpdateManifestComparer.CompareVersions(existingFileVersion, incomingFileVersion) >= 0
        Catch ex As Exception
            ModComman.JK_LogWritterText(ex, "FrmUpdationStart_ShouldCopyVersionedFile")
            Return False
        End Try
    End Function

    Private Sub btnDiscard_MouseEnter(sender As Object, e As EventArgs) Handles btnDiscard.MouseEnter
        ' Errors while swapping the hover image are ignored, so a missing resource never
        ' interrupts the mouse event.
        On Error Resume Next
        btnDiscard.Image = My.Resources.cancel_h
    End Sub

    Private Sub btnDiscard_MouseLeave(sender As Object, e As EventArgs) Handles btnDiscard.MouseLeave
        On Error Resume Next
        btnDiscard.Image = My.Resources.cancel
    End Sub

    Protected Overrides ReadOnly Property CreateParams As CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            cp.ClassStyle = cp.ClassStyle Or CS_DROPSHADOW
            Return cp
        End Get
    End Property

    ''' <summary>
    ''' Returns True when the service is missing, already stopped, stops within the wait, or reports
    ''' native error 1062. The loop runs retries + 1 times, with a 500 ms pause between attempts.
    ''' With the defaults that is 4 attempts, each of which may wait up to 10 seconds.
    ''' </summary>
    Public Function StopAutoBackupService(Optional retries As Integer = 3, Optional waitSeconds As Integer = 10) As Boolean
        Try
            Dim allServices As ServiceController() = ServiceController.GetServices()
            Dim service As ServiceController = allServices.FirstOrDefault(Function(s) s.ServiceName.Equals("AutoBackupService", StringComparison.OrdinalIgnoreCase))
            If service Is Nothing Then Return True

            ' Disposes only the matched controller; the rest of the array returned by GetServices
            ' is left as is.
            Using service
                For i As Integer = 0 To retries
                    service.Refresh()
                    If service.Status = ServiceControllerStatus.Stopped Then Return True
                    If service.Status = ServiceControllerStatus.StopPending Then
                        Try
                            ' If the wait times out, the empty Catch swallows the exception, so
                            ' the same attempt goes on to the status checks and Stop below.
                            service.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(waitSeconds))
                            Return True
                        Catch
                        End Try
                    End If

                    ' Paused and pending states are stopped as well; any other state just sleeps
                    ' and retries.
                    If service.Status = ServiceControllerStatus.Running OrElse
                       service.Status = ServiceControllerStatus.StartPending OrElse
                       service.Status = ServiceControllerStatus.ContinuePending OrElse
                       service.Status = ServiceControllerStatus.PausePending OrElse
                       service.Status = ServiceControllerStatus.Paused Then

                        Try
                            service.Stop()
                            service.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(waitSeconds))
                            Return True
                        Catch ex As InvalidOperationException
                            Dim win32 As Win32Exception = TryCast(ex.InnerException, Win32Exception)
                            If win32 IsNot Nothing AndAlso win32.NativeErrorCode = 1062 Then Return True
                            SafeLog(ex, "StopAutoBackupService.InvalidOperationException")
                        Catch ex As Win32Exception
                            If ex.NativeErrorCode = 1062 Then Return True
                            SafeLog(ex, "StopAutoBackupService.Win32Exception")
                        Catch ex As Exception
                            SafeLog(ex, "StopAutoBackupService.GeneralStopError")
                        End Try
                    End If

                    ' Reached only when this attempt did not end with a return, for example after
                    ' a logged Stop error.
                    Threading.Thread.Sleep(500)
                Next
            End Using

        Catch ex As Exception
            SafeLog(ex, "StopAutoBackupService.Outer")
        End Try
        ' Reached when every attempt failed or an error occurred outside the loop.
        Return False
    End Function


    ''' <summary>
    ''' Only the first service with a matching name is examined. Deletion happens for any status
    ''' other than Running, including StopPending, so the service should be stopped, for example
    ''' with StopAutoBackupService, before this is called.
    ''' </summary>
    Public Sub CheckAndDeleteAutoBackupServiceExe()
        Dim serviceName As String = "AutoBackupService"
        Dim serviceExists As Boolean = False

        Dim services() As ServiceController = ServiceController.GetServices()

        For Each service As ServiceController In services
            If service.ServiceName.Equals(serviceName, StringComparison.OrdinalIgnoreCase) Then
                serviceExists = True

                If service.Status <> ServiceControllerStatus.Running Then
                    DeleteServiceExecutable(serviceName)
                Else
                    ' A running service is only reported to the console; nothing is deleted.
                    Console.WriteLine(String.Format("{0} is running.", serviceName))
                End If

                Exit For
            End If
        Next

        If Not serviceExists Then
            Console.WriteLine(String.Format("Service '{0}' not found.", serviceName))
        End If
    End Sub

    Private Sub DeleteServiceExecutable(ByVal serviceName As String)
        Try
            ' Backslashes and single quotes are escaped for the WQL string literal, and a Nothing
            ' name becomes an empty string.
            Dim queryString As String = String.Format("SELECT * FROM Win32_Service WHERE Name = '{0}'", If(serviceName, "").Replace("\", "\\").Replace("'", "\'"))
            Dim query As New Management.ManagementObjectSearcher(queryString)

            ' Each matching WMI service entry is processed, and the executable path is read from
            ' its PathName property.
            For Each service As Management.ManagementObject In query.Get()
                Dim pathName As String = service("PathName").ToString()
                ' Keeps the quoted path, or else the text before the first space, so any arguments
                ' after the path are dropped.
                Dim serviceExeFilePath As String = If(pathName.StartsWith(""""), pathName.Split(""""c)(1), pathName.Split(" "c)(0))

                If System.IO.File.Exists(serviceExeFilePath) Then
                    System.IO.File.Delete(serviceExeFilePath)
                    Console.WriteLine(String.Format("Deleted executable: {0}", serviceExeFilePath))
                Else
                    Console.WriteLine(String.Format("Executable not found: {0}", serviceExeFilePath))
                End If
            Next
        Catch ex As Exception
            ' Failures, such as a WMI error or a locked executable, go only to the console, so the
            ' caller gets no signal either way.
            Console.WriteLine(String.Format("Error deleting executable: {0}", ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Matches the service name case-insensitively through ToUpper. Returns the ServiceController
    ''' typed as Object, or Nothing when no service matches or listing the services fails.
    ''' </summary>
    Function GetAutoBackupService() As Object
        Try
            Dim service() As ServiceProcess.ServiceController
            service = ServiceProcess.ServiceController.GetServices
            For i2 As Integer = 0 To service.Length - 1
                If service(i2).ServiceName.ToUpper = "AutoBackupService".ToUpper Then
                    Return service(i2)
                End If
            Next
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Sub StartProcessAsAdministrator(path As String, Optional runas As Integer = 0, Optional show As Integer = 0)

        ' Every failure is ignored, including the user declining the elevation prompt, and the
        ' caller is not told whether the process started.
        On Error Resume Next

        Dim info = New ProcessStartInfo()
        info.FileName = path
        ' The default of 0 requests elevation through the "runas" verb; any other value starts the
        ' process without a verb.
        If runas = 0 Then
            info.Verb = "runas"
        End If
        info.Arguments = ""
        ' Values 0 to 3 select Normal, Hidden, Minimized or Maximized. Any other value leaves the
        ' ProcessStartInfo default.
        If show = 0 Then
            info.WindowStyle = ProcessWindowStyle.Normal
        ElseIf show = 1 Then
            info.WindowStyle = ProcessWindowStyle.Hidden
        ElseIf show = 2 Then
            info.WindowStyle = ProcessWindowStyle.Minimized
        ElseIf show = 3 Then
            info.WindowStyle = ProcessWindowStyle.Maximized
        End If
        ' Shell execution is required for the "runas" verb to take effect; without it the verb is
        ' ignored.
        info.UseShellExecute = True
        Process.Start(info)
    End Sub


End Class
