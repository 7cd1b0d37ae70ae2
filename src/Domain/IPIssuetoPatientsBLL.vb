Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>Issues of medicines to admitted patients: their settings, look-ups, save, cancel and listing.</summary>
    Public Class IPIssuetoPatientsBLL

        ''' <summary>
        ''' The LEFT JOIN keeps the hospital row when its nil-tax code has no tax row, leaving
        ''' txc_desc NULL; an unknown hospital code gives no rows.
        ''' </summary>
        Public Function GetGstParameters(ByVal hoCode As String) As DataTable
            Return DataAccess.GetTable("SELECT h.mhc_taxonnet AS taxonnet, h.mhc_phtaxcalcinpatientmode, h.mhc_niltxcode, t.txc_desc, " &
                                       "h.mhc_itmgst AS itmgst FROM hospital h LEFT JOIN tax t ON t.tx_code = h.mhc_niltxcode WHERE h.mhc_code = @p0", hoCode)
        End Function

        ''' <summary>The outlet's next issue number, "" when the outlet has no counter.</summary>
        Public Function GenIssueNoForIssueToPatients(ByVal outletCode As String) As String
            ' Reads the next number without storing it; only the UPDATE in SaveIssueToPatient
            ' advances the counter. With prefix 'OP' and last_no 41 the result is 'OP000042'. A
            ' NULL prefix makes the whole value NULL, which becomes "".
            Return Convert.ToString(DataAccess.GetScalar("SELECT prefix || lpad((last_no + 1)::text, 6, '0') FROM issue_counter WHERE ou_code = @p0", outletCode))
        End Function

        Public Function GetPCCntrCode(ByVal outletCode As String) As String
            ' Reads from the same counter row as the issue number; no row or a NULL gives "".
            Return Convert.ToString(DataAccess.GetScalar("SELECT pc_cntrcode FROM issue_counter WHERE ou_code = @p0", outletCode))
        End Function

        ''' <summary>The outlet the patient was admitted under.</summary>
        Public Function GetPatOucode(ByVal ipNo As String) As String
            ' Both a missing admission and a NULL outlet give "", so the caller cannot tell them
            ' apart.
            Return Convert.ToString(DataAccess.GetScalar("SELECT ou_code FROM admission WHERE ip_no = @p0", ipNo))
        End Function

        ''' <summary>The admission's insurance and scheme, Nothing when it is not insured.</summary>
        Public Function GetIsuranceDataDetails(ByVal ipNo As String) As DataTable
            ' customer is inner-joined, so an insurance row without its customer is left out;
            ' scheme and the two discount look-ups are outer joins and give NULLs when absent.
            Dim dt As DataTable = DataAccess.GetTable("SELECT i.inc_desc, c.cuc_name, s.scc_desc, i.ins_slno, i.sc_code, i.ip_coperbasedon, i.cu_code, " &
                                                      "i.phip_copaymentper, s.scc_phdacode, s.scc_phdccode, dc.dcc_desc, da.dac_desc " &
                                                      "FROM insurance i JOIN customer c ON c.cu_code = i.cu_code LEFT JOIN scheme s ON s.sc_code = i.sc_code " &
                                                      "LEFT JOIN dis_authority da ON da.da_code = s.scc_phdacode " &
                                                      "LEFT JOIN dis_category dc ON dc.dc_code = s.scc_phdccode WHERE i.ip_no = @p0", ipNo)
            ' An empty result becomes Nothing, so callers test for insurance with Is Nothing; two
            ' insurance rows both come back.
            Return If(dt.Rows.Count = 0, Nothing, dt)
        End Function

        Public Function GetCessAmount(ByVal outletCode As String) As String
            Return Convert.ToString(DataAccess.GetScalar("SELECT ou_cessper FROM outlet WHERE ou_code = @p0", outletCode))
        End Function

        ''' <summary>How many of the medicine's batches at the outlet have expired with stock left.</summary>
        Public Function CheckMedicineValidation(ByVal outletCode As String, ByVal itCode As String) As Integer
            ' A batch is counted when it expired before today and still holds whole or loose
            ' units. count(*) is never NULL, so CInt always gets a number, 0 when there are none.
            Return CInt(DataAccess.GetScalar("SELECT count(*) FROM stock WHERE ou_code = @p0 AND it_code = @p1 AND itd_expdate < current_date " &
                                             "AND (itn_qty > 0 OR itn_loose > 0)", outletCode, itCode))
        End Function

        Public Function GetSchemeCopay(ByVal hoCode As String, ByVal scCode As String, ByVal itCode As String) As DataTable
            ' disper is smn_ipdisper with NULL read as 0; a medicine without a row in the scheme
            ' gives an empty table.
            Return DataAccess.GetTable("SELECT sc_status, smn_ipcopayper, smn_ipdisper, coalesce(smn_ipdisper, 0) AS disper " &
                                       "FROM scheme_medicine WHERE sc_code = @p0 AND it_code = @p1", scCode, itCode)
        End Function

        Public Function GetGstItemDetails(ByVal itCode As String) As DataTable
            ' An unknown medicine code gives a table with no rows.
            Return DataAccess.GetTable("SELECT itn_cgstper, itn_sgstper FROM medicine WHERE it_code = @p0", itCode)
        End Function

        ''' <summary>
        ''' Stores the header and its batch rows, takes the issued quantities off the batches, advances
        ''' the outlet's counter and adds the discount to the patient's used discount, all or nothing.
        ''' Returns "True", or the message of what failed.
        ''' </summary>
        Public Function SaveIssueToPatient(ByVal header As IPIssuetoPatientsDto, ByVal rows As List(Of IPIssuetoPatientsDto),
                                           ByVal crLimitPtNo As String, ByVal decimals As Integer) As String
            ' Every step in the lambda shares the transaction of InTransaction. An exception at
            ' any point, such as a shortage thrown by TakeStock, undoes the header, the rows
            ' already stored, the stock already taken and the counter.
            Return InTransaction(
                Function(db)
                    ' RETURNING gives back the key the database assigned to the new header, and
                    ' every detail row is linked to it. The 32 values fill @p0 to @p31 by
                    ' position, so an added column needs its value at the same place.
                    Dim reqNo As Integer = CInt(db.Scalar("INSERT INTO issue_header (bm_no, ou_code, pc_cntrcode, ip_no, pt_no, hoc_ptname, bmd_date, do_code, " &
                        "bd_code, bmc_surgery, sr_code, da_code, dc_code, bmc_issuedperson, ins_slno, cu_code, sc_code, bmn_gramt, bmn_disamt, bmn_disper, " &
                        "bmn_netamt, bmn_credit, rpn_ptpayable, rpn_finalptpayable, rpn_totcopayment, bmn_saletaxch, bmn_saletaxcr, bmn_cessch, bmn_cesscr, " &
                        "bmc_cgsttotal, bmc_sgsttotal, us_code) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, @p14, " &
                        "@p15, @p16, @p17, @p18, @p19, @p20, @p21, @p22, @p23, @p24, @p25, @p26, @p27, @p28, @p29, @p30, @p31) RETURNING req_no",
                        header.BM_NO, header.OU_CODE, header.PC_CNTRCODE, header.IP_NO, header.PT_NO, header.HOC_PTNAME, header.BMD_DATE, header.DO_CODE,
                        header.BD_CODE, header.BMC_SURGERY, header.SR_CODE, header.DA_CODE, header.DC_CODE, header.BMC_ISSUEDPERSON, header.INS_SLNO,
                        header.CU_CODE, header.SC_CODE, header.BMN_GRAMT, header.BMN_DISAMT, header.BMN_DISPER, header.BMN_NETAMT, header.BMN_CREDIT,
                        header.RPN_PTPAYABLE, header.RPN_FINALPTPAYABLE, header.RPN_TOTCOPAYMENT, header.BMN_SALETAXCH, header.BMN_SALETAXCR,
                        header.BMN_CESSCH, header.BMN_CESSCR, header.BMC_cgstTotal, header.BMC_sgstTotal, header.UserCode))
                    ' Line numbers start at 1 and follow the order of rows. GetChildDatas sorts by
                    ' them and treats the lowest number of each medicine as its first row.
                    Dim line As Integer = 0
                    For Each row As IPIssuetoPatientsDto In rows
                        line += 1
                        ' The 43 values fill @p0 to @p42 by position. CInt rounds ITN_STRIP and
                        ' ITN_PACK to the nearest integer with halves to even, so 2.5 becomes 2.
                        db.Execute("INSERT INTO issue_detail (req_no, bdn_slno, it_code, itc_batchno, itd_expdate, itd_docdt, itc_docno, itc_doctype, itc_slno, " &
                            "itn_strip, itn_pack, su_code, itc_purtype, itc_mrptype, bdn_qty, bdn_loose, itn_mrp, itn_actmrp, itn_originalmrp, itn_prate, tx_code, " &
                            "acttx_code, txn_salper, txn_cessper, bmn_disamt, bmn_disper, bdn_totamount, bdn_amount, bmn_saletax, bmn_cess, bdn_saletaxch, " &
                            "bdn_saletaxcr, bmc_cgstper, bmc_sgstper, bmc_cgst, bmc_sgst, rpn_copayment, rpn_copaymentper, rpc_scheme, pbc_itc_breakable, " &
                            "pbn_itn_breakqty, mcc_stockable, mcc_batchrqd) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13, " &
                            "@p14, @p15, @p16, @p17, @p18, @p19, @p20, @p21, @p22, @p23, @p24, @p25, @p26, @p27, @p28, @p29, @p30, @p31, @p32, @p33, @p34, @p35, " &
                            "@p36, @p37, @p38, @p39, @p40, @p41, @p42)",
                            reqNo, line, row.IT_CODE, row.ITC_BATCHNO, row.ITD_EXPDATE, row.ITD_DOCDT, row.ITC_DOCNO, row.ITC_DOCTYPE, row.ITC_SLNO,
                            CInt(row.ITN_STRIP), CInt(row.ITN_PACK), row.SU_CODE, row.ITC_PURTYPE, row.ITC_MRPTYPE, row.BDN_QTY, row.BDN_LOOSE, row.ITN_MRP,
                            row.ITN_ACTMRP, row.ITN_ORIGINALMRP, row.ITN_PRATE, row.TX_CODE, row.ACTTX_CODE, row.TXN_SALPER, row.Cessper, row.BMN_DISAMT,
                            row.BMN_DISPER, row.BDN_TOTAMOUNT, row.BDN_AMOUNT, row.BMN_SALETAX, row.BMN_CESS, row.BDN_SALETAXCH, row.BDN_SALETAXCR,
                            row.BMC_cgstPer, row.BMC_sgstPer, row.BMC_cgst, row.BMC_sgst, row.RPN_COPAYMENT, row.RPN_COPAYMENTPER, row.RPC_SCHEME,
                            row.PBC_ITC_BREAKABLE, row.PBN_ITN_BREAKQTY, row.MCC_STOCKABLE, row.MCC_BATCHRQD)
                        ' Stock is taken right after each row is stored. Two rows of one batch are
                        ' therefore taken one after the other, and the second fails if the first
                        ' left too little.
                        TakeStock(db, header.OU_CODE, row)
                    Next
                    ' The counter moves once per saved issue and inside the transaction, so a
                    ' failed save leaves it where it was. An outlet without a counter row changes
                    ' nothing here.
                    db.Execute("UPDATE issue_counter SET last_no = last_no + 1 WHERE ou_code = @p0", header.OU_CODE)
                    ' In VB, Nothing compares equal to "", so it also skips this step. The
                    ' header's total discount is what gets added to the used amount.
                    If crLimitPtNo <> "" Then
                        db.Execute("UPDATE disc_limit SET used_amt = used_amt + @p1 WHERE ptc_crlimitptno = @p0", crLimitPtNo, header.BMN_DISAMT)
                    End If
                    ' Only this exact text makes InTransaction commit.
                    Return "True"
                End Function)
        End Function

        ''' <summary>Runs the writes in one transaction, committed when they answer "True"; a failure answers its message.</summary>
        Private Shared Function InTransaction(ByVal writes As Func(Of DataAccess, String)) As String
            ' Any exception, whether from opening the connection, from the writes or from the
            ' commit, becomes its message text instead of reaching the caller.
            Try
                ' Leaving this block without Commit, through a non-"True" answer or an exception,
                ' makes Dispose roll the transaction back.
                Using db As New DataAccess(True)
                    Dim result As String = writes(db)
                    ' Any other answer, such as "Refund" or "No such issue", is returned with
                    ' everything written so far undone.
                    If result = "True" Then db.Commit()
                    Return result
                End Using
            Catch ex As Exception
                ' The caller gets text such as "Stock Not Available in batch B12", so success is
                ' told apart only by comparing with "True".
                Return ex.Message
            End Try
        End Function

        ''' <summary>
        ''' Takes a batch row's whole and loose units off its batch; loose units beyond the batch's
        ''' loose stock break as many whole units as they need.
        ''' </summary>
        Private Sub TakeStock(ByVal db As DataAccess, ByVal outletCode As String, ByVal row As IPIssuetoPatientsDto)
            ' FOR UPDATE locks the batch row until the transaction ends, so another issue taking
            ' the same batch waits and then reads the reduced stock.
            Dim stock As DataTable = db.Table("SELECT itn_qty, itn_loose FROM stock WHERE ou_code = @p0 AND it_code = @p1 AND itc_batchno = @p2 FOR UPDATE",
                                              outletCode, row.IT_CODE, row.ITC_BATCHNO)
            ' A missing batch throws, which rolls back the whole save.
            If stock.Rows.Count = 0 Then Throw New Exception("Batch " & row.ITC_BATCHNO & " not found")
            ' Both counts are reduced first and may go negative; the step below then settles any
            ' loose shortfall.
            Dim qty As Double = CDbl(stock.Rows(0)("itn_qty")) - row.BDN_QTY
            Dim loose As Double = CDbl(stock.Rows(0)("itn_loose")) - row.BDN_LOOSE
            ' A loose shortfall can only be covered by breaking whole units when the
            ' units-per-whole count is positive. With 0, the negative loose count stays and fails
            ' below.
            If loose < 0 AndAlso row.PBN_ITN_BREAKQTY > 0 Then
                ' Breaks just enough whole units. With 2 loose in stock, 7 issued and 10 per
                ' whole, loose is -5, so 1 whole is broken and 5 loose remain. A shortfall of 25
                ' breaks 3 and leaves 5.
                Dim broken As Double = Math.Ceiling(-loose / row.PBN_ITN_BREAKQTY)
                qty -= broken
                loose += broken * row.PBN_ITN_BREAKQTY
            End If
            ' Example: 1 whole and 0 loose in stock, 1 whole and 15 loose issued, 10 per whole.
            ' Whole becomes 0 and loose -15; breaking 2 leaves -2 whole, so this throws.
            If qty < 0 OrElse loose < 0 Then Throw New Exception("Stock Not Available in batch " & row.ITC_BATCHNO)
            ' The new counts are written as absolute values worked out above, not as increments,
            ' under the row lock taken by the SELECT.
            db.Execute("UPDATE stock SET itn_qty = @p3, itn_loose = @p4 WHERE ou_code = @p0 AND it_code = @p1 AND itc_batchno = @p2",
                       outletCode, row.IT_CODE, row.ITC_BATCHNO, qty, loose)
        End Sub

        ''' <summary>
        ''' Returns the stock and the discount of the issue's active rows (of one medicine, or all when
        ''' itCode is ""), then marks those rows cancelled. Loose units that make whole units again
        ''' go back as whole units.
        ''' </summary>
        Private Sub CancelRows(ByVal db As DataAccess, ByVal reqNo As Integer, ByVal itCode As String, ByVal crLimitPtNo As String)
            ' A shared condition for the statements below: the issue's rows not yet cancelled,
            ' covering every medicine when @p1 is "" and only that medicine otherwise. Each
            ' statement passes reqNo and itCode first so that @p0 and @p1 mean the same
            ' everywhere.
            Const Rows As String = " d.req_no = @p0 AND d.bdc_cancel = 'N' AND (@p1 = '' OR d.it_code = @p1)"
            ' Adds back the whole and loose units, then folds loose units into whole ones for a
            ' breakable medicine. For example, 3 loose in stock plus 8 returned at 10 per whole
            ' gives 1 more whole and 1 loose. The stock row is found through the header's outlet,
            ' the medicine and the batch.
            db.Execute("UPDATE stock s SET itn_qty = s.itn_qty + d.bdn_qty + CASE WHEN d.pbn_itn_breakqty > 0 " &
                       "THEN floor((s.itn_loose + d.bdn_loose) / d.pbn_itn_breakqty) ELSE 0 END, " &
                       "itn_loose = CASE WHEN d.pbn_itn_breakqty > 0 THEN mod(s.itn_loose + d.bdn_loose, d.pbn_itn_breakqty) " &
                       "ELSE s.itn_loose + d.bdn_loose END FROM issue_detail d JOIN issue_header h ON h.req_no = d.req_no " &
                       "WHERE s.ou_code = h.ou_code AND s.it_code = d.it_code AND s.itc_batchno = d.itc_batchno AND" & Rows, reqNo, itCode)
            ' Subtracts the matching rows' discounts from the used amount. coalesce gives 0 when
            ' no row matches, so used_amt does not become NULL.
            If crLimitPtNo <> "" Then
                db.Execute("UPDATE disc_limit SET used_amt = used_amt - (SELECT coalesce(sum(d.bmn_disamt), 0) FROM issue_detail d WHERE" & Rows &
                           ") WHERE ptc_crlimitptno = @p2", reqNo, itCode, crLimitPtNo)
            End If
            ' Marking comes last because the statements above select rows by bdc_cancel = 'N'; if
            ' rows were marked first, those statements would find nothing to give back.
            db.Execute("UPDATE issue_detail d SET bdc_cancel = 'Y' WHERE" & Rows, reqNo, itCode)
        End Sub

        ''' <summary>
        ''' Sets the issue's stored totals to those of its active items, each item by the page's rules
        ''' (GetAmount): an insured issue's scheme-covered item goes to credit less its co-pay, any other
        ''' item is the patient's; with the tax split (GST) the patient's cess is the covered item's
        ''' co-pay share of it, else tax and cess go to the credit, or to the uninsured patient.
        ''' </summary>
        Private Sub SetTotalsOfActiveItems(ByVal db As DataAccess, ByVal reqNo As Integer)
            ' head treats an issue as insured when ins_slno or sc_code is non-empty. item sums
            ' each medicine's active rows, share works out the patient's cess and the uninsured
            ' part, and total adds up all the medicines, giving 0 when no rows are left. Example
            ' with one covered item, no split, net 100, co-pay 20, tax 10 and cess 4: the patient
            ' pays 20, and the credit is 100 − 20 − 0 + 10 + 4 = 94.
            db.Execute("WITH head AS (SELECT coalesce(ins_slno, '') || coalesce(sc_code, '') <> '' AS insured FROM issue_header WHERE req_no = @p0), " &
                "item AS (SELECT h.insured, sum(d.bdn_totamount) AS gross, sum(d.bdn_amount) AS net, sum(d.bmn_disamt) AS disc, sum(d.bmn_saletax) AS tax, " &
                "sum(d.bmn_cess) AS cess, max(d.bdn_saletaxch) AS taxch, max(d.bdn_saletaxcr) AS taxcr, " &
                "max(d.bdn_saletaxch) + max(d.bdn_saletaxcr) > 0 AS split, CASE WHEN h.insured THEN max(d.rpn_copayment) ELSE 0 END AS copay, " &
                "h.insured AND max(d.rpc_scheme) = 'Y' AS covered, max(d.rpn_copaymentper) AS coper FROM issue_detail d, head h " &
                "WHERE d.req_no = @p0 AND d.bdc_cancel = 'N' GROUP BY d.it_code, h.insured), " &
                "share AS (SELECT *, CASE WHEN split THEN round(cess * CASE WHEN covered THEN coper / 100 ELSE 1 END, 2) ELSE 0 END AS cessch, " &
                "CASE WHEN covered THEN 0 ELSE net + copay END AS nonins FROM item), " &
                "total AS (SELECT coalesce(sum(gross), 0) AS gross, coalesce(sum(net), 0) AS net, coalesce(sum(disc), 0) AS disc, coalesce(sum(copay), 0) AS copay, " &
                "coalesce(sum(taxch), 0) AS taxch, coalesce(sum(taxcr), 0) AS taxcr, coalesce(sum(cessch), 0) AS cessch, " &
                "coalesce(sum(CASE WHEN split THEN cess - cessch ELSE 0 END), 0) AS cesscr, coalesce(sum(copay + nonins), 0) AS ptpay, " &
                "coalesce(sum(copay + nonins + CASE WHEN split THEN taxch + cessch WHEN insured THEN 0 ELSE tax + cess END), 0) AS final, " &
                "coalesce(sum(CASE WHEN insured THEN net - copay - nonins + CASE WHEN split THEN 0 ELSE tax + cess END ELSE 0 END), 0) AS credit FROM share) " &
                "UPDATE issue_header h SET bmn_gramt = t.gross, bmn_disamt = t.disc, bmn_netamt = t.net, rpn_totcopayment = t.copay, " &
                "bmn_saletaxch = t.taxch, bmn_saletaxcr = t.taxcr, bmn_cessch = t.cessch, bmn_cesscr = t.cesscr, rpn_ptpayable = t.ptpay, " &
                "rpn_finalptpayable = t.final, bmn_credit = t.credit FROM total t WHERE h.req_no = @p0", reqNo)
        End Sub

        ''' <summary>
        ''' Only the exact value 'Y' counts; NULL or a missing header reads as "".
        ''' </summary>
        Private Function IssueRefunded(ByVal db As DataAccess, ByVal reqNo As Integer) As Boolean
            Return Convert.ToString(db.Scalar("SELECT bmc_refund FROM issue_header WHERE req_no = @p0", reqNo)) = "Y"
        End Function

        ''' <summary>Cancels a whole issue: "True", or "Refund" for a refunded issue.</summary>
        Public Function DeleteIssueToPatient(ByVal reqNo As String, ByVal bmNo As String, ByVal outletCode As String, ByVal userCode As String,
                                             ByVal crLimitPtNo As String, ByVal reason As String) As String
            Return InTransaction(
                Function(db)
                    ' A refunded issue is left untouched: "Refund" is returned before anything is
                    ' written.
                    If IssueRefunded(db, CInt(reqNo)) Then Return "Refund"
                    ' Passing "" cancels every active row of the issue, giving back all their
                    ' stock and discount.
                    CancelRows(db, CInt(reqNo), "", crLimitPtNo)
                    ' Matches only an uncancelled issue with this number and outlet. When no row
                    ' changes, the answer is not "True", so InTransaction also undoes the stock
                    ' and discount that CancelRows gave back.
                    If db.Execute("UPDATE issue_header SET bmc_cancel = 'Y', bmc_canreason = @p3, bmc_canuser = @p4, bmd_candate = now() " &
                                  "WHERE req_no = @p0 AND bm_no = @p1 AND ou_code = @p2 AND bmc_cancel = 'N'", CInt(reqNo), bmNo, outletCode, reason, userCode) = 0 Then
                        Return "No such issue"
                    End If
                    Return "True"
                End Function)
        End Function

        ''' <summary>
        ''' Cancels the given medicines of an earlier issue: "True"; "Refund" for a refunded issue,
        ''' "ItmRefund" when one of them was refunded.
        ''' </summary>
        Public Function UpdateIssueToPatient(ByVal removedRows As List(Of IPIssuetoPatientsDto), ByVal reqNo As String, ByVal bmNo As String,
                                             ByVal outletCode As String, ByVal userCode As String, ByVal crLimitPtNo As String) As String
            Return InTransaction(
                Function(db)
                    ' Checked before any row is cancelled, so a refunded issue stays unchanged.
                    If IssueRefunded(db, CInt(reqNo)) Then Return "Refund"
                    For Each row As IPIssuetoPatientsDto In removedRows
                        ' A medicine with any refunded batch row stops the whole update. Medicines
                        ' cancelled earlier in the loop are rolled back too, so either all the
                        ' given medicines are cancelled or none are.
                        If CInt(db.Scalar("SELECT count(*) FROM issue_detail WHERE req_no = @p0 AND it_code = @p1 AND bdc_refund = 'Y'", CInt(reqNo), row.IT_CODE)) > 0 Then
                            Return "ItmRefund"
                        End If
                        ' A medicine listed twice finds no active rows the second time, so that
                        ' call changes nothing.
                        CancelRows(db, CInt(reqNo), row.IT_CODE, crLimitPtNo)
                    Next
                    ' Totals are recomputed once, after every cancellation, from the rows still
                    ' active. If all medicines are cancelled, the totals become 0 but the header
                    ' itself stays uncancelled.
                    SetTotalsOfActiveItems(db, CInt(reqNo))
                    Return "True"
                End Function)
        End Function

        ''' <summary>The admission's issues that are not cancelled, of this outlet or (allOutlets "Y") of all.</summary>
        Public Function GetMasterData(ByVal ipNo As String, ByVal outletCode As String, ByVal allOutlets As String) As DataTable
            ' row_number numbers the listed issues 1, 2, 3 in req_no order after filtering, so
            ' slno is a display position. The patient join is inner, and @p2 = 'Y' removes the
            ' outlet filter.
            Return DataAccess.GetTable("SELECT row_number() OVER (ORDER BY h.req_no) AS slno, h.req_no AS reqno, h.bm_no AS issueno, " &
                "p.ptc_ptname AS patientname, h.ip_no AS ipnumber, to_char(h.bmd_date, 'DD/MM/YYYY HH12:MI:SS AM') AS requestdate, h.ou_code, " &
                "h.bmc_refund AS billrefund, h.bmc_issuedperson AS issuedper, h.bmc_surgery AS surtype, h.sr_code AS surcode, s.src_desc AS surname, " &
                "h.da_code AS disauthcode, da.dac_desc AS disauthname, h.dc_code AS discategcode, dc.dcc_desc AS discategory, " &
                "h.do_code AS doccode, d.do_name AS docname FROM issue_header h JOIN patient p ON p.pt_no = h.pt_no " &
                "LEFT JOIN surgery s ON s.sr_code = h.sr_code LEFT JOIN dis_authority da ON da.da_code = h.da_code " &
                "LEFT JOIN dis_category dc ON dc.dc_code = h.dc_code LEFT JOIN doctor d ON d.do_code = h.do_code " &
                "WHERE h.ip_no = @p0 AND h.bmc_cancel = 'N' AND (@p2 = 'Y' OR h.ou_code = @p1) ORDER BY h.req_no", ipNo, outletCode, allOutlets)
        End Function

        ''' <summary>
        ''' One row for each active batch row of the issue, with its medicine, tax and batch stock; the
        ''' medicine's patient and customer tax stand on its first batch row.
        ''' </summary>
        Public Function GetChildDatas(ByVal reqNo As String, ByVal bmNo As String, ByVal outletCode As String) As DataTable
            ' The window minimum runs after the WHERE and picks each medicine's lowest active
            ' line, so only that row carries patpaytax and cuspaytax; summing them over all rows
            ' counts each medicine once. The stock join is outer, so a batch gone from stock gives
            ' NULL actqty and actloose.
            Return DataAccess.GetTable("SELECT h.req_no AS bmcslno, d.itc_doctype, d.itc_slno, d.itc_docno, d.it_code AS bdc_drgcode, d.it_code, " &
                "m.itc_desc, d.pbc_itc_breakable, d.pbn_itn_breakqty, d.bmn_disamt, d.bmn_disper, d.rpn_copaymentper, d.rpn_copayment, " &
                "d.mcc_stockable, d.mcc_batchrqd, d.bdn_amount, d.bmn_saletax, d.bmn_cess, t.txc_desc AS taxdesc, d.tx_code AS taxcode, " &
                "d.acttx_code AS acttaxcode, d.txn_salper AS taxper, d.txn_cessper AS cessper, d.bmn_saletax AS taxamount, d.bmn_cess AS cessamount, " &
                "CASE WHEN d.bdn_slno = min(d.bdn_slno) OVER (PARTITION BY d.it_code) THEN d.bdn_saletaxch ELSE 0 END AS patpaytax, " &
                "CASE WHEN d.bdn_slno = min(d.bdn_slno) OVER (PARTITION BY d.it_code) THEN d.bdn_saletaxcr ELSE 0 END AS cuspaytax, h.bmn_cessch AS cessch, h.bmn_cesscr AS cesscr, d.rpc_scheme, " &
                "d.bdn_qty, d.bdn_loose, d.bdc_refund AS itemrefund, d.itc_batchno, to_char(d.itd_expdate, 'DD/MM/YYYY') AS itd_expdate, " &
                "s.itn_qty AS actqty, s.itn_loose AS actloose, s.itn_qty AS bdn_qoh, d.itn_mrp, d.itn_originalmrp, d.itn_prate, d.itc_purtype, " &
                "d.itc_mrptype, d.itn_strip, d.su_code, d.itn_pack, d.tx_code, d.txn_salper, d.txn_cessper, to_char(d.itd_docdt, 'DD/MM/YYYY') AS itd_docdt " &
                "FROM issue_header h JOIN issue_detail d ON d.req_no = h.req_no JOIN medicine m ON m.it_code = d.it_code " &
                "LEFT JOIN tax t ON t.tx_code = d.tx_code " &
                "LEFT JOIN stock s ON s.ou_code = h.ou_code AND s.it_code = d.it_code AND s.itc_batchno = d.itc_batchno " &
                "WHERE h.req_no = @p0 AND h.bm_no = @p1 AND h.ou_code = @p2 AND d.bdc_cancel = 'N' ORDER BY d.bdn_slno", CInt(reqNo), bmNo, outletCode)
        End Function

    End Class

End Namespace
