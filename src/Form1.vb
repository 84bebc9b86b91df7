Imports System
Imports System.Runtime.InteropServices
Imports Microsoft.Web.WebView2
Imports Microsoft.Web.WebView2.WinForms
Imports System.IO

Imports System.Security.Cryptography
Imports Microsoft.Web.WebView2.Core
Imports System.Windows

Public Class Form1
    Const SPI_SETSCREENSAVEACTIVE = 17
    Const SPI_SETSCREENSAVETIMEOUT = 15
    Const SPIF_SENDWININICHANGE = 2
    Const SPIF_UPDATEINIFILE = 1
    Declare Function SystemParametersInfo Lib "user32" Alias "SystemParametersInfoA" (ByVal uAction As Integer, ByVal uParam As Integer, ByVal lpvParam As Integer, ByVal fuWinIni As Integer) As Integer
    Dim MyShell = New IWshRuntimeLibrary.WshShell
    Dim AppTitle As String
    Dim MyUrl As String
    Dim AppVersion As String
    Dim InstallPath As String
    Dim AppName As String
    Dim RunPath As String
    Dim AppPathNameSource As String
    Dim AppPathNameTarget As String
    Dim DesktopPath As String
    Dim DesktopFileLnk As String
    Dim webView2_Core As String
    Dim webView2_WinForms As String
    Dim webView2_WebView2Loader As String
    Public Sub New()
        AppTitle = "示例门户"
        MyUrl = "https://www.portal.example"
        AppVersion = System.Diagnostics.FileVersionInfo.GetVersionInfo(Application.ExecutablePath).ProductVersion
        InstallPath = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & Path.DirectorySeparatorChar & "eldaren" & Path.DirectorySeparatorChar
        AppName = Path.GetFileName(Application.ExecutablePath)
        RunPath = My.Application.Info.DirectoryPath & Path.DirectorySeparatorChar
        AppPathNameSource = My.Application.Info.DirectoryPath & Path.DirectorySeparatorChar & AppName
        AppPathNameTarget = InstallPath & "eldaren.exe"
        DesktopPath = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        DesktopFileLnk = DesktopPath & Path.DirectorySeparatorChar & AppTitle & ".lnk"
        webView2_Core = "Microsoft.Web.WebView2.Core"
        webView2_WinForms = "Microsoft.Web.WebView2.WinForms"
        webView2_WebView2Loader = "WebView2Loader"
        ' Any error in the setup steps below is skipped and construction carries on, so a failed
        ' copy, download or shortcut still opens the window.
        On Error Resume Next
        ' This runs before the form is built because it may start the installed copy and end this
        ' process. It also creates InstallPath, which checkruntime writes the setup file into.
        Call ExtractApp()
        Call checkruntime()
        '创建窗体
        InitializeComponent()

        ' A shortcut is made only once. An existing link is left as it is.
        If File.Exists(AppPathNameTarget) And Not File.Exists(DesktopFileLnk) Then
            CreateDesktopShortcut()
        End If
        Call PowerSaveOff()
    End Sub

    Public Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Text = AppTitle & AppVersion
        InitWebLoad()
    End Sub
    Function checkruntime()
        Try
            ' This throws when no WebView2 runtime is installed. The catch runs the setup and
            ' waits for it to exit so the control created later can find the runtime.
            CoreWebView2Environment.GetAvailableBrowserVersionString(Nothing)
        Catch ex As Exception
            MsgBox("检测到您的系统缺少必要的运行环境，点击确定后开始自动安装")
            LoadResourcesToFile(My.Resources.MicrosoftEdgeWebview2Setup, InstallPath & "MicrosoftEdgeWebview2Setup.exe")
            Dim setupInfo As New ProcessStartInfo()
            setupInfo.FileName = InstallPath & "MicrosoftEdgeWebview2Setup.exe"
            Dim setup = Process.Start(setupInfo)
            setup.WaitForInputIdle()
            setup.WaitForExit()
        End Try
    End Function
    Function InitWebLoad()
        WebView21.Dock = DockStyle.Fill
        WebView21.Source = New Uri(MyUrl)

    End Function
    Sub CoreWebView2_NewWindowRequested(sender As Object, e As CoreWebView2NewWindowRequestedEventArgs)
        ' Handling the request and reusing the sender keeps pop-ups in this control instead of a
        ' separate window.
        e.Handled = True
        e.NewWindow = sender
    End Sub



    Private Sub WebView21_CoreWebView2InitializationCompleted(sender As Object, e As CoreWebView2InitializationCompletedEventArgs) Handles WebView21.CoreWebView2InitializationCompleted
        ' When no runtime could be started there is no CoreWebView2 to set up.
        If Not e.IsSuccess Then Exit Sub
        Dim dialogMargin = New Point
        Me.WebView21.CoreWebView2.Settings.AreDefaultContextMenusEnabled = False

        ' The margin is half the working area; a 1920×1040 area gives 960,520.
        dialogMargin.X = My.Computer.Screen.WorkingArea.Width / 2
        dialogMargin.Y = My.Computer.Screen.WorkingArea.Height / 2

        Me.WebView21.CoreWebView2.DefaultDownloadDialogMargin = dialogMargin


        Me.WebView21.CoreWebView2.Settings.IsStatusBarEnabled = False
        AddHandler Me.WebView21.CoreWebView2.NewWindowRequested, AddressOf CoreWebView2_NewWindowRequested
    End Sub

    Function CreateDesktopShortcut() As Task(Of Object)
        Dim iconIndex As Integer = 0
        Dim shortcut As IWshRuntimeLibrary.IWshShortcut = MyShell.CreateShortcut(DesktopFileLnk)
        With shortcut
            .WorkingDirectory = InstallPath
            .WindowStyle = 1
            .Description = AppTitle
            .IconLocation = AppPathNameTarget & "," & iconIndex
            .TargetPath = AppPathNameTarget
            .Save()
        End With
    End Function

    Function ExtractApp() As Object

        If Not IO.Directory.Exists(InstallPath) Then IO.Directory.CreateDirectory(InstallPath)
        If File.Exists(AppPathNameTarget) = True Then
            '文件已存在
        Else
            '文件不存在
            FileCopy(AppPathNameSource, AppPathNameTarget)

        End If
        LoadResourcesToFile(My.Resources.Microsoft_Web_WebView2_Core, InstallPath & webView2_Core & ".dll")
        LoadResourcesToFile(My.Resources.Microsoft_Web_WebView2_WinForms, InstallPath & webView2_WinForms & ".dll")
        LoadResourcesToFile(My.Resources.WebView2Loader, InstallPath & webView2_WebView2Loader & ".dll")

        ' RunPath and InstallPath both end in the platform's separator, so they match only when this process is
        ' already the installed copy. That copy skips the copy-and-relaunch step.
        If Equals(RunPath, InstallPath) Then

            'do nothing
        Else

            Dim targetMD5 = MD5(AppPathNameTarget)
            Dim sourceMD5 = MD5(AppPathNameSource)


            If Equals(targetMD5, sourceMD5) Then
            Else

                FileCopy(AppPathNameSource, AppPathNameTarget)
                Do
                    CreateDesktopShortcut()
                Loop Until MD5(AppPathNameTarget) = sourceMD5
            End If
            ' The installed copy takes over, and Environment.Exit ends this process at once,
            ' before the form exists.
            Process.Start(AppPathNameTarget)
            Environment.Exit(0)
            Application.ExitThread()
            Application.Exit
            Close()
        End If
    End Function

    Public Function LoadResourcesToFile(ResourcesName As Byte(), FilePathAndName As String) As Boolean
        ' An existing file is rewritten only when it differs from the embedded resource, so a newer
        ' build brings its own WebView2 files along with it.
        If File.Exists(FilePathAndName) AndAlso File.ReadAllBytes(FilePathAndName).SequenceEqual(ResourcesName) Then
            '文件已存在

        Else
            '文件不存在
            File.WriteAllBytes(FilePathAndName, ResourcesName)
        End If

    End Function

    Public Shared Sub PowerSaveOff()
        ' These flags write the change to the user profile and broadcast it, so it outlasts the
        ' process unless PowerSaveOn runs.
        SystemParametersInfo(SPI_SETSCREENSAVEACTIVE, 0, 0, SPIF_SENDWININICHANGE Or SPIF_UPDATEINIFILE)
    End Sub

    Public Shared Sub PowerSaveOn()
        SystemParametersInfo(SPI_SETSCREENSAVEACTIVE, 1, 0, SPIF_SENDWININICHANGE Or SPIF_UPDATEINIFILE)
    End Sub

    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Cookies are cleared so each run starts with no saved session, and the screensaver
        ' setting changed at startup is restored. A browser that never started has no cookies.
        WebView21.CoreWebView2?.CookieManager.DeleteAllCookies()
        Call PowerSaveOn()
    End Sub


    Public Function MD5(ByVal Path As String) As String
        Dim FileStr As New FileStream(Path, FileMode.Open, FileAccess.Read)
        Dim FileByte(FileStr.Length - 1) As Byte
        FileStr.Read(FileByte, 0, FileStr.Length)
        FileStr.Close()
        Dim Hash As Byte() = CType(CryptoConfig.CreateFromName("MD5"), HashAlgorithm).ComputeHash(FileByte)
        Dim I As Integer
        Dim sMD5 As String = ""
        For I = 0 To Hash.Length - 1
            ' Hex drops leading zeros, so &H05 gives "5" and the result can be under 32
            ' characters. It is only compared with other results of this function.
            sMD5 = sMD5 + Hex(Hash(I)).ToLower
        Next
        Return sMD5
    End Function

    Private Sub killproc()
        ' Nothing is killed while one instance runs. With two or more, every one is killed.
        If Process.GetProcessesByName("eldaren-edge").Length > 1 Then
            Dim i As Integer
            Dim item_proc() As Process
            item_proc = Process.GetProcessesByName("eldaren-edge")
            For i = 0 To item_proc.Length - 1
                item_proc(i).Kill()
            Next
        End If
    End Sub
End Class
