''' <summary>
''' Drives the record selector on the running site (tests/run.sh starts it) the way a browser does:
''' a GET with the query string, then post-backs that send the form's state and text fields back
''' with the control that posts.
''' </summary>
Public Class Browser
    Private Const Page As String = "http://127.0.0.1:8080/UserControls/RecordSelector.aspx?"
    Private ReadOnly _client As New HttpClient(New HttpClientHandler() With {.CookieContainer = New CookieContainer()})
    Private _url As String
    Public Html As String

    ' Opens the selector on the sample table; each change is "name=value".
    Public Sub Open(ByVal ParamArray changes() As String)
        Dim parameters As New Dictionary(Of String, String) From {
            {"Query", "select Id, Name, Amount, Joined from Customers"}, {"RowReturned", "Row"},
            {"SessionDatafields", "Picked"}, {"MultiSelection", "False"}, {"visibleColumns", "N"},
            {"hideColumnsGrid", "N"}, {"datafields", "Id|Name"}, {"autoPostBack", "False"},
            {"DialogHeight", "500"}, {"DialogWidth", "600"}}
        Apply(parameters, changes)
        _url = Page & String.Join("&", parameters.Select(Function(p) p.Key & "=" & Uri.EscapeDataString(p.Value)))
        Html = _client.GetStringAsync(_url).Result
    End Sub

    ' Posts the form back with its text fields as they stand, changed by the given "name=value" fields.
    Public Sub Post(ByVal ParamArray fields() As String)
        Dim form As New Dictionary(Of String, String)
        For Each hidden As Match In Regex.Matches(Html, "name=""(__VIEWSTATE|__EVENTVALIDATION)"" id=""\w+"" value=""([^""]*)""")
            form(hidden.Groups(1).Value) = hidden.Groups(2).Value
        Next
        For Each box As Match In Regex.Matches(Html, "<input type=""text""(?: value=""([^""]*)"")?[^>]*? name=""([^""]+)""")
            form(box.Groups(2).Value) = WebUtility.HtmlDecode(box.Groups(1).Value)
        Next
        Apply(form, fields)
        Dim response As HttpResponseMessage = _client.PostAsync(_url, New FormUrlEncodedContent(form)).Result
        Html = response.Content.ReadAsStringAsync().Result
        Assert.True(response.IsSuccessStatusCode, Html)
    End Sub

    ' The labels of the search fields, a row of the field table to a string.
    Public Function FieldRows() As String()
        Dim container As String = Regex.Match(Html, "<table id=""uxContainer"">.*?</table>", RegexOptions.Singleline).Value
        Return Regex.Matches(container, "<tr>.*?</tr>", RegexOptions.Singleline).Select(
            Function(row) String.Join(",", Regex.Matches(row.Value, "<span[^>]*>([^<]*)</span>").Select(Function(label) label.Groups(1).Value))).ToArray()
    End Function

    ' The texts of the grid's column with this header, row by row.
    Public Function Column(ByVal header As String) As String()
        Dim index As Integer = Regex.Matches(Html, "<th[^>]*>([^<]*)</th>").Select(Function(th) th.Groups(1).Value).ToList().IndexOf(header)
        Return Regex.Matches(Html, "<tr>\s*<td><input type=""image"".*?</tr>", RegexOptions.Singleline).Select(
            Function(row) Regex.Matches(row.Value, "<td>(.*?)</td>")(index).Groups(1).Value).ToArray()
    End Function

    ' The text of the label with this id, Nothing when it is not rendered.
    Public Function Label(ByVal id As String) As String
        Dim found As Match = Regex.Match(Html, "<span id=""" & id & """[^>]*>([^<]*)<")
        Return If(found.Success, found.Groups(1).Value, Nothing)
    End Function

    Private Shared Sub Apply(ByVal values As Dictionary(Of String, String), ByVal changes() As String)
        For Each change As String In changes
            Dim parts() As String = change.Split("="c, 2)
            values(parts(0)) = parts(1)
        Next
    End Sub
End Class
