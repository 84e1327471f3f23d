Imports System.Web

Namespace MySessionTools

    ''' <summary>
    ''' The signed-in user's working year, month and name, kept in Session by the sign-in.
    ''' </summary>
    Public Class SessionManager

        Public Shared ReadOnly Property Default_Year As Integer
            Get
                Return CInt(HttpContext.Current.Session("Default_Year"))
            End Get
        End Property

        Public Shared ReadOnly Property Default_Month As Integer
            Get
                Return CInt(HttpContext.Current.Session("Default_Month"))
            End Get
        End Property

        Public Shared ReadOnly Property Login_UserName As String
            Get
                Return CStr(HttpContext.Current.Session("Login_UserName"))
            End Get
        End Property

    End Class

End Namespace
