' Captures exceptions and diagnostic messages into text logs beside the executable, switched on by
' marker files. InitGlobalErrorHandler attaches three handlers only when ErrorLogA.txt or
' ErrorLogM.txt exists. The thread and unhandled handlers rewrap their exception in
' FirstChanceExceptionEventArgs, so every path ends in LogException, which appends a JSON-style
' block to ErrorLog.txt. LogMessage writes plain lines and a block when ErrorLogA.txt exists, and
' shows a popup when ErrorLogM.txt exists. The Build functions return pipe-separated lines, and
' the two-argument LogMessage takes its function name from the text before the first pipe.
Imports System.IO
Imports System.Runtime.ExceptionServices
Imports System.Threading
Imports System.Windows.Forms

Module GlobalErrorHandler
    ''' <summary>
    ''' Set while LogException writes ErrorLog.txt, so a failed write, which raises a first-chance
    ''' exception of its own, is not logged again and again.
    ''' </summary>
    <ThreadStatic> Private _writingErrorLog As Boolean

    ''' <summary>
    ''' The marker files are checked once, when this runs, so a file created later has no effect
    ''' until it is called again. Calling it twice attaches each handler twice, and every exception
    ''' is then logged twice.
    ''' </summary>
    Public Sub InitGlobalErrorHandler()
        Dim basePath As String = AppDomain.CurrentDomain.BaseDirectory

        ' Check if any log file exists instead of fixed path
        Dim errorLogA As Boolean = File.Exists(Path.Combine(basePath, "ErrorLogA.txt"))
        Dim errorLogM As Boolean = File.Exists(Path.Combine(basePath, "ErrorLogM.txt"))

        If errorLogA OrElse errorLogM Then
            ' FirstChanceException is raised for every thrown exception, including ones later
            ' caught and handled. With a marker present, the log therefore records each throw in
            ' the process, not only failures.
            AddHandler AppDomain.CurrentDomain.FirstChanceException, AddressOf LogException
            AddHandler Application.ThreadException, AddressOf OnThreadException
            AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf OnUnhandledException
        End If
    End Sub


    Public Sub OnThreadException(sender As Object, e As ThreadExceptionEventArgs)
        ' An exception that reaches this handler was normally logged already by the first-chance
        ' handler when it was thrown, so it usually appears twice in ErrorLog.txt.
        LogException(sender, New FirstChanceExceptionEventArgs(e.Exception))
    End Sub

    Public Sub OnUnhandledException(sender As Object, e As UnhandledExceptionEventArgs)
        If TypeOf e.ExceptionObject Is Exception Then
            LogException(sender, New FirstChanceExceptionEventArgs(CType(e.ExceptionObject, Exception)))
        End If
    End Sub

    ''' <summary>
    ''' The stack recorded is the one running this method, captured by a new StackTrace, not the
    ''' exception's own trace. e.Exception.StackTrace is used only when the frames yield no text.
    ''' </summary>
    Public Sub LogException(sender As Object, e As FirstChanceExceptionEventArgs)
        ' The flag is ThreadStatic, so it blocks only re-entry from this thread's own failed
        ' write; other threads keep logging meanwhile.
        If _writingErrorLog Then Return
        Dim basePath As String = AppDomain.CurrentDomain.BaseDirectory

        Dim errorFilePath As String = Path.Combine(basePath, "ErrorLog.txt")

        Dim timestamp As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
        Dim exceptionMessage As String = e.Exception.Message
        Dim source As String = If(e.Exception.Source, "Unknown Source")
        Dim targetSite As String = If(e.Exception.TargetSite?.ToString(), "Unknown Method")

        ' Extract the current call stack
        Dim stackText As String = ""
        Try
            ' True asks for file and line data. Without debug symbols, GetFileName returns Nothing
            ' and the numbers are 0, so a frame renders as, for example, "App.Form1.Button1_Click
            ' (in UnknownFile:0:0)".
            Dim trace = New StackTrace(True)
            Dim frames = trace.GetFrames()

            If frames IsNot Nothing Then
                For Each frame As StackFrame In frames
                    If frame IsNot Nothing Then
                        Dim method = frame.GetMethod()
                        Dim methodName As String = If(method?.Name, "UnknownMethod")
                        Dim className As String = If(method?.DeclaringType?.FullName, "UnknownType")
                        Dim fileName As String = If(frame.GetFileName(), "UnknownFile")
                        Dim lineNumber As Integer = frame.GetFileLineNumber()
                        Dim columnNumber As Integer = frame.GetFileColumnNumber()

                        stackText &= String.Format("{0}.{1} (in {2}:{3}:{4}){5}", className, methodName, fileName, lineNumber, columnNumber, vbCrLf)
                    End If
                Next
            End If

            ' If the stack trace is empty, use e.Exception.StackTrace as a fallback
            If String.IsNullOrWhiteSpace(stackText) Then
                stackText = If(e.Exception.StackTrace, "No Stack Trace Available")
            End If
        Catch ex As Exception
            stackText = "Stack trace extraction failed: " & ex.Message
        End Try

        ' If extraction fails or returns empty, fall back to original exception stack trace
        If String.IsNullOrWhiteSpace(stackText) Then
            stackText = If(e.Exception.StackTrace, "No Stack Trace Available")
        End If

        ' Prepare log content in JSON format
        Dim logEntry As String = "{" & vbCrLf &
                            """timestamp"":""" & timestamp & """," & vbCrLf &
                            """message"":""" & exceptionMessage.Replace("""", "'") & """," & vbCrLf &
                            """source"":""" & source & """," & vbCrLf &
                            """target"":""" & targetSite & """," & vbCrLf &
                            """stackTrace"":""" & stackText.Replace("""", "'").Replace(vbCrLf, " \ " & vbCrLf) & """" & vbCrLf &
                            "}" & vbCrLf

        ' Only double quotes are changed, to apostrophes, and stack line breaks gain " \ " before
        ' them. Backslashes and the source and target text pass through as they are, so each entry
        ' is JSON-style text rather than escaped JSON. ErrorLogM.txt is looked up under
        ' Application.StartupPath, while the log uses the AppDomain base directory. The box is
        ' modal, so the file write waits until it is closed.
        If File.Exists(Path.Combine(Application.StartupPath, "ErrorLogM.txt")) Then

            If exceptionMessage <> "Unknown error." AndAlso exceptionMessage <> "Only TrueType fonts are supported. This is not a TrueType font." Then
                Try
                    MessageBox.Show(logEntry, "Application Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Catch
                    ' Log fallback silently
                End Try
            End If

        End If

        Try
            ' The flag is set just before the write and cleared in Finally, so a failed append
            ' cannot leave it set and silence all later logging on this thread.
            _writingErrorLog = True
            File.AppendAllText(errorFilePath, logEntry)
        Catch
            ' Handle logging in case of error
        Finally
            _writingErrorLog = False
        End Try

    End Sub


    ' Logs exception messages to OPERATION folder, ErrorLogMessage.txt, and ErrorLog.txt
    Public Sub LogMessage(exceptionMessage As String, basePath As String)
        ' Example: "Copy | Path=x | Exists=False" is logged with function "Copy" and form
        ' "PmsUpdater"; a blank basePath falls back to the startup folder.
        LogMessage(exceptionMessage, GetLogMessageFunctionName(exceptionMessage), "PmsUpdater", basePath)
    End Sub

    Public Sub LogMessage(exceptionMessage As String, functionName As String, formName As String, Optional overrideBasePath As String = "")
        Dim basePath As String = If(String.IsNullOrWhiteSpace(overrideBasePath), Application.StartupPath, overrideBasePath)
        Dim logFolderPath As String = Path.Combine(basePath, "OPERATION")

        Dim pmswnetPath As String = Path.Combine(logFolderPath, "PMSWNET.txt")
        Dim errorLogPath As String = Path.Combine(basePath, "ErrorLog.txt")
        Dim errorLogMessagePath As String = Path.Combine(basePath, "ErrorLogMessage.txt")
        Dim errorLogApath As String = Path.Combine(basePath, "ErrorLogA.txt")
        Dim errorLogMpath As String = Path.Combine(basePath, "ErrorLogM.txt")

        ' Check for ErrorLogA.txt existence to enable the PMSWNET log
        Dim errorLogAExists As Boolean = File.Exists(errorLogApath)

        ' Ensure OPERATION folder exists
        If Not Directory.Exists(logFolderPath) Then
            ' The folder is created on every call, even when ErrorLogA.txt is absent and nothing
            ' is written. This step sits outside any Try, so a creation failure reaches the
            ' caller.
            Directory.CreateDirectory(logFolderPath)
        End If

        ' One timestamp feeds both the plain line and the JSON block, so the two entries match,
        ' for example "<timestamp>: PmsUpdater : Copy : text".
        Dim timestamp As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")

        ' PMSWNET.txt (human-readable log format)
        Dim wnetLogMessage As String = $"{timestamp}: {formName} : {functionName} : {exceptionMessage}"

        ' JSON log message (full)
        Dim jsonLogMessage As String =
        "{" & vbCrLf &
        "  ""level"": ""INFO""," & vbCrLf &
        $"  ""timestamp"": ""{timestamp}""," & vbCrLf &
        $"  ""form"": ""{formName}""," & vbCrLf &
        $"  ""function"": ""{functionName}""," & vbCrLf &
        $"  ""message"": ""{exceptionMessage.Replace("""", "'")}""" & vbCrLf &
        "}" & vbCrLf

        ' Write to PMSWNET.txt only if ErrorLogA.txt exists
        If errorLogAExists Then
            ' The writes run in order: PMSWNET.txt, which is held exclusively by FileShare.None,
            ' then ErrorLogMessage.txt, then ErrorLog.txt. If one throws, the later ones are
            ' skipped and a single error line goes to PMSWNET.txt instead; a failure of that line
            ' is ignored.
            Try
                Using fs As New System.IO.FileStream(pmswnetPath, FileMode.Append, FileAccess.Write, FileShare.None)
                    Using sw As New StreamWriter(fs)
                        sw.WriteLine(wnetLogMessage)
                    End Using
                End Using

                ' Write to ErrorLogMessage.txt
                File.AppendAllText(errorLogMessagePath, wnetLogMessage & Environment.NewLine)

                ' Write to ErrorLog.txt
                File.AppendAllText(errorLogPath, jsonLogMessage)
            Catch ex As Exception
                Try
                    File.AppendAllText(pmswnetPath, $"[ERROR WHILE LOGGING PMSWNET] {DateTime.Now}: {ex.Message}: {functionName}: {formName}: {exceptionMessage}" & Environment.NewLine)
                Catch

                End Try
            End Try
        End If

        ' Show the log notification if ErrorLogM.txt exists
        If File.Exists(errorLogMpath) Then
            Try
                MessageBox.Show(wnetLogMessage, "Log Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch
                ' Alert shouldnt block logging.
            End Try
        End If
    End Sub

    ''' <summary>
    ''' context serves as both the function name and the message prefix. For example, an IOException
    ''' "Disk full" under "Copy" logs "Copy | Exception=System.IO.IOException | Message=Disk full".
    ''' </summary>
    Public Sub LogMessageException(context As String, ex As Exception, Optional basePath As String = "")
        If ex Is Nothing Then
            LogMessage(context & " | Exception=<null>", context, "PmsUpdater", basePath)
            Return
        End If

        LogMessage(context & " | Exception=" & ex.GetType().FullName & " | Message=" & ex.Message, context, "PmsUpdater", basePath)
    End Sub

    ''' <summary>
    ''' Any failure is folded into the returned text rather than thrown. A file with no version
    ''' resource gives an empty FileVersion, and an unreadable file gives an empty SHA256, while the
    ''' rest of the line is kept.
    ''' </summary>
    Public Function BuildFileDiagnosticMessage(label As String, filePath As String) As String
        Try
            If String.IsNullOrWhiteSpace(filePath) Then Return label & " | Path=<empty>"
            If Not File.Exists(filePath) Then Return label & " | Path=" & filePath & " | Exists=False"

            Dim info As New FileInfo(filePath)
            Dim fileVersion As String = ""
            Try
                fileVersion = FileVersionInfo.GetVersionInfo(filePath).FileVersion
            Catch
            End Try

            Return label & " | Path=" & filePath &
                   " | Exists=True" &
                   " | Length=" & info.Length.ToString() &
                   " | LastWrite=" & info.LastWriteTime.ToString("yyyy-MM-dd HH:mm:ss") &
                   " | FileVersion=" & fileVersion &
                   " | SHA256=" & GetUpdaterFileSha256(filePath)
        Catch ex As Exception
            Return label & " | BuildFileDiagnosticMessage failed | Exception=" & ex.GetType().FullName & " | Message=" & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Takes the first element anywhere whose local name is "version", in any case, then its first
    ''' direct child named packageName, also in any case. For
    ''' &lt;version&gt;&lt;Core&gt;text&lt;/Core&gt;&lt;/version&gt; and "core", the line ends
    ''' "Version=text". A missing element or child gives "&lt;missing&gt;".
    ''' </summary>
    Public Function BuildManifestPackageMessage(label As String, xmlPath As String, packageName As String) As String
        Try
            If Not File.Exists(xmlPath) Then
                Return label & " | Manifest=" & xmlPath & " | Exists=False"
            End If

            Dim doc = UpdaterXmlLoader.Load(xmlPath)
            Dim packages = doc.Descendants() _
                .FirstOrDefault(Function(e) e.Name.LocalName.Equals("version", StringComparison.OrdinalIgnoreCase))
            Dim packageNode = packages?.Elements() _
                .FirstOrDefault(Function(e) e.Name.LocalName.Equals(packageName, StringComparison.OrdinalIgnoreCase))
            Dim packageVersion As String = If(packageNode Is Nothing, "<missing>", packageNode.Value)

            Return label & " | Manifest=" & xmlPath &
                   " | Package=" & packageName &
                   " | Version=" & packageVersion
        Catch ex As Exception
            Return label & " | BuildManifestPackageMessage failed | Exception=" & ex.GetType().FullName & " | Message=" & ex.Message
        End Try
    End Function

    Private Function GetUpdaterFileSha256(filePath As String) As String
        Try
            Using stream As FileStream = File.OpenRead(filePath)
                Using sha256 = System.Security.Cryptography.SHA256.Create()
                    Return BitConverter.ToString(sha256.ComputeHash(stream)).Replace("-", "")
                End Using
            End Using
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Keeps the text before the first pipe: "Copy | Path=x" gives "Copy". A message that starts
    ''' with the pipe (index 0) is returned whole, trimmed. Blank input or any failure gives
    ''' "UpdaterDiagnostic".
    ''' </summary>
    Private Function GetLogMessageFunctionName(message As String) As String
        Try
            If String.IsNullOrWhiteSpace(message) Then Return "UpdaterDiagnostic"
            Dim separator As Integer = message.IndexOf("|"c)
            If separator > 0 Then Return message.Substring(0, separator).Trim()
            Return message.Trim()
        Catch
            Return "UpdaterDiagnostic"
        End Try
    End Function
End Module
