Namespace Passwordstate

    Public Class Common

        ' Sends a browser whose session holds no signed-in user to the sign-in page, to come back to Path.
        Public Shared Sub QuerySessionStatus(ByVal Path As String)
            If System.Web.HttpContext.Current.Session("UserID") Is Nothing Then
                System.Web.HttpContext.Current.Response.Redirect("/logon.aspx?ReturnUrl=" + System.Web.HttpUtility.UrlEncode(Path))
            End If
        End Sub

        Public Shared Function ReturnCSSStyling() As String
            Return "<link href=""/css/styles.css"" rel=""stylesheet"" type=""text/css"" />"
        End Function

        Public Shared Function GetCurrentDateTime() As DateTime
            Return DateTime.Now
        End Function

    End Class

End Namespace
