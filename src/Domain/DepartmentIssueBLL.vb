Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Holds no state; each call opens and closes its own connection through DataAccess.GetTable.
    ''' </summary>
    Public Class DepartmentIssueBLL

        ''' <summary>The medicine's unexpired batches in stock at the outlet, the first to expire first.</summary>
        Public Function GeBatchDetailsForMedicine(ByVal itCode As String, ByVal outletCode As String) As DataTable
            ' A batch is listed when it expires today or later and has whole or loose units left,
            ' so a batch with 0 whole and 3 loose units still shows. The inner join leaves out
            ' batches whose tax code has no tax row.
            Return DataAccess.GetTable("SELECT s.itc_batchno, to_char(s.itd_expdate, 'DD/MM/YYYY') AS itd_expdate, s.itn_prate, s.itc_purtype, " &
                                       "s.itc_mrptype, s.itn_strip, s.su_code, s.itn_pack, s.tx_code, t.txn_salper, t.txn_cessper, t.txc_desc, " &
                                       "to_char(s.itd_docdt, 'DD/MM/YYYY') AS itd_docdt, s.itc_docno, s.itc_doctype, s.itn_qty, s.itc_slno, " &
                                       "s.itn_loose, s.itn_mrp FROM stock s JOIN tax t ON t.tx_code = s.tx_code " &
                                       "WHERE s.it_code = @p0 AND s.ou_code = @p1 AND s.itd_expdate >= current_date " &
                                       "AND (s.itn_qty > 0 OR s.itn_loose > 0) ORDER BY s.itd_expdate, s.itc_batchno", itCode, outletCode)
        End Function

    End Class

End Namespace
