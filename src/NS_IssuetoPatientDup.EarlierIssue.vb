' FillData loads an issue that is already saved back into the page so it can be viewed, and it
' recomputes every total shown. Header fields come from the dictionary passed in, and the detail
' rows come from _issuetoPatBll.GetChildDatas, which returns one row per issued batch. Those rows
' are grouped into one line per item for RptMedicine and copied one per batch into RptBatchDet.
' While the batch rows are copied, the gross, loose and scheme amounts are added up, and these
' feed the totals. Session "copay" is reset at the start and built up item by item, and the
' insured branch then reads it back. The method ends by sending client scripts that lock the
' inputs.
Imports System.Web
Imports System.Web.UI.HtmlControls

Partial Public Class NS_IssuetoPatientDup
    Inherits System.Web.UI.Page

#Region "FnCalled during load"


    ''' <summary>
    ''' Dic must hold every header key read below, because a missing key throws and the Catch
    ''' handles it. ReqNo, Imno and the chosen outlet code pick out the detail rows.
    ''' </summary>
    Private Sub FillData(ByVal ReqNo As String, ByVal Imno As String, ByVal Dic As Dictionary(Of String, String))
        Try

            ' The copay sum is reset before the item loop adds each item's CopayAmt to it. Without
            ' the reset, the insured branch would also show copay left over from an earlier load
            ' in the same session.
            Session("copay") = 0
            ' Save stays off because the issue shown is already saved.
            btSave.Enabled = False


            txtissueDate.Value = Dic("EntryDate").ToString
            txtIssuedBy.Value = Dic("IssuedPer").ToString
            Seltype.Value = Dic("SurType").ToString
            hidTypeCode.Value = Dic("SurType").ToString
            hidSurCode.Value = Dic("SurCode").ToString
            TxtSurType.Value = Dic("SurName").ToString
            hidDisAuth.Value = Dic("DisAuthCode").ToString
            txtDisAuthority.Value = Dic("DisAuthName").ToString
            txtDisCateg.Value = Dic("DisCategory").ToString
            hdnDisCategCode.Value = Dic("DisCategCode").ToString
            txtDoc.Value = Dic("DocName").ToString
            HidDocCode.Value = Dic("DocCode").ToString
            Div_Issue_Number.InnerText = Imno

            Dim Ou_Code As String = Dic("ou_code").ToString
            ' An ou_code that is empty or only spaces falls back to the session outlet. The chosen
            ' code filters the detail query and is also stamped on every item row.
            If Ou_Code.Trim = "" Then
                Ou_Code = Session("OutLetCode").ToString
            End If

            ' Each row is one batch of one item, so an item issued from two batches gives two rows
            ' with the same IT_CODE.
            Dim dtIssue As DataTable = _issuetoPatBll.GetChildDatas(ReqNo, Imno, Ou_Code)
            ' dtRef is the per-item table bound to RptMedicine. Its columns are added without a
            ' type, so they are String columns and the values assigned below are stored as text.
            Dim dtRef As New DataTable
            dtRef.Columns.Add("Slno")
            dtRef.Columns.Add("MedDesc")
            dtRef.Columns.Add("MedCode")
            dtRef.Columns.Add("Qty")
            dtRef.Columns.Add("Loose")
            dtRef.Columns.Add("Removed")
            dtRef.Columns.Add("Breakable")
            dtRef.Columns.Add("BreakableQty")
            dtRef.Columns.Add("Discount")
            dtRef.Columns.Add("DiscountPer")
            dtRef.Columns.Add("Coper")
            dtRef.Columns.Add("CopayAmt")
            dtRef.Columns.Add("Stockable")
            dtRef.Columns.Add("BatchRqd")
            dtRef.Columns.Add("TotalAmount")
            dtRef.Columns.Add("MedTax")
            dtRef.Columns.Add("MedCess")
            dtRef.Columns.Add("BmcSlno")
            dtRef.Columns.Add("DocType")
            dtRef.Columns.Add("ItemSlno")
            dtRef.Columns.Add("DocNo")
            dtRef.Columns.Add("ItemRefund")
            dtRef.Columns.Add("Scheme") '' Added for Copay changes
            dtRef.Columns.Add("TaxDesc") '' Added for GST
            dtRef.Columns.Add("TaxCode")
            dtRef.Columns.Add("ActTaxcode")      '' Added for OU Tax
            dtRef.Columns.Add("TaxPer")
            dtRef.Columns.Add("Cessper")
            dtRef.Columns.Add("TaxAmount")
            dtRef.Columns.Add("CessAmount")
            dtRef.Columns.Add("PatPayTax")
            dtRef.Columns.Add("CusPayTax")
            dtRef.Columns.Add("CessCh")
            dtRef.Columns.Add("CessCr")
            dtRef.Columns.Add("Ou_Code")

            '' Batch Table

            Dim dtbatch As New DataTable
            ' dtbatch is the per-batch table bound to RptBatchDet. Only BAmount has a numeric
            ' type, so the rounded amount computed later stays a Decimal.
            dtbatch.Columns.Add("MedCode")
            dtbatch.Columns.Add("BatchCode")
            dtbatch.Columns.Add("BExpDate")
            dtbatch.Columns.Add("BQty")
            dtbatch.Columns.Add("BActQty")
            dtbatch.Columns.Add("BLoose")
            dtbatch.Columns.Add("BDisc")
            dtbatch.Columns.Add("BType")
            dtbatch.Columns.Add("BMrp")
            dtbatch.Columns.Add("BOrgMrp")
            dtbatch.Columns.Add("BAmount", Type.GetType("System.Decimal"))
            dtbatch.Columns.Add("BPRate")
            dtbatch.Columns.Add("BPurType")
            dtbatch.Columns.Add("BMrpType")
            dtbatch.Columns.Add("BStrip")
            dtbatch.Columns.Add("BStockable")
            dtbatch.Columns.Add("BBatchRod")
            dtbatch.Columns.Add("BQoH")
            dtbatch.Columns.Add("BSUCode")
            dtbatch.Columns.Add("BItnPack")
            dtbatch.Columns.Add("BTxCode")
            dtbatch.Columns.Add("BTxSlaper")
            dtbatch.Columns.Add("BCessper")
            dtbatch.Columns.Add("BDocDt")
            dtbatch.Columns.Add("BDocNo")
            dtbatch.Columns.Add("BDocType")
            dtbatch.Columns.Add("BItcSlno")
            dtbatch.Columns.Add("BActTxCode")
            dtbatch.Columns.Add("BActLoose")
            dtbatch.Columns.Add("TaxAmountVal")
            dtbatch.Columns.Add("CessAmountVal")


            Dim dv As DataView = New DataView(dtIssue)
            ' An item whose batch rows differ in any listed column gives several distinct rows.
            ' Only the first match is used below, so per-item values such as DiscountPer come
            ' from that row.
            Dim distinctDT As DataTable = dv.ToTable(True, "BmcSlno", "ITC_DOCTYPE", "ITC_SLNO", "ITC_DOCNO", "BDC_DRGCODE", "IT_CODE", "ITC_DESC", "PBC_ITC_BREAKABLE", "PBN_ITN_BREAKQTY", "BMN_DISAMT", "BMN_DISPER", "RPN_COPAYMENTPER", "RPN_COPAYMENT", "MCC_STOCKABLE", "MCC_BATCHRQD", "BDN_AMOUNT", "BMN_SALETAX", "BMN_CESS", "TaxDesc", "TaxCode", "ActTaxcode", "TaxPer", "Cessper", "TaxAmount", "CessAmount", "PatPayTax", "CusPayTax", "CessCh", "CessCr")
            ' Distinct keeps the order in which item codes first appear, so Slno numbers items in
            ' that order. IT_CODE must hold a String here, or DirectCast throws.
            Dim distinctArray As String() = dtIssue.Rows.Cast(Of DataRow)().Select(Function(x) DirectCast(x("IT_CODE"), String)).Distinct().ToArray()
            Dim Slno As Integer = 0
            Dim row As DataRow


            Dim dicDistinct As DataRow
            For DisiT = 0 To distinctArray.Length - 1
                ' When no distinct row has this code, FirstOrDefault gives Nothing, and the item
                ' is skipped without using up a serial number.
                dicDistinct = distinctDT.Select("IT_CODE='" & distinctArray(DisiT) & "'", "").FirstOrDefault
                If Not IsNothing(dicDistinct) Then
                    row = dtRef.NewRow
                    Slno += 1
                    row("Slno") = Slno
                    row("MedDesc") = dicDistinct("ITC_DESC")
                    row("MedCode") = dicDistinct("IT_CODE")
                    Dim chkScheme As New DataTable

                    ' The code was taken from dtIssue, so this selection has at least one row, and
                    ' the item's scheme flag is read from its first batch row.
                    chkScheme = dtIssue.Select(" IT_CODE='" & dicDistinct("IT_CODE").ToString() & "' ").CopyToDataTable()
                    If Not IsNothing(chkScheme) AndAlso chkScheme.Rows.Count > 0 Then

                        row("Scheme") = chkScheme.Rows(0)("RPC_SCHEME") '' For copay
                    Else
                        row("Scheme") = "N"
                    End If
                    ' Quantity, loose, discount, amount, tax and cess are summed over all batch rows
                    ' of the item. The other fields come from one distinct row.
                    row("Qty") = dtIssue.Compute("SUM(BDN_QTY)", "IT_CODE='" & dicDistinct("IT_CODE").ToString() & "'")
                    ' Example: two batches with loose 3 and 0 give Loose 3. If every value is
                    ' null, SUM returns DBNull.
                    row("Loose") = dtIssue.Compute("SUM(BDN_LOOSE)", "IT_CODE='" & dicDistinct("IT_CODE").ToString() & "'")
                    row("Removed") = 0
                    row("Breakable") = dicDistinct("PBC_ITC_BREAKABLE")
                    row("BreakableQty") = dicDistinct("PBN_ITN_BREAKQTY")
                    row("Discount") = dtIssue.Compute("SUM(BMN_DISAMT)", "IT_CODE='" & dicDistinct("IT_CODE").ToString() & "'")
                    row("DiscountPer") = dicDistinct("BMN_DISPER")
                    row("Coper") = dicDistinct("RPN_COPAYMENTPER")
                    row("CopayAmt") = dicDistinct("RPN_COPAYMENT")
                    row("Stockable") = dicDistinct("MCC_STOCKABLE")
                    row("BatchRqd") = dicDistinct("MCC_BATCHRQD")
                    row("TotalAmount") = dtIssue.Compute("SUM(BDN_AMOUNT)", "IT_CODE='" & dicDistinct("IT_CODE").ToString() & "'")
                    row("MedTax") = dtIssue.Compute("SUM(BMN_SALETAX)", "IT_CODE='" & dicDistinct("IT_CODE").ToString() & "'")
                    row("MedCess") = dtIssue.Compute("SUM(BMN_CESS)", "IT_CODE='" & dicDistinct("IT_CODE").ToString() & "'")
                    row("BmcSlno") = dicDistinct("BmcSlno")
                    row("DocType") = dicDistinct("ITC_DOCTYPE")
                    row("ItemSlno") = dicDistinct("ITC_SLNO")
                    row("DocNo") = dicDistinct("ITC_DOCNO")
                    '' OU tax
                    row("TaxDesc") = dicDistinct("TaxDesc")
                    row("TaxCode") = dicDistinct("TaxCode")
                    row("ActTaxcode") = dicDistinct("ActTaxcode")
                    row("TaxPer") = dicDistinct("TaxPer")
                    row("Cessper") = dicDistinct("Cessper")
                    row("TaxAmount") = dicDistinct("TaxAmount")
                    row("CessAmount") = dicDistinct("CessAmount")
                    row("PatPayTax") = dicDistinct("PatPayTax")
                    row("CusPayTax") = dicDistinct("CusPayTax")
                    row("CessCh") = dicDistinct("CessCh")
                    row("CessCr") = dicDistinct("CessCr")
                    '' For copay
                    If dtIssue.Select("IT_CODE='" & dicDistinct("IT_CODE").ToString() & "' and ItemRefund='Y'").Count <> 0 Then
                        row("ItemRefund") = "Y"
                    Else
                        row("ItemRefund") = "N"
                    End If
                    row("OU_Code") = Ou_Code
                    dtRef.Rows.Add(row)

                    ' This keeps a running total of the item copay amounts. The late-bound + turns
                    ' the stored text into a number, so items with 12.5 and 7.5 leave 20.
                    Session("copay") = Session("copay") + row("CopayAmt")

                End If

            Next


            ' The item lines are bound before the batch loop, and that loop does not change dtRef.
            RptMedicine.DataSource = dtRef
            RptMedicine.DataBind()

            Dim ScAmount As Double = 0
            Dim Editisamt As Double = 0
            Dim grossTotal As Double = 0
            Dim grossAmount As Double = 0
            Dim _ScAmount As Double = 0
            Dim _CrAmount As Double = 0
            Dim Sumtotalamt As Double = 0
            Dim _totAmount As Double
            ' Each batch row becomes one dtbatch row and adds to the gross, net and scheme totals
            ' used after the loop.
            For Each drIssue As DataRow In dtIssue.Rows
                row = dtbatch.NewRow

                row("MedCode") = drIssue("IT_CODE")
                row("BatchCode") = drIssue("ITC_BATCHNO")
                row("BExpDate") = drIssue("ITD_EXPDATE")
                row("BQty") = drIssue("BDN_QTY")
                row("BActQty") = drIssue("ActQty")
                row("BLoose") = drIssue("BDN_LOOSE")
                row("BDisc") = drIssue("BMN_DISAMT")
                ' Only the codes N, P and B get a display label. Any other code leaves BType
                ' empty, although the raw code is still kept in BMrpType.
                Select Case drIssue("ITC_MRPTYPE")
                    Case "N"
                        row("BType") = "Nos"
                    Case "P"
                        row("BType") = "Packet"
                    Case "B"
                        row("BType") = "Box"
                End Select
                row("BMrp") = drIssue("ITN_MRP")
                row("BOrgMrp") = drIssue("ITN_ORIGINALMRP")
                ' This MRP value is temporary, because BAmount is overwritten with the computed
                ' batch amount before the row is added.
                row("BAmount") = drIssue("ITN_MRP")
                row("BPRate") = drIssue("ITN_PRATE")
                row("BPurType") = drIssue("ITC_PURTYPE")
                row("BMrpType") = drIssue("ITC_MRPTYPE")
                row("BStrip") = drIssue("ITN_STRIP")
                row("BStockable") = drIssue("MCC_STOCKABLE")
                row("BBatchRod") = drIssue("MCC_BATCHRQD")
                row("BQoH") = drIssue("BDN_QOH")
                row("BSUCode") = drIssue("SU_CODE")
                row("BItnPack") = drIssue("ITN_PACK")
                row("BTxCode") = drIssue("TX_CODE")
                row("BTxSlaper") = drIssue("TXN_SALPER")
                row("BCessper") = drIssue("TXN_CESSPER")
                row("BDocDt") = drIssue("ITD_DOCDT")
                row("BDocNo") = drIssue("ITC_DOCNO")
                row("BDocType") = drIssue("ITC_DOCTYPE")
                row("BItcSlno") = drIssue("ITC_SLNO")
                row("BActLoose") = drIssue("ActLoose")
                row("TaxAmountVal") = drIssue("BMN_SALETAX")
                row("CessAmountVal") = drIssue("BMN_CESS")
                Dim DelMrpType As String = drIssue("ITC_MRPTYPE").ToString()
                Dim DelScheme As String = drIssue("RPC_SCHEME").ToString()

                ' An empty MRP type is treated as per-unit pricing in both amount calculations
                ' below.
                If DelMrpType = "" Then
                    DelMrpType = "N"
                End If

                ' An empty or zero strip or pack count becomes 1, so the divisions below never
                ' divide by zero and leave the MRP unchanged in that case.
                Dim BStrip As Double = If(drIssue("ITN_STRIP").ToString() = "", 0, Convert.ToDouble(drIssue("ITN_STRIP")))
                If BStrip = 0 Then : BStrip = 1 : End If
                Dim ITN_PACK As Double = If(drIssue("ITN_PACK").ToString() = "", 0, Convert.ToDouble(drIssue("ITN_PACK")))
                If ITN_PACK = 0 Then : ITN_PACK = 1 : End If

                ' ScAmount is declared outside the loop and reset here, so a row with a null break
                ' quantity adds no loose amount.
                ScAmount = 0
                ' The loose amount is the MRP brought down to one breakable unit and multiplied by
                ' the loose count. Example: type P (the Else case), MRP 100, strip 10, break
                ' quantity 1, loose 3 gives 100/10/1*3 = 30. A break quantity of 0 is treated as
                ' 1.
                If Not IsDBNull(drIssue("PBN_ITN_BREAKQTY")) Then
                    Dim BreakQty As Double
                    If drIssue("PBN_ITN_BREAKQTY") = 0 Then
                        BreakQty = 1
                    Else
                        BreakQty = drIssue("PBN_ITN_BREAKQTY")

                    End If
                    Select Case DelMrpType

                        Case "N"
                            ScAmount = ((CDbl(drIssue("ITN_MRP")) / BreakQty) * CDbl(drIssue("BDN_LOOSE")))

                        Case "B"
                            ScAmount = ((CDbl(drIssue("ITN_MRP")) / ITN_PACK / BStrip / BreakQty) * CDbl(drIssue("BDN_LOOSE")))

                        Case Else
                            ScAmount = ((CDbl(drIssue("ITN_MRP")) / BStrip / BreakQty) * CDbl(drIssue("BDN_LOOSE")))

                    End Select


                End If

                ' BDN_AMOUNT is split by scheme flag. 'N' amounts go to _ScAmount, which later
                ' shows as the non-insured amount, and 'Y' amounts go to _CrAmount. Any other flag
                ' is counted in neither.
                Select Case DelScheme

                    Case "N"
                        _ScAmount += CDbl(drIssue("BDN_AMOUNT"))
                    Case "Y"
                        _CrAmount += CDbl(drIssue("BDN_AMOUNT"))

                End Select


                ' The amount for whole quantities depends on the MRP type. Example for type B: MRP
                ' 600, pack 5, strip 10, quantity 4 gives 600/5/10*4 = 48. For type N, the MRP is
                ' simply multiplied by the quantity.
                Select Case DelMrpType

                    Case "N"
                        _totAmount = (CDbl(drIssue("ITN_MRP")) * CDbl(drIssue("BDN_QTY")))
                    Case "B"
                        _totAmount = (CDbl(drIssue("ITN_MRP")) / ITN_PACK / BStrip * CDbl(drIssue("BDN_QTY"))) ''TO GET Box Completed Multy by strip
                    Case Else
                        _totAmount = (CDbl(drIssue("ITN_MRP")) / BStrip * CDbl(drIssue("BDN_QTY")))
                End Select

                ' The batch amount is the whole-quantity amount plus the loose amount, minus that
                ' batch's discount, rounded to decimalCount places. Example: 48 + 30 - 3 = 75.
                row("BAmount") = Math.Round(_totAmount + ScAmount - CDbl(drIssue("BMN_DISAMT")), Convert.ToInt32(decimalCount))




                dtbatch.Rows.Add(row)
                '' Copay
                grossTotal = grossTotal + _totAmount + ScAmount
                grossAmount = grossTotal
                Sumtotalamt = Sumtotalamt + ScAmount + _totAmount

            Next


            RptBatchDet.DataSource = dtbatch
            RptBatchDet.DataBind()

            ' Every batch row starts with its chksel box ticked. The item template must contain an
            ' HtmlInputCheckBox with that id.
            For i = 0 To RptBatchDet.Items.Count - 1
                CType(RptBatchDet.Items(i).FindControl("chksel"), HtmlInputCheckBox).Checked = True
            Next


            Dim totdiscount As Object

            Dim grosssales As Double = grossAmount

            ' SUM over all rows gives DBNull when there are no rows or every discount is null,
            ' which is why the check follows.
            totdiscount = dtIssue.Compute("SUM(BMN_DISAMT)", "")

            txtgrosssales.Value = Math.Round(grosssales, Convert.ToInt32(decimalCount))
            If Not IsDBNull(totdiscount) Then
                txtdiscount.Value = Math.Round(totdiscount, Convert.ToInt32(decimalCount))
            Else
                txtdiscount.Value = "0.00"
            End If

            ' The net is the pre-discount total minus the rounded discount already shown. Example:
            ' 150 - 5 = 145.
            txtnetsales.Value = Math.Round((Sumtotalamt) - CDbl(txtdiscount.Value), Convert.ToInt32(decimalCount))

            Dim tottax As Double = 0
            Dim totcess As Double = 0
            Dim patPayTaxAmt As Double = 0
            Dim cusPayTaxAmt As Double = 0
            Dim CessCh As Double = 0
            Dim CessCr As Double = 0


            Dim dv1 = New DataView(dtIssue)
            ' ToTable with distinct False keeps every batch row, so the sums below cover all
            ' batches.
            Dim SelTaxQ As DataTable = dv1.ToTable(False, "BMN_SALETAX", "BMN_CESS", "CUSPAYTAX", "PATPAYTAX", "CessCh", "CessCr")
            If SelTaxQ.Rows.Count > 0 Then
                ' A Compute result is assigned to a Double here, so a DBNull sum throws and the
                ' Catch handles it.
                tottax = SelTaxQ.Compute("SUM(BMN_SALETAX)", "")
                totcess = SelTaxQ.Compute("SUM(BMN_CESS)", "")
                patPayTaxAmt = SelTaxQ.Compute("SUM(PATPAYTAX)", "")  '' for gst
                cusPayTaxAmt = SelTaxQ.Compute("SUM(CUSPAYTAX)", "")
                '' cess S/C
                CessCh = Val(SelTaxQ.Rows(0)("CessCh") & "")
                CessCr = Val(SelTaxQ.Rows(0)("CessCr") & "")
                txtsalestax.Value = Math.Round(tottax, Convert.ToInt32(decimalCount))
                txtcess.Value = Math.Round(totcess, Convert.ToInt32(decimalCount))
            Else
                txtsalestax.Value = CDbl(0)
                txtcess.Value = CDbl(0)
            End If
            '' S/C changes
            If ChkInsurance.Checked = True Or hidScCode.Value <> "" Then
                txtcopayment.Value = Session("copay")
                txtnoninsured.Value = _ScAmount


                ' The patient pays the non-scheme amount plus the copay sum. Example: 40 + 20 =
                ' 60.
                Dim patPayAmount As Double = _ScAmount + txtcopayment.Value
                txtpatpayable.Value = Math.Round(patPayAmount, Convert.ToInt32(decimalCount))

                '' Final amount S/C

                txtfinalamt.Value = Val(txtnetsales.Value) + (Val(txtsalestax.Value) + CDbl(txtcess.Value))


                ' The credit is the net minus the patient's part, for example 145 - 60 = 85. When
                ' hidMhcGst is V or Y the credit stays 85. Otherwise sales tax and cess are added,
                ' so with tax 10 and cess 1 it becomes 96.
                Dim Creditcal As Double = CDbl(txtnetsales.Value) - patPayAmount
                If hidMhcGst.Value = "V" Or hidMhcGst.Value = "Y" Then  '' handles 'Y' cases for GST
                    txtcredit.Value = Math.Round(Creditcal, Convert.ToInt32(decimalCount))
                Else

                    txtcredit.Value = Math.Round(Creditcal + CDbl(txtsalestax.Value) + CDbl(txtcess.Value), Convert.ToInt32(decimalCount))

                End If

                CusPayTax.Value = cusPayTaxAmt
                ' The customer total adds the customer-paid tax and CessCr to the credit. The
                ' patient total adds the patient-paid tax and CessCh to the patient's part.
                totCusPayAmount.Value = Math.Round(Creditcal + cusPayTaxAmt + CessCr, Convert.ToInt32(decimalCount))
                PatPayTax.Value = patPayTaxAmt
                totPatPayAmount.Value = Math.Round(patPayAmount + patPayTaxAmt + CessCh, Convert.ToInt32(decimalCount))
                '' cess
                txtCessCh.Value = CessCh
                txtCessCr.Value = CessCr
            Else
                ''noncopay
                txtfinalamt.Value = Math.Round(CDbl(Sumtotalamt) + CDbl(txtsalestax.Value) + CDbl(txtcess.Value) - CDbl(txtdiscount.Value), Convert.ToInt32(decimalCount))

                Dim NonIns_Patamt As Double = Math.Round(CDbl(Sumtotalamt) - CDbl(txtdiscount.Value), Convert.ToInt32(decimalCount))


                txtnoninsured.Value = NonIns_Patamt

                ' The patient payable is the non-insured amount plus whatever txtcredit holds at
                ' this point, because this branch does not set txtcredit.
                Dim patpay As Double = CDbl(txtnoninsured.Value) + CDbl(txtcredit.Value)
                txtpatpayable.Value = Math.Round(patpay, Convert.ToInt32(decimalCount))
                PatPayTax.Value = patPayTaxAmt
                '' cess
                totPatPayAmount.Value = Math.Round(patpay + patPayTaxAmt + CessCh, Convert.ToInt32(decimalCount))
                txtCessCh.Value = CessCh

            End If

            ' DisableItems runs first. The discount authority and category inputs are then enabled
            ' and marked mandatory only when a discount exists and the matching hidden flag is
            ' 'Y'.
            _genFun.RunScript(Me, "DisableItems();", False)
            If Val(txtdiscount.Value) > 0 Then

                _genFun.RunScript(Me, "$('#txtDisAuthority').removeAttr('disabled', 'disabled');", True)
                _genFun.RunScript(Me, "$('#txtDisCateg').removeAttr('disabled', 'disabled');", True)
                If hdnAuthorMand.Value = "Y" Then
                    _genFun.RunScript(Me, "$('#txtDisAuthority').addClass('Mandatory');", True)
                End If

                If hdnCategMand.Value = "Y" Then
                    _genFun.RunScript(Me, "$('#txtDisCateg').addClass('Mandatory');", True)
                End If

            Else
                _genFun.RunScript(Me, "$('#txtDisAuthority').attr('disabled', 'disabled');", True)
                _genFun.RunScript(Me, "$('#txtDisCateg').attr('disabled', 'disabled');", True)
                _genFun.RunScript(Me, "$('#txtDisAuthority').removeClass('Mandatory');", True)
                _genFun.RunScript(Me, "$('#txtDisCateg').removeClass('Mandatory');", True)

            End If
            ' Doctor, issued-by, discount authority and discount category inputs are disabled
            ' after the discount branch, and this includes the two fields that branch may have
            ' enabled.
            _genFun.RunScript(Me, "$('#txtDoc').attr('disabled', 'disabled');", True)
            _genFun.RunScript(Me, "$('#txtIssuedBy').attr('disabled', 'disabled');", True)
            _genFun.RunScript(Me, "$('#txtDisAuthority').attr('disabled', 'disabled');", True)
            _genFun.RunScript(Me, "$('#txtDisCateg').attr('disabled', 'disabled');", True)
            ' Without cancel rights, the delete icons are hidden.
            If hdnCancelRight.Value = "N" Then
                _genFun.RunScript(Me, " $('.DelImage').css('display', 'none');", True)
            End If
        Catch ex As Exception
            ' Errors are logged and shown; the page can be left partly filled.
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            ' The message is encoded as a JavaScript string, so quotes or line breaks in it cannot
            ' break the ShowError call.
            _genFun.RunScript(Me, "ShowError('Error','" & HttpUtility.JavaScriptStringEncode(ex.Message) & "');", False)
        End Try


    End Sub


#End Region


End Class
