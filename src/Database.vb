Imports System.Configuration
Imports Mono.Data.Sqlite

Namespace Passwordstate

    ' What the classes of this namespace share: the SQLite database named in web.config, queried with ? parameters.
    Friend Class Database

        ''' <summary>
        ''' Opens a new connection from the "Security" connection string on each call; values bind
        ''' to the ? marks by position, so their count and order must match the SQL.
        ''' </summary>
        Public Shared Function Query(ByVal SQL As String, ByVal ParamArray Values() As Object) As DataTable
            Dim DT As New DataTable
            Using Connection As New SqliteConnection(ConfigurationManager.ConnectionStrings("Security").ConnectionString)
                Dim Command As New SqliteCommand(SQL, Connection)
                For Each Value As Object In Values
                    Command.Parameters.Add(New SqliteParameter With {.Value = Value})
                Next
                Connection.Open()
                ' Load reads every row before the Using block closes the connection, so the table
                ' stays usable after return.
                DT.Load(Command.ExecuteReader())
            End Using
            Return DT
        End Function

        Public Shared Sub Execute(ByVal SQL As String, ByVal ParamArray Values() As Object)
            ' Statements with no result set run through Query too, and the empty table it returns
            ' is disposed at once.
            Query(SQL, Values).Dispose()
        End Sub

    End Class

End Namespace
