''' <summary>The admission's earlier issues, opening one, cancelling one, removing items from one.</summary>
Public Class EarlierIssueTests

    <Fact>
    Public Sub ViewPreviousListsTheIssuesAndBackReturns()
        Dim page As PageSession = PageSession.Ward(1)
        ' Each call saves an issue of one M003 and returns its issue number, so two rows will be
        ' listed.
        Dim first As String = page.SaveIssue("M003", "1"), second As String = page.SaveIssue("M003", "1")
        ' While the earlier issues are listed, the same button reads "Back".
        page.Post("BtnView")
        Assert.Equal("Back", page.Rendered("BtnView"))
        Assert.Contains(">" & first & "<", page.Html)
        Assert.Contains(">" & second & "<", page.Html)
        Assert.Contains(">John Mathew<", page.Html)
        ' A patient name containing angle brackets must appear HTML-encoded in the list. The
        ' Finally restores the name, because the site data outlives this test.
        PageSession.SiteExecute("UPDATE patient SET ptc_ptname = 'John Mathew <Jr>' WHERE pt_no = 'PT000001'")
        Try
            ' The first post goes back to entry and the second lists again, so the list is rebuilt
            ' from the changed name.
            page.Post("BtnView") : page.Post("BtnView")
            Assert.Contains(">John Mathew &lt;Jr&gt;<", page.Html)
        Finally
            PageSession.SiteExecute("UPDATE patient SET ptc_ptname = 'John Mathew' WHERE pt_no = 'PT000001'")
        End Try
        ' While the list is shown there is no entry row. Going back brings exactly one entry row.
        Assert.Empty(page.AllNamed("txtMedName"))
        page.Post("BtnView")
        Assert.Equal("View Previous", page.Rendered("BtnView"))
        Assert.Single(page.AllNamed("txtMedName"))
    End Sub

    <Fact>
    Public Sub AnotherOutletsIssuesShowOnlyWhenAskedAndNeverWithADeleteIcon()
        ' An issue is written straight into the database for another outlet, OU2, on the same
        ' admission.
        PageSession.SiteExecute("INSERT INTO issue_header (bm_no, ou_code, ip_no, pt_no, bmd_date) VALUES ('OU2-1', 'OU2', 'IP000001', 'PT000001', now())")
        Dim page As PageSession = PageSession.Ward(1)
        page.SaveIssue("M003", "1")
        page.Post("BtnView")
        Assert.DoesNotContain(">OU2-1<", page.Html)

        Dim allOutlets As PageSession = PageSession.Ward(1, query:="&ShowAlloutlet=Y")
        allOutlets.Post("BtnView")
        Assert.Contains(">OU2-1<", allOutlets.Html)
        ' Every listed row has a view icon, but there is one fewer delete icon, so the other
        ' outlet's row has none.
        Assert.Equal(allOutlets.AllNamed("imgView").Count - 1, allOutlets.AllNamed("imgDelete").Count)

        ' For NURSE2 the page adds a script that hides the delete images. The default user's page
        ' gets no such script.
        Dim noCancelRight As PageSession = PageSession.Ward(1, user:="NURSE2")
        noCancelRight.Post("BtnView")
        Assert.Contains("$('.DelImage').css('display', 'none')", noCancelRight.Html)
        Assert.DoesNotContain("$('.DelImage').css('display', 'none')", page.Html)
    End Sub

    <Fact>
    Public Sub ViewEntryOpensTheIssueReadOnly()
        Dim page As PageSession = PageSession.Ward(1)
        page.AddMedicine("M002", "3")
        page.AddMedicine("M003", "2")
        ' M001 with a quantity of 5 is served from two batches, so this item spans two batch rows.
        page.AddMedicine("M001", "5")
        Dim gross As String = page.Form("txtgrosssales")
        Try
            Dim issueNo As String = page.SaveIssue()
            page.Post("BtnView")
            ' The last view icon opens the issue that was just saved.
            page.Post(page.AllNamed("imgView").Last())
            Assert.Equal(issueNo, page.Text("Div_Issue_Number"))
            Assert.Equal({"3.00", "2.00", "5.00"}, page.AllNamed("hdnQty").Select(Function(n) page.Form(n)))
            ' An item over two batches (M001: 3 + 2) totals both.
            Assert.Equal({15, 6, 9.9}, page.AllNamed("hidTotalAmount").Select(Function(n) Val(page.Form(n))))
            Assert.Equal({"A1", "C1"}, {page.Text("RptBatchDet_ctl01_LblBBatchCode"), page.Text("RptBatchDet_ctl02_LblBBatchCode")})
            ' The reopened issue's gross amount matches the one shown before saving, to two
            ' decimals.
            Assert.Equal(Val(gross), Val(page.Form("txtgrosssales")), 2)
            ' Mode E marks the issue as opened for viewing. The doctor and the issuing user come
            ' back with it, and the entry controls and Save are disabled.
            Assert.Equal({"E", "D01", "TEST NURSE"}, {page.Form("hidRemovedMode"), page.Form("HidDocCode"), page.Form("txtIssuedBy")})
            Assert.Contains("DisableItems();", page.Html)
            Assert.True(page.IsDisabled("btSave"))
        Finally
            ' The save took M001 stock from the shared site data, so the Finally puts its batches
            ' back: P1 to 3 and every other batch to 4.
            PageSession.SiteExecute("UPDATE stock SET itn_qty = CASE itc_batchno WHEN 'P1' THEN 3 ELSE 4 END WHERE ou_code = 'OU1' AND it_code = 'M001'")
        End Try
    End Sub

    <Fact>
    Public Sub DeleteEntryWithAReasonCancelsTheIssueAndReturnsItsStock()
        ' The first element of the returned array is the quantity that the next lines compare.
        Dim before As Decimal() = PageSession.Stock("M002", "A1")
        Dim page As PageSession = PageSession.Ward(1)
        Dim issueNo As String = page.SaveIssue("M002", "4")
        Assert.Equal(before(0) - 4, PageSession.Stock("M002", "A1")(0))
        page.Post("BtnView")
        ' The delete icon of the last listed row sets mode R. The cancellation then happens on
        ' Save, with the reason taken from hfreason.
        page.Post(page.AllNamed("imgDelete").Last())
        Assert.Equal("R", page.Form("hidRemovedMode"))
        page.Form("hfreason") = "Wrong patient"
        page.Save()
        Assert.Contains("ShowError('Info','Data deleted successfully. ')", page.Html)
        Assert.DoesNotContain(">" & issueNo & "<", page.Html)
        ' Cancelling puts all 4 units back, and the header records Y, the reason and the
        ' cancelling user.
        Assert.Equal(before, PageSession.Stock("M002", "A1"))
        Assert.Equal("Y Wrong patient NURSE1", PageSession.SiteValue("SELECT bmc_cancel || ' ' || bmc_canreason || ' ' || bmc_canuser FROM issue_header WHERE bm_no = @p0", issueNo))
    End Sub

    <Fact>
    Public Sub ARefundedIssueOrOneInsideVerifiedBillingIsNotCancelled()
        Dim page As PageSession = PageSession.Ward(1)
        Dim refunded As String = page.SaveIssue("M003", "1")
        ' The issue is flagged as refunded directly, so its delete icon only shows the refund
        ' error.
        PageSession.SiteExecute("UPDATE issue_header SET bmc_refund = 'Y' WHERE bm_no = @p0", refunded)
        page.Post("BtnView")
        page.Post(page.AllNamed("imgDelete").Last())
        Assert.Contains("ShowError('Error','Bill cannot be deleted , Bill is refunded')", page.Html)

        ' Setting verification an hour into the future covers every issue of the admission, so
        ' even the first row is refused, and the removal mode stays empty. The Finally clears the
        ' date for the other tests.
        PageSession.SiteExecute("UPDATE admission SET ipd_verifiedupto = now() + interval '1 hour' WHERE ip_no = 'IP000001'")
        Try
            page.Post(page.AllNamed("imgDelete")(0))
            Assert.Contains("Cannot delete the entry. Bill verification done upto ", page.Html)
            Assert.Equal("", page.Form("hidRemovedMode"))
        Finally
            PageSession.SiteExecute("UPDATE admission SET ipd_verifiedupto = NULL WHERE ip_no = 'IP000001'")
        End Try
    End Sub

    <Fact>
    Public Sub RemovingAnItemOfAnEarlierIssueCancelsOnlyThatItem()
        Dim before As Decimal() = PageSession.Stock("M008", "I1")
        ' Ward 2 is the insured patient. The first issue saves M002 alone, so its stored totals
        ' can serve as the expected result below.
        Dim page As PageSession = PageSession.Ward(2)
        page.AddMedicine("M002", "2", discount:=2)
        Dim alone As String = page.SaveIssue()
        page.AddMedicine("M008", "1")
        page.AddMedicine("M002", "2", discount:=2)
        Dim issueNo As String = page.SaveIssue()
        page.Post("BtnView")
        page.Post(page.AllNamed("imgView").Last())
        ' The first delete icon of the reopened issue removes the M008 row. That removal is marked
        ' by a single hdnRemoved field and carried out on Save.
        page.Post(page.AllNamed("ImgDelete")(0))
        Assert.Single(page.AllNamed("hdnRemoved"))
        page.Save()
        Assert.Contains("Data deleted successfully", page.Html)
        ' Only M008 is cancelled and its stock returned. M002 and the header stay uncancelled.
        Assert.Equal(before, PageSession.Stock("M008", "I1"))
        Assert.Equal("N M002:N M008:Y", PageSession.SiteValue("SELECT h.bmc_cancel || ' ' || string_agg(d.it_code || ':' || d.bdc_cancel, ' ' ORDER BY d.it_code) " &
                                                             "FROM issue_header h JOIN issue_detail d ON d.req_no = h.req_no WHERE h.bm_no = @p0 GROUP BY h.bmc_cancel", issueNo))
        ' The stored totals, the credit the removed item took among them, are those of an issue of the remaining item alone.
        Const Totals As String = "SELECT concat_ws(' ', bmn_gramt, bmn_disamt, bmn_netamt, bmn_credit, rpn_ptpayable, rpn_finalptpayable, rpn_totcopayment, " &
                                 "bmn_saletaxch, bmn_saletaxcr, bmn_cessch, bmn_cesscr) FROM issue_header WHERE bm_no = @p0"
        ' Comparing all eleven stored totals with those of the M002-only issue shows the header
        ' was recomputed without the removed item.
        Assert.Equal(PageSession.SiteValue(Totals, alone), PageSession.SiteValue(Totals, issueNo))

        ' Once the remaining M002 row is flagged as refunded, removing it again is refused with a
        ' message, and still only one hdnRemoved field is present.
        PageSession.SiteExecute("UPDATE issue_detail SET bdc_refund = 'Y' WHERE it_code = 'M002' AND req_no = (SELECT req_no FROM issue_header WHERE bm_no = @p0)", issueNo)
        page.Post("BtnView")
        page.Post(page.AllNamed("imgView").Last())
        page.Post(page.AllNamed("ImgDelete")(0))
        Assert.Contains("Item cannot be deleted ,Its refunded", page.Html)
        Assert.Single(page.AllNamed("hdnRemoved"))
    End Sub

End Class
