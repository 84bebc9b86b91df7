' Starts the built calnemex.exe as its user does, with mono, in a HOME of its own (with a
' Desktop folder), on the display that the test command starts; waits with a time bound; and
' ends every process that runs from that HOME by its own id.
Public NotInheritable Class Session
    Implements IDisposable

    Public Shared ReadOnly Built As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../src/bin/Debug/net48/calnemex.exe"))
    Public Shared ReadOnly Title As String = "示例门户" & FileVersionInfo.GetVersionInfo(Built).ProductVersion
    Public ReadOnly Home As String = Path.Combine(Path.GetTempPath(), "calnemex-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Installed As String = Path.Combine(Home, "eldaren", "eldaren.exe")
    Public ReadOnly Runtime As String = Path.Combine(Home, ".local/share/Microsoft/EdgeWebView/Application")
    Private ReadOnly started As New List(Of Process)

    ' withRuntime installs the stand-in WebView2 runtime beforehand, as its setup does.
    Public Sub New(withRuntime As Boolean)
        Directory.CreateDirectory(Path.Combine(Home, "Desktop"))
        If withRuntime Then Directory.CreateDirectory(Path.Combine(Runtime, "1.0.0.0"))
    End Sub

    ' What the started program and the copy it starts write to standard error.
    Public ReadOnly Errors As New Text.StringBuilder

    Public Function Start() As Process
        Dim info As New ProcessStartInfo("mono", """" & Built & """") With {.UseShellExecute = False, .RedirectStandardError = True}
        info.EnvironmentVariables("HOME") = Home
        Dim program = Process.Start(info)
        started.Add(program)
        AddHandler program.ErrorDataReceived, Sub(sender, e)
                                                  SyncLock Errors
                                                      Errors.AppendLine(e.Data)
                                                  End SyncLock
                                              End Sub
        program.BeginErrorReadLine()
        Return program
    End Function

    Public Shared Function Windows() As String
        Dim wmctrl = Process.Start(New ProcessStartInfo("wmctrl", "-l") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim listed = wmctrl.StandardOutput.ReadToEnd()
        wmctrl.WaitForExit()
        Return listed
    End Function

    Public Shared Sub Run(command As String, arguments As String)
        Process.Start(New ProcessStartInfo(command, arguments) With {.UseShellExecute = False}).WaitForExit()
    End Sub

    Public Shared Sub WaitFor(what As String, condition As Func(Of Boolean))
        Dim clock = Stopwatch.StartNew()
        Do Until condition()
            If clock.Elapsed.TotalSeconds > 60 Then Assert.True(False, "timed out waiting for " & what)
            Threading.Thread.Sleep(200)
        Loop
    End Sub

    Public Shared Sub WaitForWindow()
        WaitFor("the window", Function() Windows().Contains(Title))
    End Sub

    ' The processes whose command line names a file under this HOME, such as the installed copy.
    Public Function Running(Optional file As String = Nothing) As Process()
        Dim found As New List(Of Process)
        For Each entry In Directory.GetDirectories("/proc")
            Dim id As Integer
            If Not Integer.TryParse(Path.GetFileName(entry), id) Then Continue For
            Try
                If IO.File.ReadAllText(Path.Combine(entry, "cmdline")).Contains(If(file, Home)) Then found.Add(Process.GetProcessById(id))
            Catch ex As Exception
                ' The process ended while it was read.
            End Try
        Next
        Return found.ToArray()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each leftOver In started.Concat(Running())
            Try
                leftOver.Kill()
                leftOver.WaitForExit(10000)
            Catch ex As InvalidOperationException
            End Try
        Next
        WaitFor("the windows to go", Function() Not Windows().Contains(Title) AndAlso Not Windows().Contains("calnemex"))
        Directory.Delete(Home, True)
    End Sub
End Class
