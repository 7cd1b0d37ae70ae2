' Fills the patient part of an inpatient issue page and resets its item grids and totals.
' FillPatientInfo works out the patient number in one of two ways: on the "MM" menu route it
' converts and checks the typed number, and on other routes it takes the number and admission
' values from the request. It then loads patient, admission, bed, insurance and credit-limit data
' into visible controls and hidden fields, and generates a new issue number for the outlet held in
' session. FillRepeater and FillBatchRepeater bind zero-row tables so their repeaters show no
' items. FillChildRepeater adds columns to the class-level _DtChildtab. ClearElements sets every
' total back to "0.00".
Imports System.Data

Partial Public Class NS_IssuetoPatientDup
    Inherits System.Web.UI.Page


#Region "Variable declaration"

#End Region

#Region "Control Name Referring"



    '"HEADER START

    'Footer

    '"FOOTER END

#End Region

#Region "Fill Patient Information"
    ''' <summary>
    ''' Writes its results into page controls and returns nothing. On the menu route it stops early
    ''' when the patient is invalid, is discharged or belongs to another outlet; the issue number
    ''' and insurance fields are then not refreshed.
    ''' </summary>
    Private Sub FillPatientInfo()

        Dim j As Integer
        Dim strPatientName As String = ""
        Dim patSex As String = ""
        Dim patAge As String = ""
        Dim Strdoctorcode As String = ""
        Dim str_payBased As String
        Dim drData As Data.DataRow
        Dim drDataRow As Data.DataRow
        Dim PtNo1 As String

        Dim strIssueNo As String

        Dim PatName As String = ""
        Dim strPatAge As String = ""
        Dim dtPatInfo As New DataTable
        Dim bllPatient As New Cylaza.Mediware.CAS.Domain.PatientBLL
        Dim bllInpatient As New Cylaza.Mediware.CAS.Domain.InPatientBLL
        Dim strOukey As String = ""
        Dim strouIpno As String = ""
        Dim strAdmitDate As String = ""
        Dim strDoCode As String = ""
        Dim Strcopchrg As String
        Dim bllNsPat As New Cylaza.Mediware.CAS.Domain.IPIssuetoPatientsBLL
        Dim ipIssueCount As Integer
        Dim dtPatBedInfo As New DataTable
        Dim dtPatData As New DataTable
        Dim dtVisitType As New DataTable
        Dim dtPatientOuData As New DataTable

        Dim dtPatBedInfo1 As String
        Dim OuCntCode As String
        If Request("MenuFrom") = "MM" Then
            ' The name is cleared first, so a rejected number leaves no earlier patient's name on
            ' screen.
            Div_Patient_Name.InnerHtml = ""
            If txtPatNo.Value.Trim.Length > 0 Then
                Dim bllPatientConvert As New Cylaza.Mediware.CAS.Domain.PatientBLL
                ' The typed number is replaced by the converted form and sent back to the browser
                ' box. JavaScriptStringEncode stops quotes in the value from breaking the script
                ' string.
                txtPatNo.Value = bllPatientConvert.PatientNumberConvert(txtPatNo.Value.Trim)

                _genFun.RunScript(Me, "$('#txtPatNo').val('" + System.Web.HttpUtility.JavaScriptStringEncode(txtPatNo.Value) + "')", False)

            End If
            PtNo1 = txtPatNo.Value
        Else
            ' On routes other than the menu, the IP number, admit date and doctor code come from
            ' the request, not from a lookup.
            PtNo1 = Request("Pt_No")

            strouIpno = Request("IpNo")
            strAdmitDate = Request("AdmitDate")
            strDoCode = Request("DoCode")
        End If


        If strouIpno = "" Then
            strouIpno = ""
        End If
        Try
            ' The session outlet key is needed both for the outlet check and for generating the
            ' issue number. If it is missing, ToString fails and the catch block handles it.
            strOukey = Session("OutletCode").ToString
            '@PAT_CNO
            If PtNo1.Length > 0 Then

                hidPatNum.Value = PtNo1

                If Request("MenuFrom") = "MM" Then
                    dtPatData = bllPatient.GetPatientById(PtNo1, "IP", "", "", "")
                    If dtPatData.Rows.Count = 0 Then
                        _genFun.RunScript(Me, "ShowError('Error','Patient is invalid');", False)
                        Exit Sub
                    Else
                        ' A row with a null DDate is an open admission. If no row is open, every
                        ' admission has been discharged; for example, two past admissions that
                        ' both have DDate set are rejected.
                        If dtPatData.Select("DDate is null", "").Count() = 0 Then
                            _genFun.RunScript(Me, "ShowError('Error','Patient is Discharged');", False)
                            Exit Sub
                        End If
                    End If
                    ' Only open admissions are kept. Row 0 supplies the IP number, admit date and
                    ' doctor, so if several rows are open, the first in returned order is used.
                    dtPatData = dtPatData.Select("DDate is null", "").CopyToDataTable()
                    If dtPatData.Rows.Count > 0 Then
                        strouIpno = dtPatData.Rows(0)("IP_NO")
                        hdnouIpno.Value = strouIpno
                        strAdmitDate = dtPatData.Rows(0)("ADMITDATE")
                        ' The admit date is stored in three forms: an invariant yyyy/MM/dd date, a
                        ' 12-hour time, and a full dd/MM/yyyy date-time.
                        hdnAdmitDays.Value = CDate(dtPatData.Rows(0)("ADMITDATE")).ToString("yyyy/MM/dd", System.Globalization.CultureInfo.InvariantCulture())
                        hdnAdmitTime.Value = _genFun.GetDateString(CDate(dtPatData.Rows(0)("ADMITDATE")), "hh:mm:ss tt")
                        hdnAdmitdate.Value = _genFun.GetDateString(CDate(dtPatData.Rows(0)("ADMITDATE")), "dd/MM/yyyy hh:mm:ss tt")
                        strDoCode = dtPatData.Rows(0)("DOCCODE")                        'Check Valid Outlet
                        ' When the admission's outlet differs from the session outlet and
                        ' hdnOutletContinue is "N", the alert is shown and the method stops. When
                        ' the flag is "Y", the check passes once and the flag goes back to "N", so
                        ' the next patient is checked again.
                        If bllNsPat.GetPatOucode(strouIpno) <> strOukey And hdnOutletContinue.Value = "N" Then
                            _genFun.RunScript(Me, "OutLetAlert();", False)
                            Exit Sub
                        Else
                            If hdnOutletContinue.Value = "Y" Then
                                hdnOutletContinue.Value = "N"
                            End If
                        End If
                    End If
                    ' Reached only on the menu route after the checks pass. It enables adding
                    ' medicines and moves focus to the medicine name.
                    _genFun.RunScript(Me, "$('#RptMedicine_imgAdd').removeAttr('disabled','disabled');", True)
                    _genFun.RunScript(Me, "$('#RptMedicine_txtMedName').focus();", True)
                Else
                    Div_Patient_ID.InnerText = PtNo1
                    ' This route makes no discharge or outlet check. It only fills the admit time
                    ' fields, and only when a row comes back.
                    dtPatData = bllPatient.GetPatientById(PtNo1, "IP", "", "", "")
                    If dtPatData.Rows.Count > 0 Then
                        hdnAdmitTime.Value = _genFun.GetDateString(CDate(dtPatData.Rows(0)("ADMITDATE")), "hh:mm:ss tt")
                        hdnAdmitdate.Value = _genFun.GetDateString(CDate(dtPatData.Rows(0)("ADMITDATE")), "dd/MM/yyyy hh:mm:ss tt")
                    End If
                End If

                ' The patient is loaded again with an empty type argument to get demographic
                ' columns. Row 0 is read directly, so an empty result raises an exception that the
                ' catch block handles.
                dtPatData = bllPatient.GetPatientById(PtNo1, "", "", "", "")
                strPatientName = dtPatData.Rows(0).Item("PTC_PTNAME").ToString

                hidIpNo.Value = strouIpno

                If Not IsDBNull(dtPatData.Rows(0).Item("PTC_CRLIMITPTNO")) Then
                    HidCrLmtPntNo.Value = dtPatData.Rows(0).Item("PTC_CRLIMITPTNO")
                Else
                    HidCrLmtPntNo.Value = ""
                End If
                hidSaCode.Value = dtPatData.Rows(0).Item("SalutationCode").ToString
                hidpatName.Value = dtPatData.Rows(0).Item("FIRSTNAME").ToString
                hidInhouse.Value = dtPatData.Rows(0).Item("PTC_INHOUSE").ToString
                hidPtCode.Value = dtPatData.Rows(0).Item("PTCODE").ToString
                hidPtcSex.Value = dtPatData.Rows(0).Item("PTC_SEX").ToString
                hidAddress1.Value = IIf(IsDBNull(dtPatData.Rows(0).Item("PTC_LOADD1")), "", dtPatData.Rows(0).Item("PTC_LOADD1").ToString)
                hidAddress2.Value = IIf(IsDBNull(dtPatData.Rows(0).Item("PTC_LOADD2")), "", dtPatData.Rows(0).Item("PTC_LOADD2").ToString)

                ' Unknown sex codes show as "Other", the same as "O". So patSex is never empty
                ' after this, and the separators below are always added.
                Select Case dtPatData.Rows(0).Item("PTC_SEX")
                    Case "M"
                        patSex = "Male"
                    Case "F"
                        patSex = "Female"
                    Case "T"
                        patSex = "Transgender"
                    Case "O"
                        patSex = "Other"
                    Case Else
                        patSex = "Other"
                End Select

                ' Each age part is added only when it is positive. For example, Male with 2 years,
                ' 0 months and 5 days gives "Male / 2Y 5D". With 0 years and 3 months it gives
                ' "Male 3M", because the slash belongs to the year part only.
                If dtPatData.Rows(0).Item("PTN_YEARAGE") > 0 Then
                    If patSex <> "" Then
                        patSex = patSex & " / "
                    End If
                    patSex = patSex & dtPatData.Rows(0).Item("PTN_YEARAGE") & "Y"
                End If

                If dtPatData.Rows(0).Item("PTN_MONTHAGE") > 0 Then
                    If patSex <> "" Then
                        patSex = patSex & " "
                    End If
                    patSex = patSex & dtPatData.Rows(0).Item("PTN_MONTHAGE") & "M"
                End If
                If dtPatData.Rows(0).Item("PTN_DAYAGE") > 0 Then
                    If patSex <> "" Then
                        patSex = patSex & " "
                    End If
                    patSex = patSex & dtPatData.Rows(0).Item("PTN_DAYAGE") & "D"
                End If
                ' The name is HTML-encoded. patSex is built only from fixed words and numbers, so
                ' it is inserted as it is.
                Div_Patient_Name.InnerHtml = Server.HtmlEncode(strPatientName) & "&nbsp;,&nbsp; " & " <span>" & patSex & "</span>"

            End If

            If strouIpno.Length > 0 Then
                ' Bed, doctor name and tax flag are looked up only when an IP number is known.
                dtPatBedInfo = bllInpatient.GetPatientBedInfoById(strouIpno, "")
                If dtPatBedInfo.Rows.Count > 0 Then
                    hidPatBedCode.Value = dtPatBedInfo.Rows(0)("BedCode")
                    txtDoc.Value = dtPatBedInfo.Rows(0)("Doctor_Name").ToString
                    hidTaxReq.Value = dtPatBedInfo.Rows(0)("IPC_TAXREQ").ToString
                End If
                hidPatDoCode.Value = strDoCode.Trim.ToString
            End If

            ' The issue date is the server's current time in 12-hour format.
            txtissueDate.Value = Date.Now.ToString("dd/MM/yyyy hh:mm:ss tt")

            HidDocCode.Value = strDoCode.Trim

            ' A new issue number is generated on every call that gets this far, including calls
            ' where no patient number was entered.
            strIssueNo = _issuetoPatBll.GenIssueNoForIssueToPatients(strOukey)
            Div_Issue_Number.InnerText = strIssueNo

            Dim dtInsuranceDataDetails As DataTable
            ' The insurance lookup uses the IP number. A Nothing result means the admission is
            ' uninsured and is handled by the Else branch below.
            dtInsuranceDataDetails = _issuetoPatBll.GetIsuranceDataDetails(strouIpno)
            ' Nothing means the admission has no insurance data. The Else branch clears every field
            ' the If branch fills, which a patient typed before on the menu route would otherwise
            ' leave behind, and unticks insurance.
            If Not dtInsuranceDataDetails Is Nothing Then
                txtinsch.Value = dtInsuranceDataDetails.Rows(0).Item("INC_DESC").ToString
                TxtCustomer.Value = dtInsuranceDataDetails.Rows(0).Item("CUC_NAME").ToString
                lblscheme.InnerText = dtInsuranceDataDetails.Rows(0).Item("SCC_DESC").ToString

                ' The co-pay label is shown when either the insurance serial or the scheme code is
                ' present. IP_COPERBASEDON "G" means gross, "D" means discount after co-pay, and
                ' any other value, including blank, means net.
                If dtInsuranceDataDetails.Rows(0).Item("INS_SLNO").ToString <> "" Or dtInsuranceDataDetails.Rows(0).Item("SC_CODE").ToString <> "" Then
                    lblcopaybasedon.Visible = True

                    Dim Copbsdon As String = dtInsuranceDataDetails.Rows(0).Item("IP_COPERBASEDON").ToString
                    If Copbsdon.Trim = "G" Then
                        lblcopaybasedon.InnerText = "Co-pay % based on Gross Amount"
                    ElseIf Copbsdon.Trim = "D" Then
                        lblcopaybasedon.InnerText = "Discount after Co-Pay"
                    Else
                        lblcopaybasedon.InnerText = "Co-pay % based on Net Amount"
                    End If
                Else
                    lblcopaybasedon.Visible = False
                End If

                hidCuCode.Value = dtInsuranceDataDetails.Rows(0).Item("CU_CODE").ToString
                hidScCode.Value = dtInsuranceDataDetails.Rows(0).Item("SC_CODE").ToString
                hidcopaybasedon.Value = dtInsuranceDataDetails.Rows(0).Item("IP_COPERBASEDON").ToString
                hidins_slno.Value = dtInsuranceDataDetails.Rows(0).Item("INS_SLNO").ToString
                hidCoparPer.Value = dtInsuranceDataDetails.Rows(0).Item("PHIP_COPAYMENTPER").ToString
                hidDisAuth.Value = dtInsuranceDataDetails.Rows(0).Item("SCC_PHDACODE").ToString
                hdnDisCategCode.Value = dtInsuranceDataDetails.Rows(0).Item("SCC_PHDCCODE").ToString
                txtDisCateg.Value = dtInsuranceDataDetails.Rows(0).Item("DCC_DESC").ToString
                txtDisAuthority.Value = dtInsuranceDataDetails.Rows(0).Item("DAC_DESC").ToString

                Dim objBLL As New Cylaza.Mediware.CAS.Domain.NSPatientSearchBLL
                Dim dtCreditLimt As DataTable = objBLL.GetPatientCreditLimt(strouIpno, hidCuCode.Value)
                If dtCreditLimt.Rows.Count > 0 Then
                    ' The limit is shown only when it is positive. The remaining balance is shown
                    ' only when some credit has been given; for example, a limit of 10000 with
                    ' 2500 given shows "Remaining: 7500".
                    If dtCreditLimt.Rows(0)("CREDIT_LIMIT") > 0 Then
                        lblCreditLimt.InnerText = "Insurance Maximum Limit: " & dtCreditLimt.Rows(0)("CREDIT_LIMIT") & ""
                        If dtCreditLimt.Rows(0)("CREDIT_GIVEN") > 0 Then

                            Dim CreditLimtbal As Double = Convert.ToDouble(dtCreditLimt.Rows(0)("CREDIT_LIMIT")) - Convert.ToDouble(dtCreditLimt.Rows(0)("CREDIT_GIVEN"))
                            lblCreditLimtBal.InnerText = "Remaining: " & CreditLimtbal & ""
                        End If
                    End If
                End If

                ' Called only for insured admissions, after all the insurance hidden fields above
                ' are set.
                CheckIPCreditLimit("")

            Else
                txtinsch.Value = String.Empty
                TxtCustomer.Value = String.Empty
                lblscheme.InnerText = String.Empty
                lblcopaybasedon.InnerText = String.Empty
                hidCuCode.Value = String.Empty
                hidScCode.Value = String.Empty
                hidcopaybasedon.Value = String.Empty
                hidins_slno.Value = String.Empty
                hidCoparPer.Value = String.Empty
                hidDisAuth.Value = String.Empty
                hdnDisCategCode.Value = String.Empty
                txtDisCateg.Value = String.Empty
                txtDisAuthority.Value = String.Empty
                lblCreditLimt.InnerText = String.Empty
                lblCreditLimtBal.InnerText = String.Empty
                ChkInsurance.Checked = False
            End If
            ' The insurance box is ticked only when insurance data exists and INS_SLNO is
            ' non-empty; a scheme code alone does not tick it. OrElse ensures Rows is never read
            ' on a Nothing table.
            If dtInsuranceDataDetails Is Nothing OrElse dtInsuranceDataDetails.Rows(0).Item("INS_SLNO").ToString = "" Then
                ChkInsurance.Checked = False
                If HidCrLmtPntNo.Value <> "" Then
                    Dim AvlDiscBal As String
                    Dim objBLL As New Cylaza.Mediware.CAS.Domain.NSPatientSearchBLL

                    CreditLimtMsg.InnerHtml = ""
                    CreditLimtMsg.Visible = False
                    _genFun.RunScript(Me, "$('#CreditLimtMsg').html('');", False)

                    ' The discount balance is looked up by the credit-limit patient number from
                    ' the patient record.
                    AvlDiscBal = objBLL.GetAvailableDIscountBalance(HidCrLmtPntNo.Value)

                    ' In Visual Basic, comparing a string with Nothing treats Nothing as an empty
                    ' string. So a blank or "0" balance hides the message, and any other text is
                    ' shown.
                    If AvlDiscBal <> Nothing AndAlso AvlDiscBal <> "0" Then

                        CreditLimtMsg.Visible = True
                        CreditLimtMsg.InnerHtml = ""
                        CreditLimtMsg.InnerHtml = AvlDiscBal

                        ' The message is set on the server control and also through script, with
                        ' JavaScriptStringEncode keeping quotes from breaking the string.
                        _genFun.RunScript(Me, "$('#CreditLimtMsg').html('" & System.Web.HttpUtility.JavaScriptStringEncode(AvlDiscBal) & "');", False)
                    Else
                        CreditLimtMsg.InnerHtml = ""
                        CreditLimtMsg.Visible = False
                        _genFun.RunScript(Me, "$('#CreditLimtMsg').html('');", False)
                    End If
                Else
                    ' No credit-limit number means no balance, so an earlier patient's is cleared.
                    CreditLimtMsg.InnerHtml = ""
                End If
            Else
                ChkInsurance.Checked = True
                CreditLimtMsg.InnerHtml = ""
                CreditLimtMsg.Visible = False
                _genFun.RunScript(Me, "$('#CreditLimtMsg').html('');", False)
            End If

            ' The counter code for the session outlet is fetched last, so any failure earlier in
            ' the block skips it.
            hidPC_CNTRCODE.Value = _issuetoPatBll.GetPCCntrCode(Session("OutletCode"))


        Catch ex As Exception
            ' Every failure in this method is logged and shown to the user. Fields set before the
            ' failure keep their values. The message waits for the document, so it follows the
            ' caller's 'Set Counter for Outlet', which the missing issue number also raises.
            Dim _genFun As New GenFunction
            _genFun.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            _genFun.RunScript(Me, "ShowError('Error','" & System.Web.HttpUtility.JavaScriptStringEncode(ex.Message) & "');", True)
        End Try

    End Sub

#End Region

#Region "FillRepeater"
    ''' <summary>
    ''' Binds a zero-row table with string columns to the medicine repeater, which clears any items
    ''' it showed before. The column list only sets the table's shape; no row is added.
    ''' </summary>
    Private Sub FillRepeater()

        Dim _DtChildtab As New DataTable

        _DtChildtab.Columns.Add("MedCode")
        _DtChildtab.Columns.Add("MedDesc")
        _DtChildtab.Columns.Add("BmcSlno")
        _DtChildtab.Columns.Add("DocType")
        _DtChildtab.Columns.Add("ItemSlno")
        _DtChildtab.Columns.Add("DocNo")
        _DtChildtab.Columns.Add("Qty")
        _DtChildtab.Columns.Add("Loose")
        _DtChildtab.Columns.Add("Slno")
        _DtChildtab.Columns.Add("Discount")
        _DtChildtab.Columns.Add("Discountper")
        _DtChildtab.Columns.Add("coper")
        _DtChildtab.Columns.Add("CoPayamt")
        _DtChildtab.Columns.Add("TaxDesc")
        _DtChildtab.Columns.Add("TaxPer")
        _DtChildtab.Columns.Add("Cessper")
        _DtChildtab.Columns.Add("TaxAmount")
        _DtChildtab.Columns.Add("PatPayTax") '(Patient pay)
        _DtChildtab.Columns.Add("CusPayTax")
        _DtChildtab.Columns.Add("CessCh")
        _DtChildtab.Columns.Add("CessCr")
        _DtChildtab.Columns.Add("TaxCode")
        _DtChildtab.Columns.Add("ActTaxcode")
        _DtChildtab.Columns.Add("Ou_Code")
        RptMedicine.DataSource = _DtChildtab
        RptMedicine.DataBind()
    End Sub
#End Region

#Region "FillBatchRepeater"
    ''' <summary>
    ''' Clears the batch repeater the same way, with a zero-row table of batch columns.
    ''' </summary>
    Sub FillBatchRepeater()
        Dim _DtBatchRp As New DataTable
        _DtBatchRp.Columns.Add("BatchCode")
        _DtBatchRp.Columns.Add("BQty")
        _DtBatchRp.Columns.Add("BLoose")
        _DtBatchRp.Columns.Add("BType")
        _DtBatchRp.Columns.Add("BMrp")
        _DtBatchRp.Columns.Add("BAmount")
        RptBatchDet.DataSource = _DtBatchRp
        RptBatchDet.DataBind()
    End Sub

