''' <summary>
''' A product install folder holding a copy of the built program, run as its users run it:
''' mono PmsUpdater.exe from that folder, under MONO_IOMAP=all, with the display and http_proxy of
''' the test command. The stand-in product Pmsw_Gst.exe only notes that it was started.
''' </summary>
Friend Class InstallFolder
    Implements IDisposable

    Private _started As Process
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "pmsinstall-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Folder)
        For Each name In {"PmsUpdater.exe", "PmsUpdater.exe.config", "Scripting.dll", "System.Resources.Extensions.dll", "System.Memory.dll", "System.Buffers.dll", "System.Numerics.Vectors.dll", "System.Runtime.CompilerServices.Unsafe.dll"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name), Path.Combine(Folder, name))
        Next
        Write("Pmsw_Gst.exe", "#!/bin/sh" & vbLf & "echo started >> ""$(dirname ""$0"")/product-started.txt""" & vbLf)
        Process.Start("chmod", "+x """ & FilePath("Pmsw_Gst.exe") & """").WaitForExit()
    End Sub

    Public Function FilePath(name As String) As String
        Return Path.Combine(Folder, name)
    End Function

    Public Sub Write(name As String, text As String)
        Directory.CreateDirectory(Path.GetDirectoryName(FilePath(name)))
        File.WriteAllText(FilePath(name), text)
    End Sub

    Public Function Read(name As String) As String
        Return File.ReadAllText(FilePath(name))
    End Function

    Public ReadOnly Property ProductStarted As Boolean
        Get
            Return File.Exists(FilePath("product-started.txt"))
        End Get
    End Property

    ''' <summary>
    ''' Starts the program and leaves it running, for a test that works its windows.
    ''' </summary>
    Public Function Start(arguments As String) As Process
        Dim info As New ProcessStartInfo("mono", "PmsUpdater.exe " & arguments) With {.WorkingDirectory = Folder, .UseShellExecute = False}
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        _started = Process.Start(info)
        Return _started
    End Function

    ''' <summary>
    ''' Runs the program to its end and returns what it wrote to standard output; input, when
    ''' given, is typed at its prompts.
    ''' </summary>
    Public Function Run(arguments As String, Optional input As String = Nothing) As String
        Dim start As New ProcessStartInfo("mono", "PmsUpdater.exe " & arguments) With {
            .WorkingDirectory = Folder,
            .UseShellExecute = False,
            .RedirectStandardOutput = True,
            .RedirectStandardInput = True
        }
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using program As Process = Process.Start(start)
            If input IsNot Nothing Then program.StandardInput.Write(input)
            program.StandardInput.Close()
            Dim output = program.StandardOutput.ReadToEndAsync()
            If Not program.WaitForExit(120000) Then
                program.Kill()
                Throw New TimeoutException("PmsUpdater did not end: " & output.Result)
            End If
            Return output.Result
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If _started IsNot Nothing AndAlso Not _started.HasExited Then _started.Kill()
        Try : Directory.Delete(Folder, True) : Catch : End Try
    End Sub
End Class
