Namespace Passwordstate
    ''' <summary>
    ''' Writes one Auditing row per call through Common.QueryData. DateTime is the server's local
    ''' time from Now, and the one caller shown passes 0 for both the user and the object.
    ''' </summary>
    Public Class Audit
        Public Shared Sub AddAuditing(ByVal Activity As String, ByVal Description As String, ByVal UserAccountID As Integer, ByVal ObjectID As Integer)
            Common.QueryData("INSERT INTO Auditing (Activity, Description, UserAccountID, ObjectID, DateTime) VALUES (@Activity, @Description, @UserAccountID, @ObjectID, @DateTime)",
                             "@Activity", Activity, "@Description", Description, "@UserAccountID", UserAccountID, "@ObjectID", ObjectID, "@DateTime", Now)
        End Sub
    End Class
End Namespace
