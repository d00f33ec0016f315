' A small browser for the tests: keeps its cookies, follows no redirect by itself, and posts a page's
' form back with its fields and the button pressed, as ASP.NET expects.
Public Class Browser
    Public ReadOnly Cookies As New CookieContainer()
    Private ReadOnly client As HttpClient
    Private ReadOnly site As Site

    Public Sub New(ByVal site As Site)
        Me.site = site
        client = New HttpClient(New HttpClientHandler() With {.CookieContainer = Cookies, .AllowAutoRedirect = False})
    End Sub

    Public Function [Get](ByVal url As String) As Page
        Return Send(New HttpRequestMessage(HttpMethod.Get, New Uri(New Uri(site.Address), url)))
    End Function

    ' The page that a redirect points at.
    Public Function Follow(ByVal page As Page) As Page
        Return [Get](page.Location)
    End Function

    ' Posts the form of the page back with the named button pressed and the given fields (name, value, ...) changed.
    Public Function Click(ByVal page As Page, ByVal button As String, ByVal ParamArray namesAndValues As String()) As Page
        Dim form As Dictionary(Of String, String) = page.Fields()
        For i As Integer = 0 To namesAndValues.Length - 1 Step 2
            form(namesAndValues(i)) = namesAndValues(i + 1)
        Next
        Dim submit As Match = Regex.Match(page.Body, "<input type=""submit"" name=""" & button & """ value=""([^""]*)""")
        If submit.Success Then
            form(button) = WebUtility.HtmlDecode(submit.Groups(1).Value)
        Else
            form(button & ".x") = "1"
            form(button & ".y") = "1"
        End If
        Return Send(New HttpRequestMessage(HttpMethod.Post, page.Url) With {.Content = New FormUrlEncodedContent(form)})
    End Function

    Private Function Send(ByVal request As HttpRequestMessage) As Page
        Using response As HttpResponseMessage = client.SendAsync(request).Result
            Return New Page(request.RequestUri, response)
        End Using
    End Function
End Class

Public Class Page
    Public ReadOnly Url As Uri
    Public ReadOnly Status As HttpStatusCode
    Public ReadOnly Location As String
    Public ReadOnly Body As String
    Public ReadOnly Headers As String

    Public Sub New(ByVal url As Uri, ByVal response As HttpResponseMessage)
        Me.Url = url
        Status = response.StatusCode
        If response.Headers.Location IsNot Nothing Then Location = response.Headers.Location.OriginalString
        Body = response.Content.ReadAsStringAsync().Result
        Headers = response.Headers.ToString() & response.Content.Headers.ToString()
    End Sub

    ' The values that the form posts: text, password and hidden inputs, ticked boxes and selected options.
    Public Function Fields() As Dictionary(Of String, String)
        Dim form As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(Body, "<input [^>]*>")
            Dim type As String = Attribute(input.Value, "type")
            Dim name As String = Attribute(input.Value, "name")
            If type = "text" OrElse type = "password" OrElse type = "hidden" OrElse (type = "checkbox" AndAlso input.Value.Contains("checked")) Then
                form(name) = If(Attribute(input.Value, "value"), "")
            End If
        Next
        For Each selectList As Match In Regex.Matches(Body, "<select name=""([^""]*)""[\s\S]*?</select>")
            Dim selected As Match = Regex.Match(selectList.Value, "<option selected=""selected"" value=""([^""]*)""")
            form(selectList.Groups(1).Value) = WebUtility.HtmlDecode(selected.Groups(1).Value)
        Next
        Return form
    End Function

    ' The value of a text box of the page.
    Public Function Field(ByVal name As String) As String
        Return Fields()(name)
    End Function

    Private Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        Dim found As Match = Regex.Match(tag, " " & name & "=""([^""]*)""")
        Return If(found.Success, WebUtility.HtmlDecode(found.Groups(1).Value), Nothing)
    End Function
End Class
