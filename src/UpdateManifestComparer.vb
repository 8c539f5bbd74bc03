' Decides which zip packages in a server updater manifest need updating. It compares each entry's
' version with a local manifest and, when an install path is given, with the files actually
' present. CompareFiles loads the server manifest first, then regenerates the local manifest from
' installed file versions if it is missing or unparsable. It then reads local versions and
' serverMissing markers and sorts every server entry into ChangedFiles or SkippedFiles. All
' helpers append to one shared UpdateManifestCompareResult, and versions compare numerically
' segment by segment.
Imports System.IO

''' <summary>
''' One package that needs updating; LocalVersion is empty when the local manifest had no usable
''' version, and Reason holds one of the fixed texts set in CompareFiles.
''' </summary>
Public Class UpdateFileChange
    Public Property FileName As String
    Public Property ServerVersion As String
    Public Property LocalVersion As String
    Public Property Reason As String
End Class

Public Class UpdateManifestCompareResult
    Public Property TotalServerPackages As Integer
    Public Property ChangedFiles As New List(Of UpdateFileChange)()
    Public Property SkippedFiles As New List(Of String)()
    Public Property Warnings As New List(Of String)()
    ''' <summary>
    ''' Cleared only when the server file is missing or an exception escapes the comparison; entries
    ''' classified before an exception stay in the lists.
    ''' </summary>
    Public Property IsValid As Boolean = True
    Public Property ErrorMessage As String
End Class

