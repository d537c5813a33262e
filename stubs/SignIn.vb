''' <summary>
''' STAND-IN for the hospital system's sign-in, which is not part of this page. GET
''' /SignIn.ashx?user=USERCODE&amp;hoCode=HOSPITALCODE puts the two values into the session as
''' Session("UserCode") and Session("HoCode"), which the page methods read.
''' </summary>
Public Class SignInHandler
    Implements IHttpHandler, SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        context.Session("UserCode") = context.Request.QueryString("user")
        context.Session("HoCode") = context.Request.QueryString("hoCode")
        context.Response.ContentType = "text/plain"
        context.Response.Write("Signed in as " & context.Session("UserCode") & " of hospital " & context.Session("HoCode"))
    End Sub
End Class
