Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Globalization
Imports System.Math
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core

Partial Public Class NS_IssuetoPatientDup

    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Handles the server-side events of a page that issues medicine to a patient: redrawing the
    ''' entry grid, computing the bill totals, saving with a discharge check, loading patient
    ''' details, and switching between the current entry and the list of earlier issues. GetAmount
    ''' walks the RptMedicine rows and their nested RptAllData batch rows. It sums amount, discount,
    ''' copayment and tax into the page's total fields, and how it does so depends on the flags
    ''' gstNetTax, gstExist, hidMhcGst, the insurance checkbox and hidScCode. The hidden field
    ''' hidRemovedMode links the handlers: RptMasterData_ItemCommand sets it to "R" when an earlier
    ''' entry is deleted and to "E" when one is opened for viewing, GetAmount and BtnView_Click read
    ''' it, and BtnView_Click clears it on return. Most handlers catch exceptions and log them with
    ''' the method name and request URL instead of rethrowing, so the page still renders after a
    ''' failure.
    ''' </summary>
    Protected Sub BtnRedraw_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnRedraw.Click
        Try

            ' The grid is cleared and refilled in this order, and hdnMode is emptied before
            ' FillRepeater runs, so the rebuilt rows never see the previous mode.
            ClearElements()

            FillBatchRepeater()

            hdnMode.Value = ""

            FillRepeater()

            Dim typeval As String = Seltype.Value

            ' Type "D" locks and empties the TxtSurType box and its code. Any other type unlocks
            ' it and moves the focus there so a value can be entered.
            Select Case typeval
                Case "D"
                    TxtSurType.Attributes.Add("readonly", "readonly")
                    hidSurCode.Value = String.Empty
                    TxtSurType.Value = String.Empty
                Case Else
                    TxtSurType.Attributes.Remove("readonly")
                    TxtSurType.Focus()
            End Select

            ' The selected type is copied to hidTypeCode so it is still available on later
            ' postbacks.
            hidTypeCode.Value = typeval

        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes every total on the page from the hidden fields of each medicine row and writes
    ''' the results back into the total text boxes. Rows marked as removed are skipped. The running
    ''' sums are plain Doubles, and each is rounded to decimalCount places only where it is stored
    ''' or displayed.
    ''' </summary>
    Private Sub GetAmount()

        Dim rptData As Repeater = RptMedicine
        Dim rptAllData As Repeater
        Dim totalAmount As Double = 0

        Dim totalPatPayAmount As Double = 0
        Dim credit As Double = 0
        Dim totDiscount As Double = 0
        Dim totCopayment As Double = 0
        Dim totCopaymentper As Double = 0
        Dim TotTax As Double = 0
        Dim Taxtype As String = ""
        Dim batchTax As Double = 0
        Dim totCessCh As Double = 0
        Dim totCessCr As Double = 0
        Dim batchCess As Double = 0
        Dim totAdjust As Double = 0
        Dim totalCess As Double = 0
        Dim TotalCusPayTax As Double = 0
        Dim Total As Double = 0
        Dim res As Double = 0
        Dim totInsuredAmount As Double = 0
        Dim totNonInsuredAmount As Double = 0

        Try
            For i As Integer = 0 To RptMedicine.Items.Count - 1
                ' A row whose hdnRemoved value equals 1 is left out of every total. The value must
                ' be numeric for CDbl to convert it.
                If CDbl(CType(rptData.Items(i).FindControl("hdnRemoved"), HtmlControls.HtmlInputHidden).Value) <> 1 Then

                    If CType(rptData.Items(i).FindControl("hidTotalAmount"), HtmlControls.HtmlInputHidden).Value = "" Then
                        CType(rptData.Items(i).FindControl("hidTotalAmount"), HtmlControls.HtmlInputHidden).Value = FormatNumber(0, Convert.ToInt32(decimalCount))
                    End If
                    'Copayment
                    If String.IsNullOrEmpty(CType(rptData.Items(i).FindControl("hidDisc"), HtmlControls.HtmlInputHidden).Value) Then
                        CType(rptData.Items(i).FindControl("hidDisc"), HtmlControls.HtmlInputHidden).Value = FormatNumber(0, Convert.ToInt32(decimalCount))
                    End If
                    If String.IsNullOrEmpty(CType(rptData.Items(i).FindControl("hidCopayamt"), HtmlControls.HtmlInputHidden).Value) Then
                        CType(rptData.Items(i).FindControl("hidCopayamt"), HtmlControls.HtmlInputHidden).Value = FormatNumber(0, Convert.ToInt32(decimalCount))
                    End If

                    rptAllData = rptData.Items(i).FindControl("RptAllData")

                    For j As Integer = 0 To rptAllData.Items.Count - 1
                        ' A batch adds tax and cess only when its tax percent is present and not
                        ' zero. Its cess percent is read with Val, so a blank cess counts as 0.
                        If Not (String.IsNullOrEmpty(CType(rptAllData.Items(j).FindControl("hidATxSlaper"), HtmlControls.HtmlInputHidden).Value)) AndAlso Convert.ToDouble(CType(rptAllData.Items(j).FindControl("hidATxSlaper"), HtmlControls.HtmlInputHidden).Value) <> 0 Then
                            ' With gstNetTax "Y", tax is charged on the amount after discount:
                            ' amount 100, discount 10 and 12% give (100 - 10) * 12 / 100 = 10.8.
                            ' Otherwise the discount is ignored and the same batch gives 100 * 12
                            ' / 100 = 12.
                            If gstNetTax = "Y" Then
                                Dim sVal As Double = Convert.ToDouble(CType(rptAllData.Items(j).FindControl("hidAAmount"), HtmlControls.HtmlInputHidden).Value)
                                Dim dVal As Double = Convert.ToDouble(CType(rptAllData.Items(j).FindControl("hidADisc"), HtmlControls.HtmlInputHidden).Value)
                                batchTax = ((sVal - dVal) * Convert.ToDouble(CType(rptAllData.Items(j).FindControl("hidATxSlaper"), HtmlControls.HtmlInputHidden).Value)) / 100
                                batchCess = ((sVal - dVal) * Val(CType(rptAllData.Items(j).FindControl("hidACessper"), HtmlControls.HtmlInputHidden).Value)) / 100
                            Else
                                batchTax = Convert.ToDouble(CType(rptAllData.Items(j).FindControl("hidAAmount"), HtmlControls.HtmlInputHidden).Value) * (Convert.ToDouble(CType(rptAllData.Items(j).FindControl("hidATxSlaper"), HtmlControls.HtmlInputHidden).Value) / 100)
                                batchCess = Convert.ToDouble(CType(rptAllData.Items(j).FindControl("hidAAmount"), HtmlControls.HtmlInputHidden).Value) * Val(CType(rptAllData.Items(j).FindControl("hidACessper"), HtmlControls.HtmlInputHidden).Value) / 100
                            End If
                            ' Each batch's tax and cess are rounded to decimalCount places before
                            ' they are added, so the totals are sums of rounded values.
                            TotTax += Round(batchTax, Convert.ToInt32(decimalCount))
                            totalCess += Round(batchCess, Convert.ToInt32(decimalCount))
                        End If
                    Next
                    ' This runs once per medicine row, on the running tax total. With GST it
                    ' truncates to decimalCount places and then adds one unit in the last place
                    ' when the scaled value is odd. With 2 decimals, 12.355 becomes 1235, which is
                    ' 12.35, and 1235 is odd, so the result is 12.36. For 12.345, 1234 is even, so
                    ' it stays 12.34.
                    If gstExist = "Y" Then
                        TotTax = Truncate(TotTax * 10 ^ Convert.ToDouble(decimalCount)) / 10 ^ Convert.ToDouble(decimalCount)
                        If (TotTax * 10 ^ Convert.ToDouble(decimalCount)) Mod 2 <> 0 Then
                            TotTax = TotTax + 1 / 10 ^ Convert.ToDouble(decimalCount)
                        End If
                    Else
                        TotTax = Round(TotTax, Convert.ToInt32(decimalCount))
                    End If
                    ' For hidMhcGst "V" or "Y", the tax is taken from the per-row patient and
                    ' customer tax fields. The patient part gets the same truncate-then-odd
                    ' adjustment on its running total.
                    If hidMhcGst.Value = "V" Or hidMhcGst.Value = "Y" Then
                        totalPatPayAmount += Convert.ToDouble(CType(rptData.Items(i).FindControl("hidPatPayTax"), HtmlControls.HtmlInputHidden).Value)
                        totalPatPayAmount = Truncate(totalPatPayAmount * 10 ^ Convert.ToDouble(decimalCount)) / 10 ^ Convert.ToDouble(decimalCount)
                        If (totalPatPayAmount * 10 ^ Convert.ToDouble(decimalCount)) Mod 2 <> 0 Then
                            totalPatPayAmount = totalPatPayAmount + 1 / 10 ^ Convert.ToDouble(decimalCount)
                        End If
                        TotalCusPayTax += Convert.ToDouble(CType(rptData.Items(i).FindControl("hidCusPayTax"), HtmlControls.HtmlInputHidden).Value)
                        totCessCh += Convert.ToDouble(CType(rptData.Items(i).FindControl("hidCessCh"), HtmlControls.HtmlInputHidden).Value)
                        totCessCr += Convert.ToDouble(CType(rptData.Items(i).FindControl("hidCessCr"), HtmlControls.HtmlInputHidden).Value)
                        Total = TotalCusPayTax + totalPatPayAmount
                        ' In this mode totalCess is replaced by the sum of the customer and
                        ' patient cess fields, and the batch cess summed above is dropped.
                        totalCess = totCessCh + totCessCr
                    End If
                    totalAmount += Convert.ToDouble(CType(rptData.Items(i).FindControl("hidTotalAmount"), HtmlControls.HtmlInputHidden).Value)
                    totDiscount += Convert.ToDouble(CType(rptData.Items(i).FindControl("hidDisc"), HtmlControls.HtmlInputHidden).Value)
                    ' The net amount per row is the total amount minus the row discount. Across
                    ' all rows this gives the net sales figure.
                    totInsuredAmount += Convert.ToDouble(CType(rptData.Items(i).FindControl("hidTotalAmount"), HtmlControls.HtmlInputHidden).Value) - Convert.ToDouble(CType(rptData.Items(i).FindControl("hidDisc"), HtmlControls.HtmlInputHidden).Value)
                    totCopayment += Convert.ToDouble(CType(rptData.Items(i).FindControl("hidCopayamt"), HtmlControls.HtmlInputHidden).Value)
                    totCopaymentper += Convert.ToDouble(CType(rptData.Items(i).FindControl("hidCoper"), HtmlControls.HtmlInputHidden).Value)
                    ' When an earlier issue is being viewed (mode "E"), the tax and cess stored on
                    ' each medicine row are added on top of any batch-level tax.
                    If hidRemovedMode.Value = "E" Then
                        TotTax += Convert.ToDouble(CType(rptData.Items(i).FindControl("hidMedTax"), HtmlControls.HtmlInputHidden).Value)
                        totalCess += Convert.ToDouble(CType(rptData.Items(i).FindControl("hidMedCess"), HtmlControls.HtmlInputHidden).Value)
                    End If
                    Taxtype = CType(rptData.Items(i).FindControl("hidScheme"), HtmlControls.HtmlInputHidden).Value
                    ' Only rows whose scheme is "N" count as non-insured. For such a row the
                    ' patient owes its copayment plus its net amount.
                    If CType(rptData.Items(i).FindControl("hidScheme"), HtmlControls.HtmlInputHidden).Value = "N" Then

                        totNonInsuredAmount = totNonInsuredAmount + Convert.ToDouble(CType(rptData.Items(i).FindControl("hidCopayamt"), HtmlControls.HtmlInputHidden).Value) + (Convert.ToDouble(CType(rptData.Items(i).FindControl("hidTotalAmount"), HtmlControls.HtmlInputHidden).Value) - Convert.ToDouble(CType(rptData.Items(i).FindControl("hidDisc"), HtmlControls.HtmlInputHidden).Value))
                    End If

                End If
            Next

            txtgrosssales.Value = totalAmount
            txtdiscount.Value = totDiscount
            txtnetsales.Value = totInsuredAmount
            txtcopayment.Value = totCopayment
            ' The displayed sales tax depends on hidMhcGst: "Y" truncates the combined patient and
            ' customer tax, "V" rounds it, and any other value rounds the batch-based TotTax.
            If hidMhcGst.Value = "Y" Then
                txtsalestax.Value = Truncate(Total * 10 ^ Convert.ToDouble(decimalCount)) / 10 ^ Convert.ToDouble(decimalCount)
            ElseIf hidMhcGst.Value = "V" Then
                txtsalestax.Value = Round(Total, Convert.ToInt32(decimalCount))
            Else
                txtsalestax.Value = Round(TotTax, Convert.ToInt32(decimalCount))
            End If
            txtcess.Value = Round(totalCess, Convert.ToInt32(decimalCount))
            res = totInsuredAmount + Round(TotTax, Convert.ToInt32(decimalCount)) + Round(totalCess, Convert.ToInt32(decimalCount))

            ' The final amount adds the tax and cess as they are displayed, so it matches the
            ' figures the user sees rather than the unrounded sums.
            txtfinalamt.Value = Round(totInsuredAmount + CDbl(txtsalestax.Value) + CDbl(txtcess.Value), Convert.ToInt32(decimalCount))

            ' The insured path runs when the insurance box is ticked or a scheme code is present.
            ' The amount is split into a patient-payable part (copayment plus non-insured) and a
            ' credit part for the insurer.
            If ChkInsurance.Checked = True Or hidScCode.Value <> "" Then
                txtnoninsured.Value = totNonInsuredAmount
                txtpatpayable.Value = Convert.ToDouble(txtnoninsured.Value) + Convert.ToDouble(txtcopayment.Value)

                ' This assignment replaces the one just above and rounds patient payable to
                ' decimalCount places.
                txtpatpayable.Value = Round(totCopayment + totNonInsuredAmount, Convert.ToInt32(decimalCount))
                txtcopayment.Value = Round(totCopayment, Convert.ToInt32(decimalCount))

                If hidMhcGst.Value = "V" Or hidMhcGst.Value = "Y" Then
                    txtsalestax.Value = Round(Total, Convert.ToInt32(decimalCount))
                Else
                    txtsalestax.Value = Round(TotTax, Convert.ToInt32(decimalCount))
                End If

                txtcess.Value = Round(totalCess, Convert.ToInt32(decimalCount))
                ' The final amount is recomputed here from the rounded tax and cess, without
                ' rounding the result again.
                txtfinalamt.Value = totInsuredAmount + Convert.ToDouble(txtsalestax.Value) + Convert.ToDouble(txtcess.Value)
                If hidMhcGst.Value = "V" Or hidMhcGst.Value = "Y" Then
                    ' Credit is the net amount plus tax and cess, minus copayment, non-insured
                    ' amount and adjustment. For example, 1000 + 50 + 10 - 100 - 200 - 0 gives
                    ' 760. In the MHC GST modes the tax and cess are then taken off again, leaving
                    ' 700.
                    credit = Round(res - CDbl(txtcopayment.Value) - totNonInsuredAmount - totAdjust, Convert.ToInt32(decimalCount))
                    txtcredit.Value = credit - (TotTax + totalCess)
                Else
                    txtcredit.Value = Round(res - CDbl(txtcopayment.Value) - totNonInsuredAmount - totAdjust, Convert.ToInt32(decimalCount))
                End If

                If hidMhcGst.Value = "V" Or hidMhcGst.Value = "Y" Then
                    CusPayTax.Value = TotalCusPayTax
                    PatPayTax.Value = totalPatPayAmount
                    txtCessCh.Value = totCessCh
                    txtCessCr.Value = totCessCr
                    ' The customer share is the credit plus the customer tax, minus the
                    ' batch-based tax total. The patient share adds copayment, the non-insured
                    ' amount, patient tax and patient cess.
                    totCusPayAmount.Value = credit + TotalCusPayTax - TotTax
                    totPatPayAmount.Value = Round(totCopayment + totNonInsuredAmount + totalPatPayAmount + totCessCh, Convert.ToInt32(decimalCount))
                End If


            Else

                ' Without insurance there is no copayment or credit, and the whole net amount is
                ' shown as non-insured and payable by the patient.
                txtcopayment.Value = "0"
                txtcredit.Value = "0"
                txtnoninsured.Value = totInsuredAmount
                txtpatpayable.Value = Convert.ToDouble(txtnoninsured.Value) + Convert.ToDouble(txtcopayment.Value)
                If hidMhcGst.Value = "V" Or hidMhcGst.Value = "Y" Then
                    PatPayTax.Value = totalPatPayAmount
                    txtCessCh.Value = totCessCh
                    totPatPayAmount.Value = Convert.ToDouble(txtnoninsured.Value) + Convert.ToDouble(txtcopayment.Value) + totalPatPayAmount + totCessCh
                End If
            End If
            ' Any discount above zero enables the discount authority and category boxes, and makes
            ' each one mandatory when its flag is "Y". With no discount, both boxes are disabled
            ' and lose the Mandatory class.
            If Val(txtdiscount.Value) > 0 Then
                _genFun.RunScript(Me, "$('#txtDisAuthority').removeAttr('disabled', 'disabled');", True)
                _genFun.RunScript(Me, "$('#txtDisCateg').removeAttr('disabled', 'disabled');", True)
                If hdnAuthorMand.Value = "Y" Then _genFun.RunScript(Me, "$('#txtDisAuthority').addClass('Mandatory');", True)
                If hdnCategMand.Value = "Y" Then _genFun.RunScript(Me, "$('#txtDisCateg').addClass('Mandatory');", True)
            Else
                _genFun.RunScript(Me, "$('#txtDisAuthority').attr('disabled', 'disabled');", True)
                _genFun.RunScript(Me, "$('#txtDisCateg').attr('disabled', 'disabled');", True)
                _genFun.RunScript(Me, "$('#txtDisAuthority').removeClass('Mandatory');", True)
                _genFun.RunScript(Me, "$('#txtDisCateg').removeClass('Mandatory');", True)
            End If
            ' This is queued last so the client script reformats the decimals after all the total
            ' fields have been written.
            _genFun.RunScript(Me, "SetDecimal();", False)

        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Saving goes ahead only when CheckDischarge returns an empty string. Any other value means
    ''' the admission is discharged: an error is shown and nothing is saved.
    ''' </summary>
    Protected Sub btDeleteBillDetl_ServerClick(sender As Object, e As EventArgs) Handles btDeleteBillDetl.ServerClick
        Dim ipdis As IPDischargeBLL
        ipdis = New IPDischargeBLL
        Dim dischargeval As String
        dischargeval = ipdis.CheckDischarge(hidIpNo.Value)
        If dischargeval <> "" Then
            _genFun.RunScript(Me, "ShowError('Error','Patient Already Discharged');", True)
            Exit Sub
        Else
            SaveIssuetoPatient()
        End If
    End Sub

    Protected Sub LoadPatient_Click(sender As Object, e As EventArgs) Handles LoadPatient.Click
        FillPatientInfo()
    End Sub

    ''' <summary>
    ''' The button caption is the only state this toggle keeps. "View Previous" shows the list of
    ''' earlier issues and hides the entry grids, and "Back" reverses that.
    ''' </summary>
    Protected Sub BtnView_Click(sender As Object, e As EventArgs) Handles BtnView.Click
        If BtnView.Text = "View Previous" Then
            RptMasterData.Visible = True
            FillMasterRepeater()
            RptMedicine.Visible = False
            RptBatchDet.Visible = False
            BtnView.Text = "Back"
            hidData.Visible = False
            ' Users without cancel rights ("N") have the delete icons hidden on the client.
            If hdnCancelRight.Value = "N" Then
                _genFun.RunScript(Me, " $('.DelImage').css('display', 'none');", True)
            End If
        ElseIf BtnView.Text = "Back" Then
            hidData.Visible = True

            RptMasterData.Visible = False
            RptMedicine.Visible = True
            RptBatchDet.Visible = True
            BtnView.Text = "View Previous"
            ' On returning from a viewed earlier entry (mode "E"), the items are disabled on the
            ' client before the mode is cleared.
            If hidRemovedMode.Value = "E" Then
                _genFun.RunScript(Me, "DisableItems();", False)
                If hdnCancelRight.Value = "N" Then
                    _genFun.RunScript(Me, " $('.DelImage').css('display', 'none');", True)
                End If
            End If
            hidRemovedMode.Value = ""
        End If

    End Sub

    ''' <summary>
    ''' Handles the delete and view commands raised from a row of the earlier-issues list.
    ''' </summary>
    Protected Sub RptMasterData_ItemCommand(source As Object, e As RepeaterCommandEventArgs) Handles RptMasterData.ItemCommand
        Dim dt As New DataTable
        Dim ipcon As New IPConsultBLL
        Dim genFun As New GenFunction()
        Select Case e.CommandName
            Case "DeleteEntry"

                ' The delete runs only when the command argument matches the row's own HidItSlno.
                ' A mismatch does nothing.
                If e.CommandArgument = CType(e.Item.FindControl("HidItSlno"), HtmlControls.HtmlInputHidden).Value Then
                    If CType(e.Item.FindControl("hidBillRefund"), HtmlControls.HtmlInputHidden).Value = "Y" Then
                        genFun.RunScript(Me, "ShowError('Error','Bill cannot be deleted , Bill is refunded');", True)
                        Exit Sub
                    Else
                        Dim dtTemp As DateTime

                        Dim bmd_date As String = CType(e.Item.FindControl("lblBMD_DATE"), Label).Text
                        ' The entry date is parsed with the 12-hour pattern so it can be compared
                        ' with the verification date below.
                        genFun.ConvertToDate(bmd_date, dtTemp, "dd/MM/yyyy hh:mm:ss tt")

                        ' When the page is opened from the "MM" menu, the IP number comes from a
                        ' hidden field. Otherwise it comes from the IPNo query string, which must
                        ' then be present. The code reads the first returned row, so at least one
                        ' admission row is expected.
                        If Request("MenuFrom") = "MM" Then
                            dt = ipcon.Get_IPAdmissDetails(hdnouIpno.Value)
                        Else
                            dt = ipcon.Get_IPAdmissDetails(Request("IPNo").ToString())
                        End If

                        Dim nsdto As NurseStationDto
                        Dim ns As NurseStationBLL

                        ns = New NurseStationBLL
                        nsdto = ns.GetNurseParam(Session("OutletCode").ToString().Trim())
                        ' When the outlet blocks bills after verification, entries dated on or
                        ' before IPD_VERIFIEDUPTO cannot be deleted. A null verification date
                        ' allows the delete.
                        If (nsdto.BlockBillAfterverify) Then
                            If Not IsDBNull(dt.Rows(0).Item("IPD_VERIFIEDUPTO")) Then
                                Dim verifiedDate As Date = dt.Rows(0).Item("IPD_VERIFIEDUPTO")

                                If dtTemp <= verifiedDate Then
                                    ShowMessage("Cannot delete the entry. Bill verification done upto " + verifiedDate.ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture) + "", True)
                                    Exit Sub
                                End If
                            End If
                        End If

                        ' The delete here only marks and hides the row and sets mode "R". The
                        ' request and issue numbers are kept, and saving is enabled so the removal
                        ' is applied on save.
                        CType(e.Item.FindControl("hiditemremoved"), HtmlControls.HtmlInputHidden).Value = 1
                        e.Item.Visible = False
                        hidRemovedMode.Value = "R"

                        hidprevReqNo.Value = e.CommandSource.Attributes("data-req").ToString()
                        hidPrevBmNo.Value = e.CommandSource.Attributes("data-imno").ToString()
                        btSave.Enabled = True
                    End If
                End If
            ' Viewing copies the entry's header fields into a dictionary for FillData, switches
            ' back to the entry grids, and sets mode "E" so GetAmount adds the stored row taxes.
            Case "ViewEntry"
                Dim hid_prev_req As String
                Dim hid_prev_imno As String
                hid_prev_req = e.CommandSource.Attributes("data-req").ToString()
                hid_prev_imno = e.CommandSource.Attributes("data-imno").ToString()
                hidprevReqNo.Value = e.CommandSource.Attributes("data-req").ToString()
                hidPrevBmNo.Value = e.CommandSource.Attributes("data-imno").ToString()
                Dim previousIssue As New Dictionary(Of String, String)
                previousIssue.Add("IssuedPer", CType(e.Item.FindControl("hidissuedPer"), HtmlControls.HtmlInputHidden).Value)
                previousIssue.Add("SurType", CType(e.Item.FindControl("hidSurType"), HtmlControls.HtmlInputHidden).Value)
                previousIssue.Add("SurCode", CType(e.Item.FindControl("hidSurCode"), HtmlControls.HtmlInputHidden).Value)
                previousIssue.Add("SurName", CType(e.Item.FindControl("hidSurName"), HtmlControls.HtmlInputHidden).Value)
                previousIssue.Add("DisAuthCode", CType(e.Item.FindControl("hidDisAuthCode"), HtmlControls.HtmlInputHidden).Value)
                previousIssue.Add("DisAuthName", CType(e.Item.FindControl("hidDisAuthName"), HtmlControls.HtmlInputHidden).Value)
                previousIssue.Add("DisCategCode", CType(e.Item.FindControl("hidDisCategCode"), HtmlControls.HtmlInputHidden).Value)
                previousIssue.Add("DisCategory", CType(e.Item.FindControl("hidDisCategory"), HtmlControls.HtmlInputHidden).Value)
                previousIssue.Add("EntryDate", CType(e.Item.FindControl("lblBMD_DATE"), Label).Text)
                previousIssue.Add("DocCode", CType(e.Item.FindControl("hidsdoccode"), HtmlControls.HtmlInputHidden).Value)
                previousIssue.Add("DocName", CType(e.Item.FindControl("hidsdocname"), HtmlControls.HtmlInputHidden).Value)
                previousIssue.Add("ou_code", CType(e.Item.FindControl("hidOuCode"), HtmlControls.HtmlInputHidden).Value)
                RptBatchDet.Visible = True
                RptMedicine.Visible = True

                BtnView.Text = "View Previous"
                RptMasterData.Visible = False
                hidRemovedMode.Value = "E"
                hidData.Visible = True
                FillData(hid_prev_req, hid_prev_imno, previousIssue)
        End Select
    End Sub

End Class
