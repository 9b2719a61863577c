Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Partial Class logins_forms_login
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Page.IsPostBack = False Then
            ' Session.Timeout is in minutes: 1440 minutes is 24 hours.
            Session.Timeout = 1440

            Dim CompiledStyling As String = Environment.NewLine & Passwordstate.Common.ReturnCSSStyling()

            If Not Session("BackgroundFileName") Is Nothing Then
                If Not Session("BackgroundFileName") = "" Then
                    Dim BackgroundStyle As String = "<style type=""text/css"">body { background: url('/images/logos/" & Session("BackgroundFileName") & "') no-repeat center center fixed; -webkit-background-size: cover; -moz-background-size: cover; -o-background-size: cover; background-size: cover; }</style>"
                    CompiledStyling = CompiledStyling & BackgroundStyle
                End If
            End If

            litHead.Text = CompiledStyling

            ' In VB a missing session entry also compares equal to "", so an unset BuildNo sends
            ' the caller back to the site root.
            If Session("BuildNo") = "" Then Response.Redirect("/")

            'Call the Common File IsIpAddressValid Function to check if the accessing user is from a Valid IP Address
            'Check if the accessing user is from a Valid IP Address 
            Dim DeniedIPAuthOption = HttpContext.Current.Session("DeniedIPAuthOption")

            If Not Passwordstate.Common.IsIpAddressValid(Passwordstate.Common.GetIPAddress()) Then
                'If the accessing user is not from a Valid IP Address
                'then route them to an error page depending on the Authentication Option chosen by the administrator
                HttpContext.Current.Session("IPAddressValid") = "False"
                ' Both options are overwritten with the denied-address option, so the SSO check
                ' further down follows that option for callers not on the allowed list.
                HttpContext.Current.Session("AuthenticateUsingOption") = DeniedIPAuthOption
                HttpContext.Current.Session("SystemWideAuthenticationOption") = DeniedIPAuthOption

                ' Only option "0" blocks. Any other value lets the page go on loading.
                Select Case DeniedIPAuthOption
                    Case "0" ' Block Access
                        HttpContext.Current.Response.Redirect("/error/blockedipaddress.aspx", True)
                End Select
            Else
                HttpContext.Current.Session("IPAddressValid") = "True"
            End If

            'Brute Force Attack Notification 
            If Session("LoginFailureCount") >= Session("BruteForceAttempts") Then
                ' The lockout is checked before the SSO hand-off, so a locked-out caller never
                ' reaches the SAML page.
                HttpContext.Current.Response.Redirect("/error/bruteforcelockout.aspx", True)
            End If


            'If Passwordstate has been integrated with a 3rd part SSO service allow the user to use the external process to be authenticated
            If System.Web.HttpContext.Current.Session("SystemWideAuthenticationOption") = "19" Then
                HttpContext.Current.Response.Redirect("/logins/saml.aspx", True)
            End If

            Page.Title = System.Web.HttpUtility.HtmlEncode(Session("PageTitle"))
            DialogTitleLabel.Text = System.Web.HttpUtility.HtmlEncode(Session("DialogTitle"))

            'Start - Check if Custom Logo is to be used
            'Set the Custom Logo only if it selected
            If Session("DialogLogoFileName").ToString() <> "" Then
                ' DialogLogoFileName must exist in the session. Calling ToString on a missing
                ' entry throws.
                Logo.Attributes("src") = "/images/logos/" & Session("DialogLogoFileName").ToString()
            End If
            'End - Check if Custom Logo is to be used
        End If
    End Sub

    Protected Sub LogonButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LogonButton.Click

        ' An empty password returns without a status message, audit entry or alert.
        If Password.Text = "" Then Exit Sub

        ' The same lowercased, trimmed name is used for authentication, audit, last-login date and
        ' alert, so all of these records agree.
        Dim TrimmedUserName As String = UserID.Text.ToLower().Trim()

        If Passwordstate.Authenticate.AuthenticateUser(TrimmedUserName, Password.Text, True) = True Then
            Session("InitialFormsAuthOkay") = True

            ' Write to log
            Passwordstate.Audit.AddAuditing("Login Attempt Succeeded", "Successful Forms Based login for UserID '" & TrimmedUserName & "' from the IP Address '" & Passwordstate.Common.GetIPAddress() & "'.", 0, 0)

            Passwordstate.User.UpdateLastLoginDate(TrimmedUserName)

            If Session("DisableFormsPasswordResets") = "False" Then

                Dim NumberOfDaysLeft As Integer = 90
                ' DateDiff counts whole days from today to the reset date. A date five days ahead
                ' gives 5, and today or a past date gives 0 or less. With no date set, the default
                ' of 90 never forces a reset.
                If Session("FormsPassReset") <> "" Then NumberOfDaysLeft = DateDiff("d", System.DateTime.Now.Date, Session("FormsPassReset"))

                If Session("ResetPasswordFirstLogon") = True Or NumberOfDaysLeft <= 0 Then
                    ' The HandshakeRequestID is passed on to the reset page. Redirect without a
                    ' second argument also ends the response.
                    Response.Redirect("resetpassword.aspx?HandshakeRequestID=" & System.Web.HttpContext.Current.Request.QueryString("HandshakeRequestID"))
                Else
                    Passwordstate.Authenticate.QueryFormsAuthenticationOptions()
                End If
            Else
                If Session("ResetPasswordFirstLogon") = True Then
                    Response.Redirect("resetpassword.aspx?HandshakeRequestID=" & System.Web.HttpContext.Current.Request.QueryString("HandshakeRequestID"))
                Else
                    Passwordstate.Authenticate.QueryFormsAuthenticationOptions()
                End If
            End If
        Else
            Session("Authenticated") = ""

            Passwordstate.Authenticate.SendFailedLoginAttemptAlert(TrimmedUserName, "Forms Based")

            StatusLabel.Text = "Status: Incorrect UserName or Password"
            StatusLabel.ForeColor = System.Drawing.Color.Red

            ' This is rechecked on each failed attempt, so an attempt that reaches the limit is
            ' sent to the lockout page instead of seeing the status.
            If Session("LoginFailureCount") >= Session("BruteForceAttempts") Then
                System.Web.HttpContext.Current.Response.Redirect("/error/bruteforcelockout.aspx", True)
            End If

        End If
    End Sub

End Class
