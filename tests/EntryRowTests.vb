''' <summary>Picking a medicine and a quantity, scheme co-pay, adding, editing, clearing and deleting rows, the issue type.</summary>
Public Class EntryRowTests

    ''' <summary>
    ''' Collects, in page order, the posted value of each field whose name ends with the suffix.
    ''' </summary>
    Private Shared Function Values(ByVal page As PageSession, ByVal suffix As String) As String()
        Return page.AllNamed(suffix).Select(Function(n) page.Form(n)).ToArray()
    End Function

    <Fact>
    Public Sub AQuantityIsSpreadOverTheBatchesInOrder()
        Dim page As PageSession = PageSession.Ward(1)
        page.PickMedicine("M001")
        page.TypeQuantity("5")
        ' The 5 units fill the first batch's 3, and the remaining 2 come from the next batch. Both
        ' batches are ticked.
        Assert.Equal({"3", "2"}, Values(page, "TxtBQty"))
        Assert.Equal({"on", "on"}, Values(page, "chksel"))
        ' At 1.98 a unit, 3 units cost 5.94 and 2 units cost 3.96.
        Assert.Equal({5.94, 3.96}, Values(page, "TxtBAmount").Select(Function(v) Math.Round(Val(v), 2)))
        ' These are 12% of each batch amount (0.7128 and 0.4752), rounded to three places.
        Assert.Equal({"0.713", "0.475"}, {page.Rendered("RptBatchDet$ctl01$txtTaxAmount"), page.Rendered("RptBatchDet$ctl02$txtTaxAmount")})
        ' These are 1% of each batch amount (0.0594 and 0.0396).
        Assert.Equal({"0.059", "0.040"}, {page.Rendered("RptBatchDet$ctl01$txtCessAmount"), page.Rendered("RptBatchDet$ctl02$txtCessAmount")})

        ' Tax on the gross amount (not on net) takes each batch's whole amount too.
        PageSession.SiteExecute("UPDATE hospital SET mhc_taxonnet = 'N'")
        Try
            page.TypeQuantity("5")
            Assert.Equal({"0.713", "0.475"}, {page.Rendered("RptBatchDet$ctl01$txtTaxAmount"), page.Rendered("RptBatchDet$ctl02$txtTaxAmount")})
            Assert.Equal({"0.059", "0.040"}, {page.Rendered("RptBatchDet$ctl01$txtCessAmount"), page.Rendered("RptBatchDet$ctl02$txtCessAmount")})
        Finally
            PageSession.SiteExecute("UPDATE hospital SET mhc_taxonnet = 'Y'")
        End Try
    End Sub

    <Fact>
    Public Sub LooseUnitsAndEachRateTypeArePriced()
        Dim page As PageSession = PageSession.Ward(1)
        page.PickMedicine("M004")
        ' Quantity 6 with 5 loose units spreads as 5 whole from the first batch, then 1 whole and
        ' 5 loose from the second.
        page.TypeQuantity("6", "5")
        Assert.Equal({"5", "1"}, Values(page, "TxtBQty"))
        Assert.Equal({"0", "5"}, Values(page, "TxtBLoose"))
        ' The second batch's loose units are priced at a tenth of the 49.55 whole-unit rate.
        Assert.Equal(49.55 + 5 * 4.955, Val(page.Form(page.AllNamed("TxtBAmount")(1))), 6)
        page.PickMedicine("M002")
        page.TypeQuantity("3")
        ' M002 is 5 a unit, so 3 units cost 15. M003 is 3 a unit, so 4 units cost 12.
        Assert.Equal(15, Val(page.Form(page.AllNamed("TxtBAmount")(0))), 6)
        page.PickMedicine("M003")
        page.TypeQuantity("4")
        Assert.Equal(12, Val(page.Form(page.AllNamed("TxtBAmount")(0))), 6)
    End Sub

    <Fact>
    Public Sub StockThatCannotServeTheQuantityIsRefused()
        Dim page As PageSession = PageSession.Ward(1)
        ' Each message maps to a medicine, a quantity and, where one is given, a loose quantity
        ' that should trigger it.
        Dim refusals As New Dictionary(Of String, String()) From {
            {"Stock Not Available", {"M001", "99", Nothing}}, {"Qty is greater than breakable qty", {"M004", "", "11"}},
            {"Rate cannot be zero", {"M006", "1", Nothing}}, {"Expired Medicine", {"M005", "1", Nothing}}, {"Stock Not Found", {"M007", "1", Nothing}}}
        For Each refusal In refusals
            page.PickMedicine(refusal.Value(0))
            page.TypeQuantity(refusal.Value(1), refusal.Value(2))
            Assert.Contains("ShowError('Warning','" & refusal.Key & "')", page.Html)
        Next
        ' After all these refusals no medicine is left picked.
        Assert.Equal("", page.Form(page.Named("hidMedCode")))
    End Sub

    ''' <summary>Runs the action and waits for the page it posts back to.</summary>
    Private Shared Sub PostBack(ByVal browser As ChromeDriver, ByVal action As Action)
        ' The current html element is captured first, so the page that replaces it can be
        ' recognised.
        Dim before As IWebElement = browser.FindElement(By.TagName("html"))
        action()
        Dim wait As New WebDriverWait(browser, TimeSpan.FromSeconds(20)) With {.Message = "The page did not post back"}
        ' The old element goes stale once the page reloads, so lookups that fail that way count as
        ' "not yet" instead of ending the wait.
        wait.IgnoreExceptionTypes(GetType(StaleElementReferenceException))
        ' The wait ends when the html element found differs from the captured one, meaning a new
        ' document has loaded. It gives up after 20 seconds.
        wait.Until(Function(d) d.FindElement(By.TagName("html")).Equals(before) = False)
    End Sub

    ''' <summary>Types into an emptied look-up box and picks its first entry, whose script posts back.</summary>
    Private Shared Sub PickFromLookup(ByVal browser As ChromeDriver, ByVal box As String, ByVal typed As String)
        browser.FindElement(By.Id(box)).Clear()
        browser.FindElement(By.Id(box)).SendKeys(typed)
        ' Until keeps polling while FirstOrDefault gives Nothing, and so waits for the first
        ' visible autocomplete entry.
        Dim entry As IWebElement = New WebDriverWait(browser, TimeSpan.FromSeconds(10)).Until(Function(d) d.FindElements(By.CssSelector(".ui-menu-item")).FirstOrDefault(Function(e) e.Displayed))
        PostBack(browser, Sub() entry.Click())
    End Sub

    <Fact>
    Public Sub ATaxPickedInTheBrowserIsCarriedIntoTheBatchesTheRowAndTheSave()
        Dim options As New ChromeOptions With {.BinaryLocation = "/usr/bin/chromium"}
        options.AddArguments("--headless", "--no-sandbox", "--disable-gpu", "--disable-dev-shm-usage", "--no-first-run",
                             "--disable-background-networking", "--disable-component-update", "--disable-sync")
        Using browser As New ChromeDriver(ChromeDriverService.CreateDefaultService("/usr/bin", "chromedriver"), options)
            ' The ward page opens for patient PT000001, admission IP000001, the admission date and
            ' doctor D01. Signing in then posts back to it.
            browser.Navigate().GoToUrl(PageSession.Site & String.Format(PageSession.WardPage, "PT000001", "IP000001", "01/12/2026", "D01"))
            PostBack(browser, Sub() browser.FindElement(By.Id("SignInButton")).Click())
            PickFromLookup(browser, "RptMedicine_txtMedName", "Cetirizine")
            ' The Tab after the quantity triggers the postback that spreads the quantity over the
            ' batches.
            PostBack(browser, Sub() browser.FindElement(By.Id("RptMedicine_TxtQty")).SendKeys("3" & Keys.Tab))
            ' The default tax here is 1.62, which is 18% of a 9 amount. GST 5 brings it to 0.45,
            ' which is 5% of the same 9.
            Assert.Equal("1.62", browser.FindElement(By.Id("RptBatchDet_ctl01_txtTaxAmount")).GetAttribute("value"))
            PickFromLookup(browser, "RptMedicine_txtTaxDesc", "GST 5")
            Assert.Equal("0.45", browser.FindElement(By.Id("RptBatchDet_ctl01_txtTaxAmount")).GetAttribute("value"))
            ' Adding the row must copy the picked tax into the row's hidden fields, not the
            ' medicine's default tax.
            PostBack(browser, Sub() browser.FindElement(By.Id("RptMedicine_imgAdd")).Click())
            Assert.Equal({"G5", "GST 5%", "5", "0"}, {"hidTaxCode", "hidTaxDesc", "hidTaxPer", "hidCessper"}.Select(
                         Function(field) browser.FindElement(By.Id("RptMedicine_ctl01_" & field)).GetAttribute("value")))
            ' The issue number is read before saving, because the saved issue is found by it
            ' afterwards.
            Dim issueNo As String = browser.FindElement(By.Id("Div_Issue_Number")).Text
            PostBack(browser, Sub() browser.FindElement(By.Id("btSave")).Click())
            Assert.Equal("G5 5.00", PageSession.SiteValue("SELECT d.tx_code || ' ' || d.txn_salper FROM issue_detail d " &
                                                          "JOIN issue_header h ON h.req_no = d.req_no WHERE h.bm_no = @p0", issueNo))
        End Using
    End Sub

    <Fact>
    Public Sub TheSchemeSetsCopayAndDiscountOnlyForAnInsuredPatient()
        Dim insured As PageSession = PageSession.Ward(2)
        insured.PickMedicine("M001")
        ' For the insured patient the scheme fills a co-pay of 10% and a discount of 5%, flags the
        ' row as a scheme row, and leaves the co-payment editable.
        Assert.Equal({"10.00", "5.00", "Y"}, {insured.Form(insured.Named("txtCoper")), insured.Form(insured.Named("txtDiscountPer")), insured.Form(insured.Named("hidFootScheme"))})
        Assert.False(insured.IsDisabled(insured.Named("txtcopayment")))

        Dim uninsured As PageSession = PageSession.Ward(1)
        uninsured.PickMedicine("M001")
        ' For the uninsured patient both co-pay boxes are disabled and the co-pay percentage is
        ' zero.
        Assert.True(uninsured.IsDisabled(uninsured.Named("txtCoper")))
        Assert.True(uninsured.IsDisabled(uninsured.Named("txtcopayment")))
        Assert.Equal("0.00", uninsured.Form("hidCoparPer"))
    End Sub

    <Fact>
    Public Sub AddRowAddsTheMedicineWithItsBatchesAndTheTotals()
        Dim page As PageSession = PageSession.Ward(1)
        page.AddMedicine("M001", "5")
        Assert.Equal({"M001", "M001"}, Values(page, "hidAMedCode"))
        ' Both batches that served the 5 units become rows of the added item. The entry row and
        ' its batch list are then emptied.
        Assert.Equal({"P1", "P2"}, Values(page, "hidABatchNo"))
        Assert.Equal("5", page.Form(page.AllNamed("hdnQty")(0)))
        Assert.Equal("", page.Form(page.Named("txtMedName")))
        Assert.Empty(page.AllNamed("chksel"))
        ' Gross is 5.94 + 3.96 = 9.9. Tax 1.188 shows as 1.2, cess 0.099 as 0.1, and the final
        ' amount 11.187 as 11.2.
        Assert.Equal({"9.9", "0", "9.9", "1.2", "0.1", "11.2"},
                     {page.Form("txtgrosssales"), page.Form("txtdiscount"), page.Form("txtnetsales"), page.Form("txtsalestax"), page.Form("txtcess"), page.Form("txtfinalamt")})
        ' With no insurance the whole 9.9 is non-insured and payable by the patient, and no credit
        ' is taken.
        Assert.Equal({"9.9", "0", "9.9"}, {page.Form("txtnoninsured"), page.Form("txtcredit"), page.Form("txtpatpayable")})
    End Sub

    <Fact>
    Public Sub AnInsuredPatientsTotalsSplitCopayAndCredit()
        Dim page As PageSession = PageSession.Ward(2)
        page.PickMedicine("M001")
        page.TypeQuantity("5")
        ' A co-payment of 0.99, 10% of 9.9, leaves 8.91 as credit.
        page.Form(page.Named("txtcopayment")) = "0.99"
        page.Post(page.Named("imgAdd"))
        Assert.Equal({"9.9", "0", "0.99", "0.99"}, {page.Form("txtgrosssales"), page.Form("txtnoninsured"), page.Form("txtcopayment"), page.Form("txtpatpayable")})
        Assert.Equal(8.91, Val(page.Form("txtcredit")), 2)
        ' The tax of 1.188 splits the same way: 10% gives 0.12 for the patient and 90% gives 1.07
        ' for the customer.
        Assert.Equal({"0.12", "1.07"}, {page.Form("PatPayTax"), page.Form("CusPayTax")})
        page.AddMedicine("M003", "3")
        ' M003's 9 goes entirely to the non-insured part. The patient then pays 0.99 + 9 = 9.99,
        ' and the credit does not change.
        Assert.Equal({"18.9", "9", "9.99"}, {page.Form("txtgrosssales"), page.Form("txtnoninsured"), page.Form("txtpatpayable")})
        Assert.Equal(8.91, Val(page.Form("txtcredit")), 2)
    End Sub

    <Fact>
    Public Sub AddRowRefusesAnIncompleteOrRepeatedRow()
        Dim page As PageSession = PageSession.Ward(1)
        ' Each post fixes the previous refusal and triggers the next check: medicine name, blank
        ' quantity, zero quantity, no batch ticked, and an empty tax.
        page.Post(page.Named("imgAdd"))
        Assert.Contains("ShowError('Warning','Enter Valid Medicine Name')", page.Html)
        page.PickMedicine("M001")
        page.Post(page.Named("imgAdd"))
        Assert.Contains("ShowError('Warning','Quantity cannot be blank')", page.Html)
        page.TypeQuantity("0")
        page.Post(page.Named("imgAdd"))
        Assert.Contains("ShowError('Warning','Quantity cannot be zero')", page.Html)
        page.TypeQuantity("2")
        ' Removing the tick field posts the first batch as unticked.
        page.Form.Remove(page.AllNamed("chksel")(0))
        page.Post(page.Named("imgAdd"))
        Assert.Contains("ShowError('Warning','Please select a valid batch')", page.Html)
        page.TypeQuantity("2")
        page.Form(page.Named("txtTaxDesc")) = ""
        page.Post(page.Named("imgAdd"))
        Assert.Contains("ShowError('Warning','Tax cannot be empty')", page.Html)
        page.AddMedicine("M001", "2")
        ' A second row for a medicine already added is refused, so only one row remains.
        page.AddMedicine("M001", "1")
        Assert.Contains("ShowError('Warning','Medicine Already added')", page.Html)
        Assert.Equal(1, page.AllNamed("hdnQty").Count)
    End Sub

    <Fact>
    Public Sub EditRowPutsTheRowBackAndAddRowReplacesIt()
        Dim page As PageSession = PageSession.Ward(1)
        page.AddMedicine("M001", "5")
        page.AddMedicine("M002", "3")
        ' Editing the first row puts its medicine, quantity and serial number back into the entry
        ' row and ticks its batches again.
        page.Post(page.AllNamed("imgEdit")(0))
        Assert.Equal({"M001", "5", "1"}, {page.Form(page.Named("hidMedCode")), page.Form(page.Named("TxtQty")), page.Form(page.Named("hidFootSlno"))})
        Assert.Equal({"on", "on"}, Values(page, "chksel"))
        ' Here the cess shows two places: 0.0594 as 0.06 and 0.0396 as 0.04.
        Assert.Equal({"0.06", "0.04"}, {page.Rendered("RptBatchDet$ctl01$txtCessAmount"), page.Rendered("RptBatchDet$ctl02$txtCessAmount")})
        page.TypeQuantity("2")
        ' The edited row replaces M001 in its place, keeping the order. Gross becomes 2 × 1.98 +
        ' 15 = 18.96.
        page.Post(page.Named("imgAdd"))
        Assert.Equal({"2", "3"}, Values(page, "hdnQty"))
        Assert.Equal({"M001", "M002"}, Values(page, "hidAMedCode"))
        Assert.Equal("18.96", page.Form("txtgrosssales"))
    End Sub

    <Fact>
    Public Sub ClearRowEmptiesTheEntryRowAndTheBatches()
        Dim page As PageSession = PageSession.Ward(1)
        page.PickMedicine("M001")
        page.TypeQuantity("5")
        page.Post(page.Named("imgClear"))
        Assert.Equal({"", "", ""}, {page.Form(page.Named("txtMedName")), page.Form(page.Named("hidMedCode")), page.Form(page.Named("TxtQty"))})
        Assert.Empty(page.AllNamed("chksel"))
    End Sub

    <Fact>
    Public Sub DeleteRowHidesTheRowAndTheTotalsFollow()
        Dim page As PageSession = PageSession.Ward(1)
        page.AddMedicine("M001", "5")
        page.AddMedicine("M002", "3")
        page.Post(page.AllNamed("ImgDelete")(0))
        Assert.Equal({"3"}, Values(page, "hdnQty"))
        ' Only M002's 15 is left in the gross amount.
        Assert.Equal("15", page.Form("txtgrosssales"))
    End Sub

    <Fact>
    Public Sub ChangingTheIssueTypeClearsTheIssueAndOpensTheSurgery()
        Dim page As PageSession = PageSession.Ward(1)
        page.AddMedicine("M001", "5")
        page.Form("Seltype") = "S"
        ' Switching to type S drops the rows already added and resets the totals. It also makes
        ' the surgery type editable, and type D makes it read-only again.
        page.Post("BtnRedraw")
        Assert.Empty(page.AllNamed("hdnQty"))
        Assert.Equal({"0.00", "S"}, {page.Form("txtgrosssales"), page.Form("hidTypeCode")})
        Assert.DoesNotMatch("name=""TxtSurType""[^>]*readonly", page.Html)
        page.Form("Seltype") = "D"
        page.Post("BtnRedraw")
        Assert.Matches("name=""TxtSurType""[^>]*readonly", page.Html)
    End Sub

End Class
