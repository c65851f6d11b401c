' Stand-in for the Microsoft.Web.WebView2.WinForms.WebView2 control: holds the CoreWebView2 and ends its Chromium on Dispose.
Imports System.Threading
Imports Microsoft.Web.WebView2.Core

Namespace Microsoft.Web.WebView2.WinForms

    Public Class WebView2
        Inherits Control

        Public ReadOnly Property CoreWebView2 As CoreWebView2

        ''' <summary>Events of the CoreWebView2 are raised on the thread that calls this (the UI thread).</summary>
        Public Function EnsureCoreWebView2Async(environment As CoreWebView2Environment) As Task
            If _CoreWebView2 Is Nothing Then _CoreWebView2 = New CoreWebView2(environment, SynchronizationContext.Current)
            Return Task.CompletedTask
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso _CoreWebView2 IsNot Nothing Then
                _CoreWebView2.Close()
                _CoreWebView2 = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
