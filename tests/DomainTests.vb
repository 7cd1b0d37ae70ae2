''' <summary>The Domain's rules against a database of db/schema.sql and these tests' own small data.</summary>
Public Class DomainTests

    ''' <summary>
    ''' Each fact gets a fresh instance because xUnit builds the class once per test, so this
    ''' business object never carries state from one test into the next.
    ''' </summary>
    Private ReadOnly _issues As New IPIssuetoPatientsBLL

    Public Sub New()
        ' The constructor runs before every fact: it empties every table the tests touch and
        ' reseeds them, so each test starts from the same data.
        Using db As New DataAccess
            db.Execute("TRUNCATE issue_detail, issue_header, stock, insurance, admission, patient, disc_limit, issue_counter, outlet, medicine, customer, doctor, tax CASCADE")
            ' Seeded facts the tests rely on: outlet O1's counter C1 has prefix X and last number
            ' 4, and O2 has no counter; the discount limit L1 allows 50 and has 10 used; insurance
            ' I1 has a credit limit of 100; medicine B1 breaks into 10 loose units; batch S1
            ' starts with 2 whole units and 1 loose unit.
            db.Execute("INSERT INTO tax VALUES ('T1', 'Ten', 10, 1); INSERT INTO outlet VALUES ('O1', 'One', 0, false), ('O2', 'Two', 0, false); " &
                       "INSERT INTO issue_counter VALUES ('O1', 'C1', 'X', 4); INSERT INTO doctor VALUES ('D1', 'Doctor'); " &
                       "INSERT INTO disc_limit VALUES ('L1', 50, 10, '2099-12-31'); INSERT INTO customer VALUES ('C1', 'Insurer'); " &
                       "INSERT INTO patient (pt_no, firstname, ptc_ptname, ptc_sex, ptc_crlimitptno) VALUES ('PT000007', 'Ann', 'Ann Roy', 'F', 'L1'); " &
                       "INSERT INTO admission (ip_no, pt_no, ou_code, admitdate, do_code, nursing_station, room_type, bd_code, bd_no) " &
                       "VALUES ('A1', 'PT000007', 'O1', '2026-12-01', 'D1', 'NS', 'General', 'B', '1'); " &
                       "INSERT INTO insurance VALUES ('I1', 'A1', 'Insurer', 'C1', NULL, 'N', 0, 100); " &
                       "INSERT INTO medicine (it_code, itc_desc, itc_breakable, itn_breakqty) VALUES ('B1', 'Breakable', 'Y', 10); " &
                       "INSERT INTO stock VALUES ('O1', 'B1', 'S1', '2030-01-01', 10, 8, 'N', 'N', 1, 1, 'SU', 'T1', '2026-01-01', 'D', 'GRN', '1', 2, 1)")
        End Using
    End Sub

    ''' <summary>
    ''' Saves one issue of medicine B1 from batch S1 for admission A1. The issue number comes from
    ''' the counter, and the issue carries a discount of 5 and a credit of 30. The method returns
    ''' whatever text the save gives back: "True" on success, or a refusal message.
    ''' </summary>
    Private Function Save(ByVal qty As Double, ByVal loose As Double, ByVal Optional crLimitPtNo As String = "L1") As String
        Dim header As New IPIssuetoPatientsDto With {.BM_NO = _issues.GenIssueNoForIssueToPatients("O1"), .OU_CODE = "O1", .IP_NO = "A1",
            .PT_NO = "PT000007", .BMD_DATE = Date.Now, .BMN_DISAMT = 5, .BMN_CREDIT = 30}
        Dim row As New IPIssuetoPatientsDto With {.IT_CODE = "B1", .ITC_BATCHNO = "S1", .BDN_QTY = qty, .BDN_LOOSE = loose,
            .PBN_ITN_BREAKQTY = 10, .BMN_DISAMT = 5, .ITD_EXPDATE = Date.Today, .ITD_DOCDT = Date.Today}
        Return _issues.SaveIssueToPatient(header, New List(Of IPIssuetoPatientsDto) From {row}, crLimitPtNo, 2)
    End Function

    ''' <summary>
    ''' Returns the first column of the first row as text, so a NULL result compares as "".
    ''' </summary>
    Private Shared Function Value(ByVal sql As String) As String
        Return Convert.ToString(DataAccess.GetScalar(sql))
    End Function

    <Fact>
    Public Sub SaveTakesWholeAndLooseUnitsBreakingAWholeOneWhenLooseRunsShort()
        ' The counter's last number of 4 gives X000005. Asking for the number does not advance the
        ' counter, and O2 has no counter, so it gets "".
        Assert.Equal({"X000005", "C1", ""}, {_issues.GenIssueNoForIssueToPatients("O1"), _issues.GetPCCntrCode("O1"), _issues.GenIssueNoForIssueToPatients("O2")})
        ' Taking 1 whole unit leaves 1 whole and 1 loose. The 1 loose unit cannot cover 4, so the
        ' last whole unit breaks into 10 loose: 0 whole, 11 loose, then 11 - 4 = 7 loose.
        Assert.Equal("True", Save(1, 4))
        Assert.Equal("0.00 7.00", Value("SELECT itn_qty || ' ' || itn_loose FROM stock"))
        Assert.Equal("X000006", _issues.GenIssueNoForIssueToPatients("O1"))
        ' The issue's discount of 5 is added to the 10 already used.
        Assert.Equal("15.00", Value("SELECT used_amt FROM disc_limit"))
    End Sub

    <Fact>
    Public Sub AFailedSaveLeavesNothingBehind()
        ' Taking 2 whole units leaves none to break, and 1 loose unit cannot cover 2, so the save
        ' is refused.
        Assert.StartsWith("Stock Not Available", Save(2, 2))
        ' The refused save wrote nothing: no header, the stock untouched, the counter not
        ' advanced, and the discount use unchanged.
        Assert.Equal({"0", "2.00 1.00", "X000005", "10.00"}, {Value("SELECT count(*) FROM issue_header"), Value("SELECT itn_qty || ' ' || itn_loose FROM stock"),
                                                              _issues.GenIssueNoForIssueToPatients("O1"), Value("SELECT used_amt FROM disc_limit")})
    End Sub

    <Fact>
    Public Sub CancellingReturnsStockAndDiscountButNotForARefund()
        Save(1, 4)
        Dim issue As DataRow = _issues.GetMasterData("A1", "O1", "N").Rows(0)
        ' Cancelling returns the 1 whole and 4 loose units to the stock and gives the 5 discount
        ' back, and the issue drops out of the "N" listing.
        Assert.Equal("True", _issues.DeleteIssueToPatient(issue("reqno").ToString(), issue("issueno").ToString(), "O1", "U1", "L1", "Wrong"))
        Assert.Equal({"2.00 1.00", "10.00"}, {Value("SELECT itn_qty || ' ' || itn_loose FROM stock"), Value("SELECT used_amt FROM disc_limit")})
        Assert.Equal(0, _issues.GetMasterData("A1", "O1", "N").Rows.Count)

        ' This save takes the single loose unit, leaving 2 whole and 0 loose. Its number is
        ' X000006, because the cancellation did not wind the counter back.
        Save(0, 1)
        Dim reqNo As String = _issues.GetMasterData("A1", "O1", "N").Rows(0)("reqno").ToString()
        Dim removed As New List(Of IPIssuetoPatientsDto) From {New IPIssuetoPatientsDto With {.IT_CODE = "B1"}}
        ' A refund flag on a detail row blocks removing items with "ItmRefund". Once the header is
        ' also flagged, both removing and cancelling answer "Refund".
        DataAccess.GetScalar("UPDATE issue_detail SET bdc_refund = 'Y'")
        Assert.Equal("ItmRefund", _issues.UpdateIssueToPatient(removed, reqNo, "", "O1", "U1", ""))
        DataAccess.GetScalar("UPDATE issue_header SET bmc_refund = 'Y'")
        Assert.Equal({"Refund", "Refund"}, {_issues.UpdateIssueToPatient(removed, reqNo, "", "O1", "U1", ""),
                                            _issues.DeleteIssueToPatient(reqNo, "X000006", "O1", "U1", "", "")})
        ' Neither refused call returned stock, so the loose unit stays issued.
        Assert.Equal("2.00 0.00", Value("SELECT itn_qty || ' ' || itn_loose FROM stock"))
    End Sub

    <Fact>
    Public Sub TheDiscountLimitAnswersWithinBeyondUsedUpAndExpired()
        Dim search As New NSPatientSearchBLL
        ' The balance is 50 - 10 = 40. A request of 20 fits and comes back as 20, while a request
        ' of 60 is cut down to the 40 that is left.
        Assert.Equal({"20", "40", "Available discount balance: 40.00"},
                     {search.PatientWiseDiscCheck("L1", 0, 20), search.PatientWiseDiscCheck("L1", 0, 60), search.GetAvailableDIscountBalance("L1")})
        DataAccess.GetScalar("UPDATE disc_limit SET used_amt = 50")
        ' With the whole 50 used, any request gives -1 and the balance reads 0.
        Assert.Equal({"-1", "0"}, {search.PatientWiseDiscCheck("L1", 0, 1), search.GetAvailableDIscountBalance("L1")})
        DataAccess.GetScalar("UPDATE disc_limit SET used_amt = 0, valid_upto = '2020-01-01'")
        ' With the limit's validity date passed, requests give -2 and there is no balance text at
        ' all.
        Assert.Equal({"-2", ""}, {search.PatientWiseDiscCheck("L1", 0, 1), search.GetAvailableDIscountBalance("L1")})
    End Sub

    <Fact>
    Public Sub TheCreditLimitIsSilentWithinAsksBeyondAndBlocksWhenReached()
        Dim service As New ServiceEntryBLL
        ' With no insurance id the check stays silent. An amount of exactly the limit, 100, is
        ' also allowed silently.
        Assert.Equal({"", ""}, {service.CreditLimit("I", "A1", "", "H", 500, 0), service.CreditLimit("I", "A1", "I1", "H", 100, 0)})
        ' One over the limit asks: Q, then the limit, then the credit used so far.
        Assert.StartsWith("Q,100.00,0.00,", service.CreditLimit("I", "A1", "I1", "H", 101, 0))
        ' Each save takes 30 credit, so three saves use 90, and 90 + 11 goes past 100.
        Save(0, 1) : Save(0, 1) : Save(0, 1)
        Assert.StartsWith("Q,100.00,90.00,", service.CreditLimit("I", "A1", "I1", "H", 11, 0))
        Save(0, 1)
        ' A fourth save brings the credit used to 120, and then even an amount of 0 is blocked
        ' with Y.
        Assert.Equal("Y,100.00,120.00,Insurance credit limit of 100.00 reached", service.CreditLimit("I", "A1", "I1", "H", 0, 0))
    End Sub

    <Fact>
    Public Sub APatientNumberTypedInShortIsCompleted()
        Dim patients As New PatientBLL
        ' A bare number is padded to PT000007, and surrounding spaces and lower case are removed.
        ' "pt9" is only upper-cased, without padding.
        Assert.Equal({"PT000007", "PT000007", "PT9"}, {patients.PatientNumberConvert("7"), patients.PatientNumberConvert(" pt000007 "), patients.PatientNumberConvert("pt9")})
        ' "8" comes back as typed; the seeded data has no patient PT000008.
        Assert.Equal("8", patients.PatientNumberConvert("8"))
    End Sub

End Class
