Namespace Passwordstate

    Public Class Audit

        ''' <summary>
        ''' Writes one audit row stamped with Common.GetCurrentDateTime, the server's local time,
        ''' and stores PasswordListID as the string it is given.
        ''' </summary>
        Public Shared Sub AddAuditing(ByVal Activity As String, ByVal Description As String, ByVal PasswordListID As String, ByVal PasswordID As Integer)
            Database.Execute("INSERT INTO Auditing (Activity, Description, PasswordListID, PasswordID, AuditDateTime) VALUES (?, ?, ?, ?, ?)", Activity, Description, PasswordListID, PasswordID, Common.GetCurrentDateTime)
        End Sub

    End Class

End Namespace
