Imports System.IO
Imports System.Threading
Imports System.IO.Compression
Imports PmsUpdater.com.telsavia
Partial Public Class FrmUpdationStart
    Inherits System.Windows.Forms.Form

    Private Sub DownloadFileUnzip()
        ' DownloadFileUnzip checks _stopRequested here and before each later stage, and
        ' FinishCanceledUpdate then runs before returning. A cancel request therefore takes effect
        ' at the next checkpoint, not in the middle of a copy or an extraction.
        If _stopRequested Then
            FinishCanceledUpdate()
            Return
        End If
        PictureBox1.Visible = False
        ' Set from the result of CopyFileInWorkingdir. When True, the method takes the restart
        ' branch instead of updating the local manifest and launching the application.
        Dim filesLeftForRestart As Boolean = False

        Try
            ' Two separate attempts are made to stop the backup service. A failure in either is
            ' only logged, so the update goes on even if the service keeps running.
            StopServiceIfRunning("AutoBackupService", 10)
        Catch ex As Exception
            SafeLog(ex, "FrmUpdationStart_DownloadFileUnzip_StopAutoBackupServicePrimary")
        End Try
        Try
            StopAutoBackupService(3, 10)
        Catch ex As Exception
            SafeLog(ex, "FrmUpdationStart_DownloadFileUnzip_StopAutoBackupServiceSecondary")
        End Try
        Try
            ' A failure to prepare the extraction folder here is ignored. The same call is
            ' repeated before installing, and there it is not caught.
            EnsureEmptyDir(Path.Combine(My.Application.Info.DirectoryPath, "JKUpdate_PMS"))
        Catch ex As Exception
        End Try
        KillMatchingProcesses(False)

        Dim installError As String = ""
        Try
            If _stopRequested Then
                FinishCanceledUpdate()
                Return
            End If

            ' Each stage is recorded both in the mail body and in the log file, using the same
            ' numbered text.
            emailmsg.AppendLine("6. BACKUP START. " + Date.Now.ToString())
            File.AppendAllText(Logfilename, "" + vbCrLf + "6. BACKUP START. " + Date.Now.ToString())

            PictureBox1.Visible = True
            lbbackupstatusImg.Image = My.Resources.doted
            lbxStatus.Text = "Initializing Backup ... "
            Application.DoEvents()
            lbstep.Text = "3/4"
            pbrDownload.Value = 0
            pbrDownload.Maximum = 100

            Me.Update()
            ' Me.Update paints the form before Sleep blocks the UI thread for 300 ms, so the new
            ' status text is visible during the pause.
            System.Threading.Thread.Sleep(300)
            Dim backupcopy As String = ""
            Try
                ' If the dated folder cannot be made, the error is shown and logged, and
                ' backupcopy stays empty when the copy loop below runs.
                backupcopy = MakeDatedBackupFolder(My.Application.Info.DirectoryPath, "PNet")

            Catch ex As Exception
                File.AppendAllText(Logfilename, vbCrLf + ex.Message)
                MsgBox(ex.Message, MsgBoxStyle.Information)
                SafeLog(ex, "FrmUpdationStart_DownloadFileUnzip_BackupFolder")
            End Try
            Try
                Dim backupCandidates() As String = GetBackupCandidateFiles()
                pbrDownload.Value = 0
                ' Math.Max keeps Maximum at 1 or more. With no candidates, the bar still has a
                ' valid range.
                pbrDownload.Maximum = Math.Max(1, backupCandidates.Length)
                For Each CurrentFile As String In backupCandidates
                    If _stopRequested Then
                        FinishCanceledUpdate()
                        Return
                    End If
                    ' The bar advances before the skip checks, so skipped files also count toward
                    ' progress. For example, 4 candidates with one .bak file still end at 4/4.
                    pbrDownload.Increment(1)
                    Application.DoEvents()

                    Dim backupExtension As String = Path.GetExtension(CurrentFile).ToLowerInvariant()
                    If backupExtension = ".old" OrElse backupExtension = ".bak" Then
                        Continue For
                    End If

                    Dim backupFileName As String = Path.GetFileName(CurrentFile)
                    Dim loweredBackupFileName As String = backupFileName.ToLowerInvariant()

                    ' Database backups are matched by name: it must start with "pms" and end with
                    ' JkBackupMdb, and both sides are lowered first. Matching files are copied
                    ' whatever jkBackupFile holds.
                    If loweredBackupFileName.StartsWith("pms") AndAlso loweredBackupFileName.EndsWith(JkBackupMdb.ToLowerInvariant()) Then
                        File.Copy(CurrentFile, Path.Combine(backupcopy, backupFileName), True)
                        Continue For
                    End If

                    Dim backupBaseName As String = Path.GetFileNameWithoutExtension(CurrentFile)
                    ' Other files are backed up only when jkBackupFile lists their base name plus
                    ' ".zip", compared ignoring case. For example, "Reports.dll" is copied when
                    ' the list holds "REPORTS.ZIP".
                    If ContainsText(jkBackupFile, backupBaseName + ".zip") Then
                        File.Copy(CurrentFile, Path.Combine(backupcopy, backupFileName), True)
                    End If
                Next
            Catch ex As Exception
                File.AppendAllText(Logfilename, vbCrLf + ex.Message)
                SafeLog(ex, "FrmUpdationStart_DownloadFileUnzip_BackupCopy")
                ' IndexOf returns -1 when the text is absent, so this branch runs only for a
                ' disk-full message. The process then ends at once, while any other copy error is
                ' only logged and the backup is still reported as completed.
                If Not ex.Message.IndexOf("There is not enough space on the disk", StringComparison.OrdinalIgnoreCase) < 0 Then
                    MsgBox("There is not enough space on the disk", MsgBoxStyle.Exclamation)
                    End
                End If
            End Try

            emailmsg.AppendLine("7. BACKUP COMPLETED. " + Date.Now.ToString())
            File.AppendAllText(Logfilename, "" + vbCrLf + "7. BACKUP COMPLETED. " + Date.Now.ToString())

            PictureBox1.Visible = False
            lbbackupstatusImg.Image = My.Resources.i1
            lbxStatus.Text = "Backup Completed. "
            lbbackupstatusImg.Tag = 2
            ' The backup-completed marker is saved even when single file copies failed above.
            JK_ModAutoComplete.JK_saveValues(JK_ModAutoComplete.arrValues, "PmsBackupCompleted", "pmsdninfo")
            Application.DoEvents()
            Me.Update()
            System.Threading.Thread.Sleep(300)

        Catch ex As Exception
            ' An unexpected error in the backup stage is logged and does not stop installation,
            ' which starts in the next Try.
            SafeLog(ex, "FrmUpdationStart_DownloadFileUnzip_BackupBlock")

            lbbackupstatusImg.Image = My.Resources.i1
        End Try
        Try
            If _stopRequested Then
                FinishCanceledUpdate()
                Return
            End If
            ' When the installing-completed marker is already saved, the whole install block is
            ' skipped. Control then goes straight to cleanup and launching the application.
            If JK_ModAutoComplete.JK_CheckValues(JK_ModAutoComplete.arrValues, "PmsInstallingCompleted") = False Then
                emailmsg.AppendLine("8. INSTALLING START. " + Date.Now.ToString())
                File.AppendAllText(Logfilename, "" + vbCrLf + "8. INSTALLING START. " + Date.Now.ToString())
                PictureBox1.Visible = True

                lbinstallstatusImg.Image = My.Resources.doted
                lbxStatus.Text = "Installing ... "
                Application.DoEvents()
                Me.Update()

                lbstep.Text = "4/4"
                pbrDownload.Value = 0
                pbrDownload.Maximum = 100
                Me.Update()

                ' If the user declines to close running applications, the update ends the same way
                ' as a cancel.
                If Not ConfirmAndCloseRunningUserApplications() Then
                    FinishCanceledUpdate()
                    Return
                End If

                KillMatchingProcesses(True)

                ' Packages are first extracted one by one under extractRoot\_extract. Their
                ' contents are then merged into extractRoot, which is what gets copied into the
                ' application folder.
                Dim extractRoot As String = Path.Combine(My.Application.Info.DirectoryPath, "JKUpdate_PMS")
                EnsureEmptyDir(extractRoot)
                Dim extractWork As String = Path.Combine(extractRoot, "_extract")
                EnsureEmptyDir(extractWork)

                Dim failedPackage As String = ""

                Dim zipFiles As ArrayList
                ' With no explicit package list, every .zip in the download folder is installed.
                ' With a list, entries whose file no longer exists are dropped here.
                If installAllFile Is Nothing OrElse installAllFile.Count = 0 Then
                    zipFiles = New ArrayList(Directory.GetFiles(Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName), "*.zip"))
                Else
                    zipFiles = New ArrayList()
                    For Each updatefile As Object In installAllFile
                        Dim packagePath As String = CStr(updatefile)
                        If File.Exists(packagePath) Then
                            zipFiles.Add(packagePath)
                        End If
                    Next
                End If

                pbrDownload.Value = 0
                pbrDownload.Maximum = Math.Max(1, zipFiles.Count)
                For Each updatefile As Object In zipFiles
                    If _stopRequested Then
                        FinishCanceledUpdate()
                        Return
                    End If
                    Dim packageFile As String = CStr(updatefile)
                    ' Missing or zero-length packages are skipped without being marked as failed.
                    ' They also skip the Increment below, so the bar can end short: 3 packages
                    ' with one empty one reach 2/3.
                    If Not File.Exists(packageFile) Then
                        Continue For
                    End If

                    Dim packageInfo As New FileInfo(packageFile)
                    If packageInfo.Length = 0 Then
                        Continue For
                    End If
                    Try
                        Dim packageName As String = Path.GetFileNameWithoutExtension(packageFile)
                        Dim packageExtractPath As String = Path.Combine(extractWork, packageName)
                        File.AppendAllText(Logfilename, vbCrLf & "Extracting package: " & packageFile & " -> " & packageExtractPath)
                        GlobalErrorHandler.LogMessage("DownloadFileUnzip.Extracting | Zip=" & packageFile & " | ExtractTo=" & packageExtractPath, My.Application.Info.DirectoryPath)
                        GlobalErrorHandler.LogMessage(GlobalErrorHandler.BuildFileDiagnosticMessage("DownloadFileUnzip.ZipFile", packageFile), "DownloadFileUnzip.ZipFile", "PmsUpdater", My.Application.Info.DirectoryPath)
                        ' ZipFile.ExtractToDirectory without an overwrite flag throws IOException
                        ' when a file it would write already exists, so the target folder is
                        ' prepared first.
                        EnsureEmptyDir(packageExtractPath)
                        ZipFile.ExtractToDirectory(packageFile, packageExtractPath)
                        Threading.Thread.Sleep(50)
                        File.AppendAllText(Logfilename, vbCrLf & "   " & Path.GetFileName(packageFile))
                        If Directory.Exists(packageExtractPath) Then
                            For Each extractedFile As String In Directory.GetFiles(packageExtractPath, "*", SearchOption.AllDirectories)
                                GlobalErrorHandler.LogMessage(GlobalErrorHandler.BuildFileDiagnosticMessage("DownloadFileUnzip.ExtractedFile", extractedFile), "DownloadFileUnzip.ExtractedFile", "PmsUpdater", My.Application.Info.DirectoryPath)
                            Next
                            ' The package is merged into extractRoot keeping relative paths. A
                            ' later package that has the same relative path overwrites the earlier
                            ' one.
                            CopyExtractedPackageContentsPreservingStructure(packageExtractPath, extractRoot)
                            Try
                                If Directory.Exists(packageExtractPath) Then Directory.Delete(packageExtractPath, True)
                            Catch cleanupException As Exception
                                SafeLog(cleanupException, "FrmUpdationStart_DownloadFileUnzip_CleanupExtractFolder")
                            End Try
                        End If
                    Catch extractException As Exception
                        GlobalErrorHandler.LogMessageException("DownloadFileUnzip.ExtractException | Zip=" & packageFile, extractException, My.Application.Info.DirectoryPath)
                        Try
                            ' Failed package paths are joined with "|pms|", for example
                            ' "a.zip|pms|b.zip". Any entry makes the success check below throw, so
                            ' the installation is reported as failed.
                            failedPackage = If(String.IsNullOrEmpty(failedPackage), packageFile, failedPackage & "|pms|" & packageFile)
                        Catch zipOpenException As Exception
                        End Try
                    End Try
                    pbrDownload.Increment(1)
                    Application.DoEvents()
                    Me.Update()
                Next
                If _stopRequested Then
                    FinishCanceledUpdate()
                    Return
                End If
                Try
                    If Directory.Exists(extractWork) Then Directory.Delete(extractWork, True)
                Catch cleanupException As Exception
                    SafeLog(cleanupException, "FrmUpdationStart_DownloadFileUnzip_CleanupExtractRoot")
                End Try

                ' Files are copied from extractRoot into the application folder. A True result
                ' means the restart branch below will run.
                filesLeftForRestart = CopyFileInWorkingdir(extractRoot, My.Application.Info.DirectoryPath)
                If _stopRequested Then
                    FinishCanceledUpdate()
                    Return
                End If
                Dim isInstalledValidated As Boolean = ValidateInstalledFiles(extractRoot, My.Application.Info.DirectoryPath)
                ' extractRoot is kept when files are left for restart. Otherwise, if the recursive
                ' delete fails, a plain delete is tried, and that succeeds only on an empty
                ' folder.
                If Not filesLeftForRestart Then
                    Try
                        Directory.Delete(extractRoot, True)
                    Catch
                        Try
                            Directory.Delete(extractRoot)
                        Catch
                        End Try
                    End Try
                End If
                ' The flag is set only after validation, extraction and the launch executable
                ' check all pass. A later SendMail failure is logged but leaves the installation
                ' counted as successful.
                Dim installationSuccessful As Boolean = False
                Try
                    If _stopRequested Then
                        FinishCanceledUpdate()
                        Return
                    End If
                    If Not isInstalledValidated Then
                        Throw New Exception("Installed file validation failed. Local updater.xml will not be updated.")
                    End If
                    If Not String.IsNullOrEmpty(failedPackage) Then
                        Throw New Exception("Package could not be extracted: " & failedPackage & ". Local updater.xml will not be updated.")
                    End If
                    If Not EnsureRequiredLaunchExecutable() Then
                        Throw New Exception("Required launch executable is missing and could not be restored.")
                    End If
                    installationSuccessful = True
                    emailmsg.AppendLine("9. INSTALLATION COMPLETED. " + Date.Now.ToString())
                    emailmsg.AppendLine("10. UPDATION COMPLETED. " + Date.Now.ToString())
                    emailmsg.AppendLine(" ***END*** ")
                    File.AppendAllText(Logfilename, "" + vbCrLf + "9. INSTALLATION COMPLETED. " + Date.Now.ToString())
                    File.AppendAllText(Logfilename, "" + vbCrLf + "10. UPDATION COMPLETED. " + Date.Now.ToString())
                    File.AppendAllText(Logfilename, "" + vbCrLf + "***END***")

                    Dim email As New pmsWebService
                    email.SendMail("updates@vendor.example", "AutoUpdate Information (Successful <" & RegistrationNo & "> )", emailmsg.ToString())

                Catch ex As Exception
                    File.AppendAllText(Logfilename, vbCrLf + ex.Message)
                    SafeLog(ex, "FrmUpdationStart_DownloadFileUnzip_SendMail")
                End Try

                ' On failure the form shows the error for 2 seconds and exits.
                ' CopyDownloadedManifestToLocal is never reached, so the local updater.xml keeps
                ' the old version.
                If Not installationSuccessful Then
                    PictureBox1.Visible = False
                    lbinstallstatusImg.Image = My.Resources.DelRed
                    lbxStatus.Text = "Installation failed. Local updater.xml was not updated."
                    Application.DoEvents()
                    System.Threading.Thread.Sleep(2000)
                    Me.Close()
                    Application.Exit()
                    Exit Sub
                End If

                If filesLeftForRestart Then
                    ' In the restart case the downloaded manifest goes to pending-updater.xml
                    ' instead of the local updater.xml.
                    SavePendingUpdateManifestForRestart()
                    Dim pmsdninfoPath As String = Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName, "pmsdninfo.dat")
                    If File.Exists(pmsdninfoPath) Then
                        Try
                            File.Delete(pmsdninfoPath)
                        Catch
                        End Try
                    End If

                    Try
                        StopServiceIfRunning("WinServiceAUNet4", 10)
                    Catch
                    End Try

                    Dim restartMarker As String = ""
                    Dim restartMessage As String = ""
                    Try
                        ' Product ids 0 and 1 share one marker. For any other id, or when ProdId
                        ' cannot be converted, the marker and the message both stay empty.
                        Select Case CInt(ProdId)
                            Case 0, 1
                                restartMarker = "01"
                                restartMessage = "Required Restart Your System To Finish PMS Installation."
                            Case 2
                                restartMarker = "02"
                                restartMessage = "Required Restart Your System To Finish TMS Installation."
                            Case 3
                                restartMarker = "03"
                                restartMessage = "Required Restart Your System To Finish LHMS Installation."
                        End Select
                    Catch ex As Exception
                    End Try
                    ' WriteAllText with False overwrites any previous marker file, so the file
                    ' holds only the current marker.
                    My.Computer.FileSystem.WriteAllText(Path.Combine(My.Application.Info.DirectoryPath, "allowReStartSys.txt"), restartMarker, False)
                    ' Values under this Run key are started by Windows at user logon. The
                    ' updater's executable path is stored there under the product name, so it
                    ' starts again after the restart.
                    Using runKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)
                        runKey.SetValue(Application.ProductName, Application.ExecutablePath)
                    End Using

                    ' In command mode there is no prompt. The process ends after writing a console
                    ' line.
                    If IsCommandModeRun() Then
                        CommandModeConsole.WriteLine("Restart required to finish update. Pending restart marker created.")
                        Me.Close()
                        Application.Exit()
                        End
                    End If

                    Me.Hide()
                    Dim isYes = FrmRestartRequired.ShowRestartPrompt(Me, restartMessage, 60)
                    If isYes = True Then
                        ' The shutdown arguments restart the machine (-r), force running
                        ' applications to close (-f) and wait 5 seconds (-t 05). The process ends
                        ' by End whatever the user answers.
                        Process.Start("ShutDown", "-r -f -t 05")
                    End If
                    End
                    Exit Sub
                End If
                PictureBox1.Visible = False

                lbinstallstatusImg.Tag = 2
                lbinstallstatusImg.Image = My.Resources.i1
                lbxStatus.Text = "Installation Completed. "
                JK_ModAutoComplete.JK_saveValues(JK_ModAutoComplete.arrValues, "PmsInstallingCompleted", "pmsdninfo")
                ' The local manifest is updated only here, after a validated install that needs no
                ' restart.
                CopyDownloadedManifestToLocal()

                Application.DoEvents()
                Me.Update()
            Else
                lbinstallstatusImg.Image = My.Resources.i1
            End If

            If _stopRequested Then
                FinishCanceledUpdate()
                Return
            End If
            Threading.Thread.Sleep(500)
            Dim pmsdninfoPath2 As String = Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName, "pmsdninfo.dat")
            If File.Exists(pmsdninfoPath2) Then
                Try
                    File.Delete(pmsdninfoPath2)
                Catch
                End Try
            End If
            ' This call is not wrapped. If it throws, the error goes to the final Catch and the
            ' application is not launched.
            StopServiceIfRunning("WinServiceAUNet4", 10)

            Try
                My.Computer.FileSystem.DeleteDirectory(Application.StartupPath & "\OPERATION\ERROR\PmsUpdaterLog", FileIO.DeleteDirectoryOption.DeleteAllContents)
            Catch
            End Try
            Me.Hide()
            ' Which executable starts depends on ProdId. Any value outside 0 to 3 launches
            ' nothing.
            If CInt(ProdId) = 0 OrElse CInt(ProdId) = 1 Then
                installsoftware("Pmsw_Gst.exe", True)
            ElseIf CInt(ProdId) = 2 Then
                installsoftware("TMS_Gst.exe", True)
            ElseIf CInt(ProdId) = 3 Then
                installsoftware("LHMS.exe", True)
            End If

            ' End stops the process at once, so the lines after it here do not run.
            Me.Close()
            End
            Application.Exit()
        Catch ex As Exception
            SafeLog(ex, "FrmUpdationStart_DownloadFileUnzip_FinalCatch")
            File.AppendAllText(Logfilename, vbCrLf + ex.Message)
            Thread.Sleep(500)
        End Try
        ' Reached after the final Catch or when no earlier exit ran. The updater always closes and
        ' terminates at this point.
        Me.Close()
        Application.Exit()
        End
    End Sub

    ''' <summary>
    ''' Copies every file under sourceRoot into destinationRoot at the same relative path, creating
    ''' folders as needed and logging each copied path. It returns quietly when a stop is requested
    ''' or when either root is blank or the source is missing.
    ''' </summary>
    Private Sub CopyExtractedPackageContentsPreservingStructure(ByVal sourceRoot As String, ByVal destinationRoot As String)
        If _stopRequested Then Return
        If String.IsNullOrWhiteSpace(sourceRoot) OrElse Not Directory.Exists(sourceRoot) Then Return
        If String.IsNullOrWhiteSpace(destinationRoot) Then Return
        If Not Directory.Exists(destinationRoot) Then Directory.CreateDirectory(destinationRoot)
        ' sourceRoot is normalised to end in exactly one separator, so
        ' Substring(sourceRoot.Length) gives a clean relative path. For example,
        ' "C:\U\_extract\core" becomes "C:\U\_extract\core\", and "C:\U\_extract\core\bin\a.dll"
        ' yields "bin\a.dll".
        sourceRoot = Path.GetFullPath(sourceRoot).TrimEnd("\"c, "/"c) & Path.DirectorySeparatorChar
        destinationRoot = Path.GetFullPath(destinationRoot)

        For Each extractedFile As String In Directory.GetFiles(sourceRoot, "*", SearchOption.AllDirectories)
            If _stopRequested Then
                FinishCanceledUpdate()
                Return
            End If
            Dim fileName As String = Path.GetFileName(extractedFile)
            Dim normalizedFileName As String = fileName.ToUpperInvariant()
            ' Files named with PMSUPDATER, and the zip library DLL, are never copied, so these
            ' stay as they are in the destination.
            If normalizedFileName = "ICSHARPCODE.SHARPZIPLIB.DLL" OrElse normalizedFileName.Contains("PMSUPDATER") Then
                Continue For
            End If
            ' Under paths containing ENTRY_RPT_DEV or REPORT_RPT_DEV, only .accdb files are
            ' copied. For example, "...\REPORT_RPT_DEV\x.accdb" is copied and
            ' "...\REPORT_RPT_DEV\x.txt" is skipped.
            If extractedFile.ToUpper.Contains("ENTRY_RPT_DEV") OrElse extractedFile.ToUpper.Contains("REPORT_RPT_DEV") Then
                If Not extractedFile.ToUpper.EndsWith(".ACCDB") Then Continue For
            End If
            Dim relativePath As String = extractedFile.Substring(sourceRoot.Length).TrimStart("\"c, "/"c)
            Dim destinationFile As String = Path.Combine(destinationRoot, relativePath)
            Dim destinationDirectory As String = Path.GetDirectoryName(destinationFile)
            If Not String.IsNullOrWhiteSpace(destinationDirectory) AndAlso Not Directory.Exists(destinationDirectory) Then
                Directory.CreateDirectory(destinationDirectory)
            End If
            File.Copy(extractedFile, destinationFile, True)
            File.AppendAllText(Logfilename, vbCrLf & "   " & relativePath)
        Next
    End Sub

    ''' <summary>
    ''' Used only on the restart path. Failures are logged, and a missing downloaded manifest is
    ''' silently ignored.
    ''' </summary>
    Private Sub SavePendingUpdateManifestForRestart()
        If _stopRequested Then
            Return
        End If
        Try
            Dim downloadedManifestPath As String = Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName, "updater.xml")
            Dim pendingManifestPath As String = Path.Combine(My.Application.Info.DirectoryPath, "pending-updater.xml")
            If File.Exists(downloadedManifestPath) Then
                File.Copy(downloadedManifestPath, pendingManifestPath, True)
                File.AppendAllText(Logfilename, vbCrLf & "Pending updater.xml saved for restart completion. " & Date.Now.ToString())
            End If
        Catch ex As Exception
            SafeLog(ex, "FrmUpdationStart_SavePendingUpdateManifestForRestart")
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites the installed updater.xml with the downloaded one. If the downloaded file is
    ''' missing nothing happens, and copy errors are only logged.
    ''' </summary>
    Private Sub CopyDownloadedManifestToLocal()
        If _stopRequested Then
            Return
        End If
        Try
            Dim downloadedManifestPath As String = Path.Combine(My.Application.Info.DirectoryPath, downloadFolderName, "updater.xml")
            Dim installedManifestPath As String = Path.Combine(My.Application.Info.DirectoryPath, "updater.xml")
            If File.Exists(downloadedManifestPath) Then
                File.Copy(downloadedManifestPath, installedManifestPath, True)
                File.AppendAllText(Logfilename, vbCrLf & "Local updater.xml updated. " & Date.Now.ToString())
            End If
        Catch ex As Exception
            SafeLog(ex, "FrmUpdationStart_CopyDownloadedManifestToLocal")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when every file in the update folder, apart from the excluded names,
    ''' exists at the same relative path under installFolder and passes the version check. Any stop
    ''' request or exception gives False.
    ''' </summary>
    Private Function ValidateInstalledFiles(ByVal updateFolder As String, ByVal installFolder As String) As Boolean
        Try
            If _stopRequested Then
                Return False
            End If
            If Not Directory.Exists(updateFolder) Then Return False

            For Each updateFile As String In Directory.GetFiles(updateFolder, "*", SearchOption.AllDirectories)
                If _stopRequested Then
                    Return False
                End If
                Dim fileName As String = Path.GetFileName(updateFile)
                Dim normalizedFileName As String = fileName.ToUpperInvariant()
                ' This exclusion list differs from the copy filter: AUTOBACKUPSERVICE files are
                ' copied but not validated.
                If normalizedFileName.Contains("PMSUPDATER") OrElse normalizedFileName.Contains("AUTOBACKUPSERVICE") OrElse normalizedFileName.Contains("ICSHARPCODE.SHARPZIPLIB") Then
                    Continue For
                End If
                Dim relativePath As String = updateFile.Substring(updateFolder.Length).TrimStart("\"c, "/"c)
                ' Skips anything left in the _extract work folder, in case deleting it failed
                ' earlier.
                If relativePath.StartsWith("_extract", StringComparison.OrdinalIgnoreCase) Then
                    Continue For
                End If
                Dim installedFile As String = Path.Combine(installFolder, relativePath)
                If Not File.Exists(installedFile) Then
                    File.AppendAllText(Logfilename, vbCrLf & "Validation missing file: " & installedFile)
                    Return False
                End If
                Dim expectedVersion As String = SafeFileVersion(updateFile)
                Dim installedVersion As String = SafeFileVersion(installedFile)
                ' Versions are compared only when both files carry a file version. Files without
                ' one, such as data files, are checked for existence only.
                If Not String.IsNullOrWhiteSpace(expectedVersion) AndAlso Not String.IsNullOrWhiteSpace(installedVersion) Then
                    If UpdateManifestComparer.CompareVersions(installedVersion, expectedVersion) > 0 Then
                        File.AppendAllText(Logfilename, vbCrLf & "Validation version mismatch: " & installedFile & " installed=" & installedVersion & " expected=" & expectedVersion)
                        Return False
                    End If
                End If
            Next

            File.AppendAllText(Logfilename, vbCrLf & "Installed file validation completed. " & Date.Now.ToString())
            Return True
        Catch ex As Exception
            SafeLog(ex, "FrmUpdationStart_ValidateInstalledFiles")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the launch executable is present, or can be restored first from known
    ''' locations and then from the downloaded zip. Each miss is logged and any exception gives
    ''' False.
    ''' </summary>
    Private Function EnsureRequiredLaunchExecutable() As Boolean
        Try
            Dim requiredExe As String = GetRequiredLaunchExecutableName()
            Dim requiredPath As String = Path.Combine(My.Application.Info.DirectoryPath, requiredExe)
            If File.Exists(requiredPath) Then
                Return True
            End If

            File.AppendAllText(Logfilename, vbCrLf & "Required launch executable missing: " & requiredPath)
            If TryRestoreLaunchExecutableFromKnownLocations(requiredExe, requiredPath) Then
                Return True
            End If
            If TryRestoreLaunchExecutableFromDownloadedZip(requiredExe, requiredPath) Then
                Return True
            End If

            File.AppendAllText(Logfilename, vbCrLf & "Required launch executable is missing and could not be restored: " & requiredPath)
            Return False
        Catch ex As Exception
            SafeLog(ex, "FrmUpdationStart_EnsureRequiredLaunchExecutable")
            Return False
        End Try
    End Function

End Class
