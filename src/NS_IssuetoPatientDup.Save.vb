Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Core.Constants
Imports System.Data

Partial Public Class NS_IssuetoPatientDup
    Inherits System.Web.UI.Page

#Region "Methods"

    ''' <summary>
    ''' Builds and saves an inpatient issue bill from the page's repeaters, or deletes or trims an
    ''' earlier bill, depending on hidRemovedMode. The function never assigns its own name or
    ''' returns ISSSaveReturn, so only the Catch path returns "False" and every other path,
    ''' including the early exits, yields Nothing.
    ''' </summary>
    Private Function SaveIssuetoPatient() As String

        ' Holds the business layer's save result, or a discount-limit message set before any save.
        ' Only the message display below reads it; it is not returned.
        Dim ISSSaveReturn As String = ""
        Try
            ' An empty mode saves a new bill, "R" deletes a previous bill and "E" removes flagged
            ' items from one. Any other value falls through and does nothing.
            If hidRemovedMode.Value = "" Then

                If ValidatePage() Then

                    ' The credit-limit check runs only on the first attempt. After the user
                    ' confirms a "Q" result, the postback arrives with hdnActionState set to
                    ' "ContinueSave" and goes straight to building the bill.
                    If Not hdnActionState.Value = "ContinueSave" Then
                        Dim CreditLimitResult As String = "", icount As Integer, CreditLimitFields As String()

                        Dim ObjService As New ServiceEntryBLL

                        CreditLimitResult = ""

                        Dim HIDINSLIMIT As Double = 0
                        Dim InsuranceLimit As Double = 0
                        Dim CreditLimit As Double = 0
                        Dim BillAmount As Double = 0
                        Dim InsOsAmount As Double = 0

                        ' The result is a comma-separated list. Field 0 is a flag and field 3 is
                        ' the text shown to the user, so a "Y" or "Q" result must have at least
                        ' four fields. Any other flag lets the save continue.
                        CreditLimitResult = ObjService.CreditLimit("I", Request.QueryString("IpNo"), hidins_slno.Value, Session("HoCode").ToString.Trim, txtfinalamt.Value, 0)


                        If Not IsNothing(CreditLimitResult) And CreditLimitResult.Length > 0 Then
                            CreditLimitFields = CreditLimitResult.Split(","c)
                            If CreditLimitFields.Length > 0 Then

                                ' "Y" blocks the save with a warning. "Q" records the continue
                                ' state and opens a confirmation box, leaving the save to the next
                                ' postback.
                                If CreditLimitFields(0) = "Y" Then
                                    _genFun.RunScript(Me, "ShowError('Warning','" & CreditLimitFields(3) & "');", True)

                                    Exit Function
                                ElseIf CreditLimitFields(0) = "Q" Then

                                    hdnActionState.Value = "ContinueSave"
                                    _genFun.RunScript(Me, "UserMsgBox('" & CreditLimitFields(3) & "','Save Confirmation')", False)

                                    Exit Function
                                End If
                            End If
                        End If
                    End If

                    Dim issPatientDto As New IPIssuetoPatientsDto
                    Dim lisPatientDto As New List(Of IPIssuetoPatientsDto)
                    Dim disper As Double
                    Dim total_cgst As Double
                    Dim total_sgst As Double
                    Dim total_disc As Double
                    Dim GrossAmount As Double
                    Dim NetAmount As Double
                    Dim DiscAmount As Double
                    Dim GrantTotalDis As Double = 0
                    Dim totDis As Double = 0
                    Dim totalAct_Split1Cgst As Double = 0
                    Dim totalAct_Split1Sgst As Double = 0
                    Dim totalAct_Split2Cgst As Double = 0
                    Dim totalAct_Split2Sgst As Double = 0


                    Dim count As Integer = 0

                    Dim issboundRep As Repeater

                    Dim i As Integer


                    ' The header DTO is filled first. Its gross, net and discount amounts from the
                    ' text boxes are replaced further down by sums over the detail lines.
                    issPatientDto.BD_CODE = hidPatBedCode.Value
                    issPatientDto.BM_NO = Div_Issue_Number.InnerText
                    issPatientDto.BMC_IPOP = "IP"
                    issPatientDto.BMC_ISSUEDPERSON = txtIssuedBy.Value
                    ' When the page is opened from the "MM" menu, the patient number is typed into
                    ' the form. Otherwise it comes from the Pt_No request value.
                    If Request("MenuFrom") = "MM" Then
                        issPatientDto.PT_NO = txtPatNo.Value
                    Else
                        issPatientDto.PT_NO = Request("Pt_No").ToString()
                    End If
                    issPatientDto.BMC_SURGERY = hidTypeCode.Value
                    issPatientDto.DO_CODE = HidDocCode.Value
                    issPatientDto.IP_NO = hidIpNo.Value
                    issPatientDto.SA_CODE = hidSaCode.Value
                    issPatientDto.HOC_PTNAME = hidpatName.Value
                    issPatientDto.CU_CODE = hidCuCode.Value
                    issPatientDto.SC_CODE = hidScCode.Value
                    issPatientDto.OU_CODE = Session("OutletCode").ToString()
                    issPatientDto.BMN_GRAMT = txtgrosssales.Value
                    issPatientDto.BMN_NETAMT = Val(txtnetsales.Value)
                    issPatientDto.UserCode = Session("UserCode").ToString()
                    issPatientDto.BMN_DISAMT = Val(txtdiscount.Value)
                    issPatientDto.BMC_PATIENT = "N"
                    issPatientDto.RPN_PTPAYABLE = Val(txtpatpayable.Value)

                    ' The final patient payable depends on the mode. Under GST mode "V" or "Y" it
                    ' is the precomputed total. With insurance checked or a sponsor code present
                    ' it is the payable alone. Otherwise tax and cess are added: payable 100,
                    ' sales tax 5 and cess 1 give 106.
                    If hidMhcGst.Value = "V" Or hidMhcGst.Value = "Y" Then
                        issPatientDto.RPN_FINALPTPAYABLE = totPatPayAmount.Value
                    ElseIf ChkInsurance.Checked = True Or Not hidScCode.Value = "" Then
                        issPatientDto.RPN_FINALPTPAYABLE = CDbl(txtpatpayable.Value)
                    Else
                        issPatientDto.RPN_FINALPTPAYABLE = CDbl(txtpatpayable.Value) + CDbl(txtsalestax.Value) + CDbl(txtcess.Value)
                    End If


                    ' The issue date text is parsed with a 12-hour time pattern into BMD_DATE.
                    ' Each detail line below parses the same text again for its own date.
                    _genFun.ConvertToDate(txtissueDate.Value, issPatientDto.BMD_DATE, "dd/MM/yyyy hh:mm:ss tt")
                    issPatientDto.BMC_CACR = "I"
                    issPatientDto.SR_CODE = hidSurCode.Value
                    issPatientDto.BMC_CANCEL = "N"
                    issPatientDto.BMC_CLOSE = String.Empty
                    ' The header starts with zero cash, cheque, card, collected, balance and
                    ' adjustment amounts. Only the credit and co-payment totals come from the
                    ' form.
                    issPatientDto.BMN_OUTSTAND = 0
                    issPatientDto.BMN_CREDIT = Val(txtcredit.Value)
                    issPatientDto.BMN_CASH = 0
                    issPatientDto.RPN_TOTCOPAYMENT = Val(txtcopayment.Value)
                    issPatientDto.BMN_COLLECTED = 0
                    issPatientDto.BMN_BALANCE = 0
                    issPatientDto.BMN_ADJRECV = 0
                    issPatientDto.BMN_ADJPAID = 0
                    issPatientDto.MRC_SLNO = String.Empty
                    issPatientDto.BMD_CANDATE = Nothing
                    issPatientDto.DMC_SLNO = String.Empty
                    issPatientDto.BMN_SALETAXCH = Val(PatPayTax.Value)
                    issPatientDto.BMN_CESSCH = Val(txtCessCh.Value)
                    issPatientDto.BMN_SALETAXCR = Val(CusPayTax.Value)
                    issPatientDto.BMN_CESSCR = Val(txtCessCr.Value)
                    issPatientDto.PC_CNTRCODE = hidPC_CNTRCODE.Value
                    ' The discount authority and category codes are attached only when the form
                    ' shows a positive discount. With no discount they stay unset.
                    If Val(txtdiscount.Value) > 0 Then
                        issPatientDto.DA_CODE = hidDisAuth.Value
                        issPatientDto.DC_CODE = hdnDisCategCode.Value
                    End If

                    issPatientDto.BMN_CHEQUE = 0
                    issPatientDto.BMN_CARD = 0
                    issPatientDto.BMC_FINYEAR = 0
                    issPatientDto.INS_SLNO = hidins_slno.Value
                    issPatientDto.BMC_SLNO = ""
                    issPatientDto.BMC_PINHOUSE = hidInhouse.Value
                    issPatientDto.BMC_PTCODE = hidPtCode.Value
                    issPatientDto.PTC_SEX = hidPtcSex.Value.Trim()
                    ' Environment.UserName is the account the web server process runs under, not
                    ' the person using the browser.
                    issPatientDto.BMC_MCHINE = _genFun.GetClientIPAddress
                    issPatientDto.BMC_OSUSER = Environment.UserName
                    issPatientDto.BMC_MODULE = Request("Cmodule")
                    ' Each single quote in the address is doubled, so O'Neil becomes O''Neil
                    ' before it is stored.
                    issPatientDto.BMC_LOADD1 = hidAddress1.Value.Replace("'", "''")
                    issPatientDto.BMC_LOADD2 = hidAddress2.Value.Replace("'", "''")
                    issPatientDto.MultiHospitalCode = Session("HoCode").ToString.Trim
                    ' Discount percent is discount × 100 / gross, so 50 off a 1000 gross gives 5.
                    ' A zero or empty gross gives 0 instead of dividing by zero.
                    If Val(txtgrosssales.Value) > 0 Then
                        disper = (Val(txtdiscount.Value) * 100) / Val(txtgrosssales.Value)
                    Else
                        disper = 0
                    End If
                    disper = Math.Round(disper, Convert.ToInt32(decimalCount))
                    issPatientDto.BMN_DISPER = disper

                    ' The accumulators are reset only after the header discount percent has been
                    ' stored. Clearing disper here therefore does not affect the saved value.
                    total_cgst = 0
                    total_sgst = 0
                    total_disc = 0
                    GrossAmount = 0
                    NetAmount = 0
                    DiscAmount = 0
                    disper = 0
                    GrantTotalDis = 0

                    ' Each visible medicine row can hold several batch allocations in its inner
                    ' RptAllData repeater. Rows whose hdnRemoved is 1 are skipped. Every batch
                    ' item of the other rows becomes one detail DTO.
                    For i = 0 To RptMedicine.Items.Count - 1

                        If CType(RptMedicine.Items(i).FindControl("hdnRemoved"), HtmlInputHidden).Value <> 1 Then
                            ' These row-level values (discount, scheme, co-pay percent, tax code
                            ' and rate, breakable data) are read once per medicine row. Every
                            ' batch line of that row shares them.
                            Dim hidDisc As String = DirectCast(RptMedicine.Items(i).FindControl("hidDisc"), HtmlInputHidden).Value
                            Dim hidDiscper As String = DirectCast(RptMedicine.Items(i).FindControl("hidDiscper"), HtmlInputHidden).Value
                            Dim hidBreakable As String = DirectCast(RptMedicine.Items(i).FindControl("hidBreakable"), HtmlInputHidden).Value
                            Dim hidBreakableQty As String = DirectCast(RptMedicine.Items(i).FindControl("hidBreakableQty"), HtmlInputHidden).Value
                            Dim hidCoper As String = DirectCast(RptMedicine.Items(i).FindControl("hidCoper"), HtmlInputHidden).Value
                            Dim hidCopayamt As String = DirectCast(RptMedicine.Items(i).FindControl("hidCopayamt"), HtmlInputHidden).Value


                            Dim hidSchem As String = DirectCast(RptMedicine.Items(i).FindControl("hidScheme"), HtmlInputHidden).Value

                            Dim Taxcode As String = DirectCast(RptMedicine.Items(i).FindControl("hidTaxCode"), HtmlInputHidden).Value
                            Dim Taxper As String = DirectCast(RptMedicine.Items(i).FindControl("hidTaxPer"), HtmlInputHidden).Value
                            Dim cessper As String = DirectCast(RptMedicine.Items(i).FindControl("hidCessper"), HtmlInputHidden).Value
                            Dim PatPayabStaxCh As String = DirectCast(RptMedicine.Items(i).FindControl("hidPatPayTax"), HtmlInputHidden).Value
                            Dim CusPayabStaxCr As String = DirectCast(RptMedicine.Items(i).FindControl("hidCusPayTax"), HtmlInputHidden).Value
                            Dim PatPayCessCh As String = DirectCast(RptMedicine.Items(i).FindControl("hidCessCh"), HtmlInputHidden).Value
                            Dim CusPayCessCr As String = DirectCast(RptMedicine.Items(i).FindControl("hidCessCr"), HtmlInputHidden).Value
                            Dim gstYes As String = hidMhcGst.Value

                            issboundRep = DirectCast(RptMedicine.Items(i).FindControl("RptAllData"), Repeater)
                            For count = 0 To issboundRep.Items.Count - 1

                                Dim issdtoIP As New IPIssuetoPatientsDto

                                issdtoIP.ITC_BATCHNO = DirectCast(issboundRep.Items(count).FindControl("hidABatchNo"), HtmlInputHidden).Value
                                issdtoIP.BDN_QTY = DirectCast(issboundRep.Items(count).FindControl("hidAQty"), HtmlInputHidden).Value
                                ' An empty loose quantity is stored as "0" rather than an empty
                                ' string.
                                issdtoIP.BDN_LOOSE = IIf(DirectCast(issboundRep.Items(count).FindControl("hidALoose"), HtmlInputHidden).Value = "", "0", DirectCast(issboundRep.Items(count).FindControl("hidALoose"), HtmlInputHidden).Value)
                                issdtoIP.ITN_MRP = DirectCast(issboundRep.Items(count).FindControl("hidAMrp"), HtmlInputHidden).Value
                                issdtoIP.OU_CODE = Session("OutletCode").ToString
                                issdtoIP.BM_NO = Div_Issue_Number.InnerText
                                issdtoIP.IT_CODE = DirectCast(issboundRep.Items(count).FindControl("hidAMedCode"), HtmlInputHidden).Value
                                issdtoIP.PC_CNTRCODE = hidPC_CNTRCODE.Value
                                _genFun.ConvertToDate(DirectCast(issboundRep.Items(count).FindControl("hidAExpDate"), HtmlInputHidden).Value, issdtoIP.ITD_EXPDATE, "dd/MM/yyyy")
                                _genFun.ConvertToDate(txtissueDate.Value, issdtoIP.BMD_DATE, "dd/MM/yyyy hh:mm:ss tt")
                                issdtoIP.BMC_CACR = "I"
                                _genFun.ConvertToDate(DirectCast(issboundRep.Items(count).FindControl("hidADocDt"), HtmlInputHidden).Value, issdtoIP.ITD_DOCDT, "dd/MM/yyyy")
                                issdtoIP.ITC_DOCTYPE = DirectCast(issboundRep.Items(count).FindControl("hidADocType"), HtmlInputHidden).Value
                                issdtoIP.ITN_PRATE = Val(CType(issboundRep.Items(count).FindControl("hidAprate"), HtmlInputHidden).Value)
                                issdtoIP.ITN_STRIP = DirectCast(issboundRep.Items(count).FindControl("hidAStrip"), HtmlInputHidden).Value
                                issdtoIP.BDC_CANCEL = "N"
                                issdtoIP.ITC_SLNO = DirectCast(issboundRep.Items(count).FindControl("hidAItcSlno"), HtmlInputHidden).Value
                                issdtoIP.SU_CODE = DirectCast(issboundRep.Items(count).FindControl("hidASUCode"), HtmlInputHidden).Value
                                issdtoIP.ITN_PACK = DirectCast(issboundRep.Items(count).FindControl("hidAItnPack"), HtmlInputHidden).Value

                                ' Under GST mode "V" or "Y", tax comes from the medicine row. If
                                ' hfGSTTIpPatient is "N", the nil tax code is used and all rates
                                ' and tax amounts are zeroed. Without GST mode, each batch line
                                ' keeps its own tax code, rate and cess percent.
                                If gstYes = "V" Or gstYes = "Y" Then

                                    If hfGSTTIpPatient.Value = "N" Then
                                        issdtoIP.TX_CODE = hdnmhcNillTaxCode.Value
                                        issdtoIP.TXN_SALPER = 0
                                        issdtoIP.BDN_SALETAXCH = 0
                                        issdtoIP.BDN_SALETAXCR = 0
                                        issdtoIP.Cessper = 0
                                    Else
                                        issdtoIP.TX_CODE = Taxcode
                                        issdtoIP.TXN_SALPER = Val(Taxper)
                                        issdtoIP.BDN_SALETAXCH = Val(PatPayabStaxCh)
                                        issdtoIP.BDN_SALETAXCR = Val(CusPayabStaxCr)
                                        issdtoIP.Cessper = Val(cessper)
                                    End If

                                Else
                                    issdtoIP.TX_CODE = DirectCast(issboundRep.Items(count).FindControl("hidATxCode"), HtmlInputHidden).Value
                                    issdtoIP.TXN_SALPER = DirectCast(issboundRep.Items(count).FindControl("hidATxSlaper"), HtmlInputHidden).Value
                                    issdtoIP.Cessper = Val(DirectCast(issboundRep.Items(count).FindControl("hidACessper"), HtmlInputHidden).Value)
                                End If
                                issdtoIP.ACTTX_CODE = DirectCast(issboundRep.Items(count).FindControl("hidAActTxCode"), HtmlInputHidden).Value
                                issdtoIP.ITC_DOCNO = DirectCast(issboundRep.Items(count).FindControl("hidADocNo"), HtmlInputHidden).Value
                                issdtoIP.MCC_STOCKABLE = DirectCast(issboundRep.Items(count).FindControl("hidAStockable"), HtmlInputHidden).Value
                                issdtoIP.MCC_BATCHRQD = DirectCast(issboundRep.Items(count).FindControl("hidABatchRod"), HtmlInputHidden).Value
                                issdtoIP.BMC_GST = gstExist
                                issdtoIP.BMC_TaxNet = gstNetTax

                                ' Discount and amount are each rounded to decimalCount places
                                ' before subtracting. With 2 places, amount 200.456 and discount
                                ' 10.004 give a total of 200.46, a discount of 10.00 and a line
                                ' amount of 190.46.
                                issdtoIP.BMN_DISAMT = Math.Round(Val(DirectCast(issboundRep.Items(count).FindControl("hidADisc"), HtmlInputHidden).Value), Convert.ToInt32(decimalCount))
                                issdtoIP.BDN_TOTAMOUNT = Math.Round(CDbl(DirectCast(issboundRep.Items(count).FindControl("hidAAmount"), HtmlInputHidden).Value), Convert.ToInt32(decimalCount))
                                issdtoIP.BDN_AMOUNT = Math.Round(CDbl(DirectCast(issboundRep.Items(count).FindControl("hidAAmount"), HtmlInputHidden).Value), Convert.ToInt32(decimalCount)) - (issdtoIP.BMN_DISAMT)

                                issdtoIP.ITC_PURTYPE = DirectCast(issboundRep.Items(count).FindControl("hidAPurType"), HtmlInputHidden).Value
                                issdtoIP.ITC_MRPTYPE = DirectCast(issboundRep.Items(count).FindControl("hidAMrpType"), HtmlInputHidden).Value
                                issdtoIP.BDN_RETQTY = 0
                                issdtoIP.BDN_RETLOS = 0
                                issdtoIP.ITN_ACTMRP = DirectCast(issboundRep.Items(count).FindControl("hidAActmrp"), HtmlInputHidden).Value
                                ' Serial numbers restart at 1 for every medicine row, because
                                ' count is the index within that row's batch repeater.
                                issdtoIP.BDN_SLNO = (count + 1).ToString()


                                issdtoIP.ITN_ORIGINALMRP = Val(DirectCast(issboundRep.Items(count).FindControl("hidOriginalMrp"), HtmlInputHidden).Value)
                                issdtoIP.BMN_DISPER = Val(DirectCast(issboundRep.Items(count).FindControl("hidADiscper"), HtmlInputHidden).Value)
                                issdtoIP.RPN_COPAYMENT = Val(DirectCast(issboundRep.Items(count).FindControl("hidACopayment"), HtmlInputHidden).Value)
                                issdtoIP.RPN_COPAYMENTPER = Math.Round(Val(DirectCast(issboundRep.Items(count).FindControl("hidACoper"), HtmlInputHidden).Value), Convert.ToInt32(decimalCount))
                                issdtoIP.RPC_SCHEME = hidSchem
                                issdtoIP.PDN_BARCODE = ""
                                issdtoIP.PBC_ITC_BREAKABLE = hidBreakable
                                issdtoIP.PBN_ITN_BREAKQTY = Val(hidBreakableQty)

                                Dim tempSaleTax As Double = 0
                                Dim tempcessper As Double = 0

                                ' With net-tax "Y", tax and cess are charged on the discounted
                                ' amount. Otherwise the discount is added back and they are
                                ' charged on the gross. For net 190, discount 10 and 12%, that is
                                ' 22.80 versus 24.00. Cess is computed only when the tax comes out
                                ' positive.
                                If issdtoIP.BMC_TaxNet = "Y" Then
                                    tempSaleTax = Convert.ToDouble(issdtoIP.BDN_AMOUNT) * Convert.ToDouble(issdtoIP.TXN_SALPER) / 100

                                    If tempSaleTax > 0 Then
                                        tempcessper = Convert.ToDouble(issdtoIP.BDN_AMOUNT) * Convert.ToDouble(issdtoIP.Cessper) / 100
                                    End If
                                Else
                                    tempSaleTax = (Convert.ToDouble(issdtoIP.BDN_AMOUNT) + issdtoIP.BMN_DISAMT) * Convert.ToDouble(issdtoIP.TXN_SALPER) / 100

                                    If tempSaleTax > 0 Then
                                        tempcessper = (Convert.ToDouble(issdtoIP.BDN_AMOUNT) + issdtoIP.BMN_DISAMT) * Convert.ToDouble(issdtoIP.Cessper) / 100
                                    End If
                                End If


                                ' In GST mode "Y", tax is first truncated to decimalCount places.
                                ' Then, if the scaled value is odd, one unit in the last place is
                                ' added. With 2 places, 12.357 truncates to 12.35; 1235 is odd, so
                                ' 12.36 is stored, while 12.345 truncates to 12.34 and stays.
                                ' Other modes round normally.
                                If hidMhcGst.Value = "Y" Then
                                    tempSaleTax = Math.Truncate(tempSaleTax * (10 ^ Convert.ToDouble(decimalCount))) / (10 ^ Convert.ToDouble(decimalCount))

                                    If (tempSaleTax * (10 ^ Convert.ToDouble(decimalCount))) Mod 2 <> 0 Then tempSaleTax += 1 / (10 ^ Convert.ToDouble(decimalCount))


                                    issdtoIP.BMN_SALETAX = tempSaleTax
                                Else : issdtoIP.BMN_SALETAX = Math.Round(tempSaleTax, Convert.ToInt32(decimalCount))
                                End If

                                ' Cess is always rounded normally, even in mode "Y" where the
                                ' sales tax uses the truncate-and-adjust rule.
                                issdtoIP.BMN_CESS = Math.Round(tempcessper, Convert.ToInt32(decimalCount))

                                issdtoIP.MultiHospitalCode = Session("HoCode").ToString()

                                ' The DTO is added to the list before its GST split fields are
                                ' filled below. Those fields are set on the same object
                                ' afterwards.
                                lisPatientDto.Add(issdtoIP)

                                ' Line discounts count toward the patient-wise limit only for a
                                ' non-insurance bill (no insurance serial) that has a credit-limit
                                ' patient number.
                                If hidins_slno.Value = "" Then
                                    If HidCrLmtPntNo.Value <> "" Then
                                        totDis = totDis + issdtoIP.BMN_DISAMT
                                    End If
                                End If

                                ' For GST lines, the item's CGST and SGST shares are read from the
                                ' database, and a null share counts as 0. The lookup must return
                                ' at least one row; an empty table makes Rows(0) throw, and the
                                ' Catch below reports it.
                                If issdtoIP.BMC_GST = "Y" Then
                                    Dim dtItem As New DataTable
                                    Dim igstPer As Object
                                    Dim isgstPer As Object
                                    Dim totSaleTx As Double
                                    dtItem = _issuetoPatBll.GetGstItemDetails(issdtoIP.IT_CODE)

                                    igstPer = IIf(IsDBNull(dtItem.Rows(0).Item("ITN_CGSTPER")), 0, dtItem.Rows(0).Item("ITN_CGSTPER"))
                                    isgstPer = IIf(IsDBNull(dtItem.Rows(0).Item("ITN_SGSTPER")), 0, dtItem.Rows(0).Item("ITN_SGSTPER"))
                                    ' CGST is the tax times the CGST share, and SGST is the
                                    ' remainder, so the two always add up to the line tax. With
                                    ' tax 12.35 and a 50 share, CGST formats to 6.18 and SGST to
                                    ' 6.17. If either share is zero, both amounts and rates are
                                    ' zeroed.
                                    If (igstPer <> 0 And isgstPer <> 0) Then
                                        issdtoIP.BMC_cgstPer = (issdtoIP.TXN_SALPER * igstPer) / 100
                                        issdtoIP.BMC_sgstPer = (issdtoIP.TXN_SALPER * isgstPer) / 100

                                        totSaleTx = Convert.ToDouble(issdtoIP.BMN_SALETAX) * Convert.ToDouble(igstPer) / 100

                                        issdtoIP.BMC_cgst = FormatNumber(totSaleTx, Convert.ToInt32(decimalCount), , , )
                                        issdtoIP.BMC_sgst = FormatNumber(issdtoIP.BMN_SALETAX - issdtoIP.BMC_cgst, Convert.ToInt32(decimalCount), , , )


                                        Dim tempSgst As Decimal = issdtoIP.BMC_sgst
                                        Dim tempCgst As Decimal = issdtoIP.BMC_cgst

                                        Dim splitCh1 As Decimal


                                        Dim splitCr1 As Decimal

                                        Dim splitCh2 As Decimal


                                        Dim splitCr2 As Decimal


                                        ' Split 1 divides the SGST amount and split 2 the CGST
                                        ' amount. "Ch" is the patient part and "Cr" the rest. For
                                        ' an insured or sponsored line under a scheme, the patient
                                        ' part is the co-pay percent: SGST 6.17 at 20% gives Ch
                                        ' 1.23 and Cr 4.94. Otherwise the patient carries all of
                                        ' it.
                                        If ChkInsurance.Checked = True Or Not hidScCode.Value = "" Then
                                            If hidSchem = "Y" Then
                                                splitCh1 = (tempSgst * hidCoper / 100)
                                                splitCh1 = Math.Round(splitCh1, Convert.ToInt32(decimalCount))

                                                splitCr1 = (tempSgst - splitCh1)

                                                splitCh2 = (tempCgst * hidCoper / 100)
                                                splitCh2 = Math.Round(splitCh2, Convert.ToInt32(decimalCount))

                                                splitCr2 = (tempCgst - splitCh2)
                                            Else
                                                splitCh1 = tempSgst
                                                splitCh2 = tempCgst

                                                splitCr1 = 0
                                                splitCr2 = 0
                                            End If

                                        Else
                                            splitCh1 = tempSgst
                                            splitCh2 = tempCgst

                                            splitCr1 = 0
                                            splitCr2 = 0
                                        End If

                                        issdtoIP.BMC_Taxsplit1Ch = splitCh1
                                        issdtoIP.BMC_Taxsplit1Cr = splitCr1
                                        issdtoIP.BMC_Taxsplit2Ch = splitCh2
                                        issdtoIP.BMC_Taxsplit2Cr = splitCr2

                                        ' The first pair of accumulators collects split 1 (the
                                        ' SGST-based split) patient and credit parts, and the
                                        ' second pair collects split 2. The header totals are
                                        ' copied from them without further rounding.
                                        totalAct_Split1Cgst = totalAct_Split1Cgst + issdtoIP.BMC_Taxsplit1Ch
                                        totalAct_Split1Sgst = totalAct_Split1Sgst + issdtoIP.BMC_Taxsplit1Cr

                                        totalAct_Split2Cgst = totalAct_Split2Cgst + issdtoIP.BMC_Taxsplit2Ch
                                        totalAct_Split2Sgst = totalAct_Split2Sgst + issdtoIP.BMC_Taxsplit2Cr

                                        total_cgst = total_cgst + issdtoIP.BMC_cgst
                                        total_sgst = total_sgst + issdtoIP.BMC_sgst

                                    Else
                                        issdtoIP.BMC_cgstPer = 0
                                        issdtoIP.BMC_sgstPer = 0
                                        issdtoIP.BMC_cgst = 0
                                        issdtoIP.BMC_sgst = 0
                                    End If
                                Else
                                    issdtoIP.BMC_cgstPer = 0
                                    issdtoIP.BMC_sgstPer = 0
                                    issdtoIP.BMC_cgst = 0
                                    issdtoIP.BMC_sgst = 0
                                    issdtoIP.BMC_Taxsplit1Ch = 0
                                    issdtoIP.BMC_Taxsplit1Cr = 0
                                    issdtoIP.BMC_Taxsplit2Ch = 0
                                    issdtoIP.BMC_Taxsplit2Cr = 0
                                End If

                            Next
                        End If
                    Next
                    ' The header gross, discount and net are rebuilt from the detail lines, so
                    ' they always match what is saved, whatever the summary text boxes held. Net
                    ' is gross minus discount.
                    GrossAmount = lisPatientDto.Sum(Function(v) v.BDN_TOTAMOUNT)
                    DiscAmount = lisPatientDto.Sum(Function(v) v.BMN_DISAMT)
                    NetAmount = GrossAmount - DiscAmount


                    Dim TotPur As Double = lisPatientDto.Where(Function(v) v.BDN_RETLOS > 0).Sum(Function(v) v.BDN_AMOUNT)

                    issPatientDto.BMN_GRAMT = Math.Round(GrossAmount, Convert.ToInt32(decimalCount))
                    issPatientDto.BMN_NETAMT = Math.Round(NetAmount, Convert.ToInt32(decimalCount))
                    issPatientDto.BMN_DISAMT = Math.Round(DiscAmount, Convert.ToInt32(decimalCount))

                    issPatientDto.BMC_totTaxsplit1Ch = totalAct_Split1Cgst
                    issPatientDto.BMC_totTaxsplit1Cr = totalAct_Split1Sgst

                    issPatientDto.BMC_totTaxsplit2Ch = totalAct_Split2Cgst
                    issPatientDto.BMC_totTaxsplit2Cr = totalAct_Split2Sgst


                    issPatientDto.BMC_sgstTotal = Math.Round(total_sgst, Convert.ToInt32(decimalCount))
                    issPatientDto.BMC_cgstTotal = Math.Round(total_cgst, Convert.ToInt32(decimalCount))

                    ' The patient-wise discount check runs only when there is a credit-limit
                    ' patient number, a non-zero accumulated discount and a visible limit message.
                    ' The check returns "-1" (limit reached), "-2" (limit date passed) or the
                    ' allowed amount. The bill is saved only when that amount equals totDis; for
                    ' example, 50 requested against "30" returns the maximum-limit message.
                    If Not HidCrLmtPntNo.Value = "" AndAlso totDis <> 0 AndAlso Not CreditLimtMsg.InnerHtml = "" Then

                        Dim validPatWisDis As String = New NSPatientSearchBLL().PatientWiseDiscCheck(HidCrLmtPntNo.Value, 0, totDis)

                        If validPatWisDis = "-1" Then
                            ISSSaveReturn = "Discount Limit has Already Reached for the Patient"
                        ElseIf validPatWisDis = "-2" Then
                            ISSSaveReturn = "Discount Limit Date is less than Current Date"
                        ElseIf Not CDbl(validPatWisDis) = totDis Then
                            ISSSaveReturn = "Given discount is not within the limit, Maximum Discount Limit is:" & validPatWisDis & ""
                        ElseIf lisPatientDto.Count > 0 Then
                            ISSSaveReturn = _issuetoPatBll.SaveIssueToPatient(issPatientDto, lisPatientDto, HidCrLmtPntNo.Value, Convert.ToInt32(decimalCount))
                        End If
                    Else
                        If lisPatientDto.Count > 0 Then
                            ISSSaveReturn = _issuetoPatBll.SaveIssueToPatient(issPatientDto, lisPatientDto, "", Convert.ToInt32(decimalCount))
                        End If
                    End If

                    ' Only the exact string "True" counts as success. The form is then cleared and
                    ' the save button re-enabled.
                    If ISSSaveReturn = "True" Then
                        _genFun.RunScript(Me, "ShowError('Info','Data saved successfully. ')")
                        ClearAllElements()
                        btSave.Enabled = True

                        ' After a non-insurance save for a credit-limit patient, the remaining
                        ' discount balance is fetched and shown. The message is hidden when the
                        ' balance is "0". It is also hidden when the balance is empty, because VB
                        ' compares a string with Nothing as if it were "".
                        If hidins_slno.Value = "" Then
                            If HidCrLmtPntNo.Value <> "" Then
                                Dim objPatSearch = New NSPatientSearchBLL()
                                Dim CreditPointAvailable As String = ""
                                CreditLimtMsg.InnerHtml = ""
                                CreditLimtMsg.Visible = False
                                _genFun.RunScript(Me, "$('#CreditLimtMsg').html('');")
                                CreditPointAvailable = objPatSearch.GetAvailableDIscountBalance(HidCrLmtPntNo.Value)
                                If CreditPointAvailable <> Nothing AndAlso CreditPointAvailable <> "0" Then
                                    CreditLimtMsg.Visible = True
                                    CreditLimtMsg.InnerHtml = ""
                                    CreditLimtMsg.InnerHtml = CreditPointAvailable
                                    _genFun.RunScript(Me, "$('#CreditLimtMsg').html('" & CreditPointAvailable & "');")
                                Else
                                    CreditLimtMsg.InnerHtml = ""
                                    _genFun.RunScript(Me, "$('#CreditLimtMsg').html('');")
                                    CreditLimtMsg.Visible = False
                                End If
                            End If
                        End If

                        ' Patient details are reloaded unless the page was opened from the "MM"
                        ' menu, where the patient number is typed in by hand.
                        If Not Request("MenuFrom") = "MM" Then
                            FillPatientInfo()
                        End If
                    Else
                        ' What stopped the save (the discount limit, the save's own failure) is shown in place of the general text.
                        _genFun.RunScript(Me, "ShowError('Info','" & If(ISSSaveReturn = "", "Nothing to save. ", HttpUtility.JavaScriptStringEncode(ISSSaveReturn)) & "')")
                    End If

                End If

            ElseIf hidRemovedMode.Value = "R" Then

                ' Mode "R" deletes the whole earlier bill, identified by the previous request and
                ' bill numbers, together with the reason text. The credit-limit patient number is
                ' passed when present and an empty string otherwise.
                Dim deleteResult As String

                If Not HidCrLmtPntNo.Value = "" Then

                    deleteResult = _issuetoPatBll.DeleteIssueToPatient(hidprevReqNo.Value, hidPrevBmNo.Value, Session("OutletCode").ToString(), Session("UserCode").ToString(), HidCrLmtPntNo.Value, hfreason.Value)
                Else
                    deleteResult = _issuetoPatBll.DeleteIssueToPatient(hidprevReqNo.Value, hidPrevBmNo.Value, Session("OutletCode").ToString(), Session("UserCode").ToString(), "", hfreason.Value)

                End If

                ' "True" refreshes the bill list, clears the form and updates the discount balance
                ' display in the same way as after a save. "Refund" refuses the deletion. Any
                ' other result is shown as the message itself.
                If deleteResult = "True" Then
                    _genFun.RunScript(Me, "ShowError('Info','Data deleted successfully. ')")
                    FillMasterRepeater()
                    ClearAllElements()
                    If hidins_slno.Value = "" Then
                        If HidCrLmtPntNo.Value <> "" Then
                            Dim objPatSearch = New NSPatientSearchBLL()
                            Dim CreditPointAvailable As String = ""
                            CreditLimtMsg.InnerHtml = ""
                            CreditLimtMsg.Visible = False
                            _genFun.RunScript(Me, "$('#CreditLimtMsg').html('');")
                            CreditPointAvailable = objPatSearch.GetAvailableDIscountBalance(HidCrLmtPntNo.Value)
                            If CreditPointAvailable <> Nothing AndAlso CreditPointAvailable <> "0" Then
                                CreditLimtMsg.Visible = True
                                CreditLimtMsg.InnerHtml = ""
                                CreditLimtMsg.InnerHtml = CreditPointAvailable
                                _genFun.RunScript(Me, "$('#CreditLimtMsg').html('" & CreditPointAvailable & "');")
                            Else
                                CreditLimtMsg.InnerHtml = ""
                                _genFun.RunScript(Me, "$('#CreditLimtMsg').html('');")
                                CreditLimtMsg.Visible = False
                            End If
                        End If
                    End If
                ElseIf deleteResult = "Refund" Then
                    _genFun.RunScript(Me, "ShowError('Warning','Bill cannot be deleted , Bill is refunded.');", True)
                Else
                    ShowMessage(deleteResult, True)
                End If

            ElseIf hidRemovedMode.Value = "E" Then

                ' Mode "E" gathers only the rows flagged removed (hdnRemoved = 1). Each row's
                ' identifiers, amounts and quantity go into a DTO, with ListDbState carrying the
                ' flag, for a partial deletion of the earlier bill.
                Dim udtpDto As IPIssuetoPatientsDto
                Dim lislPdto As New List(Of IPIssuetoPatientsDto)

                For i = 0 To RptMedicine.Items.Count - 1
                    If CType(RptMedicine.Items(i).FindControl("hdnRemoved"), HtmlInputHidden).Value = 1 Then
                        udtpDto = New IPIssuetoPatientsDto
                        udtpDto.BMC_SLNO = DirectCast(RptMedicine.Items(i).FindControl("hidBmcSlno"), HtmlInputHidden).Value
                        udtpDto.ITC_DOCTYPE = DirectCast(RptMedicine.Items(i).FindControl("hidDocType"), HtmlInputHidden).Value
                        udtpDto.IT_CODE = DirectCast(RptMedicine.Items(i).FindControl("hidMedCode"), HtmlInputHidden).Value
                        udtpDto.ITC_SLNO = DirectCast(RptMedicine.Items(i).FindControl("hidItemSlno"), HtmlInputHidden).Value
                        udtpDto.ITC_DOCNO = DirectCast(RptMedicine.Items(i).FindControl("hidDocNo"), HtmlInputHidden).Value
                        udtpDto.ListDbState = CType(RptMedicine.Items(i).FindControl("hdnRemoved"), HtmlInputHidden).Value
                        udtpDto.BMN_DISAMT = CType(RptMedicine.Items(i).FindControl("hidDisc"), HtmlInputHidden).Value
                        udtpDto.BDN_AMOUNT = CType(RptMedicine.Items(i).FindControl("hidTotalAmount"), HtmlInputHidden).Value
                        udtpDto.BDN_QTY = CType(RptMedicine.Items(i).FindControl("hdnQty"), HtmlInputHidden).Value
                        lislPdto.Add(udtpDto)

                    End If
                Next
                Dim selectResult As String = ""

                ' The update is sent only when some row was flagged. With none, selectResult stays
                ' empty and the user sees "No data found", the same message as for any
                ' unrecognised result.
                If lislPdto.Count > 0 Then

                    selectResult = _issuetoPatBll.UpdateIssueToPatient(lislPdto, hidprevReqNo.Value, hidPrevBmNo.Value, Session("OutletCode").ToString(), Session("UserCode").ToString(), HidCrLmtPntNo.Value)

                End If

                If selectResult = "True" Then
                    ShowMessage("Data deleted successfully", True)
                ElseIf selectResult = "Refund" Then
                    ShowMessage("Bill cannot be deleted , Bill is refunded", True)
                ElseIf selectResult = "ItmRefund" Then
                    ShowMessage("Refunded item exist", True)
                Else
                    ShowMessage("No data found", True)
                End If

                ' The form is cleared and patient details reloaded after every mode "E" attempt,
                ' whether or not it succeeded.
                ClearAllElements()

                If Not Request("MenuFrom") = "MM" Then
                    FillPatientInfo()
                End If


            End If

        Catch ex As Exception
            ' Every exception is logged first. An exception whose inner exception says
            ' "Validation" shows the outer message as a warning. Any other exception that has an
            ' inner exception is only logged. One without an inner exception has its quotes
            ' stripped so it fits in the script string, is shown as an error and is logged a
            ' second time.
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name() & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")

            If Not IsNothing(ex.InnerException) Then
                If ex.InnerException.Message = "Validation" Then

                    _genFun.RunScript(Me, "ShowError('Warning','" & ex.Message & "');", True)
                End If
            Else

                Dim ErrMsg As String
                ErrMsg = ex.Message.Replace("'", "")

                RunScript("ShowError('Error','" + ErrMsg + "')")
                _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name() & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")

            End If
            ' "False" is returned only from this handler, after the message has been shown or
            ' logged.
            Return "False"
        End Try

    End Function



#End Region


End Class
