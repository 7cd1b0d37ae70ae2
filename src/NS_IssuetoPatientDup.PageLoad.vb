' Loads an inpatient medicine-issue page. Patient info loads on every request. The first load also
' fills patient details, the repeaters, the issuer name and the discount-mandatory flags. Every
' request then reads the tax parameters for the session's HoCode, the hospital decimal setting and
' specific rights into hidden fields for the browser. It finishes by enabling or disabling the
' discount authority and category inputs through client script, based on the discount value.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core

Partial Public Class NS_IssuetoPatientDup
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Hospital decimal setting, also copied to hdndecimalcount for the client.
    ''' </summary>
    Dim decimalCount As Decimal
    ''' <summary>
    ''' ITMGST flag, "N" when the column is null; stays unset if no tax parameter row is returned.
    ''' </summary>
    Dim gstExist As String
    ''' <summary>
    ''' TaxOnNet flag, defaulting to "N" the same way.
    ''' </summary>
    Dim gstNetTax As String

    Protected WithEvents hidMhcGst As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidTaxOnNet As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hfmhcode As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdndecimalcount As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents SummaryDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents hfGSTTIpPatient As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnmhcNillTaxCode As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnMhcNillTaxDesc As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Call _genFun.CheckSession()

        Dim strCallForm As String = ""

        'Initialize variables
        Dim objFunc As New GenFunction
        Dim objNS As New NurseStationBLL

        'Get Basic Patient info.------------------------------------
        Call LoadInpatientInfo()

        If Not IsPostBack Then

            Dim dtComFrmLst As Date

            ' AdmitDate arrives as day/month/year and is re-emitted as year/month/day with the
            ' invariant culture, so the client gets one fixed format.
            _genFun.ConvertToDate(Request("AdmitDate"), dtComFrmLst, "dd/MM/yyyy")
            hdnAdmitDays.Value = dtComFrmLst.ToString("yyyy/MM/dd", System.Globalization.CultureInfo.InvariantCulture)

            ' Module "CD" hides the title and removes the summary's top margin.
            If Request("CModule") = "CD" Then
                _genFun.RunScript(Me, " $('.TitleDisplay').css('display', 'none');", True)
                SummaryDiv.Style("margin-top") = "0px"
            End If
            ' Outside the "MM" menu, patient details are filled directly. An empty issue number
            ' after filling means the outlet has no counter set.
            If Request("MenuFrom") <> "MM" Then
                'Get Patient Info
                Call FillPatientInfo()
                If Div_Issue_Number.InnerText = "" Then
                    _genFun.RunScript(Me, "ShowError('Error','Set Counter for Outlet');", False)
                End If
            Else
                ' From the "MM" menu no patient is chosen yet, so adding medicines is disabled and
                ' focus goes to the patient number.
                _genFun.RunScript(Me, "$('#RptMedicine_imgAdd').attr('disabled','disabled');", True)
            End If

            FillRepeater()

            FillBatchRepeater()

            If Request("MenuFrom") = "MM" Then
                txtPatNo.Focus()
            End If

            ' Expects UserName in session; ToString on a missing value throws.
            txtIssuedBy.Value = Session("UserName").ToString().Trim().ToUpper()
            ' Only the first discount-details row is read. The flags are kept in hidden fields so
            ' the check further down still sees them on postbacks.
            Dim ddt As DataTable = objNS.GetDiscDetls
            If (ddt.Rows.Count > 0) Then
                hdnAuthorMand.Value = ddt.Rows(0)("AuthorityMand").ToString()
                hdnCategMand.Value = ddt.Rows(0)("CategoryMand").ToString()
            End If
        End If

        ' Runs on every request, so the tax hidden fields are refreshed each time. Null columns
        ' become "N" or an empty string.
        Dim tblGst As DataTable = _issuetoPatBll.GetGstParameters(Session("HoCode"))
        If tblGst.Rows.Count > 0 Then
            gstNetTax = IIf(IsDBNull(tblGst.Rows(0)("TaxOnNet")), "N", tblGst.Rows(0)("TaxOnNet"))
            hidTaxOnNet.Value = gstNetTax
            hfGSTTIpPatient.Value = IIf(IsDBNull(tblGst.Rows(0)("MHC_PHTAXCALCINPATIENTMODE")), "N", tblGst.Rows(0)("MHC_PHTAXCALCINPATIENTMODE"))
            hdnmhcNillTaxCode.Value = IIf(IsDBNull(tblGst.Rows(0)("MHC_NILTXCODE")), "", tblGst.Rows(0)("MHC_NILTXCODE"))
            hdnMhcNillTaxDesc.Value = IIf(IsDBNull(tblGst.Rows(0)("TXC_DESC")), "", tblGst.Rows(0)("TXC_DESC"))
            gstExist = IIf(IsDBNull(tblGst.Rows(0)("ITMGST")), "N", tblGst.Rows(0)("ITMGST"))
            hidMhcGst.Value = gstExist
            ' With item GST on, the sales label reads "Tax".
            If gstExist = "Y" Then
                lblSales.Text = "Tax"
            End If
        End If
        LoadSpecificRights()
        _genFun.RunScript(Me, "LoadDatePicker();", True)

        Dim objHospSettings As HospitalSettingsDto
        Dim objHospSettingsBLL As New SettingsBLL
        objHospSettings = objHospSettingsBLL.GetHospitalSettings


        decimalCount = Convert.ToDecimal(objHospSettings.HospitalDecimal)
        hfmhcode.Value = Session("HoCode").ToString()
        hdndecimalcount.Value = decimalCount
        ' Val reads the leading number, so "12abc" gives 12 and "abc" gives 0. Zero or non-numeric
        ' input disables both fields and clears their Mandatory class.
        If Val(txtdiscount.Value) > 0 Then
            _genFun.RunScript(Me, "$('#txtDisAuthority').removeAttr('disabled', 'disabled');", True)
            _genFun.RunScript(Me, "$('#txtDisCateg').removeAttr('disabled', 'disabled');", True)
            ' Mandatory styling is added only when the stored flag is exactly "Y".
            If (hdnAuthorMand.Value = "Y") Then
                _genFun.RunScript(Me, "$('#txtDisAuthority').addClass('Mandatory');", True)
            End If
            If (hdnCategMand.Value = "Y") Then
                _genFun.RunScript(Me, "$('#txtDisCateg').addClass('Mandatory');", True)
            End If
        Else
            _genFun.RunScript(Me, "$('#txtDisAuthority').attr('disabled', 'disabled');", True)
            _genFun.RunScript(Me, "$('#txtDisCateg').attr('disabled', 'disabled');", True)
            _genFun.RunScript(Me, "$('#txtDisAuthority').removeClass('Mandatory');", True)
            _genFun.RunScript(Me, "$('#txtDisCateg').removeClass('Mandatory');", True)
        End If

    End Sub

End Class
