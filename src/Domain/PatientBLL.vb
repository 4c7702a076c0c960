Namespace Cylaza.Sysatro.CAS.Domain
    Public Class PatientBLL
        ''' <summary>The patient number as it is stored: zero-padded to 8 digits.</summary>
        Public Function PatientNumberConvert(ByVal patientNumber As String) As String
            Return patientNumber.Trim().PadLeft(8, "0"c)
        End Function
    End Class
End Namespace
