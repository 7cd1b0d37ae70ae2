''' <summary>Opening the page from the ward list or the menu, and signing in.</summary>
Public Class OpenPageTests

    <Fact>
    Public Sub WithoutASessionThePageSendsToSignInAndComesBack()
        Dim path As String = String.Format(PageSession.WardPage, "PT000001", "IP000001", "01/12/2026", "D01")
        Dim page As New PageSession(path)
        Assert.StartsWith("/stubs/Login.aspx?ReturnUrl=", page.SentTo)
        ' After the sign-in post, the followed redirect has to land back on the exact address
        ' first asked for, so the ReturnUrl round trip keeps the whole query string.
        Assert.Equal(path, page.Path)
        Assert.Equal("PT000001", page.Text("Div_Patient_ID"))
    End Sub

    <Fact>
    Public Sub OpensTheAdmissionFromTheWardList()
        ' Ward(1) reads admission IP000001 from the database and builds the ward-list address from
        ' that row.
        Dim page As PageSession = PageSession.Ward(1)
        Assert.Contains("John Mathew", page.Text("Div_Patient_Name"))
        Assert.Contains("Male / 45Y", page.Text("Div_Patient_Name"))
        Assert.Equal("IP000001", page.Text("divLbl_IpNo"))
        Assert.Equal("01/12/2026 09:30:00 AM", page.Text("divLbl_AdmitDate"))
        Assert.Equal({"NS-2 West", "Semi Private", "Room 204", "B1"},
                     {page.Text("divLbl_NursingStation"), page.Text("divLbl_RoomType"), page.Text("Div_Room"), page.Text("divLbl_BedNo")})
        ' The expected number is the outlet counter's next value: the prefix, then last_no + 1
        ' padded to six digits. For example, last_no 41 gives the prefix followed by 000042.
        ' Opening the page must show that number without advancing the counter, or the two would
        ' differ by one.
        Assert.Equal(PageSession.SiteValue("SELECT prefix || lpad((last_no + 1)::text, 6, '0') FROM issue_counter WHERE ou_code = 'OU1'"),
                     page.Text("Div_Issue_Number"))
        ' The issue date uses the page's "dd/MM/yyyy hh:mm:ss tt" form. It must fall within a
        ' minute either side of the test machine's clock, so the site and the tests need clocks
        ' that agree.
        Dim issued As Date = Date.ParseExact(page.Form("txtissueDate"), "dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture)
        Assert.InRange((Date.Now - issued).TotalMinutes, -1, 1)
        Assert.Equal("Dr. Ravi Menon", page.Form("txtDoc"))
        Assert.Equal("D01", page.Form("HidDocCode"))
        Assert.Equal("Tax", page.Text("lblSales"))
        Assert.Equal("TEST NURSE", page.Form("txtIssuedBy"))

        ' A stored name is shown as its text, and an admission that cannot be loaded says why.
        PageSession.SiteExecute("UPDATE patient SET ptc_ptname = 'John Mathew <Jr>' WHERE pt_no = 'PT000001'")
        ' Text strips tags before it decodes entities, so a raw "<Jr>" would vanish as a tag.
        ' Finding it proves the page encoded the name. The Finally restores the name even when the
        ' assertion fails, because the other tests read the same row.
        Try
            Assert.StartsWith("John Mathew <Jr>", PageSession.Ward(1).Text("Div_Patient_Name"))
        Finally
            PageSession.SiteExecute("UPDATE patient SET ptc_ptname = 'John Mathew' WHERE pt_no = 'PT000001'")
        End Try
        Dim unknown As New PageSession(String.Format(PageSession.WardPage, "PT999999", "IP999999", "01/12/2026", "D01"))
        ' An admission that is not in the database still renders the page. It carries a ShowError
        ' call with the data-table message instead of failing the request.
        Assert.Contains("ShowError('Error','There is no row at position 0.')", unknown.Html)
    End Sub

    <Fact>
    Public Sub InsuranceCreditAndDiscountLinesShowOnlyForTheAdmissionsThatHaveThem()
        Dim insured As PageSession = PageSession.Ward(2)
        ' The regex has to find "checked" inside the ChkInsurance input tag itself, since [^>]*
        ' stops at the tag's end.
        Assert.Matches("id=""ChkInsurance""[^>]*checked", insured.Html)
        Assert.Equal({"Star Health", "Star Health Insurance", "SC1"}, {insured.Form("txtinsch"), insured.Form("TxtCustomer"), insured.Form("hidScCode")})
        Assert.Equal("Gold Scheme", insured.Text("lblscheme"))
        Assert.Equal("Co-pay % based on Net Amount", insured.Text("lblcopaybasedon"))
        Assert.StartsWith("Insurance Maximum Limit: 5000", insured.Text("lblCreditLimt"))

        Dim uninsured As PageSession = PageSession.Ward(1)
        Assert.DoesNotMatch("id=""ChkInsurance""[^>]*checked", uninsured.Html)
        Assert.Equal("", uninsured.Form("txtinsch"))
        Assert.Equal("", uninsured.Text("CreditLimtMsg"))

        ' Admission 5 is the one with a patient discount limit, so only it shows the balance line.
        Dim withDiscountLimit As PageSession = PageSession.Ward(5)
        Assert.StartsWith("Available discount balance: ", withDiscountLimit.Text("CreditLimtMsg"))
    End Sub

    <Fact>
    Public Sub RightsAndTheCounterFollowTheUserAndTheOutlet()
        Dim allRights As PageSession = PageSession.Ward(1)
        ' NURSE1 holds every right, so the issued-by box is enabled and both hidden flags are "Y".
        ' NURSE2 has none, so the box is rendered disabled and the flags are "N".
        Assert.False(allRights.IsDisabled("txtIssuedBy"))
        Assert.Equal({"Y", "Y"}, {allRights.Form("hdnCancelRight"), allRights.Form("hidAllowTax")})

        Dim noRights As PageSession = PageSession.Ward(1, user:="NURSE2")
        Assert.True(noRights.IsDisabled("txtIssuedBy"))
        Assert.Equal({"N", "N"}, {noRights.Form("hdnCancelRight"), noRights.Form("hidAllowTax")})

        ' Outlet OU2 has no issue counter, so no number is shown and the page asks for one to be
        ' set.
        Dim noCounter As PageSession = PageSession.Ward(3, outlet:="OU2")
        Assert.Equal("", noCounter.Text("Div_Issue_Number"))
        Assert.Contains("ShowError('Error','Set Counter for Outlet')", noCounter.Html)
    End Sub

    <Fact>
    Public Sub FromTheMenuATypedShortPatientNumberLoadsThePatient()
        Dim page As New PageSession(PageSession.MenuPage)
        ' On the menu page no patient is loaded yet, so the script keeps the entry row's add image
        ' disabled.
        Assert.Contains("$('#RptMedicine_imgAdd').attr('disabled','disabled')", page.Html)
        ' Patient 2, the insured one, is loaded first, so the checks below prove that its scheme
        ' and customer values are cleared when patient 1 replaces it. A short typed number such as
        ' "1" comes back padded as PT000001.
        page.Form("txtPatNo") = "2"
        page.Post("HdnPatSearch", True)
        page.Form("txtPatNo") = "1"
        page.Post("HdnPatSearch", True)
        Assert.Equal("PT000001", page.Form("txtPatNo"))
        Assert.Equal("PT000001", page.Text("Div_Patient_ID"))
        Assert.Equal("IP000001", page.Text("divLbl_IpNo"))
        Assert.Equal("NS-2 West", page.Text("divLbl_NursingStation"))
        Assert.NotEqual("", page.Text("Div_Issue_Number"))
        Assert.Equal("D01", page.Form("HidDocCode"))

        ' Nothing of the insured patient or the discount balance of the patients typed before stays.
        Assert.Equal({"", "", "", "", ""}, {page.Text("lblscheme"), page.Text("lblCreditLimt"), page.Form("hidScCode"), page.Form("hidins_slno"), page.Form("hidCuCode")})
        ' The entry row is the repeater's last row. After switching away from the insured patient,
        ' its txtCoper box is rendered disabled.
        page.PickMedicine("M001")
        Assert.True(page.IsDisabled(page.Named("txtCoper")))
        ' Loading patient 5 sets the discount balance line. Switching back to patient 1 must empty
        ' it again.
        page.Form("txtPatNo") = "5"
        page.Post("HdnPatSearch", True)
        page.Form("txtPatNo") = "1"
        page.Post("HdnPatSearch", True)
        Assert.Equal("", page.Text("CreditLimtMsg"))
    End Sub

    <Fact>
    Public Sub InvalidDischargedAndOtherOutletPatientsAreStoppedOrAsked()
        Dim page As New PageSession(PageSession.MenuPage)
        page.Form("txtPatNo") = "2"
        page.Post("HdnPatSearch", True)
        page.Form("txtPatNo") = "PT999999"
        ' An unknown number gives an error and leaves the patient already loaded in place,
        ' including its admission.
        page.Post("HdnPatSearch", True)
        Assert.Contains("ShowError('Error','Patient is invalid')", page.Html)
        Assert.Equal({"PT000002", "IP000002"}, {page.Text("Div_Patient_ID"), page.Text("divLbl_IpNo")})
        page.Form("txtPatNo") = "4"
        page.Post("HdnPatSearch", True)
        Assert.Contains("ShowError('Error','Patient is Discharged')", page.Html)
        Assert.Equal({"PT000002", "IP000002", "IP000002"}, {page.Text("Div_Patient_ID"), page.Text("divLbl_IpNo"), page.Form("hidIpNo")})

        ' Patient 3 belongs to another outlet. The page first asks through OutLetAlert and changes
        ' nothing.
        page.Form("txtPatNo") = "3"
        page.Post("HdnPatSearch", True)
        Assert.Contains("OutLetAlert();", page.Html)
        Assert.Equal({"PT000002", "IP000002", "IP000002"}, {page.Text("Div_Patient_ID"), page.Text("divLbl_IpNo"), page.Form("hidIpNo")})
        ' Reposting with hdnOutletContinue set to "Y" accepts that outlet and loads the patient.
        ' The page then resets the flag to "N", so the next patient from another outlet is asked
        ' about again.
        page.Form("hdnOutletContinue") = "Y"
        page.Post("HdnPatSearch", True)
        Assert.Equal({"PT000003", "IP000003", "IP000003"}, {page.Text("Div_Patient_ID"), page.Text("divLbl_IpNo"), page.Form("hidIpNo")})
        Assert.Equal("N", page.Form("hdnOutletContinue"))
    End Sub

End Class
