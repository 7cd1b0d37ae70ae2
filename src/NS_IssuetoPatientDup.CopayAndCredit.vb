' Fills the copay, copay-percent and discount inputs in the RptMedicine footer from a scheme
' lookup, hides edit and delete images on rows owned by another outlet, hides the save button when
' the inpatient credit limit check flags it, and reloads the page after a patient search. The
' handlers share state through hidden fields (hidScCode, hidCoparPer, hidScheme, hidins_slno) and
' the session keys HoCode and OutletCode. The footer controls are reached as the repeater's last
' child, so RptMedicine must have been bound with a footer before btnCopayDummy_Click runs.
' Client-side behaviour is driven by scripts registered through _genFun.RunScript.
Imports System
Imports System.Data
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Reflection
Imports System.Linq
Imports System.Web
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Partial Public Class NS_IssuetoPatientDup
    Inherits System.Web.UI.Page

#Region "Dec"

#End Region

    ''' <summary>
    ''' Resolves the copay state for the current scheme code. A non-empty hidCoparPer takes priority
    ''' over the scheme's SMN_IPCOPAYPER. For example, hidCoparPer "10" puts 10 in txtCoper whatever
    ''' the row holds, while hidCoparPer "0" (or empty, since Val gives 0) with a row value of 15
    ''' puts 15 in txtCoper and saves it back into hidCoparPer.
    ''' </summary>
    Protected Sub btnCopayDummy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCopayDummy.Click
        Try
            If Not hidScCode.Value = "" Then
                ' The lookup is keyed by the session hospital code, the scheme code and the item
                ' code in hidITCODE, so a missing HoCode session value fails here and ends up in
                ' the catch block.
                Dim dt As DataTable = _issuetoPatBll.GetSchemeCopay(HttpContext.Current.Session("HoCode").ToString(), hidScCode.Value, hidITCODE.Value)
                If dt.Rows.Count > 0 Then
                    If Val(hidCoparPer.Value) > 0 Then
                        hidScheme.Value = dt.Rows(0)("sc_status").ToString()
                        ' The footer is the repeater's last child control. FindControl on its
                        ' first child searches the footer item's naming container, which is how
                        ' the footer inputs are found.
                        CType(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtcopayment"), HtmlInputText).Disabled = False
                        CType(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtCoper"), HtmlInputText).Disabled = False
                        CType(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtCoper"), HtmlInputText).Value = hidCoparPer.Value
                        CType(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("hidFootScheme"), HtmlInputHidden).Value = hidScheme.Value

                    Else
                        CType(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtcopayment"), HtmlInputText).Disabled = False
                        CType(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtCoper"), HtmlInputText).Disabled = False
                        hidCoparPer.Value = dt.Rows(0)("SMN_IPCOPAYPER").ToString()
                        hidScheme.Value = dt.Rows(0)("sc_status").ToString()
                        CType(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtCoper"), HtmlInputText).Value = dt.Rows(0)("SMN_IPCOPAYPER").ToString()
                        CType(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("hidFootScheme"), HtmlInputHidden).Value = dt.Rows(0)("sc_status").ToString()

                    End If
                    Dim disPer As String = FormatNumber(IIf(dt.Rows(0)("SMN_IPDISPER").ToString() <> "", dt.Rows(0)("SMN_IPDISPER").ToString(), "0"), Convert.ToInt32(decimalCount))
                    ' A blank DISPER is treated as "0" and then formatted to decimalCount places,
                    ' so "5" with decimalCount 2 becomes "5.00" in txtDiscountPer.
                    Dim footDisPer As String = FormatNumber(IIf(dt.Rows(0)("DISPER").ToString() <> "", dt.Rows(0)("DISPER").ToString(), "0"), Convert.ToInt32(decimalCount))
                    CType(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtDiscountPer"), HtmlInputText).Value = footDisPer
                Else
                    ' When the scheme has no copay row, the copay inputs are locked and the scheme
                    ' flag and percent are reset to "N" and "0.00".
                    CType(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtcopayment"), HtmlInputText).Disabled = True
                    CType(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtCoper"), HtmlInputText).Disabled = True
                    hidScheme.Value = "N"
                    hidCoparPer.Value = "0.00"
                    CType(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("hidFootScheme"), HtmlInputHidden).Value = hidScheme.Value
                    CType(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtCoper"), HtmlInputText).Value = hidCoparPer.Value
                End If

            Else
                ' When there is no scheme code, the same reset applies without calling the lookup.
                hidScheme.Value = "N"
                hidCoparPer.Value = "0.00"
                CType(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtcopayment"), HtmlInputText).Disabled = True
                CType(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtCoper"), HtmlInputText).Disabled = True
                CType(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("hidFootScheme"), HtmlInputHidden).Value = hidScheme.Value
                CType(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtCoper"), HtmlInputText).Value = hidCoparPer.Value
            End If
            ' Focuses the quantity box and re-enables the add image, which the client is expected
            ' to have disabled before posting back.
            _genFun.RunScript(Me, "$('#RptMedicine_TxtQty').focus();$('#RptMedicine_imgAdd').removeAttr('disabled');", False)
            _genFun.RunScript(Me, "ValidateBreakable();", False)


        Catch ex As Exception
            ' Re-enables the add image on failure as well, so the client is not left unable to add
            ' items after an exception.
            _genFun.RunScript(Me, "$('#RptMedicine_imgAdd').removeAttr('disabled');", False)
            _genFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl.ToString(), ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Footer copay inputs are editable when either an insurance serial or a scheme code is
    ''' present. Other rows are hidden if flagged as removed, or lose edit and delete if they belong
    ''' to another outlet.
    ''' </summary>
    Protected Sub RptMedicine_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles RptMedicine.ItemDataBound
        If e.Item.ItemType = ListItemType.Footer Then
            If Not hidins_slno.Value = "" Or Not hidScCode.Value = "" Then
                CType(e.Item.FindControl("txtCoper"), HtmlInputText).Disabled = False
                CType(e.Item.FindControl("txtcopayment"), HtmlInputText).Disabled = False
            Else
                CType(e.Item.FindControl("txtCoper"), HtmlInputText).Disabled = True
                CType(e.Item.FindControl("txtcopayment"), HtmlInputText).Disabled = True
            End If
        End If

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            ' Rows marked removed stay in the bound data but are not rendered.
            If CType(e.Item.FindControl("hdnRemoved"), HtmlInputHidden).Value = 1 Then
                e.Item.Visible = False
            End If
            ' A blank outlet code is treated as the current outlet's row. Only rows with a
            ' different non-blank code lose their edit and delete images.
            If CType(e.Item.FindControl("hdnOuCode"), HtmlInputHidden).Value.Trim <> "" And CType(e.Item.FindControl("hdnOuCode"), HtmlInputHidden).Value <> Session("OutletCode") Then
                CType(e.Item.FindControl("ImgDelete"), Image).Visible = False
                CType(e.Item.FindControl("imgEdit"), Image).Visible = False

                ' Registered once for each foreign row bound, so several foreign rows register the
                ' same client call several times.
                _genFun.RunScript(Me, "DisableItems();", True)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Reloads patient and inpatient details, checks that an issue number was produced, rebinds
    ''' both repeaters, and then refreshes the hospital decimal precision.
    ''' </summary>
    Protected Sub HdnPatSearch_ServerClick(ByVal sender As Object, ByVal e As EventArgs) Handles HdnPatSearch.ServerClick
        _genFun.RunScript(Me, " $('#divDictionary').hide();", True)
        FillPatientInfo()
        LoadInpatientInfo()

        ' An empty issue number is taken to mean no counter is set for the outlet. The error is
        ' shown, but the repeaters are still rebound.
        If Div_Issue_Number.InnerText = "" Then
            _genFun.RunScript(Me, "ShowError('Error','Set Counter for Outlet');", False)
        End If
        FillRepeater()
        FillBatchRepeater()

        Dim settingsData As HospitalSettingsDto
        Dim setBll As New SettingsBLL
        settingsData = setBll.GetHospitalSettings()
        ' The decimal precision is kept in decimalCount for server formatting and copied into
        ' hdndecimalcount for client script.
        decimalCount = Convert.ToDecimal(settingsData.HospitalDecimal)
        hdndecimalcount.Value = decimalCount

    End Sub

    ''' <summary>
    ''' Asks ServiceEntryBLL.CreditLimit for inpatient ("I") credit data, using the IpNo query
    ''' string, insurance serial and hospital code. The result is read as comma-separated fields.
    ''' For example, "Y,a,b,5000" with Mode "" hides btSave and shows 5000.
    ''' </summary>
    Protected Sub CheckIPCreditLimit(Optional ByVal Mode As String = "")
        Dim creditLimit As String = ""
        Dim creditLimitFields As String()
        Dim obj As New ServiceEntryBLL
        Try

            creditLimit = obj.CreditLimit("I", Request.QueryString("IpNo"), hidins_slno.Value, Session("HoCode").ToString().Trim(), 0, 0)
            If Not IsNothing(creditLimit) AndAlso creditLimit.Length > 0 Then

                lblCreditLimt.InnerText = ""

                lblCreditLimtBal.InnerText = ""

                ' Fewer than four fields makes the index at field 3 throw. The exception is
                ' logged, and both labels stay cleared.
                creditLimitFields = creditLimit.Split(CChar(","))

                ' A first field of "Y" hides save unless Mode is "E". When the first field is
                ' anything else, btSave's visibility is left unchanged.
                If creditLimitFields(0) = "Y" Then
                    If Mode.Length > 0 Then
                        If Mode <> "E" Then
                            btSave.Visible = False
                        Else
                            btSave.Visible = True
                        End If
                    Else
                        btSave.Visible = False
                    End If
                End If
                lblCreditLimt.InnerText = creditLimitFields(3)

            End If

        Catch ex As Exception
            _genFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl.ToString(), ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' After a client message dialog, "ContinueSave" re-clicks btSave on the client so the save
    ''' postback runs again. Any other action state does nothing.
    ''' </summary>
    Protected Sub MsgButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MsgButton.Click
        Dim genFun As New GenFunction
        Try

            If hdnActionState.Value = "ContinueSave" Then
                genFun.RunScript(Me, "$('#btSave').trigger('click');", True)


            End If
        Catch ex As Exception
            genFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl.ToString(), ex, "", "")

        End Try
    End Sub

    Protected Sub RptMasterData_ItemDataBound(ByVal sender As Object, ByVal e As RepeaterItemEventArgs) Handles RptMasterData.ItemDataBound
        Try
            ' Hide the delete button for rows that belong to another outlet
            If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then

                ' Blank outlet codes count as the current outlet, so their delete image stays
                ' visible.
                If CType(e.Item.FindControl("hidOuCode"), HtmlInputHidden).Value.Trim <> "" And CType(e.Item.FindControl("hidOuCode"), HtmlInputHidden).Value <> Session("OutletCode") Then

                    CType(e.Item.FindControl("imgDelete"), Image).Visible = False

                End If
            End If
        Catch ex As Exception
            ' A new GenFunction is created just to log the error.
            Dim genFun As New GenFunction
            genFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl.ToString(), ex, "", "")
        End Try
    End Sub

End Class
