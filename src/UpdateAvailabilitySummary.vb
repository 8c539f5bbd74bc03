' Counts how many changed packages from a manifest comparison can be fetched from the server and
' formats those counts for display. BuildSummary asks UpdateManifestComparer for the changed files
' and probes each one under sourcePath with a HEAD request.
Imports System.Net

Public Class UpdateAvailabilitySummary
    Public Property ServerName As String
    Public Property TotalUpdatePackages As Integer
    Public Property DownloadablePackages As Integer
    Public Property MissingServerPackages As Integer

    Public Sub New()
        ServerName = "Server"
    End Sub

    ''' <summary>
    ''' Example: server "Main", 3 downloadable and 2 missing give "Selected Server: Main | Ready to
    ''' install: 3 | Skipped optional: 2". The skipped part appears only when both counts are above
    ''' zero.
    ''' </summary>
    Public Function ToDisplayText() As String
        Dim displayText As String = "Selected Server: " & ServerName & " | Ready to install: " & DownloadablePackages.ToString()
        If DownloadablePackages > 0 AndAlso MissingServerPackages > 0 Then
            displayText &= " | Skipped optional: " & MissingServerPackages.ToString()
        End If
        Return displayText
    End Function
End Class

Public Class UpdateAvailabilityChecker
    Public Shared Function BuildSummary(sourcePath As String, serverXmlPath As String, localXmlPath As String, installPath As String, serverName As String) As UpdateAvailabilitySummary
        Dim summary As New UpdateAvailabilitySummary()
        summary.ServerName = If(String.IsNullOrWhiteSpace(serverName), "Server", serverName)

        Try
            Dim compare = UpdateManifestComparer.CompareFiles(serverXmlPath, localXmlPath, installPath)
            ' An absent or invalid comparison returns the summary with every count at zero. An
            ' exception mid-loop returns the counts reached so far.
            If compare Is Nothing OrElse Not compare.IsValid Then
                Return summary
            End If

            ' After a complete loop, DownloadablePackages plus MissingServerPackages equals this
            ' total.
            summary.TotalUpdatePackages = compare.ChangedFiles.Count
            For Each change In compare.ChangedFiles
                If IsPackageAvailable(sourcePath, change.FileName) Then
                    summary.DownloadablePackages += 1
                Else
                    summary.MissingServerPackages += 1
                End If
            Next
        Catch
            ' Keep updatecheck available even if server parsing fails unexpectedly.
        End Try

        Return summary
    End Function

    Private Shared Function IsPackageAvailable(sourcePath As String, fileName As String) As Boolean
        If String.IsNullOrWhiteSpace(sourcePath) OrElse String.IsNullOrWhiteSpace(fileName) Then Return False
        Try
            ' A slash is added only when missing. Each probe waits at most 5 seconds to get a
            ' response and 5 seconds for reads, and packages are probed one at a time.
            Dim baseUri As String = If(sourcePath.EndsWith("/"), sourcePath, sourcePath & "/")
            Dim request = CType(WebRequest.Create(baseUri & fileName), HttpWebRequest)
            request.Method = "HEAD"
            request.Timeout = 5000
            request.ReadWriteTimeout = 5000

            Using response = CType(request.GetResponse(), HttpWebResponse)
                Return response.StatusCode = HttpStatusCode.OK
            End Using
        Catch ex As WebException
            Try
                Dim response = TryCast(ex.Response, HttpWebResponse)
                If response IsNot Nothing Then response.Close()
            Catch
            End Try
            Return False
        Catch
            Return False
        End Try
    End Function
End Class
