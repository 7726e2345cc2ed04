Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the started site as a browser does: keeps the session cookie, follows redirects, and
''' posts a page's form back with every field as the page holds it (view state included), changed
''' as the user would change it.
''' </summary>
Public Class Browser
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer}) With {.BaseAddress = New Uri("http://127.0.0.1:8080/")}
    Private address As Uri
    Public Html As String

    Public Function Open(ByVal path As String) As String
        Return Receive(client.GetAsync(path).Result)
    End Function

    ''' <summary>The value that a field of the form holds now, as the browser would send it.</summary>
    Public Function Field(ByVal name As String) As String
        Dim value As String = Nothing
        FormFields().TryGetValue(name, value)
        Return value
    End Function

    ''' <summary>Presses a submit button after setting the fields given as name, value pairs (Nothing unticks a box).</summary>
    Public Function Click(ByVal button As String, ByVal ParamArray changes() As String) As String
        Dim fields As Dictionary(Of String, String) = FormFields()
        fields(button) = Regex.Match(Html, "name=""" & button & """[^>]*value=""([^""]*)""").Groups(1).Value
        Return Post(fields, changes)
    End Function

    ''' <summary>Picks a value in a list that posts back on change.</summary>
    Public Function Change(ByVal list As String, ByVal value As String) As String
        Dim fields As Dictionary(Of String, String) = FormFields()
        fields("__EVENTTARGET") = list
        Return Post(fields, list, value)
    End Function

    Private Function Post(ByVal fields As Dictionary(Of String, String), ByVal ParamArray changes() As String) As String
        For i As Integer = 0 To changes.Length - 1 Step 2
            If changes(i + 1) Is Nothing Then fields.Remove(changes(i)) Else fields(changes(i)) = changes(i + 1)
        Next
        Dim action As String = WebUtility.HtmlDecode(Regex.Match(Html, "<form[^>]*action=""([^""]*)""").Groups(1).Value)
        Return Receive(client.PostAsync(New Uri(address, action), New FormUrlEncodedContent(fields)).Result)
    End Function

    Private Function Receive(ByVal response As HttpResponseMessage) As String
        address = response.RequestMessage.RequestUri
        Html = response.Content.ReadAsStringAsync().Result
        Assert.True(response.IsSuccessStatusCode, Html)
        Return Html
    End Function

    ''' <summary>Loads every image that the page shows, its src resolved against the page's address as a browser resolves it.</summary>
    Public Sub LoadImages()
        For Each img As Match In Regex.Matches(Html, "<img[^>]*\ssrc=""([^""]*)""")
            Dim response As HttpResponseMessage = client.GetAsync(New Uri(address, WebUtility.HtmlDecode(img.Groups(1).Value))).Result
            Assert.True(response.IsSuccessStatusCode AndAlso response.Content.Headers.ContentType.MediaType.StartsWith("image/"), img.Value & " did not load")
        Next
    End Sub

    ''' <summary>The form's fields as the browser would send them before any change.</summary>
    Private Function FormFields() As Dictionary(Of String, String)
        Dim fields As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(Html, "<input[^>]*>")
            Dim name As String = Attribute(input.Value, "name")
            Dim type As String = Attribute(input.Value, "type")
            If name = "" OrElse type = "submit" OrElse (type = "checkbox" AndAlso Not input.Value.Contains("checked")) Then Continue For
            fields(name) = Attribute(input.Value, "value")
        Next
        For Each list As Match In Lists()
            Dim options As MatchCollection = Regex.Matches(list.Groups(2).Value, "<option[^>]*>")
            Dim chosen = options.Cast(Of Match)().FirstOrDefault(Function(o) o.Value.Contains("selected"))
            If chosen Is Nothing AndAlso options.Count > 0 Then chosen = options(0)
            If chosen IsNot Nothing Then fields(list.Groups(1).Value) = Attribute(chosen.Value, "value")
        Next
        For Each area As Match In Regex.Matches(Html, "<textarea[^>]*name=""([^""]*)""[^>]*>(.*?)</textarea>", RegexOptions.Singleline)
            fields(area.Groups(1).Value) = WebUtility.HtmlDecode(area.Groups(2).Value)
        Next
        Return fields
    End Function

    ''' <summary>The values that a list offers.</summary>
    Public Function Options(ByVal list As String) As List(Of String)
        Dim items As String = Lists().Cast(Of Match)().Single(Function(l) l.Groups(1).Value = list).Groups(2).Value
        Return Regex.Matches(items, "<option[^>]*>").Select(Function(o) Attribute(o.Value, "value")).ToList()
    End Function

    Private Function Lists() As MatchCollection
        Return Regex.Matches(Html, "<select[^>]*name=""([^""]*)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
    End Function

    Private Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(tag, "\s" & name & "=""([^""]*)""").Groups(1).Value)
    End Function
End Class
