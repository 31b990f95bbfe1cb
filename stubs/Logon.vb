' Stand-in for the program's sign-in service, which is not in this code; ./serve places logon.aspx at /logon.aspx.
' Given ?UserID=…&PasswordListID=… (and an optional ReturnUrl) it asks for no password: it loads that user's row
' and the settings row into the Session keys the page reads, then sends the browser on.
Imports System.Configuration
Imports Mono.Data.Sqlite

Public Class stub_logon
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Using Connection As New SqliteConnection(ConfigurationManager.ConnectionStrings("Security").ConnectionString)
            Connection.Open()
            Dim User As New SqliteCommand("SELECT UserID, FirstName, Surname, OTPType, TOTPClockDrift, HOTPUserCounter FROM Users WHERE UserID = @UserID", Connection)
            User.Parameters.AddWithValue("@UserID", Request.QueryString("UserID"))
            For Each Command As SqliteCommand In {User, New SqliteCommand("SELECT * FROM SystemSettings", Connection)}
                Using Reader As SqliteDataReader = Command.ExecuteReader()
                    If Not Reader.Read() Then
                        Response.Write("Unknown user: no session was started.")
                        Exit Sub
                    End If
                    For i As Integer = 0 To Reader.FieldCount - 1
                        Session(Reader.GetName(i)) = Reader(i)
                    Next
                End Using
            Next
        End Using
        Session("PasswordListID") = Request.QueryString("PasswordListID")

        If Request.QueryString("ReturnUrl") <> "" Then
            Response.Redirect(Request.QueryString("ReturnUrl"))
        Else
            Response.Redirect("/otp.aspx?PasswordListID=" + Request.QueryString("PasswordListID"))
        End If
    End Sub

End Class
