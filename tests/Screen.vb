''' <summary>A browser on the screen as the site serves it: posts the page's own form fields back, with its session cookie.</summary>
Public Class Screen
    ''' <summary>
    ''' Every test needs the site listening on this local address.
    ''' </summary>
    Public Const Site As String = "http://127.0.0.1:8080/"
    Public Const Page As String = Site & "RadiologyResultCancellation.aspx"
    ''' <summary>
    ''' One cookie container per Screen keeps the session cookie, so the sign-in lasts for all of
    ''' that Screen's later requests.
    ''' </summary>
    Private ReadOnly _client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
    Public Property Html As String
    Public Property Address As Uri

    ''' <summary>
    ''' HttpClient follows redirects, so Html and Address describe the page where the request ended.
    ''' </summary>
    Public Sub [Get](ByVal url As String)
        Answer(_client.GetAsync(url).Result)
    End Sub

    Public Sub SignIn()
        [Get](Page)
        ' An unsigned Get of the page ends on the sign-in form, whose address carries the
        ' ReturnUrl. Posting the codes there stores them in the session and redirects back to the
        ' page.
        Answer(_client.PostAsync(Address, Form("UserCode", "RAD1", "HoCode", "H1", "OutletCode", "O1")).Result)
    End Sub

    ''' <summary>Posts the form as the page left it, with these names set to these values (Nothing leaves a name out).</summary>
    Public Sub Post(ByVal ParamArray changes() As String)
        Dim fields As Dictionary(Of String, String) = FormFields()
        ' The changes come in name/value pairs, so an odd count fails on the missing value. A
        ' later pair overrides an earlier pair with the same name.
        For i As Integer = 0 To changes.Length - 1 Step 2
            fields(changes(i)) = changes(i + 1)
        Next
        ' The post always goes to the page itself, not to the last address.
        Answer(_client.PostAsync(Page, New FormUrlEncodedContent(fields.Where(Function(f) f.Value IsNot Nothing))).Result)
    End Sub

    Public Sub Search(ByVal type As String, ByVal value As String, ByVal ParamArray changes() As String)
        ' The caller's changes follow the search fields, so they can override them.
        Post({"hidSearchType", type, "txtSearchType", value, "btnrefresh", "Search"}.Concat(changes).ToArray())
    End Sub

    ''' <summary>Selects the listed result of that scan number for cancellation, with this error type.</summary>
    Public Function SelectRow(ByVal scanNo As Integer, ByVal errorType As String) As String()
        ' Finds the hidden scan-number field of that row and strips "hidScanNo" from its name,
        ' leaving the row's name prefix: a field named X$hidScanNo gives X$. First throws if the
        ' scan is not listed.
        Dim row As String = FormFields().First(Function(f) f.Key.EndsWith("$hidScanNo") AndAlso f.Value = scanNo.ToString()).Key.Replace("hidScanNo", "")
        Return {row & "chkSelect", "on", row & "cmbErrType", errorType, row & "txtReason", "Wrong side"}
    End Function

    Public Function Field(ByVal name As String) As String
        Return FormFields()(name)
    End Function

    Public Function ListedScans() As Integer()
        ' Sorted, so tests can compare the listing with a fixed array.
        Return FormFields().Where(Function(f) f.Key.EndsWith("$hidScanNo")).Select(Function(f) CInt(f.Value)).OrderBy(Function(n) n).ToArray()
    End Function

    ''' <summary>The form's fields as a browser would post them: inputs with their values, checked boxes, selected options.</summary>
    Public Function FormFields() As Dictionary(Of String, String)
        Dim fields As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(Html, "<input\b[^>]*>")
            Dim a As Dictionary(Of String, String) = Attributes(input.Value)
            ' An input without a type counts as text, as in a browser.
            Dim type As String = If(a.ContainsKey("type"), a("type"), "text")
            ' AndAlso binds tighter than OrElse, so this reads as a named text or hidden input, or
            ' else a checked checkbox.
            If a.ContainsKey("name") AndAlso {"text", "hidden"}.Contains(type) OrElse type = "checkbox" AndAlso a.ContainsKey("checked") Then
                ' A checked box without a value posts "on", as a browser does.
                fields(a("name")) = If(a.ContainsKey("value"), a("value"), If(type = "checkbox", "on", ""))
            End If
        Next
        For Each list As Match In Regex.Matches(Html, "<select\b([^>]*)>(.*?)</select>", RegexOptions.Singleline)
            Dim options = Regex.Matches(list.Groups(2).Value, "<option\b[^>]*>").Cast(Of Match).Select(Function(o) Attributes(o.Value)).ToList()
            ' As in a browser, the first option marked selected wins, else the first option; a
            ' list with no options posts "".
            Dim chosen = If(options.FirstOrDefault(Function(o) o.ContainsKey("selected")), options.FirstOrDefault())
            fields(Attributes(list.Value)("name")) = If(chosen Is Nothing, "", chosen("value"))
        Next
        Return fields
    End Function

    Private Shared Function Attributes(ByVal tag As String) As Dictionary(Of String, String)
        ' Only the opening tag is scanned, and only double-quoted name="value" attributes, with
        ' HTML entities decoded. A bare attribute such as checked written without a value is not
        ' seen.
        Return Regex.Matches(Regex.Match(tag, "^<\w+[^>]*>").Value, "([\w-]+)=""([^""]*)""").Cast(Of Match) _
            .ToDictionary(Function(m) m.Groups(1).Value, Function(m) WebUtility.HtmlDecode(m.Groups(2).Value))
    End Function

    Private Shared Function Form(ByVal ParamArray pairs() As String) As FormUrlEncodedContent
        ' Integer division drops a trailing name that has no value.
        Return New FormUrlEncodedContent(Enumerable.Range(0, pairs.Length \ 2).Select(Function(i) New KeyValuePair(Of String, String)(pairs(2 * i), pairs(2 * i + 1))))
    End Function

    Private Sub Answer(ByVal response As HttpResponseMessage)
        Html = response.Content.ReadAsStringAsync().Result
        Address = response.RequestMessage.RequestUri
    End Sub

    ''' <summary>Runs SQL on the screen's database; answers the first value.</summary>
    Public Shared Function Sql(ByVal text As String) As Object
        ' ExecuteScalar answers the first column of the first row, or Nothing when there are no
        ' rows. A count(*) comes back as a Long, which is why the tests compare with 0L.
        Using connection As New NpgsqlConnection("Host=127.0.0.1;Database=cas;Username=cas;Password=cas"), command As New NpgsqlCommand(text, connection)
            connection.Open()
            Return command.ExecuteScalar()
        End Using
    End Function
End Class
