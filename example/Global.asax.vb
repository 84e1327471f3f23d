Imports System.Configuration
Imports System.Web

''' <summary>
''' Stand-in for the larger program's sign-in: every new session is signed in as the configured user, working
''' in today's year and month.
''' </summary>
Public Class GlobalApplication
    Inherits HttpApplication

    Protected Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        Session("Default_Year") = Today.Year
        Session("Default_Month") = Today.Month
        Session("Login_UserName") = ConfigurationManager.AppSettings("LoginUserName")
    End Sub

End Class
