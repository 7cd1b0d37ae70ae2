''' <summary>Saving the issue, its checks and its limits.</summary>
Public Class SaveTests

    Private Shared Function IssueCount() As Long
        ' The header count lets a test prove that rejected saves stored nothing.
        Return CLng(PageSession.SiteValue("SELECT count(*) FROM issue_header"))
    End Function

    <Fact>
    Public Sub SaveStoresTheIssueAndTakesItsStockOff()
        Dim page As PageSession = PageSession.Ward(1)
        ' Stock is captured before saving, so the decrease can be checked per batch afterwards.
        Dim i1 As Decimal() = PageSession.Stock("M008", "I1"), i2 As Decimal() = PageSession.Stock("M008", "I2")
        Dim k1 As Decimal() = PageSession.Stock("M009", "K1")
        ' Five of M008 are split across batches I1 and I2. One of M009 is issued with three loose
        ' units from batch K1.
        page.AddMedicine("M008", "5")
        page.AddMedicine("M009", "1", "3")
        ' Gross and the issue number are read before saving, because the saved page resets for a
        ' new issue.
        Dim gross As String = page.Form("txtgrosssales"), issueNo As String = page.Text("Div_Issue_Number")
        page.Save()
        Assert.Contains("ShowError('Info','Data saved successfully. ')", page.Html)
        ' No hdnQty fields remain after the save, so the page has cleared its grid.
        Assert.Empty(page.AllNamed("hdnQty"))
        Assert.Equal(PageSession.SiteValue("SELECT prefix || lpad((last_no + 1)::text, 6, '0') FROM issue_counter WHERE ou_code = 'OU1'"),
                     page.Text("Div_Issue_Number"))

        Dim header As DataRow = PageSession.SiteTable("SELECT req_no, bmn_gramt, do_code, ip_no FROM issue_header WHERE bm_no = @p0 AND ou_code = 'OU1'", issueNo).Rows(0)
        Assert.Equal({"D01", "IP000001"}, {header("do_code"), header("ip_no")})
        Assert.InRange(Math.Abs(CDec(gross) - CDec(header("bmn_gramt"))), 0, 0.01)
        Dim rows As DataTable = PageSession.SiteTable("SELECT it_code || ' ' || itc_batchno AS batch, bdn_qty, bdn_loose, bmn_saletax, " &
                                                      "bmc_cgst + bmc_sgst AS gst FROM issue_detail WHERE req_no = @p0 ORDER BY bdn_slno", header("req_no"))
        Assert.Equal({"M008 I1", "M008 I2", "M009 K1"}, rows.Rows.Cast(Of DataRow).Select(Function(r) r("batch").ToString()))
        ' Each M008 batch drops by exactly the quantity its detail row recorded.
        Assert.Equal({i1(0) - CDec(rows.Rows(0)("bdn_qty")), i2(0) - CDec(rows.Rows(1)("bdn_qty"))}, {PageSession.Stock("M008", "I1")(0), PageSession.Stock("M008", "I2")(0)})
        Assert.Equal(5D, CDec(rows.Rows(0)("bdn_qty")) + CDec(rows.Rows(1)("bdn_qty")))
        Assert.Equal({1D, 3D}, {CDec(rows.Rows(2)("bdn_qty")), CDec(rows.Rows(2)("bdn_loose"))})
        ' Each detail row's sale tax has to equal its CGST plus SGST.
        Assert.All(rows.Rows.Cast(Of DataRow), Sub(r) Assert.Equal(r("bmn_saletax"), r("gst")))
        Dim k1After As Decimal() = PageSession.Stock("M009", "K1")
        ' The test counts a whole unit as ten loose ones. So 1 whole and 3 loose are 13 units. For
        ' example, stock of 4 and 1 is 41 units, and after the issue 28 units becomes 2 and 8.
        Assert.Equal(k1(0) * 10 + k1(1) - 13, k1After(0) * 10 + k1After(1))
        ' The loose part stays below one whole after the save, so the stored stock is normalised.
        Assert.InRange(k1After(1), 0, 9)
    End Sub

    <Fact>
    Public Sub TheLookupsGiveTheCodesTheSaveReads()
        Dim page As PageSession = PageSession.Ward(1)
        Dim answers As New Dictionary(Of String, String) From {
            {"doc&term=sara", "[{""code"":""D02"",""label"":""Dr. Sara Thomas""}]"},
            {"disauth&term=director", "[{""code"":""DA1"",""label"":""Medical Director""}]"},
            {"discateg&term=staff", "[{""code"":""DC1"",""label"":""Staff""}]"},
            {"surgery&term=knee", "[{""code"":""S02"",""label"":""Knee Replacement""}]"},
            {"tax&term=18", "[{""code"":""G18"",""label"":""GST 18%"",""taxper"":18.00,""cessper"":0.00}]"},
            {"med&term=paracetamol", "[{""code"":""M001"",""label"":""Paracetamol 500 Tablet"",""stockable"":""Y"",""batchrqd"":""Y"",""breakable"":""N"",""breakqty"":0,""qoh"":7.00,""amount"":2.00}]"}}
        ' Each look-up kind and term must return exactly this JSON, as the page's look-up scripts
        ' read those fields.
        For Each answer In answers
            page.Open("/src/Lookup.ashx?kind=" & answer.Key)
            Assert.Equal(answer.Value, page.Html)
        Next
    End Sub

    <Fact>
    Public Sub EachCheckStopsTheSaveWithItsMessage()
        Dim before As Long = IssueCount()
        Dim page As PageSession = PageSession.Ward(1)
        ' Saving with no medicine must be refused before any other check.
        page.Save()
        Assert.Contains("ShowError('Warning','Please Add a Medicine')", page.Html)
        ' A medicine row is added so that the field checks below are reached.
        page.AddMedicine("M003", "1")
        ' Each entry gives a field, a bad value and the message that must appear. The message
        ' holds the inner "','", so it completes ShowError's two arguments. The early date lies
        ' before the admission time, and the late one is a day ahead of now.
        Dim checks As New List(Of String()) From {
            {New String() {"HidDocCode", "", "Warning','Please Select a Doctor"}},
            {New String() {"txtIssuedBy", "", "Warning','Please add issued by "}},
            {New String() {"txtissueDate", "01/12/2026 09:00:00 AM", "Error','Issue date cannot be less than admit date"}},
            {New String() {"txtissueDate", Date.Now.AddDays(1).ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture), "Error','Issue date cannot be greater than current date"}},
            {New String() {"txtdiscount", "5", "Warning','Discount authority cannot be blank"}},
            {New String() {"txtDisCateg", "Someone", "Warning','Select a valid discount category"}}}
        For Each check As String() In checks
            ' Form is rebuilt from each response, so the kept value is written back after the
            ' save. Then only one field is wrong at a time.
            Dim kept As String = page.Form(check(0))
            page.Form(check(0)) = check(1)
            page.Save()
            Assert.Contains("ShowError('" & check(2) & "');", page.Html)
            page.Form(check(0)) = kept
        Next

        ' Admission 4 is discharged, so its save is refused at the server.
        Dim discharged As PageSession = PageSession.Ward(4)
        discharged.Save()
        Assert.Contains("ShowError('Error','Patient Already Discharged')", discharged.Html)

        Dim fromMenu As New PageSession(PageSession.MenuPage)
        fromMenu.Form("txtPatNo") = "1"
        fromMenu.Post("HdnPatSearch", True)
        ' The patient number is changed without a new search, so it no longer matches the loaded
        ' patient data.
        fromMenu.Form("txtPatNo") = "PT000002"
        fromMenu.Save()
        Assert.Contains("ShowError('Warning','Patient Id and Patient Data do not match')", fromMenu.Html)
        ' None of the refused saves may have added an issue header.
        Assert.Equal(before, IssueCount())
    End Sub

    <Fact>
    Public Sub TheInsuranceCreditLimitAsksOverTheBillAndBlocksWhenReached()
        ' A limit of 1 is below any bill, so the first save must ask for confirmation. The Finally
        ' puts the limit back even when an assertion fails.
        PageSession.SiteExecute("UPDATE insurance SET credit_limit = 1 WHERE ins_slno = 'INS001'")
        Try
            Dim page As PageSession = PageSession.Ward(2)
            page.AddMedicine("M008", "1")
            page.Save()
            Assert.Contains("UserMsgBox('This issue exceeds the insurance credit balance of 1.00. Save anyway?','Save Confirmation')", page.Html)
            Assert.Equal("ContinueSave", page.Form("hdnActionState"))
            ' Answering the message box makes the page emit a script that clicks btSave. No script
            ' runs here, so the test saves again itself.
            page.Post("MsgButton")
            Assert.Contains("$('#btSave').trigger('click')", page.Html)
            page.Save()
            Assert.Contains("ShowError('Info','Data saved successfully. ')", page.Html)

            ' A fresh session sees the used credit. The save button is not rendered, and a forced
            ' save is still refused.
            Dim reached As PageSession = PageSession.Ward(2)
            Assert.DoesNotContain("name=""btSave""", reached.Html)
            Assert.Equal("Insurance credit limit of 1.00 reached", reached.Text("lblCreditLimt"))
            reached.AddMedicine("M008", "1")
            reached.Save()
            Assert.Contains("ShowError('Warning','Insurance credit limit of 1.00 reached')", reached.Html)
        Finally
            PageSession.SiteExecute("UPDATE insurance SET credit_limit = 5000 WHERE ins_slno = 'INS001'")
        End Try
    End Sub

    <Fact>
    Public Sub ThePatientsDiscountLimitBoundsTheDiscount()
        Dim page As PageSession = PageSession.Ward(5)
        ' Thirty of M002 give a gross of 150, against which a discount of 120 is offered.
        page.AddMedicine("M002", "30", discount:=120)
        page.Form("txtDisAuthority") = "Medical Director" : page.Form("hidDisAuth") = "DA1"
        ' The changes add up, because none is undone inside the loop. Its order shows the checks'
        ' order: an expired date is reported before a used-up limit, and a used-up limit before
        ' the 100 maximum.
        Dim limitChanges As New Dictionary(Of String, String) From {
            {"", "Given discount is not within the limit, Maximum Discount Limit is:100"},
            {"used_amt = limit_amt", "Discount Limit has Already Reached for the Patient"},
            {"valid_upto = '2020-01-01'", "Discount Limit Date is less than Current Date"}}
        Try
            For Each change In limitChanges
                If change.Key <> "" Then PageSession.SiteExecute("UPDATE disc_limit SET " & change.Key & " WHERE ptc_crlimitptno = 'CL001'")
                page.Save()
                Assert.Contains("ShowError('Info','" & change.Value & "')", page.Html)
            Next
        Finally
            ' Used amount and validity are reset even when a check fails.
            PageSession.SiteExecute("UPDATE disc_limit SET used_amt = 0, valid_upto = '2099-12-31' WHERE ptc_crlimitptno = 'CL001'")
        End Try

        Dim within As PageSession = PageSession.Ward(5)
        within.AddMedicine("M002", "30", discount:=20)
        within.Form("txtDisAuthority") = "Medical Director" : within.Form("hidDisAuth") = "DA1"
        within.Save()
        Assert.Contains("ShowError('Info','Data saved successfully. ')", within.Html)
        ' A discount of 20 against the limit of 100 leaves 80.00 shown as the balance.
        Assert.Contains("$('#CreditLimtMsg').html('Available discount balance: 80.00')", within.Html)
        ' The newest header must hold gross 150, discount 20 and net 130, that is 150 − 20.
        Assert.Equal("150.00 20.00 130.00", PageSession.SiteValue("SELECT concat_ws(' ', bmn_gramt, bmn_disamt, bmn_netamt) FROM issue_header ORDER BY req_no DESC LIMIT 1"))
        ' The used amount is reset so the next run starts again from the full limit.
        PageSession.SiteExecute("UPDATE disc_limit SET used_amt = 0 WHERE ptc_crlimitptno = 'CL001'")
    End Sub

End Class
