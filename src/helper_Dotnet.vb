' Checks for .NET Framework 4.7.2 through the registry release number and, if it is absent, runs
' the installer file from the application folder silently. It shows the result in a grid row and
' clears the caller's flag on failure. Detection, install and re-detection all run synchronously
' on the calling thread.
Imports System.IO
Imports Microsoft.Win32

Public Class helper_Dotnet
    Public Sub LoadDotNetRequirementRow(ByRef grid As DataGridView, ByRef allRequiredStatus As Boolean)
        If grid.Columns.Count = 0 Then
            grid.Columns.Clear()
            grid.Columns.Add("colItem", "all list")
            grid.Columns.Add("colInstalled", "installed")
            grid.Columns.Add("colStatus", "status")

            grid.Columns("colItem").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            grid.Columns("colInstalled").Width = 120
            grid.Columns("colStatus").Width = 180

            grid.AllowUserToAddRows = False
            grid.RowHeadersVisible = False
            grid.ReadOnly = True
        End If

        grid.Rows.Clear()
        allRequiredStatus = True

        Dim requirements As New List(Of String) From {
            ".NET Framework 4.7.2"
        }

        For Each requirement In requirements
            Dim rowIndex = grid.Rows.Add()
            Dim row = grid.Rows(rowIndex)

            row.Cells("colItem").Value = requirement

            ' Only this exact name has a check; any other entry added to the list would get a row
            ' holding just its name.
            If requirement = ".NET Framework 4.7.2" Then
                Dim installed = IsDotNet472Installed()
                row.Cells("colInstalled").Value = If(installed, "Yes", "No")

                If installed Then
                    row.Cells("colStatus").Value = "OK"
                Else
                    row.Cells("colStatus").Value = "Installing silently..."
                    ' Refresh paints the "Installing" text before the blocking install starts.
                    grid.Refresh()

                    Dim installerPath = Path.Combine(Application.StartupPath, "NDP472-KB4054530-x86-x64-AllOS-ENU.exe")
                    If Not File.Exists(installerPath) Then
                        row.Cells("colStatus").Value = "Installer missing"
                        allRequiredStatus = False
                    Else
                        Dim installOk = TryInstallDotNet472Silently(installerPath)
                        ' installOk comes from re-reading the registry after the installer exits,
                        ' not from its exit code.
                        row.Cells("colInstalled").Value = If(installOk, "Yes", "No")
                        row.Cells("colStatus").Value = If(installOk, "Installed", "Install failed")
                        If Not installOk Then
                            allRequiredStatus = False
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    Private Function IsDotNet472Installed() As Boolean
        Try
            Using ndpKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full", False)
                If ndpKey Is Nothing Then Return False

                ' A missing Release value yields the default 0, and a non-numeric one fails
                ' TryParse and leaves 0; both report not installed.
                Dim releaseValue = ndpKey.GetValue("Release", 0)
                Dim releaseNumber As Integer = 0
                If releaseValue IsNot Nothing Then
                    Integer.TryParse(releaseValue.ToString(), releaseNumber)
                End If

                ' 461808 = .NET Framework 4.7.2
                Return releaseNumber >= 461808
            End Using
        Catch
            Return False
        End Try
    End Function

    Private Function TryInstallDotNet472Silently(installerPath As String, Optional timeoutMs As Integer = 600000) As Boolean
        Try
            Dim psi As New ProcessStartInfo() With {
                .FileName = installerPath,
                .Arguments = "/quiet /norestart",
                .UseShellExecute = False,
                .CreateNoWindow = True,
                .WindowStyle = ProcessWindowStyle.Hidden
            }

            Using proc = Process.Start(psi)
                ' Waits up to 600000 ms, which is 10 minutes. On timeout the installer is killed,
                ' best effort, and the result is False. With UseShellExecute False no elevation
                ' prompt can appear, so if the installer needs rights the process lacks, starting
                ' it throws and the Catch returns False.
                If Not proc.WaitForExit(timeoutMs) Then
                    Try : proc.Kill() : Catch : End Try
                    Return False
                End If
                Return IsDotNet472Installed()
            End Using
        Catch
            Return False
        End Try

    End Function
End Class
