' Checks by HTTP HEAD whether each named file exists under a base URL and fills a grid with one
' row per file. The caller's flag is cleared when any file is not found.
Imports System.Net

Public Class Repair

    Public Sub MissingFileChecker(ByRef grid As DataGridView, ByRef allRequiredStatus As Boolean, fileList As List(Of String), baseUrl As String)
        grid.AutoGenerateColumns = False

        ' Columns are built only on an empty grid, so later calls reuse them. Their order must
        ' match the positional values passed to Rows.Add below.
        If grid.Columns.Count = 0 Then
            grid.Columns.Clear()

            Dim colFile As New DataGridViewTextBoxColumn With {
                .Name = "colFile",
                .HeaderText = "File Name",
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            }
            grid.Columns.Add(colFile)

            Dim colPreinstalled As New DataGridViewTextBoxColumn With {
                .Name = "colPreinstalled",
                .HeaderText = "Preinstalled",
                .Width = 120
            }
            grid.Columns.Add(colPreinstalled)

            Dim colPostInstall As New DataGridViewTextBoxColumn With {
                .Name = "colPostInstall",
                .HeaderText = "PostInstall",
                .Width = 120
            }
            grid.Columns.Add(colPostInstall)

            Dim colStatus As New DataGridViewTextBoxColumn With {
                .Name = "colStatus",
                .HeaderText = "Status",
                .Width = 150
            }
            grid.Columns.Add(colStatus)

            grid.AllowUserToAddRows = False
            grid.RowHeadersVisible = False
            grid.ReadOnly = True
            grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        End If

        grid.Rows.Clear()
        ' The flag starts True and only a file that is not found clears it, so an empty list
        ' leaves it True.
        allRequiredStatus = True

        For Each fileName In fileList
            Dim fileUrl As String = baseUrl.TrimEnd("/"c) & "/" & fileName


            Dim statusText As String
            Dim preinstall As String = "Yes" ' Set Preinstalled to "Yes"
            Dim postInstall As String = "Available" ' Set PostInstall to "Available"

            ' Requests run one after another on the calling thread with HttpWebRequest's default
            ' 100-second timeout each, so a slow server stalls the grid fill.
            If UrlFileExists(fileUrl) Then
                statusText = "OK"
            Else
                statusText = "Not Found"
                preinstall = "No" ' Set Preinstalled to "No"
                postInstall = "MISSING" ' Set PostInstall to "MISSING"
                allRequiredStatus = False
            End If

            grid.Rows.Add(fileName, preinstall, postInstall, statusText)
        Next

    End Sub

    ''' <summary>
    ''' Only a 200 reply counts. Error statuses raise WebException and return False, and redirects
    ''' are followed before the status is read.
    ''' </summary>
    Private Function UrlFileExists(url As String) As Boolean
        Try
            Dim req = CType(WebRequest.Create(url), HttpWebRequest)
            req.Method = "HEAD"
            Using resp = CType(req.GetResponse(), HttpWebResponse)
                Return resp.StatusCode = HttpStatusCode.OK
            End Using
        Catch ex As WebException When ex.Response IsNot Nothing
            ' The error response holds its connection until it is closed.
            ex.Response.Close()
            Return False
        Catch
            Return False
        End Try

    End Function


End Class
