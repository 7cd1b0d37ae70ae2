<%@ WebHandler Language="VB" Class="Lookup" %>
' The page's look-ups (medicine, doctor, discount authority and category, surgery, tax): the entries
' whose name contains the typed term, as JSON for the jQuery UI autocomplete.
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Web
Imports System.Web.Script.Serialization
Imports Cylaza.Mediware.CAS.Core

Public Class Lookup
    Implements IHttpHandler, SessionState.IReadOnlySessionState

    Private Shared ReadOnly Queries As New Dictionary(Of String, String) From {
        {"med", "SELECT m.it_code AS code, m.itc_desc AS label, m.mcc_stockable AS stockable, m.mcc_batchrqd AS batchrqd, " &
                "m.itc_breakable AS breakable, m.itn_breakqty AS breakqty, coalesce(sum(s.itn_qty), 0) AS qoh, max(s.itn_mrp) AS amount " &
                "FROM medicine m LEFT JOIN stock s ON s.it_code = m.it_code AND s.ou_code = @p1 WHERE m.itc_desc ILIKE @p0 " &
                "GROUP BY m.it_code ORDER BY m.itc_desc"},
        {"doc", "SELECT do_code AS code, do_name AS label FROM doctor WHERE do_name ILIKE @p0 ORDER BY do_name"},
        {"disauth", "SELECT da_code AS code, dac_desc AS label FROM dis_authority WHERE dac_desc ILIKE @p0 ORDER BY dac_desc"},
        {"discateg", "SELECT dc_code AS code, dcc_desc AS label FROM dis_category WHERE dcc_desc ILIKE @p0 ORDER BY dcc_desc"},
        {"surgery", "SELECT sr_code AS code, src_desc AS label FROM surgery WHERE src_desc ILIKE @p0 ORDER BY src_desc"},
        {"tax", "SELECT tx_code AS code, txc_desc AS label, txn_salper AS taxper, txn_cessper AS cessper FROM tax WHERE txc_desc ILIKE @p0 ORDER BY txc_desc"}}

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim items As New List(Of Dictionary(Of String, Object))
        Dim table As DataTable = DataAccess.GetTable(Queries(context.Request("kind")), "%" & context.Request("term") & "%",
                                                     Convert.ToString(context.Session("OutletCode")))
        For Each row As DataRow In table.Rows
            Dim item As New Dictionary(Of String, Object)
            For Each column As DataColumn In table.Columns
                item(column.ColumnName) = If(row.IsNull(column), "", row(column))
            Next
            items.Add(item)
        Next
        context.Response.ContentType = "application/json"
        context.Response.Write(New JavaScriptSerializer().Serialize(items))
    End Sub

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

End Class
