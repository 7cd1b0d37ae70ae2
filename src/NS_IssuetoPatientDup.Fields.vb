' Declares the server-side fields for the page's controls, which ASP.NET links to the markup by
' matching each field name to a control ID, plus three helper objects used by the rest of the
' partial class. Declaring the controls WithEvents lets handlers elsewhere in the class attach to
' their events with Handles clauses. Implementing IRequiresSessionState gives the page read-write
' access to session state.
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web.Script.Serialization
Imports System.Web.Services

Partial Public Class NS_IssuetoPatientDup
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' The ScriptManager must be on the page for the UpdatePanel and UpdateProgress below to run
    ''' partial-page (asynchronous) postbacks.
    ''' </summary>
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager
    ''' <summary>
    ''' Shows its template only while an asynchronous postback is in progress.
    ''' </summary>
    Protected WithEvents divLoadMessage As Global.System.Web.UI.UpdateProgress
    ''' <summary>
    ''' Hidden inputs carry values between browser script and server code across postbacks, and
    ''' their Value is always a string, so numbers or flags in them have to be parsed on the server.
    ''' </summary>
    Protected WithEvents hidPatNum As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidTaxReq As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents TaxCalInpatient As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidGstIn As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidAllowTax As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hfreason As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidScStatus As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidScheme As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnActionState As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidRemovedMode As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidPatDoCode As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidPatBedCode As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnMode As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidIpNo As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidSaCode As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidPrevSaletax As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtfinalamt As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents lblcopaybasedon As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents RptMedicine As Global.System.Web.UI.WebControls.Repeater
    Protected WithEvents hidSalesTax As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidSalesCess As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents RptBatchDet As Global.System.Web.UI.WebControls.Repeater
    ''' <summary>
    ''' Unlike the hidden inputs, this is a generic HTML element rather than a form field, so its
    ''' content is not posted back with the form.
    ''' </summary>
    Protected WithEvents hidData As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents hidprevReqNo As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidPrevBmNo As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidEditTax As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidEditCess As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents RptMasterData As Global.System.Web.UI.WebControls.Repeater
    Protected WithEvents lblCreditLimt As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblCreditLimtBal As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btDeleteBillDetl As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnView As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btSave As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btndummy As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnCopayDummy As Global.System.Web.UI.WebControls.Button
    Protected WithEvents BtnCalculate As Global.System.Web.UI.WebControls.Button
    Protected WithEvents BtnRedraw As Global.System.Web.UI.WebControls.Button
    Protected WithEvents LoadPatient As Global.System.Web.UI.WebControls.Button
    Protected WithEvents MsgButton As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Controls inside this panel are re-rendered on asynchronous postbacks without reloading the
    ''' whole page.
    ''' </summary>
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel
    Protected WithEvents name As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtCancelRemarks As Global.System.Web.UI.HtmlControls.HtmlTextArea
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' These fields are created with each page instance, and ASP.NET builds a new page for every
    ''' request. Whatever is put into _DtChildtab is therefore lost between postbacks unless it is
    ''' saved elsewhere, such as in session or view state.
    ''' </summary>
    Dim _genFun As New GenFunction
    Dim _issuetoPatBll As New Cylaza.Mediware.CAS.Domain.IPIssuetoPatientsBLL
    Dim _DtChildtab As New DataTable()

    ''' <summary>
    ''' The field initializers above run as part of this constructor, after the base Page
    ''' constructor.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