Public Class UpdateManifestComparer
    Public Shared Function CompareFiles(serverXmlPath As String, localXmlPath As String) As UpdateManifestCompareResult
        ' An empty install path turns off both local manifest regeneration and the installed-file
        ' existence check.
        Return CompareFiles(serverXmlPath, localXmlPath, "")
    End Function

    Public Shared Function CompareFiles(serverXmlPath As String, localXmlPath As String, installPath As String) As UpdateManifestCompareResult
        Dim result As New UpdateManifestCompareResult()
        Try
            If String.IsNullOrWhiteSpace(serverXmlPath) OrElse Not File.Exists(serverXmlPath) Then
                result.IsValid = False
                result.ErrorMessage = "Server updater.xml not found."
                Return result
            End If

            ' Loaded first because EnsureLocalManifest builds a replacement local file from the
            ' server's package list; a read or parse failure here lands in the catch below and
            ' invalidates the whole result.
            Dim serverManifest = LoadManifest(serverXmlPath, result)
            ' Names the local manifest flags with serverMissing="true"; those skip the
            ' installed-file check further down, and the set stays empty when no local file is
            ' read.
            Dim declaredServerMissingPackages As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Dim effectiveLocalXmlPath = EnsureLocalManifest(serverManifest, localXmlPath, installPath, result)

            Dim localManifest As Dictionary(Of String, String)
            ' EnsureLocalManifest hands back the given path, so this is reached when no path was
            ' given or no file could be generated; each zip entry with a server version then falls
            ' into the "Missing in local" case.
            If String.IsNullOrWhiteSpace(effectiveLocalXmlPath) OrElse Not File.Exists(effectiveLocalXmlPath) Then
                localManifest = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                result.Warnings.Add("Local updater.xml not found. All server packages are treated as changed.")
            Else
                ' A local file that exists but does not parse, left in place because there was no
                ' install path, throws here and makes the whole comparison invalid.
                localManifest = LoadManifest(effectiveLocalXmlPath, result)
                declaredServerMissingPackages = LoadServerMissingPackageMarkers(effectiveLocalXmlPath)
            End If

            result.TotalServerPackages = serverManifest.Count

            ' The first check that applies decides each entry: not a zip, empty server version,
            ' absent locally, empty local version, server newer, then the installed-file check.
            For Each pair In serverManifest
                Dim fileName = pair.Key
                Dim serverVersion = NormalizeVersionText(pair.Value)
                Dim localVersion As String = Nothing

                If Not fileName.EndsWith(".zip", StringComparison.OrdinalIgnoreCase) Then
                    result.SkippedFiles.Add(fileName)
                    result.Warnings.Add("Skipped non-zip manifest entry: " & fileName)
                    Continue For
                End If

                If String.IsNullOrWhiteSpace(serverVersion) Then
                    AddChanged(result, fileName, serverVersion, "", "Server version is empty.")
                    Continue For
                End If

                If Not localManifest.TryGetValue(fileName, localVersion) Then
                    AddChanged(result, fileName, serverVersion, "", "Missing in local updater.xml.")
                    Continue For
                End If

                localVersion = NormalizeVersionText(localVersion)
                If String.IsNullOrWhiteSpace(localVersion) Then
                    AddChanged(result, fileName, serverVersion, localVersion, "Local version is empty.")
                    Continue For
                End If

                Dim compareResult = CompareVersions(localVersion, serverVersion)
                If compareResult > 0 Then
                    AddChanged(result, fileName, serverVersion, localVersion, "Server version is newer.")
                ElseIf Not String.IsNullOrWhiteSpace(installPath) AndAlso Not declaredServerMissingPackages.Contains(fileName) Then
                    If Not LocalPackageExists(fileName, installPath) Then
                        AddChanged(result, fileName, serverVersion, localVersion, "Local installed file is missing.")
                    Else
                        result.SkippedFiles.Add(fileName)
                        ' A lower server version is never applied; it only adds a warning.
                        If compareResult < 0 Then
                            result.Warnings.Add("Server version is lower than local for " & fileName & ". Local=" & localVersion & ", Server=" & serverVersion)
                        End If
                    End If
                Else
                    result.SkippedFiles.Add(fileName)
                    If compareResult < 0 Then
                        result.Warnings.Add("Server version is lower than local for " & fileName & ". Local=" & localVersion & ", Server=" & serverVersion)
                    End If
                End If
            Next
        Catch ex As Exception
            ' The message of whatever was thrown becomes the error text, and the loop stops at the
            ' failing entry.
            result.IsValid = False
            result.ErrorMessage = ex.Message
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Returns 1 when serverVersion is higher, -1 when lower and 0 when equal, after padding the
    ''' shorter list with zeros so 1.2 equals 1.2.0.0. Segments compare as numbers, so 1.10 is
    ''' higher than 1.9.
    ''' </summary>
    Public Shared Function CompareVersions(localVersion As String, serverVersion As String) As Integer
        Dim localParts = ParseVersionParts(localVersion)
        Dim serverParts = ParseVersionParts(serverVersion)
        Dim maxParts = Math.Max(localParts.Count, serverParts.Count)
        While localParts.Count < maxParts
            localParts.Add(0)
        End While
        While serverParts.Count < maxParts
            serverParts.Add(0)
        End While

        Dim i As Integer
        For i = 0 To maxParts - 1
            If serverParts(i) > localParts(i) Then Return 1
            If serverParts(i) < localParts(i) Then Return -1
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Maps element names to versions using the children of the first element named version at any
    ''' depth, ignoring case; without one it takes every element that has no child elements and adds
    ''' a warning.
    ''' </summary>
    Private Shared Function LoadManifest(
                                            xmlPath As String,
                                            result As UpdateManifestCompareResult) As Dictionary(Of String, String)
        Dim doc = UpdaterXmlLoader.Load(xmlPath)
        Dim versionElement = doc.Descendants().FirstOrDefault(Function(e) e.Name.LocalName.Equals("version", StringComparison.OrdinalIgnoreCase))
        Dim fileElements As IEnumerable(Of XElement)

        If versionElement Is Nothing Then
            fileElements = doc.Descendants().Where(Function(e) Not e.HasElements)
            result.Warnings.Add("version node not found in " & Path.GetFileName(xmlPath) & ". Parsed leaf nodes.")
        Else
            fileElements = versionElement.Elements()
        End If

        Dim manifest As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each fileElement In fileElements
            Dim fileName = fileElement.Name.LocalName.Trim()
            If String.IsNullOrWhiteSpace(fileName) Then Continue For

            Dim version = NormalizeVersionText(fileElement.Value)
            ' Duplicates keep the higher version: with 1.0 stored, a later 1.5 replaces it because
            ' CompareVersions(1.0, 1.5) is 1, while a later 0.9 does not.
            If manifest.ContainsKey(fileName) Then
                Dim existingVersion = manifest(fileName)
                If CompareVersions(existingVersion, version) > 0 Then
                    manifest(fileName) = version
                End If
                result.Warnings.Add("Duplicate manifest entry found: " & fileName & ". Highest version is used.")
            Else
                manifest.Add(fileName, version)
            End If
        Next

        Return manifest
    End Function

    ''' <summary>
    ''' Reads the same element set as LoadManifest; any load or parse failure is swallowed and
    ''' yields an empty set, so markers can never stop a comparison.
    ''' </summary>
    Private Shared Function LoadServerMissingPackageMarkers(xmlPath As String) As HashSet(Of String)
        Dim markers As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        Try
            Dim doc = UpdaterXmlLoader.Load(xmlPath)
            Dim versionElement = doc.Descendants().FirstOrDefault(Function(e) e.Name.LocalName.Equals("version", StringComparison.OrdinalIgnoreCase))
            Dim fileElements As IEnumerable(Of XElement)

            If versionElement Is Nothing Then
                fileElements = doc.Descendants().Where(Function(e) Not e.HasElements)
            Else
                fileElements = versionElement.Elements()
            End If

            For Each fileElement In fileElements
                Dim missingAttr = fileElement.Attribute("serverMissing")
                If missingAttr IsNot Nothing AndAlso String.Equals(missingAttr.Value, "true", StringComparison.OrdinalIgnoreCase) Then
                    markers.Add(fileElement.Name.LocalName.Trim())
                End If
            Next
        Catch
        End Try

        Return markers
    End Function

    ''' <summary>
    ''' Always returns localXmlPath unchanged; its effect is writing a fresh local manifest when the
    ''' file is absent or fails to parse and an install path is available.
    ''' </summary>
    Private Shared Function EnsureLocalManifest(
                                                   serverManifest As Dictionary(Of String, String),
                                                   localXmlPath As String,
                                                   installPath As String,
                                                   result As UpdateManifestCompareResult) As String
        If String.IsNullOrWhiteSpace(localXmlPath) Then
            Return localXmlPath
        End If

        If File.Exists(localXmlPath) Then
            Try
                UpdaterXmlLoader.Load(localXmlPath)
                Return localXmlPath
            Catch ex As Exception
                result.Warnings.Add("Local updater.xml is invalid and will be regenerated. " & ex.Message)
            End Try
        End If

        ' Without an install path there is nothing to read versions from, so a missing or invalid
        ' file is left as it is.
        If String.IsNullOrWhiteSpace(installPath) Then
            Return localXmlPath
        End If

        Try
            ' Lists only the server's zip entries, each with its installed FileVersion or 0.0.0.0.
            ' A package name that is not a valid XML element name makes XElement throw, and
            ' generation ends in the warning below.
            Dim generatedVersion As New XElement("version")
            For Each pair In serverManifest
                Dim fileName = pair.Key
                If Not fileName.EndsWith(".zip", StringComparison.OrdinalIgnoreCase) Then Continue For

                Dim installedVersion = GetInstalledPackageVersion(fileName, installPath)
                If String.IsNullOrWhiteSpace(installedVersion) Then
                    installedVersion = "0.0.0.0"
                End If

                generatedVersion.Add(New XElement(fileName, installedVersion))
            Next

            Dim generatedDoc As New XDocument(New XElement("Updater", generatedVersion))
            Dim localDir = Path.GetDirectoryName(localXmlPath)
            If Not String.IsNullOrWhiteSpace(localDir) AndAlso Not Directory.Exists(localDir) Then
                Directory.CreateDirectory(localDir)
            End If
            ' Overwrites an invalid file in place; the directory is created beforehand so the save
            ' has somewhere to go.
            generatedDoc.Save(localXmlPath)
            result.Warnings.Add("Local updater.xml was missing or invalid and has been generated from installed files.")
        Catch ex As Exception
            result.Warnings.Add("Could not generate local updater.xml. " & ex.Message)
        End Try

        Return localXmlPath
    End Function

    ''' <summary>
    ''' Counts a package as installed if the folder holds a subfolder named after the zip without
    ''' its extension, a candidate file, or any other top-level file with that base name not ending
    ''' in .zip, .old or .bak. For Reports.zip, Reports.txt counts but Reports.bak alone does not.
    ''' </summary>
    Private Shared Function LocalPackageExists(packageName As String, installPath As String) As Boolean
        If String.IsNullOrWhiteSpace(installPath) OrElse Not Directory.Exists(installPath) Then
            Return False
        End If

        Dim baseName = Path.GetFileNameWithoutExtension(packageName)
        If String.IsNullOrWhiteSpace(baseName) Then Return False

        If Directory.Exists(Path.Combine(installPath, baseName)) Then
            Return True
        End If

        For Each fileNameCandidate In GetCandidateLocalFileNames(baseName)
            If File.Exists(Path.Combine(installPath, fileNameCandidate)) Then
                Return True
            End If
        Next

        Try
            Dim patternFiles = Directory.GetFiles(installPath, baseName & ".*", SearchOption.TopDirectoryOnly)
            Return patternFiles.Any(Function(filePath)
                                        Return Not Path.GetExtension(filePath).Equals(".zip", StringComparison.OrdinalIgnoreCase) AndAlso
                                               Not Path.GetExtension(filePath).Equals(".old", StringComparison.OrdinalIgnoreCase) AndAlso
                                               Not Path.GetExtension(filePath).Equals(".bak", StringComparison.OrdinalIgnoreCase)
                                    End Function)
        Catch
            ' An unreadable folder counts as not installed, so CompareFiles schedules the package
            ' again.
            Return False
        End Try
    End Function

    Private Shared Function GetInstalledPackageVersion(packageName As String, installPath As String) As String
        Dim baseName = Path.GetFileNameWithoutExtension(packageName)
        If String.IsNullOrWhiteSpace(baseName) Then Return ""

        For Each fileNameCandidate In GetCandidateLocalFileNames(baseName)
            Dim candidatePath = Path.Combine(installPath, fileNameCandidate)
            If File.Exists(candidatePath) Then
                Try
                    Dim fileVersion = FileVersionInfo.GetVersionInfo(candidatePath).FileVersion
                    If Not String.IsNullOrWhiteSpace(fileVersion) Then
                        Return fileVersion
                    End If
                Catch
                End Try
                Return "0.0.0.0"
            End If
        Next

        Try
            Dim firstFile = Directory.GetFiles(installPath, baseName & ".*", SearchOption.TopDirectoryOnly).
                                       FirstOrDefault(Function(filePath)
                                                          Return Not Path.GetExtension(filePath).Equals(".zip", StringComparison.OrdinalIgnoreCase) AndAlso
                                                                Not Path.GetExtension(filePath).Equals(".old", StringComparison.OrdinalIgnoreCase) AndAlso
                                                                Not Path.GetExtension(filePath).Equals(".bak", StringComparison.OrdinalIgnoreCase)
                                                      End Function)

            If Not String.IsNullOrWhiteSpace(firstFile) Then
                Dim fileVersion = FileVersionInfo.GetVersionInfo(firstFile).FileVersion
                Return If(String.IsNullOrWhiteSpace(fileVersion), "0.0.0.0", fileVersion)
            End If
        Catch
        End Try

        Return "0.0.0.0"
    End Function

    ''' <summary>
    ''' Unlike GetInstalledPackageVersion, it keeps trying candidates when an existing file has no
    ''' FileVersion, and it returns an empty string rather than 0.0.0.0.
    ''' </summary>
    Private Shared Function GetInstalledPackageFileVersion(packageName As String, installPath As String) As String
        Dim baseName = Path.GetFileNameWithoutExtension(packageName)
        If String.IsNullOrWhiteSpace(baseName) OrElse String.IsNullOrWhiteSpace(installPath) Then
            Return ""
        End If

        For Each fileNameCandidate In GetCandidateLocalFileNames(baseName)
            Dim candidatePath = Path.Combine(installPath, fileNameCandidate)
            If File.Exists(candidatePath) Then
                Try
                    Dim fileVersion = FileVersionInfo.GetVersionInfo(candidatePath).FileVersion
                    If Not String.IsNullOrWhiteSpace(fileVersion) Then
                        Return fileVersion
                    End If
                Catch
                End Try
            End If
        Next

        Try
            Dim firstFile = Directory.GetFiles(installPath, baseName & ".*", SearchOption.TopDirectoryOnly).
                                       FirstOrDefault(Function(filePath)
                                                          Return Not Path.GetExtension(filePath).Equals(".zip", StringComparison.OrdinalIgnoreCase) AndAlso
                                                                Not Path.GetExtension(filePath).Equals(".old", StringComparison.OrdinalIgnoreCase) AndAlso
                                                                Not Path.GetExtension(filePath).Equals(".bak", StringComparison.OrdinalIgnoreCase)
                                                      End Function)

            If Not String.IsNullOrWhiteSpace(firstFile) Then
                Dim fileVersion = FileVersionInfo.GetVersionInfo(firstFile).FileVersion
                If Not String.IsNullOrWhiteSpace(fileVersion) Then
                    Return fileVersion
                End If
            End If
        Catch
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Probed in this order, so with both Setup.exe and Setup.dll present the .exe is used.
    ''' </summary>
    Private Shared Function GetCandidateLocalFileNames(baseName As String) As IEnumerable(Of String)
        Return New String() {
            baseName & ".exe",
            baseName & ".dll",
            baseName & ".json",
            baseName & ".accdb",
            baseName & ".mdb",
            baseName & ".rpt",
            baseName & ".xlsx",
            baseName & ".xlsm",
            baseName & ".xls",
            baseName & ".pdf",
            baseName & ".chm",
            baseName & ".config",
            baseName & ".xml"
        }
    End Function

    Private Shared Sub AddChanged(
                                     result As UpdateManifestCompareResult,
                                     fileName As String,
                                     serverVersion As String,
                                     localVersion As String,
                                     reason As String)
        result.ChangedFiles.Add(New UpdateFileChange() With {
            .FileName = fileName,
            .ServerVersion = serverVersion,
            .LocalVersion = localVersion,
            .Reason = reason
        })
    End Sub

    ''' <summary>
    ''' Null becomes an empty string so callers never store or compare Nothing; only surrounding
    ''' whitespace is removed.
    ''' </summary>
    Private Shared Function NormalizeVersionText(version As String) As String
        If version Is Nothing Then Return ""
        Return version.Trim()
    End Function

    ''' <summary>
    ''' Always returns at least one part; a segment that fails Long.TryParse, like "beta" or the
    ''' empty piece in "1..2", becomes 0, so "1.beta.3" gives 1, 0, 3.
    ''' </summary>
    Private Shared Function ParseVersionParts(version As String) As List(Of Long)
        Dim parts As New List(Of Long)()
        If String.IsNullOrWhiteSpace(version) Then
            parts.Add(0)
            Return parts
        End If

        For Each segment In version.Trim().Split("."c)
            Dim number As Long = 0
            Long.TryParse(segment, number)
            parts.Add(number)
        Next

        If parts.Count = 0 Then
            parts.Add(0)
        End If
        Return parts
    End Function

End Class
