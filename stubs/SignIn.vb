''' <summary>
''' Stand-in for the hospital system's sign-in, which is not part of this screen: a form for the user,
''' hospital and outlet codes, which it puts in the session before it returns to the address it was sent from.
''' It checks no password. Registered in src/web.config as SignIn.axd, the forms loginUrl.
''' </summary>
Public Class SignIn
    Implements IHttpHandler, SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        If context.Request.HttpMethod = "POST" Then
            For Each name As String In {"UserCode", "HoCode", "OutletCode"}
                context.Session(name) = context.Request.Form(name)
            Next
            context.Response.Redirect(If(context.Request.QueryString("ReturnUrl"), "~/RadiologyResultCancellation.aspx"), False)
            Return
        End If
        context.Response.Write("<!DOCTYPE html><html><head><title>Sign in</title></head><body><form method=""post"" target=""_blank"">" &
            "<p>User code <input name=""UserCode"" value=""RAD1"" /></p><p>Hospital code <input name=""HoCode"" value=""H1"" /></p>" &
            "<p>Outlet code <input name=""OutletCode"" value=""O1"" /></p><p><input type=""submit"" value=""Sign in"" /></p></form></body></html>")
    End Sub
End Class
