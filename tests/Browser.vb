Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

' A browser's part in Web Forms: it keeps the cookies and posts each form back with all its inputs.
Public Class Browser
    ''' <summary>
    ''' The cookie container carries the session cookie from one request to the next, so server-side
    ''' session state survives between calls; pages are given relative to the base address.
    ''' </summary>
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {
        .BaseAddress = New Uri("http://127.0.0.1:8080/"), .Timeout = TimeSpan.FromMinutes(2)}
    ''' <summary>
    ''' Address of the last response after any redirect; Post sends every form back there.
    ''' </summary>
    Private page As Uri
    Public Html As String

    Public Sub Open(address As String)
        Show(client.GetAsync(address).Result)
    End Sub

    Public Sub Post(ParamArray fields() As String)
        Dim form As New Dictionary(Of String, String)
        ' Starts from every text, hidden and password input of the current page, so __VIEWSTATE
        ' and the other hidden fields go back as Web Forms expects; the name/value pairs in fields
        ' then overwrite or add entries.
        For Each input As Match In Regex.Matches(Html, "<input[^>]*>")
            If {"text", "hidden", "password"}.Contains(Attribute(input.Value, "type")) Then form(Attribute(input.Value, "name")) = Attribute(input.Value, "value")
        Next
        For i = 0 To fields.Length - 1 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        Show(client.PostAsync(page, New FormUrlEncodedContent(form)).Result)
    End Sub

    Public Sub Click(imageButton As String, ParamArray fields() As String)
        ' An image button counts as clicked when its name arrives with .x and .y coordinates.
        Post(fields.Concat({imageButton & ".x", "1", imageButton & ".y", "1"}).ToArray())
    End Sub

    ' Follows the link of the grid's row that has a cell with rowText, as its __doPostBack does.
    Public Sub Follow(grid As String, rowText As String, linkText As String)
        ' Matching the whole cell text keeps "2" from picking a row whose cell reads "12"; First
        ' throws when no row matches.
        Dim row = Rows(grid).First(Function(r) r.Contains(">" & rowText & "<"))
        ' The href holds its quotes HTML-encoded, as in
        ' __doPostBack(&#39;target&#39;,&#39;arg&#39;); the two groups become __EVENTTARGET and
        ' __EVENTARGUMENT.
        Dim link = Regex.Match(row, "__doPostBack\(&#39;(.*?)&#39;,&#39;(.*?)&#39;\)"">" & linkText & "<")
        Post("__EVENTTARGET", link.Groups(1).Value, "__EVENTARGUMENT", link.Groups(2).Value)
    End Sub

    Public Function Text(id As String) As String
        Return Regex.Match(Html, "id=""" & id & """[^>]*>(.*?)</span>").Groups(1).Value
    End Function

    Public Function Value(id As String) As String
        Return Attribute(Regex.Match(Html, "<input[^>]*id=""" & id & """[^>]*>").Value, "value")
    End Function

    ' The texts of one column in the grid's data rows, header and pager left out.
    Public Function Cells(grid As String, column As Integer) As List(Of String)
        Dim all = Rows(grid).Select(Function(r) Regex.Matches(r, "<td[^>]*>(.*?)</td>", RegexOptions.Singleline).Select(Function(m) m.Groups(1).Value).ToList()).ToList()
        ' Row 0 is the header; rows whose cell count differs from it, such as a one-cell pager
        ' row, are dropped.
        Return all.Skip(1).Where(Function(r) r.Count = all(0).Count).Select(Function(r) r(column)).ToList()
    End Function

    Private Function Rows(grid As String) As IEnumerable(Of String)
        Dim table = Regex.Match(Html, "<table[^>]*id=""" & grid & """.*?</table>", RegexOptions.Singleline).Value
        Return Regex.Matches(table, "<tr.*?</tr>", RegexOptions.Singleline).Select(Function(m) m.Value)
    End Function

    Private Sub Show(response As HttpResponseMessage)
        page = response.RequestMessage.RequestUri
        Html = response.Content.ReadAsStringAsync().Result
    End Sub

    Private Shared Function Attribute(tag As String, name As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(tag, "\s" & name & "=""([^""]*)""").Groups(1).Value)
    End Function
End Class
