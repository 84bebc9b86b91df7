' One test a job of shared/PROJECT.md, each driving the built program as its user does.
Public Class JobTests

    Private Shared Function SameBytes(a As String, b As String) As Boolean
        Return IO.File.ReadAllBytes(a).SequenceEqual(IO.File.ReadAllBytes(b))
    End Function

    <Fact>
    Public Sub InstallsItselfStartsTheCopyAndReplacesItWhenItDiffers()
        Using s As New Session(withRuntime:=True)
            Dim folder = Path.GetDirectoryName(s.Installed)
            Assert.True(s.Start().WaitForExit(60000))
            Assert.True(SameBytes(Session.Built, s.Installed))
            For Each dll In {"Microsoft.Web.WebView2.Core.dll", "Microsoft.Web.WebView2.WinForms.dll", "WebView2Loader.dll"}
                Assert.True(IO.File.Exists(Path.Combine(folder, dll)), dll)
            Next
            Session.WaitForWindow()
            ' The window goes with the process that runs the installed copy.
            Dim copy = Assert.Single(s.Running(s.Installed))
            copy.Kill()
            Session.WaitFor("the window to go", Function() Not Session.Windows().Contains(Session.Title))

            ' An older build left its own WebView2 files, which the update replaces.
            IO.File.WriteAllText(s.Installed, "an older build")
            Dim core = Path.Combine(folder, "Microsoft.Web.WebView2.Core.dll")
            IO.File.WriteAllText(core, "an older build")
            Assert.True(s.Start().WaitForExit(60000))
            Assert.True(SameBytes(Session.Built, s.Installed))
            Assert.True(SameBytes(Path.Combine(Path.GetDirectoryName(Session.Built), "Microsoft.Web.WebView2.Core.dll"), core))
            Session.WaitForWindow()
        End Using
    End Sub

    <Fact>
    Public Sub OpensTheTitledWindowWithNoMessageWhenTheRuntimeIsThere()
        Using s As New Session(withRuntime:=True)
            s.Start()
            Session.WaitForWindow()
            Assert.Equal("示例门户1.0.0", Session.Title)
            Assert.DoesNotContain("calnemex", Session.Windows())
        End Using
    End Sub

    <Fact>
    Public Sub MakesTheDesktopShortcutOnceAndLeavesAnExistingOne()
        Using s As New Session(withRuntime:=True)
            Dim link = Path.Combine(s.Home, "Desktop", "示例门户.lnk")
            s.Start()
            Session.WaitForWindow()
            Assert.Contains(s.Installed, IO.File.ReadAllText(link))

            Assert.Single(s.Running(s.Installed)).Kill()
            IO.File.WriteAllText(link, "made by the user")
            s.Start()
            Session.WaitFor("the window", Function() s.Running(s.Installed).Length = 1 AndAlso Session.Windows().Contains(Session.Title))
            Assert.Equal("made by the user", IO.File.ReadAllText(link))
        End Using
    End Sub

    <Fact>
    Public Sub AsksThenRunsTheSetupWhenNoRuntimeIsFound()
        Using s As New Session(withRuntime:=False)
            s.Start()
            Session.WaitFor("the message box", Function() Session.Windows().Contains("calnemex"))
            Assert.DoesNotContain(Session.Title, Session.Windows())
            Assert.False(Directory.Exists(s.Runtime))
            Session.Run("xdotool", "key Return")
            Session.WaitForWindow()
            Assert.NotEmpty(Directory.GetDirectories(s.Runtime))
        End Using
    End Sub

    <Fact>
    Public Sub DeletesTheCookieStoreWhenTheWindowCloses()
        Using s As New Session(withRuntime:=True)
            Dim cookies = s.Installed & ".WebView2/Cookies"
            Directory.CreateDirectory(Path.GetDirectoryName(cookies))
            IO.File.WriteAllText(cookies, "session=1")
            s.Start()
            Session.WaitForWindow()
            Assert.True(IO.File.Exists(cookies))
            Session.Run("wmctrl", "-c " & Session.Title)
            Session.WaitFor("the cookie store to go", Function() Not IO.File.Exists(cookies))
        End Using
        ' When the setup cannot install the runtime the browser never starts; closing then still
        ' reaches the screensaver call, which fails here as a Windows call.
        Using s As New Session(withRuntime:=False)
            Directory.CreateDirectory(Path.Combine(s.Home, ".local/share"))
            IO.File.WriteAllText(Path.Combine(s.Home, ".local/share/Microsoft"), "in the setup's way")
            s.Start()
            Session.WaitFor("the message box", Function() Session.Windows().Contains("calnemex"))
            Session.Run("xdotool", "key Return")
            Session.WaitForWindow()
            Session.Run("wmctrl", "-c " & Session.Title)
            Session.WaitFor("PowerSaveOn to be called", Function() s.Errors.ToString().Contains("PowerSaveOn"))
        End Using
    End Sub
End Class
