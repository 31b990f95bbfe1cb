Namespace Passwordstate

    Public Class Authenticate

        ' The user's OTP secret key, or "" when there is none.
        Public Shared Function QueryOTPSecretKey(ByVal UserID As String) As String
            Dim DT As DataTable = Database.Query("SELECT OTPSecretKey FROM Users WHERE UserID = ?", UserID)
            If DT.Rows.Count = 0 Then
                Return ""
            End If
            ' ToString turns a NULL key (DBNull) into "" as well, so a user row with no key reads
            ' the same as an unknown user.
            Return DT.Rows(0)("OTPSecretKey").ToString
        End Function

        ''' <summary>
        ''' Both setters bind the value and UserID as ? parameters; a UserID that matches no row
        ''' changes nothing and raises no error.
        ''' </summary>
        Public Shared Sub UpdateUsersTOTPClockDrift(ByVal UserID As String, ByVal ClockDrift As String)
            Database.Execute("UPDATE Users SET TOTPClockDrift = ? WHERE UserID = ?", ClockDrift, UserID)
        End Sub

        Public Shared Sub UpdateUsersHOTPCounter(ByVal UserID As String, ByVal Counter As String)
            Database.Execute("UPDATE Users SET HOTPUserCounter = ? WHERE UserID = ?", Counter, UserID)
        End Sub

    End Class

End Namespace
