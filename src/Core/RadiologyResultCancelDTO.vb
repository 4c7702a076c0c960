Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>One radiology result to cancel, with who entered and verified it, and why it is cancelled.</summary>
    Public Class RadiologyResultCancelDTO
        Public Property BmcSlno As Integer
        ''' <summary>
        ''' SaveCancelResult clears the entry of the scan_result row with this number and records
        ''' the cancellation under the same number.
        ''' </summary>
        Public Property ScanNo As Integer
        Public Property BmcCnt As Integer
        Public Property PdCode As String
        Public Property EntUsCode As String
        Public Property ChkUsCode As String
        ''' <summary>
        ''' A date left at Date.MinValue, the value of an unset Date, is saved as NULL; the same
        ''' holds for ChkDate and BmDDate.
        ''' </summary>
        Public Property EntDate As Date
        Public Property ChkDate As Date
        Public Property BmDDate As Date
        Public Property Bmno As String
        ''' <summary>
        ''' An empty error code is saved as NULL.
        ''' </summary>
        Public Property ErrCode As String
        Public Property ErrRemarks As String
        Public Property ErrReason As String
        Public Property TestName As String
        Public Property PatNo As String
        Public Property ModuleName As String
        Public Property OsUser As String
        Public Property MachineName As String
        Public Property MultiHospitalCode As String
        Public Property UserCode As String
    End Class
End Namespace
