Imports System.Web

Public Class GenFunction

    ' Sends a visitor who has not signed in to the sign-in page.
    Public Sub CheckSession()
        Dim context As HttpContext = HttpContext.Current
        If String.IsNullOrEmpty(CStr(context.Session("UserCode"))) Then
            context.Response.Redirect("~/Login.aspx")
        End If
    End Sub

End Class
