' Stand-in for the WebView2 runtime's Microsoft.Web.WebView2.WinForms control. It draws no page:
' the first Source it is given creates its CoreWebView2, whose user data folder is the exe's
' path plus .WebView2, and raises CoreWebView2InitializationCompleted; it keeps the address.
' With no runtime installed, CoreWebView2 stays Nothing and the event reports no success.
Imports System.ComponentModel
Imports Microsoft.Web.WebView2.Core

Namespace Global.Microsoft.Web.WebView2.WinForms

    Public Class WebView2
        Inherits Control
        Implements ISupportInitialize

        Public Event CoreWebView2InitializationCompleted As EventHandler(Of CoreWebView2InitializationCompletedEventArgs)
        Public Property AllowExternalDrop As Boolean = True
        Public Property CreationProperties As Object
        Public Property DefaultBackgroundColor As Color = Color.White
        Public Property ZoomFactor As Double = 1.0
        Public ReadOnly Property CoreWebView2 As CoreWebView2
        Private address As Uri

        Public Property Source As Uri
            Get
                Return address
            End Get
            Set(value As Uri)
                address = value
                If _CoreWebView2 Is Nothing Then
                    Try
                        CoreWebView2Environment.GetAvailableBrowserVersionString(Nothing)
                        _CoreWebView2 = New CoreWebView2(Application.ExecutablePath & ".WebView2")
                    Catch ex As FileNotFoundException
                    End Try
                    RaiseEvent CoreWebView2InitializationCompleted(Me, New CoreWebView2InitializationCompletedEventArgs With {.IsSuccess = _CoreWebView2 IsNot Nothing})
                End If
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
