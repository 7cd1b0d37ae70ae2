' Handles a hidden trigger button on the patient issue page. It turns the medicine row being
' edited into a per-batch issue breakdown, using the stock batches the outlet holds for that
' medicine. It reads that row's controls, builds a batch table with rates adjusted for tax, checks
' the requested whole and loose quantities against total stock, and binds the table to
' RptBatchDet. It then fills the quantities batch by batch, working out taxable value, GST and
' cess for each row. Client scripts are registered at the end so the browser can recalculate
' discount, copay and focus.
Imports System.Web
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports Cylaza.Mediware.CAS.Domain

Partial Public Class NS_IssuetoPatientDup
    Inherits System.Web.UI.Page
#Region "Handles"
    ''' <summary>
    ''' Runs in one request: read inputs, build and bind batches, validate stock, then allocate over
    ''' the bound repeater items. The allocation reads RptBatchDet.Items, so the table must be bound
    ''' before the allocation loop runs.
    ''' </summary>
    Protected Sub btndummy_Click(sender As Object, e As EventArgs) Handles btndummy.Click
        Dim ObjDeptIssue As New DepartmentIssueBLL
        Dim objIssueToPatient As New IPIssuetoPatientsBLL
        Dim MedCode, Qty, Loose, Discount, StrBreak As String
        Dim BreakableQty As Double
        Dim StrAmount, StrStockable, Qoh, BatchRequired As String
        Dim TaxAmount, GstTaxAmount As Double
        Dim Amount As Double
        Dim dr As DataRow
        Dim dt As New DataTable
        Dim TotalBalQty As Double = 0
        Dim TotalBalLoose As Double = 0
        Amount = 0.0
        Dim dtBatchTable As New DataTable
        ' Batch columns are text except BAmount, which is Decimal. Values such as BMrp are written
        ' as Double but come back as strings.
        dtBatchTable.Columns.Add("MedCode")
        dtBatchTable.Columns.Add("BatchCode")
        dtBatchTable.Columns.Add("BExpDate")
        dtBatchTable.Columns.Add("BQty")
        dtBatchTable.Columns.Add("BActQty")
        dtBatchTable.Columns.Add("BLoose")
        dtBatchTable.Columns.Add("BDisc")
        dtBatchTable.Columns.Add("BType")
        dtBatchTable.Columns.Add("BMrp")
        dtBatchTable.Columns.Add("BOrgMrp")
        dtBatchTable.Columns.Add("BAmount", Type.GetType("System.Decimal"))
        dtBatchTable.Columns.Add("BPRate")
        dtBatchTable.Columns.Add("BPurType")
        dtBatchTable.Columns.Add("BMrpType")
        dtBatchTable.Columns.Add("BStrip")
        dtBatchTable.Columns.Add("BStockable")
        dtBatchTable.Columns.Add("BBatchRod")
        dtBatchTable.Columns.Add("BQoH")
        dtBatchTable.Columns.Add("BSUCode")
        dtBatchTable.Columns.Add("BItnPack")
        dtBatchTable.Columns.Add("BTxCode")
        dtBatchTable.Columns.Add("BActTxCode")
        dtBatchTable.Columns.Add("BTxSlaper")
        dtBatchTable.Columns.Add("BCessper")
        dtBatchTable.Columns.Add("BDocDt")
        dtBatchTable.Columns.Add("BDocNo")
        dtBatchTable.Columns.Add("BDocType")
        dtBatchTable.Columns.Add("BItcSlno")
        dtBatchTable.Columns.Add("BActLoose")
        dtBatchTable.Columns.Add("TaxAmountVal")
        dtBatchTable.Columns.Add("CessAmountVal")
        Dim dtDummyTable As DataTable
        ' The clone has these columns but no rows. It is bound when validation fails, so the batch
        ' grid shows empty.
        dtDummyTable = dtBatchTable.Clone
        ' Every input comes from the last child of RptMedicine's control collection, so only that
        ' row is processed on this postback.
        MedCode = DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("hidMedCode"), HtmlInputHidden).Value
        Qty = (DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("TxtQty"), HtmlInputText).Value)
        Loose = (DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtLoose"), HtmlInputText).Value)
        Qoh = (DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("hidQoh"), HtmlInputHidden).Value)
        StrAmount = DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("hidAmount"), HtmlInputHidden).Value
        StrStockable = DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("hidStockable"), HtmlInputHidden).Value
        BatchRequired = DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("hidBatchRqd"), HtmlInputHidden).Value
        Discount = (DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("TxtDiscount"), HtmlInputText).Value)
        StrBreak = DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("hidbreakableQty"), HtmlInputHidden).Value
        Dim StrTaxPer As String = (DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtTaxPer"), HtmlInputText).Value.Trim)
        Dim StrCessPer As String = (DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtCessper"), HtmlInputText).Value.Trim)
        ' A breakable quantity that is blank or "0" becomes 1, so the loose-stock limits and the
        ' per-loose rate divisions below never divide by zero. For example, "" gives 1 and "10"
        ' gives 10.
        BreakableQty = Convert.ToDouble(IIf(StrBreak = "" Or StrBreak = "0", 1, StrBreak))
        Try
            Dim salPer As Double = 0.0
            Dim CessPer As Double = 0.0
            Dim Salefinal As String = ""
            ' Batches are loaded when a medicine code and whole quantity are given, or when any
            ' loose quantity is given. If neither holds, an empty grid is bound.
            If (MedCode <> "" And Qty <> "") Or (Loose <> "") Then
                ' This value is replaced on each batch pass further down by that batch's cess
                ' percent.
                hidSalesCess.Value = objIssueToPatient.GetCessAmount(Session("OutletCode").ToString)
                dt = ObjDeptIssue.GeBatchDetailsForMedicine(MedCode, Session("OutletCode").ToString)
                If dt.Rows.Count > 0 Then
                    For Each drBatch As DataRow In dt.Rows
                        dr = dtBatchTable.NewRow
                        dr("MedCode") = MedCode.ToString
                        dr("BatchCode") = drBatch("ITC_BATCHNO").ToString
                        dr("BExpDate") = drBatch("ITD_EXPDATE").ToString
                        dr("BQty") = 0
                        dr("BPRate") = drBatch("ITN_PRATE").ToString
                        dr("BPurType") = drBatch("ITC_PURTYPE").ToString
                        dr("BMrpType") = drBatch("ITC_MRPTYPE").ToString
                        dr("BStrip") = drBatch("ITN_STRIP").ToString
                        dr("BStockable") = StrStockable.ToString
                        dr("BBatchRod") = BatchRequired.ToString
                        dr("BQoH") = Qoh.ToString
                        dr("BSUCode") = drBatch("SU_CODE").ToString
                        dr("BItnPack") = drBatch("ITN_PACK").ToString
                        ' For a non-GST patient, the row's tax code is the nil tax code and its
                        ' slab and cess are zero. The batch's real code is kept in BActTxCode.
                        If hfGSTTIpPatient.Value = "N" Then
                            dr("BTxCode") = hdnmhcNillTaxCode.Value
                            dr("BActTxCode") = drBatch("TX_CODE").ToString
                            dr("BTxSlaper") = 0
                            dr("BCessper") = 0
                        Else
                            If hdntaxChanged.Value = "Y" Then
                                ' When the user has changed the tax on the medicine row, the row's
                                ' tax code and percentages apply to every batch. CType on an empty
                                ' box throws and falls into the Catch.
                                Salefinal = DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("hidTaxCode"), HtmlInputHidden).Value.Trim
                                salPer = CType(DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtTaxPer"), HtmlInputText).Value.Trim, Double)
                                CessPer = CType(DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtCessper"), HtmlInputText).Value.Trim, Double)
                            Else
                                ' Without a manual change, each batch uses its own tax code, sales
                                ' percent and cess percent.
                                Salefinal = drBatch("TX_CODE").ToString
                                salPer = CType(drBatch("TXN_SALPER").ToString, Double)
                                CessPer = CType(drBatch("TXN_CESSPER").ToString, Double)
                            End If
                            dr("BTxCode") = Salefinal
                            dr("BTxSlaper") = salPer
                            dr("BCessper") = CessPer
                        End If

                        dr("BDocDt") = drBatch("ITD_DOCDT").ToString
                        dr("BDocNo") = drBatch("ITC_DOCNO").ToString
                        dr("BDocType") = drBatch("ITC_DOCTYPE").ToString
                        dr("BActQty") = drBatch("ITN_QTY").ToString
                        dr("BItcSlno") = drBatch("ITC_SLNO").ToString
                        dr("BActLoose") = drBatch("ITN_LOOSE").ToString
                        dr("BDisc") = Discount
                        dr("TaxAmountVal") = "0.00"
                        dr("BLoose") = 0

                        ' A MRP type other than B, N or P leaves BType empty.
                        Select Case drBatch("ITC_MRPTYPE").ToString
                            Case "B"
                                dr("BType") = "Box"
                            Case "N"
                                dr("BType") = "Nos"
                            Case "P"
                                dr("BType") = "Pack"
                        End Select
                        Dim originalMRP As Double = 0.0
                        Dim PsTax As Double = 0.0
                        Dim mhcacutal As Double = 0.0
                        If hfGSTTIpPatient.Value = "N" Then
                            ' The MRP is grossed up by the batch's sales percent. salPer is set to
                            ' that percent so the loose branch below uses the same value.
                            ' TaxAmount is always zero here.
                            PsTax = Val(drBatch("ITN_MRP")) * Val(drBatch("TXN_SALPER").ToString) / 100
                            originalMRP = Val(drBatch("ITN_MRP")) + PsTax
                            TaxAmount = originalMRP * 0 / 100
                            salPer = Val(drBatch("TXN_SALPER").ToString)
                        Else
                            If hdntaxChanged.Value <> "Y" Then

                                ' Copies the batch's tax values back into the medicine row. With
                                ' several batches, the last batch's values are the ones left in
                                ' the row.
                                DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtTaxPer"), HtmlInputText).Value = drBatch("Txn_Salper")
                                DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtCessPer"), HtmlInputText).Value = drBatch("TXN_CESSPER")
                                DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("hidTaxCode"), HtmlInputHidden).Value = drBatch("TX_CODE")
                                DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("hidTaxVal"), HtmlInputHidden).Value = drBatch("Txn_Salper")
                                DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("hidActTaxCode"), HtmlInputHidden).Value = drBatch("TX_CODE")
                                DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("hidTaxDesc"), HtmlInputHidden).Value = drBatch("TXC_DESC")
                                DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtTaxDesc"), HtmlInputText).Value = drBatch("TXC_DESC")
                                DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("hidCessper"), HtmlInputHidden).Value = drBatch("TXN_CESSPER")
                                DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("hidTaxPer"), HtmlInputHidden).Value = drBatch("Txn_Salper")
                            End If
                            ' The MRP is grossed up and then divided back out by sales plus cess,
                            ' truncated to decimalCount places. For example, MRP 100, salPer 12
                            ' and CessPer 1 give 112, and 112 / 1.13 = 99.115…, truncated to 99.11
                            ' at two places.
                            PsTax = Val(drBatch("ITN_MRP")) * salPer / 100
                            originalMRP = Val(drBatch("ITN_MRP")) + PsTax
                            PsTax = (100 + salPer + CessPer) / 100
                            mhcacutal = Math.Truncate(originalMRP / PsTax * Math.Pow(10, decimalCount)) / Math.Pow(10, decimalCount)
                            GstTaxAmount = mhcacutal * salPer / 100
                        End If
                        ' Both branches set BMrp the same way, grossed-up MRP for non-GST and the
                        ' net truncated rate otherwise. Only the no-loose branch registers
                        ' ValidateBreakable.
                        If Loose = "" Then
                            If hfGSTTIpPatient.Value = "N" Then
                                PsTax = Val(drBatch("ITN_MRP")) * Val(drBatch("TXN_SALPER").ToString) / 100
                                originalMRP = Val(drBatch("ITN_MRP")) + PsTax
                                dr("BMrp") = originalMRP
                            Else
                                PsTax = Val(drBatch("ITN_MRP")) * salPer / 100
                                originalMRP = Val(drBatch("ITN_MRP")) + PsTax

                                PsTax = (100 + salPer + CessPer) / 100
                                mhcacutal = Math.Truncate(originalMRP / PsTax * Math.Pow(10, decimalCount)) / Math.Pow(10, decimalCount)
                                dr("BMrp") = mhcacutal
                            End If
                            dr("BAmount") = 0.0
                            _genFun.RunScript(Me, "ValidateBreakable();", False)
                        Else
                            If hfGSTTIpPatient.Value = "N" Then
                                PsTax = Val(drBatch("ITN_MRP")) * salPer / 100
                                originalMRP = Val(drBatch("ITN_MRP")) + PsTax
                                dr("BMrp") = originalMRP
                            Else
                                PsTax = Val(drBatch("ITN_MRP")) * salPer / 100
                                originalMRP = Val(drBatch("ITN_MRP")) + PsTax

                                PsTax = (100 + salPer + CessPer) / 100
                                mhcacutal = Math.Truncate(originalMRP / PsTax * Math.Pow(10, decimalCount)) / Math.Pow(10, decimalCount)
                                dr("BMrp") = mhcacutal
                            End If
                            dr("BAmount") = 0.0
                        End If
                        ' BOrgMrp keeps the tax-inclusive MRP, while BMrp may hold the net rate
                        ' derived from it.
                        dr("BOrgMrp") = originalMRP
                        dtBatchTable.Rows.Add(dr)

                        ' These hidden fields end up holding the last processed batch's
                        ' percentages.
                        hidSalesTax.Value = salPer

                        hidSalesCess.Value = CessPer
                        ' A zero rate stops processing at the first such batch. The message is
                        ' shown, the medicine row is cleared, and only the batches built so far
                        ' are bound.
                        If dr("BMrp") = 0 Then
                            _genFun.RunScript(Me, "ShowError('Warning','Rate cannot be zero')", False)
                            DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtMedName"), HtmlInputText).Value = String.Empty
                            DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("hidMedCode"), HtmlInputHidden).Value = String.Empty
                            DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtMedName"), HtmlInputText).Focus()
                            DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("TxtQty"), HtmlInputText).Value = String.Empty
                            RptBatchDet.DataSource = dtBatchTable
                            RptBatchDet.DataBind()
                            Exit Sub
                        End If
                    Next
                    _genFun.RunScript(Me, "DiscountCalculation();", True)
                Else
                    ' Reached only when no batch rows came back. An expiry check result above zero
                    ' reports the medicine as expired, otherwise stock is reported missing. With
                    ' no medicine code, execution falls through with an empty table.
                    If MedCode <> "" Then
                        Dim result As Integer
                        result = objIssueToPatient.CheckMedicineValidation(Session("OutletCode").ToString, MedCode)
                        If result > 0 Then
                            _genFun.RunScript(Me, "ShowError('Warning','Expired Medicine')", False)
                            DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtMedName"), HtmlInputText).Value = String.Empty
                            DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("hidMedCode"), HtmlInputHidden).Value = String.Empty
                            DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtMedName"), HtmlInputText).Focus()
                            DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("TxtQty"), HtmlInputText).Value = String.Empty
                            RptBatchDet.DataSource = dtBatchTable
                            RptBatchDet.DataBind()
                            Exit Sub
                        Else
                            _genFun.RunScript(Me, "ShowError('Warning','Stock Not Found')", False)
                            DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtMedName"), HtmlInputText).Value = String.Empty
                            DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("hidMedCode"), HtmlInputHidden).Value = String.Empty
                            DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtMedName"), HtmlInputText).Focus()
                            DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("TxtQty"), HtmlInputText).Value = String.Empty
                            RptBatchDet.DataSource = dtBatchTable
                            RptBatchDet.DataBind()
                            Exit Sub
                        End If
                    End If
                End If
            Else
                RptBatchDet.DataSource = dtBatchTable
                RptBatchDet.DataBind()
            End If
            ' Binding here is what creates the RptBatchDet items that the allocation loop reads
            ' and writes.
            RptBatchDet.DataSource = dtBatchTable
            RptBatchDet.DataBind()
            If dt.Rows.Count > 0 Then
                ' Totals across all batches. Whole units and loose units are summed separately.
                TotalBalQty = dt.Compute("SUM(ITN_QTY)", "")
                TotalBalLoose = dt.Compute("SUM(ITN_LOOSE)", "")
            End If
            ' The table is stored with unallocated rows, BQty and BLoose at zero, so later
            ' postbacks can rebuild the grid. The per-item allocations are written only to the
            ' controls.
            ViewState("BatchTable") = dtBatchTable
            Dim Cess As Double = 0.0
            Dim SalesTax As Double = 0.0
            Dim TotalAmt As Double = 0.0
            ' Val("") is 0, so a blank quantity passes. For example, a request of 5 against batch
            ' totals of 3 clears the box and shows an empty grid.
            If Val(Qty) > TotalBalQty Then
                _genFun.RunScript(Me, "ShowError('Warning','Stock Not Available')", False)
                DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("TxtQty"), HtmlInputText).Value = ""
                DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("TxtQty"), HtmlInputText).Focus()
                RptBatchDet.DataSource = dtDummyTable
                RptBatchDet.DataBind()
                Exit Sub
            End If
            ' Loose units cannot exceed one breakable pack. The loose entry is dropped. If a whole
            ' quantity remains, processing continues with whole units only, otherwise it stops
            ' with an empty grid.
            If Val(Loose) > BreakableQty Then
                _genFun.RunScript(Me, "ShowError('Warning','Qty is greater than breakable qty')", False)
                DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtLoose"), HtmlInputText).Value = ""
                DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtLoose"), HtmlInputText).Focus()
                Loose = ""
                If Val(Qty) <= 0 Then
                    RptBatchDet.DataSource = dtDummyTable
                    RptBatchDet.DataBind()
                    Exit Sub
                End If
            ElseIf Val(Loose) > TotalBalLoose + (TotalBalQty * BreakableQty) - Val(IIf((Qty = ""), 0, Qty) * (BreakableQty)) Then
                _genFun.RunScript(Me, "ShowError('Warning','Stock Not Available')", False)
                DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtLoose"), HtmlInputText).Value = ""
                DirectCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtLoose"), HtmlInputText).Focus()
                Loose = ""
                If Val(Qty) <= 0 Then
                    RptBatchDet.DataSource = dtDummyTable
                    RptBatchDet.DataBind()
                    Exit Sub
                End If
            End If


            Dim plusMinusQty, plusMinusLoose As Double
            Dim MrpTypeCheck As String
            plusMinusQty = 0
            plusMinusLoose = 0
            Dim BActualQty As Double = 0.0
            Dim BActualLoose As Double = 0.0
            Dim BQty As Double = 0.0
            Dim BLoose As Double = 0.0
            Dim BBatchStrip As Double
            Dim BBatchItnPack As Double
            ' Fills demand greedily through the batches in bound order. Qty and Loose are reduced
            ' to the remaining shortfall as each batch is used.
            For i As Integer = 0 To RptBatchDet.Items.Count - 1
                BActualQty = Convert.ToDouble(DirectCast(RptBatchDet.Items(i).FindControl("hidBActQty"), HtmlInputHidden).Value)
                BActualLoose = Convert.ToDouble(DirectCast(RptBatchDet.Items(i).FindControl("hidBActLoose"), HtmlInputHidden).Value)
                MrpTypeCheck = DirectCast(RptBatchDet.Items(i).FindControl("hidMrpType"), HtmlInputHidden).Value
                If MrpTypeCheck = "" Then
                    MrpTypeCheck = "N"
                End If
                ' Strip and pack default to 1 when blank or zero, so the rate divisions below stay
                ' defined.
                BBatchStrip = If(DirectCast(RptBatchDet.Items(i).FindControl("hidStrip"), HtmlInputHidden).Value = "", 0.0, Convert.ToDouble(DirectCast(RptBatchDet.Items(i).FindControl("hidStrip"), HtmlInputHidden).Value))
                If BBatchStrip = 0 Then
                    BBatchStrip = 1
                End If
                BBatchItnPack = If(DirectCast(RptBatchDet.Items(i).FindControl("hidItnPack"), HtmlInputHidden).Value = "", 0.0, Convert.ToDouble(DirectCast(RptBatchDet.Items(i).FindControl("hidItnPack"), HtmlInputHidden).Value))

                If BBatchItnPack = 0 Then
                    BBatchItnPack = 1
                End If
                ' Loose capacity is the batch's loose stock plus its whole stock broken down, less
                ' the whole units still requested, floored at zero. For example, loose 2, whole 4,
                ' breakable 10 and Qty 3 give 2 + 40 − 30 = 12.
                If BActualQty > 0 Then
                    BActualLoose = BActualLoose + BActualQty * BreakableQty - Val(IIf((Qty = ""), 0, Qty) * (BreakableQty))
                Else
                    BActualLoose = BActualLoose + BActualQty * BreakableQty
                End If
                If BActualLoose <= 0 Then
                    BActualLoose = 0
                End If
                If i = 0 Then
                    ' Only the inputs that were supplied get a surplus or shortfall computed. An
                    ' uncomputed one keeps its previous value, which starts at 0 and yields a zero
                    ' allocation.
                    If Qty <> "" And Loose = "" Then
                        plusMinusQty = BActualQty - Val(Qty)
                    ElseIf Loose <> "" And Qty = "" Then
                        plusMinusLoose = BActualLoose - Val(Loose)
                    Else
                        plusMinusQty = BActualQty - Val(Qty)
                        plusMinusLoose = BActualLoose - Val(Loose)
                    End If
                Else
                    If Qty <> "" And Loose = "" Then
                        plusMinusQty = BActualQty - Val(Qty)
                    ElseIf Loose <> "" And Qty = "" Then
                        plusMinusLoose = BActualLoose - Val(Loose)
                    Else
                        plusMinusQty = BActualQty - Val(Qty)
                        plusMinusLoose = BActualLoose - Val(Loose)
                    End If
                End If
                ' A shortfall takes the whole batch and carries the rest forward. For example, Qty
                ' 5 against a batch of 3 gives BQty 3 and Qty "2" for the next batch. Zero or a
                ' surplus takes the full remaining request.
                If plusMinusQty = 0 Then
                    BQty = Val(Qty)
                ElseIf plusMinusQty < 0 Then
                    BQty = BActualQty
                    Qty = Val(Qty) - BActualQty
                Else
                    BQty = Val(Qty)
                End If

                If plusMinusLoose = 0 Then
                    BLoose = Val(Loose)
                ElseIf plusMinusLoose < 0 Then
                    BLoose = BActualLoose
                    Loose = Val(Loose) - BActualLoose
                Else
                    BLoose = Val(Loose)
                End If
                ' Any batch that receives a whole or loose quantity is ticked as selected.
                If (BQty <> 0 Or BLoose <> 0) Then
                    DirectCast(RptBatchDet.Items(i).FindControl("chksel"), HtmlInputCheckBox).Checked = True
                End If
                If Qty <> "" Then
                    DirectCast(RptBatchDet.Items(i).FindControl("TxtBQty"), HtmlInputText).Value = BQty
                End If
                If Loose <> "" Then
                    DirectCast(RptBatchDet.Items(i).FindControl("TxtBLoose"), HtmlInputText).Value = BLoose
                End If
                Dim MhcActualRate As Double = 0.0
                Dim BatchMrp As Double
                ' The rate is read from the bound label, which shows BMrp, the net or grossed-up
                ' rate from the build phase.
                BatchMrp = Convert.ToDouble(DirectCast(RptBatchDet.Items(i).FindControl("LblBMrp"), Label).Text)
                ' Per-loose rate depends on the MRP type. For example, type B with rate 120, pack
                ' 2, strip 3 and breakable 10 gives 120 / 2 / 3 / 10 = 2.
                If BLoose > 0 Then
                    Select Case MrpTypeCheck
                        Case "N"
                            MhcActualRate = BatchMrp / BreakableQty
                        Case "B"

                            MhcActualRate = BatchMrp / BBatchItnPack / BBatchStrip / BreakableQty
                        Case Else
                            MhcActualRate = BatchMrp / BBatchStrip / BreakableQty
                    End Select
                End If

                Dim ItemTaxAmount As Double = 0.0
                Dim mhcPercalculate As Double = 0.0
                Dim TshortRate As Double = 0.0
                Dim tsAmount As Double = 0.0
                Dim tsRate As Double = 0.0
                Dim taxablevalueAmount As Double = 0.0
                ' Reset for each batch, because this field also holds GST values from the build
                ' phase.
                gsttaxamount = 0.0
                Dim cessAmount As Double = 0.0
                Dim mhcActAmt As Double = 0.0
                Dim LooseTaxableVal As Double = 0.0
                Dim tsamtCess As Double = 0.0
                Dim taxper As Double
                Dim BatchCessPer As Double
                taxper = Convert.ToDouble(DirectCast(RptBatchDet.Items(i).FindControl("hidTxSlaper"), HtmlInputHidden).Value)
                BatchCessPer = Val(DirectCast(RptBatchDet.Items(i).FindControl("hidCessper"), HtmlInputHidden).Value)
                ' Whole-unit tax is the per-unit tax times BQty. The whole-unit value divides the
                ' rate by pack and strip for B, by strip for types other than N, and not at all
                ' for N.
                If BQty > 0 Then
                    mhcPercalculate = BatchMrp * taxper / 100
                    tsAmount = mhcPercalculate * BQty


                    Select Case MrpTypeCheck
                        Case "N"
                            mhcActAmt = BatchMrp * BQty
                        Case "B"

                            mhcActAmt = BatchMrp / BBatchItnPack / BBatchStrip * BQty
                        Case Else
                            mhcActAmt = BatchMrp / BBatchStrip * BQty
                    End Select
                End If
                ' Loose tax and value use the per-loose rate times the loose quantity allocated to
                ' this batch.
                If BLoose > 0 Then
                    TshortRate = MhcActualRate * taxper / 100
                    tsRate = TshortRate * BLoose
                    LooseTaxableVal = MhcActualRate * BLoose
                End If

                ItemTaxAmount = ItemTaxAmount + mhcPercalculate + TshortRate
                SalesTax = SalesTax + tsAmount + tsRate
                ' The batch's taxable value is its whole-unit value plus its loose value, and it
                ' is what the amount fields show.
                taxablevalueAmount = mhcActAmt + LooseTaxableVal
                If StrTaxPer = "" Then
                    StrTaxPer = "0"
                End If
                ' GST and cess are computed only when hidMhcGst is "V" or "Y". Cess is charged
                ' only when the GST amount is positive.
                If hidMhcGst.Value = "V" Or hidMhcGst.Value = "Y" Then

                    ' With gstNetTax "Y" the base is the batch's taxable value. Otherwise it is
                    ' the whole units' amount plus the loose value.
                    If gstNetTax = "Y" Then
                        gsttaxamount = taxablevalueAmount * taxper / 100
                        If gsttaxamount > 0 Then
                            cessAmount = taxablevalueAmount * BatchCessPer / 100
                        End If
                    Else
                        tsamtCess = LooseTaxableVal + mhcActAmt
                        gsttaxamount = tsamtCess * taxper / 100
                        If gsttaxamount > 0 Then
                            cessAmount = tsamtCess * BatchCessPer / 100
                        End If
                    End If
                Else
                    ' The string converts implicitly to 0 for the Double.
                    gsttaxamount = "0.00"
                    cessAmount = 0
                End If
                ' Running total of taxable value across the batches that were touched.
                TotalAmt += taxablevalueAmount
                ' The label and tax fields are formatted to three decimals. TxtBAmount gets the
                ' unrounded value.
                DirectCast(RptBatchDet.Items(i).FindControl("LblBAmount"), Label).Text = FormatNumber(taxablevalueAmount, 3, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                DirectCast(RptBatchDet.Items(i).FindControl("TxtBAmount"), HtmlInputText).Value = taxablevalueAmount
                DirectCast(RptBatchDet.Items(i).FindControl("txtTaxAmount"), HtmlInputText).Value = FormatNumber(gsttaxamount, 3, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                DirectCast(RptBatchDet.Items(i).FindControl("txtCessAmount"), HtmlInputText).Value = FormatNumber(cessAmount, 3, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                ' When this batch covered both remaining demands, the loop ends. Otherwise a side
                ' already met is set to 0, so later batches fill only the unmet side.
                If plusMinusQty >= 0 And plusMinusLoose >= 0 Then
                    Exit For
                Else
                    If plusMinusQty >= 0 Then
                        Qty = 0
                    End If
                    If plusMinusLoose >= 0 Then
                        Loose = 0
                    End If
                End If
            Next
            ' Cleared so the next postback takes tax from the batches again, unless the user
            ' changes it once more.
            hdntaxChanged.Value = "N"
            ' These run in the browser in this order: the discount keyup handler, discount, copay,
            ' focus, then the breakable check, using the amounts just written.
            _genFun.RunScript(Me, "$('#RptMedicine_txtDiscount').keyup();", False)
            _genFun.RunScript(Me, "DiscountCalculation();", False)
            _genFun.RunScript(Me, "Copaycalculation();", False)
            _genFun.RunScript(Me, "focendtxt();", False)
            _genFun.RunScript(Me, "ValidateBreakable();", False)
        Catch ex As Exception
            ' Errors are logged and shown. The page returns in whatever state it had reached.
            _genFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            ' JavaScriptStringEncode escapes the message so quotes in it cannot break the
            ' single-quoted script argument.
            _genFun.RunScript(Me, "ShowError('Error','" & HttpUtility.JavaScriptStringEncode(ex.Message) & "');", False)
        End Try
    End Sub
#End Region
End Class
