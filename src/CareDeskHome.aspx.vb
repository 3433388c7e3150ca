' Checks the user's session when the CareDesk home page is first requested.
Imports System.Web.UI

Public Class CareDesk_CareDeskHome
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Private objGenFun As New GenFunction

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            ' Runs only on the first request, so postbacks skip the check.
            objGenFun.CheckSession()
        End If
    End Sub

End Class
