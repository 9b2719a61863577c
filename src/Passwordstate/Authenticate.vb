Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Text

Namespace Passwordstate
    Public Class Authenticate

        ' The stored hash is the SHA-256 of the salt and the password, in lowercase hex as sha256sum
        ' prints it.
        Public Shared Function AuthenticateUser(ByVal UserID As String, ByVal Password As String, ByVal CountFailure As Boolean) As Boolean
            Dim Session = HttpContext.Current.Session
            Dim Accounts As DataTable = Common.QueryData("SELECT * FROM UserAccounts WHERE UserID = @UserID", "@UserID", UserID)
            If Accounts.Rows.Count = 1 Then
                Dim Account As DataRow = Accounts.Rows(0)
                Dim Hash As Byte() = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(Account("Salt") & Password))
                If BitConverter.ToString(Hash).Replace("-", "").ToLower() = Account("PasswordHash") Then
                    ' The reset date as text, since the click compares it with "".
                    Session("ResetPasswordFirstLogon") = Account("ResetPasswordFirstLogon")
                    Session("FormsPassReset") = Account("FormsPassReset").ToString()
                    Return True
                End If
            End If
            If CountFailure Then Session("LoginFailureCount") += 1
            Return False
        End Function

        ' Forms authentication is the whole logon here, so the session is authenticated at once.
        Public Shared Sub QueryFormsAuthenticationOptions()
            HttpContext.Current.Session("Authenticated") = "True"
            HttpContext.Current.Response.Redirect("/", True)
        End Sub

        ' Mono's SmtpClient does not read web.config's mail settings: the system settings name the server.
        Public Shared Sub SendFailedLoginAttemptAlert(ByVal UserID As String, ByVal AuthenticationType As String)
            Dim Session = HttpContext.Current.Session
            Dim Description As String = "Failed " & AuthenticationType & " login for UserID '" & UserID & "' from the IP Address '" & Common.GetIPAddress() & "'."
            Audit.AddAuditing("Login Attempt Failed", Description, 0, 0)
            Using Client As New SmtpClient(Session("SmtpServer"), Session("SmtpPort"))
                Client.Send(Session("AlertEmailAddress"), Session("AlertEmailAddress"), "Failed login attempt", Description)
            End Using
        End Sub
    End Class
End Namespace
