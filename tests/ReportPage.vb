' Test helper: drives the report page over HTTP as a browser does (GET, then postbacks with the
' form's fields), dismisses its message boxes on the Xvfb display, and loads and reads the database
' with psql. start.sh must have started everything.
Public Module ReportPage
    Public Const Url As String = "http://127.0.0.1:8080/Rpt_VentasGlobales.aspx"
    Private ReadOnly Client As New HttpClient With {.Timeout = TimeSpan.FromMinutes(3)}

    Public Function Open() As String
        Return Client.GetStringAsync(Url).Result
    End Function

    ' Posts the form back as the page rendered it, with __EVENTTARGET, __EVENTARGUMENT and the
    ' changed fields given as name, value pairs.
    Public Function Post(page As String, target As String, argument As String, ParamArray changes As String()) As String
        Dim fields = FormFields(page)
        fields("__EVENTTARGET") = target
        fields("__EVENTARGUMENT") = argument
        For i = 0 To changes.Length - 1 Step 2
            fields(changes(i)) = changes(i + 1)
        Next
        Dim response = Client.PostAsync(Url, New FormUrlEncodedContent(fields)).Result
        Dim html = response.Content.ReadAsStringAsync().Result
        Assert.True(response.IsSuccessStatusCode, html)
        Assert.DoesNotContain("Server Error", html)
        Return html
    End Function

    ' The same postback, pressing Return on each message box the page shows meanwhile (the request
    ' waits until it is dismissed); shown tells whether there was one.
    Public Function PostAnswering(ByRef shown As Boolean, page As String, target As String, argument As String, ParamArray changes As String()) As String
        Dim request = Task.Run(Function() Post(page, target, argument, changes))
        shown = False
        While Not request.Wait(200)
            If Run("xdotool", "search --onlyvisible --name RptGlobalesRensalix") <> "" Then
                Run("xdotool", "key Return")
                shown = True
            End If
        End While
        Return request.Result
    End Function

    Public Function FormFields(page As String) As Dictionary(Of String, String)
        Dim fields As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(page, "<input ([^>]*)>")
            Dim attributes = Regex.Matches(input.Groups(1).Value, "(\w+)=""([^""]*)""").ToDictionary(
                Function(m) m.Groups(1).Value, Function(m) WebUtility.HtmlDecode(m.Groups(2).Value))
            If attributes.ContainsKey("name") AndAlso attributes.GetValueOrDefault("type") <> "submit" Then
                fields(attributes("name")) = attributes.GetValueOrDefault("value", "")
            End If
        Next
        For Each list As Match In Regex.Matches(page, "<select name=""(\w+)""[\s\S]*?</select>")
            fields(list.Groups(1).Value) = Regex.Match(list.Value, "<option selected=""selected"" value=""([^""]*)""").Groups(1).Value
        Next
        Return fields
    End Function

    Public Function Text(page As String, id As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(page, "id=""" & id & """[^>]*>([^<]*)<").Groups(1).Value)
    End Function

    ' The rows of a grid: the row's style first, then the text of each cell that is rendered.
    Public Function Rows(page As String, grid As String) As List(Of String())
        Dim table = Regex.Match(page, "<table[^>]*id=""" & grid & """[\s\S]*?</table>").Value
        Return Regex.Matches(table, "<tr([^>]*)>([\s\S]*?)</tr>").Skip(1).Select(
            Function(row) {row.Groups(1).Value}.Concat(Regex.Matches(row.Groups(2).Value, "<td[^>]*>([\s\S]*?)</td>").Select(
                Function(cell) WebUtility.HtmlDecode(Regex.Replace(cell.Groups(1).Value, "<[^>]*>", "")))).ToArray()).ToList()
    End Function

    ' The page method behind the chart: its two strings, day labels and amounts.
    Public Function ChartData(month As String) As String()
        Dim body As New StringContent("{""parameter1"":""" & month & """}", Encoding.UTF8, "application/json")
        Dim json = Client.PostAsync(Url & "/getChartData", body).Result.Content.ReadAsStringAsync().Result
        Return JsonDocument.Parse(json).RootElement.GetProperty("d").EnumerateArray().Select(Function(e) e.GetString()).ToArray()
    End Function

    ' Loads db/schema.sql again, then the test's own statements.
    Public Sub LoadData(statements As String)
        Dim folder = AppContext.BaseDirectory
        While Not File.Exists(Path.Combine(folder, "db", "schema.sql"))
            folder = Path.GetDirectoryName(folder.TrimEnd("/"c))
        End While
        Sql(File.ReadAllText(Path.Combine(folder, "db", "schema.sql")) & statements)
    End Sub

    Public Function Sql(statements As String) As String
        Return Run("psql", "-X -q -At -v ON_ERROR_STOP=1 -h 127.0.0.1 -U rpt -d conciliacion_qv", statements)
    End Function

    Private Function Run(program As String, arguments As String, Optional input As String = "") As String
        Dim start As New ProcessStartInfo(program, arguments) With {.RedirectStandardInput = True, .RedirectStandardOutput = True}
        start.Environment("PGPASSWORD") = "rpt"
        start.Environment("DISPLAY") = ":99"
        Using child = Process.Start(start)
            child.StandardInput.Write(input)
            child.StandardInput.Close()
            Dim output = child.StandardOutput.ReadToEnd()
            child.WaitForExit()
            Return output.Trim()
        End Using
    End Function
End Module
