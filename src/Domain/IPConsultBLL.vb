Namespace Cylaza.Mediware.CAS.Domain

    Public Class IPConsultBLL

        Public Function Get_IPAdmissDetails(ByVal ipNo As String) As DataTable
            ' An unknown admission number gives a table with no rows, not Nothing.
            Return DataAccess.GetTable("SELECT ipd_verifiedupto FROM admission WHERE ip_no = @p0", ipNo)
        End Function

    End Class

End Namespace
