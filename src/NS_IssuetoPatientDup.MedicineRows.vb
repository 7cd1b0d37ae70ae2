Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Class NS_IssuetoPatientDup
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Handles every command raised from the medicine grid. The page keeps no server copy of the
    ''' grid, so each branch first rebuilds what it needs from hidden inputs in the repeater items
    ''' and their nested RptAllData repeaters. It then rebinds. AddRow validates the footer entry,
    ''' merges it with the checked batches and saves it. EditRow loads a row back into the footer.
    ''' ClearRow empties the footer. DeleteRow marks a row removed. Any branch that leaves through
    ''' Exit Sub skips the GetAmount call at the end.
    ''' </summary>
    Protected Sub RptMedicine_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.RepeaterCommandEventArgs) Handles RptMedicine.ItemCommand
        'Repeater function----
        Dim k As Integer

        Dim gnfun As New GenFunction
        ' Running serial number. AddRow renumbers the existing grid rows 1..n with it, and a newly
        ' added medicine then takes n+1.
        Dim Slno As Integer = 0
        ' Starts as the footer's medicine code and is reset from the saved row before the batch
        ' rows are built. Nested batch rows with this code are left out of dtTaxdel so the newly
        ' checked batches replace them. Every new batch row is stamped with this code.
        Dim MedCode As String = ""
        ' These four strings receive the footer row's discount, discount percent, co-pay percent
        ' and co-pay amount after the row is filled. The last three are copied onto each batch row
        ' saved below.
        Dim Discount As String = ""
        Dim DiscountPer As String = ""
        Dim coper As String = ""
        Dim copayment As String = ""

        ' Number of loose units in one full unit. It divides the MRP when pricing loose
        ' quantities, so it is forced to 1 when it reads as zero.
        Dim breakableQty As Double = 0

        ' Untyped working copy of the medicine grid. Columns added by name only are String
        ' columns, so every value, numbers included, is stored and filtered as text.
        Dim ds As New DataTable
        ds.Columns.Add("Slno")
        ds.Columns.Add("MedDesc")
        ds.Columns.Add("MedCode")
        ds.Columns.Add("Qty")
        ds.Columns.Add("Loose")
        ds.Columns.Add("Removed")
        ds.Columns.Add("Breakable")
        ds.Columns.Add("BreakableQty")
        ds.Columns.Add("Discount")
        ds.Columns.Add("DiscountPer")
        ds.Columns.Add("Coper")
        ds.Columns.Add("CopayAmt")
        ds.Columns.Add("Stockable")
        ds.Columns.Add("BatchRqd")
        ds.Columns.Add("TotalAmount")
        ds.Columns.Add("MedTax")
        ds.Columns.Add("MedCess")
        ds.Columns.Add("BmcSlno")
        ds.Columns.Add("DocType")
        ds.Columns.Add("ItemSlno")
        ds.Columns.Add("DocNo")
        ds.Columns.Add("ItemRefund")
        ds.Columns.Add("Scheme")
        ds.Columns.Add("GST")
        ds.Columns.Add("TaxDesc")
        ds.Columns.Add("TaxPer")
        ds.Columns.Add("Cessper")
        ds.Columns.Add("TaxAmount")
        ds.Columns.Add("PatPayTax")
        ds.Columns.Add("CusPayTax")
        ds.Columns.Add("CessCh")
        ds.Columns.Add("CessCr")
        ds.Columns.Add("TaxCode")
        ds.Columns.Add("ActTaxcode")
        ds.Columns.Add("CessAmount")
        ds.Columns.Add("ou_code")

        ' Footer tax amount. The GST split below divides it between the patient (PatPayTax) and
        ' the customer (CustmPayTax), and CessAmt is split the same way.
        Dim Amount As Double = 0
        Dim sPayType As String = ""
        Dim CoperValue As Double = 0
        Dim PatTaxAmt As Double = 0
        Dim PatPayTax As Double = 0
        Dim CustmPayTax As Double = 0
        Dim PatPayCess As Double = 0
        Dim CustmPayCess As Double = 0
        Dim CessAmt As Double = 0

        ' dtTaxdel collects the batch lines of every medicine in one flat table. Each grid item's
        ' nested RptAllData is later rebound from it, filtered by MedCode. dtbill plays the same
        ' part in DeleteRow.
        Dim dtTaxdel As DataTable
        Dim dtGrid As DataTable
        Dim dtbill As DataTable
        Dim dr As DataRow
        Dim dr1 As DataRow

        ' Runs for every command, before the branch is chosen.
        FillChildRepeater()

        Select Case e.CommandName
            Case "AddRow"

                Try

                    Dim Itemcount As Integer
                    Dim chk As System.Web.UI.HtmlControls.HtmlInputCheckBox

                    ' An empty batch repeater makes the branch call btndummy_Click directly, as
                    ' though that button had been pressed, before any footer validation.
                    Itemcount = RptBatchDet.Items.Count

                    ' Clone copies only the schema of _DtChildtab, so dtTaxdel starts empty with
                    ' the same batch columns.
                    dtTaxdel = _DtChildtab.Clone

                    If Itemcount = 0 Then
                        btndummy_Click(btndummy, New EventArgs)
                    End If

                    'Checking qty is blank for the current medicine

                    Dim footerRow As Control
                    ' The last control of the repeater is the footer item, and its first child
                    ' holds the entry inputs. Every branch uses this same expression to reach the
                    ' footer, so it relies on the repeater having a footer template.
                    footerRow = RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0)
                    ' Validation runs in a fixed order: medicine code, blank quantity, tax, zero
                    ' quantity, checked batch. The first failure shows a warning, focuses the
                    ' field and exits. No grid data has been touched yet at that point.
                    If TryCast(footerRow.FindControl("hidMedCode"), HtmlInputHidden).Value = "" Then
                        gnfun.RunScript(Me, "ShowError('Warning','Enter Valid Medicine Name');", False)
                        TryCast(footerRow.FindControl("txtMedName"), HtmlInputText).Focus()
                        Exit Sub
                    Else
                        MedCode = TryCast(footerRow.FindControl("hidMedCode"), HtmlInputHidden).Value
                    End If

                    ' Uses a non-short-circuit And. A blank full quantity passes when a loose
                    ' quantity is given: Qty "" with Loose "3" gives Val 3 and continues. Qty ""
                    ' with Loose "" is rejected.
                    If TryCast(footerRow.FindControl("TxtQty"), HtmlInputText).Value = "" And Val(TryCast(footerRow.FindControl("txtLoose"), HtmlInputText).Value) = 0 Then
                        gnfun.RunScript(Me, "ShowError('Warning','Quantity cannot be blank');", False)
                        TryCast(footerRow.FindControl("TxtQty"), HtmlInputText).Focus()
                        Exit Sub
                    End If

                    ' The tax description and tax code are required only when hidAllowTax is "Y".
                    ' Both must be filled in.
                    If hidAllowTax.Value = "Y" Then
                        If TryCast(footerRow.FindControl("txtTaxDesc"), HtmlInputText).Value = "" Or TryCast(footerRow.FindControl("hidTaxCode"), HtmlInputHidden).Value = "" Then
                            gnfun.RunScript(Me, "ShowError('Warning','Tax cannot be empty');", False)
                            TryCast(footerRow.FindControl("txtTaxDesc"), HtmlInputText).Focus()
                            Exit Sub
                        End If
                    End If


                    ' Catches quantities that are present but zero, which the blank check lets
                    ' through. For example, Qty "0" and Loose "" give Val 0 and 0, so the row is
                    ' rejected.
                    If Val(TryCast(footerRow.FindControl("TxtQty"), HtmlInputText).Value) = 0 And Val(TryCast(footerRow.FindControl("txtLoose"), HtmlInputText).Value) = 0 Then
                        gnfun.RunScript(Me, "ShowError('Warning','Quantity cannot be zero');", False)
                        TryCast(footerRow.FindControl("TxtQty"), HtmlInputText).Focus()
                        Exit Sub
                    End If

                    Dim KY As Integer
                    Dim SelectedCount As Integer = 0

                    ' Counts checked rows in the batch repeater. At least one batch must be chosen
                    ' before the medicine can be saved.
                    For KY = 0 To RptBatchDet.Items.Count - 1
                        chk = RptBatchDet.Items(KY).FindControl("chksel")
                        If chk.Checked = True Then
                            SelectedCount = SelectedCount + 1
                        End If
                    Next

                    If SelectedCount = 0 Then

                        gnfun.RunScript(Me, "ShowError('Warning','Please select a valid batch');", False)
                        Exit Sub
                    End If


                    ' Rebuilds ds from the rows already bound to the grid. Slno is renumbered from
                    ' 1 in display order rather than read from hidslno, so the footer's
                    ' hidFootSlno is compared against these positions below.
                    For i As Integer = 0 To RptMedicine.Items.Count - 1
                        dr = ds.NewRow

                        Slno = Slno + 1
                        dr("Slno") = Slno
                        dr("MedDesc") = TryCast(RptMedicine.Items(i).FindControl("hidMeddesc"), HtmlInputHidden).Value
                        dr("MedCode") = TryCast(RptMedicine.Items(i).FindControl("hidMedCode"), HtmlInputHidden).Value
                        dr("Qty") = TryCast(RptMedicine.Items(i).FindControl("hdnQty"), HtmlInputHidden).Value
                        dr("Loose") = TryCast(RptMedicine.Items(i).FindControl("hdnLoose"), HtmlInputHidden).Value
                        dr("Removed") = TryCast(RptMedicine.Items(i).FindControl("hdnRemoved"), HtmlInputHidden).Value

                        dr("Breakable") = TryCast(RptMedicine.Items(i).FindControl("hidBreakable"), HtmlInputHidden).Value
                        dr("BreakableQty") = TryCast(RptMedicine.Items(i).FindControl("hidBreakableQty"), HtmlInputHidden).Value
                        breakableQty = Val(TryCast(RptMedicine.Items(i).FindControl("hidBreakableQty"), HtmlInputHidden).Value)
                        dr("Discount") = TryCast(RptMedicine.Items(i).FindControl("hidDisc"), HtmlInputHidden).Value
                        dr("DiscountPer") = TryCast(RptMedicine.Items(i).FindControl("hidDiscper"), HtmlInputHidden).Value
                        dr("Coper") = TryCast(RptMedicine.Items(i).FindControl("hidCoper"), HtmlInputHidden).Value
                        dr("CopayAmt") = TryCast(RptMedicine.Items(i).FindControl("hidCopayamt"), HtmlInputHidden).Value
                        dr("Stockable") = TryCast(RptMedicine.Items(i).FindControl("hidStockable"), HtmlInputHidden).Value
                        dr("BatchRqd") = TryCast(RptMedicine.Items(i).FindControl("hidBatchRqd"), HtmlInputHidden).Value
                        dr("TotalAmount") = TryCast(RptMedicine.Items(i).FindControl("hidTotalAmount"), HtmlInputHidden).Value
                        dr("MedTax") = TryCast(RptMedicine.Items(i).FindControl("hidMedTax"), HtmlInputHidden).Value
                        dr("MedCess") = TryCast(RptMedicine.Items(i).FindControl("hidMedCess"), HtmlInputHidden).Value

                        dr("BmcSlno") = TryCast(RptMedicine.Items(i).FindControl("hidBmcSlno"), HtmlInputHidden).Value
                        dr("DocType") = TryCast(RptMedicine.Items(i).FindControl("hidDocType"), HtmlInputHidden).Value
                        dr("ItemSlno") = TryCast(RptMedicine.Items(i).FindControl("hidItemSlno"), HtmlInputHidden).Value
                        dr("DocNo") = TryCast(RptMedicine.Items(i).FindControl("hidDocNo"), HtmlInputHidden).Value
                        dr("Scheme") = TryCast(RptMedicine.Items(i).FindControl("hidScheme"), HtmlInputHidden).Value

                        dr("TaxDesc") = TryCast(RptMedicine.Items(i).FindControl("hidTaxDesc"), HtmlInputHidden).Value
                        dr("TaxPer") = TryCast(RptMedicine.Items(i).FindControl("hidTaxPer"), HtmlInputHidden).Value
                        dr("Cessper") = TryCast(RptMedicine.Items(i).FindControl("hidCessper"), HtmlInputHidden).Value
                        dr("TaxAmount") = TryCast(RptMedicine.Items(i).FindControl("hidTaxAmount"), HtmlInputHidden).Value
                        dr("CessAmount") = TryCast(RptMedicine.Items(i).FindControl("hidCessAmount"), HtmlInputHidden).Value
                        dr("PatPayTax") = TryCast(RptMedicine.Items(i).FindControl("hidPatPayTax"), HtmlInputHidden).Value
                        dr("CusPayTax") = TryCast(RptMedicine.Items(i).FindControl("hidCusPayTax"), HtmlInputHidden).Value
                        dr("CessCh") = TryCast(RptMedicine.Items(i).FindControl("hidCessCh"), HtmlInputHidden).Value
                        dr("CessCr") = TryCast(RptMedicine.Items(i).FindControl("hidCessCr"), HtmlInputHidden).Value

                        'New Fieds to get override changes

                        dr("ou_code") = TryCast(RptMedicine.Items(i).FindControl("hdnOuCode"), HtmlInputHidden).Value

                        dr("TaxCode") = TryCast(RptMedicine.Items(i).FindControl("hidTaxCode"), HtmlInputHidden).Value
                        dr("ActTaxcode") = TryCast(RptMedicine.Items(i).FindControl("hidActTaxCode"), HtmlInputHidden).Value

                        ' Each grid item carries its own nested repeater holding the batch lines
                        ' already allocated to that medicine.
                        Dim Data As Repeater
                        Data = RptMedicine.Items(i).FindControl("RptAllData")

                        Dim k5 As Integer

                        ' Copies each nested batch line into dtTaxdel unless it belongs to the
                        ' footer's medicine. Lines of the footer's medicine are dropped so that
                        ' the batches saved below take their place. This first branch covers every
                        ' mode except edit mode "E".
                        For k5 = 0 To Data.Items.Count - 1
                            If TryCast(Data.Items(k5).FindControl("hidAMedCode"), HtmlInputHidden).Value <> MedCode And hdnMode.Value <> "E" Then
                                dr1 = dtTaxdel.NewRow
                                dr1("MedCode") = TryCast(Data.Items(k5).FindControl("hidAMedCode"), HtmlInputHidden).Value
                                dr1("Qty") = TryCast(Data.Items(k5).FindControl("hidAQty"), HtmlInputHidden).Value
                                dr1("Loose") = TryCast(Data.Items(k5).FindControl("hidALoose"), HtmlInputHidden).Value
                                dr1("BatchNo") = TryCast(Data.Items(k5).FindControl("hidABatchNo"), HtmlInputHidden).Value
                                dr1("PRate") = TryCast(Data.Items(k5).FindControl("hidAPRate"), HtmlInputHidden).Value
                                dr1("Amount") = TryCast(Data.Items(k5).FindControl("hidAAmount"), HtmlInputHidden).Value
                                dr1("ExpDate") = TryCast(Data.Items(k5).FindControl("hidAExpDate"), HtmlInputHidden).Value
                                dr1("PurType") = TryCast(Data.Items(k5).FindControl("hidAPurType"), HtmlInputHidden).Value
                                dr1("MrpType") = TryCast(Data.Items(k5).FindControl("hidAMrpType"), HtmlInputHidden).Value
                                dr1("Mrp") = TryCast(Data.Items(k5).FindControl("hidAMrp"), HtmlInputHidden).Value
                                dr1("ActMrp") = TryCast(Data.Items(k5).FindControl("hidAActMrp"), HtmlInputHidden).Value
                                dr1("OriginalMrp") = TryCast(Data.Items(k5).FindControl("hidOriginalMrp"), HtmlInputHidden).Value
                                dr1("Strip") = TryCast(Data.Items(k5).FindControl("hidAStrip"), HtmlInputHidden).Value
                                dr1("Stockable") = TryCast(Data.Items(k5).FindControl("hidAStockable"), HtmlInputHidden).Value
                                dr1("BatchRod") = TryCast(Data.Items(k5).FindControl("hidABatchRod"), HtmlInputHidden).Value
                                dr1("QoH") = TryCast(Data.Items(k5).FindControl("hidAQoH"), HtmlInputHidden).Value
                                dr1("SUCode") = TryCast(Data.Items(k5).FindControl("hidASUCode"), HtmlInputHidden).Value
                                dr1("ItnPack") = TryCast(Data.Items(k5).FindControl("hidAItnPack"), HtmlInputHidden).Value
                                dr1("TxCode") = TryCast(Data.Items(k5).FindControl("hidATxCode"), HtmlInputHidden).Value
                                dr1("ActTxCode") = TryCast(Data.Items(k5).FindControl("hidAActTxCode"), HtmlInputHidden).Value
                                dr1("TxSlaper") = TryCast(Data.Items(k5).FindControl("hidATxSlaper"), HtmlInputHidden).Value
                                dr1("Cessper") = TryCast(Data.Items(k5).FindControl("hidACessper"), HtmlInputHidden).Value
                                dr1("DocDt") = TryCast(Data.Items(k5).FindControl("hidADocDt"), HtmlInputHidden).Value
                                dr1("DocNo") = TryCast(Data.Items(k5).FindControl("hidADocNo"), HtmlInputHidden).Value
                                dr1("DocType") = TryCast(Data.Items(k5).FindControl("hidADocType"), HtmlInputHidden).Value
                                dr1("DocType") = TryCast(Data.Items(k5).FindControl("hidADocType"), HtmlInputHidden).Value
                                dr1("ItcSlno") = TryCast(Data.Items(k5).FindControl("hidAItcSlno"), HtmlInputHidden).Value
                                dr1("ActQty") = TryCast(Data.Items(k5).FindControl("hidAActQty"), HtmlInputHidden).Value
                                dr1("ActLoose") = TryCast(Data.Items(k5).FindControl("hidAActLoose"), HtmlInputHidden).Value
                                dr1("Disc") = TryCast(Data.Items(k5).FindControl("hidADisc"), HtmlInputHidden).Value
                                dr1("Discper") = TryCast(Data.Items(k5).FindControl("hidADiscper"), HtmlInputHidden).Value
                                dr1("Coper") = TryCast(Data.Items(k5).FindControl("hidACoper"), HtmlInputHidden).Value
                                dr1("Copayamt") = TryCast(Data.Items(k5).FindControl("hidACopayment"), HtmlInputHidden).Value
                                dr1("TaxAmount") = TryCast(Data.Items(k5).FindControl("hidTaxAmountVal"), HtmlInputHidden).Value
                                dr1("CessAmount") = TryCast(Data.Items(k5).FindControl("hidCessAmountVal"), HtmlInputHidden).Value
                                dtTaxdel.Rows.Add(dr1)
                            ElseIf TryCast(Data.Items(k5).FindControl("hidAMedCode"), HtmlInputHidden).Value <> MedCode Then
                                dr1 = dtTaxdel.NewRow
                                dr1("MedCode") = TryCast(Data.Items(k5).FindControl("hidAMedCode"), HtmlInputHidden).Value
                                dr1("Qty") = TryCast(Data.Items(k5).FindControl("hidAQty"), HtmlInputHidden).Value
                                dr1("Loose") = TryCast(Data.Items(k5).FindControl("hidALoose"), HtmlInputHidden).Value
                                dr1("BatchNo") = TryCast(Data.Items(k5).FindControl("hidABatchNo"), HtmlInputHidden).Value
                                dr1("PRate") = TryCast(Data.Items(k5).FindControl("hidAPRate"), HtmlInputHidden).Value
                                dr1("Amount") = TryCast(Data.Items(k5).FindControl("hidAAmount"), HtmlInputHidden).Value
                                dr1("ExpDate") = TryCast(Data.Items(k5).FindControl("hidAExpDate"), HtmlInputHidden).Value
                                dr1("PurType") = TryCast(Data.Items(k5).FindControl("hidAPurType"), HtmlInputHidden).Value
                                dr1("MrpType") = TryCast(Data.Items(k5).FindControl("hidAMrpType"), HtmlInputHidden).Value
                                dr1("Mrp") = TryCast(Data.Items(k5).FindControl("hidAMrp"), HtmlInputHidden).Value
                                dr1("ActMrp") = TryCast(Data.Items(k5).FindControl("hidAActMrp"), HtmlInputHidden).Value
                                dr1("OriginalMrp") = TryCast(Data.Items(k5).FindControl("hidOriginalMrp"), HtmlInputHidden).Value
                                dr1("Strip") = TryCast(Data.Items(k5).FindControl("hidAStrip"), HtmlInputHidden).Value
                                dr1("Stockable") = TryCast(Data.Items(k5).FindControl("hidAStockable"), HtmlInputHidden).Value
                                dr1("BatchRod") = TryCast(Data.Items(k5).FindControl("hidABatchRod"), HtmlInputHidden).Value
                                dr1("QoH") = TryCast(Data.Items(k5).FindControl("hidAQoH"), HtmlInputHidden).Value
                                dr1("SUCode") = TryCast(Data.Items(k5).FindControl("hidASUCode"), HtmlInputHidden).Value
                                dr1("ItnPack") = TryCast(Data.Items(k5).FindControl("hidAItnPack"), HtmlInputHidden).Value
                                dr1("TxCode") = TryCast(Data.Items(k5).FindControl("hidATxCode"), HtmlInputHidden).Value
                                dr1("ActTxCode") = TryCast(Data.Items(k5).FindControl("hidAActTxCode"), HtmlInputHidden).Value
                                dr1("TxSlaper") = TryCast(Data.Items(k5).FindControl("hidATxSlaper"), HtmlInputHidden).Value
                                dr1("Cessper") = TryCast(Data.Items(k5).FindControl("hidACessper"), HtmlInputHidden).Value
                                ' Overwritten for each line copied in edit mode, so after the
                                ' loops hidSalesTax and hidSalesCess hold the percents of the last
                                ' line copied. They are stored as MedTax and MedCess on the footer
                                ' row further down.
                                hidSalesTax.Value = TryCast(Data.Items(k5).FindControl("hidATxSlaper"), HtmlInputHidden).Value
                                hidSalesCess.Value = TryCast(Data.Items(k5).FindControl("hidACessper"), HtmlInputHidden).Value
                                dr1("DocDt") = TryCast(Data.Items(k5).FindControl("hidADocDt"), HtmlInputHidden).Value
                                dr1("DocNo") = TryCast(Data.Items(k5).FindControl("hidADocNo"), HtmlInputHidden).Value
                                dr1("DocType") = TryCast(Data.Items(k5).FindControl("hidADocType"), HtmlInputHidden).Value
                                dr1("DocType") = TryCast(Data.Items(k5).FindControl("hidADocType"), HtmlInputHidden).Value
                                dr1("ItcSlno") = TryCast(Data.Items(k5).FindControl("hidAItcSlno"), HtmlInputHidden).Value
                                dr1("ActQty") = TryCast(Data.Items(k5).FindControl("hidAActQty"), HtmlInputHidden).Value
                                dr1("ActLoose") = TryCast(Data.Items(k5).FindControl("hidAActLoose"), HtmlInputHidden).Value
                                dr1("Disc") = TryCast(Data.Items(k5).FindControl("hidADisc"), HtmlInputHidden).Value
                                dr1("Discper") = TryCast(Data.Items(k5).FindControl("hidADiscper"), HtmlInputHidden).Value
                                dr1("Coper") = TryCast(Data.Items(k5).FindControl("hidACoper"), HtmlInputHidden).Value
                                dr1("Copayamt") = TryCast(Data.Items(k5).FindControl("hidACopayment"), HtmlInputHidden).Value
                                dr1("TaxAmount") = TryCast(Data.Items(k5).FindControl("hidTaxAmountVal"), HtmlInputHidden).Value
                                dr1("CessAmount") = TryCast(Data.Items(k5).FindControl("hidCessAmountVal"), HtmlInputHidden).Value
                                dtTaxdel.Rows.Add(dr1)
                            End If
                            ' Marks the rows added so far as unchanged. The tables are only
                            ' filtered and bound, never written back through an adapter.
                            dtTaxdel.AcceptChanges()
                        Next
                        ' The medicine row is added after its batch lines, so ds keeps the grid's
                        ' order.
                        ds.Rows.Add(dr)
                    Next


                    'Change to remove duplicate on 08-07-2016


                    If hdnMode.Value = "E" Then

                        ' In edit mode, rejects the entry if another row that is not removed has
                        ' the same medicine code at a different Slno. For example, if you edit
                        ' Slno 2 and switch it to the code already on Slno 4, a match is found and
                        ' a warning is shown. Rows marked Removed 1 do not count.
                        If ds.Select("MedCode='" & TryCast(footerRow.FindControl("hidMedCode"), HtmlInputHidden).Value & "' AND Slno<>'" & TryCast(footerRow.FindControl("hidFootSlno"), HtmlInputHidden).Value & "' AND Removed <> " & 1 & "").Count > 0 Then


                            gnfun.RunScript(Me, "ShowError('Warning','Medicine Already added');", False)
                            Dim txt As HtmlInputText
                            txt = footerRow.FindControl("txtMedName")
                            txt.Focus()
                            Exit Sub

                        End If

                    End If

                    ' In edit mode, the row whose Slno matches hidFootSlno is updated in place. In
                    ' any other case, a new row is created, but only if no row that is not removed
                    ' already has this medicine code.
                    If ds.Select("Slno='" & TryCast(footerRow.FindControl("hidFootSlno"), HtmlInputHidden).Value & "'").Count <> 0 And hdnMode.Value = "E" Then
                        dr = ds.Select("Slno='" & TryCast(footerRow.FindControl("hidFootSlno"), HtmlInputHidden).Value & "'").FirstOrDefault

                    Else

                        If ds.Select("MedCode='" & TryCast(footerRow.FindControl("hidMedCode"), HtmlInputHidden).Value & "' AND Removed <> " & 1 & "").Count = 0 Then

                            ' The new row follows the renumbered rows. With 3 rows rebuilt, Slno
                            ' is 3 and the new row gets 4. It also starts with Removed 0, which
                            ' the later "Removed <> 1" filters treat as a live row.
                            dr = ds.NewRow

                            Slno = Slno + 1
                            dr("Slno") = Slno
                            dr("Removed") = 0

                        Else
                            gnfun.RunScript(Me, "ShowError('Warning','Medicine Already added');", False)
                            Dim txt As HtmlInputText
                            txt = footerRow.FindControl("txtMedName")
                            txt.Focus()
                            Exit Sub

                        End If

                    End If

                    ' Fills dr from the footer inputs, whether dr is the existing edited row or
                    ' the new one.
                    dr("MedDesc") = TryCast(footerRow.FindControl("txtMedName"), HtmlInputText).Value
                    dr("MedCode") = TryCast(footerRow.FindControl("hidMedCode"), HtmlInputHidden).Value
                    ' Resets MedCode from the saved row. The batch rows created below are stamped
                    ' with this value.
                    MedCode = dr("MedCode").ToString

                    dr("Qty") = TryCast(footerRow.FindControl("TxtQty"), HtmlInputText).Value
                    dr("Loose") = TryCast(footerRow.FindControl("txtLoose"), HtmlInputText).Value

                    dr("Breakable") = TryCast(footerRow.FindControl("hidbreakable"), HtmlInputHidden).Value
                    dr("BreakableQty") = TryCast(footerRow.FindControl("hidbreakableQty"), HtmlInputHidden).Value

                    breakableQty = Val(TryCast(footerRow.FindControl("hidbreakableQty"), HtmlInputHidden).Value)
                    ' A zero or blank breakable quantity becomes 1, so the loose-price divisions
                    ' below never divide by zero.
                    If breakableQty = 0 Then breakableQty = 1
                    dr("Discount") = TryCast(footerRow.FindControl("TxtDiscount"), HtmlInputText).Value
                    dr("DiscountPer") = TryCast(footerRow.FindControl("txtDiscountPer"), HtmlInputText).Value

                    dr("Coper") = TryCast(footerRow.FindControl("txtCoper"), HtmlInputText).Value
                    dr("CopayAmt") = TryCast(footerRow.FindControl("txtcopayment"), HtmlInputText).Value
                    dr("Stockable") = TryCast(footerRow.FindControl("hidStockable"), HtmlInputHidden).Value
                    dr("BatchRqd") = TryCast(footerRow.FindControl("hidBatchRqd"), HtmlInputHidden).Value
                    dr("TotalAmount") = TryCast(footerRow.FindControl("hidTotalValue"), HtmlInputHidden).Value
                    ' Takes the tax and cess percents last written to hidSalesTax and
                    ' hidSalesCess. Edit mode sets them at the nested loop above. Otherwise they
                    ' keep whatever they held when the request arrived.
                    dr("MedTax") = hidSalesTax.Value
                    dr("MedCess") = hidSalesCess.Value
                    dr("BmcSlno") = TryCast(footerRow.FindControl("hidFootBmcSlno"), HtmlInputHidden).Value
                    dr("DocType") = TryCast(footerRow.FindControl("hidFootDocType"), HtmlInputHidden).Value
                    dr("ItemSlno") = TryCast(footerRow.FindControl("hidFootItemSlno"), HtmlInputHidden).Value
                    dr("DocNo") = TryCast(footerRow.FindControl("hidFootDocNo"), HtmlInputHidden).Value
                    dr("Scheme") = TryCast(footerRow.FindControl("hidFootScheme"), HtmlInputHidden).Value

                    dr("TaxDesc") = TryCast(footerRow.FindControl("hidTaxDesc"), HtmlInputHidden).Value
                    dr("TaxPer") = TryCast(footerRow.FindControl("hidTaxPer"), HtmlInputHidden).Value
                    dr("Cessper") = TryCast(footerRow.FindControl("hidCessper"), HtmlInputHidden).Value
                    dr("TaxAmount") = TryCast(footerRow.FindControl("hidTaxAmount"), HtmlInputHidden).Value
                    dr("CessAmount") = TryCast(footerRow.FindControl("hidCessAmount"), HtmlInputHidden).Value
                    dr("TaxCode") = TryCast(footerRow.FindControl("hidTaxCode"), HtmlInputHidden).Value
                    dr("ActTaxcode") = TryCast(footerRow.FindControl("hidActTaxCode"), HtmlInputHidden).Value
                    ' The added or edited row takes the outlet code from the session. Rows rebuilt
                    ' from the grid keep their own hdnOuCode value.
                    dr("ou_code") = Session("OutletCode")

                    ' Amount and CessAmt come from the footer's hidden tax and cess amounts, and
                    ' CoperValue is the co-pay percent typed in the footer.
                    Amount = Val(TryCast(footerRow.FindControl("hidTaxAmount"), HtmlInputHidden).Value)
                    CoperValue = Val(TryCast(footerRow.FindControl("txtCoper"), HtmlInputText).Value)

                    sPayType = TryCast(footerRow.FindControl("hidFootScheme"), HtmlInputHidden).Value
                    CessAmt = Val(TryCast(footerRow.FindControl("hidCessAmount"), HtmlInputHidden).Value)


                    ' The tax split runs only when hidMhcGst is "V" or "Y" and hfGSTTIpPatient is
                    ' not "N". Otherwise the four split values stay 0 and are stored as 0.
                    If (hidMhcGst.Value = "V" Or hidMhcGst.Value = "Y") And hfGSTTIpPatient.Value <> "N" Then
                        If ChkInsurance.Checked = True Or (hidScCode.Value <> "" Or hidScCode.Value <> Nothing) Then
                            ' When the footer scheme flag is "Y", the patient pays only the co-pay
                            ' percent of tax and cess. Example: tax 50 with co-pay 20 gives
                            ' 50*20/100 = 10 for the patient.
                            If sPayType = "Y" Then

                                PatTaxAmt = Amount * CoperValue / 100

                                ' Rounds as Decimal to decimalCount places. Math.Round on a
                                ' Decimal rounds halves to even by default, so 2.345 becomes 2.34
                                ' with two places.
                                PatPayTax = Math.Round(CDec(PatTaxAmt), CInt(decimalCount))

                                PatPayCess = CessAmt * CoperValue / 100
                                PatPayCess = Math.Round(CDec(PatPayCess), CInt(decimalCount))

                            Else
                                ' Without the scheme flag, or without insurance or a scheme code,
                                ' the patient carries the full tax and cess.
                                PatPayTax = Amount
                                PatPayCess = CessAmt
                            End If
                        Else
                            PatPayTax = Amount
                            PatPayCess = CessAmt
                        End If

                        ' The customer share is the remainder, so the patient and customer parts
                        ' always add up to Amount and CessAmt. Example: 50 - 10 = 40 tax, and cess
                        ' 5 with 20% co-pay gives 1 for the patient and 4 for the customer.
                        CustmPayTax = Amount - PatPayTax
                        CustmPayCess = CessAmt - PatPayCess

                    End If

                    dr("PatPayTax") = PatPayTax
                    dr("CusPayTax") = CustmPayTax
                    dr("CessCh") = PatPayCess
                    dr("CessCr") = CustmPayCess

                    ' Copies the footer row's discount and co-pay values as text. DiscountPer,
                    ' coper and copayment are stamped on every batch row saved below.
                    Discount = dr("Discount").ToString
                    DiscountPer = dr("DiscountPer").ToString
                    coper = dr("Coper").ToString

                    copayment = dr("CopayAmt").ToString

                    ' A new row is not yet in ds, so the count is 0 and it is added. An edited row
                    ' already belongs to ds and matches its own code, so it is not added twice.
                    If ds.Select("MedCode='" & TryCast(footerRow.FindControl("hidMedCode"), HtmlInputHidden).Value & "' AND Removed <> " & 1 & "").Count = 0 Then
                        ds.Rows.Add(dr)
                    End If

                    ds.AcceptChanges()

                    Dim chk1 As System.Web.UI.HtmlControls.HtmlInputCheckBox
                    Dim GrossValue As Double
                    Dim GrossValue1 As Double

                    '                     BEGIN            BATCH TABLE SAVE LOGIC================================
                    Dim BatchItnPack, BatchStrip As Double

                    ' Saves each checked batch as a new row of _DtChildtab, priced from its MRP,
                    ' package type and quantities. Unchecked batches are ignored.
                    For k = 0 To RptBatchDet.Items.Count - 1
                        GrossValue = 0
                        GrossValue1 = 0
                        chk1 = RptBatchDet.Items(k).FindControl("chksel")
                        If chk1.Checked = True Then
                            dr1 = _DtChildtab.NewRow
                            ' A blank MRP type is treated as "N", which is priced per piece.
                            Dim pakageType As String = TryCast(RptBatchDet.Items(k).FindControl("hidMrpType"), HtmlInputHidden).Value

                            If pakageType = "" Then
                                pakageType = "N"
                            End If
                            BatchStrip = IIf(TryCast(RptBatchDet.Items(k).FindControl("hidStrip"), HtmlInputHidden).Value = "", 0, Convert.ToDouble((TryCast(RptBatchDet.Items(k).FindControl("hidStrip"), HtmlInputHidden).Value)))
                            If BatchStrip = 0 Then BatchStrip = 1
                            BatchItnPack = IIf(TryCast(RptBatchDet.Items(k).FindControl("hidItnPack"), HtmlInputHidden).Value = "", 0, Convert.ToDouble(CType(RptBatchDet.Items(k).FindControl("hidItnPack"), HtmlInputHidden).Value))
                            If BatchItnPack = 0 Then BatchItnPack = 1
                            dr1("MedCode") = MedCode
                            dr1("Qty") = TryCast(RptBatchDet.Items(k).FindControl("TxtBQty"), HtmlInputText).Value
                            dr1("Loose") = TryCast(RptBatchDet.Items(k).FindControl("TxtBLoose"), HtmlInputText).Value
                            dr1("BatchNo") = TryCast(RptBatchDet.Items(k).FindControl("LblBBatchCode"), Label).Text
                            dr1("PRate") = TryCast(RptBatchDet.Items(k).FindControl("hidPRate"), HtmlInputHidden).Value

                            ' Full units are priced by package type. "N" is MRP times quantity.
                            ' "B" divides the MRP by pack and strip counts. Any other type divides
                            ' by strip only. Example "B": MRP 120, pack 2, strip 10, quantity 3
                            ' gives 120/2/10*3 = 18.
                            If Val(TryCast(RptBatchDet.Items(k).FindControl("TxtBQty"), HtmlInputText).Value) <> 0 Then

                                Select Case pakageType
                                    Case "N"
                                        GrossValue = CDbl(CType(RptBatchDet.Items(k).FindControl("hidBMRP"), HtmlInputHidden).Value) * CDbl(CType(RptBatchDet.Items(k).FindControl("TxtBQty"), HtmlInputText).Value)

                                    Case "B"
                                        GrossValue = CDbl(CType(RptBatchDet.Items(k).FindControl("hidBMRP"), HtmlInputHidden).Value) / BatchItnPack / BatchStrip * CDbl(CType(RptBatchDet.Items(k).FindControl("TxtBQty"), HtmlInputText).Value)

                                    Case Else
                                        GrossValue = CDbl(CType(RptBatchDet.Items(k).FindControl("hidBMRP"), HtmlInputHidden).Value) / BatchStrip * CDbl(CType(RptBatchDet.Items(k).FindControl("TxtBQty"), HtmlInputText).Value)

                                End Select
                            End If

                            ' Loose units also divide by breakableQty. Continuing the "B" example
                            ' with breakableQty 6 and loose 4: 120/2/10/6*4 = 4, so the batch
                            ' amount becomes 18 + 4 = 22.
                            If Val(TryCast(RptBatchDet.Items(k).FindControl("TxtBLoose"), HtmlInputText).Value) <> 0 Then

                                Select Case pakageType
                                    Case "N"
                                        GrossValue1 = CDbl(CType(RptBatchDet.Items(k).FindControl("hidBMRP"), HtmlInputHidden).Value) / breakableQty * CDbl(CType(RptBatchDet.Items(k).FindControl("TxtBLoose"), HtmlInputText).Value)

                                    Case "B"
                                        GrossValue1 = CDbl(CType(RptBatchDet.Items(k).FindControl("hidBMRP"), HtmlInputHidden).Value) / BatchItnPack / BatchStrip / breakableQty * CDbl(CType(RptBatchDet.Items(k).FindControl("TxtBLoose"), HtmlInputText).Value)

                                    Case Else
                                        GrossValue1 = CDbl(CType(RptBatchDet.Items(k).FindControl("hidBMRP"), HtmlInputHidden).Value) / BatchStrip / breakableQty * CDbl(CType(RptBatchDet.Items(k).FindControl("TxtBLoose"), HtmlInputText).Value)

                                End Select
                            End If

                            ' Stored unrounded and without the batch discount. EditRow's
                            ' recalculation subtracts the discount and rounds.
                            dr1("Amount") = GrossValue + GrossValue1
                            dr1("ExpDate") = TryCast(RptBatchDet.Items(k).FindControl("LblBExpiryDate"), Label).Text
                            dr1("PurType") = TryCast(RptBatchDet.Items(k).FindControl("hidPurType"), HtmlInputHidden).Value
                            dr1("MrpType") = TryCast(RptBatchDet.Items(k).FindControl("hidMrpType"), HtmlInputHidden).Value
                            dr1("Mrp") = TryCast(RptBatchDet.Items(k).FindControl("hidBMRP"), HtmlInputHidden).Value
                            dr1("ActMrp") = TryCast(RptBatchDet.Items(k).FindControl("LblBMrp"), Label).Text
                            dr1("OriginalMrp") = TryCast(RptBatchDet.Items(k).FindControl("hidBOrgMrp"), HtmlInputHidden).Value
                            dr1("Strip") = TryCast(RptBatchDet.Items(k).FindControl("hidStrip"), HtmlInputHidden).Value
                            dr1("Stockable") = TryCast(RptBatchDet.Items(k).FindControl("hidStockable"), HtmlInputHidden).Value
                            dr1("BatchRod") = TryCast(RptBatchDet.Items(k).FindControl("hidBatchRod"), HtmlInputHidden).Value
                            dr1("QoH") = TryCast(RptBatchDet.Items(k).FindControl("hidQoH"), HtmlInputHidden).Value
                            dr1("SUCode") = TryCast(RptBatchDet.Items(k).FindControl("hidSUCode"), HtmlInputHidden).Value
                            dr1("ItnPack") = TryCast(RptBatchDet.Items(k).FindControl("hidItnPack"), HtmlInputHidden).Value
                            ' When hfGSTTIpPatient is "N", the batch gets the nil tax code from
                            ' hdnmhcNillTaxCode and zero tax and cess percents instead of the
                            ' batch's own.
                            If hfGSTTIpPatient.Value = "N" Then
                                dr1("TxCode") = hdnmhcNillTaxCode.Value
                                dr1("TxSlaper") = 0
                                dr1("Cessper") = 0
                            Else
                                dr1("TxCode") = TryCast(RptBatchDet.Items(k).FindControl("hidTxCode"), HtmlInputHidden).Value
                                dr1("TxSlaper") = TryCast(RptBatchDet.Items(k).FindControl("hidTxSlaper"), HtmlInputHidden).Value
                                dr1("Cessper") = TryCast(RptBatchDet.Items(k).FindControl("hidCessper"), HtmlInputHidden).Value
                            End If
                            dr1("ActTxCode") = TryCast(RptBatchDet.Items(k).FindControl("hidAActTxCode"), HtmlInputHidden).Value

                            dr1("DocDt") = TryCast(RptBatchDet.Items(k).FindControl("hidDocDt"), HtmlInputHidden).Value
                            dr1("DocNo") = TryCast(RptBatchDet.Items(k).FindControl("hidDocNo"), HtmlInputHidden).Value
                            dr1("DocType") = TryCast(RptBatchDet.Items(k).FindControl("hidDocType"), HtmlInputHidden).Value
                            dr1("ItcSlno") = TryCast(RptBatchDet.Items(k).FindControl("hidItecSlno"), HtmlInputHidden).Value
                            dr1("ActQty") = TryCast(RptBatchDet.Items(k).FindControl("hidBActQty"), HtmlInputHidden).Value
                            dr1("ActLoose") = TryCast(RptBatchDet.Items(k).FindControl("hidBActLoose"), HtmlInputHidden).Value
                            dr1("Disc") = TryCast(RptBatchDet.Items(k).FindControl("TxtBdisc"), HtmlInputText).Value
                            ' Percent discount and co-pay values come from the medicine row, not
                            ' from the batch, so all batches of one medicine share them. The flat
                            ' discount Disc is read per batch.
                            dr1("Discper") = DiscountPer
                            dr1("Coper") = coper
                            dr1("Copayamt") = copayment
                            dr1("TaxAmount") = TryCast(RptBatchDet.Items(k).FindControl("txtTaxAmount"), HtmlInputText).Value
                            dr1("CessAmount") = TryCast(RptBatchDet.Items(k).FindControl("txtCessAmount"), HtmlInputText).Value
                            _DtChildtab.Rows.Add(dr1)

                            _DtChildtab.AcceptChanges()

                        End If
                    Next

                    ' Keeps the batch table in view state so it survives to later postbacks under
                    ' the key "BatchData".
                    ViewState("BatchData") = _DtChildtab

                    'BATCH TABLE GROUP AND SAVE TOTAL AMOUNT IN FOOTER

                    Dim dvGroupView As DataView
                    dvGroupView = New DataView(_DtChildtab)

                    Dim TotalQty1 As Double
                    Dim TotalAmount As Double

                    Dim dtBatchqty() As DataRow = dvGroupView.ToTable(False, "Qty").Select
                    Dim dtBatchamount() As DataRow = dvGroupView.ToTable(False, "Amount").Select

                    TotalQty1 = dtBatchqty.Sum(Function(x) Val(x.Item("Qty")))
                    ' Adds up Amount across every row of _DtChildtab.
                    TotalAmount = dtBatchamount.Sum(Function(y) Convert.ToDouble(y.Item("Amount")))
                    ' Rounded to decimalCount places, for example 22.456 to 22.46. Since dr
                    ' already sits in ds, the value shows when ds is bound just below.
                    dr("TotalAmount") = Math.Round(TotalAmount, CInt(decimalCount))
                    ' Binding recreates every grid item, so each nested RptAllData starts empty
                    ' and is refilled in the loop after dtTaxdel is complete.
                    RptMedicine.DataSource = ds
                    RptMedicine.DataBind()

                    ' Appends the newly saved batch rows to dtTaxdel. A blank Loose is stored as
                    ' "0".
                    For Each rowBatch As DataRow In _DtChildtab.Rows
                        dr1 = dtTaxdel.NewRow
                        dr1("MedCode") = rowBatch("MedCode").ToString
                        dr1("Qty") = rowBatch("Qty")
                        dr1("Loose") = IIf(rowBatch("Loose") = "", "0", rowBatch("Loose"))
                        dr1("BatchNo") = rowBatch("BatchNo")
                        dr1("PRate") = rowBatch("PRate")
                        dr1("Amount") = rowBatch("Amount")
                        dr1("ExpDate") = rowBatch("ExpDate")
                        dr1("PurType") = rowBatch("PurType")
                        dr1("MrpType") = rowBatch("MrpType")
                        dr1("Mrp") = rowBatch("Mrp")
                        dr1("ActMrp") = rowBatch("ActMrp")
                        dr1("OriginalMrp") = rowBatch("OriginalMrp")
                        dr1("Strip") = rowBatch("Strip")
                        dr1("Stockable") = rowBatch("Stockable")
                        dr1("BatchRod") = rowBatch("BatchRod")
                        dr1("QoH") = rowBatch("QoH")
                        dr1("SUCode") = rowBatch("SUCode")
                        dr1("ItnPack") = rowBatch("ItnPack")
                        dr1("TxCode") = rowBatch("TxCode")
                        dr1("ActTxCode") = rowBatch("ActTxCode")
                        dr1("TxSlaper") = rowBatch("TxSlaper")
                        dr1("Cessper") = rowBatch("Cessper")
                        dr1("DocDt") = rowBatch("DocDt")
                        dr1("DocNo") = rowBatch("DocNo")
                        dr1("DocType") = rowBatch("DocType")
                        dr1("ItcSlno") = rowBatch("ItcSlno")
                        dr1("ActQty") = rowBatch("ActQty")
                        dr1("ActLoose") = rowBatch("ActLoose")
                        dr1("Disc") = rowBatch("Disc")
                        dr1("Discper") = rowBatch("Discper")
                        dr1("Coper") = rowBatch("Coper")
                        dr1("Copayamt") = rowBatch("Copayamt")
                        dr1("TaxAmount") = rowBatch("TaxAmount")
                        dr1("CessAmount") = rowBatch("CessAmount")
                        dtTaxdel.Rows.Add(dr1)
                    Next
                    dtTaxdel.AcceptChanges()

                    ' Rebinds each item's nested repeater with only the dtTaxdel rows whose
                    ' MedCode matches that item. Every medicine therefore carries its batch lines
                    ' into the next postback.
                    For KA As Integer = 0 To RptMedicine.Items.Count - 1
                        Dim Data As Repeater
                        Data = RptMedicine.Items(KA).FindControl("RptAllData")
                        Dim MedCodetxt As String
                        MedCodetxt = CType(RptMedicine.Items(KA).FindControl("hidMedCode"), HtmlInputHidden).Value
                        Dim drr() As DataRow = dtTaxdel.Select("MedCode='" + MedCodetxt + "'", "")
                        Data.DataSource = drr
                        Data.DataBind()
                    Next

                    ' After the grid is rebuilt, FillBatchRepeater runs, the edit snapshots in
                    ' hidEditCess and hidEditTax are cleared, and focus returns to the footer's
                    ' medicine name.
                    FillBatchRepeater()
                    hidEditCess.Value = ""
                    hidEditTax.Value = ""
                    TryCast(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtMedName"), HtmlInputText).Focus()

                Catch ex As Exception
                    ' Logs the method name, message and request URL. The message is then shown
                    ' through ShowError, with JavaScriptStringEncode escaping quotes so it fits
                    ' inside the single-quoted script literal.
                    gnfun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , " + "Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
                    gnfun.RunScript(Me, "ShowError('Error','" & HttpUtility.JavaScriptStringEncode(ex.Message) & "');", False)
                End Try


            Case "EditRow"


                Try
                    ' Edit mode "E" changes how the next AddRow behaves. It runs the edit
                    ' duplicate check, updates the matching Slno row in place, and sets
                    ' hidSalesTax and hidSalesCess.
                    hdnMode.Value = "E"
                    btSave.Enabled = True

                    Dim dtBatchtbl As DataTable
                    dtBatchtbl = _DtChildtab.Clone

                    ' Batch table in the shape the batch repeater binds to, with column names
                    ' prefixed "B". BAmount is typed Decimal so the rounded amount is stored as a
                    ' number.
                    Dim dtBatchChildtbl As New DataTable

                    dtBatchChildtbl.Columns.Add("MedCode")
                    dtBatchChildtbl.Columns.Add("BatchCode")
                    dtBatchChildtbl.Columns.Add("BExpDate")
                    dtBatchChildtbl.Columns.Add("BQty")
                    dtBatchChildtbl.Columns.Add("BActQty")
                    dtBatchChildtbl.Columns.Add("BLoose")
                    dtBatchChildtbl.Columns.Add("BDisc")
                    dtBatchChildtbl.Columns.Add("BType")
                    dtBatchChildtbl.Columns.Add("BMrp")
                    dtBatchChildtbl.Columns.Add("BOrgMrp")
                    dtBatchChildtbl.Columns.Add("BAmount", Type.GetType("System.Decimal"))
                    dtBatchChildtbl.Columns.Add("BPRate")
                    dtBatchChildtbl.Columns.Add("BPurType")
                    dtBatchChildtbl.Columns.Add("BMrpType")
                    dtBatchChildtbl.Columns.Add("BStrip")
                    dtBatchChildtbl.Columns.Add("BStockable")
                    dtBatchChildtbl.Columns.Add("BBatchRod")
                    dtBatchChildtbl.Columns.Add("BQoH")
                    dtBatchChildtbl.Columns.Add("BSUCode")
                    dtBatchChildtbl.Columns.Add("BItnPack")
                    dtBatchChildtbl.Columns.Add("BTxCode")
                    dtBatchChildtbl.Columns.Add("BActTxCode")
                    dtBatchChildtbl.Columns.Add("BTxSlaper")
                    dtBatchChildtbl.Columns.Add("BCessper")
                    dtBatchChildtbl.Columns.Add("BDocDt")
                    dtBatchChildtbl.Columns.Add("BDocNo")
                    dtBatchChildtbl.Columns.Add("BDocType")
                    dtBatchChildtbl.Columns.Add("BItcSlno")
                    dtBatchChildtbl.Columns.Add("BActLoose")
                    dtBatchChildtbl.Columns.Add("BATotalValue")
                    dtBatchChildtbl.Columns.Add("TaxAmountVal")
                    dtBatchChildtbl.Columns.Add("CessAmountVal")
                    Dim drBatchC As DataRow

                    ds.Clear()

                    For i5 As Integer = 0 To RptMedicine.Items.Count - 1

                        ' CommandArgument carries the Slno of the clicked row, and it is matched
                        ' against each item's hidslno to find the row being edited.
                        If e.CommandArgument = TryCast(RptMedicine.Items(i5).FindControl("hidslno"), HtmlInputHidden).Value Then
                            Dim footerRow As Control

                            ' Copies the chosen row's stored values into the footer inputs,
                            ' including hidFootSlno. The next AddRow then finds and overwrites
                            ' that row rather than adding a new one.
                            footerRow = RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0)
                            TryCast(footerRow.FindControl("txtMedName"), HtmlInputText).Value = TryCast(RptMedicine.Items(i5).FindControl("hidMeddesc"), HtmlInputHidden).Value
                            TryCast(footerRow.FindControl("hidMedCode"), HtmlInputHidden).Value = TryCast(RptMedicine.Items(i5).FindControl("hidMedCode"), HtmlInputHidden).Value
                            TryCast(footerRow.FindControl("TxtQty"), HtmlInputText).Value = TryCast(RptMedicine.Items(i5).FindControl("hdnQty"), HtmlInputHidden).Value.Trim
                            TryCast(footerRow.FindControl("txtLoose"), HtmlInputText).Value = TryCast(RptMedicine.Items(i5).FindControl("hdnLoose"), HtmlInputHidden).Value
                            TryCast(footerRow.FindControl("hidFootSlno"), HtmlInputHidden).Value = TryCast(RptMedicine.Items(i5).FindControl("hidslno"), HtmlInputHidden).Value

                            TryCast(footerRow.FindControl("hidbreakable"), HtmlInputHidden).Value = TryCast(RptMedicine.Items(i5).FindControl("hidBreakable"), HtmlInputHidden).Value
                            TryCast(footerRow.FindControl("hidbreakableQty"), HtmlInputHidden).Value = TryCast(RptMedicine.Items(i5).FindControl("hidBreakableQty"), HtmlInputHidden).Value


                            TryCast(footerRow.FindControl("TxtDiscount"), HtmlInputText).Value = TryCast(RptMedicine.Items(i5).FindControl("hidDisc"), HtmlInputHidden).Value
                            TryCast(footerRow.FindControl("txtDiscountPer"), HtmlInputText).Value = TryCast(RptMedicine.Items(i5).FindControl("hidDiscper"), HtmlInputHidden).Value

                            TryCast(footerRow.FindControl("txtCoper"), HtmlInputText).Value = TryCast(RptMedicine.Items(i5).FindControl("hidCoper"), HtmlInputHidden).Value
                            TryCast(footerRow.FindControl("txtcopayment"), HtmlInputText).Value = TryCast(RptMedicine.Items(i5).FindControl("hidCopayamt"), HtmlInputHidden).Value
                            TryCast(footerRow.FindControl("hidStockable"), HtmlInputHidden).Value = TryCast(RptMedicine.Items(i5).FindControl("hidStockable"), HtmlInputHidden).Value
                            TryCast(footerRow.FindControl("hidBatchRqd"), HtmlInputHidden).Value = TryCast(RptMedicine.Items(i5).FindControl("hidBatchRqd"), HtmlInputHidden).Value

                            TryCast(footerRow.FindControl("hidFootBmcSlno"), HtmlInputHidden).Value = TryCast(RptMedicine.Items(i5).FindControl("hidBmcSlno"), HtmlInputHidden).Value
                            TryCast(footerRow.FindControl("hidFootDocType"), HtmlInputHidden).Value = TryCast(RptMedicine.Items(i5).FindControl("hidDocType"), HtmlInputHidden).Value
                            TryCast(footerRow.FindControl("hidFootItemSlno"), HtmlInputHidden).Value = TryCast(RptMedicine.Items(i5).FindControl("hidItemSlno"), HtmlInputHidden).Value
                            TryCast(footerRow.FindControl("hidFootDocNo"), HtmlInputHidden).Value = TryCast(RptMedicine.Items(i5).FindControl("hidDocNo"), HtmlInputHidden).Value
                            TryCast(footerRow.FindControl("hidFootScheme"), HtmlInputHidden).Value = TryCast(RptMedicine.Items(i5).FindControl("hidScheme"), HtmlInputHidden).Value

                            TryCast(footerRow.FindControl("txtTaxDesc"), HtmlInputText).Value = TryCast(RptMedicine.Items(i5).FindControl("hidTaxDesc"), HtmlInputHidden).Value
                            TryCast(footerRow.FindControl("txtTaxPer"), HtmlInputText).Value = TryCast(RptMedicine.Items(i5).FindControl("hidTaxPer"), HtmlInputHidden).Value
                            TryCast(footerRow.FindControl("txtCessper"), HtmlInputText).Value = TryCast(RptMedicine.Items(i5).FindControl("hidCessper"), HtmlInputHidden).Value

                            TryCast(footerRow.FindControl("hidCessper"), HtmlInputHidden).Value = TryCast(RptMedicine.Items(i5).FindControl("hidCessper"), HtmlInputHidden).Value
                            TryCast(footerRow.FindControl("txtTaxAmount"), HtmlInputText).Value = TryCast(RptMedicine.Items(i5).FindControl("hidTaxAmount"), HtmlInputHidden).Value
                            TryCast(footerRow.FindControl("txtCessAmount"), HtmlInputText).Value = TryCast(RptMedicine.Items(i5).FindControl("hidCessAmount"), HtmlInputHidden).Value

                            TryCast(footerRow.FindControl("hidTaxDesc"), HtmlInputHidden).Value = TryCast(RptMedicine.Items(i5).FindControl("hidTaxDesc"), HtmlInputHidden).Value
                            TryCast(footerRow.FindControl("hidTaxPer"), HtmlInputHidden).Value = TryCast(RptMedicine.Items(i5).FindControl("hidTaxPer"), HtmlInputHidden).Value
                            TryCast(footerRow.FindControl("hidTaxAmount"), HtmlInputHidden).Value = TryCast(RptMedicine.Items(i5).FindControl("hidTaxAmount"), HtmlInputHidden).Value
                            TryCast(footerRow.FindControl("hidTaxCode"), HtmlInputHidden).Value = TryCast(RptMedicine.Items(i5).FindControl("hidTaxCode"), HtmlInputHidden).Value
                            TryCast(footerRow.FindControl("hidCessAmount"), HtmlInputHidden).Value = TryCast(RptMedicine.Items(i5).FindControl("hidCessAmount"), HtmlInputHidden).Value

                            ' Loose quantity can be entered only for medicines flagged breakable
                            ' "Y".
                            If TryCast(RptMedicine.Items(i5).FindControl("hidbreakable"), HtmlInputHidden).Value = "Y" Then
                                TryCast(footerRow.FindControl("txtLoose"), HtmlInputText).Disabled = False
                            Else
                                TryCast(footerRow.FindControl("txtLoose"), HtmlInputText).Disabled = True
                            End If

                            ' The co-pay percent and amount inputs are enabled only when the row's
                            ' scheme flag is "Y". "N" and any other value disable them.
                            Select Case TryCast(RptMedicine.Items(i5).FindControl("hidScheme"), HtmlInputHidden).Value
                                Case "N"
                                    TryCast(footerRow.FindControl("txtCoper"), HtmlInputText).Disabled = True
                                    TryCast(footerRow.FindControl("txtcopayment"), HtmlInputText).Disabled = True
                                Case "Y"
                                    TryCast(footerRow.FindControl("txtCoper"), HtmlInputText).Disabled = False
                                    TryCast(footerRow.FindControl("txtcopayment"), HtmlInputText).Disabled = False
                                Case Else
                                    TryCast(footerRow.FindControl("txtCoper"), HtmlInputText).Disabled = True
                                    TryCast(footerRow.FindControl("txtcopayment"), HtmlInputText).Disabled = True
                            End Select

                            Dim Data As Repeater

                            Data = RptMedicine.Items(i5).FindControl("RptAllData")

                            ' Turns each stored batch line of the edited medicine into a row of
                            ' the batch repeater, recomputing its amount from MRP and quantities.
                            For k3 As Integer = 0 To Data.Items.Count - 1

                                drBatchC = dtBatchChildtbl.NewRow
                                Dim GrossValue As Double = 0
                                Dim GrossValue1 As Double = 0

                                drBatchC("MedCode") = TryCast(Data.Items(k3).FindControl("hidAMedCode"), HtmlInputHidden).Value
                                drBatchC("BQty") = TryCast(Data.Items(k3).FindControl("hidAQty"), HtmlInputHidden).Value
                                drBatchC("BLoose") = TryCast(Data.Items(k3).FindControl("hidALoose"), HtmlInputHidden).Value
                                drBatchC("BatchCode") = TryCast(Data.Items(k3).FindControl("hidABatchNo"), HtmlInputHidden).Value
                                drBatchC("BPRate") = TryCast(Data.Items(k3).FindControl("hidAPRate"), HtmlInputHidden).Value
                                drBatchC("BAmount") = TryCast(Data.Items(k3).FindControl("hidAAmount"), HtmlInputHidden).Value
                                drBatchC("BExpDate") = TryCast(Data.Items(k3).FindControl("hidAExpDate"), HtmlInputHidden).Value
                                drBatchC("BPurType") = TryCast(Data.Items(k3).FindControl("hidAPurType"), HtmlInputHidden).Value
                                Dim PkType As String = TryCast(Data.Items(k3).FindControl("hidAMrpType"), HtmlInputHidden).Value
                                ' Maps the MRP type to a display label. A type other than "N", "P"
                                ' or "B" leaves BType empty.
                                If PkType = "N" Then
                                    drBatchC("BType") = "Nos"
                                ElseIf PkType = "P" Then
                                    drBatchC("BType") = "Packet"
                                ElseIf PkType = "B" Then
                                    drBatchC("BType") = "Box"
                                End If

                                drBatchC("BMrpType") = TryCast(Data.Items(k3).FindControl("hidAMrpType"), HtmlInputHidden).Value

                                ' Uses this medicine's breakable quantity, with zero or blank
                                ' treated as 1, as the loose divisor.
                                breakableQty = Val(TryCast(RptMedicine.Items(i5).FindControl("hidBreakableQty"), HtmlInputHidden).Value)
                                If breakableQty = 0 Then breakableQty = 1

                                Dim pakageType As String = TryCast(Data.Items(k3).FindControl("hidAMrpType"), HtmlInputHidden).Value

                                If pakageType = "" Then
                                    pakageType = "N"
                                End If

                                Dim BatchStrip As Double = IIf(TryCast(Data.Items(k3).FindControl("hidAStrip"), HtmlInputHidden).Value = "", 0, Convert.ToDouble((TryCast(Data.Items(k3).FindControl("hidAStrip"), HtmlInputHidden).Value)))
                                If BatchStrip = 0 Then BatchStrip = 1
                                Dim BatchItnPack As Double = IIf(TryCast(Data.Items(k3).FindControl("hidAItnPack"), HtmlInputHidden).Value = "", 0, Convert.ToDouble((TryCast(Data.Items(k3).FindControl("hidAItnPack"), HtmlInputHidden).Value)))
                                If BatchItnPack = 0 Then BatchItnPack = 1
                                ' Uses the same package-type pricing as the AddRow save loop, so a
                                ' batch shows the same gross value it was saved with.
                                If Val(TryCast(Data.Items(k3).FindControl("hidAQty"), HtmlInputHidden).Value) <> 0 Then
                                    Select Case pakageType
                                        Case "N"
                                            GrossValue = CDbl(CType(Data.Items(k3).FindControl("hidAMrp"), HtmlInputHidden).Value) * CDbl(CType(Data.Items(k3).FindControl("hidAQty"), HtmlInputHidden).Value)


                                        Case "B"
                                            GrossValue = CDbl(CType(Data.Items(k3).FindControl("hidAMrp"), HtmlInputHidden).Value) / BatchItnPack / BatchStrip * CDbl(CType(Data.Items(k3).FindControl("hidAQty"), HtmlInputHidden).Value)


                                        Case Else
                                            GrossValue = CDbl(CType(Data.Items(k3).FindControl("hidAMrp"), HtmlInputHidden).Value) / BatchStrip * CDbl(CType(Data.Items(k3).FindControl("hidAQty"), HtmlInputHidden).Value)


                                    End Select
                                End If

                                If Val(TryCast(Data.Items(k3).FindControl("hidALoose"), HtmlInputHidden).Value) <> 0 Then
                                    Select Case pakageType
                                        Case "N"
                                            GrossValue1 = CDbl(CType(Data.Items(k3).FindControl("hidAMrp"), HtmlInputHidden).Value) / breakableQty * CDbl(CType(Data.Items(k3).FindControl("hidALoose"), HtmlInputHidden).Value)


                                        Case "B"
                                            GrossValue1 = CDbl(CType(Data.Items(k3).FindControl("hidAMrp"), HtmlInputHidden).Value) / BatchItnPack / BatchStrip / breakableQty * CDbl(CType(Data.Items(k3).FindControl("hidALoose"), HtmlInputHidden).Value)


                                        Case Else
                                            GrossValue1 = CDbl(CType(Data.Items(k3).FindControl("hidAMrp"), HtmlInputHidden).Value) / BatchStrip / breakableQty * CDbl(CType(Data.Items(k3).FindControl("hidALoose"), HtmlInputHidden).Value)



                                    End Select
                                End If

                                ' Subtracts the batch's flat discount and rounds. Example: gross
                                ' 22, discount 2, two places gives 20.00. A blank hidADisc makes
                                ' CDbl throw, and the Catch below logs it.
                                drBatchC("BAmount") = Math.Round(GrossValue + GrossValue1 - CDbl(CType(Data.Items(k3).FindControl("hidADisc"), HtmlInputHidden).Value), CInt(decimalCount))
                                drBatchC("BMrp") = TryCast(Data.Items(k3).FindControl("hidAActMrp"), HtmlInputHidden).Value
                                drBatchC("BOrgMrp") = TryCast(Data.Items(k3).FindControl("hidOriginalMrp"), HtmlInputHidden).Value
                                drBatchC("BStrip") = TryCast(Data.Items(k3).FindControl("hidAStrip"), HtmlInputHidden).Value
                                drBatchC("BStockable") = TryCast(Data.Items(k3).FindControl("hidAStockable"), HtmlInputHidden).Value
                                drBatchC("BBatchRod") = TryCast(Data.Items(k3).FindControl("hidABatchRod"), HtmlInputHidden).Value
                                drBatchC("BQoH") = TryCast(Data.Items(k3).FindControl("hidAQoH"), HtmlInputHidden).Value
                                drBatchC("BSUCode") = TryCast(Data.Items(k3).FindControl("hidASUCode"), HtmlInputHidden).Value
                                drBatchC("BItnPack") = TryCast(Data.Items(k3).FindControl("hidAItnPack"), HtmlInputHidden).Value
                                drBatchC("BTxCode") = TryCast(Data.Items(k3).FindControl("hidATxCode"), HtmlInputHidden).Value
                                drBatchC("BActTxCode") = TryCast(Data.Items(k3).FindControl("hidAActTxCode"), HtmlInputHidden).Value
                                drBatchC("BTxSlaper") = TryCast(Data.Items(k3).FindControl("hidATxSlaper"), HtmlInputHidden).Value
                                drBatchC("BCessper") = TryCast(Data.Items(k3).FindControl("hidACessper"), HtmlInputHidden).Value
                                drBatchC("BDocDt") = TryCast(Data.Items(k3).FindControl("hidADocDt"), HtmlInputHidden).Value
                                drBatchC("BDocNo") = TryCast(Data.Items(k3).FindControl("hidADocNo"), HtmlInputHidden).Value
                                drBatchC("BDocType") = TryCast(Data.Items(k3).FindControl("hidADocType"), HtmlInputHidden).Value
                                drBatchC("BItcSlno") = TryCast(Data.Items(k3).FindControl("hidAItcSlno"), HtmlInputHidden).Value
                                drBatchC("BActQty") = TryCast(Data.Items(k3).FindControl("hidAActQty"), HtmlInputHidden).Value
                                drBatchC("BActLoose") = TryCast(Data.Items(k3).FindControl("hidAActLoose"), HtmlInputHidden).Value
                                drBatchC("BDisc") = TryCast(Data.Items(k3).FindControl("hidADisc"), HtmlInputHidden).Value
                                drBatchC("TaxAmountVal") = TryCast(Data.Items(k3).FindControl("hidTaxAmountVal"), HtmlInputHidden).Value
                                drBatchC("CessAmountVal") = TryCast(Data.Items(k3).FindControl("hidCessAmountVal"), HtmlInputHidden).Value

                                dtBatchChildtbl.Rows.Add(drBatchC)

                            Next

                        End If

                    Next

                    ' Binds the edited medicine's batches and checks every one. A following AddRow
                    ' therefore passes the batch-selection check and saves them all again.
                    RptBatchDet.DataSource = dtBatchChildtbl
                    RptBatchDet.DataBind()

                    Dim k5 As Integer

                    For k5 = 0 To RptBatchDet.Items.Count - 1
                        CType(RptBatchDet.Items(k5).FindControl("chksel"), HtmlInputCheckBox).Checked = True
                    Next
                    ' Passes a jQuery snippet that triggers a click on the footer quantity input.
                    gnfun.RunScript(Me, "$('#RptMedicine_TxtQty').click();", True)

                    ' Stores the current cess and sales tax totals. AddRow, ClearRow and DeleteRow
                    ' blank these values again.
                    hidEditCess.Value = txtcess.Value
                    hidEditTax.Value = txtsalestax.Value

                Catch ex As Exception
                    gnfun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , " + "Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
                End Try

            Case "ClearRow"
                Try
                    'Clear Textbox----------------------------------------
                    Dim footerRow As Control

                    ' Blanks every footer input so the next entry starts empty. Clearing
                    ' hidMedCode also makes a later AddRow fail the medicine check until a
                    ' medicine is chosen again.
                    footerRow = RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0)
                    TryCast(footerRow.FindControl("hidMedCode"), HtmlInputHidden).Value = ""
                    TryCast(footerRow.FindControl("txtMedName"), HtmlInputText).Value = ""
                    TryCast(footerRow.FindControl("TxtQty"), HtmlInputText).Value = ""
                    TryCast(footerRow.FindControl("hidStockable"), HtmlInputHidden).Value = ""
                    TryCast(footerRow.FindControl("hidQoh"), HtmlInputHidden).Value = ""
                    TryCast(footerRow.FindControl("txtLoose"), HtmlInputText).Value = ""
                    TryCast(footerRow.FindControl("hidAmount"), HtmlInputHidden).Value = ""
                    TryCast(footerRow.FindControl("hidBatchRqd"), HtmlInputHidden).Value = ""
                    TryCast(footerRow.FindControl("TxtDiscount"), HtmlInputText).Value = ""
                    TryCast(footerRow.FindControl("txtDiscountPer"), HtmlInputText).Value = ""
                    TryCast(footerRow.FindControl("hidTotalValue"), HtmlInputHidden).Value = ""
                    TryCast(footerRow.FindControl("txtCoper"), HtmlInputText).Value = ""
                    TryCast(footerRow.FindControl("txtcopayment"), HtmlInputText).Value = ""
                    TryCast(footerRow.FindControl("hidFootScheme"), HtmlInputHidden).Value = ""

                    TryCast(footerRow.FindControl("txtTaxDesc"), HtmlInputText).Value = ""
                    TryCast(footerRow.FindControl("txtTaxAmount"), HtmlInputText).Value = ""
                    TryCast(footerRow.FindControl("txtCessAmount"), HtmlInputText).Value = ""
                    TryCast(footerRow.FindControl("txtTaxPer"), HtmlInputText).Value = ""
                    TryCast(footerRow.FindControl("txtCessper"), HtmlInputText).Value = ""
                    TryCast(footerRow.FindControl("hidTaxCode"), HtmlInputHidden).Value = ""

                    TryCast(footerRow.FindControl("hidTaxDesc"), HtmlInputHidden).Value = ""
                    TryCast(footerRow.FindControl("hidTaxAmount"), HtmlInputHidden).Value = ""
                    TryCast(footerRow.FindControl("hidCessAmount"), HtmlInputHidden).Value = ""
                    TryCast(footerRow.FindControl("hidTaxPer"), HtmlInputHidden).Value = ""
                    TryCast(footerRow.FindControl("hidCessper"), HtmlInputHidden).Value = ""

                    Dim dtBatch As DataTable
                    Dim dtBatchCLone As DataTable

                    ' Clones the schema of the table held in view state under "BatchTable" and
                    ' binds that empty copy, which empties the batch repeater. If the key is
                    ' missing, Clone fails on Nothing and the Catch logs it.
                    dtBatch = ViewState("BatchTable")
                    dtBatchCLone = dtBatch.Clone

                    RptBatchDet.DataSource = dtBatchCLone
                    RptBatchDet.DataBind()
                    hdnMode.Value = ""

                    ' Restores the totals saved in the hidPrev fields and derives the rest.
                    ' Example: gross 500, discount 20, tax 24 gives net 480 and final 504. The
                    ' patient payable is then 504 plus co-payment plus cess.
                    txtgrosssales.Value = hidPrevGross.Value
                    txtdiscount.Value = hidPrevDiscount.Value
                    txtsalestax.Value = hidPrevSaletax.Value

                    txtnetsales.Value = Val(txtgrosssales.Value) - Val(txtdiscount.Value)
                    txtfinalamt.Value = Val(txtnetsales.Value) + Val(txtsalestax.Value)
                    txtnoninsured.Value = txtfinalamt.Value
                    txtpatpayable.Value = Val(txtnoninsured.Value) + Val(txtcopayment.Value) + Val(txtcess.Value)

                    ' On the insurance or scheme path, the discount is forced to 0.00 and the
                    ' credit is the final amount minus co-payment. Example: gross 500, tax 24
                    ' gives final 524, and co-payment 100 leaves a credit of 424.
                    If ChkInsurance.Checked = True Or (hidScCode.Value <> "" Or hidScCode.Value <> Nothing) Then


                        hdnMode.Value = ""
                        txtgrosssales.Value = hidPrevGross.Value
                        txtdiscount.Value = "0.00"
                        txtsalestax.Value = hidPrevSaletax.Value

                        txtnetsales.Value = Val(txtgrosssales.Value) - Val(txtdiscount.Value)
                        txtfinalamt.Value = Val(txtnetsales.Value) + Val(txtsalestax.Value)
                        Dim InsAmount As Double = Val(CType((txtfinalamt.Value), Double) - CType(txtcopayment.Value, Double))
                        txtcredit.Value = Math.Round(InsAmount, CInt(decimalCount))
                    End If

                    hidEditCess.Value = ""
                    hidEditTax.Value = ""

                Catch ex As Exception
                    gnfun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , " + "Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
                End Try

            Case "DeleteRow"

                Try

                    ' Uses CommandArgument minus one as the item index, so it expects Slno n to
                    ' sit at position n-1. A refunded item is never deleted. The message and item
                    ' disabling appear only when hidRemovedMode is "E".
                    If TryCast(RptMedicine.Items(e.CommandArgument - 1).FindControl("hidItemRefund"), HtmlInputHidden).Value = "Y" Then
                        If hidRemovedMode.Value = "E" Then
                            gnfun.RunScript(Me, "DisableItems();", False)
                            ShowMessage("Item cannot be deleted ,Its refunded", True)
                        End If
                        Exit Sub
                    End If

                    ' Mode "D" is set before the grid is rebuilt.
                    hdnMode.Value = "D"

                    dtGrid = ds.Clone
                    Dim total1 As Double

                    dtbill = _DtChildtab.Clone
                    ds.Clear()


                    ' Rebuilds every grid row, keeping its stored hidslno rather than renumbering.
                    ' The clicked row gets Removed 1 and stays in ds. Every later "Removed <> 1"
                    ' filter skips it, and AddRow can add that medicine again.
                    For i2 As Integer = 0 To RptMedicine.Items.Count - 1

                        dr = ds.NewRow

                        dr("Slno") = TryCast(RptMedicine.Items(i2).FindControl("hidslno"), HtmlInputHidden).Value
                        dr("MedDesc") = TryCast(RptMedicine.Items(i2).FindControl("hidMeddesc"), HtmlInputHidden).Value
                        dr("MedCode") = TryCast(RptMedicine.Items(i2).FindControl("hidMedCode"), HtmlInputHidden).Value
                        dr("Qty") = TryCast(RptMedicine.Items(i2).FindControl("hdnQty"), HtmlInputHidden).Value
                        dr("Loose") = TryCast(RptMedicine.Items(i2).FindControl("hdnLoose"), HtmlInputHidden).Value

                        dr("Breakable") = TryCast(RptMedicine.Items(i2).FindControl("hidBreakable"), HtmlInputHidden).Value
                        dr("BreakableQty") = TryCast(RptMedicine.Items(i2).FindControl("hidBreakableQty"), HtmlInputHidden).Value
                        dr("Discount") = TryCast(RptMedicine.Items(i2).FindControl("hidDisc"), HtmlInputHidden).Value
                        dr("DiscountPer") = TryCast(RptMedicine.Items(i2).FindControl("hidDiscper"), HtmlInputHidden).Value
                        dr("Coper") = TryCast(RptMedicine.Items(i2).FindControl("hidCoper"), HtmlInputHidden).Value
                        dr("CopayAmt") = TryCast(RptMedicine.Items(i2).FindControl("hidCopayamt"), HtmlInputHidden).Value
                        dr("Stockable") = TryCast(RptMedicine.Items(i2).FindControl("hidStockable"), HtmlInputHidden).Value
                        dr("BatchRqd") = TryCast(RptMedicine.Items(i2).FindControl("hidBatchRqd"), HtmlInputHidden).Value
                        dr("TotalAmount") = TryCast(RptMedicine.Items(i2).FindControl("hidTotalAmount"), HtmlInputHidden).Value
                        dr("MedTax") = TryCast(RptMedicine.Items(i2).FindControl("hidMedTax"), HtmlInputHidden).Value
                        dr("MedCess") = TryCast(RptMedicine.Items(i2).FindControl("hidMedCess"), HtmlInputHidden).Value

                        If e.CommandArgument = TryCast(RptMedicine.Items(i2).FindControl("hidslno"), HtmlInputHidden).Value Then
                            dr("Removed") = 1
                        Else
                            dr("Removed") = TryCast(RptMedicine.Items(i2).FindControl("hdnRemoved"), HtmlInputHidden).Value
                        End If

                        dr("BmcSlno") = TryCast(RptMedicine.Items(i2).FindControl("hidBmcSlno"), HtmlInputHidden).Value
                        dr("DocType") = TryCast(RptMedicine.Items(i2).FindControl("hidDocType"), HtmlInputHidden).Value
                        dr("ItemSlno") = TryCast(RptMedicine.Items(i2).FindControl("hidItemSlno"), HtmlInputHidden).Value
                        dr("DocNo") = TryCast(RptMedicine.Items(i2).FindControl("hidDocNo"), HtmlInputHidden).Value

                        dr("ItemRefund") = TryCast(RptMedicine.Items(i2).FindControl("hidItemRefund"), HtmlInputHidden).Value

                        dr("Scheme") = TryCast(RptMedicine.Items(i2).FindControl("hidScheme"), HtmlInputHidden).Value

                        dr("TaxDesc") = TryCast(RptMedicine.Items(i2).FindControl("hidTaxDesc"), HtmlInputHidden).Value
                        dr("TaxPer") = TryCast(RptMedicine.Items(i2).FindControl("hidTaxPer"), HtmlInputHidden).Value
                        dr("Cessper") = TryCast(RptMedicine.Items(i2).FindControl("hidCessper"), HtmlInputHidden).Value
                        dr("TaxAmount") = TryCast(RptMedicine.Items(i2).FindControl("hidTaxAmount"), HtmlInputHidden).Value
                        dr("CessAmount") = TryCast(RptMedicine.Items(i2).FindControl("hidCessAmount"), HtmlInputHidden).Value

                        dr("PatPayTax") = TryCast(RptMedicine.Items(i2).FindControl("hidPatPayTax"), HtmlInputHidden).Value
                        dr("CusPayTax") = TryCast(RptMedicine.Items(i2).FindControl("hidCusPayTax"), HtmlInputHidden).Value
                        dr("CessCh") = TryCast(RptMedicine.Items(i2).FindControl("hidCessCh"), HtmlInputHidden).Value
                        dr("CessCr") = TryCast(RptMedicine.Items(i2).FindControl("hidCessCr"), HtmlInputHidden).Value


                        dr("TaxCode") = TryCast(RptMedicine.Items(i2).FindControl("hidTaxCode"), HtmlInputHidden).Value
                        dr("CusPayTax") = TryCast(RptMedicine.Items(i2).FindControl("hidCusPayTax"), HtmlInputHidden).Value

                        dr("TaxCode") = TryCast(RptMedicine.Items(i2).FindControl("hidTaxCode"), HtmlInputHidden).Value
                        dr("ActTaxcode") = TryCast(RptMedicine.Items(i2).FindControl("hidActTaxCode"), HtmlInputHidden).Value
                        dr("ou_code") = TryCast(RptMedicine.Items(i2).FindControl("hdnOuCode"), HtmlInputHidden).Value

                        'Get item level tax
                        Dim Data As Repeater
                        Data = RptMedicine.Items(i2).FindControl("RptAllData")

                        Dim k5 As Integer

                        ' Copies every nested batch line into dtbill, including those of the row
                        ' being removed.
                        For k5 = 0 To Data.Items.Count - 1

                            dr1 = dtbill.NewRow

                            dr1("MedCode") = TryCast(Data.Items(k5).FindControl("hidAMedCode"), HtmlInputHidden).Value
                            dr1("Qty") = TryCast(Data.Items(k5).FindControl("hidAQty"), HtmlInputHidden).Value
                            dr1("Loose") = TryCast(Data.Items(k5).FindControl("hidALoose"), HtmlInputHidden).Value
                            dr1("BatchNo") = TryCast(Data.Items(k5).FindControl("hidABatchNo"), HtmlInputHidden).Value
                            dr1("PRate") = TryCast(Data.Items(k5).FindControl("hidAPRate"), HtmlInputHidden).Value
                            dr1("Amount") = TryCast(Data.Items(k5).FindControl("hidAAmount"), HtmlInputHidden).Value
                            dr1("ExpDate") = TryCast(Data.Items(k5).FindControl("hidAExpDate"), HtmlInputHidden).Value
                            dr1("PurType") = TryCast(Data.Items(k5).FindControl("hidAPurType"), HtmlInputHidden).Value
                            dr1("MrpType") = TryCast(Data.Items(k5).FindControl("hidAMrpType"), HtmlInputHidden).Value
                            dr1("Mrp") = TryCast(Data.Items(k5).FindControl("hidAMrp"), HtmlInputHidden).Value
                            dr1("ActMrp") = TryCast(Data.Items(k5).FindControl("hidAActMrp"), HtmlInputHidden).Value
                            dr1("OriginalMrp") = TryCast(Data.Items(k5).FindControl("hidOriginalMrp"), HtmlInputHidden).Value
                            dr1("Strip") = TryCast(Data.Items(k5).FindControl("hidAStrip"), HtmlInputHidden).Value
                            dr1("Stockable") = TryCast(Data.Items(k5).FindControl("hidAStockable"), HtmlInputHidden).Value
                            dr1("BatchRod") = TryCast(Data.Items(k5).FindControl("hidABatchRod"), HtmlInputHidden).Value
                            dr1("QoH") = TryCast(Data.Items(k5).FindControl("hidAQoH"), HtmlInputHidden).Value
                            dr1("SUCode") = TryCast(Data.Items(k5).FindControl("hidASUCode"), HtmlInputHidden).Value
                            dr1("ItnPack") = TryCast(Data.Items(k5).FindControl("hidAItnPack"), HtmlInputHidden).Value
                            dr1("TxCode") = TryCast(Data.Items(k5).FindControl("hidATxCode"), HtmlInputHidden).Value
                            dr1("ActTxCode") = TryCast(Data.Items(k5).FindControl("hidAActTxCode"), HtmlInputHidden).Value
                            dr1("TxSlaper") = TryCast(Data.Items(k5).FindControl("hidATxSlaper"), HtmlInputHidden).Value
                            dr1("Cessper") = TryCast(Data.Items(k5).FindControl("hidACessper"), HtmlInputHidden).Value
                            dr1("DocDt") = TryCast(Data.Items(k5).FindControl("hidADocDt"), HtmlInputHidden).Value
                            dr1("DocNo") = TryCast(Data.Items(k5).FindControl("hidADocNo"), HtmlInputHidden).Value
                            dr1("DocType") = TryCast(Data.Items(k5).FindControl("hidADocType"), HtmlInputHidden).Value
                            dr1("DocType") = TryCast(Data.Items(k5).FindControl("hidADocType"), HtmlInputHidden).Value
                            dr1("ItcSlno") = TryCast(Data.Items(k5).FindControl("hidAItcSlno"), HtmlInputHidden).Value
                            dr1("ActQty") = TryCast(Data.Items(k5).FindControl("hidAActQty"), HtmlInputHidden).Value
                            dr1("ActLoose") = TryCast(Data.Items(k5).FindControl("hidAActLoose"), HtmlInputHidden).Value
                            dr1("Disc") = TryCast(Data.Items(k5).FindControl("hidADisc"), HtmlInputHidden).Value
                            dr1("Discper") = TryCast(Data.Items(k5).FindControl("hidADiscper"), HtmlInputHidden).Value
                            dr1("Coper") = TryCast(Data.Items(k5).FindControl("hidACoper"), HtmlInputHidden).Value
                            dr1("Copayamt") = TryCast(Data.Items(k5).FindControl("hidACopayment"), HtmlInputHidden).Value
                            dr1("TaxAmount") = TryCast(Data.Items(k5).FindControl("hidTaxAmountVal"), HtmlInputHidden).Value
                            dr1("CessAmount") = TryCast(Data.Items(k5).FindControl("hidCessAmountVal"), HtmlInputHidden).Value
                            dtbill.Rows.Add(dr1)

                            dtbill.AcceptChanges()

                        Next

                        ds.Rows.Add(dr)
                    Next
                    ds.AcceptChanges()

                    ' Binding recreates the items, so each nested repeater is empty until the loop
                    ' below refills it.
                    RptMedicine.DataSource = ds
                    RptMedicine.DataBind()

                    total1 = 0

                    For i1 As Integer = 0 To RptMedicine.Items.Count - 1
                        ' Only items not flagged removed get their batch lines back. A removed
                        ' medicine therefore keeps an empty nested repeater, and its batches drop
                        ' out of later rebuilds.
                        If TryCast(RptMedicine.Items(i1).FindControl("hdnRemoved"), HtmlInputHidden).Value <> 1 Then
                            Dim data As Repeater
                            data = RptMedicine.Items(i1).FindControl("RptAllData")

                            Dim MedCodetxt As String
                            MedCodetxt = TryCast(RptMedicine.Items(i1).FindControl("hidMedCode"), HtmlInputHidden).Value
                            total1 = total1 + Val(TryCast(RptMedicine.Items(i1).FindControl("hidBreakableQty"), HtmlInputHidden).Value)

                            Dim drr() As DataRow

                            drr = dtbill.Select("MedCode='" + MedCodetxt + "'", "")

                            data.DataSource = drr
                            data.DataBind()

                        End If
                    Next

                    ' Typed copy of the batch table. ImportRow converts the text values into the
                    ' Double and Int32 columns.
                    dtGrid = dtbill.Clone

                    dtGrid.Columns("Disc").DataType = Type.GetType("System.Double")
                    dtGrid.Columns("Mrp").DataType = Type.GetType("System.Double")
                    dtGrid.Columns("ActMrp").DataType = Type.GetType("System.Double")
                    dtGrid.Columns("Qty").DataType = Type.GetType("System.Int32")
                    dtGrid.Columns("Loose").DataType = Type.GetType("System.Int32")
                    dtGrid.Columns("TxSlaper").DataType = Type.GetType("System.Double")
                    dtGrid.Columns("Cessper").DataType = Type.GetType("System.Double")

                    For Each row As DataRow In dtbill.Rows
                        dtGrid.ImportRow(row)
                    Next

                    ' Clears the edit snapshots so a later edit starts from fresh totals.
                    hidEditCess.Value = ""
                    hidEditTax.Value = ""

                    FillBatchRepeater()

                    ' When hidRemovedMode is "E", the page disables items again and re-enables
                    ' Save after a delete.
                    If hidRemovedMode.Value = "E" Then
                        gnfun.RunScript(Me, "DisableItems();", False)
                        btSave.Enabled = True
                    End If

                    ' Disables the document and issued-by inputs once a row has been deleted.
                    gnfun.RunScript(Me, "$('#txtDoc').attr('disabled', 'disabled');", True)
                    gnfun.RunScript(Me, "$('#txtIssuedBy').attr('disabled', 'disabled');", True)

                Catch ex As Exception
                    gnfun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , " + "Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
                End Try

        End Select

        ' Runs after every branch that finishes, including branches whose errors were caught and
        ' logged. Validation failures and the refunded-item case leave through Exit Sub and skip
        ' it.
        GetAmount()

    End Sub
End Class
