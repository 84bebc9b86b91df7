' Stand-in for the Windows Script Host object library (COM), which this machine lacks; it is
' compiled into calnemex.exe as Windows embeds COM interop types. Save writes this machine's
' kind of shortcut, a desktop entry naming the target, working folder, icon and description.
Imports System.IO

Namespace Global.IWshRuntimeLibrary

    Public Class WshShell
        Public Function CreateShortcut(PathLink As String) As IWshShortcut
            Return New IWshShortcut(PathLink)
        End Function
    End Class

    Public Class IWshShortcut
        Private ReadOnly FullName As String
        Public Property TargetPath As String
        Public Property WorkingDirectory As String
        Public Property WindowStyle As Integer
        Public Property Description As String
        Public Property IconLocation As String

        Public Sub New(PathLink As String)
            FullName = PathLink
        End Sub

        Public Sub Save()
            ' IconLocation is "file,index"; a desktop entry takes the file alone.
            File.WriteAllLines(FullName, {"[Desktop Entry]", "Type=Application",
                "Name=" & Path.GetFileNameWithoutExtension(FullName), "Comment=" & Description,
                "Exec=mono """ & TargetPath & """", "Path=" & WorkingDirectory,
                "Icon=" & IconLocation.Split(","c)(0)})
        End Sub
    End Class
End Namespace
