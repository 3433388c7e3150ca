' Stand-in for the larger program's sign-in page: it asks for a user code and keeps it in the session.
Imports System.Web

Namespace ASP
    Public Class login_aspx
        Inherits System.Web.UI.Page
        Implements System.Web.SessionState.IRequiresSessionState

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            Dim userCode As String = Request.Form("UserCode")
            If Not String.IsNullOrEmpty(userCode) Then
                Session("UserCode") = userCode
                Response.Redirect("~/CareDesk/CareDeskHome.aspx")
            End If
            Response.Write("<form method=""post"">User code: <input name=""UserCode"" /><input type=""submit"" value=""Sign in"" /></form>")
        End Sub
    End Class
End Namespace
