<%@ Page Language="vb" AutoEventWireup="false" Inherits="NS_IssuetoPatientDup" EnableEventValidation="false" %>
<!DOCTYPE html>
<html>
<head>
    <title>Issue to Patient</title>
    <link rel="stylesheet" href="/javascript/jquery-ui/themes/base/all.css" />
    <script src="/javascript/jquery/jquery.min.js"></script>
    <script src="/javascript/jquery-ui/jquery-ui.min.js"></script>
    <script src="NS_IssuetoPatientDup.js"></script>
    <style>
        body { font: 13px sans-serif; margin: 8px; }
        .TitleDisplay { font-size: 16px; font-weight: bold; margin-bottom: 6px; }
        .head span { display: inline-block; min-width: 90px; margin-right: 12px; }
        .head b { margin-right: 4px; }
        table.grid { border-collapse: collapse; margin: 6px 0; }
        table.grid th, table.grid td { border: 1px solid #bbb; padding: 2px 4px; }
        table.grid input[type=text] { width: 70px; }
        .hidden { display: none; }
        .Mandatory { background: #fff7d6; }
        #divMessage { display: none; padding: 6px; margin: 6px 0; border: 1px solid #888; }
        #divMessage.Error { background: #fdd; } #divMessage.Warning { background: #ffd; } #divMessage.Info { background: #dfd; }
        #divDialog { display: none; position: fixed; top: 30%; left: 30%; background: #fff; border: 2px solid #555; padding: 12px; z-index: 10; }
        .totals label { display: inline-block; width: 120px; } .totals input { width: 90px; }
    </style>
</head>
<body>
<form id="form1" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server" EnablePartialRendering="false" />
    <div class="TitleDisplay">Issue to Patient</div>
    <div id="divMessage"></div>
    <div id="divDialog">
        <p id="pDialogText"></p>
        <p id="pOutletAlertMessage" runat="server" class="hidden">The patient is admitted under another outlet. Continue?</p>
        <div id="divReason" class="hidden">Reason for cancelling:<br /><textarea id="txtCancelRemarks" runat="server" rows="3" cols="40"></textarea></div>
        <input type="button" id="btnDialogYes" value="Yes" /> <input type="button" id="btnDialogNo" value="No" />
    </div>
    <div id="divDictionary"></div>
    <asp:UpdateProgress ID="divLoadMessage" runat="server"><ProgressTemplate>Loading…</ProgressTemplate></asp:UpdateProgress>
    <asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate>
    <div class="head">
        <div>Patient No <input type="text" id="txtPatNo" runat="server" /> <input type="button" id="HdnPatSearch" runat="server" class="hidden" value="Search" /></div>
        <div><b>Patient Id</b><span id="Div_Patient_ID" runat="server"></span> <b>Name</b><span id="Div_Patient_Name" runat="server"></span>
            <b>IP No</b><span id="divLbl_IpNo" runat="server"></span> <b>Issue No</b><span id="Div_Issue_Number" runat="server"></span></div>
        <div><b id="Div_Admission_Date" runat="server">Admit Date</b><span id="divLbl_AdmitDate" runat="server"></span>
            <b id="Div_Nursing_Station" runat="server">Nursing Station</b><span id="divLbl_NursingStation" runat="server"></span>
            <b id="Div_Room_Type" runat="server">Room Type</b><span id="divLbl_RoomType" runat="server"></span>
            <b>Room</b><span id="Div_Room" runat="server"></span>
            <b id="Div_Bed_Number" runat="server">Bed</b><span id="divLbl_BedNo" runat="server"></span></div>
        <div>Issue Date <input type="text" id="txtissueDate" runat="server" style="width:170px" />
            <span id="Div_Doctor_Name" runat="server">Doctor</span> <input type="text" id="txtDoc" runat="server" class="Mandatory" />
            Issued By <input type="text" id="txtIssuedBy" runat="server" />
            Type <select id="Seltype" runat="server"><option value="D">Drug</option><option value="S">Surgery</option></select>
            Surgery <input type="text" id="TxtSurType" runat="server" readonly="readonly" /></div>
        <div><input type="checkbox" id="ChkInsurance" runat="server" disabled="disabled" /> Insurance <input type="text" id="txtinsch" runat="server" readonly="readonly" />
            <span id="Div1" runat="server">Customer</span> <input type="text" id="TxtCustomer" runat="server" readonly="readonly" />
            <span id="Div2" runat="server">Scheme</span> <span id="lblscheme" runat="server"></span>
            <span id="lblcopaybasedon" runat="server"></span>
            <span id="lblCreditLimt" runat="server"></span> <span id="lblCreditLimtBal" runat="server"></span>
            <span id="CreditLimtMsg" runat="server"></span></div>
        <div>Discount Authority <input type="text" id="txtDisAuthority" runat="server" />
            <span id="divCategory" runat="server">Discount Category</span> <input type="text" id="txtDisCateg" runat="server" />
            <span id="name" runat="server"></span></div>
    </div>
    <div id="hidData" runat="server">
    <asp:Repeater ID="RptMedicine" runat="server">
        <HeaderTemplate><table class="grid"><tr><th>Sl</th><th>Medicine</th><th>Qty</th><th>Loose</th><th>Amount</th><th>Disc %</th><th>Discount</th>
            <th>Co-pay %</th><th>Co-pay</th><th class="hidTaxFieldtd">Tax</th><th>Tax %</th><th>Cess %</th><th>Tax amt</th><th>Cess amt</th><th></th></tr></HeaderTemplate>
        <ItemTemplate><tr>
            <td><%# Container.DataItem("Slno") %></td><td><%# Container.DataItem("MedDesc") %></td><td><%# Container.DataItem("Qty") %></td>
            <td><%# Container.DataItem("Loose") %></td><td><%# Container.DataItem("TotalAmount") %></td><td><%# Container.DataItem("DiscountPer") %></td>
            <td><%# Container.DataItem("Discount") %></td><td><%# Container.DataItem("Coper") %></td><td><%# Container.DataItem("CopayAmt") %></td>
            <td class="hidTaxFieldtd"><%# Container.DataItem("TaxDesc") %></td><td><%# Container.DataItem("TaxPer") %></td><td><%# Container.DataItem("Cessper") %></td>
            <td><%# Container.DataItem("TaxAmount") %></td><td><%# Container.DataItem("CessAmount") %></td>
            <td><asp:ImageButton ID="imgEdit" runat="server" CssClass="EditImage" ImageUrl="img/edit.svg" AlternateText="Edit" CommandName="EditRow" CommandArgument='<%# Container.DataItem("Slno") %>' />
                <asp:ImageButton ID="ImgDelete" runat="server" CssClass="DelImage" ImageUrl="img/delete.svg" AlternateText="Delete" CommandName="DeleteRow" CommandArgument='<%# Container.DataItem("Slno") %>' />
            <input type="hidden" id="hidslno" runat="server" value='<%# Container.DataItem("Slno") %>' />
            <input type="hidden" id="hidMeddesc" runat="server" value='<%# Container.DataItem("MedDesc") %>' />
            <input type="hidden" id="hidMedCode" runat="server" value='<%# Container.DataItem("MedCode") %>' />
            <input type="hidden" id="hdnQty" runat="server" value='<%# Container.DataItem("Qty") %>' />
            <input type="hidden" id="hdnLoose" runat="server" value='<%# Container.DataItem("Loose") %>' />
            <input type="hidden" id="hdnRemoved" runat="server" value='<%# Container.DataItem("Removed") %>' />
            <input type="hidden" id="hdnOuCode" runat="server" value='<%# Container.DataItem("ou_code") %>' />
            <input type="hidden" id="hidBreakable" runat="server" value='<%# Container.DataItem("Breakable") %>' />
            <input type="hidden" id="hidBreakableQty" runat="server" value='<%# Container.DataItem("BreakableQty") %>' />
            <input type="hidden" id="hidDisc" runat="server" value='<%# Container.DataItem("Discount") %>' />
            <input type="hidden" id="hidDiscper" runat="server" value='<%# Container.DataItem("DiscountPer") %>' />
            <input type="hidden" id="hidCoper" runat="server" value='<%# Container.DataItem("Coper") %>' />
            <input type="hidden" id="hidCopayamt" runat="server" value='<%# Container.DataItem("CopayAmt") %>' />
            <input type="hidden" id="hidStockable" runat="server" value='<%# Container.DataItem("Stockable") %>' />
            <input type="hidden" id="hidBatchRqd" runat="server" value='<%# Container.DataItem("BatchRqd") %>' />
            <input type="hidden" id="hidTotalAmount" runat="server" value='<%# Container.DataItem("TotalAmount") %>' />
            <input type="hidden" id="hidMedTax" runat="server" value='<%# Container.DataItem("MedTax") %>' />
            <input type="hidden" id="hidMedCess" runat="server" value='<%# Container.DataItem("MedCess") %>' />
            <input type="hidden" id="hidBmcSlno" runat="server" value='<%# Container.DataItem("BmcSlno") %>' />
            <input type="hidden" id="hidDocType" runat="server" value='<%# Container.DataItem("DocType") %>' />
            <input type="hidden" id="hidItemSlno" runat="server" value='<%# Container.DataItem("ItemSlno") %>' />
            <input type="hidden" id="hidDocNo" runat="server" value='<%# Container.DataItem("DocNo") %>' />
            <input type="hidden" id="hidItemRefund" runat="server" value='<%# Container.DataItem("ItemRefund") %>' />
            <input type="hidden" id="hidScheme" runat="server" value='<%# Container.DataItem("Scheme") %>' />
            <input type="hidden" id="hidTaxDesc" runat="server" value='<%# Container.DataItem("TaxDesc") %>' />
            <input type="hidden" id="hidTaxPer" runat="server" value='<%# Container.DataItem("TaxPer") %>' />
            <input type="hidden" id="hidCessper" runat="server" value='<%# Container.DataItem("Cessper") %>' />
            <input type="hidden" id="hidTaxAmount" runat="server" value='<%# Container.DataItem("TaxAmount") %>' />
            <input type="hidden" id="hidCessAmount" runat="server" value='<%# Container.DataItem("CessAmount") %>' />
            <input type="hidden" id="hidPatPayTax" runat="server" value='<%# Container.DataItem("PatPayTax") %>' />
            <input type="hidden" id="hidCusPayTax" runat="server" value='<%# Container.DataItem("CusPayTax") %>' />
            <input type="hidden" id="hidCessCh" runat="server" value='<%# Container.DataItem("CessCh") %>' />
            <input type="hidden" id="hidCessCr" runat="server" value='<%# Container.DataItem("CessCr") %>' />
            <input type="hidden" id="hidTaxCode" runat="server" value='<%# Container.DataItem("TaxCode") %>' />
            <input type="hidden" id="hidActTaxCode" runat="server" value='<%# Container.DataItem("ActTaxcode") %>' />
            <asp:Repeater ID="RptAllData" runat="server"><ItemTemplate>
                <input type="hidden" id="hidAMedCode" runat="server" value='<%# Container.DataItem("MedCode") %>' />
                <input type="hidden" id="hidAQty" runat="server" value='<%# Container.DataItem("Qty") %>' />
                <input type="hidden" id="hidALoose" runat="server" value='<%# Container.DataItem("Loose") %>' />
                <input type="hidden" id="hidABatchNo" runat="server" value='<%# Container.DataItem("BatchNo") %>' />
                <input type="hidden" id="hidAPRate" runat="server" value='<%# Container.DataItem("PRate") %>' />
                <input type="hidden" id="hidAAmount" runat="server" value='<%# Container.DataItem("Amount") %>' />
                <input type="hidden" id="hidAExpDate" runat="server" value='<%# Container.DataItem("ExpDate") %>' />
                <input type="hidden" id="hidAPurType" runat="server" value='<%# Container.DataItem("PurType") %>' />
                <input type="hidden" id="hidAMrpType" runat="server" value='<%# Container.DataItem("MrpType") %>' />
                <input type="hidden" id="hidAMrp" runat="server" value='<%# Container.DataItem("Mrp") %>' />
                <input type="hidden" id="hidAActMrp" runat="server" value='<%# Container.DataItem("ActMrp") %>' />
                <input type="hidden" id="hidOriginalMrp" runat="server" value='<%# Container.DataItem("OriginalMrp") %>' />
                <input type="hidden" id="hidAStrip" runat="server" value='<%# Container.DataItem("Strip") %>' />
                <input type="hidden" id="hidAStockable" runat="server" value='<%# Container.DataItem("Stockable") %>' />
                <input type="hidden" id="hidABatchRod" runat="server" value='<%# Container.DataItem("BatchRod") %>' />
                <input type="hidden" id="hidAQoH" runat="server" value='<%# Container.DataItem("QoH") %>' />
                <input type="hidden" id="hidASUCode" runat="server" value='<%# Container.DataItem("SUCode") %>' />
                <input type="hidden" id="hidAItnPack" runat="server" value='<%# Container.DataItem("ItnPack") %>' />
                <input type="hidden" id="hidATxCode" runat="server" value='<%# Container.DataItem("TxCode") %>' />
                <input type="hidden" id="hidAActTxCode" runat="server" value='<%# Container.DataItem("ActTxCode") %>' />
                <input type="hidden" id="hidATxSlaper" runat="server" value='<%# Container.DataItem("TxSlaper") %>' />
                <input type="hidden" id="hidACessper" runat="server" value='<%# Container.DataItem("Cessper") %>' />
                <input type="hidden" id="hidADocDt" runat="server" value='<%# Container.DataItem("DocDt") %>' />
                <input type="hidden" id="hidADocNo" runat="server" value='<%# Container.DataItem("DocNo") %>' />
                <input type="hidden" id="hidADocType" runat="server" value='<%# Container.DataItem("DocType") %>' />
                <input type="hidden" id="hidAItcSlno" runat="server" value='<%# Container.DataItem("ItcSlno") %>' />
                <input type="hidden" id="hidAActQty" runat="server" value='<%# Container.DataItem("ActQty") %>' />
                <input type="hidden" id="hidAActLoose" runat="server" value='<%# Container.DataItem("ActLoose") %>' />
                <input type="hidden" id="hidADisc" runat="server" value='<%# Container.DataItem("Disc") %>' />
                <input type="hidden" id="hidADiscper" runat="server" value='<%# Container.DataItem("Discper") %>' />
                <input type="hidden" id="hidACoper" runat="server" value='<%# Container.DataItem("Coper") %>' />
                <input type="hidden" id="hidACopayment" runat="server" value='<%# Container.DataItem("Copayamt") %>' />
                <input type="hidden" id="hidTaxAmountVal" runat="server" value='<%# Container.DataItem("TaxAmount") %>' />
                <input type="hidden" id="hidCessAmountVal" runat="server" value='<%# Container.DataItem("CessAmount") %>' />
            </ItemTemplate></asp:Repeater></td></tr></ItemTemplate>
        <FooterTemplate><tr id="footerRow">
            <td></td>
            <td><input type="text" id="txtMedName" runat="server" style="width:180px" /></td>
            <td><input type="text" id="TxtQty" runat="server" /></td>
            <td><input type="text" id="txtLoose" runat="server" disabled="disabled" /></td>
            <td></td>
            <td><input type="text" id="txtDiscountPer" runat="server" /></td>
            <td><input type="text" id="txtDiscount" runat="server" /></td>
            <td><input type="text" id="txtCoper" runat="server" /></td>
            <td><input type="text" id="txtcopayment" runat="server" /></td>
            <td class="hidTaxFieldtd"><input type="text" id="txtTaxDesc" runat="server" /></td>
            <td><input type="text" id="txtTaxPer" runat="server" readonly="readonly" /></td>
            <td><input type="text" id="txtCessper" runat="server" readonly="readonly" /></td>
            <td><input type="text" id="txtTaxAmount" runat="server" readonly="readonly" /></td>
            <td><input type="text" id="txtCessAmount" runat="server" readonly="readonly" /></td>
            <td><asp:Button ID="imgAdd" runat="server" Text="Add" CommandName="AddRow" /> <asp:Button ID="imgClear" runat="server" Text="Clear" CommandName="ClearRow" />
            <input type="hidden" id="hidMedCode" runat="server" /><input type="hidden" id="hidStockable" runat="server" />
            <input type="hidden" id="hidQoh" runat="server" /><input type="hidden" id="hidBatchRqd" runat="server" />
            <input type="hidden" id="hidbreakable" runat="server" /><input type="hidden" id="hidbreakableQty" runat="server" />
            <input type="hidden" id="hidAmount" runat="server" /><input type="hidden" id="hidTotalValue" runat="server" />
            <input type="hidden" id="hidTaxAmount" runat="server" /><input type="hidden" id="hidCessAmount" runat="server" />
            <input type="hidden" id="hidTaxCode" runat="server" /><input type="hidden" id="hidActTaxCode" runat="server" />
            <input type="hidden" id="hidTaxDesc" runat="server" /><input type="hidden" id="hidTaxPer" runat="server" />
            <input type="hidden" id="hidTaxVal" runat="server" /><input type="hidden" id="hidCessper" runat="server" />
            <input type="hidden" id="hidFootSlno" runat="server" /><input type="hidden" id="hidFootScheme" runat="server" />
            <input type="hidden" id="hidFootBmcSlno" runat="server" /><input type="hidden" id="hidFootDocType" runat="server" />
            <input type="hidden" id="hidFootItemSlno" runat="server" /><input type="hidden" id="hidFootDocNo" runat="server" /></td>
        </tr></table></FooterTemplate>
    </asp:Repeater>
    <script>aliasFooterIds();</script>
    <asp:Repeater ID="RptBatchDet" runat="server">
        <HeaderTemplate><table class="grid"><tr><th></th><th>Batch</th><th>Expiry</th><th>Qty</th><th>Loose</th><th>Unit</th><th>Rate</th><th>Amount</th>
            <th>Discount</th><th>Tax</th><th>Cess</th></tr></HeaderTemplate>
        <ItemTemplate><tr>
            <td><input type="checkbox" id="chksel" runat="server" class="chksel" /></td>
            <td><asp:Label ID="LblBBatchCode" runat="server" Text='<%# Container.DataItem("BatchCode") %>' /></td>
            <td><asp:Label ID="LblBExpiryDate" runat="server" Text='<%# Container.DataItem("BExpDate") %>' /></td>
            <td><input type="text" id="TxtBQty" runat="server" readonly="readonly" value='<%# Container.DataItem("BQty") %>' /></td>
            <td><input type="text" id="TxtBLoose" runat="server" readonly="readonly" value='<%# Container.DataItem("BLoose") %>' /></td>
            <td><%# Container.DataItem("BType") %></td>
            <td><asp:Label ID="LblBMrp" runat="server" Text='<%# Container.DataItem("BMrp") %>' /></td>
            <td><asp:Label ID="LblBAmount" runat="server" Text='<%# Container.DataItem("BAmount") %>' />
                <input type="text" id="TxtBAmount" runat="server" class="hidden" value='<%# Container.DataItem("BAmount") %>' /></td>
            <td><input type="text" id="TxtBdisc" runat="server" readonly="readonly" value='<%# Container.DataItem("BDisc") %>' /></td>
            <td><input type="text" id="txtTaxAmount" runat="server" readonly="readonly" value='<%# Container.DataItem("TaxAmountVal") %>' /></td>
            <td><input type="text" id="txtCessAmount" runat="server" readonly="readonly" value='<%# Container.DataItem("CessAmountVal") %>' />
            <input type="hidden" id="hidBMRP" runat="server" value='<%# Container.DataItem("BMrp") %>' />
            <input type="hidden" id="hidBOrgMrp" runat="server" value='<%# Container.DataItem("BOrgMrp") %>' />
            <input type="hidden" id="hidBActQty" runat="server" value='<%# Container.DataItem("BActQty") %>' />
            <input type="hidden" id="hidBActLoose" runat="server" value='<%# Container.DataItem("BActLoose") %>' />
            <input type="hidden" id="hidPRate" runat="server" value='<%# Container.DataItem("BPRate") %>' />
            <input type="hidden" id="hidPurType" runat="server" value='<%# Container.DataItem("BPurType") %>' />
            <input type="hidden" id="hidMrpType" runat="server" value='<%# Container.DataItem("BMrpType") %>' />
            <input type="hidden" id="hidStrip" runat="server" value='<%# Container.DataItem("BStrip") %>' />
            <input type="hidden" id="hidStockable" runat="server" value='<%# Container.DataItem("BStockable") %>' />
            <input type="hidden" id="hidBatchRod" runat="server" value='<%# Container.DataItem("BBatchRod") %>' />
            <input type="hidden" id="hidQoH" runat="server" value='<%# Container.DataItem("BQoH") %>' />
            <input type="hidden" id="hidSUCode" runat="server" value='<%# Container.DataItem("BSUCode") %>' />
            <input type="hidden" id="hidItnPack" runat="server" value='<%# Container.DataItem("BItnPack") %>' />
            <input type="hidden" id="hidTxCode" runat="server" value='<%# Container.DataItem("BTxCode") %>' />
            <input type="hidden" id="hidAActTxCode" runat="server" value='<%# Container.DataItem("BActTxCode") %>' />
            <input type="hidden" id="hidTxSlaper" runat="server" value='<%# Container.DataItem("BTxSlaper") %>' />
            <input type="hidden" id="hidCessper" runat="server" value='<%# Container.DataItem("BCessper") %>' />
            <input type="hidden" id="hidDocDt" runat="server" value='<%# Container.DataItem("BDocDt") %>' />
            <input type="hidden" id="hidDocNo" runat="server" value='<%# Container.DataItem("BDocNo") %>' />
            <input type="hidden" id="hidDocType" runat="server" value='<%# Container.DataItem("BDocType") %>' />
            <input type="hidden" id="hidItecSlno" runat="server" value='<%# Container.DataItem("BItcSlno") %>' /></td>
        </tr></ItemTemplate>
        <FooterTemplate></table></FooterTemplate>
    </asp:Repeater>
    </div>
    <asp:Repeater ID="RptMasterData" runat="server" Visible="false">
        <HeaderTemplate><table class="grid"><tr><th>Sl</th><th>Issue No</th><th>Request No</th><th>Date</th><th>Patient</th><th>IP No</th><th></th></tr></HeaderTemplate>
        <ItemTemplate><tr>
            <td><%# Container.DataItem("Slno") %></td><td><%# Container.DataItem("IssueNo") %></td><td><%# Container.DataItem("ReqNo") %></td>
            <td><asp:Label ID="lblBMD_DATE" runat="server" Text='<%# Container.DataItem("RequestDate") %>' /></td>
            <td><%# Server.HtmlEncode(Container.DataItem("PatientName")) %></td><td><%# Container.DataItem("IpNumber") %></td>
            <td><asp:ImageButton ID="imgView" runat="server" ImageUrl="img/view.svg" AlternateText="View" CommandName="ViewEntry"
                    data-req='<%# Container.DataItem("ReqNo") %>' data-imno='<%# Container.DataItem("IssueNo") %>' />
                <asp:ImageButton ID="imgDelete" runat="server" CssClass="DelImage" ImageUrl="img/delete.svg" AlternateText="Delete" CommandName="DeleteEntry"
                    CommandArgument='<%# Container.DataItem("Slno") %>' data-req='<%# Container.DataItem("ReqNo") %>' data-imno='<%# Container.DataItem("IssueNo") %>' />
            <input type="hidden" id="HidItSlno" runat="server" value='<%# Container.DataItem("Slno") %>' />
            <input type="hidden" id="hidOuCode" runat="server" value='<%# Container.DataItem("Ou_Code") %>' />
            <input type="hidden" id="hidBillRefund" runat="server" value='<%# Container.DataItem("BillRefund") %>' />
            <input type="hidden" id="hiditemremoved" runat="server" value="0" />
            <input type="hidden" id="hidissuedPer" runat="server" value='<%# Container.DataItem("IssuedPer") %>' />
            <input type="hidden" id="hidSurType" runat="server" value='<%# Container.DataItem("SurType") %>' />
            <input type="hidden" id="hidSurCode" runat="server" value='<%# Container.DataItem("SurCode") %>' />
            <input type="hidden" id="hidSurName" runat="server" value='<%# Container.DataItem("SurName") %>' />
            <input type="hidden" id="hidDisAuthCode" runat="server" value='<%# Container.DataItem("DisAuthCode") %>' />
            <input type="hidden" id="hidDisAuthName" runat="server" value='<%# Container.DataItem("DisAuthName") %>' />
            <input type="hidden" id="hidDisCategCode" runat="server" value='<%# Container.DataItem("DisCategCode") %>' />
            <input type="hidden" id="hidDisCategory" runat="server" value='<%# Container.DataItem("DisCategory") %>' />
            <input type="hidden" id="hidsdoccode" runat="server" value='<%# Container.DataItem("DocCode") %>' />
            <input type="hidden" id="hidsdocname" runat="server" value='<%# Container.DataItem("DocName") %>' /></td>
        </tr></ItemTemplate>
        <FooterTemplate></table></FooterTemplate>
    </asp:Repeater>
    <div id="SummaryDiv" runat="server" class="totals">
        <div><label>Gross</label><input type="text" id="txtgrosssales" runat="server" readonly="readonly" value="0.00" />
            <label>Discount</label><input type="text" id="txtdiscount" runat="server" readonly="readonly" value="0.00" />
            <label>Net</label><input type="text" id="txtnetsales" runat="server" readonly="readonly" value="0.00" />
            <label><asp:Label ID="lblSales" runat="server" Text="Sales Tax" /></label><input type="text" id="txtsalestax" runat="server" readonly="readonly" value="0.00" />
            <label>Cess</label><input type="text" id="txtcess" runat="server" readonly="readonly" value="0.00" />
            <label>Final Amount</label><input type="text" id="txtfinalamt" runat="server" readonly="readonly" value="0.00" /></div>
        <div><label>Non-insured</label><input type="text" id="txtnoninsured" runat="server" readonly="readonly" value="0.00" />
            <label>Co-payment</label><input type="text" id="txtcopayment" runat="server" readonly="readonly" value="0.00" />
            <label>Patient Payable</label><input type="text" id="txtpatpayable" runat="server" readonly="readonly" value="0.00" />
            <label>Credit</label><input type="text" id="txtcredit" runat="server" readonly="readonly" value="0.00" /></div>
        <div class="hidTaxFieldtr"><label>Patient Tax</label><input type="text" id="PatPayTax" runat="server" readonly="readonly" value="0.00" />
            <label>Patient Cess</label><input type="text" id="txtCessCh" runat="server" readonly="readonly" value="0.00" />
            <label>Customer Tax</label><input type="text" id="CusPayTax" runat="server" readonly="readonly" value="0.00" />
            <label>Customer Cess</label><input type="text" id="txtCessCr" runat="server" readonly="readonly" value="0.00" /></div>
        <div><label>Patient Total</label><input type="text" id="totPatPayAmount" runat="server" readonly="readonly" value="0.00" />
            <label>Customer Total</label><input type="text" id="totCusPayAmount" runat="server" readonly="readonly" value="0.00" /></div>
    </div>
    <div>
        <asp:Button ID="btSave" runat="server" Text="Save" OnClientClick="return SaveIssue();" />
        <asp:Button ID="BtnView" runat="server" Text="View Previous" />
        <input type="button" id="btDeleteBillDetl" runat="server" class="hidden" value="Save" />
        <span class="hidden"><asp:Button ID="btndummy" runat="server" /><asp:Button ID="btnCopayDummy" runat="server" /><asp:Button ID="BtnCalculate" runat="server" />
        <asp:Button ID="BtnRedraw" runat="server" /><asp:Button ID="LoadPatient" runat="server" /><asp:Button ID="MsgButton" runat="server" /></span>
    </div>
    <input type="hidden" id="hidPatNum" runat="server" /><input type="hidden" id="hidTaxReq" runat="server" /><input type="hidden" id="TaxCalInpatient" runat="server" />
    <input type="hidden" id="hidGstIn" runat="server" /><input type="hidden" id="hidAllowTax" runat="server" /><input type="hidden" id="hfreason" runat="server" />
    <input type="hidden" id="hidScStatus" runat="server" /><input type="hidden" id="hidScheme" runat="server" /><input type="hidden" id="hdnActionState" runat="server" />
    <input type="hidden" id="hidRemovedMode" runat="server" /><input type="hidden" id="hidPatDoCode" runat="server" /><input type="hidden" id="hidPatBedCode" runat="server" />
    <input type="hidden" id="hdnMode" runat="server" /><input type="hidden" id="hidIpNo" runat="server" /><input type="hidden" id="hidSaCode" runat="server" />
    <input type="hidden" id="hidPrevSaletax" runat="server" /><input type="hidden" id="hidSalesTax" runat="server" /><input type="hidden" id="hidSalesCess" runat="server" />
    <input type="hidden" id="hidprevReqNo" runat="server" /><input type="hidden" id="hidPrevBmNo" runat="server" /><input type="hidden" id="hidEditTax" runat="server" />
    <input type="hidden" id="hidEditCess" runat="server" /><input type="hidden" id="hidMhcGst" runat="server" /><input type="hidden" id="hidTaxOnNet" runat="server" />
    <input type="hidden" id="hfmhcode" runat="server" /><input type="hidden" id="hdndecimalcount" runat="server" /><input type="hidden" id="hfGSTTIpPatient" runat="server" />
    <input type="hidden" id="hdnmhcNillTaxCode" runat="server" /><input type="hidden" id="hdnMhcNillTaxDesc" runat="server" /><input type="hidden" id="hidInhouse" runat="server" />
    <input type="hidden" id="hidPtCode" runat="server" /><input type="hidden" id="hidPtcSex" runat="server" /><input type="hidden" id="hidAddress1" runat="server" />
    <input type="hidden" id="hidAddress2" runat="server" /><input type="hidden" id="hidpatName" runat="server" /><input type="hidden" id="hidCuCode" runat="server" />
    <input type="hidden" id="hidScCode" runat="server" /><input type="hidden" id="hidcopaybasedon" runat="server" /><input type="hidden" id="hidCoparPer" runat="server" />
    <input type="hidden" id="hidITCODE" runat="server" /><input type="hidden" id="hidins_slno" runat="server" /><input type="hidden" id="hidPC_CNTRCODE" runat="server" />
    <input type="hidden" id="HidCrLmtPntNo" runat="server" /><input type="hidden" id="hdnouIpno" runat="server" /><input type="hidden" id="hdnQtyLse" runat="server" />
    <input type="hidden" id="hdnOutletContinue" runat="server" value="N" /><input type="hidden" id="hdnAuthorMand" runat="server" /><input type="hidden" id="hdnCategMand" runat="server" />
    <input type="hidden" id="hdnCancelRight" runat="server" /><input type="hidden" id="hdnAdmitDays" runat="server" /><input type="hidden" id="hdnAdmitTime" runat="server" />
    <input type="hidden" id="hdnAdmitdate" runat="server" /><input type="hidden" id="hdnMaxView" runat="server" /><input type="hidden" id="hdntaxChanged" runat="server" />
    <input type="hidden" id="hidDisAuth" runat="server" /><input type="hidden" id="HidDocCode" runat="server" /><input type="hidden" id="hdnDisCategCode" runat="server" />
    <input type="hidden" id="hidTypeCode" runat="server" /><input type="hidden" id="hidSurCode" runat="server" /><input type="hidden" id="hidPrevGross" runat="server" />
    <input type="hidden" id="hidPrevDiscount" runat="server" />
    </ContentTemplate></asp:UpdatePanel>
</form>
</body>
</html>
