' Stand-in for the rest of the program: its sign-in and the pages that lead to this one, which fill the session the page reads.
' Served at /signin.axd (web.config): copies every query-string value into the session under the same name, then
' redirects to ReturnUrl when given, else to the page.
Imports System.Web
Imports System.Web.SessionState

Public Class SignInHandler
    Implements IHttpHandler, IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(context As HttpContext) Implements IHttpHandler.ProcessRequest
        For Each Key As String In context.Request.QueryString.AllKeys
            context.Session(Key) = context.Request.QueryString(Key)
        Next
        context.Response.Redirect(If(context.Request.QueryString("ReturnUrl"), "/viewpasswordlistpermissions.aspx"), False)
    End Sub

End Class
