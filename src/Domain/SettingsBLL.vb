Namespace Cylaza.Mediware.CAS.Domain

    Public Class SettingsBLL

        Public Function GetHospitalSettings() As HospitalSettingsDto
            ' Reads mhc_decimal from the hospital row with the lowest mhc_code, as GetDiscDetls
            ' does, and CInt rounds any fraction.
            Return New HospitalSettingsDto With {
                .HospitalDecimal = CInt(DataAccess.GetScalar("SELECT mhc_decimal FROM hospital ORDER BY mhc_code LIMIT 1"))}
        End Function

    End Class

End Namespace
