Namespace Cylaza.Mediware.CAS.Domain

    Public Class NSPatientSearchBLL

        ''' <summary>The insurance credit limit of the admission and the credit its issues have taken.</summary>
        Public Function GetPatientCreditLimt(ByVal ipNo As String, ByVal cuCode As String) As DataTable
            Return DataAccess.GetTable("SELECT i.credit_limit, (SELECT coalesce(sum(h.bmn_credit), 0) FROM issue_header h " &
                                       "WHERE h.ip_no = @p0 AND h.bmc_cancel = 'N') AS credit_given " &
                                       "FROM insurance i WHERE i.ip_no = @p0 AND i.cu_code = @p1", ipNo, cuCode)
        End Function

        ''' <summary>The text of the discount still open to the patient, "0" when none is left, "" without a valid limit.</summary>
        Public Function GetAvailableDIscountBalance(ByVal crLimitPtNo As String) As String
            Dim dt As DataTable = DataAccess.GetTable("SELECT limit_amt - used_amt AS balance FROM disc_limit " &
                                                      "WHERE ptc_crlimitptno = @p0 AND valid_upto >= current_date", crLimitPtNo)
            If dt.Rows.Count = 0 Then Return ""
            Dim balance As Decimal = CDec(dt.Rows(0)("balance"))
            If balance <= 0 Then Return "0"
            Return "Available discount balance: " & balance.ToString("0.00", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' "-2" when the limit has expired, "-1" when it is used up, else the part of the discount it
        ''' allows (the whole discount when it is within the balance).
        ''' </summary>
        Public Function PatientWiseDiscCheck(ByVal crLimitPtNo As String, ByVal billAmount As Double, ByVal discount As Double) As String
            Dim dt As DataTable = DataAccess.GetTable("SELECT limit_amt - used_amt AS balance, valid_upto < current_date AS expired " &
                                                      "FROM disc_limit WHERE ptc_crlimitptno = @p0", crLimitPtNo)
            If dt.Rows.Count = 0 Then Return "-1"
            If CBool(dt.Rows(0)("expired")) Then Return "-2"
            Dim balance As Double = CDbl(dt.Rows(0)("balance"))
            If balance <= 0 Then Return "-1"
            Return Math.Min(discount, balance).ToString("R", CultureInfo.InvariantCulture)
        End Function

    End Class

End Namespace
