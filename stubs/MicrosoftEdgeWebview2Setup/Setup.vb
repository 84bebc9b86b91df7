' Stand-in for the WebView2 runtime's setup program. It installs the stand-in runtime for this
' user: a folder named after its own version under LocalApplicationData/Microsoft/EdgeWebView/
' Application, where CoreWebView2Environment.GetAvailableBrowserVersionString looks.
Module Setup
    Sub Main()
        Dim version = Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
        Directory.CreateDirectory(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Microsoft", "EdgeWebView", "Application", version))
    End Sub
End Module
