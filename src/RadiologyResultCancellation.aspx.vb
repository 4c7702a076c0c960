Imports System.Reflection
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain

Partial Class Radiology_RadiologyResultCancellation
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' One helper instance per page request; every handler uses it for session checks, date
    ''' conversion, client script injection and logging.
    ''' </summary>
    Private _genFun As New GenFunction
    ''' <summary>
    ''' The session check runs before anything else, so no handler work happens without a valid
    ''' session.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        _genFun.CheckSession()
        ' On the first request, the date range and the mandatory-field rules are set once. On
        ' postbacks, only the client widgets are re-initialised, because the posted controls
        ' already keep their values.
        If (Not IsPostBack) Then
            Dim _MasterSettings As Cylaza.Sysatro.CAS.Core.RadiologyParameterDTO
            Dim _MasterSettingsBLL As New Cylaza.Sysatro.CAS.Domain.RadiologyBLL
            _MasterSettings = _MasterSettingsBLL.GetRadiologyParaMeterSettings(Session("HoCode"), Session("OutletCode"))
            ' The default From date lies QueryBackDays days before now. For example, with
            ' QueryBackDays = 7 and today 15/03/2024, the box shows 08/03/2024. The To date is
            ' today.
            txtFromDate.Value = _genFun.GetDateString(DateAdd(DateInterval.Day, (-_MasterSettings.QueryBackDays), Date.Now), "dd/MM/yyyy")
            txtToDate.Value = _genFun.GetDateString(DateTime.Now, "dd/MM/yyyy")
            LoadMandatoryFields()
        Else
            ' A full postback re-renders the page, so the date pickers and the table script are
            ' called again to rebuild their client-side behaviour.
            _genFun.RunScript(Me, "FromDatePicker();ToDatePicker();SetDatatable();", False)
        End If
    End Sub

    ''' <summary>
    ''' Searches for results that can be cancelled. The mode comes from hidSearchType: B = bill, P =
    ''' patient, O = order, D = bill date range. The label, the combo and the enabled inputs are
    ''' synchronised to match that mode.
    ''' </summary>
    Protected Sub btnrefresh_ServerClick(sender As Object, e As EventArgs) Handles btnrefresh.Click
        Dim FromDate As Date
        Dim ToDate As Date
        ' The repeater is emptied first, so a search that exits early on a warning leaves no stale
        ' rows from an earlier search.
        rptCancel.DataSource = Nothing
        rptCancel.DataBind()
        Dim _SelectedDatatable As DataTable
        Dim _searchType As String = hidSearchType.Value
        Select Case _searchType
            Case "B"
                _genFun.RunScript(Me, "$('#txtFromDate').attr('disabled', 'disabled');", True)
                _genFun.RunScript(Me, "$('#txtToDate').attr('disabled', 'disabled');", True)
                _genFun.RunScript(Me, "$('#txtSearchType').removeAttr('disabled');", True)
                cmbSearchType.Value = "B"
                lblSearchType.InnerText = "Bill#"
                If txtSearchType.Value.Trim.Length > 0 Then
                    ' Bill numbers are left-padded with zeros to six characters. For example,
                    ' "123" becomes "000123"; a value already six or more characters long is
                    ' unchanged. The untrimmed value is padded.
                    txtSearchType.Value = txtSearchType.Value.PadLeft(6, "0"c)
                Else
                    _genFun.RunScript(Me, "ShowError('Warning','Please Type a Bill number')", False)
                    txtSearchType.Focus()
                    Exit Sub
                End If
            Case "P"
                _genFun.RunScript(Me, "$('#txtFromDate').attr('disabled', 'disabled');", True)
                _genFun.RunScript(Me, "$('#txtToDate').attr('disabled', 'disabled');", True)
                _genFun.RunScript(Me, "$('#txtSearchType').removeAttr('disabled');", True)
                cmbSearchType.Value = "P"
                lblSearchType.InnerText = "Patient#"
                If txtSearchType.Value.Trim.Length > 0 Then
                    ' The trimmed patient number is replaced by PatientBLL's converted form before
                    ' it is sent to the query.
                    txtSearchType.Value = New PatientBLL().PatientNumberConvert(txtSearchType.Value.Trim)
                Else
                    _genFun.RunScript(Me, "ShowError('Warning','Please Type a Patient Number')", False)
                    txtSearchType.Focus()
                    Exit Sub
                End If
            Case "O"
                _genFun.RunScript(Me, "$('#txtFromDate').attr('disabled', 'disabled');", True)
                _genFun.RunScript(Me, "$('#txtToDate').attr('disabled', 'disabled');", True)
                _genFun.RunScript(Me, "$('#txtSearchType').removeAttr('disabled');", True)
                cmbSearchType.Value = "O"
                lblSearchType.InnerText = "Order#"
                ' Order numbers are passed through as typed, with only an emptiness check.
                If txtSearchType.Value.Trim.Length = 0 Then
                    _genFun.RunScript(Me, "ShowError('Warning','Please Type Order Number')", False)
                    txtSearchType.Focus()
                    Exit Sub
                End If
            Case "D"
                _genFun.RunScript(Me, "$('#txtfromdate').removeAttr('disabled');", True)
                _genFun.RunScript(Me, "$('#txttodate').removeAttr('disabled');", True)
                _genFun.RunScript(Me, "$('#txtSearchType').attr('disabled', 'disabled');", True)
                cmbSearchType.Value = "D"
                lblSearchType.InnerText = "Bill Date"
                ' FromDate and ToDate are parsed only in date mode. In the other modes they keep
                ' the default Date value (DateTime.MinValue) when passed to the query.
                _genFun.ConvertToDate(txtFromDate.Value, FromDate, "dd/MM/yyyy")
                _genFun.ConvertToDate(txtToDate.Value, ToDate, "dd/MM/yyyy")
                ' The search text is cleared in date mode, so the query receives an empty search
                ' value alongside the date range.
                txtSearchType.Value = ""
        End Select
        ' The search uses the session's head-office, outlet and user codes, with the raw
        ' hidSearchType value as the mode. The last argument is passed as an empty string.
        _SelectedDatatable = New RadiologyBLL().GetDataForResultCancellation(Session("HoCode"), Session("OutletCode"), Session("UserCode"), _
                                                                                                    txtSearchType.Value, _
                                                                                                    hidSearchType.Value, FromDate, ToDate, "")
        ' A Nothing result leaves the repeater empty (it was cleared above) and skips the table
        ' script and the column setting.
        If Not IsNothing(_SelectedDatatable) Then
            rptCancel.DataSource = _SelectedDatatable
            rptCancel.DataBind()
            _genFun.RunScript(Me, "SetDatatable();", True)
            Dim _radioparameter As RadiologyParameterDTO

            _radioparameter = New RadiologyBLL().GetRadiologyParaMeterSettings(Session("HoCode"), Session("OutletCode"))
            ' When the parameter orderAcceptenceRequResultEntry is "N", elements with class
            ' OrdrActnce are hidden on the client after binding.
            If _radioparameter.orderAcceptenceRequResultEntry = "N" Then
                _genFun.RunScript(Me, "$('.OrdrActnce').css('display','none');", True)
            End If

        End If
    End Sub
    ''' <summary>
    ''' Runs for every repeater item. It fills each row's error-type select and marks required
    ''' inputs with the Mandatory class, using the rules that LoadMandatoryFields cached in
    ''' ViewState.
    ''' </summary>
    Protected Sub rptCancel_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rptCancel.ItemDataBound
        ' The error-type table is fetched before the item-type check, so it is queried on every
        ' ItemDataBound event, including header and footer items.
        Dim dtErrtype As DataTable = New RadiologyBLL().GetErrorTypes()
        If (e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem) Then
            Dim cmbErrType As HtmlSelect
            cmbErrType = e.Item.FindControl("cmbErrType")
            If Not IsNothing(dtErrtype) Then
                cmbErrType.DataSource = dtErrtype
                cmbErrType.DataTextField = "RSC_DESC"
                cmbErrType.DataValueField = "RS_CODE"
                cmbErrType.DataBind()
                ' A blank first option means no error type is preselected. SaveCancelResult's
                ' empty-value check then catches an unchosen type when that field is mandatory.
                cmbErrType.Items.Insert(0, New System.Web.UI.WebControls.ListItem("", ""))
            End If

            If Not IsNothing(ViewState("Madatory")) Then
                Dim _Madatory As DataTable = CType(ViewState("Madatory"), DataTable)
                ' A field is required when a row exists with screen "Result Cancellation" and that
                ' field name (SRC_ERRORTYPE for the select, SRC_REASON for the reason box).
                Dim MYRows = _Madatory.Select("[MDC_SCREEN]='" & "Result Cancellation" & "' AND [MDC_FIELD]='" & "SRC_ERRORTYPE" & "'")
                If MYRows.Count > 0 Then
                    ' Adding "class" replaces any class already on the select with just
                    ' "Mandatory".
                    CType(e.Item.FindControl("cmbErrType"), HtmlSelect).Attributes.Add("class", "Mandatory")
                End If
                MYRows = _Madatory.Select("[MDC_SCREEN]='" & "Result Cancellation" & "' AND [MDC_FIELD]='" & "SRC_REASON" & "'")
                If MYRows.Count > 0 Then
                    CType(e.Item.FindControl("txtReason"), HtmlInputText).Attributes.Add("class", "Mandatory")
                End If
            Else
                ' Optional
                CType(e.Item.FindControl("txtReason"), HtmlInputText).Attributes.Remove("Mandatory")
                CType(e.Item.FindControl("cmbErrType"), HtmlSelect).Attributes.Remove("Mandatory")
            End If
        End If
    End Sub


    ''' <summary>
    ''' Save only delegates, so the same logic can be reused without event arguments.
    ''' </summary>
    Protected Sub btSave_ServerClick(sender As Object, e As EventArgs) Handles btSave.Click
        SaveCancelResult()
    End Sub

    ''' <summary>
    ''' Builds one cancel DTO per checked row and saves them all in one call. Any validation failure
    ''' exits before the save, so a batch is never partly submitted from this page. Any exception is
    ''' reported to the user and written to the log.
    ''' </summary>
    Private Sub SaveCancelResult()
        Try
            If ValidatePage() Then
                Dim _check As Boolean
                Dim resltObj As Object
                Dim _resultCancelList As New List(Of RadiologyResultCancelDTO)

                ' The page's file name is recorded on each DTO as ModuleName.
                Dim sPath As String = AppRelativeVirtualPath
                Dim FileName As String = System.IO.Path.GetFileName(sPath)
                Dim ErrorTypemandatory As String
                Dim Reasonmandatory As String

                Dim _checkMandat As DataTable = ViewState("Madatory")

                For i As Integer = 0 To rptCancel.Items.Count - 1
                    With rptCancel
                        _check = CType(.Items(i).FindControl("chkSelect"), HtmlInputCheckBox).Checked
                        If _check Then


                            If Not IsNothing(_checkMandat) Then
                                ' The row counts from the mandatory-rule table are stored in
                                ' String variables. The later "> 0" tests rely on VB's implicit
                                ' numeric conversion.
                                ErrorTypemandatory = _checkMandat.Select("[MDC_SCREEN]='" & "Result Cancellation" & "' AND [MDC_FIELD]='" & "SRC_ERRORTYPE" & "'").Count
                                Reasonmandatory = _checkMandat.Select("[MDC_SCREEN]='" & "Result Cancellation" & "' AND [MDC_FIELD]='" & "SRC_REASON" & "'").Count
                            Else
                                ' With no cached rules, both counts are "0", so neither field is
                                ' required.
                                ErrorTypemandatory = "0"
                                Reasonmandatory = "0"
                            End If

                            ' Checks stop at the first selected row that misses a required value.
                            ' Focus moves there and the whole save is abandoned.
                            If ErrorTypemandatory > 0 Then
                                If CType(.Items(i).FindControl("cmbErrType"), HtmlSelect).Value.Trim.Length <= 0 Then
                                    _genFun.RunScript(Me, "ShowError('Error','Error Type Cannot be empty')", False)
                                    CType(.Items(i).FindControl("cmbErrType"), HtmlSelect).Focus()
                                    Exit Sub
                                End If
                            End If
                            If Reasonmandatory > 0 Then
                                If CType(.Items(i).FindControl("txtReason"), HtmlInputText).Value.Trim.Length <= 0 Then
                                    _genFun.RunScript(Me, "ShowError('Error','Reason Cannot be empty')", False)
                                    CType(.Items(i).FindControl("txtReason"), HtmlInputText).Focus()
                                    Exit Sub
                                End If
                            End If


                            Dim _resultScreenValues As New RadiologyResultCancelDTO
                            _resultScreenValues.BmcSlno = CType(.Items(i).FindControl("hidBmcSlno"), HtmlInputHidden).Value
                            ' Val returns 0 for a blank or non-numeric hidden scan number instead
                            ' of throwing.
                            _resultScreenValues.ScanNo = Val(CType(.Items(i).FindControl("hidScanNo"), HtmlInputHidden).Value.Trim)
                            _resultScreenValues.BmcCnt = CType(.Items(i).FindControl("hidBmcCnt"), HtmlInputHidden).Value
                            _resultScreenValues.PdCode = CType(.Items(i).FindControl("hidPdCode"), HtmlInputHidden).Value
                            _resultScreenValues.EntUsCode = CType(.Items(i).FindControl("hidEntUsCode"), HtmlInputHidden).Value
                            _resultScreenValues.ChkUsCode = CType(.Items(i).FindControl("hidVerifyUsCode"), HtmlInputHidden).Value
                            ' The entry, verify and bill-date hidden fields must be in the
                            ' "dd/MM/yyyy hh:mm:ss tt" format. The conversions write directly into
                            ' the DTO's date properties.
                            _genFun.ConvertToDate(CType(.Items(i).FindControl("hidEntDate"), HtmlInputHidden).Value, _resultScreenValues.EntDate, "dd/MM/yyyy hh:mm:ss tt")
                            _genFun.ConvertToDate(CType(.Items(i).FindControl("hidVerifyDate"), HtmlInputHidden).Value, _resultScreenValues.ChkDate, "dd/MM/yyyy hh:mm:ss tt")
                            _genFun.ConvertToDate(CType(.Items(i).FindControl("hidBmdDate"), HtmlInputHidden).Value, _resultScreenValues.BmDDate, "dd/MM/yyyy hh:mm:ss tt")
                            _resultScreenValues.Bmno = CType(.Items(i).FindControl("hidBmNo"), HtmlInputHidden).Value
                            _resultScreenValues.ErrCode = CType(.Items(i).FindControl("cmbErrType"), HtmlSelect).Value
                            ' The remark stored is the visible text of the chosen error-type
                            ' option, not its code. The blank option gives an empty remark.
                            _resultScreenValues.ErrRemarks = CType(.Items(i).FindControl("cmbErrType"), HtmlSelect).Items(CType(.Items(i).FindControl("cmbErrType"), HtmlSelect).SelectedIndex).Text
                            _resultScreenValues.ErrReason = CType(.Items(i).FindControl("txtReason"), HtmlInputText).Value
                            _resultScreenValues.TestName = CType(.Items(i).FindControl("hidTestName"), HtmlInputHidden).Value
                            _resultScreenValues.PatNo = CType(.Items(i).FindControl("hidPtno"), HtmlInputHidden).Value
                            _resultScreenValues.ModuleName = FileName
                            ' Environment.UserName is the account of the server process running
                            ' the page, not the browser user. The client's identity is recorded
                            ' separately as an IP address in MachineName.
                            _resultScreenValues.OsUser = Environment.UserName
                            _resultScreenValues.MachineName = _genFun.GetClientIPAddress()
                            _resultScreenValues.MultiHospitalCode = Session("HoCode")
                            _resultScreenValues.UserCode = Session("UserCode")

                            _resultCancelList.Add(_resultScreenValues)
                        End If
                    End With
                Next
                resltObj = New RadiologyBLL().SaveCancelResult(_resultCancelList)
                ' Only a Boolean result is acted on. A result of any other type produces no
                ' message and no refresh.
                If TypeOf (resltObj) Is Boolean Then
                    If CType(resltObj, Boolean) Then
                        _genFun.RunScript(Me, "ShowError('Info','Result Cancelled Successfully')", False)
                        ' On success the search is re-run with the current mode and inputs, so
                        ' cancelled results drop out of the list.
                        btnrefresh_ServerClick(Nothing, Nothing)
                    Else
                        _genFun.RunScript(Me, "ShowError('Error','Result Not Cancelled')", False)
                    End If
                End If
            End If
        Catch ex As Exception
            _genFun.RunScript(Me, "ShowError('Error','Result Not Cancelled')", False)
            _genFun.AddToLogFile("Method : " & MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & _
                                     " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Returns False when every row is unchecked. Because the count of unchecked rows then equals
    ''' the item count, an empty repeater (0 = 0) also fails and shows the warning.
    ''' </summary>
    Private Function ValidatePage() As Boolean
        Dim _checklist As New ArrayList
        For i As Integer = 0 To rptCancel.Items.Count - 1
            If CType(rptCancel.Items(i).FindControl("chkSelect"), HtmlInputCheckBox).Checked = False Then
                _checklist.Add(1)
            End If
        Next
        If _checklist.Count = rptCancel.Items.Count Then
            _genFun.RunScript(Me, "ShowError('Warning','Please Select a Result')", False)
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Caches the "RD" module's mandatory-field rules in ViewState under "Madatory", so
    ''' ItemDataBound and SaveCancelResult can read them on later postbacks without another query.
    ''' </summary>
    Private Sub LoadMandatoryFields()
        Try
            Dim _MandatoryFieldsDatatable As DataTable
            _MandatoryFieldsDatatable = New SettingsBLL().GetMandatoryFieldsForModule("RD")
            If _MandatoryFieldsDatatable.Rows.Count > 0 Then
                ' An empty table is stored as Nothing, so readers only need a Nothing check to
                ' treat every field as optional.
                ViewState("Madatory") = _MandatoryFieldsDatatable
            Else
                ViewState("Madatory") = Nothing
            End If
        Catch ex As Exception
            ' On failure the rules are left as they were, and the error is shown and logged.
            _genFun.RunScript(Me, "ShowError('Error','Failed to load mandatory fields !')", True)
            _genFun.AddToLogFile("Method : " & MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & _
                           " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Restores the first-load state: the default date range, bill search mode, empty results and
    ''' freshly loaded mandatory rules.
    ''' </summary>
    Protected Sub btnClear_ServerClick(sender As Object, e As EventArgs) Handles btnClear.ServerClick
        Dim _MasterSettings As Cylaza.Sysatro.CAS.Core.RadiologyParameterDTO
        Dim _MasterSettingsBLL As New Cylaza.Sysatro.CAS.Domain.RadiologyBLL
        _MasterSettings = _MasterSettingsBLL.GetRadiologyParaMeterSettings(Session("HoCode"), Session("OutletCode"))
        txtFromDate.Value = _genFun.GetDateString(DateAdd(DateInterval.Day, (-_MasterSettings.QueryBackDays), Date.Now), "dd/MM/yyyy")
        txtToDate.Value = _genFun.GetDateString(DateTime.Now, "dd/MM/yyyy")
        cmbSearchType.Value = "B"
        ' The hidden mode is reset together with the visible combo, because btnrefresh_ServerClick
        ' reads hidSearchType, not the combo.
        hidSearchType.Value = "B"
        txtSearchType.Value = ""
        rptCancel.DataSource = Nothing
        rptCancel.DataBind()
        LoadMandatoryFields()
        _genFun.RunScript(Me, "SetDatatable();", True)
        ' Bill mode is the default after clearing, so the digits-only keypress filter is put back
        ' on the search box.
        _genFun.RunScript(Me, "$('#txtSearchType').attr('onkeypress','return NumbersOnly(event);');", True)
    End Sub

    ''' <summary>
    ''' Closing happens in the browser through injected script. No server state is changed.
    ''' </summary>
    Protected Sub CloseButton_Click(sender As Object, e As EventArgs) Handles CloseButton.Click
        _genFun.RunScript(Me, "window.close();", False)
    End Sub
End Class