#End Region

#Region "FillChildRepeater"
    ''' <summary>
    ''' Adds columns to the class-level _DtChildtab, not to the local table of the same name in
    ''' FillRepeater. DataTable.Columns.Add throws on a duplicate name, so this can run only once
    ''' for a given table.
    ''' </summary>
    Sub FillChildRepeater()
        _DtChildtab.Columns.Add("MedCode")
        _DtChildtab.Columns.Add("Qty")
        _DtChildtab.Columns.Add("Loose")
        _DtChildtab.Columns.Add("BatchNo")
        _DtChildtab.Columns.Add("PRate")
        ' Amount is the only column typed as Double. Every other column added by name defaults to
        ' String.
        _DtChildtab.Columns.Add("Amount", Type.GetType("System.Double"))
        _DtChildtab.Columns.Add("ExpDate")
        _DtChildtab.Columns.Add("PurType")
        _DtChildtab.Columns.Add("MrpType")
        _DtChildtab.Columns.Add("Mrp")
        _DtChildtab.Columns.Add("ActMrp")
        _DtChildtab.Columns.Add("OriginalMrp")
        _DtChildtab.Columns.Add("Strip")
        _DtChildtab.Columns.Add("Stockable")
        _DtChildtab.Columns.Add("BatchRod")
        _DtChildtab.Columns.Add("QoH")
        _DtChildtab.Columns.Add("SUCode")
        _DtChildtab.Columns.Add("ItnPack")
        _DtChildtab.Columns.Add("TxCode")
        _DtChildtab.Columns.Add("ActTxCode")
        _DtChildtab.Columns.Add("TxSlaper")
        _DtChildtab.Columns.Add("Cessper")
        _DtChildtab.Columns.Add("DocDt")
        _DtChildtab.Columns.Add("DocNo")
        _DtChildtab.Columns.Add("DocType")
        _DtChildtab.Columns.Add("ItcSlno")
        _DtChildtab.Columns.Add("ActQty")
        _DtChildtab.Columns.Add("ActLoose")
        _DtChildtab.Columns.Add("Disc")
        _DtChildtab.Columns.Add("Discper")
        _DtChildtab.Columns.Add("Coper")
        _DtChildtab.Columns.Add("Copayamt")
        _DtChildtab.Columns.Add("GST")
        _DtChildtab.Columns.Add("TaxAmount")
        _DtChildtab.Columns.Add("CessAmount")
    End Sub
#End Region

#Region "ClearElement "
    ''' <summary>
    ''' Resets the totals and footer text fields to "0.00". It does not touch the repeaters or any
    ''' patient or insurance field.
    ''' </summary>
    Private Sub ClearElements()
        'Total section'
        txtgrosssales.Value = "0.00"
        txtdiscount.Value = "0.00"
        txtnetsales.Value = "0.00"
        txtsalestax.Value = "0.00"
        txtcess.Value = "0.00"
        txtfinalamt.Value = "0.00"
        'footer section'
        txtnoninsured.Value = "0.00"
        txtcopayment.Value = "0.00"
        txtpatpayable.Value = "0.00"
        txtcredit.Value = "0.00"
        PatPayTax.Value = "0.00"
        CusPayTax.Value = "0.00"
        txtCessCh.Value = "0.00"
        txtCessCr.Value = "0.00"
        totPatPayAmount.Value = "0.00"
        totCusPayAmount.Value = "0.00"

    End Sub

#End Region

End Class
