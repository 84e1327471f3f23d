Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' A browser's part against the example site that .ci/run starts: gets a page, keeps its form's fields as a
''' browser posts them (no disabled ones, ticked check boxes only), and posts it back with a button's name.
''' </summary>
Public Class PageClient

    Private http As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer})
    Public Html As String
    Public Url As String
    Public Fields As New Dictionary(Of String, String)

    Public Shared ReadOnly Property Site As String
        Get
            Return "http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("ACTPAYEE_WEB_PORT"), "8080") & "/"
        End Get
    End Property

    ''' <summary>
    ''' Another window of the same browser (the same session).
    ''' </summary>
    Public Function Window() As PageClient
        Return New PageClient With {.http = http}
    End Function

    Public Sub Open(ByVal parPath As String)
        Url = Site & parPath
        Load(http.GetAsync(Url).Result)
    End Sub

    ''' <summary>
    ''' Posts the form back, pressing the button whose id ends the name given (none for a plain submit).
    ''' </summary>
    Public Sub Post(Optional ByVal parButton As String = Nothing)
        Dim values As New Dictionary(Of String, String)(Fields)
        If parButton IsNot Nothing Then
            Dim strTag As String = Tag(parButton)
            Assert.True(strTag <> "" AndAlso Not strTag.Contains("disabled"), "no button " & parButton & " to press")
            values(Attr(strTag, "name")) = Attr(strTag, "value")
        End If
        Load(http.PostAsync(Url, New FormUrlEncodedContent(values)).Result)
    End Sub

    ''' <summary>
    ''' The form field whose name ends with the id given.
    ''' </summary>
    Public Function Name(ByVal parId As String) As String
        Return Regex.Match(Html, "name=""([^""]*\$)?" & Regex.Escape(parId) & """").Value.Split(""""c)(1)
    End Function

    ''' <summary>
    ''' The names of the fields whose ids end with the one given, in the page's order (a grid's rows).
    ''' </summary>
    Public Function Names(ByVal parId As String) As String()
        Return Regex.Matches(Html, "name=""([^""]*\$" & Regex.Escape(parId) & ")""").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray
    End Function

    Public Property Field(ByVal parId As String) As String
        Get
            Dim strValue As String = Nothing
            Fields.TryGetValue(Name(parId), strValue)
            Return strValue
        End Get
        Set(ByVal value As String)
            Fields(Name(parId)) = value
        End Set
    End Property

    ''' <summary>
    ''' The tag of the control whose id ends with the one given.
    ''' </summary>
    Public Function Tag(ByVal parId As String) As String
        Return Regex.Match(Html, "<(input|select)[^>]*name=""([^""]*\$)?" & Regex.Escape(parId) & """[^>]*>").Value
    End Function

    Public Function IsDisabled(ByVal parId As String) As Boolean
        Return Tag(parId).Contains("disabled")
    End Function

    Public Function Options(ByVal parId As String) As String()
        Dim m As Match = Regex.Match(Html, "<select[^>]*name=""" & Regex.Escape(Name(parId)) & """[^>]*>(.*?)</select>", RegexOptions.Singleline)
        Return Regex.Matches(m.Groups(1).Value, "value=""([^""]*)""").Cast(Of Match).Select(Function(o) WebUtility.HtmlDecode(o.Groups(1).Value)).ToArray
    End Function

    Private Sub Load(ByVal parResponse As HttpResponseMessage)
        Html = parResponse.Content.ReadAsStringAsync.Result
        Assert.True(parResponse.IsSuccessStatusCode, Html)
        Fields.Clear()
        For Each m As Match In Regex.Matches(Html, "<input[^>]*>")
            Dim strType As String = Attr(m.Value, "type")
            If m.Value.Contains("disabled") OrElse Attr(m.Value, "name") Is Nothing OrElse strType = "submit" OrElse strType = "button" Then Continue For
            If strType = "checkbox" AndAlso Not m.Value.Contains("checked") Then Continue For
            Fields(Attr(m.Value, "name")) = If(Attr(m.Value, "value"), If(strType = "checkbox", "on", ""))
        Next
        For Each m As Match In Regex.Matches(Html, "<select([^>]*)>(.*?)</select>", RegexOptions.Singleline)
            If m.Groups(1).Value.Contains("disabled") Then Continue For
            Dim opt As Match = Regex.Match(m.Groups(2).Value, "<option[^>]*selected[^>]*>")
            If Not opt.Success Then opt = Regex.Match(m.Groups(2).Value, "<option[^>]*>")
            If opt.Success Then Fields(Attr(m.Groups(1).Value, "name")) = Attr(opt.Value, "value")
        Next
    End Sub

    Private Shared Function Attr(ByVal parTag As String, ByVal parName As String) As String
        Dim m As Match = Regex.Match(parTag, "\s" & parName & "=""([^""]*)""")
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value), Nothing)
    End Function

End Class
