' Helpers for the updater form that find, restore and copy application files, and that stop the
' services and processes that could hold those files open. Restoring the launch executable tries
' loose copies on disk first, then the downloaded ZIP, and records the source in the log file
' named by Logfilename. Process and service helpers match running programs by upper-case name
' fragments. Helper failures go to SafeLog, and callers get a fallback value instead of an
' exception. CopyFileInWorkingdir_250219 mirrors a folder tree into a working directory, with a
' version check before overwriting existing files.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.IO
Imports System.IO.Compression
Imports System.ServiceProcess
Imports System.Threading
Imports System.Windows.Forms

Imports Microsoft.VisualBasic

Partial Public Class FrmUpdationStart
    Inherits Form

    ''' <summary>
    ''' Chooses the executable name from the numeric value of ProdId; 2 and 3 have their own names.
    ''' </summary>
    Private Function GetRequiredLaunchExecutableName() As String
        Try
            Select Case CInt(ProdId)
                Case 2
                    Return "TMS_Gst.exe"
                Case 3
                    Return "LHMS.exe"
            End Select
        Catch
        End Try

        ' Reached for any other ProdId and also when CInt fails, because the empty Catch falls
        ' through to this default.
        Return "Pmsw_Gst.exe"
    End Function

    ''' <summary>
    ''' Returns True at the first candidate that copies successfully, and False if none does.
    ''' Candidates are tried in a fixed order: a subfolder named after the executable (for
    ''' "LHMS.exe" that is "&lt;app dir&gt;\LHMS\LHMS.exe"), then "app.publish", then each top-level
    ''' "PNet*" folder.
    ''' </summary>
    Private Function TryRestoreLaunchExecutableFromKnownLocations(exeName As String, destinationPath As String) As Boolean
        Try
            Dim downloadPath As String = My.Application.Info.DirectoryPath
            Dim appDirName As String = Path.GetFileNameWithoutExtension(exeName)
            Dim candidateFiles As New List(Of String) From {
                Path.Combine(downloadPath, appDirName, exeName),
                Path.Combine(downloadPath, "app.publish", exeName)
            }

            ' A failure listing the PNet folders is ignored, so the first two candidates are still
            ' tried.
            Try
                ' Newest folder first by last write time, so the most recent copy is preferred.
                For Each dir As String In Directory.GetDirectories(downloadPath, "PNet*", SearchOption.TopDirectoryOnly).OrderByDescending(Function(dirPath) Directory.GetLastWriteTime(dirPath))
                    candidateFiles.Add(Path.Combine(dir, exeName))
                Next
            Catch
            End Try

            For Each candidate As String In candidateFiles
                If String.IsNullOrWhiteSpace(candidate) OrElse Not File.Exists(candidate) Then Continue For
                ' A failed copy or log write is logged and the loop moves on to the next candidate
                ' instead of giving up.
                Try
                    File.Copy(candidate, destinationPath, True)
                    If File.Exists(destinationPath) Then
                        File.AppendAllText(Logfilename, vbCrLf & "Required launch executable restored from: " & candidate)
                        Return True
                    End If
                Catch ex As Exception
                    SafeLog(ex, "FrmUpdationStart_TryRestoreLaunchExecutableFromKnownLocations")
                End Try
            Next
        Catch ex As Exception
            SafeLog(ex, "FrmUpdationStart_TryRestoreLaunchExecutableFromKnownLocations")
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Second fallback: looks for "&lt;name&gt;.zip" inside downloadFolderName under the
    ''' application directory, e.g. "LHMS.zip" for "LHMS.exe", and returns False at once if it is
    ''' absent.
    ''' </summary>
    Private Function TryRestoreLaunchExecutableFromDownloadedZip(exeName As String, destinationPath As String) As Boolean
        Try
            Dim zipPath As String = Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName, Path.GetFileNameWithoutExtension(exeName) & ".zip")
            If Not File.Exists(zipPath) Then Return False

            Using archive As ZipArchive = ZipFile.OpenRead(zipPath)
                For Each entry As ZipArchiveEntry In archive.Entries
                    ' Entries with an empty Name are directory entries and have no file to
                    ' extract.
                    If String.IsNullOrWhiteSpace(entry.Name) Then Continue For
                    ' Matches on the file name alone, so the executable is found at any folder
                    ' depth inside the archive; the first match wins.
                    If Not Path.GetFileName(entry.FullName).Equals(exeName, StringComparison.OrdinalIgnoreCase) Then Continue For

                    Using entryStream As Stream = entry.Open()
                        ' File.Create truncates any existing destination, so a partial file left
                        ' earlier is replaced completely.
                        Using fileStream As FileStream = File.Create(destinationPath)
                            entryStream.CopyTo(fileStream)
                        End Using
                    End Using

                    If File.Exists(destinationPath) Then
                        File.AppendAllText(Logfilename, vbCrLf & "Required launch executable restored from downloaded ZIP: " & zipPath)
                        Return True
                    End If
                Next
            End Using
        Catch ex As Exception
            SafeLog(ex, "FrmUpdationStart_TryRestoreLaunchExecutableFromDownloadedZip")
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Returns "" when the file cannot be read; a file without a version resource can still yield
    ''' Nothing rather than "".
    ''' </summary>
    Private Function SafeFileVersion(filePath As String) As String
        Try
            Return FileVersionInfo.GetVersionInfo(filePath).FileVersion
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Writes to both the shared logger and, when a log file name is set, the update log; any
    ''' failure while logging is swallowed so error handling never throws.
    ''' </summary>
    Private Sub SafeLog(ex As Exception, tag As String)
        Try
            JK_LogWritterText(ex, tag)
            If Not String.IsNullOrEmpty(Logfilename) Then
                File.AppendAllText(Logfilename, vbCrLf & $"[{tag}] {ex.Message}")
            End If
        Catch
            ' Ignore logging failures.
        End Try
    End Sub

    ''' <summary>
    ''' Case-insensitive lookup among all installed services; if enumeration fails it returns False,
    ''' which makes StopServiceIfRunning a no-op.
    ''' </summary>
    Private Function ServiceExists(serviceName As String) As Boolean
        Try
            Return ServiceController.GetServices().Any(Function(svc) String.Equals(svc.ServiceName, serviceName, StringComparison.OrdinalIgnoreCase))
        Catch
            Return False
        End Try
    End Function

    Private Sub StopServiceIfRunning(serviceName As String, Optional timeoutSeconds As Integer = 10)
        Try
            If Not ServiceExists(serviceName) Then Return

            Using controller As New ServiceController(serviceName)
                ' Refresh makes sure Status reflects the service's current state before deciding
                ' whether to stop it.
                controller.Refresh()

                Select Case controller.Status
                    ' Only Running and StartPending are stopped; services that are already
                    ' stopping, stopped or paused are left alone.
                    Case ServiceControllerStatus.Running, ServiceControllerStatus.StartPending
                        controller.Stop()
                        ' If the service is not stopped within the timeout, WaitForStatus throws;
                        ' the catch blocks below log it and the update goes on.
                        controller.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(timeoutSeconds))
                End Select
            End Using
        Catch ex As InvalidOperationException
            SafeLog(ex, $"StopServiceIfRunning({serviceName})")
        Catch ex As Win32Exception
            SafeLog(ex, $"StopServiceIfRunning({serviceName})")
        Catch ex As Exception
            SafeLog(ex, $"StopServiceIfRunning({serviceName})")
        End Try
    End Sub

    ''' <summary>
    ''' Returns False only when the user declines. In that case _stopRequested is also set. Every
    ''' other outcome, including an unexpected error, returns True so the update proceeds.
    ''' </summary>
    Private Function ConfirmAndCloseRunningUserApplications() As Boolean
        Try
            Dim runningApps As List(Of Process) = GetRunningUserApplicationProcesses()
            If runningApps.Count = 0 Then Return True

            Dim appNames As String = String.Join(", ", runningApps.Select(Function(p) p.ProcessName).Distinct(StringComparer.OrdinalIgnoreCase))
            Dim prompt As String = "PMS related applications are currently running:" & Environment.NewLine & appNames & Environment.NewLine & Environment.NewLine & "Please save your work before continuing. The updater can close these applications automatically."

            ' Button2 (Cancel) is the default, so pressing Enter does not close anyone's programs.
            Dim answer As DialogResult = MessageBox.Show(prompt, "PMS Update", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
            If answer <> DialogResult.OK Then
                _stopRequested = True
                Return False
            End If

            For Each proc As Process In runningApps
                Try
                    If proc.HasExited Then Continue For

                    ' Windowed processes are first asked to close for up to 5 seconds. Any process
                    ' still alive after that, or any process without a window, is killed and given
                    ' 2 seconds to exit.
                    If proc.MainWindowHandle <> IntPtr.Zero Then
                        proc.CloseMainWindow()
                        proc.WaitForExit(5000)
                    End If

                    If Not proc.HasExited Then
                        proc.Kill()
                        proc.WaitForExit(2000)
                    End If
                Catch ex As Exception
                    SafeLog(ex, "ConfirmAndCloseRunningUserApplications")
                End Try
            Next

            Return True
        Catch ex As Exception
            SafeLog(ex, "ConfirmAndCloseRunningUserApplications")
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Returns the matching Process objects, excluding this updater itself; the list is empty when
    ''' nothing matches or when enumeration fails.
    ''' </summary>
    Private Function GetRunningUserApplicationProcesses() As List(Of Process)
        Dim runningApps As New List(Of Process)

        Try
            Dim currentPid As Integer = Process.GetCurrentProcess().Id

            For Each proc As Process In Process.GetProcesses()
                Try
                    If proc.Id = currentPid Then Continue For

                    Dim procName As String = proc.ProcessName.ToUpperInvariant()
                    ' Substring match on the upper-cased name, so a target such as "TMS" matches
                    ' any process whose name contains those letters.
                    If UserApplicationTargets().Any(Function(target) procName.Contains(target)) Then
                        runningApps.Add(proc)
                    End If
                Catch
                End Try
            Next
        Catch ex As Exception
            SafeLog(ex, "GetRunningUserApplicationProcesses")
        End Try

        Return runningApps
    End Function

    ''' <summary>
    ''' Upper-case name fragments; callers upper-case process names before comparing, so matching is
    ''' case-insensitive.
    ''' </summary>
    Private Function UserApplicationTargets() As String()
        Return {
            "PMSW", "PMSR", "PMS-IE", "PMSGST", "REAL TIME", "PMSUT", "PMSLT", "PMSPRT", "PMSIMS",
            "PMSLOCAL", "PMSPROGRESS", "SPEED", "PMSM", "PMSCLO", "PMSAIO", "PMSPATCH", "PMSCOMM", "TMS", "LHMS"
        }
    End Function

    Private Function BackgroundProcessTargets() As String()
        Return {
            "AUTOBACKUPSERVICE", "PMSAUTO", "WINSERVICEAUNET"
        }
    End Function

    ''' <summary>
    ''' Background service processes are always targeted; user applications are added only when
    ''' includeUserApplications is True.
    ''' </summary>
    Private Sub KillMatchingProcesses(Optional includeUserApplications As Boolean = False)
        Dim targets As New List(Of String)(BackgroundProcessTargets())
        If includeUserApplications Then
            targets.AddRange(UserApplicationTargets())
        End If

        Dim currentPid As Integer = Process.GetCurrentProcess().Id

        Try
            For Each proc As Process In Process.GetProcesses()
                If proc.Id = currentPid Then Continue For

                Dim procName As String = proc.ProcessName.ToUpperInvariant()
                If targets.Any(Function(target) procName.Contains(target)) Then
                    Try
                        proc.Kill()
                    Catch
                        ' CloseMainWindow is tried only when Kill throws.
                        Try
                            proc.CloseMainWindow()
                        Catch
                        End Try
                    End Try
                    Try
                        proc.WaitForExit(2000)
                    Catch
                    End Try
                End If
            Next
        Catch ex As Exception
            SafeLog(ex, "KillMatchingProcesses")
        End Try

        ' Runs after every scan, even when nothing matched.
        Thread.Sleep(1000)
    End Sub

    ''' <summary>
    ''' Deletes the folder tree and recreates it empty; errors are logged, not thrown, so the caller
    ''' may find the folder missing or not fully emptied.
    ''' </summary>
    Private Sub EnsureEmptyDir(path As String)
        Try
            If Directory.Exists(path) Then
                Try
                    Directory.Delete(path, True)
                Catch
                    ' try a more tolerant cleanup
                    For Each f In Directory.GetFiles(path, "*", SearchOption.AllDirectories)
                        Try
                            File.Delete(f)
                        Catch
                        End Try
                    Next
                    For Each d In Directory.GetDirectories(path, "*", SearchOption.TopDirectoryOnly)
                        Try
                            Directory.Delete(d, True)
                        Catch
                        End Try
                    Next
                End Try
            End If

            ' Creates the folder whether it never existed or the full delete succeeded.
            If Not Directory.Exists(path) Then Directory.CreateDirectory(path)
        Catch ex As Exception
            SafeLog(ex, $"EnsureEmptyDir({path})")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a folder name from the prefix and the current date as day, month and year digits. If
    ''' that folder exists, a counter is appended: with base and base1 present, the result is base2.
    ''' The folder is created before its path is returned.
    ''' </summary>
    Private Function MakeDatedBackupFolder(basePath As String, prefix As String) As String
        Dim baseTarget As String = Path.Combine(basePath, prefix & DateTime.Now.ToString("ddMMyyyy"))
        If Not Directory.Exists(baseTarget) Then
            Directory.CreateDirectory(baseTarget)
            Return baseTarget
        End If

        Dim i As Integer = 1
        While Directory.Exists(baseTarget & i.ToString())
            i += 1
        End While

        Dim newTarget As String = baseTarget & i.ToString()
        Directory.CreateDirectory(newTarget)
        Return newTarget
    End Function

    ''' <summary>
    ''' Works depth-first: each source subfolder is mirrored under the destination and filled
    ''' recursively before this folder's files are copied. It always returns Nothing.
    ''' </summary>
    Private Function CopyFileInWorkingdir_250219(sdirstr As String, ddirstr As String) As Object
        Dim sourceDir As New DirectoryInfo(sdirstr)
        Dim destDir As New DirectoryInfo(ddirstr)
        Dim childDir As DirectoryInfo
        Dim destFile As FileInfo
        Dim copied As Integer

        For Each subDir As DirectoryInfo In sourceDir.GetDirectories()
            Try
                ' If CreateSubdirectory throws, the path is still built by hand so the recursive
                ' call gets a destination to copy into.
                childDir = destDir.CreateSubdirectory(subDir.Name)
            Catch ex As Exception
                childDir = New DirectoryInfo(destDir.FullName & "\" & subDir.Name)
            End Try
            CopyFileInWorkingdir_250219(subDir.FullName, childDir.FullName)
        Next

        copied = 0
        For Each srcFile As FileInfo In sourceDir.GetFiles()
            ' The flag is reset per file and marks whether that file counts as handled.
            copied = 0
            destFile = New FileInfo(Path.Combine(destDir.FullName, srcFile.Name))
            Try
                If File.Exists(destFile.FullName) Then
                    If Not IsNothing(FileVersionInfo.GetVersionInfo(destFile.FullName).FileVersion) And Not IsNothing(FileVersionInfo.GetVersionInfo(destFile.FullName).FileVersion) Then
                        ' An existing file is overwritten only when the source's version is the same
                        ' or higher, compared part by part; otherwise it is left as is but still
                        ' counted as handled.
                        If UpdateManifestComparer.CompareVersions(FileVersionInfo.GetVersionInfo(destFile.FullName).FileVersion, FileVersionInfo.GetVersionInfo(srcFile.FullName).FileVersion) >= 0 Then
                            srcFile.CopyTo(Path.Combine(destDir.FullName, srcFile.Name), True)
                            copied = 1
                        Else
                            copied = 1
                        End If
                    Else
                        ' A destination file without a version resource skips the version
                        ' comparison and falls through to the size check below.
                        copied = 0
                    End If
                Else
                    srcFile.CopyTo(Path.Combine(destDir.FullName, srcFile.Name), True)
                    copied = 1
                End If
            Catch ex As Exception
                ' A copy or version read that throws also leaves the file for the size check.
                copied = 0
            End Try

            ' For files not marked handled whose destination exists, the source overwrites the
            ' destination only when the source is the smaller file.
            If copied = 0 AndAlso destFile.Exists Then
                If srcFile.Length < destFile.Length Then
                    srcFile.CopyTo(Path.Combine(destDir.FullName, srcFile.Name), True)
                    copied = 1
                End If
            End If
        Next

        Return Nothing
    End Function
End Class
