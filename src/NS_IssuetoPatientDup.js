// Client script of NS_IssuetoPatientDup.aspx: the functions its server code calls, and the wiring of
// its look-ups and hidden buttons.

// Mono renders the entry row's controls as RptMedicine_ctlNN_X; the page's scripts reach them as RptMedicine_X.
function aliasFooterIds() {
    $('#footerRow [id^=RptMedicine_ctl]').each(function () { this.id = this.id.replace(/^RptMedicine_ctl\d+_/, 'RptMedicine_'); });
}

function num(selector) { var v = parseFloat($(selector).val()); return isNaN(v) ? 0 : v; }
function decimals() { var d = parseInt($('#hdndecimalcount').val(), 10); return isNaN(d) ? 2 : d; }

function ShowError(kind, text) {
    $(function () {
        $('#divMessage').attr('class', kind).text(text).show();
    });
}

// A dialog with Yes and No; onYes / onNo run on the answer.
function askUser(text, onYes, onNo) {
    $('#pDialogText').text(text);
    $('#btnDialogYes').off('click').on('click', function () { $('#divDialog').hide(); onYes(); });
    $('#btnDialogNo').off('click').on('click', function () { $('#divDialog').hide(); if (onNo) onNo(); });
    $('#divDialog').show();
}

function UserMsgBox(text, title) {
    $(function () {
        askUser(title + ': ' + text, function () { $('#MsgButton').click(); }, function () { $('#hdnActionState').val(''); });
    });
}

function OutLetAlert() {
    $(function () {
        askUser($('#pOutletAlertMessage').text(), function () { $('#hdnOutletContinue').val('Y'); $('#HdnPatSearch').click(); });
    });
}

function LoadDatePicker() {
    $('#txtissueDate').datepicker({
        dateFormat: 'dd/mm/yy',
        beforeShow: function (input) { $(input).data('time', input.value.substring(10)); },
        onSelect: function (date) { this.value = date + $(this).data('time'); }
    });
}

// An issue opened for viewing: its entry row cannot be used.
function DisableItems() {
    $(function () {
        $('#footerRow :input').attr('disabled', 'disabled');
        $('.EditImage').hide();
    });
}

function ValidateBreakable() {
    if ($('#RptMedicine_hidbreakable').val() === 'Y') {
        $('#RptMedicine_txtLoose').removeAttr('disabled');
    } else {
        $('#RptMedicine_txtLoose').val('').attr('disabled', 'disabled');
    }
}

// Spreads the entry row's discount over the ticked batches and fills the row's amount, tax and cess.
function DiscountCalculation() {
    var d = decimals(), rows = $('.chksel:checked').closest('tr'), total = 0;
    rows.each(function () { total += num($(this).find('[id$=_TxtBAmount]')); });
    var discount = num('#RptMedicine_txtDiscount');
    if (num('#RptMedicine_txtDiscountPer') > 0) {
        discount = total * num('#RptMedicine_txtDiscountPer') / 100;
        $('#RptMedicine_txtDiscount').val(discount.toFixed(d));
    }
    var left = parseFloat(discount.toFixed(d)), tax = 0, cess = 0;
    rows.each(function (i) {
        var amount = num($(this).find('[id$=_TxtBAmount]'));
        var share = i === rows.length - 1 ? left : parseFloat((total > 0 ? discount * amount / total : 0).toFixed(d));
        left -= share;
        var base = $('#hidTaxOnNet').val() === 'Y' ? amount - share : amount;
        var rowTax = base * num($(this).find('[id$=_hidTxSlaper]')) / 100;
        var rowCess = rowTax > 0 ? base * num($(this).find('[id$=_hidCessper]')) / 100 : 0;
        $(this).find('[id$=_TxtBdisc]').val(share.toFixed(d));
        $(this).find('[id$=_txtTaxAmount]').val(rowTax.toFixed(d));
        $(this).find('[id$=_txtCessAmount]').val(rowCess.toFixed(d));
        tax += rowTax; cess += rowCess;
    });
    $('#RptMedicine_hidTotalValue').val(total.toFixed(d));
    $('#RptMedicine_hidTaxAmount, #RptMedicine_txtTaxAmount').val(tax.toFixed(d));
    $('#RptMedicine_hidCessAmount, #RptMedicine_txtCessAmount').val(cess.toFixed(d));
}

