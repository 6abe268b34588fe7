' Stand-in for the product's sign-in and its directory service, which are not in this code: signs the session in
' as the account that web.config names, sets the session values that sign-in sets, and returns to ReturnUrl.
Imports System.Configuration
Imports System.Web.SessionState

Public Class SignIn
    Implements IHttpHandler, IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        context.Session("UserID") = ConfigurationManager.AppSettings("SignInUserID")
        context.Session("ScreenResolution") = ConfigurationManager.AppSettings("ScreenResolution")
        context.Session("PassiveNode") = ConfigurationManager.AppSettings("PassiveNode")
        context.Response.Redirect(context.Request.QueryString("ReturnUrl"))
    End Sub
End Class
