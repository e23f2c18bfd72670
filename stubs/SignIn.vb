' Stand-in for the back office's sign-in, which is not part of this page. It checks no password
' and looks up no staff: SignIn.axd?StaffID=3 stores 3 as Session("StaffID"), the value that
' Question_Report.aspx reads, and goes on to that page.
Public Class SignIn
    Implements IHttpHandler, SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        context.Session("StaffID") = context.Request.QueryString("StaffID")
        context.Response.Redirect("Question_Report.aspx")
    End Sub

End Class
