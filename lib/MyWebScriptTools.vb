Imports System.Web
Imports System.Web.UI

Namespace MyWebScriptTools

    Public Class ScriptTool

        ''' <summary>
        ''' Closes the browser window of the current page when it loads, without a message.
        ''' </summary>
        Public Shared Sub CloseWebPageNoMsg()
            Dim pg As Page = CType(HttpContext.Current.Handler, Page)
            pg.ClientScript.RegisterStartupScript(GetType(ScriptTool), "CloseWebPageNoMsg", "window.close();", True)
        End Sub

    End Class

    Public Class WebMsgBox

        ''' <summary>
        ''' Shows the message in an alert box when the current page loads.
        ''' </summary>
        Public Shared Sub Show(ByVal parMessage As String)
            Dim pg As Page = CType(HttpContext.Current.Handler, Page)
            Dim strJs As String = "alert('" & HttpUtility.JavaScriptStringEncode(parMessage) & "');"
            pg.ClientScript.RegisterStartupScript(GetType(WebMsgBox), "WebMsgBox", strJs, True)
        End Sub

    End Class

End Namespace
