Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

' Serves a copy of the site with a database of its own on ports of its own, once for all the tests,
' and drives the page over HTTP as a browser does.
Public Class Site
    Implements IDisposable

    ''' <summary>
    ''' The server's output goes to Folder &amp; ".log", and Mailed searches that file.
    ''' </summary>
    Const Folder As String = "/tmp/security-tests"
    ' sha256sum of the salt "salt" followed by the password "secret".
    Const Hash As String = "'salt', 'bede90386d450cea8b77b822f8887065e4e5abf132c2f9dccfcc7fbd4cba5e35'"
    ''' <summary>
    ''' The bash process, which exec replaces with the site's start script, so killing its Id stops
    ''' the server.
    ''' </summary>
    Private ReadOnly Server As Process

    Public Sub New()
        ' Each run builds the project, copies src fresh and rebuilds the database from
        ' Security.sql. It then points SmtpPort at 18025 before starting the site.
        Server = Process.Start(New ProcessStartInfo("bash", "-c ""export SITE=" & Folder & " PORT=18080 && dotnet build src/App.vbproj && rm -rf $SITE && cp -r src $SITE && cd $SITE/App_Data && rm -f Security.db && sqlite3 Security.db < Security.sql" &
            " && sqlite3 Security.db 'UPDATE SystemSettings SET SmtpPort = 18025' && cd - && exec ./start > $SITE.log 2>&1""") With {
            .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory & "/../../../..", .UseShellExecute = False})
        ' Polls the page once a second. A WebException is swallowed only while the server is still
        ' running and fewer than 300 tries have been made, so an exited server or the last failure
        ' fails the fixture.
        For Second As Integer = 1 To 300
            Try
                Open(New CookieContainer())
                Exit For
            Catch ex As WebException When Not Server.HasExited And Second < 300
                Threading.Thread.Sleep(1000)
            End Try
        Next
        ' All three accounts share one salt and hash, so "secret" signs in as any of them. Only
        ' bob has ResetPasswordFirstLogon set.
        Sql("INSERT INTO UserAccounts (UserID, Salt, PasswordHash, ResetPasswordFirstLogon) VALUES ('alice', " & Hash & ", 0), ('bob', " & Hash & ", 1), ('carol', " & Hash & ", 0)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stops the server: the server process has replaced bash under this Id.
        Process.Start("kill", Server.Id).WaitForExit()
        Server.WaitForExit()
    End Sub

    Public Function Sql(ByVal Statement As String) As String
        ' The statement goes to sqlite3 inside double quotes, so it may hold single-quoted SQL
        ' literals but no double quotes. Trim lets a count compare as "1".
        Dim Query As Process = Process.Start(New ProcessStartInfo("sqlite3", Folder & "/App_Data/Security.db """ & Statement & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Return Query.StandardOutput.ReadToEnd().Trim()
    End Function

    ' Each test starts from the default settings, changed as it says; a new session reads them.
    Public Sub Settings(ByVal Changes As String)
        ' Leaves one settings row with only SmtpPort set and the other columns at their defaults.
        ' It also empties the allowed ranges so every address gets in. Changes run last, so they
        ' alter this new row.
        Sql("DELETE FROM SystemSettings; INSERT INTO SystemSettings (SmtpPort) VALUES (18025); DELETE FROM AllowedIPRanges; " & Changes)
    End Sub

    Public Function Mailed(ByVal Text As String) As Boolean
        ' Gives the server a second to write the alert to the log before the log is read.
        Threading.Thread.Sleep(1000)
        Return File.ReadAllText(Folder & ".log").Contains(Text)
    End Function

    ' The page, or "-> " and the address that it sends the browser to.
    Public Function Open(ByVal Jar As CookieContainer, Optional ByVal Form As String = Nothing) As String
        Dim Request As HttpWebRequest = WebRequest.Create("http://127.0.0.1:18080/logins/forms/login.aspx?HandshakeRequestID=h1")
        Request.CookieContainer = Jar
        ' Redirects are not followed, so the test can check the Location header itself.
        Request.AllowAutoRedirect = False
        If Form IsNot Nothing Then
            Request.Method = "POST"
            Request.ContentType = "application/x-www-form-urlencoded"
            Using Body As New StreamWriter(Request.GetRequestStream())
                Body.Write(Form)
            End Using
        End If
        Using Response As HttpWebResponse = Request.GetResponse()
            If Response.Headers("Location") IsNot Nothing Then Return "-> " & Response.Headers("Location")
            Return New StreamReader(Response.GetResponseStream()).ReadToEnd()
        End Using
    End Function

    Public Function SignIn(ByVal User As String, ByVal Password As String, Optional ByVal Jar As CookieContainer = Nothing) As String
        If Jar Is Nothing Then Jar = New CookieContainer()
        Dim Page As String = Open(Jar)
        ' The user and password are sent unescaped, so "+Alice" arrives as " Alice".
        Dim Form As String = "__EVENTTARGET=LogonButton&__EVENTARGUMENT=&UserID=" & User & "&Password=" & Password
        For Each Field As String In {"__VIEWSTATE", "__EVENTVALIDATION"}
            ' Copies each hidden field's value from the page, escaped because view state can
            ' contain +, / and =.
            Form &= "&" & Field & "=" & Uri.EscapeDataString(Regex.Match(Page, Field & """ value=""([^""]*)").Groups(1).Value)
        Next
        ' The POST uses the same jar, so it carries the session cookie from the GET that loaded
        ' the form.
        Return Open(Jar, Form)
    End Function
End Class

''' <summary>
''' IClassFixture gives every test one shared Site, and each test resets the settings it needs
''' first.
''' </summary>
Public Class LoginTests
    Implements IClassFixture(Of Site)

    Const ResetPage As String = "-> /logins/forms/resetpassword.aspx?HandshakeRequestID=h1"
    Private ReadOnly Site As Site

    Public Sub New(ByVal Site As Site)
        Me.Site = Site
    End Sub

    <Fact>
    Public Sub PageOpensWithTheSettings()
        Site.Settings("UPDATE SystemSettings SET PageTitle = 'A & B', DialogTitle = 'Hi', DialogLogoFileName = 'my.png', BackgroundFileName = 'bg.jpg'")
        Dim Page As String = Site.Open(New CookieContainer())
        Assert.Matches("<title>\s*A &amp; B\s*</title>", Page)
        Assert.Contains(">Hi</span>", Page)
        Assert.Contains("src=""/images/logos/my.png""", Page)
        Assert.Contains("url('/images/logos/bg.jpg')", Page)
        Assert.Contains(".dialog {", Page)
    End Sub

    <Fact>
    Public Sub PageLoadGuardsRedirect()
        Dim Outside As String = "INSERT INTO AllowedIPRanges VALUES ('10.0.0.1', '10.0.0.9')"
        ' Each row holds a settings change and the start of the response expected on a new
        ' session.
        Dim Cases As String(,) = {
            {"UPDATE SystemSettings SET BuildNo = ''", "-> /"},
            {Outside, "-> /error/blockedipaddress.aspx"},
            {Outside & "; UPDATE SystemSettings SET DeniedIPAuthOption = '19'", "-> /logins/saml.aspx"},
            {Outside & ", ('127.0.0.0', '127.0.0.1')", "<!DOCTYPE html>"},
            {"UPDATE SystemSettings SET SystemWideAuthenticationOption = '19'", "-> /logins/saml.aspx"},
            {"UPDATE SystemSettings SET SystemWideAuthenticationOption = '19', BruteForceAttempts = 0", "-> /error/bruteforcelockout.aspx"}}
        For i As Integer = 0 To Cases.GetLength(0) - 1
            Site.Settings(Cases(i, 0))
            Assert.StartsWith(Cases(i, 1), Site.Open(New CookieContainer()))
        Next
    End Sub

    <Fact>
    Public Sub RightPasswordSignsIn()
        Site.Settings("")
        Assert.Equal("-> /", Site.SignIn("+Alice", "secret"))
        ' The LIKE pattern matches the quoted, lowercase UserID inside the description.
        Assert.Equal("1", Site.Sql("SELECT count(*) FROM Auditing WHERE Activity = 'Login Attempt Succeeded' AND Description LIKE '%''alice''%'"))
        Assert.NotEqual("", Site.Sql("SELECT LastLoginDate FROM UserAccounts WHERE UserID = 'alice'"))
    End Sub

    <Fact>
    Public Sub PasswordResetsGoToTheResetPage()
        Site.Settings("")
        Assert.Equal(ResetPage, Site.SignIn("bob", "secret"))
        ' A FormsPassReset date of today sends carol to the reset page, while tomorrow's date does
        ' not.
        Site.Sql("UPDATE UserAccounts SET FormsPassReset = date('now', 'localtime') WHERE UserID = 'carol'")
        Assert.Equal(ResetPage, Site.SignIn("carol", "secret"))
        Site.Settings("UPDATE SystemSettings SET DisableFormsPasswordResets = 'True'")
        Assert.Equal("-> /", Site.SignIn("carol", "secret"))
        Site.Settings("")
        Site.Sql("UPDATE UserAccounts SET FormsPassReset = date('now', 'localtime', '+1 day') WHERE UserID = 'carol'")
        Assert.Equal("-> /", Site.SignIn("carol", "secret"))
    End Sub

    <Fact>
    Public Sub WrongPasswordOrUnknownUserFails()
        Site.Settings("")
        For Each User As String In {"alice", "nobody"}
            Assert.Contains("color:Red;"">Status: Incorrect UserName or Password", Site.SignIn(User, "wrong"))
            ' The count is 1 because the fixture's database is fresh and no other test fails a
            ' login for these users.
            Assert.Equal("1", Site.Sql("SELECT count(*) FROM Auditing WHERE Activity = 'Login Attempt Failed' AND Description LIKE '%''" & User & "''%'"))
            Assert.True(Site.Mailed("'" & User & "'"))
        Next
    End Sub

    <Fact>
    Public Sub FailureThatReachesTheLimitLocksOut()
        ' With a limit of 2, the second failure in the same session redirects to the lockout page.
        Site.Settings("UPDATE SystemSettings SET BruteForceAttempts = 2")
        Dim Jar As New CookieContainer()
        Assert.Contains("Status: Incorrect", Site.SignIn("mallory", "wrong", Jar))
        ' The shared jar keeps one session, so LoginFailureCount grows from 1 to 2.
        Assert.Equal("-> /error/bruteforcelockout.aspx", Site.SignIn("mallory", "wrong", Jar))
    End Sub

    <Fact>
    Public Sub EmptyPasswordDoesNothing()
        Site.Settings("")
        ' An empty password leaves the status label empty, writes no audit row and sends no alert.
        Assert.Contains("<span id=""StatusLabel""></span>", Site.SignIn("erin", ""))
        Assert.Equal("0", Site.Sql("SELECT count(*) FROM Auditing WHERE Description LIKE '%''erin''%'"))
        Assert.False(Site.Mailed("'erin'"))
    End Sub
End Class
