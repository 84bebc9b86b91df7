' Stand-in for the WebView2 runtime's Microsoft.Web.WebView2.Core assembly (the real one hosts
' Edge and needs Windows). Only what calnemex calls: it finds the stand-in runtime that
' MicrosoftEdgeWebview2Setup installs, keeps the settings it is given and deletes the cookie
' store file. It shows no page.
Namespace Global.Microsoft.Web.WebView2.Core

    Public Class CoreWebView2Environment
        ' The highest version folder of the runtime installed for this user; throws when none is.
        Public Shared Function GetAvailableBrowserVersionString(browserExecutableFolder As String) As String
            Dim runtimeFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Microsoft", "EdgeWebView", "Application")
            Dim found As Version = Nothing
            If Directory.Exists(runtimeFolder) Then
                For Each folder In Directory.GetDirectories(runtimeFolder)
                    Dim v As Version = Nothing
                    If Version.TryParse(Path.GetFileName(folder), v) AndAlso (found Is Nothing OrElse v > found) Then found = v
                Next
            End If
            If found Is Nothing Then Throw New FileNotFoundException("No WebView2 runtime is installed.", runtimeFolder)
            Return found.ToString()
        End Function
    End Class

    Public Class CoreWebView2
        Public Event NewWindowRequested As EventHandler(Of CoreWebView2NewWindowRequestedEventArgs)
        Public ReadOnly Property Settings As New CoreWebView2Settings
        Public Property DefaultDownloadDialogMargin As System.Drawing.Point
        Public ReadOnly Property CookieManager As CoreWebView2CookieManager

        Public Sub New(userDataFolder As String)
            CookieManager = New CoreWebView2CookieManager(Path.Combine(userDataFolder, "Cookies"))
        End Sub
    End Class

    Public Class CoreWebView2Settings
        Public Property AreDefaultContextMenusEnabled As Boolean = True
        Public Property IsStatusBarEnabled As Boolean = True
    End Class

    Public Class CoreWebView2CookieManager
        Private ReadOnly cookieStore As String

        Public Sub New(cookieStore As String)
            Me.cookieStore = cookieStore
        End Sub

        Public Sub DeleteAllCookies()
            If File.Exists(cookieStore) Then File.Delete(cookieStore)
        End Sub
    End Class

    Public Class CoreWebView2NewWindowRequestedEventArgs
        Inherits EventArgs
        Public Property Handled As Boolean
        Public Property NewWindow As CoreWebView2
    End Class

    Public Class CoreWebView2InitializationCompletedEventArgs
        Inherits EventArgs
        Public Property IsSuccess As Boolean
    End Class
End Namespace
