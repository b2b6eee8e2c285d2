' Stand-in for the program's sign-in, which is not part of this project. It stores the values that
' the sign-in would set for the print page, taken from its query string, in the session.
' Usage: SignIn.axd?UserName=...&StoreCounter=<store code>&CounterName=<store name>

Public Class SignInStandIn
    Implements IHttpHandler, System.Web.SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        context.Response.ContentType = "text/plain"
        For Each key As String In {"UserName", "StoreCounter", "CounterName"}
            context.Session(key) = context.Request.QueryString(key)
            context.Response.Write(key & "=" & context.Session(key) & vbLf)
        Next
    End Sub

End Class
