Imports System.Web

Public Class Common

    ''' <summary>Sends a visitor with no signed-in user to the sign-in page, and ends the request.</summary>
    Public Shared Sub QuerySessionStatus(Path As String)
        If CStr(HttpContext.Current.Session("UserID")) = "" Then
            HttpContext.Current.Response.Redirect("/signin.axd?ReturnUrl=" & HttpUtility.UrlEncode(Path), True)
        End If
    End Sub

    ''' <summary>The link tag of the site's stylesheet.</summary>
    Public Shared Function ReturnCSSStyling() As String
        Return "<link href=""/css/site.css"" rel=""stylesheet"" type=""text/css"" />"
    End Function

End Class