// The entry row's co-pay: txtCoper % of the gross (G), of the amount after discount (D), else of the net with tax.
function Copaycalculation() {
    var gross = num('#RptMedicine_hidTotalValue'), basedOn = $('#hidcopaybasedon').val(), base = gross - num('#RptMedicine_txtDiscount');
    if (basedOn === 'G') base = gross;
    else if (basedOn !== 'D') base += num('#RptMedicine_hidTaxAmount') + num('#RptMedicine_hidCessAmount');
    $('#RptMedicine_txtcopayment').val((base * num('#RptMedicine_txtCoper') / 100).toFixed(decimals()));
}

function focendtxt() {
    var el = document.activeElement;
    if (el && el.setSelectionRange && el.type === 'text') { el.setSelectionRange(el.value.length, el.value.length); }
}

function SetDecimal() {
    $('.totals input[type=text]').each(function () { this.value = num(this).toFixed(decimals()); });
}

// Save: a cancelled issue (hidRemovedMode "R") first asks for the reason.
function SaveIssue() {
    if ($('#hidRemovedMode').val() === 'R') {
        $('#divReason').show();
        askUser('Cancel this issue?', function () {
            $('#hfreason').val($('#txtCancelRemarks').val());
            $('#divReason').hide();
            $('#btDeleteBillDetl').click();
        }, function () { $('#divReason').hide(); });
    } else {
        $('#btDeleteBillDetl').click();
    }
    return false;
}

// A jQuery UI look-up on a text box from Lookup.ashx; a pick fills the box and calls onPick with the item,
// typing clears the code field.
function lookup(box, kind, codeField, onPick) {
    $(box).autocomplete({
        minLength: 1,
        source: function (request, response) { $.getJSON('Lookup.ashx', { kind: kind, term: request.term }, response); },
        select: function (event, ui) { $(box).val(ui.item.label); $(codeField).val(ui.item.code); if (onPick) onPick(ui.item); return false; }
    }).on('input', function () { $(codeField).val(''); });
}

$(function () {
    lookup('#txtDoc', 'doc', '#HidDocCode');
    lookup('#txtDisAuthority', 'disauth', '#hidDisAuth');
    lookup('#txtDisCateg', 'discateg', '#hdnDisCategCode');
    lookup('#TxtSurType', 'surgery', '#hidSurCode');
    lookup('#RptMedicine_txtMedName', 'med', '#RptMedicine_hidMedCode', function (item) {
        $('#RptMedicine_hidStockable').val(item.stockable);
        $('#RptMedicine_hidQoh').val(item.qoh);
        $('#RptMedicine_hidBatchRqd').val(item.batchrqd);
        $('#RptMedicine_hidbreakable').val(item.breakable);
        $('#RptMedicine_hidbreakableQty').val(item.breakqty);
        $('#RptMedicine_hidAmount').val(item.amount);
        $('#hidITCODE').val(item.code);
        $('#btnCopayDummy').click();
    });
    // A picked tax fills the row's fields that AddRow reads, and prices an entered quantity's batches again.
    lookup('#RptMedicine_txtTaxDesc', 'tax', '#RptMedicine_hidTaxCode', function (item) {
        $('#RptMedicine_txtTaxPer, #RptMedicine_hidTaxPer').val(item.taxper);
        $('#RptMedicine_txtCessper, #RptMedicine_hidCessper').val(item.cessper);
        $('#RptMedicine_hidTaxDesc').val(item.label);
        $('#hdntaxChanged').val('Y');
        if ($('#RptMedicine_TxtQty').val() || $('#RptMedicine_txtLoose').val()) $('#btndummy').click();
    });
    $('#txtPatNo').on('change', function () { $('#HdnPatSearch').click(); });
    $('#RptMedicine_TxtQty, #RptMedicine_txtLoose').on('change', function () { $('#btndummy').click(); });
    $('#RptMedicine_txtDiscount, #RptMedicine_txtDiscountPer').on('keyup', function () {
        if (this.id === 'RptMedicine_txtDiscount') $('#RptMedicine_txtDiscountPer').val('');
        DiscountCalculation(); Copaycalculation();
    });
    $('#RptMedicine_txtCoper').on('keyup', Copaycalculation);
    $('.chksel').on('change', function () { DiscountCalculation(); Copaycalculation(); });
    $('#Seltype').on('change', function () { $('#BtnRedraw').click(); });
});
