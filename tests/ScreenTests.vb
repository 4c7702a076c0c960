Imports Cylaza.Sysatro.CAS.Domain

''' <summary>One test a job of the screen, through the site that run.sh serves on the seed of db/seed.sql.</summary>
Public Class ScreenTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test has its own Screen and session.
    ''' </summary>
    Private ReadOnly _screen As New Screen

    ''' <summary>
    ''' The date that many days from today, written as the screen's date fields show it.
    ''' </summary>
    Private Shared Function Today(ByVal days As Integer) As String
        Return Date.Today.AddDays(days).ToString("dd/MM/yyyy")
    End Function

    <Fact>
    Public Sub OpenScreen_GoesToSignInFirst_ThenShowsTheQueryBackDays()
        _screen.Get(Screen.Page)
        ' Without a session, the page sends the browser to the sign-in handler.
        Assert.Equal("/SignIn.axd", _screen.Address.AbsolutePath)
        _screen.SignIn()
        Assert.Equal("/RadiologyResultCancellation.aspx", _screen.Address.AbsolutePath)
        ' Going by the test's name, the default from date of 30 days back comes from the
        ' query-back days of hospital H1 and outlet O1.
        Assert.Equal(Today(-30), _screen.Field("txtFromDate"))
        Assert.Equal(Today(0), _screen.Field("txtToDate"))
    End Sub

    <Fact>
    Public Sub BillSearch_PadsTheNumber_AndListsItsResultsWithErrorTypesAndMandatoryMark()
        _screen.SignIn()
        _screen.Search("B", "101")
        Assert.Equal({1, 2}, _screen.ListedScans())
        ' The bill number typed as "101" is shown padded to six digits, unlike patient numbers,
        ' which are padded to eight.
        Assert.Equal("000101", _screen.Field("txtSearchType"))
        ' Each listed result has its own error-type list, and every one must carry the Mandatory
        ' mark and the error types read from the database.
        Dim lists = Regex.Matches(_screen.Html, "<select[^>]*cmbErrType[^>]*>.*?</select>", RegexOptions.Singleline)
        Assert.Equal(2, lists.Count)
        For Each list As Match In lists
            Assert.Contains("class=""Mandatory""", list.Value)
            Assert.Contains("<option value=""E2"">Wrong Findings</option>", list.Value)
        Next
    End Sub

    <Fact>
    Public Sub PatientSearch_ListsThePatientsResultsOfEveryDate()
        _screen.SignIn()
        _screen.Search("P", "12")
        ' A patient search is not limited by the date fields, so results of every bill date are
        ' listed.
        Assert.Equal({3, 8}, _screen.ListedScans())
    End Sub

    <Fact>
    Public Sub OrderSearch_ListsTheOrdersResults()
        _screen.SignIn()
        _screen.Search("O", "5001")
        Assert.Equal({1, 2}, _screen.ListedScans())
    End Sub

    <Fact>
    Public Sub BillDateSearch_ListsTheBillsOfBothWholeDays()
        _screen.SignIn()
        ' A date search needs no search value; only the two dates bound it.
        _screen.Search("D", "", "txtFromDate", Today(-5), "txtToDate", Today(-2))
        Assert.Equal({1, 2, 3}, _screen.ListedScans())
    End Sub

    <Fact>
    Public Sub Save_CancelsTheSelectedResults()
        _screen.SignIn()
        _screen.Search("B", "103")
        ' The row's selection, error type, reason and the Save button all go in one post.
        _screen.Post(_screen.SelectRow(4, "E3").Concat({"btSave", "Save"}).ToArray())
        Assert.Contains("ShowError('Info','Result Cancelled Successfully')", _screen.Html)
        ' A cancelled result no longer has an entry date, so the refreshed list drops it.
        Assert.Empty(_screen.ListedScans())
        ' concat_ws joins the values with spaces. The expected text shows the error type's code in
        ' src_errortype, its description in src_errremarks, the typed reason, and the signed-in
        ' user.
        Assert.Equal("E3 Typing Error Wrong side RAD1", Screen.Sql("SELECT concat_ws(' ', src_errortype, src_errremarks, src_reason, src_uscode) FROM result_cancellation WHERE scan_no = 4"))
    End Sub

    <Fact>
    Public Sub Clear_EmptiesTheListAndResetsTypeAndDates()
        _screen.SignIn()
        _screen.Search("D", "", "txtFromDate", Today(-5), "txtToDate", Today(-2), "cmbSearchType", "D")
        ' Setting __EVENTTARGET raises the postback event of btnClear, as a link-style button does
        ' in the browser.
        _screen.Post("__EVENTTARGET", "btnClear")
        Assert.Empty(_screen.ListedScans())
        Assert.Equal("B", _screen.Field("cmbSearchType"))
        Assert.Equal("B", _screen.Field("hidSearchType"))
        Assert.Equal(Today(-30), _screen.Field("txtFromDate"))
        Assert.Equal(Today(0), _screen.Field("txtToDate"))
    End Sub

    <Fact>
    Public Sub Close_ClosesTheWindow()
        _screen.SignIn()
        _screen.Post("CloseButton", "Close")
        Assert.Contains("window.close();", _screen.Html)
    End Sub
End Class

''' <summary>The rules and error paths that the jobs rest on.</summary>
Public Class RuleTests
    Private ReadOnly _screen As New Screen

    <Fact>
    Public Sub Search_WithAnEmptyField_Warns()
        _screen.SignIn()
        ' An empty bill number is caught before any search runs.
        _screen.Search("B", "")
        Assert.Contains("ShowError('Warning','Please Type a Bill number')", _screen.Html)
    End Sub

    <Fact>
    Public Sub Save_WithNothingSelected_Warns()
        _screen.SignIn()
        _screen.Search("O", "5002")
        ' Save with no checked row gives a warning and cancels nothing.
        _screen.Post("btSave", "Save")
        Assert.Contains("ShowError('Warning','Please Select a Result')", _screen.Html)
    End Sub

    <Fact>
    Public Sub Save_WithoutTheMandatoryErrorType_IsRefused()
        _screen.SignIn()
        _screen.Search("O", "5002")
        ' An empty error type on a selected row is refused, because the field is set mandatory,
        ' and nothing is recorded.
        _screen.Post(_screen.SelectRow(3, "").Concat({"btSave", "Save"}).ToArray())
        Assert.Contains("ShowError('Error','Error Type Cannot be empty')", _screen.Html)
        Assert.Equal(0L, Screen.Sql("SELECT count(*) FROM result_cancellation WHERE scan_no = 3"))
    End Sub

    <Fact>
    Public Sub Save_WhereOneResultIsAlreadyTakenBack_KeepsNothing()
        _screen.SignIn()
        _screen.Search("B", "104")
        ' The rows are selected before scan 7 is changed in the database, so the post still names
        ' both scans as the screen listed them.
        Dim rows = _screen.SelectRow(6, "E1").Concat(_screen.SelectRow(7, "E1"))
        Screen.Sql("UPDATE scan_result SET scan_entdate = NULL WHERE scan_no = 7")
        _screen.Post(rows.Concat({"btSave", "Save"}).ToArray())
        Assert.Contains("ShowError('Error','Result Not Cancelled')", _screen.Html)
        Assert.Equal(0L, Screen.Sql("SELECT count(*) FROM result_cancellation WHERE scan_no = 6"))
        _screen.Search("B", "104")
        ' Scan 6 is still entered, so it is listed again. Scan 7 lost its entry date and drops
        ' out.
        Assert.Equal({6}, _screen.ListedScans())
    End Sub

    <Fact>
    Public Sub PatientNumberConvert_PadsToTheStoredEightDigits()
        ' Surrounding spaces are trimmed before padding.
        Assert.Equal("00000012", New PatientBLL().PatientNumberConvert(" 12 "))
    End Sub

    <Fact>
    Public Sub DateStrings_ReadBackWhatIsWritten_AndLeaveTheDateOnNoMatch()
        Dim written As New Date(2026, 3, 4, 13, 5, 6)
        Dim read As Date
        Dim functions As New GenFunction
        ' A 12-hour format with tt, written and read in the invariant culture, gives back the same
        ' date and time.
        functions.ConvertToDate(functions.GetDateString(written, "dd/MM/yyyy hh:mm:ss tt"), read, "dd/MM/yyyy hh:mm:ss tt")
        Assert.Equal(written, read)
        ' Text that does not fit the format leaves the date as it was.
        functions.ConvertToDate("2026-03-04", read, "dd/MM/yyyy")
        Assert.Equal(written, read)
        ' A database NULL gives an empty string.
        Assert.Equal("", functions.GetDateString(DBNull.Value, "dd/MM/yyyy"))
    End Sub
End Class
