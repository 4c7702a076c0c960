Namespace Cylaza.Sysatro.CAS.Domain
    Public Class SettingsBLL
        ''' <summary>The screens and fields set mandatory for the module ("RD": radiology).</summary>
        Public Function GetMandatoryFieldsForModule(ByVal moduleCode As String) As DataTable
            Return GetTable("MandatoryFields", "SELECT mdc_screen, mdc_field FROM mandatory_field WHERE mdc_module = @p0", moduleCode)
        End Function
    End Class
End Namespace
