' Stand-in for the program's password list view, which is not in this code; ./serve places viewpasswords.aspx
' at /passwords/shared/viewpasswords.aspx. It shows the list id and whether the session passed that list's OTP.
Public Class stub_viewpasswords
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim PasswordListID As String = Request.QueryString("PasswordListID")
        Response.Write("Password List " + System.Web.HttpUtility.HtmlEncode(PasswordListID) + ": PasswordListAuthenticated = " + (Session("PasswordListAuthenticated_" & PasswordListID) = True).ToString)
    End Sub

End Class
