Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Threading

Partial Public Class FrmUpdationStart
    Inherits System.Windows.Forms.Form

#Region "Update package validation"

    ''' <summary>
    ''' Takes over the server's version for a package without downloading it. It reads the server
    ''' copy of updater.xml from the download folder and finds the package element by name, ignoring
    ''' case. The trimmed text is then written into the local updater.xml with the serverMissing
    ''' flag set. A missing manifest, a missing element or a blank version returns without touching
    ''' anything. Any exception is logged and not rethrown.
    ''' </summary>
    Private Sub MarkSkippedPackageAsCurrent(packageName As String)
        Try
            Dim serverManifest As String = Path.Combine(My.Application.Info.DirectoryPath, MainModule.downloadFolderName, "updater.xml")
            Dim localManifest As String = Path.Combine(My.Application.Info.DirectoryPath, "updater.xml")
            If Not File.Exists(serverManifest) Then
                Return
            End If

            Dim serverDoc As XDocument = UpdaterXmlLoader.Load(serverManifest)
            ' Descendants searches the whole tree, so the first element with a matching name at
            ' any depth wins, not only a direct child of a version element.
            Dim serverElement As XElement = serverDoc.Descendants().FirstOrDefault(Function(e) e.Name.LocalName.Equals(packageName, StringComparison.OrdinalIgnoreCase))
            If serverElement Is Nothing Then
                Return
            End If

            Dim serverVersion As String = serverElement.Value.Trim()
            If String.IsNullOrWhiteSpace(serverVersion) Then
                Return
            End If

            ' True marks the entry with serverMissing="true", so the local manifest shows this
            ' version was recorded without a package being fetched.
            UpdateLocalManifestPackageVersion(localManifest, packageName, serverVersion, True)
        Catch ex As Exception
            ModComman.JK_LogWritterText(ex, "FrmUpdationStart_MarkSkippedPackageAsCurrent")
            ' The plain-text log write has its own empty Catch, so a failure to log cannot escape
            ' this method.
            Try
                File.AppendAllText(MainModule.Logfilename, vbCrLf & ex.Message)
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Loads the local manifest, or builds a fresh &lt;Updater&gt;&lt;version/&gt;&lt;/Updater&gt;
    ''' when the file is absent, unreadable or has no root. It then makes sure a version element
    ''' exists, creates or overwrites the package element under it, sets or clears the serverMissing
    ''' attribute and saves over the file. Exceptions from Save reach the caller.
    ''' </summary>
    Private Sub UpdateLocalManifestPackageVersion(localManifest As String, packageName As String, serverVersion As String, Optional serverMissing As Boolean = False)
        Dim localDoc As XDocument = Nothing
        If File.Exists(localManifest) Then
            ' A corrupt local manifest is not an error here. It is replaced by a new document, and
            ' whatever it held is lost on Save.
            Try
                localDoc = UpdaterXmlLoader.Load(localManifest)
            Catch
                localDoc = Nothing
            End Try
        End If

        If localDoc Is Nothing OrElse localDoc.Root Is Nothing Then
            localDoc = New XDocument(New XElement("Updater", New XElement("version")))
        End If

        ' The first element named version at any depth is used. If none exists, a new one is
        ' appended directly under the root.
        Dim parentElement As XElement = localDoc.Descendants().FirstOrDefault(Function(e) e.Name.LocalName.Equals("version", StringComparison.OrdinalIgnoreCase))
        If parentElement Is Nothing Then
            parentElement = New XElement("version")
            localDoc.Root.Add(parentElement)
        End If

        ' Only direct children of that version element are matched, ignoring case. A new element
        ' takes packageName exactly as passed, so the name must be a valid XML name or the
        ' XElement constructor throws.
        Dim packageElement As XElement = parentElement.Elements().FirstOrDefault(Function(e) e.Name.LocalName.Equals(packageName, StringComparison.OrdinalIgnoreCase))
        If packageElement Is Nothing Then
            packageElement = New XElement(packageName, serverVersion)
            parentElement.Add(packageElement)
        Else
            packageElement.Value = serverVersion
        End If

        If serverMissing Then
            packageElement.SetAttributeValue("serverMissing", "true")
        Else
            ' Setting the attribute to Nothing removes it, so an entry flagged earlier loses the
            ' flag when a real version is written.
            packageElement.SetAttributeValue("serverMissing", Nothing)
        End If
        localDoc.Save(localManifest)
    End Sub

    ''' <summary>
    ''' Downloads into destinationPath plus ".download" and promotes the file only after it proves
    ''' non-empty and opens as a ZIP. The destination therefore never receives a partial or
    ''' unreadable file from this call. On any failure the temp file is removed and the exception is
    ''' rethrown to DownloadAll.
    ''' </summary>
    Private Sub DownloadPackageWithValidation(client As WebClient, url As Uri, destinationPath As String)
        Dim tempPath As String = destinationPath & ".download"
        Try
            ' A leftover temp file from an aborted earlier run is removed first, so the download
            ' starts from an empty file.
            If File.Exists(tempPath) Then
                File.Delete(tempPath)
            End If

            GlobalErrorHandler.LogMessage("DownloadPackageWithValidation.Start | Url=" & url.ToString() & " | Destination=" & destinationPath & " | Temp=" & tempPath, My.Application.Info.DirectoryPath)
            client.DownloadFile(url, tempPath)
            GlobalErrorHandler.LogMessage(GlobalErrorHandler.BuildFileDiagnosticMessage("DownloadPackageWithValidation.TempPackage", tempPath), "DownloadPackageWithValidation.TempPackage", "PmsUpdater", My.Application.Info.DirectoryPath)
            If Not File.Exists(tempPath) OrElse New FileInfo(tempPath).Length = 0L Then
                Throw New IOException("Downloaded package is empty: " & url.ToString())
            End If

            If Not IsZipReadable(tempPath) Then
                Throw New IOException("Downloaded package is not a valid ZIP: " & url.ToString())
            End If

            ' File.Move will not overwrite an existing file, so the old destination is deleted
            ' first. Between the two calls the destination briefly does not exist.
            If File.Exists(destinationPath) Then
                File.Delete(destinationPath)
            End If
            File.Move(tempPath, destinationPath)
            GlobalErrorHandler.LogMessage(GlobalErrorHandler.BuildFileDiagnosticMessage("DownloadPackageWithValidation.FinalPackage", destinationPath), "DownloadPackageWithValidation.FinalPackage", "PmsUpdater", My.Application.Info.DirectoryPath)
        Catch ex As Exception
            GlobalErrorHandler.LogMessage("DownloadPackageWithValidation.Failed | Url=" & url.ToString() & " | Destination=" & destinationPath, My.Application.Info.DirectoryPath)
            Try
                If File.Exists(tempPath) Then
                    File.Delete(tempPath)
                End If
            Catch
            End Try
            ' A bare Throw keeps the original stack trace for the caller's handler.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The count test is always true, so the result reflects only whether ZipFile.OpenRead and
    ''' reading the entry list succeed.
    ''' </summary>
    Private Function IsZipReadable(zipPath As String) As Boolean
        Try
            Using archive As ZipArchive = ZipFile.OpenRead(zipPath)
                Return archive.Entries.Count >= 0
            End Using
        Catch
            Return False
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Prepares the progress UI, drops unavailable packages and then takes each remaining package
    ''' in order. A package is reused if it is recorded and still readable, otherwise it is
    ''' downloaded and recorded. After the loop it resets the UI and calls DownloadFileUnzip.
    ''' Cancellation arrives as an OperationCanceledException from ThrowIfUpdateCanceled or through
    ''' MainModule._stopRequested. Either one ends in FinishCanceledUpdate.
    ''' </summary>
    Public Sub DownloadAll(filesNames As ArrayList, SourcePath As String)
        ' Turns off the cross-thread check for all controls, so the label and progress updates
        ' below do not throw when this runs off the UI thread.
        Control.CheckForIllegalCrossThreadCalls = False
        Dim client As WebClient = New WebClient()
        ' The client is held in _activeDownloadClient while packages download and cleared before
        ' it is disposed.
        _activeDownloadClient = client
        Try
            ' A cancellation thrown here lands in this block's general Catch, which only logs it.
            ' The next check inside the loop is what actually stops the run.
            ThrowIfUpdateCanceled()
            MainModule.emailmsg.AppendLine("4. DOWNLOAD START. " + DateTime.Now.ToString())
            File.AppendAllText(MainModule.Logfilename, vbCrLf)
            File.AppendAllText(MainModule.Logfilename, "4. DOWNLOAD START. " + DateTime.Now.ToString())
            lbpercent.Visible = True
            ProgressBar2.Visible = True

            Label10.Visible = True
            lbtotalfile.Text = ""
            lbtotalfile.Visible = True
            labdwnstatus.Visible = True
            lbdownloaded.Text = "0"
            lbdownloaded.Visible = True
            Label14.Visible = True
            lbremain.Text = ""
            lbremain.Visible = True
            Application.DoEvents()

            lbstep.Text = "2/4"
            Application.DoEvents()
        Catch ex As Exception
            File.AppendAllText(MainModule.Logfilename, vbCrLf)
            File.AppendAllText(MainModule.Logfilename, ex.Message)
            ModComman.JK_LogWritterText(ex, "FrmUpdationStart_DownloadAll")
        End Try
        Try

            AddHandler client.DownloadProgressChanged,
                AddressOf DownloadProgress
            ' filesNames is tested again right after this call, so the call can shrink the list.
            ' The returned count is only logged.
            Dim initialSkippedCount As Integer = RemoveUnavailablePackages(filesNames, SourcePath)
            If initialSkippedCount > 0 Then
                File.AppendAllText(MainModule.Logfilename, vbCrLf & "Skipped missing server package count: " & initialSkippedCount.ToString())
            End If

            ' With nothing left to fetch, the message stays on screen for two seconds. The
            ' confirmation form, this form and the application are then closed, and no unzip step
            ' runs.
            If filesNames.Count = 0 Then
                File.AppendAllText(MainModule.Logfilename, vbCrLf & "No downloadable update packages available. Skipped package versions were written to local updater.xml.")
                lbxStatus.Text = "No downloadable update packages available."
                lbpercent.Visible = False
                ProgressBar2.Visible = False
                _activeDownloadClient = Nothing
                Application.DoEvents()
                Thread.Sleep(2000)
                Try
                    My.Forms.FrmConformForNewVersion.Close()
                Catch
                End Try
                Me.Close()
                Application.Exit()
                Return
            End If

            Dim progressStep As Integer = 0
            pbrDownload.Value = 0
            Try
                ' The bar is pre-filled by arrValues.Length - 2 and then grows by one per package.
                ' For example, 3 packages and an arrValues of length 5 give Maximum 6, a starting
                ' Value of 3, and 6 after the loop. If arrValues is Nothing or the values are
                ' rejected, the fallback uses the package count with a starting step of 1.
                pbrDownload.Maximum = filesNames.Count + ((JK_ModAutoComplete.arrValues.Length) - 2)
                pbrDownload.Increment((JK_ModAutoComplete.arrValues.Length) - 2)
            Catch ex As Exception
                Try
                    pbrDownload.Maximum = filesNames.Count
                    pbrDownload.Increment(1)
                Catch ex1 As Exception
                    ModComman.JK_LogWritterText(ex1, "FrmUpdationStart_DownloadAll4_1")
                End Try
            End Try

            progressStep = 1
            Application.DoEvents()
            lbtotalfile.Text = pbrDownload.Maximum
            lbdownloaded.Text = pbrDownload.Value
            lbremain.Text = pbrDownload.Maximum - pbrDownload.Value

            Application.DoEvents()
            Me.Update()

            For Each packageFile As Object In filesNames
                ThrowIfUpdateCanceled()

                ' The bar advances before the package is fetched, so the counters count the
                ' current package as done.
                pbrDownload.Increment(progressStep)
                Application.DoEvents()

                Me.Update()
                Dim url As New Uri(SourcePath + packageFile.ToString())
                Application.DoEvents()
                Dim destinationPath As String = My.Application.Info.DirectoryPath + "\" + MainModule.downloadFolderName + "\" + packageFile.ToString()
                File.AppendAllText(MainModule.Logfilename, vbCrLf & "Downloading package: " & url.ToString() & " -> " & destinationPath)
                GlobalErrorHandler.LogMessage("DownloadAll.Package | Url=" & url.ToString() & " | Destination=" & destinationPath, My.Application.Info.DirectoryPath)
                Application.DoEvents()
                ' A record in arrValues is trusted only while the file still exists and opens as a
                ' ZIP. Otherwise the package is fetched again.
                Dim packageAlreadyDownloaded As Boolean = CBool(JK_ModAutoComplete.JK_CheckValues(JK_ModAutoComplete.arrValues, destinationPath))
                If packageAlreadyDownloaded AndAlso (Not File.Exists(destinationPath) OrElse Not IsZipReadable(destinationPath)) Then
                    packageAlreadyDownloaded = False
                End If
                If Not packageAlreadyDownloaded Then
                    Try
                        DownloadPackageWithValidation(client, url, destinationPath)
                        GlobalErrorHandler.LogMessage(GlobalErrorHandler.BuildFileDiagnosticMessage("DownloadAll.DownloadedPackage", destinationPath), "DownloadAll.DownloadedPackage", "PmsUpdater", My.Application.Info.DirectoryPath)

                        ' The path is recorded only after validation succeeds, so a later run can
                        ' skip this package.
                        JK_ModAutoComplete.JK_saveValues(JK_ModAutoComplete.arrValues, destinationPath, "pmsdninfo")
                    Catch ex As Exception
                        GlobalErrorHandler.LogMessageException("DownloadAll.PackageDownloadException | Url=" & url.ToString(), ex, My.Application.Info.DirectoryPath)
                        File.AppendAllText(MainModule.Logfilename, vbCrLf)
                        File.AppendAllText(MainModule.Logfilename, ex.Message)
                        ModComman.JK_LogWritterText(ex, "FrmUpdationStart_DownloadAll")
                        HandlePackageDownloadFailure(destinationPath, ex)
                        ' HandlePackageDownloadFailure has already closed the form and asked the
                        ' application to exit, so the remaining packages and the unzip step are
                        ' abandoned.
                        Exit Sub
                    End Try

                End If

                ThrowIfUpdateCanceled()

                Try

                    lbdwstatusImg.Tag = 1
                    lbdownloaded.Text = pbrDownload.Value
                    lbremain.Text = pbrDownload.Maximum - pbrDownload.Value
                    Application.DoEvents()
                Catch ex As Exception
                    File.AppendAllText(MainModule.Logfilename, vbCrLf)
                    File.AppendAllText(MainModule.Logfilename, ex.Message)
                    ModComman.JK_LogWritterText(ex, "FrmUpdationStart_DownloadAll3")
                End Try
            Next
        Catch ex As OperationCanceledException
            FinishCanceledUpdate()
            Exit Sub
        Catch ex As Exception
            File.AppendAllText(MainModule.Logfilename, vbCrLf)
            File.AppendAllText(MainModule.Logfilename, ex.Message)
            ModComman.JK_LogWritterText(ex, "FrmUpdationStart_DownloadAll4")
            HandlePackageDownloadFailure("", ex)
            End
            Me.Close()
            Application.Exit()
        End Try
        _activeDownloadClient = Nothing
        client.Dispose()

        ' The stop flag is checked here and again after the pauses below, so a stop set during the
        ' sleeps still prevents the unzip.
        If MainModule._stopRequested Then
            FinishCanceledUpdate()
            Return
        End If

        Thread.Sleep(1000)

        PictureBox1.Visible = False
        lbdwstatusImg.Image = My.Resources.Resources.i1
        lbpercent.Visible = False
        ProgressBar2.Visible = False

        MainModule.emailmsg.AppendLine("5. DOWNLOAD COMPLETED. " + DateTime.Now.ToString())
        File.AppendAllText(MainModule.Logfilename, vbCrLf)
        File.AppendAllText(MainModule.Logfilename, "5. DOWNLOAD COMPLETED. " + DateTime.Now.ToString())
        lbxStatus.Text = "Download Completed. "
        ' The image Tag goes from 1, set per package in the loop, to 2 once every package is in
        ' place.
        lbdwstatusImg.Tag = 2
        Application.DoEvents()
        Me.Update()
        Thread.Sleep(1000)

        Try
            Label10.Visible = False
            lbtotalfile.Visible = False
            labdwnstatus.Visible = False
            lbdownloaded.Visible = False
            Label14.Visible = False
            lbremain.Visible = False
            Application.DoEvents()

        Catch ex As Exception
            File.AppendAllText(MainModule.Logfilename, vbCrLf)
            File.AppendAllText(MainModule.Logfilename, ex.Message)
            ModComman.JK_LogWritterText(ex, "FrmUpdationStart_DownloadAll5")
        End Try

        If MainModule._stopRequested Then
            FinishCanceledUpdate()
            Return
        End If

        ' The chain continues to the unzip step only when the download finished without a stop.
        DownloadFileUnzip()
    End Sub

    ''' <summary>
    ''' Runs three independent cleanup stages, each with its own Try, so a failure in one does not
    ''' skip the others. It deletes pmsdninfo.dat from the download folder, deletes the partial
    ''' ".download" file and reports the failure. It then closes the form and exits the application.
    ''' </summary>
    Private Sub HandlePackageDownloadFailure(packagePath As String, ex As Exception)
        Try
            Dim infoDatPath As String = Path.Combine(My.Application.Info.DirectoryPath, MainModule.downloadFolderName, "pmsdninfo.dat")
            If File.Exists(infoDatPath) Then
                File.Delete(infoDatPath)
            End If
        Catch infoEx As Exception
            ModComman.JK_LogWritterText(infoEx, "FrmUpdationStart_HandlePackageDownloadFailure_InfoDat")
        End Try
        Try
            ' An empty path, as passed from DownloadAll's general error handler, skips the
            ' partial-file cleanup.
            If Not String.IsNullOrWhiteSpace(packagePath) Then
                Dim partialDownloadPath As String = packagePath & ".download"
                If File.Exists(partialDownloadPath) Then
                    File.Delete(partialDownloadPath)
                End If
            End If
        Catch partialEx As Exception
            ModComman.JK_LogWritterText(partialEx, "FrmUpdationStart_HandlePackageDownloadFailure_Partial")
        End Try
        Try
            PictureBox1.Visible = False
            lbpercent.Visible = False
            ProgressBar2.Visible = False
            lbxStatus.Text = "Update package download failed."
            lbvstatus.Text = "Please try again after server package is corrected."
            Application.DoEvents()
            If Not String.IsNullOrEmpty(MainModule.Logfilename) Then
                File.AppendAllText(MainModule.Logfilename, vbCrLf & "Update package download failed. Please try again after server package is corrected.")
            End If
            ' In command mode the message goes to the console instead of a modal box that would
            ' wait for a click.
            If MainModule.IsCommandModeRun() Then
                CommandModeConsole.WriteLine("Update package download failed. Please try again after server package is corrected.")
            Else
                MessageBox.Show("Update package download failed." & vbCrLf & "Please try again after server package is corrected.", "PMS Update", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch uiEx As Exception
            ModComman.JK_LogWritterText(uiEx, "FrmUpdationStart_HandlePackageDownloadFailure_UI")
        End Try
        Try
            Me.Close()
            Application.Exit()
        Catch
        End Try
    End Sub
End Class
