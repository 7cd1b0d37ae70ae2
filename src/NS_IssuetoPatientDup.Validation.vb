' Validates and resets the form used to issue medicines to a patient and binds its list of earlier
' issues. ValidatePage runs its checks in a fixed order and stops at the first failure: it calls
' the client-side ShowError through _genFun.RunScript, usually moves focus to the field at fault,
' and returns False. ShowMessage builds a jQuery script that shows or hides divMessage.
' FillMasterRepeater picks the patient number by the MenuFrom request value, just as ValidatePage
' does.
#Region "Imports"

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports CylazaFx40.Mediware.CAS.Domain
Imports CylazaFx40.Mediware.CAS.Domain.HMS
Imports CylazaFx40.Mediware.CAS.Core
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

#End Region
Partial Class NS_IssuetoPatientDup
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Private Function ValidatePage() As Boolean
        Dim IssueDate As Date
        ' Only the "MM" entry point has the user type the patient number, so only that path checks
        ' it.
        If Request("MenuFrom") = "MM" Then
            If txtPatNo.Value = "" Then
                _genFun.RunScript(Me, "ShowError('Warning','Enter Patient no.');", False)
                txtPatNo.Focus()
                Return False
            Else
                Dim sTxtPatNo As String = txtPatNo.Value.Trim
                Dim strPatNum As String = hidPatNum.Value.Trim
                ' The typed number must equal the number held from the last patient lookup. If it
                ' does not, firing the field's change event re-runs that lookup on the client.
                If sTxtPatNo <> strPatNum Then
                    _genFun.RunScript(Me, "ShowError('Warning','Patient Id and Patient Data do not match');", False)
                    _genFun.RunScript(Me, "$('#txtPatNo').change();", False)
                    Return False
                End If
            End If
        End If
        Dim AdmitDate As Date
        _genFun.ConvertToDate(hdnAdmitdate.Value, AdmitDate, "dd/MM/yyyy hh:mm:ss tt")
        _genFun.ConvertToDate(txtissueDate.Value, IssueDate, "dd/MM/yyyy hh:mm:ss tt")
        ' Equal timestamps also fail, so the issue must come strictly after admission.
        If IssueDate <= AdmitDate Then
            _genFun.RunScript(Me, "ShowError('Error','Issue date cannot be less than admit date');", False)
            Return False
        ElseIf IssueDate > DateTime.Now() Then
            _genFun.RunScript(Me, "ShowError('Error','Issue date cannot be greater than current date');", False)
            Return False
        Else
            ' These checks run only when the date range is valid, and the first failing one ends
            ' validation.
            If Div_Issue_Number.InnerText = "" Then
                _genFun.RunScript(Me, "ShowError('Error','Set Counter for Outlet');", False)
                Return False
            ElseIf HidDocCode.Value = "" Then
                _genFun.RunScript(Me, "ShowError('Warning','Please Select a Doctor');", False)
                txtDoc.Focus()
                Return False
            ElseIf String.IsNullOrEmpty(txtIssuedBy.Value) Then
                _genFun.RunScript(Me, "ShowError('Warning','Please add issued by ');", False)
                txtIssuedBy.Focus()
                Return False
            ElseIf String.IsNullOrEmpty(txtDisAuthority.Value) And
                        (Val(txtdiscount.Value) > 0 And hdnAuthorMand.Value = "Y") Then
                _genFun.RunScript(Me, "ShowError('Warning','Discount authority cannot be blank');", False)
                txtDisAuthority.Focus()
                Return False
            ElseIf txtDisAuthority.Value <> "" And hidDisAuth.Value = "" Then
                _genFun.RunScript(Me, "ShowError('Warning','Select a valid discount authority');", False)
                txtDisAuthority.Focus()
                Return False
            ElseIf String.IsNullOrEmpty(txtDisCateg.Value) And
                        (Val(txtdiscount.Value) > 0 And hdnCategMand.Value = "Y") Then
                _genFun.RunScript(Me, "ShowError('Warning','Discount category cannot be blank');", False)
                txtDisCateg.Focus()
                Return False
            ElseIf txtDisCateg.Value <> "" And hdnDisCategCode.Value = "" Then
                _genFun.RunScript(Me, "ShowError('Warning','Select a valid discount category');", False)
                txtDisCateg.Focus()
                Return False
            ElseIf hidPC_CNTRCODE.Value = "" Then
                _genFun.RunScript(Me, "ShowError('Warning','Set Counter for Outlet');", False)
                txtIssuedBy.Focus()
                Return False
            ElseIf RptMedicine.Items.Count = 0 Then
                _genFun.RunScript(Me, "ShowError('Warning','Please Add a Medicine');", False)
                ' With no item rows, focus goes to txtMedName inside the last control the repeater
                ' holds.
                CType(RptMedicine.Controls(RptMedicine.Controls.Count - 1).Controls(0).FindControl("txtMedName"), HtmlControls.HtmlInputText).Focus()
                Return False
            End If
        End If
        Return True

    End Function

    ''' <summary>
    ''' The removed-mode flag is cleared before the fields, then both repeaters are rebound.
    ''' </summary>
    Sub ClearAllElements()
        hidRemovedMode.Value = ""
        ClearElements()
        FillRepeater()
        FillBatchRepeater()
    End Sub

    Private Sub ShowMessage(ByVal sMessage As String, Optional ByVal bAutoHide As Boolean = True)
        Dim script As String
        ' A new GenFunction instance is made here, not the shared _genFun.
        Dim objComm As New GenFunction
        If sMessage = "" Then
            script = "$('#divMessage').html('').hide();"
        Else
            ' The message is put inside a single-quoted script string as it stands.
            script = "$('#divMessage').html('" & sMessage & "');$('#divMessage').show();"
            ' The delay is 6000 ms, so an auto-hidden message fades after about six seconds.
            If bAutoHide Then script &= "$('#divMessage').delay(6000).fadeOut('slow');"
        End If
        objComm.RunScript(Me, script, False)
    End Sub

    Public Sub FillMasterRepeater()
        ' These seven columns are built first, so if the lookup throws, an empty table with the
        ' expected columns is still bound.
        Dim dtData As New DataTable
        dtData.Columns.Add("Slno")
        dtData.Columns.Add("ReqNo")
        dtData.Columns.Add("IssueNo")
        dtData.Columns.Add("PatientName")
        dtData.Columns.Add("IpNumber")
        dtData.Columns.Add("RequestDate")
        dtData.Columns.Add("Ou_Code")

        ' Stays "N" unless the ShowAlloutlet request value is present and not empty.
        Dim strAllOutletData As String = "N"
        Try
            If Len(Request("ShowAlloutlet")) > 0 Then
                strAllOutletData = Request("ShowAlloutlet")
            End If

            ' The "MM" path reads the patient number from a hidden field, and other paths read it
            ' from the IpNo request value.
            If Request("MenuFrom") = "MM" Then
                dtData = _issuetoPatBll.GetMasterData(hdnouIpno.Value, Session("OutletCode"), strAllOutletData)
            Else
                dtData = _issuetoPatBll.GetMasterData(Request("IpNo"), Session("OutletCode"), strAllOutletData)
            End If
        Catch ex As Exception
            ' The failure is only logged, and the repeater still binds below.
            _genFun.AddToLogFile("Method : " + System.Reflection.MethodInfo.GetCurrentMethod.Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
        RptMasterData.DataSource = dtData
        RptMasterData.DataBind()
    End Sub

End Class
