''' <summary>
''' The stand-in server that the test command starts (stubs/update_server.py): its root folder
''' comes in PMS_STUB_ROOT, and http_proxy points every request of the tests and of the programs
''' they start at it.
''' </summary>
Friend Module StubServer
    Public Const Source As String = "http://telsavia.org/fl/dfile/download/PMSW/"

    Public Const Internet As String = "http://www.google.com/"
    Public ReadOnly Root As String = Environment.GetEnvironmentVariable("PMS_STUB_ROOT")

    ''' <summary>
    ''' The internet check answers from the start.
    ''' </summary>
    Sub New()
        Directory.CreateDirectory(Path.Combine(Root, "www.google.com"))
    End Sub

    ''' <summary>
    ''' Serves content at url (a host and path, as the program asks for them).
    ''' </summary>
    Public Sub Put(url As String, content As Byte())
        Dim target As String = LocalPath(url)
        Directory.CreateDirectory(Path.GetDirectoryName(target))
        File.WriteAllBytes(target, content)
    End Sub

    Public Sub PutManifest(url As String, ParamArray packages As String())
        Put(url, Text.Encoding.UTF8.GetBytes(Manifest(packages).ToString()))
    End Sub

    Public Sub PutPackage(url As String, entryName As String, entryText As String)
        Using stream As New MemoryStream()
            Using archive As New Compression.ZipArchive(stream, Compression.ZipArchiveMode.Create, True)
                Using writer As New StreamWriter(archive.CreateEntry(entryName).Open())
                    writer.Write(entryText)
                End Using
            End Using
            Put(url, stream.ToArray())
        End Using
    End Sub

    Public Sub Remove(url As String)
        Dim target As String = LocalPath(url)
        If File.Exists(target) Then File.Delete(target)
        If Directory.Exists(target) Then Directory.Delete(target, True)
    End Sub

    ''' <summary>
    ''' Each credential line as the web service hands it out: id|PMS|password|PMS|url.
    ''' </summary>
    Public Sub SetCredentials(ParamArray lines As String())
        File.WriteAllLines(Path.Combine(Root, "credentials.txt"), lines)
    End Sub

    Public Function TakeMails() As String()
        Dim folder As String = Path.Combine(Root, "mail")
        If Not Directory.Exists(folder) Then Return New String() {}
        Dim mails = Directory.GetFiles(folder).OrderBy(Function(f) f).Select(Function(f) File.ReadAllText(f)).ToArray()
        Directory.Delete(folder, True)
        Return mails
    End Function

    ''' <summary>
    ''' An updater.xml whose version element holds "Name.zip=1.0" pairs.
    ''' </summary>
    Public Function Manifest(ParamArray packages As String()) As XDocument
        Return New XDocument(New XElement("Updater", New XElement("version",
            packages.Select(Function(p) New XElement(p.Split("="c)(0), p.Split("="c)(1))))))
    End Function

    Private Function LocalPath(url As String) As String
        Dim parsed As New Uri(url)
        Return Path.Combine(Root, parsed.Host, parsed.AbsolutePath.TrimStart("/"c))
    End Function
End Module
