' Drives the site that run.sh started as a browser does: one session's cookies, and each postback carrying the page's own
' hidden fields and the form's selected values, changed by the fields that the test gives.
Public Class Browser
    Public Const Site As String = "http://127.0.0.1:8080/Inventory/"
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
    Private pageUrl As String
    Public Html As String
    Public Response As HttpResponseMessage

    Public Sub New()
        client.DefaultRequestHeaders.UserAgent.ParseAdd("Mozilla/5.0 (X11; Linux x86_64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/120.0 Safari/537.36")
    End Sub

    Public Function Open(page As String) As String
        pageUrl = Site & page
        Return Read(client.GetAsync(pageUrl).Result)
    End Function

    ' fields: "name=value", a later one replacing an earlier one of that name; "chk=N" once per ticked inventory.
    Public Function PostBack(target As String, ParamArray fields() As String) As String
        Dim form As New Dictionary(Of String, String) From {{"__EVENTTARGET", target}}
        For Each tag As Match In Regex.Matches(Html, "<input type=""(?:hidden|text)""[^>]*>")
            Dim name As String = Regex.Match(tag.Value, "name=""(\w+)""").Groups(1).Value
            If name <> "__EVENTTARGET" Then form(name) = WebUtility.HtmlDecode(Regex.Match(tag.Value, "value=""([^""]*)""").Groups(1).Value)
        Next
        For Each m As Match In Regex.Matches(Html, "<select name=""(\w+)"".*?</select>", RegexOptions.Singleline)
            form(m.Groups(1).Value) = Selected(m.Value, m.Groups(1).Value).Split("="c)(0)
        Next
        Dim pairs As New List(Of KeyValuePair(Of String, String))
        For Each field As String In fields
            Dim name As String = field.Split("="c)(0)
            form.Remove(name)
            If name <> "chk" Then pairs.RemoveAll(Function(pair) pair.Key = name)
            pairs.Add(New KeyValuePair(Of String, String)(name, field.Split("="c)(1)))
        Next
        pairs.AddRange(form)
        Return Read(client.PostAsync(pageUrl, New FormUrlEncodedContent(pairs)).Result)
    End Function

    Private Function Read(answer As HttpResponseMessage) As String
        Response = answer
        Html = answer.Content.ReadAsStringAsync().Result
        Assert.True(answer.StatusCode = HttpStatusCode.OK, Regex.Replace(Html, "<[^>]*>", ""))
        Return Html
    End Function

    ' The result table's group and department rows and material codes in order, e.g. "Group :อาหาร|Dept :ผัก|V001".
    Public Shared Function Rows(html As String) As String
        Return String.Join("|", Regex.Matches(html, "<b>([^<]*)</b>|<td style=""text-align:left;"">(?:<a [^>]*>)?([A-Z]\d{3})<").Select(Function(m) m.Groups(1).Value & m.Groups(2).Value))
    End Function

    ' The texts of the cells of the table row holding code.
    Public Shared Function Cells(html As String, code As String) As String()
        Dim row As String = html.Split("<tr").First(Function(r) r.Contains(">" & code & "<"))
        Return Regex.Matches(row, "<td[^>]*>(.*?)</td>").Select(Function(m) Regex.Replace(m.Groups(1).Value, "<[^>]*>", "")).ToArray()
    End Function

    ' The value and text of the selected option of a drop-down list, as a browser posts it: the first when none is.
    Public Shared Function Selected(html As String, name As String) As String
        Dim list As String = Regex.Match(html, "<select name=""" & name & """.*?</select>", RegexOptions.Singleline).Value
        Dim m As Match = Regex.Match(list, "selected=""selected"" value=""([^""]*)"">([^<]*)<")
        If Not m.Success Then m = Regex.Match(list, "value=""([^""]*)"">([^<]*)<")
        Return m.Groups(1).Value & "=" & m.Groups(2).Value
    End Function

    ' The options of a drop-down list as "value=text|...".
    Public Shared Function Options(html As String, name As String) As String
        Dim list As String = Regex.Match(html, "<select name=""" & name & """.*?</select>", RegexOptions.Singleline).Value
        Return String.Join("|", Regex.Matches(list, "value=""([^""]*)"">([^<]*)<").Select(Function(m) m.Groups(1).Value & "=" & m.Groups(2).Value))
    End Function

    ' Runs SQL on the site's database as the site's own user.
    Public Shared Sub Sql(statement As String)
        Dim client As Process = Process.Start("mariadb", {"-h127.0.0.1", "-P3316", "-ustock", "-pstock", "stockcard", "-e", statement})
        client.WaitForExit()
        Assert.Equal(0, client.ExitCode)
    End Sub
End Class
