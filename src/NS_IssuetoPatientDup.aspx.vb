' Code-behind for an inpatient issue page. LoadSpecificRights reads the user's menu rights and
' sets the page controls and hidden flags to match. LoadInpatientInfo fills the patient header.
' RunScript and the _genFun helper queue jQuery that runs once the page loads. The tax hidden
' fields hidTaxReq, hidMhcGst and hfGSTTIpPatient must already hold their values before the rights
' check runs, or tax editing stays off.
Imports System.Data
Imports System.Web.UI
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain

Partial Public Class NS_IssuetoPatientDup
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns True when the rights were applied and False when an exception was logged.
    ''' </summary>
    Private Function LoadSpecificRights() As Boolean
        Dim objBLL As MenuBLL = New MenuBLL()
        Dim dtrightsUser As New DataTable
        Try
            ' The restricted state is applied first: tax description disabled, tax rows and cells
            ' hidden, issuer locked, both flags "N". If no right matches, or the lookup throws,
            ' the page keeps this state.
            RunScript("$('#RptMedicine_txtTaxDesc').attr('disabled', 'disabled');", True)
            Me._genFun.RunScript(Me, " $('.hidTaxFieldtr').css('display', 'none');", True)
            Me._genFun.RunScript(Me, " $('.hidTaxFieldtd').css('display', 'none');", True)
            txtIssuedBy.Disabled = True

            hdnCancelRight.Value = "N"
            hidAllowTax.Value = "N"

            dtrightsUser = objBLL.GetUserMenuData(Session("HoCode"), Session("UserCode"), Session("UserName"), "NS", "S", "")

            If dtrightsUser.Rows.Count > 0 Then
                Dim filerow As DataRow()
                ' A right is granted when any row's CMENU_UNIQUEID equals the code. Rows with
                ' other codes have no effect.
                filerow = dtrightsUser.Select("CMENU_UNIQUEID='ISSUETOPATLOGINCHK'")
                If filerow.Length > 0 Then
                    txtIssuedBy.Disabled = False
                End If

                Dim rowOutPut As DataRow()
                rowOutPut = dtrightsUser.Select("CMENU_UNIQUEID='NSPHBILLCANCEL'")

                If rowOutPut.Length >= 1 Then
                    hdnCancelRight.Value = "Y"
                End If

                Dim rowOutPut1 As DataRow()
                rowOutPut1 = dtrightsUser.Select("CMENU_UNIQUEID='TAXCHANGE'")

                If rowOutPut1.Length >= 1 Then
                    If (hidTaxReq.Value = "Y") Then
                        ' Tax editing needs four things: the TAXCHANGE right, hidTaxReq "Y",
                        ' hidMhcGst "V" or "Y", and hfGSTTIpPatient "Y". Any other combination
                        ' keeps the defaults.
                        If ((hidMhcGst.Value = "V" Or hidMhcGst.Value = "Y") AndAlso hfGSTTIpPatient.Value = "Y") Then

                            RunScript("$('#RptMedicine_txtTaxDesc').removeAttr('disabled');", True)
                            Me._genFun.RunScript(Me, " $('.hidTaxFieldtr').css('display', 'table-row');", True)
                            Me._genFun.RunScript(Me, " $('.hidTaxFieldtd').css('display', 'table-cell');", True)
                            ' Tells the client side that tax may be changed.
                            hidAllowTax.Value = "Y"

                        End If
                    End If

                End If

            End If

            Return True

        Catch ex As Exception
            Dim _genFun As GenFunction = New GenFunction()
            _genFun.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' With addScriptTag set, the script is wrapped so it runs on document ready.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If (addScriptTag) Then
            Script = "$(document).ready(function() {   " & Script & "});"
        End If
        ' The key is the current second plus a random number. Without the random part, several
        ' blocks registered in the same second would share a key, and only the first would be
        ' kept.
        System.Web.UI.ScriptManager.RegisterClientScriptBlock(Me, Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") & CType(Rnd(1500), String), Script, True)
    End Sub

    Private Sub LoadInpatientInfo()
        Try
            Dim objBLL As InPatientBLL = New InPatientBLL()
            Dim dtPtinfo As New DataTable
            ' Expects IpNo and Pt_No in the query string (from the menu, the admission FillPatientInfo
            ' loaded, hidIpNo, and its patient; a refused number leaves it) and at least one info row.
            ' An empty table throws at Rows(0). The catch below logs it, and the remaining labels are left unset.
            Dim ipNo As String = If(Request.QueryString("IpNo"), hidIpNo.Value)
            dtPtinfo = objBLL.GetInPatientInfo(ipNo)
            ' A Pt_No in the query string takes priority over the PT_NO value from the database.
            Div_Patient_ID.InnerText = If(Request.QueryString("Pt_No"), dtPtinfo.Rows(0)("PT_NO"))
            divLbl_IpNo.InnerText = ipNo
            Dim objGen As New GenFunction
            ' The admit date is formatted as day/month/year with a 12-hour time and AM/PM.
            divLbl_AdmitDate.InnerText = objGen.GetDateString(CDate(dtPtinfo.Rows(0)("AdmitDate")), "dd/MM/yyyy hh:mm:ss tt")

            Dim sexAge As String
            ' Builds a fragment like "<span>F/5M 3D</span>". Year, month and day parts appear only
            ' when they are non-null and greater than zero. With YearAge 0, MonthAge 5 and DayAge
            ' 3, the year part is dropped.
            sexAge = "<span>"
            Dim sex As String = dtPtinfo.Rows(0)("SEX")
            sexAge = sexAge + Server.HtmlEncode(sex) + "/"
            If (Not IsDBNull(dtPtinfo.Rows(0)("YearAge")) AndAlso dtPtinfo.Rows(0)("YearAge") > 0) Then
                sexAge = sexAge & dtPtinfo.Rows(0)("YearAge").ToString() & "Y "
            End If

            If (Not IsDBNull(dtPtinfo.Rows(0)("MonthAge")) AndAlso dtPtinfo.Rows(0)("MonthAge") > 0) Then
                sexAge = sexAge + dtPtinfo.Rows(0)("MonthAge").ToString() + "M "
            End If

            If (Not IsDBNull(dtPtinfo.Rows(0)("DayAge")) AndAlso dtPtinfo.Rows(0)("DayAge") > 0) Then
                sexAge = sexAge + dtPtinfo.Rows(0)("DayAge").ToString() + "D"
            End If

            sexAge = sexAge + "</span>"
            ' The name and sex are HTML-encoded. The span markup is not encoded, so it renders as
            ' HTML.
            Div_Patient_Name.InnerHtml = Server.HtmlEncode(Convert.ToString(dtPtinfo.Rows(0)("PatientName"))) & ",    " & sexAge

            divLbl_NursingStation.InnerText = dtPtinfo.Rows(0)("NursingStation")
            divLbl_RoomType.InnerText = dtPtinfo.Rows(0)("RoomType")
            ' A null room description shows as blank, so the cast to text cannot throw here.
            If Not IsDBNull(dtPtinfo.Rows(0)("RMC_DESC")) Then
                Div_Room.InnerText = dtPtinfo.Rows(0)("RMC_DESC")
            Else
                Div_Room.InnerText = ""
            End If
            divLbl_BedNo.InnerText = dtPtinfo.Rows(0)("BedNo")

        Catch ex As Exception
            Dim _genFun As GenFunction = New GenFunction()
            _genFun.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
