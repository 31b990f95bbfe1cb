Namespace Passwordstate

    Public Class PasswordList

        ' The password lists whose ids are given.
        Public Shared Function QueryPasswordListAccess(ByVal IDs() As String) As DataTable
            ' One ? for each id, joined by commas: three ids give "?, ?, ?", which Query binds to
            ' IDs in the same order.
            Dim Placeholders As String = String.Join(", ", Array.ConvertAll(IDs, Function(ID) "?"))
            Return Database.Query("SELECT PasswordListID, PasswordList, ImageFileName FROM PasswordLists WHERE PasswordListID IN (" + Placeholders + ")", IDs)
        End Function

    End Class

End Namespace
