' Sign-in stand-in: the hospital's sign-in is not part of this code. This handler only puts the
' user code, user name and hospital code it is given into the session and goes back to the page;
' with none given it shows a form that asks for them.
Imports System.Web
Imports System.Web.SessionState

Public Class SignInHandler
    Implements IHttpHandler, IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim request As HttpRequest = context.Request
        If request("UserCode") = "" Then
            context.Response.Write("<form>User code <input name='UserCode'> User name <input name='UserName'> " &
                                   "Hospital code <input name='HoCode'> <input type='submit' value='Sign in'></form>")
            Return
        End If
        context.Session("UserCode") = request("UserCode")
        context.Session("UserName") = request("UserName")
        context.Session("HoCode") = request("HoCode")
        context.Response.Redirect("~/Ayurveda/AyurvedaHome.aspx")
    End Sub

End Class
