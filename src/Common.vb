Imports System.Configuration
Imports System.Web

Namespace Passwordstate

    Public Class Common

        ''' <summary>
        ''' A request with no live session (it never came through editfolder.aspx, or its session
        ''' timed out) is sent to the site root, with the page it asked for as ReturnUrl.
        ''' </summary>
        Public Shared Sub QuerySessionStatus(ByVal pagePath As String)
            Dim context As HttpContext = HttpContext.Current
            If context.Session.IsNewSession Then
                context.Response.Redirect("/?ReturnUrl=" & HttpUtility.UrlEncode(pagePath))
            End If
        End Sub

        ''' <summary>The site's styling, from the CSSStyling setting in web.config.</summary>
        Public Shared Function ReturnCSSStyling() As String
            Return "<style type=""text/css"">" & ConfigurationManager.AppSettings("CSSStyling") & "</style>"
        End Function

    End Class

End Namespace
