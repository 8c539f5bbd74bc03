' Runs a console-driven command mode. It detects the mode from the parsed options, attaches to or
' creates a console, and prompts for the install folder, server override and auto-install choice
' where the command line left them unset. PrepareInteractiveOptions reads and rewrites the shared
' MainModule.CliOptions, so parsing must already have happened. Without a usable console, reads
' fail or return Nothing and each prompt falls back to its default. Console errors are swallowed
' throughout.
Imports System.Runtime.InteropServices

Friend Module CommandModeConsole
    ''' <summary>
    ''' -1 tells AttachConsole to use the console of the process that launched this one.
    ''' </summary>
    Private Const ATTACH_PARENT_PROCESS As Integer = -1

    <DllImport("kernel32.dll", EntryPoint:="AttachConsole", SetLastError:=True)>
    Private Function AttachConsole(dwProcessId As Integer) As Boolean
    End Function

    <DllImport("kernel32.dll", EntryPoint:="AllocConsole", SetLastError:=True)>
    Private Function AllocConsole() As Boolean
    End Function

    Friend Function IsCommandMode(options As CommandLineOptions) As Boolean
        Return String.Equals(If(options.ModeValue, String.Empty).Trim(), "cmd", StringComparison.OrdinalIgnoreCase)
    End Function

    Friend Sub EnsureConsoleAttached()
        Try
            ' Attaching first sends output to the launching terminal. A new console window is
            ' allocated only when there is no parent console to join.
            If Not AttachConsole(ATTACH_PARENT_PROCESS) Then
                AllocConsole()
            End If
        Catch
        End Try
    End Sub

    Friend Sub PrepareInteractiveOptions(currentPath As String)
        ' The folder is always settled, by prompting if needed, before the other two questions.
        MainModule.CliOptions.InstallPathOverride = ResolveInstallPath(currentPath, MainModule.CliOptions.InstallPathOverride)

        If String.IsNullOrWhiteSpace(MainModule.CliOptions.ServerOverrideValue) Then
            ' A blank answer stays empty, which leaves the server at its default.
            Dim serverInput As String = Prompt("Server override [Enter=default, server1, server2, server3, password, or URL]", String.Empty)
            MainModule.CliOptions.ServerOverrideValue = serverInput
        End If

        If Not MainModule.CliOptions.AutoInstall Then
            Dim autoInput As String = Prompt("Auto install update if available? [Y/n]", "Y")
            ' "y", "yes" or a bare Enter turn auto-install on. Any other answer, such as "n",
            ' leaves it False.
            If autoInput.StartsWith("y", StringComparison.OrdinalIgnoreCase) OrElse String.IsNullOrWhiteSpace(autoInput) Then
                MainModule.CliOptions.AutoInstall = True
            End If
        End If
    End Sub

    Friend Sub WriteLine(message As String)
        Try
            Console.WriteLine(message)
        Catch
        End Try
    End Sub

    Friend Function ResolveInstallPath(currentPath As String, explicitPath As String) As String
        If Not String.IsNullOrWhiteSpace(explicitPath) Then
            Return explicitPath.Trim()
        End If

        Dim defaultPath As String = currentPath
        If String.IsNullOrWhiteSpace(defaultPath) Then
            defaultPath = IO.Directory.GetCurrentDirectory()
        End If

        Return Prompt("Install folder", defaultPath)
    End Function

    Private Function Prompt(label As String, defaultValue As String) As String
        ' The default is shown in brackets only when it is not blank, for example "Install folder
        ' [C:\app]: ".
        Dim defaultText As String = If(String.IsNullOrWhiteSpace(defaultValue), label & ": ", label & " [" & defaultValue & "]: ")
        WriteLine(defaultText)

        Try
            Dim value As String = Console.ReadLine()
            ' ReadLine returns Nothing at end of input, so a closed or missing console also takes
            ' the default.
            If String.IsNullOrWhiteSpace(value) Then
                Return If(defaultValue, String.Empty).Trim()
            End If

            Return value.Trim()
        Catch
            Return If(defaultValue, String.Empty).Trim()
        End Try
    End Function
End Module
