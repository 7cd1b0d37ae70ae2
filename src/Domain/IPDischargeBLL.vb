Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPDischargeBLL

        ''' <summary>The discharge date of the admission, or "" while the patient is admitted.</summary>
        Public Function CheckDischarge(ByVal ipNo As String) As String
            Return Convert.ToString(DataAccess.GetScalar("SELECT to_char(ddate, 'DD/MM/YYYY HH24:MI') FROM admission WHERE ip_no = @p0", ipNo))
        End Function

    End Class

End Namespace
