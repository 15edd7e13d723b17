' Demands, charges, rates and account status: each screen's FnRecValdtn (and the demand's charge
' look-up, the advocate's FnChkExists) on a fresh database.
Public Class DemandRateStatusTests
    ''' <summary>
    ''' Seed data as semicolon-joined INSERTs; tests add rows through further FreshDb arguments. It
    ''' holds branches 001 and 002 and product L01. Account 1001 belongs to 001 and 2001 to 002.
    ''' Only 1001 has an opening date (2026-06-01) in LON_tInstEnt. Charge C01 is levied by L01,
    ''' special rate S01, interest code I01 with sequence '1', mandates UMRN1 (001) and UMRN2 (002),
    ''' and advocate A01 at 001.
    ''' </summary>
    Private Const Rows As String = "INSERT INTO SAM_tBranch VALUES ('001','Main');INSERT INTO SAM_tBranch VALUES ('002','East');" &
        "INSERT INTO SAM_tProduct VALUES ('L01','Loan');INSERT INTO LON_tAcctMst VALUES ('001','L01','1001');" &
        "INSERT INTO LON_tAcctMst VALUES ('002','L01','2001');INSERT INTO LON_tInstEnt (BrID,PrdID,AcctID,OpeningDt) VALUES ('001','L01','1001','2026-06-01');" &
        "INSERT INTO LON_tPrdCharge VALUES ('L01','C01');INSERT INTO SAM_tChargeEntity VALUES ('C01','Processing fee');" &
        "INSERT INTO SAM_tSplRateMst VALUES ('S01','Staff rate',NULL);INSERT INTO SAM_tInterestMaster VALUES ('I01','Base rate','1');" &
        "INSERT INTO LON_tNachMandateReg VALUES ('001','1001','UMRN1');INSERT INTO LON_tNachMandateReg VALUES ('002','2001','UMRN2');" &
        "INSERT INTO SAM_tAdvDetl VALUES ('001','A01','Rao')"

    ''' <summary>
    ''' The captions give the field names used in messages, so "Branch" yields "The Branch entered
    ''' is not valid." and SEQORDER yields "The Sequence order ...". The text asserts below depend
    ''' on these values.
    ''' </summary>
    Private Const Cap As String = "<CAPTIONS><LON_tDemandHdr BrID=""Branch"" PrdID=""Product"" AcctID=""Account"" DemandHdrID=""Demand"" BusnDt=""Demand Date""/>" &
        "<LON_tInstEnt BrID=""Branch"" PrdID=""Product"" AcctID=""Account""/><SAM_tInterestMaster CODE=""Code"" DESCR=""Description"" SEQORDER=""Sequence order""/></CAPTIONS>"

    ' A message with every entity variable these screens read: operation tag and job role given.
    Private Shared Function Msg(ByVal tag As String, ByVal role As String, ByVal row As String) As String
        ' evBrId and OprBrId are both 001, so branch 002 is another office to the operator. The
        ' business date 2026-12-15 is also Demand's default demand date. The row sits between
        ' ENTVAR and TBLCONTROL; an empty row gives a message with no record element.
        Return $"<SCREEN><ENTVAR evMnuId=""LON01"" evUsrBrwLang=""en-US"" evOprtnTag=""{tag}"" evUsrId=""U1"" evScrId=""S1"" evBrId=""001"" " &
            $"evBusnsDt=""2026-12-15"" evDateTime=""2026-12-15 10:00:00"" evJobRole=""{role}""/>{row}<TBLCONTROL OprBrId=""001""/></SCREEN>"
    End Function

    ' Calls a BL function as a caller would, with this area's captions.
    Private Shared Function Exec(ByVal blName As String, ByVal fn As String, ByVal ParamArray args() As Object) As Object
        ' The result is Object, yet callers assign it to String() and CBool it, which relies on
        ' late-bound conversion.
        Return RunWith(Cap, blName, fn, args)
    End Function

    ''' <summary>
    ''' Every demand uses header id D1, so inserting a LON_tDemandHdr row with D1 and the same keys
    ''' makes it a recorded header.
    ''' </summary>
    Private Shared Function Demand(ByVal blName As String, ByVal br As String, ByVal prd As String, ByVal acct As String, Optional ByVal dt As String = "2026-12-15", Optional ByVal tag As String = "A") As String()
        Return Exec(blName, "FnRecValdtn", "U1", Msg(tag, "CLERK", $"<LON_tDemandHdr DemandHdrID=""D1"" BrID=""{br}"" PrdID=""{prd}"" AcctID=""{acct}"" BusnDt=""{dt}""/>"))
    End Function

    ' ---- BL_Demand ----

    <Fact>
    Public Sub DemandValidRecordPasses()
        FreshDb(Rows)
        ' Account 1001 of branch 001 under L01 exists in the seed, so every id check succeeds.
        Dim result() As String = Demand("BL_Demand", "001", "L01", "1001")
        ' Across these tests "-1" means passed, "0" failed and "1" passed with a warning.
        Assert.Equal("-1", result(0))
        ' A demand header not yet recorded still gets V025 on the demand id; the status stays "-1".
        Assert.Equal("V025", Codes(result))
    End Sub

    ''' <summary>
    ''' Each row breaks one id against the seed: branch 009, product L99 and account 9999 do not
    ''' exist.
    ''' </summary>
    <Theory>
    <InlineData("009", "L01", "1001", "The Branch entered is not valid.")>
    <InlineData("001", "L99", "1001", "The Product entered is not valid.")>
    <InlineData("001", "L01", "9999", "The Account entered is not valid.")>
    Public Sub DemandFailedIdCheckIsV025(ByVal br As String, ByVal prd As String, ByVal acct As String, ByVal text As String)
        FreshDb(Rows)
        Dim result() As String = Demand("BL_Demand", br, prd, acct)
        ' The failure text comes from the Branch, Product or Account caption.
        Assert.Equal("0", result(0))
        Assert.Contains(text, result(1))
        ' Every code is checked rather than a fixed list, because a single bad id may raise V025
        ' more than once.
        Assert.All(Codes(result).Split(","c), Sub(c) Assert.Equal("V025", c))
    End Sub

    <Fact>
    Public Sub NewDemandHeaderIsNotLookedUp()
        ' A new record (NC) skips the demand header check, so its id gets no V025.
        FreshDb(Rows)
        ' The same valid keys as in DemandValidRecordPasses; only the operation tag differs.
        Dim result() As String = Demand("BL_Demand", "001", "L01", "1001", tag:="NC")
        Assert.Equal("-1", result(0))
        Assert.Equal("", Codes(result))
    End Sub

    <Fact>
    Public Sub DemandBranchOfAnotherOfficePassesWhenInTheMaster()
        ' FnIsValidBrId refuses 002 to operator 001, but FnBrIDchk finds it in the branch master.
        FreshDb(Rows)
        ' Account 2001 belongs to branch 002, which is in SAM_tBranch.
        Assert.Equal("-1", Demand("BL_Demand", "002", "L01", "2001")(0))
    End Sub

    <Theory>
    <InlineData("BL_Demand")>
    <InlineData("BL_ManualLoanDemand")>
    Public Sub RecordedDemandHeaderWarnsWithV017(ByVal blName As String)
        ' The inserted header matches Demand's D1 on 001/L01/1001, so the record counts as already
        ' recorded.
        FreshDb(Rows, "INSERT INTO LON_tDemandHdr VALUES ('D1','001','L01','1001','2026-12-01')")
        Dim result() As String = Demand(blName, "001", "L01", "1001")
        ' Both demand screens give warning status "1" rather than failure.
        Assert.Equal("1", result(0))
        Assert.Equal("V017", Codes(result))
    End Sub

    ''' <summary>
    ''' C01 is tied to L01 in LON_tPrdCharge; C02 has no link and L02 no product, so both answer
    ''' False.
    ''' </summary>
    <Theory>
    <InlineData("L01", "C01", True)>
    <InlineData("L01", "C02", False)>
    <InlineData("L02", "C01", False)>
    Public Sub ChargeValidationAnswersWhetherTheProductLeviesIt(ByVal prd As String, ByVal charge As String, ByVal expected As Boolean)
        FreshDb(Rows)
        ' FnChargeValidation takes product and charge as plain arguments, not a message.
        Assert.Equal(expected, CBool(Exec("BL_Demand", "FnChargeValidation", "U1", prd, charge)))
    End Sub

    ' ---- BL_ManualLoanDemand ----

    <Fact>
    Public Sub ManualDemandValidRecordPasses()
        FreshDb(Rows)
        Dim result() As String = Demand("BL_ManualLoanDemand", "001", "L01", "1001")
        Assert.Equal("-1", result(0))
        ' Unlike BL_Demand, the manual screen adds no V025 for an unrecorded header.
        Assert.Equal("", Codes(result))
    End Sub

    ''' <summary>
    ''' The manual screen refuses another office's branch with V002, where BL_Demand accepts it. An
    ''' unknown product yields V025 twice.
    ''' </summary>
    <Theory>
    <InlineData("002", "L01", "2001", "V002")>
    <InlineData("001", "L99", "1001", "V025,V025")>
    <InlineData("001", "L01", "9999", "V025")>
    Public Sub ManualDemandFailedIdCheck(ByVal br As String, ByVal prd As String, ByVal acct As String, ByVal codes As String)
        FreshDb(Rows)
        Dim result() As String = Demand("BL_ManualLoanDemand", br, prd, acct)
        Assert.Equal("0", result(0))
        ' The parameter codes hides the Codes function (VB names ignore case), so the module name
        ' is written out.
        Assert.Equal(codes, TestDb.Codes(result))
    End Sub

    ''' <summary>
    ''' The opening date of 1001 is 2026-06-01. A day earlier fails with V005, while the same day
    ''' passes, so only an earlier date is refused.
    ''' </summary>
    <Theory>
    <InlineData("1001", "2026-05-31", "0", "V005")>
    <InlineData("1001", "2026-06-01", "-1", "")>
    <InlineData("1002", "2020-01-01", "-1", "")>
    Public Sub ManualDemandMayNotPrecedeTheOpeningDate(ByVal acct As String, ByVal dt As String, ByVal status As String, ByVal codes As String)
        ' Account 1002 has no opening date recorded, so its demand date is not compared.
        FreshDb(Rows, "INSERT INTO LON_tAcctMst VALUES ('001','L01','1002')")
        Dim result() As String = Demand("BL_ManualLoanDemand", "001", "L01", acct, dt)
        Assert.Equal(status, result(0))
        Assert.Equal(codes, TestDb.Codes(result))
        ' Only the failing case carries a message to check.
        If status = "0" Then Assert.Contains("The Demand Date must not be earlier than", result(1))
    End Sub

    ' ---- BL_ChrgsEntity, BL_SplRateEnt: key "1" when recorded, descriptions unique ----

    <Theory>
    <InlineData("NC", "C02", "Late fee", "-1", "")>
    <InlineData("NC", "C02", "Processing fee", "0", "V023")>
    <InlineData("M", "C01", "Processing fee", "1", "")>
    <InlineData("M", "C09", "Late fee", "0", "V002")>
    Public Sub ChargeEntity(ByVal tag As String, ByVal id As String, ByVal name As String, ByVal status As String, ByVal codes As String)
        ' "Processing fee" is already C01's name, so a new C02 with it fails V023. Modifying the
        ' recorded C01 gives status "1" with no code, and unknown C09 gives V002.
        FreshDb(Rows)
        Dim result() As String = Exec("BL_ChrgsEntity", "FnRecValdtn", "U1", Msg(tag, "CLERK", $"<SAM_tChargeEntity ChargeId=""{id}"" ChargeName=""{name}""/>"))
        Assert.Equal(status, result(0))
        Assert.Equal(codes, TestDb.Codes(result))
    End Sub

    ''' <summary>
    ''' HighLevel may be empty or a recorded rate (S01); an unknown one (S09) fails V002. A new rate
    ''' reusing "Staff rate" fails V023.
    ''' </summary>
    <Theory>
    <InlineData("NC", "S02", "Senior rate", "", "-1", "")>
    <InlineData("NC", "S02", "Senior rate", "S01", "-1", "")>
    <InlineData("NC", "S02", "Senior rate", "S09", "0", "V002")>
    <InlineData("NC", "S02", "Staff rate", "", "0", "V023")>
    <InlineData("M", "S01", "Staff rate", "", "1", "")>
    <InlineData("M", "S09", "Senior rate", "", "0", "V002")>
    Public Sub SpecialRate(ByVal tag As String, ByVal id As String, ByVal name As String, ByVal high As String, ByVal status As String, ByVal codes As String)
        FreshDb(Rows)
        Dim result() As String = Exec("BL_SplRateEnt", "FnRecValdtn", "U1", Msg(tag, "CLERK", $"<SAM_tSplRateMst SplRateID=""{id}"" SplRateName=""{name}"" HighLevel=""{high}""/>"))
        Assert.Equal(status, result(0))
        Assert.Equal(codes, TestDb.Codes(result))
    End Sub

    ' ---- BL_InterestMaster: its checks answer "-1" when the value is recorded ----

    <Theory>
    <InlineData("NC", "I02", "Floating rate", "2", "-1", "")>
    <InlineData("NC", "I01", "Floating rate", "2", "0", "V023")>
    <InlineData("NC", "I02", "Base rate", "2", "0", "V023")>
    <InlineData("NC", "I02", "Floating rate", "1", "0", "V054")>
    <InlineData("M", "I01", "Base rate", "1", "-1", "")>
    <InlineData("M", "I09", "Floating rate", "2", "0", "V002")>
    <InlineData("M", "I09", "Base rate", "2", "0", "V002")>
    <InlineData("MC", "I01", "Base rate", "1", "-1", "")>
    Public Sub InterestMaster(ByVal tag As String, ByVal code As String, ByVal descr As String, ByVal seq As String, ByVal status As String, ByVal codes As String)
        ' The last "M" case: a recorded description keeps the status of a failed code check.
        FreshDb(Rows)
        ' This screen's FnRecValdtn takes only the message, without the user id the others receive
        ' first.
        Dim result() As String = Exec("BL_InterestMaster", "FnRecValdtn", Msg(tag, "CLERK", $"<SAM_tInterestMaster CODE=""{code}"" DESCR=""{descr}"" SEQORDER=""{seq}""/>"))
        ' Unlike the other masters, a recorded code under M answers "-1", not "1". New code I01,
        ' description "Base rate" or sequence 1 (held by I01) each fail.
        Assert.Equal(status, result(0))
        Assert.Equal(codes, TestDb.Codes(result))
        ' The message names the code already holding the sequence, here the seeded I01.
        If codes = "V054" Then Assert.Contains("The Sequence order is already given to I01", result(1))
    End Sub

    ' ---- BL_ChgAccStatus, BL_Nparegular, BL_NachAccStatus ----

    Private Shared Function Status(ByVal blName As String, ByVal role As String, ByVal br As String, ByVal prd As String, ByVal acct As String) As String()
        ' BL_ChgAccStatus reads a LON_tInstEnt row (attribute PrdId). The other two read
        ' Lon_tNachmandate, with Uniqueid set to acct, so BL_NachAccStatus receives a mandate id
        ' there.
        Dim row As String = If(blName = "BL_ChgAccStatus", $"<LON_tInstEnt BrID=""{br}"" PrdId=""{prd}"" AcctID=""{acct}""/>",
            $"<Lon_tNachmandate BrID=""{br}"" PrdID=""{prd}"" AcctID=""{acct}"" Uniqueid=""{acct}""/>")
        ' The role goes both into evJobRole and as a trailing argument.
        Return Exec(blName, "FnRecValdtn", "U1", Msg("M", role, row), role)
    End Function

    ''' <summary>
    ''' Each screen gets a key with no existing status record. For BL_ChgAccStatus that is 1002,
    ''' which lacks the LON_tInstEnt row 1001 has.
    ''' </summary>
    <Theory>
    <InlineData("BL_ChgAccStatus", "1002")>
    <InlineData("BL_Nparegular", "1001")>
    <InlineData("BL_NachAccStatus", "UMRN1")>
    Public Sub AccountStatusValidRecordPasses(ByVal blName As String, ByVal acct As String)
        ' Account 1001 has its entry record in LON_tInstEnt, so the status change uses 1002.
        FreshDb(Rows, "INSERT INTO LON_tAcctMst VALUES ('001','L01','1002')")
        Dim result() As String = Status(blName, "CLERK", "001", "L01", acct)
        Assert.Equal("-1", result(0))
        Assert.Equal("", Codes(result))
    End Sub

    ''' <summary>
    ''' BL_NachAccStatus gets an empty product; only the mandate id decides. UMRN9 is absent and
    ''' UMRN2 belongs to branch 002.
    ''' </summary>
    <Theory>
    <InlineData("BL_ChgAccStatus", "L99", "1001", "V002,V002")>
    <InlineData("BL_ChgAccStatus", "L01", "9999", "V002")>
    <InlineData("BL_Nparegular", "L99", "1001", "V002,V002")>
    <InlineData("BL_Nparegular", "L01", "9999", "V002")>
    <InlineData("BL_NachAccStatus", "", "UMRN2", "V002")>
    <InlineData("BL_NachAccStatus", "", "UMRN9", "V002")>
    Public Sub AccountStatusUnknownProductOrAccountIsV002(ByVal blName As String, ByVal prd As String, ByVal acct As String, ByVal codes As String)
        ' UMRN2 is a mandate of branch 002, not of 001.
        FreshDb(Rows)
        Dim result() As String = Status(blName, "CLERK", "001", prd, acct)
        ' An unknown product also yields a second V002, as on the account.
        Assert.Equal("0", result(0))
        Assert.Equal(codes, TestDb.Codes(result))
    End Sub

    ''' <summary>
    ''' The record lies in branch 002 while the operator is in 001.
    ''' </summary>
    <Theory>
    <InlineData("BL_ChgAccStatus", "2001")>
    <InlineData("BL_Nparegular", "2001")>
    <InlineData("BL_NachAccStatus", "UMRN2")>
    Public Sub OtherBranchIsV002ButAnEdpClerkMayWorkOnIt(ByVal blName As String, ByVal acct As String)
        FreshDb(Rows)
        Dim result() As String = Status(blName, "CLERK", "002", "L01", acct)
        ' For CLERK the other branch is refused.
        Assert.Equal("0", result(0))
        Assert.Equal("V002", Codes(result))
        ' The same record passes for role EDPCLRK.
        Assert.Equal("-1", Status(blName, "EDPCLRK", "002", "L01", acct)(0))
    End Sub

    ''' <summary>
    ''' BL_ChgAccStatus finds 1001's seeded LON_tInstEnt row; the other two find the mandate
    ''' inserted here.
    ''' </summary>
    <Theory>
    <InlineData("BL_ChgAccStatus", "1001")>
    <InlineData("BL_Nparegular", "1001")>
    <InlineData("BL_NachAccStatus", "UMRN1")>
    Public Sub RecordedStatusWarnsWithV017(ByVal blName As String, ByVal acct As String)
        ' Account 1001 has its entry record in LON_tInstEnt; its mandate is recorded here.
        FreshDb(Rows, "INSERT INTO Lon_tNachmandate VALUES ('001','L01','1001','UMRN1')")
        Dim result() As String = Status(blName, "CLERK", "001", "L01", acct)
        Assert.Equal("1", result(0))
        Assert.Equal("V017", Codes(result))
    End Sub

    ''' <summary>
    ''' Each key is both recorded (mandate, entry or header D1 row inserted below) and failing a
    ''' check, as a branch-002 account or unknown account 9999.
    ''' </summary>
    <Theory>
    <InlineData("BL_ChgAccStatus", "002", "2001", "V002")>
    <InlineData("BL_Nparegular", "002", "2001", "V002")>
    <InlineData("BL_NachAccStatus", "002", "UMRN2", "V002")>
    <InlineData("BL_Demand", "001", "9999", "V025")>
    <InlineData("BL_ManualLoanDemand", "001", "9999", "V025")>
    Public Sub RecordedRecordDoesNotHideAFailedCheck(ByVal blName As String, ByVal br As String, ByVal acct As String, ByVal codes As String)
        ' A failed check stays "0" with its own messages, not FnchkFlds' V017, when the record is already recorded.
        FreshDb(Rows, "INSERT INTO Lon_tNachmandate VALUES ('002','L01','2001','UMRN2')", "INSERT INTO LON_tInstEnt (BrID,PrdID,AcctID,OpeningDt) VALUES ('002','L01','2001','2026-06-01')",
            "INSERT INTO LON_tDemandHdr VALUES ('D1','001','L01','9999','2026-12-01')")
        ' Names ending in "Demand" select the two demand screens; the rest take the status path.
        Dim result() As String = If(blName.EndsWith("Demand"), Demand(blName, br, "L01", acct), Status(blName, "CLERK", br, "L01", acct))
        ' A failed check keeps status "0" although the record exists.
        Assert.Equal("0", result(0))
        Assert.Equal(codes, TestDb.Codes(result))
    End Sub

    ' ---- BL_Mult_DEP_Approval ----

    <Fact>
    Public Sub MultipleDepositApprovalPasses()
        FreshDb(Rows)
        ' The record carries only BrID, yet the screen passes.
        Dim result() As String = Exec("BL_Mult_DEP_Approval", "FnRecValdtn", "U1", Msg("A", "CLERK", "<LON_tDepApproval BrID=""001""/>"))
        Assert.Equal("-1", result(0))
    End Sub

    ' ---- BL_AdvDetl ----

    <Theory>
    <InlineData("M", "001", "A01", "-1", "")>
    <InlineData("M", "001", "A09", "0", "V002")>
    <InlineData("NC", "001", "A09", "-1", "")>
    <InlineData("M", "009", "A01", "0", "V025")>
    Public Sub AdvocateDetails(ByVal tag As String, ByVal br As String, ByVal adv As String, ByVal status As String, ByVal codes As String)
        ' A new advocate (NC) is not looked up; the branch must be open to the operator.
        FreshDb(Rows)
        ' Here the message comes first and the user id last, the reverse of most screens.
        Dim result() As String = Exec("BL_AdvDetl", "FnRecValdtn", Msg(tag, "CLERK", $"<SAM_tAdvDetl BrID=""{br}"" AdvID=""{adv}""/>"), "U1")
        Assert.Equal(status, result(0))
        Assert.Equal(codes, TestDb.Codes(result))
    End Sub

    ''' <summary>
    ''' A02 is unrecorded and A01 exists only at branch 001, so the lookup uses both branch and
    ''' advocate.
    ''' </summary>
    <Theory>
    <InlineData("001", "A02", "-1", "")>
    <InlineData("002", "A01", "-1", "")>
    <InlineData("001", "A01", "0", "V017")>
    Public Sub AdvocateChkExistsRefusesARecordedAdvocate(ByVal br As String, ByVal adv As String, ByVal status As String, ByVal codes As String)
        FreshDb(Rows)
        ' FnChkExists answers failure "0" with V017 for a recorded advocate, not the warning "1"
        ' of FnRecValdtn.
        Dim result() As String = Exec("BL_AdvDetl", "FnChkExists", "U1", Msg("NC", "CLERK", $"<SAM_tAdvDetl BrID=""{br}"" AdvID=""{adv}""/>"))
        Assert.Equal(status, result(0))
        Assert.Equal(codes, TestDb.Codes(result))
    End Sub

    ' ---- One instance, calls in turn ----

    <Theory>
    <InlineData("BL_Demand", "FnRecValdtn", "A", "<LON_tDemandHdr DemandHdrID=""D1"" BrID=""001"" PrdID=""{0}"" AcctID=""1001"" BusnDt=""2026-12-15""/>", "L99", "L01", "V025")>
    <InlineData("BL_ManualLoanDemand", "FnRecValdtn", "A", "<LON_tDemandHdr DemandHdrID=""D1"" BrID=""001"" PrdID=""{0}"" AcctID=""1001"" BusnDt=""2026-12-15""/>", "L99", "L01", "")>
    <InlineData("BL_ChgAccStatus", "FnRecValdtn", "M", "<LON_tInstEnt BrID=""001"" PrdId=""L01"" AcctID=""{0}""/>", "9999", "1002", "")>
    <InlineData("BL_Nparegular", "FnRecValdtn", "M", "<Lon_tNachmandate BrID=""001"" PrdID=""{0}"" AcctID=""1001"" Uniqueid=""1001""/>", "L99", "L01", "")>
    <InlineData("BL_NachAccStatus", "FnRecValdtn", "M", "<Lon_tNachmandate BrID=""001"" PrdID="""" AcctID=""1001"" Uniqueid=""{0}""/>", "UMRN9", "UMRN1", "")>
    <InlineData("BL_AdvDetl", "FnRecValdtn", "M", "<SAM_tAdvDetl BrID=""001"" AdvID=""{0}""/>", "A09", "A01", "")>
    <InlineData("BL_AdvDetl", "FnChkExists", "NC", "<SAM_tAdvDetl BrID=""001"" AdvID=""{0}""/>", "A01", "A02", "")>
    <InlineData("BL_ChrgsEntity", "FnRecValdtn", "NC", "<SAM_tChargeEntity ChargeId=""C02"" ChargeName=""{0}""/>", "Processing fee", "Late fee", "")>
    <InlineData("BL_SplRateEnt", "FnRecValdtn", "NC", "<SAM_tSplRateMst SplRateID=""S02"" SplRateName=""{0}"" HighLevel=""""/>", "Staff rate", "Senior rate", "")>
    <InlineData("BL_InterestMaster", "FnRecValdtn", "NC", "<SAM_tInterestMaster CODE=""I02"" DESCR=""{0}"" SEQORDER=""2""/>", "Base rate", "Floating rate", "")>
    Public Sub ASecondCallIsJudgedOnItsOwnRecord(ByVal blName As String, ByVal fn As String, ByVal tag As String, ByVal row As String, ByVal bad As String, ByVal good As String, ByVal codes As String)
        ' A failed record first, then a valid one on the same instance: no status or message carries over.
        FreshDb(Rows, "INSERT INTO LON_tAcctMst VALUES ('001','L01','1002')")
        ' One instance serves both calls, so any field kept from the first call would show in the
        ' second.
        Dim bl As Object = NewBL(Cap, blName)
        ' String.Format puts the bad value into the row's {0}; ChgAccStatus's good value is 1002,
        ' added above.
        Assert.Equal("0", CallOn(bl, fn, Msg(tag, "CLERK", String.Format(row, bad)))(0))
        ' The good value replaces the same placeholder, so only that field changes between calls.
        Dim result() As String = CallOn(bl, fn, Msg(tag, "CLERK", String.Format(row, good)))
        Assert.Equal("-1", result(0))
        ' BL_Demand's clean call still gives V025, as in DemandValidRecordPasses; the others give
        ' no code.
        Assert.Equal(codes, TestDb.Codes(result))
    End Sub

    ''' <summary>
    ''' BL_InterestMaster is left out; it is called with a message only.
    ''' </summary>
    <Theory>
    <InlineData("BL_Demand")>
    <InlineData("BL_ManualLoanDemand")>
    <InlineData("BL_ChgAccStatus")>
    <InlineData("BL_Nparegular")>
    <InlineData("BL_NachAccStatus")>
    <InlineData("BL_AdvDetl")>
    <InlineData("BL_ChrgsEntity")>
    <InlineData("BL_SplRateEnt")>
    Public Sub AMessageWithoutTheRecordThrows(ByVal blName As String)
        ' The error reaches the caller instead of a result of Nothing.
        FreshDb(Rows)
        ' The empty row leaves no record element in the message.
        Assert.ThrowsAny(Of Exception)(Function() CallOn(NewBL(Cap, blName), "FnRecValdtn", Msg("M", "CLERK", "")))
    End Sub
End Class
