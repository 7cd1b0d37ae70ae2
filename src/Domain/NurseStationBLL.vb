Namespace Cylaza.Mediware.CAS.Domain

    Public Class NurseStationBLL

        ''' <summary>Whether a discount needs its authority and its category (AuthorityMand, CategoryMand).</summary>
        Public Function GetDiscDetls() As DataTable
            ' Only the hospital row with the lowest mhc_code is read, so where several rows exist,
            ' that row's flags apply.
            Return DataAccess.GetTable("SELECT mhc_authoritymand AS authoritymand, mhc_categorymand AS categorymand FROM hospital ORDER BY mhc_code LIMIT 1")
        End Function

        Public Function GetNurseParam(ByVal outletCode As String) As NurseStationDto
            ' Only the outlet's block-after-verify flag is filled, and CBool converts the scalar,
            ' so a value it cannot convert throws.
            Return New NurseStationDto With {
                .BlockBillAfterverify = CBool(DataAccess.GetScalar("SELECT ou_blockbillafterverify FROM outlet WHERE ou_code = @p0", outletCode))}
        End Function

    End Class

End Namespace
