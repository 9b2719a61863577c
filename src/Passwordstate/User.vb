Namespace Passwordstate
    Public Class User
        Public Shared Sub UpdateLastLoginDate(ByVal UserID As String)
            ' An unknown UserID matches no row, so nothing changes. The time stored is the
            ' server's local time.
            Common.QueryData("UPDATE UserAccounts SET LastLoginDate = @Now WHERE UserID = @UserID", "@Now", Now, "@UserID", UserID)
        End Sub
    End Class
End Namespace
