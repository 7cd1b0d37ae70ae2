Namespace Cylaza.Mediware.CAS.Domain

    Public Class HospitalSettingsDto
        ''' <summary>
        ''' A plain property with no checks; any integer is kept.
        ''' </summary>
        Public Property HospitalDecimal As Integer
    End Class

End Namespace
