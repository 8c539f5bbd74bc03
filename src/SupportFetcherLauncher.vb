Imports System.IO

''' <summary>
''' The "Self Check" menu item: a modal dialog with the .NET requirement row and the server check
''' of each package named in the downloaded updater.xml.
''' </summary>
Public Class SupportFetcherLauncher
    ''' <summary>
    ''' Builds the dialog in code, fills both grids before showing it, then shows it modally over
    ''' owner; the Using block disposes the form and its child controls once ShowDialog returns.
    ''' </summary>
    Public Shared Sub Launch(owner As IWin32Window, installPath As String)
        Using dialog As New Form()
            dialog.Text = "Self Check"
            dialog.StartPosition = FormStartPosition.CenterScreen
            dialog.FormBorderStyle = FormBorderStyle.FixedDialog
            dialog.MaximizeBox = False
            dialog.MinimizeBox = False
            ' The layout keeps a 12-pixel margin: each grid spans 12 + 536 = 548 of the 560 width,
            ' and the button's right edge is 452 + 96 = 548 with its bottom at 368, 12 above the
            ' client height.
            dialog.ClientSize = New Size(560, 380)

            Dim dotNetGrid As New DataGridView() With {
                .Location = New Point(12, 12),
                .Size = New Size(536, 80)
            }
            ' The package grid starts 12 pixels below the .NET grid, which ends at 12 + 80 = 92.
            Dim packageGrid As New DataGridView() With {
                .Location = New Point(12, 104),
                .Size = New Size(536, 222)
            }
            ' Because DialogResult is OK, clicking the button ends ShowDialog with no handler, and
            ' as AcceptButton, Enter does the same.
            Dim btnClose As New Button() With {
                .Text = "Close",
                .Location = New Point(452, 338),
                .Size = New Size(96, 30),
                .DialogResult = DialogResult.OK
            }
            dialog.Controls.Add(dotNetGrid)
            dialog.Controls.Add(packageGrid)
            dialog.Controls.Add(btnClose)
            dialog.AcceptButton = btnClose

            Dim dotNetReady As Boolean
            Dim packagesReady As Boolean
            ' Both checks run on the calling thread before ShowDialog, so the dialog opens with
            ' its rows already loaded.
            Call New helper_Dotnet().LoadDotNetRequirementRow(dotNetGrid, dotNetReady)
            Call New Repair().MissingFileChecker(packageGrid, packagesReady, GetPackageNames(Path.Combine(installPath, downloadFolderName, "updater.xml")), SourcePath)

            dialog.ShowDialog(owner)
        End Using
    End Sub

    ''' <summary>
    ''' The children of the manifest's version element; none when the manifest is missing.
    ''' </summary>
    Private Shared Function GetPackageNames(manifestPath As String) As List(Of String)
        ' A missing manifest gives an empty list, so the checker is handed no package names.
        If Not File.Exists(manifestPath) Then Return New List(Of String)()
        ' Any descendant counts, matched by local name ignoring case and namespace, so a nested
        ' <Version> element is found too.
        Dim versionElement = UpdaterXmlLoader.Load(manifestPath).Descendants().FirstOrDefault(Function(e) e.Name.LocalName.Equals("version", StringComparison.OrdinalIgnoreCase))
        If versionElement Is Nothing Then Return New List(Of String)()
        ' Returns the children's element names rather than their text, so
        ' <version><core/><reports/></version> gives "core" and "reports", keeping any duplicates.
        Return versionElement.Elements().Select(Function(e) e.Name.LocalName).ToList()
    End Function
End Class
