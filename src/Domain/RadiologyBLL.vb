Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>
    ''' Each method opens its own connection through DataAccess; only SaveCancelResult runs several
    ''' statements together, inside one transaction.
    ''' </summary>
    Public Class RadiologyBLL
        Public Function GetRadiologyParaMeterSettings(ByVal hoCode As String, ByVal outletCode As String) As RadiologyParameterDTO
            Dim settings As New RadiologyParameterDTO
            ' A missing row leaves the defaults: 0 days and Nothing. If several rows match, each
            ' one overwrites the last, so the final row wins.
            For Each row As DataRow In GetTable("RadiologyParameter", "SELECT rp_querybackdays, rp_ordacceptreq FROM radiology_parameter WHERE rp_hocode = @p0 AND rp_outletcode = @p1", hoCode, outletCode).Rows
                settings.QueryBackDays = row("rp_querybackdays")
                settings.orderAcceptenceRequResultEntry = row("rp_ordacceptreq")
            Next
            Return settings
        End Function

        ''' <summary>The entered radiology results of the hospital and outlet, found by searchType:
        ''' "B" bill number, "P" patient number, "O" radiology order number, "D" bills dated fromDate to toDate, both days whole.</summary>
        Public Function GetDataForResultCancellation(ByVal hoCode As String, ByVal outletCode As String, ByVal userCode As String, ByVal searchValue As String,
                                                     ByVal searchType As String, ByVal fromDate As Date, ByVal toDate As Date, ByVal filter As String) As DataTable
            Dim condition As String
            ' Any search type other than "B", "P" or "O" falls to the date range, including "D"
            ' and an empty type.
            Select Case searchType
                Case "B" : condition = "b.bm_no = @p2"
                Case "P" : condition = "b.pt_no = @p2"
                Case "O" : condition = "s.scan_radorderno = @p2"
                ' The end date is moved to the next midnight and compared with "<". For example,
                ' fromDate 1 March 10:30 and toDate 4 March give bmd_date >= 1 March 00:00 and < 5
                ' March 00:00, so both days count in full.
                Case Else : condition = "b.bmd_date >= @p3 AND b.bmd_date < @p4"
            End Select
            ' All five parameters are bound every time, so @p2 to @p4 keep fixed positions
            ' whichever condition is used. The filter on scan_entdate keeps out results that were
            ' never entered or are already cancelled, and the rows come back by bill, then by line
            ' count.
            Return GetTable("ResultCancellation",
                "SELECT s.scan_no, l.bmc_slno, l.bmc_cnt, b.bm_no, b.bmd_date, l.pd_code, s.scan_entdate, s.scan_entuscode, s.scan_checkeddate, s.scan_checkuscode," &
                " b.pt_no, d.pdc_desc, s.scan_radorderno AS src_radorderno, a.sac_alias, p.ptc_ptname" &
                " FROM scan_result s JOIN bill_line l ON l.bmc_slno = s.bmc_slno JOIN bill b ON b.bm_no = l.bm_no" &
                " JOIN procedure_master d ON d.pd_code = l.pd_code JOIN patient p ON p.pt_no = b.pt_no JOIN salutation a ON a.sa_code = p.pt_sacode" &
                " WHERE s.scan_entdate IS NOT NULL AND b.bm_hocode = @p0 AND b.bm_outletcode = @p1 AND " & condition & " ORDER BY b.bm_no, l.bmc_cnt",
                hoCode, outletCode, searchValue, fromDate.Date, toDate.Date.AddDays(1))
        End Function

        ''' <summary>
        ''' The error types come back ordered by code.
        ''' </summary>
        Public Function GetErrorTypes() As DataTable
            Return GetTable("ErrorTypes", "SELECT rs_code, rsc_desc FROM result_error_type ORDER BY rs_code")
        End Function

        ''' <summary>Records each result's cancellation and takes its entry back, all in one transaction.
        ''' True when every result is cancelled; else nothing is kept.</summary>
        Public Function SaveCancelResult(ByVal results As List(Of RadiologyResultCancelDTO)) As Boolean
            ' The transaction is disposed before the connection. Leaving this block without
            ' Commit, by either Return False, drops every change made so far.
            Using connection As NpgsqlConnection = OpenConnection(), transaction As NpgsqlTransaction = connection.BeginTransaction()
                Try
                    For Each result As RadiologyResultCancelDTO In results
                        ' The update matches only while the entry date is still set. If a result
                        ' was already taken back or its scan number is missing, the count is 0 and
                        ' the whole batch is abandoned. For example, with scans 6 and 7, if 7 was
                        ' cleared, 6 is not kept either.
                        If NewCommand(connection, "UPDATE scan_result SET scan_entdate = NULL, scan_entuscode = NULL, scan_checkeddate = NULL, scan_checkuscode = NULL" &
                                      " WHERE scan_no = @p0 AND scan_entdate IS NOT NULL", result.ScanNo).ExecuteNonQuery() <> 1 Then Return False
                        ' The cancellation record takes its values from the DTO, not from the row
                        ' just cleared. Nothing strings go in as NULL through NewCommand.
                        NewCommand(connection, "INSERT INTO result_cancellation (scan_no, bmc_slno, bmc_cnt, bm_no, bmd_date, pd_code, pt_no, src_testname," &
                                   " src_errortype, src_errremarks, src_reason, src_entuscode, src_entdate, src_chkuscode, src_chkdate, src_uscode," &
                                   " src_machine, src_module, src_osuser, src_hocode)" &
                                   " VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, NULLIF(@p8, ''), @p9, @p10, @p11, @p12, @p13, @p14, @p15, @p16, @p17, @p18, @p19)",
                                   result.ScanNo, result.BmcSlno, result.BmcCnt, result.Bmno, DateOrNull(result.BmDDate), result.PdCode, result.PatNo, result.TestName,
                                   result.ErrCode, result.ErrRemarks, result.ErrReason, result.EntUsCode, DateOrNull(result.EntDate), result.ChkUsCode,
                                   DateOrNull(result.ChkDate), result.UserCode, result.MachineName, result.ModuleName, result.OsUser, result.MultiHospitalCode).ExecuteNonQuery()
                    Next
                    transaction.Commit()
                    Return True
                Catch ex As NpgsqlException
                    Return False
                End Try
            End Using
        End Function

        ''' <summary>
        ''' CObj makes both branches Object, so Nothing stays Nothing and NewCommand then binds it
        ''' as NULL.
        ''' </summary>
        Private Shared Function DateOrNull(ByVal value As Date) As Object
            Return If(value = Date.MinValue, Nothing, CObj(value))
        End Function
    End Class
End Namespace
