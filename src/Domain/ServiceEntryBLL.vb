Namespace Cylaza.Mediware.CAS.Domain

    Public Class ServiceEntryBLL

        ''' <summary>
        ''' The insured admission's credit limit against the credit already given and this amount, as
        ''' "flag,limit,given,text": "Y" when nothing is left, "Q" when the amount goes beyond what is
        ''' left; "" without an insurance, without a limit, or within it.
        ''' </summary>
        Public Function CreditLimit(ByVal visitType As String, ByVal ipNo As String, ByVal insSlno As String, ByVal hoCode As String,
                                    ByVal amount As Double, ByVal adjustment As Double) As String
            If insSlno = "" Then Return ""
            Dim dt As DataTable = DataAccess.GetTable("SELECT i.credit_limit, (SELECT coalesce(sum(h.bmn_credit), 0) FROM issue_header h " &
                                                      "WHERE h.ip_no = @p0 AND h.bmc_cancel = 'N') AS credit_given " &
                                                      "FROM insurance i WHERE i.ins_slno = @p1", ipNo, insSlno)
            If dt.Rows.Count = 0 OrElse CDbl(dt.Rows(0)("credit_limit")) <= 0 Then Return ""
            Dim limit As Double = CDbl(dt.Rows(0)("credit_limit"))
            Dim given As Double = CDbl(dt.Rows(0)("credit_given"))
            Dim head As String = limit.ToString("0.00", CultureInfo.InvariantCulture) & "," & given.ToString("0.00", CultureInfo.InvariantCulture) & ","
            If given >= limit Then
                Return "Y," & head & "Insurance credit limit of " & limit.ToString("0.00", CultureInfo.InvariantCulture) & " reached"
            ElseIf amount - adjustment > limit - given Then
                Return "Q," & head & "This issue exceeds the insurance credit balance of " & (limit - given).ToString("0.00", CultureInfo.InvariantCulture) & ". Save anyway?"
            End If
            Return ""
        End Function

    End Class

End Namespace
