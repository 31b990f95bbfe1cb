Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

' The site as ./serve runs it on a port of its own, and its database; stopped when the tests end.
Public Class Site
    Implements IDisposable

    Public Const Url As String = "http://127.0.0.1:18080"
    Public Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../.."))
    Private ReadOnly Serve As Process

    Public Sub New()
        Dim Start As New ProcessStartInfo(Path.Combine(Root, "serve"))
        Start.Environment("PORT") = "18080"
        Serve = Process.Start(Start)
        Using Client As New HttpClient()
            For i As Integer = 1 To 180
                Try
                    If Client.GetAsync(Url + "/otp.aspx").Result.IsSuccessStatusCode Then Exit Sub
                Catch ex As AggregateException
                End Try
                Threading.Thread.Sleep(1000)
            Next
        End Using
        Dispose()
        Throw New TimeoutException("./serve did not answer on " + Url)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Serve.Kill(True)
    End Sub

    ' Runs SQL on the site's database with the values as @p0, @p1, …; returns the first column of its rows.
    Public Shared Function Query(ByVal SQL As String, ByVal ParamArray Values() As Object) As List(Of Object)
        Dim Rows As New List(Of Object)
        Using Connection As New SqliteConnection("Data Source=" + Path.Combine(Root, "src/App_Data/security.db"))
            Connection.Open()
            Dim Command As SqliteCommand = Connection.CreateCommand()
            Command.CommandText = SQL
            For i As Integer = 0 To Values.Length - 1
                Command.Parameters.AddWithValue("@p" & i, If(Values(i), DBNull.Value))
            Next
            Using Reader As SqliteDataReader = Command.ExecuteReader()
                While Reader.Read()
                    Rows.Add(Reader(0))
                End While
            End Using
        End Using
        Return Rows
    End Function

End Class

' A browser on the site: it keeps its cookies and posts the page's hidden fields back.
Public Class Browser
    Private ReadOnly Client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False}) With {.BaseAddress = New Uri(Site.Url)}
    Public Page As String = ""

    Public Function Open(ByVal Address As String) As HttpResponseMessage
        Return Keep(Client.GetAsync(Address).Result)
    End Function

    ' Posts the last page back as its control Target would, with OneTimePassword typed in.
    Public Function PostBack(ByVal Target As String, Optional ByVal OneTimePassword As String = "") As HttpResponseMessage
        Dim Fields As New Dictionary(Of String, String) From {{"__EVENTTARGET", Target}, {"__EVENTARGUMENT", ""}, {"OneTimePassword", OneTimePassword}}
        For Each Hidden As Match In Regex.Matches(Page, "name=""(__VIEWSTATE|__EVENTVALIDATION)"" id=""\w+"" value=""([^""]*)""")
            Fields(Hidden.Groups(1).Value) = Hidden.Groups(2).Value
        Next
        Dim Action As String = WebUtility.HtmlDecode(Regex.Match(Page, "<form method=""post"" action=""([^""]*)""").Groups(1).Value)
        Return Keep(Client.PostAsync("/" + Action, New FormUrlEncodedContent(Fields)).Result)
    End Function

    Private Function Keep(ByVal Response As HttpResponseMessage) As HttpResponseMessage
        Page = Response.Content.ReadAsStringAsync().Result
        Return Response
    End Function
End Class
