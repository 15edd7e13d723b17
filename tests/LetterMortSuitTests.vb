' Letters of credit (BL_LetterOfCredit, BL_Letterofcreditentry), mortgage (BL_LoanMort), SARFAESI
' (BL_LoanSarfaesi), suits (BL_LoanSuite) and limit cancellation (BL_LON_CancelLmt).
Public Class LetterMortSuitTests
    Private Const Rows As String = "INSERT INTO SAM_tBranch VALUES ('001','Main');INSERT INTO SAM_tBranch VALUES ('002','East');" &
        "INSERT INTO SAM_tProduct VALUES ('L01','Loan');INSERT INTO LON_tAcctMst VALUES ('001','L01','1001');" &
        "INSERT INTO LON_tAcctMst VALUES ('001','L01','1002');INSERT INTO LON_tAcctMst VALUES ('002','L01','2001')"

    ' The masters that a letter of credit's record is checked against; screen S1 is of group DL.
    Private Const LcRows As String = Rows & ";INSERT INTO LON_tScrGroup VALUES ('S1','DL');INSERT INTO LON_tScrGroup VALUES ('SC','CCR');" &
        "INSERT INTO LON_tScrGroup VALUES ('SJ','JL');INSERT INTO LON_tScrGroup VALUES ('SL','LOD');" &
        "INSERT INTO LON_tPrdIntDev VALUES ('L01','Y',1,2);INSERT INTO LON_tLnApplnReg VALUES ('A1','C1','001','L01','');" &
        "INSERT INTO SAM_tCustomer VALUES ('C1','One','001');INSERT INTO LON_tSectorType VALUES ('S1','Agriculture','');" &
        "INSERT INTO SAM_tDesignation VALUES ('MGR','Manager');INSERT INTO SAM_tEmployee VALUES ('001','E1','MGR');" &
        "INSERT INTO SAM_tEmployee VALUES ('001','E2','CLK')"

    ' A message with the given operation, screen, TBLCONTROL row and rows (business date 2026-12-15).
    Private Shared Function Msg(ByVal op As String, ByVal scr As String, ByVal ctl As String, ByVal ParamArray rows() As String) As String
        Return $"<SCREEN><ENTVAR evMnuId=""LON01"" evUsrBrwLang=""en-US"" evOprtnTag=""{op}"" evUsrId=""U1"" evScrId=""{scr}"" evBrId=""001"" evBusnsDt=""2026-12-15""/>" &
            ctl & String.Join("", rows) & "</SCREEN>"
    End Function

    ' A good DL letter of credit's LON_tInstEnt row, with the given "Column=value" changes.
    Private Shared Function InstEnt(ByVal ParamArray sets() As String) As String
        Dim f As New Dictionary(Of String, String) From {
            {"BrID", "001"}, {"PrdID", "L01"}, {"AcctID", "1001"}, {"OprBrID", "001"}, {"SanctionDt", "2026-11-01"},
            {"EmpDgnCd", "MGR"}, {"SanctionBy", "E1"}, {"ExpiryDt", "2027-11-01"}, {"OpeningDt", "2026-11-10"},
            {"RepayStDt", "2026-12-10"}, {"ValueDt", "2026-11-10"}, {"LnAmt", "90000"}, {"SanctionAmt", "100000"},
            {"TotEligibleAmt", "100000"}, {"AppliedAmt", "100000"}, {"SectorCode", "S1"}, {"CusBrID", "001"},
            {"AppRegNo", "A1"}, {"AlterAcctID", "1002"}, {"CusID", "C1"}, {"IntVariance", "Lsthan"}, {"IntVarRate", "0.5"}}
        For Each s As String In sets
            f(s.Split("="c)(0)) = s.Substring(s.IndexOf("="c) + 1)
        Next
        Return "<LON_tInstEnt " & String.Join(" ", f.Select(Function(kv) $"{kv.Key}=""{kv.Value}""")) & "/>"
    End Function

    Private Const Ctl As String = "<TBLCONTROL OprBrId=""001"" AddressHdn=""1 Main St"" LODGrid_GrdXml=""&lt;G&gt;&lt;R DepDt=&quot;2026-10-25&quot;/&gt;&lt;/G&gt;""/>"

    Private Shared Function Lc(ByVal op As String, ByVal scr As String, ByVal ParamArray sets() As String) As String()
        Dim ctl0 As String = If(sets.Contains("AddressHdn="), Ctl.Replace("1 Main St", ""), Ctl)
        Return Run("BL_LetterOfCredit", "FnRecValdtn", "U1", Msg(op, scr, ctl0, InstEnt(sets)))
    End Function

    ' ---- BL_LetterOfCredit ----

    <Fact>
    Public Sub LetterOfCreditRecordPasses()
        FreshDb(LcRows)
        Assert.Equal("-1", Lc("A", "S1")(0))
    End Sub

    ' Each broken field of a DL record: its check fails with status "0" and its code.
    <Theory>
    <InlineData("V013", "AddressHdn=")>
    <InlineData("V002", "SectorCode=S9")>
    <InlineData("V002,V002", "CusBrID=009")>
    <InlineData("V002", "AppRegNo=A9")>
    <InlineData("V002", "AlterAcctID=9999")>
    <InlineData("V002", "CusID=C9")>
    <InlineData("V002,V002", "EmpDgnCd=CLK")>
    <InlineData("V002", "SanctionBy=E9")>
    <InlineData("V002", "EmpDgnCd=CLK", "SanctionBy=E2")>
    <InlineData("V014", "SanctionDt=")>
    <InlineData("V014", "SanctionDt=", "OpeningDt=")>
    <InlineData("V007", "SanctionAmt=", "AppliedAmt=80000")>
    <InlineData("V006", "ExpiryDt=2026-10-01", "OpeningDt=", "RepayStDt=")>
    <InlineData("V006", "ExpiryDt=2026-11-05")>
    <InlineData("V007", "OpeningDt=2026-12-20", "RepayStDt=2026-12-20")>
    <InlineData("V007", "OpeningDt=2026-10-20", "ValueDt=2026-11-01")>
    <InlineData("V005", "RepayStDt=2026-11-09")>
    <InlineData("V007", "ValueDt=2026-10-31", "OpeningDt=2026-11-01")>
    <InlineData("V007,V007", "LnAmt=100001", "SanctionAmt=100001", "AppliedAmt=100001")>
    <InlineData("V007", "SanctionAmt=100001")>
    <InlineData("V007", "SanctionAmt=80000")>
    <InlineData("V007", "AppliedAmt=80000")>
    <InlineData("V007", "IntVarRate=1.5")>
    <InlineData("V007", "IntVariance=Grthan", "IntVarRate=2.5")>
    Public Sub LetterOfCreditFailingCheck(ByVal code As String, ByVal ParamArray sets() As String)
        FreshDb(LcRows)
        Dim result() As String = Lc("A", "S1", sets)
        Assert.Equal("0", result(0))
        Assert.Equal(code, Codes(result))
    End Sub

    ' The rules that depend on the group: CCR has no designation or repayment-date rule, JL no
    ' date rules, and a product without deviation limits no interest-rate rule.
    <Theory>
    <InlineData("SC", "EmpDgnCd=CLK", "RepayStDt=2026-11-09")>
    <InlineData("SJ", "ValueDt=2026-10-31", "SanctionAmt=1", "AppliedAmt=1", "AppRegNo=A9")>
    Public Sub LetterOfCreditGroupSkipsRules(ByVal scr As String, ByVal ParamArray sets() As String)
        FreshDb(LcRows)
        Assert.Equal("-1", Lc("A", scr, sets)(0))
    End Sub

    <Fact>
    Public Sub LetterOfCreditProductWithoutDeviationSkipsTheRate()
        FreshDb(LcRows.Replace("INSERT INTO LON_tPrdIntDev VALUES ('L01','Y',1,2);", ""))
        Assert.Equal("-1", Lc("A", "S1", "IntVarRate=9")(0))
    End Sub

    ' For operations NC, GC and MC on a saved letter of credit not yet approved, the sanction
    ' date must lie within 6 months before the business date and not after it.
    <Theory>
    <InlineData("N", "0", "V005", "SanctionDt=2026-05-31", "ValueDt=2026-11-10")>
    <InlineData("N", "0", "V007", "SanctionDt=2026-12-16", "ValueDt=2026-12-16", "OpeningDt=", "ExpiryDt=")>
    <InlineData("Y", "-1", "", "SanctionDt=2026-05-31")>
    Public Sub LetterOfCreditSanctionAge(ByVal approved As String, ByVal status As String, ByVal code As String, ByVal ParamArray sets() As String)
        FreshDb(LcRows, $"INSERT INTO LON_tLCCreation VALUES ('001','L01','1001','{approved}')")
        Dim result() As String = Lc("NC", "S1", sets)
        Assert.Equal(status, result(0))
        Assert.Equal(code, Codes(result))
    End Sub

    ' A record with an entry waiting for authorisation is not held to the sanction window.
    <Fact>
    Public Sub LetterOfCreditAwaitingAuthorisationSkipsTheSanctionAge()
        FreshDb(LcRows, "INSERT INTO LON_tLCCreation VALUES ('001','L01','1001','N')", "INSERT INTO FRW_tUnAuth VALUES ('LON01','001|L01|1001','001','U2')")
        Assert.Equal("-1", Lc("NC", "S1", "SanctionDt=2026-05-31", "ValueDt=2026-11-10")(0))
    End Sub

    <Fact>
    Public Sub LetterOfCreditMissingSanctionDateIsV014()
        FreshDb(LcRows)
        Dim result() As String = Lc("GC", "SJ", "SanctionDt=")
        Assert.Equal("0", result(0))
        Assert.Equal("V014", Codes(result))
    End Sub

    ' LOD: the opening date and an unapproved sanction date must not fall before the deposit date
    ' of the grid's first row (2026-10-25); an empty sanction date is V014, not compared.
    <Theory>
    <InlineData("V014", "SanctionDt=")>
    <InlineData("V005", "OpeningDt=2026-10-24")>
    <InlineData("V005", "SanctionDt=2026-10-24", "ValueDt=2026-10-24", "OpeningDt=")>
    Public Sub LetterOfCreditDepositDate(ByVal code As String, ByVal ParamArray sets() As String)
        FreshDb(LcRows, "INSERT INTO LON_tLCCreation VALUES ('001','L01','1001','N')")
        Dim result() As String = Lc("A", "SL", sets)
        Assert.Equal("0", result(0))
        Assert.Equal(code, Codes(result))
    End Sub

    Private Shared Function LcKey(ByVal fn As String, ByVal op As String, ByVal br As String, ByVal prd As String, ByVal acct As String) As String()
        Dim tbl As String = If(fn = "FnKeyFieldValdtion", "LON_tLCCreation", "LON_tInstEnt")
        Return Run("BL_LetterOfCredit", fn, "U1", Msg(op, "S1", "<TBLCONTROL OprBrId=""001""/>", $"<{tbl} BrID=""{br}"" OprBrId=""001"" PrdID=""{prd}"" AcctID=""{acct}""/>"))
    End Function

    ' FnKeyFieldValdtion checks the account for operations other than N, FnKeyFieldValdtion1 only
    ' for N, where the account must be given.
    <Theory>
    <InlineData("FnKeyFieldValdtion", "M", "001", "L01", "1001", "-1", "")>
    <InlineData("FnKeyFieldValdtion", "N", "001", "L01", "9999", "-1", "")>
    <InlineData("FnKeyFieldValdtion", "M", "001", "L01", "9999", "0", "V015")>
    <InlineData("FnKeyFieldValdtion", "M", "002", "L01", "2001", "0", "V012")>
    <InlineData("FnKeyFieldValdtion", "M", "001", "L99", "1001", "0", "V009,V015")>
    <InlineData("FnKeyFieldValdtion1", "N", "001", "L01", "1001", "-1", "")>
    <InlineData("FnKeyFieldValdtion1", "M", "001", "L01", "9999", "-1", "")>
    <InlineData("FnKeyFieldValdtion1", "N", "001", "L01", "", "0", "V015")>
    <InlineData("FnKeyFieldValdtion1", "N", "001", "L01", "9999", "0", "V015")>
    <InlineData("FnKeyFieldValdtion1", "N", "002", "L01", "2001", "0", "V012")>
    Public Sub LetterOfCreditKeyFields(ByVal fn As String, ByVal op As String, ByVal br As String, ByVal prd As String, ByVal acct As String, ByVal status As String, ByVal code As String)
        FreshDb(LcRows)
        Dim result() As String = LcKey(fn, op, br, prd, acct)
        Assert.Equal(status, result(0))
        Assert.Equal(code, Codes(result))
    End Sub

    ' ---- BL_Letterofcreditentry ----

    ' A new letter of credit needs a loan account; any other operation a saved letter of credit.
    <Theory>
    <InlineData("A", "001", "L01", "1001", "-1", "")>
    <InlineData("M", "001", "L01", "1002", "-1", "")>
    <InlineData("M", "001", "L01", "1001", "0", "V002")>
    <InlineData("A", "001", "L01", "9999", "0", "V002")>
    <InlineData("A", "002", "L01", "2001", "0", "V002")>
    <InlineData("A", "001", "L99", "1001", "0", "V002,V002")>
    Public Sub LetterOfCreditEntry(ByVal op As String, ByVal br As String, ByVal prd As String, ByVal acct As String, ByVal status As String, ByVal code As String)
        FreshDb(Rows, "INSERT INTO LON_tLCCreation VALUES ('001','L01','1002','N')")
        Dim result() As String = Run("BL_Letterofcreditentry", "FnRecValdtn", "U1", Msg(op, "S1", "", $"<LON_tLCCreation BrID=""{br}"" PrdId=""{prd}"" AcctID=""{acct}""/>"))
        Assert.Equal(status, result(0))
        Assert.Equal(code, Codes(result))
    End Sub

    ' ---- BL_LoanMort, BL_LoanSarfaesi, BL_LoanSuite ----

    Public Shared ReadOnly Screens As New TheoryData(Of String) From {"BL_LoanMort", "BL_LoanSarfaesi", "BL_LoanSuite"}

    Private Shared Function Key(ByVal bl As String, ByVal fn As String, ByVal op As String, ByVal scr As String, ByVal br As String, ByVal prd As String, ByVal acct As String, Optional ByVal newAcct As String = "") As String()
        Return Run(bl, fn, "U1", Msg(op, scr, $"<TBLCONTROL OprBrId=""001"" NewAccountID=""{newAcct}""/>", $"<LON_tInstEnt BrID=""{br}"" OprBrId=""001"" PrdID=""{prd}"" AcctID=""{acct}""/>"))
    End Function

    <Theory, MemberData(NameOf(Screens))>
    Public Sub KeyFieldsPass(ByVal bl As String)
        FreshDb(Rows)
        Assert.Equal("-1", Key(bl, "FnKeyFieldValdtion", "M", "S1", "001", "L01", "1001")(0))
        Assert.Equal("-1", Key(bl, "FnKeyFieldValdtion1", "M", "S1", "001", "L01", "1001")(0))
    End Sub

    ' A failed branch or product check brings V015 with it where an account is given.
    <Theory, MemberData(NameOf(Screens))>
    Public Sub KeyFieldsBranchAndProduct(ByVal bl As String)
        FreshDb(Rows)
        Dim result() As String = Key(bl, "FnKeyFieldValdtion", "M", "S1", "002", "L01", "2001")
        Assert.Equal("0", result(0))
        Assert.Equal("V012,V015", Codes(result))
        result = Key(bl, "FnKeyFieldValdtion", "M", "LS11", "001", "L99", "", "")
        Assert.Equal("0", result(0))
        Assert.Equal("V009,V015", Codes(result))
        result = Key(bl, "FnKeyFieldValdtion1", "M", "S1", "001", "L99", "1001")
        Assert.Equal("0", result(0))
        Assert.Equal("V009", Codes(result))
    End Sub

    ' New entries: other screens refuse an account (V150); LS11, LS14 and LS15 take one, but a
    ' modify there needs the new account number. FnKeyFieldValdtion1 takes N without an account.
    <Theory, MemberData(NameOf(Screens))>
    Public Sub KeyFieldsAccountRules(ByVal bl As String)
        FreshDb(Rows)
        Assert.Equal("V150", Codes(Key(bl, "FnKeyFieldValdtion", "N", "S1", "001", "L01", "1001")))
        Assert.Equal("-1", Key(bl, "FnKeyFieldValdtion", "N", "S1", "001", "L01", "")(0))
        Assert.Equal("-1", Key(bl, "FnKeyFieldValdtion", "N", "LS14", "001", "L01", "1001")(0))
        Assert.Equal("V015", Codes(Key(bl, "FnKeyFieldValdtion", "M", "LS15", "001", "L01", "1001")))
        Assert.Equal("-1", Key(bl, "FnKeyFieldValdtion", "M", "LS15", "001", "L01", "1001", "1009")(0))
        Assert.Equal("-1", Key(bl, "FnKeyFieldValdtion1", "N", "S1", "001", "L01", "")(0))
        Assert.Equal("V012,V015", Codes(Key(bl, "FnKeyFieldValdtion1", "N", "S1", "002", "L01", "")))
        Assert.Equal("V150", Codes(Key(bl, "FnKeyFieldValdtion1", "N", "S1", "001", "L01", "1001")))
    End Sub

    <Theory, MemberData(NameOf(Screens))>
    Public Sub RecValdtnEchoesTheRecord(ByVal bl As String)
        FreshDb(Rows)
        Dim result() As String = Key(bl, "FnRecValdtn", "A", "S1", "001", "L01", "1001")
        Assert.Equal("-1", result(0))
        Assert.Contains("<LON_tInstEnt BrID=""001""", result(1))
    End Sub

    ' FnRecValdtn1 returns the account's record, "0" for an account not held.
    <Theory, MemberData(NameOf(Screens))>
    Public Sub RecValdtn1ReadsTheAccount(ByVal bl As String)
        FreshDb(Rows)
        Dim result() As String = Key(bl, "FnRecValdtn1", "A", "S1", "001", "L01", "1001")
        Assert.Equal("-1", result(0))
        Assert.Contains("<LON_tAcctMst BrID=""001"" PrdID=""L01"" AcctID=""1001""", result(1))
        Assert.Equal("0", Key(bl, "FnRecValdtn1", "A", "S1", "001", "L01", "9999")(0))
    End Sub

    ' ---- BL_LON_CancelLmt ----

    ' Branch (V025), product (V002, the account then unchecked), account (V002), and a warning
    ' (V017) where the account already has a record.
    <Theory>
    <InlineData("001", "L01", "1001", "-1", "")>
    <InlineData("002", "L01", "2001", "0", "V025")>
    <InlineData("001", "L99", "9999", "0", "V002")>
    <InlineData("001", "L01", "9999", "0", "V002")>
    <InlineData("001", "L01", "1002", "1", "V017")>
    <InlineData("001", "L01", "9998", "0", "V002")>
    Public Sub CancelLimit(ByVal br As String, ByVal prd As String, ByVal acct As String, ByVal status As String, ByVal code As String)
        FreshDb(Rows, "INSERT INTO SAM_tERT VALUES ('001','L01','1002')", "INSERT INTO SAM_tERT VALUES ('001','L01','9998')")
        Dim result() As String = Run("BL_LON_CancelLmt", "FnRecValdtn", "U1", Msg("A", "S1", "<TBLCONTROL OprBrId=""001""/>", $"<SAM_tERT BrID=""{br}"" PrdId=""{prd}"" AcctID=""{acct}""/>"))
        Assert.Equal(status, result(0))
        Assert.Equal(code, Codes(result))
    End Sub

    ' ---- All ----

    ' A message without the record's row: the error reaches the caller, not Nothing.
    <Theory>
    <InlineData("BL_Letterofcreditentry", "FnRecValdtn")>
    <InlineData("BL_LON_CancelLmt", "FnRecValdtn")>
    <InlineData("BL_LoanSuite", "FnRecValdtn1")>
    Public Sub MissingRecordThrows(ByVal bl As String, ByVal fn As String)
        FreshDb(Rows)
        Assert.ThrowsAny(Of Exception)(Function() Run(bl, fn, "U1", Screen()))
    End Sub

    ' One instance, a failing record (branch 002) and then a good one: the second answer holds
    ' neither the first's status nor its messages.
    <Theory>
    <InlineData("BL_LON_CancelLmt", "FnRecValdtn", "SAM_tERT")>
    <InlineData("BL_LoanSuite", "FnKeyFieldValdtion", "LON_tInstEnt")>
    <InlineData("BL_LoanMort", "FnKeyFieldValdtion1", "LON_tInstEnt")>
    <InlineData("BL_LoanSarfaesi", "FnKeyFieldValdtion", "LON_tInstEnt")>
    <InlineData("BL_LetterOfCredit", "FnKeyFieldValdtion", "LON_tLCCreation")>
    <InlineData("BL_Letterofcreditentry", "FnRecValdtn", "LON_tLCCreation")>
    Public Sub SecondCallOnOneInstance(ByVal bl As String, ByVal fn As String, ByVal tbl As String)
        FreshDb(Rows)
        Dim obj As Object = NewBL(Caption, bl)
        Dim rec As Func(Of String, String, String) = Function(br, acct) Msg("A", "S1", "<TBLCONTROL OprBrId=""001""/>", $"<{tbl} BrID=""{br}"" OprBrId=""001"" PrdID=""L01"" AcctID=""{acct}""/>")
        Dim result() As String = CallByName(obj, fn, CallType.Method, "U1", rec("002", "2001"))
        Assert.Equal("0", result(0))
        result = CallByName(obj, fn, CallType.Method, "U1", rec("001", "1001"))
        Assert.Equal("-1", result(0))
        Assert.Equal("", Codes(result))
    End Sub
End Class
