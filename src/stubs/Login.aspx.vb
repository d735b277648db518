''' <summary>
''' A stand-in for the hospital's sign-in service: it signs in whatever user name it is given,
''' with no password, and returns to ReturnUrl.
''' </summary>
Partial Public Class stubs_Login
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        If Not String.IsNullOrEmpty(Request("UserName")) Then
            Session("UserName") = Request("UserName")
            Response.Redirect(Request("ReturnUrl"))
        End If
    End Sub
End Class
