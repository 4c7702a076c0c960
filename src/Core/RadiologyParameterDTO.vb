Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>A hospital and outlet's radiology parameters.</summary>
    Public Class RadiologyParameterDTO
        ''' <summary>How many days back a query looks.</summary>
        Public Property QueryBackDays As Integer
        ''' <summary>"Y" when an order must be accepted before its result is entered, else "N".</summary>
        Public Property orderAcceptenceRequResultEntry As String
    End Class
End Namespace
