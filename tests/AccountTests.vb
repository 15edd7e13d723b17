Imports System.Xml.Linq

' Loan account creation (BL_AcctCreation), repayment schedule (BL_AcctSchDetl), special settlement
' (BL_AcctSplSett) and payouts (BL_AcctPayOuts).
Public Class AccountTests
    ''' <summary>
    ''' Seed rows that every test passes first to FreshDb: two branches, three products, loan
    ''' accounts under 001/L01, 001/21 and 002/21, and the lookup rows that a good record points at
    ''' (screen groups, designation, employee, sector AG, customer C1, application A1, revision R1,
    ''' settlement, payout P1 with types DISB and INS, savings accounts 5001 and 5002 under 001/10);
    ''' a failing case breaks one of these links, e.g. SectorCode=XX or CusID=C9.
    ''' </summary>
    Private Const Rows As String = "INSERT INTO SAM_tBranch VALUES ('001','Main'),('002','East');" &
        "INSERT INTO SAM_tProduct VALUES ('L01','Loan'),('21','Term Loan'),('10','Savings');" &
        "INSERT INTO LON_tAcctMst VALUES ('001','L01','1001'),('001','21','2001'),('001','21','2002'),('002','21','2001');" &
        "INSERT INTO LON_tScrGroup VALUES ('S1','DL'),('S2','LOD'),('S4','JL');" &
        "INSERT INTO LON_tPrdIntDev VALUES ('L01','Y','1.5','3');" &
        "INSERT INTO SAM_tDesignation VALUES ('MGR','Manager');INSERT INTO SAM_tEmployee VALUES ('001','E1','MGR');" &
        "INSERT INTO LON_tSectorType VALUES ('AG','Agriculture',NULL);INSERT INTO SAM_tCustomer VALUES ('C1','One','001');" &
        "INSERT INTO LON_tLnApplnReg VALUES ('A1','C1','001','L01','');INSERT INTO LON_tAcctSchDetl VALUES ('001','L01','1001','R1','N');" &
        "INSERT INTO LON_tAcctSplSett VALUES ('001','L01','1001','N');INSERT INTO SAM_tAcctPayOuts VALUES ('P1','001','21','2001','N');" &
        "INSERT INTO LON_tAcctPayOutType VALUES ('001','21','2001','DISB'),('001','21','2001','INS');" &
        "INSERT INTO SAM_tAcctMst VALUES ('001','10','5001','R Kumar'),('001','10','5002','S Devi')"
    ''' <summary>
    ''' Prefix for one LON_tInstEnt insert. Callers append a VALUES tuple with the approval flag and
    ''' the expiry, overdue and closed dates, written as ISO text or NULL, unlike the dd/MM/yyyy
    ''' dates in the messages.
    ''' </summary>
    Private Const InstEnt As String = "INSERT INTO LON_tInstEnt (BrID,PrdID,AcctID,IsApproved,ExpiryDt,OverdueDt,ClosedDt) VALUES "

    ''' <summary>
    ''' Captions in the &lt;CAPTIONS&gt;&lt;Table Column="Caption"/&gt; form that
    ''' clsXMLMessage.FnReadCaption searches case-insensitively. PayoutRowFailures expects the
    ''' PayOutBrID caption, "Payout Branch", inside its message text.
    ''' </summary>
    Private Const Captions As String = "<CAPTIONS><LON_tInstEnt PrdID=""Product"" AcctID=""Account"" SanctionDt=""Sanction Date"" SectorCode=""Sector""/>" &
        "<LON_tAcctSchDetl RevID=""Revision""/><SAM_tAcctPayOuts PayOutBrID=""Payout Branch"" CreditPercentage=""Credit Percentage""/></CAPTIONS>"

    ' A row: the defaults "Col=value|…" with the changes (same form) applied.
    Private Shared Function Row(ByVal table As String, ByVal defaults As String, ByVal changes As String) As XElement
        Dim el As New XElement(table)
        ' Defaults come first, so a change naming the same column overwrites it, because
        ' SetAttributeValue keeps one attribute per name. Empty pieces from a blank defaults or
        ' changes string are skipped, and "AcctID=" leaves an empty attribute rather than none,
        ' which is how a field is blanked.
        For Each pair As String In (defaults & "|" & changes).Split("|"c).Where(Function(p) p <> "")
            ' Splits at the first "=" so a value may itself hold "=", as the grid XML values do. A
            ' non-empty piece with no "=" gives -1 here, and Substring(0, -1) then throws.
            Dim i As Integer = pair.IndexOf("="c)
            el.SetAttributeValue(pair.Substring(0, i), pair.Substring(i + 1))
        Next
        Return el
    End Function

    ' A message: ENTVAR (with evOprtnTag op and screen scr), then the rows.
    Private Shared Function Msg(ByVal op As String, ByVal scr As String, ByVal ParamArray rows() As XElement) As String
        ' ENTVAR is created with the root, so it is the first child, ahead of the rows. op and scr
        ' go in as changes to fixed entity variables: menu LON01, language en-US, user U1, branch
        ' 001 and business date 2026-12-15.
        Dim root As New XElement("SCREEN", Row("ENTVAR", "evMnuId=LON01|evUsrBrwLang=en-US|evUsrId=U1|evBrId=001|evBusnsDt=2026-12-15|evDateTime=2026-12-15 10:00:00|evJobRole=OFFICER", "evOprtnTag=" & op & "|evScrId=" & scr))
        ' Rows keep their argument order. Sch relies on this because its record must be the first
        ' table once ENTVAR is split off.
        root.Add(rows)
        Return root.ToString()
    End Function

    ' The instance that Call1 calls when a test keeps one; a new one per call otherwise.
    Private Shared Kept As Object

    Private Shared Function Call1(ByVal blName As String, ByVal fn As String, ByVal ParamArray args() As Object) As String()
        ' Kept is shared state. While ASecondCallStartsAfresh holds an instance there, every call
        ' goes to that instance through late-bound CallByName; otherwise RunWith builds a fresh
        ' instance for each call with Captions.
        If Kept IsNot Nothing Then Return CallByName(Kept, fn, CallType.Method, args)
        Return RunWith(Captions, blName, fn, args)
    End Function

    Private Shared Sub Expect(ByVal status As String, ByVal expected As String, ByVal result() As String)
        ' result(0) is the status, and "-1" with no codes is the passing answer throughout.
        Assert.Equal(status, result(0))
        ' The expected codes are compared as one comma-separated string, so order and repeats such
        ' as "V002,V002" must match exactly.
        Assert.Equal(expected, Codes(result))
    End Sub

    ' ---- BL_AcctCreation: key fields ----
    Private Shared Function Key(ByVal fn As String, ByVal scr As String, ByVal op As String, ByVal inst As String, Optional ByVal newAcct As String = "") As String()
        ' The first argument "U1" matches evUsrId. TBLCONTROL carries NewAccountID, which only the
        ' LS11 and LS14 cases fill, and inst overrides the key of account 001/L01/1001.
        Return Call1("BL_AcctCreation", fn, "U1", Msg(op, scr, Row("TBLCONTROL", "OprBrId=001|NewAccountID=" & newAcct, ""),
            Row("LON_tInstEnt", "OprBrId=001|BrID=001|PrdID=L01|AcctID=1001", inst)))
    End Function

    <Fact>
    Public Sub KeyFieldsOfAnExistingAccountPass()
        FreshDb(Rows)
        ' Account 001/L01/1001 is in Rows, so the unchanged key expects a pass.
        Expect("-1", "", Key("FnKeyFieldValdtion", "S1", "M", ""))
    End Sub

    ''' <summary>
    ''' Columns: screen, operation, key change, NewAccountID, status, codes. For example, BrID=009
    ''' names no branch and expects V012 and V015, while the 002/21/2001 key exists but expects V012
    ''' alone.
    ''' </summary>
    <Theory>
    <InlineData("S1", "M", "BrID=009", "", "0", "V012,V015")>
    <InlineData("S1", "M", "PrdID=L99", "", "0", "V009,V015")>
    <InlineData("S1", "M", "AcctID=9999", "", "0", "V015")>
    <InlineData("S1", "M", "AcctID=", "", "-1", "")>
    <InlineData("S1", "M", "BrID=002|PrdID=21|AcctID=2001", "", "0", "V012")>
    <InlineData("S1", "N", "AcctID=", "", "-1", "")>
    <InlineData("S1", "N", "", "", "0", "V150")>
    <InlineData("LS11", "M", "", "", "0", "V015")>
    <InlineData("LS11", "M", "", "1002", "0", "V015")>
    <InlineData("LS11", "N", "AcctID=", "", "0", "V015")>
    <InlineData("LS11", "N", "BrID=002|PrdID=21|AcctID=2001", "", "0", "V012")>
    Public Sub KeyFieldRules(ByVal scr As String, ByVal op As String, ByVal inst As String, ByVal newAcct As String, ByVal status As String, ByVal codes As String)
        ' Branch 002 is not open to the operating branch; its account 2001 is held and approved.
        FreshDb(Rows, InstEnt & "('002','21','2001','Y',NULL,NULL,NULL)")
        Expect(status, codes, Key("FnKeyFieldValdtion", scr, op, inst, newAcct))
    End Sub

    <Fact>
    Public Sub RenewalScreensNeedAnApprovedAccount()
        ' This is the key that fails with V015 under LS11 and M, but here the account is approved
        ' in LON_tInstEnt and screen LS14 expects a pass.
        FreshDb(Rows, InstEnt & "('001','L01','1001','Y',NULL,NULL,NULL)")
        Expect("-1", "", Key("FnKeyFieldValdtion", "LS14", "M", "", "1002"))
    End Sub

    ' Other operations get no account rule; a new entry (N) carries no account ID.
    <Theory>
    <InlineData("M", "AcctID=9999")>
    <InlineData("N", "AcctID=")>
    Public Sub KeyFields1Passes(ByVal op As String, ByVal inst As String)
        FreshDb(Rows)
        ' AcctID=9999 fails FnKeyFieldValdtion with V015 yet passes here, so this function applies
        ' no account rule.
        Expect("-1", "", Key("FnKeyFieldValdtion1", "S1", op, inst))
    End Sub

    <Theory>
    <InlineData("M", "BrID=009", "V012")>
    <InlineData("M", "PrdID=L99", "V009")>
    <InlineData("N", "", "V150")>
    Public Sub KeyFields1Failures(ByVal op As String, ByVal inst As String, ByVal codes As String)
        FreshDb(Rows)
        ' Unlike KeyFieldRules, BrID=009 expects V012 alone here, with no V015 after it.
        Expect("0", codes, Key("FnKeyFieldValdtion1", "S1", op, inst))
    End Sub

    ' ---- BL_AcctCreation: the whole record (dates dd/MM/yyyy, business date 15/12/2026) ----
    Private Const Account As String = "OprBrID=001|BrID=001|PrdID=L01|AcctID=1001|SanctionDt=01/12/2026|EmpDgnCd=MGR|SanctionBy=E1|ExpiryDt=01/12/2031|" &
        "OpeningDt=10/12/2026|RepayStDt=10/01/2027|ValueDt=10/12/2026|LnAmt=300000|SanctionAmt=300000|TotEligibleAmt=400000|AppliedAmt=350000|" &
        "SectorCode=AG|CusBrID=001|CusID=C1|AppRegNo=A1|AlterAcctID=1001|IntVariance=Lsthan|IntVarRate=1"

    Private Shared Function Rec(ByVal scr As String, ByVal inst As String, Optional ByVal ctl As String = "", Optional ByVal op As String = "NC") As String()
        ' The operation defaults to NC. ctl overrides TBLCONTROL, whose AddressHdn must be
        ' non-empty (MissingAddressIsV013) and which also carries the LOD deposit grid.
        Return Call1("BL_AcctCreation", "FnRecValdtn", "U1", Msg(op, scr, Row("TBLCONTROL", "OprBrId=001|AddressHdn=12 Main St", ctl), Row("LON_tInstEnt", Account, inst)))
    End Function

    <Fact>
    Public Sub GoodAccountRecordPasses()
        ' The instalment row is left unapproved ('N'), the state to which the sanction-window rule
        ' applies.
        FreshDb(Rows, InstEnt & "('001','L01','1001','N',NULL,NULL,NULL)")
        Expect("-1", "", Rec("S1", ""))
    End Sub

    ''' <summary>
    ''' Each case changes one field of Account. For example, ExpiryDt=20/11/2026 falls before the
    ''' sanction date 01/12/2026 and expects V006 twice, and TotEligibleAmt=250000 is below
    ''' SanctionAmt and AppliedAmt and expects V007 twice.
    ''' </summary>
    <Theory>
    <InlineData("S1", "SanctionDt=01/04/2026", "V005")>
    <InlineData("S1", "SanctionDt=20/12/2026|ValueDt=20/12/2026|OpeningDt=", "V007")>
    <InlineData("S4", "SanctionDt=", "V014")>
    <InlineData("S1", "EmpDgnCd=CLK", "V002,V002")>
    <InlineData("S1", "SanctionBy=E9", "V002")>
    <InlineData("S1", "ExpiryDt=20/11/2026", "V006,V006")>
    <InlineData("S1", "OpeningDt=20/12/2026", "V007")>
    <InlineData("S1", "OpeningDt=28/11/2026|RepayStDt=", "V007")>
    <InlineData("S1", "RepayStDt=05/12/2026", "V005")>
    <InlineData("S1", "ValueDt=28/11/2026", "V007")>
    <InlineData("S1", "TotEligibleAmt=250000", "V007,V007")>
    <InlineData("S1", "SanctionAmt=250000", "V007")>
    <InlineData("S1", "AppliedAmt=250000", "V007")>
    <InlineData("S1", "SectorCode=XX", "V002")>
    <InlineData("S1", "CusBrID=009", "V002,V002")>
    <InlineData("S1", "CusID=C9", "V002")>
    <InlineData("S1", "AppRegNo=A9", "V002")>
    <InlineData("S1", "AlterAcctID=1009", "V002")>
    <InlineData("S1", "IntVarRate=2", "V007")>
    <InlineData("S1", "IntVariance=Grthan|IntVarRate=3.5", "V007")>
    Public Sub AccountRecordFailures(ByVal scr As String, ByVal inst As String, ByVal codes As String)
        FreshDb(Rows, InstEnt & "('001','L01','1001','N',NULL,NULL,NULL)")
        Expect("0", codes, Rec(scr, inst))
    End Sub

    <Fact>
    Public Sub MissingAddressIsV013()
        FreshDb(Rows, InstEnt & "('001','L01','1001','N',NULL,NULL,NULL)")
        Expect("0", "V013", Rec("S1", "", "AddressHdn="))
    End Sub

    ' The sanction window applies only to a record awaiting approval, with no entry of it waiting
    ' for authorisation; a variance other than Lsthan/Grthan is not bounded; JL checks neither value
    ' date, repayment start nor applied amount.
    <Theory>
    <InlineData("S1", "Y", "SanctionDt=01/04/2026")>
    <InlineData("S1", "N", "SanctionDt=01/04/2026", "INSERT INTO FRW_tUnAuth VALUES ('LON01','001|L01|1001','001','U2')")>
    <InlineData("S1", "N", "IntVariance=X|IntVarRate=9")>
    <InlineData("S4", "N", "ValueDt=|RepayStDt=01/01/2020|AppliedAmt=1")>
    Public Sub AccountRecordRulesThatPass(ByVal scr As String, ByVal approved As String, ByVal inst As String, Optional ByVal unAuth As String = "")
        ' unAuth, when given, inserts a FRW_tUnAuth row in the column order MnuID, KeyVal,
        ' OprBrID, UsrID. Its LON01, "001|L01|1001" and 001 match what
        ' TTUnAuthorized.FnFetchFrmUnAuth queries, so it reports a waiting record.
        FreshDb(Rows, InstEnt & $"('001','L01','1001','{approved}',NULL,NULL,NULL)", unAuth)
        ' Only the status is checked; codes are not compared.
        Assert.Equal("-1", Rec(scr, inst)(0))
    End Sub

    ' LOD: the first deposit of the grid may not follow the opening or the sanction date.
    <Theory>
    <InlineData("01/12/2026", "-1", "")>
    <InlineData("05/12/2026", "0", "V005")>
    <InlineData("12/12/2026", "0", "V005,V005")>
    Public Sub DepositDateOfLoanOnDeposit(ByVal depDt As String, ByVal status As String, ByVal codes As String)
        FreshDb(Rows, InstEnt & "('001','L01','1001','N',NULL,NULL,NULL)")
        ' With opening date 10/12/2026 and sanction date 01/12/2026, DepDt 05/12/2026 follows only
        ' the sanction date and expects one V005. 12/12/2026 follows both and expects two.
        Dim grid As String = $"<GRID><ROW DepDt=""{depDt}""/></GRID>"
        ' The grid travels as the value of LODGrid_GrdXml. Row keeps its inner "=" signs, but a
        ' "|" inside the grid would split it.
        Expect(status, codes, Rec("S2", "", "LODGrid_GrdXml=" & grid))
    End Sub

    ' ---- BL_AcctSchDetl and BL_AcctSplSett (record first: they read Tables(0)) ----
    Private Shared Function Sch(ByVal bl As String, ByVal op As String, ByVal fields As String, Optional ByVal jobRole As String = "OFFICER") As String()
        Dim msgXml As XElement = XElement.Parse(Msg(op, "S1", Row("LON_tAcctSchDetl", "BrID=001|PrdID=L01|AcctID=1001|RevID=R1|PurPose=Rephase|RevIntVariance=Grthan|RevIntVarRate=2", fields)))
        ' evJobRole is set after the message is built because Msg fixes OFFICER. EDPCLRK in
        ' ScheduleRulesThatPass is the role that skips the expiry check.
        msgXml.Element("ENTVAR").SetAttributeValue("evJobRole", jobRole)
        Return Call1(bl, "FnRecValdtn", msgXml.ToString())
    End Function

    <Fact>
    Public Sub GoodScheduleRevisionPasses()
        ' Expiry 2031-12-01 lies after the business date 2026-12-15, and the overdue and closed
        ' dates are NULL.
        FreshDb(Rows, InstEnt & "('001','L01','1001','Y','2031-12-01',NULL,NULL)")
        Expect("-1", "", Sch("BL_AcctSchDetl", "MC", ""))
    End Sub

    <Theory>
    <InlineData("MC", "RevID=R9", "", "V002")>
    <InlineData("NC", "BrID=009", "", "V012,V015")>
    <InlineData("NC", "PrdID=L99", "INSERT INTO LON_tPrdIntDev VALUES ('L99','N','0','0')", "V009,V015")>
    <InlineData("NC", "AcctID=1009", "", "V015")>
    <InlineData("MC", "", "ExpiryDt='2026-12-01'", "V256")>
    <InlineData("MC", "", "OverdueDt='2026-12-15'", "V257")>
    <InlineData("MC", "PurPose=Regularise", "OverdueDt='2026-11-01'", "V257")>
    <InlineData("MC", "PurPose=Regularise", "ClosedDt='2026-12-15'", "V258")>
    <InlineData("MC", "PurPose=Foreclosure", "ClosedDt='2027-01-31'", "V259")>
    <InlineData("MC", "RevIntVarRate=3.5", "", "V007")>
    <InlineData("MC", "RevIntVariance=Lsthan", "", "V007")>
    Public Sub ScheduleFailures(ByVal op As String, ByVal fields As String, ByVal acctSet As String, ByVal codes As String)
        ' acctSet is empty, a whole INSERT (the L99 product's interest row), or a SET clause
        ' turned into an UPDATE of the single instalment row.
        FreshDb(Rows, InstEnt & "('001','L01','1001','Y','2031-12-01',NULL,NULL)", If(acctSet = "" OrElse acctSet.StartsWith("INSERT"), acctSet, "UPDATE LON_tInstEnt SET " & acctSet))
        Expect("0", codes, Sch("BL_AcctSchDetl", op, fields))
    End Sub

    ' A new revision needs no RevID on file; a data-entry clerk's schedule skips the expiry check;
    ' an account overdue only after the business date is regular; a later closing passes Regularise.
    <Theory>
    <InlineData("NC", "RevID=R9", "", "OFFICER")>
    <InlineData("MC", "", "ExpiryDt='2026-12-01'", "EDPCLRK")>
    <InlineData("MC", "", "OverdueDt='2026-12-16'", "OFFICER")>
    <InlineData("MC", "PurPose=Regularise", "ClosedDt='2026-12-16'", "OFFICER")>
    Public Sub ScheduleRulesThatPass(ByVal op As String, ByVal fields As String, ByVal acctSet As String, ByVal jobRole As String)
        ' Here acctSet is only ever empty or a SET clause.
        FreshDb(Rows, InstEnt & "('001','L01','1001','Y','2031-12-01',NULL,NULL)", If(acctSet = "", "", "UPDATE LON_tInstEnt SET " & acctSet))
        Expect("-1", "", Sch("BL_AcctSchDetl", op, fields, jobRole))
    End Sub

    ' A delete answers "-1" only while the revision (settlement) awaits approval, "1" otherwise.
    <Theory>
    <InlineData("BL_AcctSchDetl", "LON_tAcctSchDetl", "N", "-1")>
    <InlineData("BL_AcctSchDetl", "LON_tAcctSchDetl", "Y", "1")>
    <InlineData("BL_AcctSplSett", "LON_tAcctSplSett", "N", "-1")>
    <InlineData("BL_AcctSplSett", "LON_tAcctSplSett", "Y", "1")>
    Public Sub DeleteNeedsAnUnapprovedRecord(ByVal bl As String, ByVal table As String, ByVal approved As String, ByVal status As String)
        ' The UPDATE sets the flag on every row of the table; Rows puts exactly one row in each of
        ' the two tables, for 001/L01/1001.
        FreshDb(Rows, InstEnt & "('001','L01','1001','Y','2031-12-01',NULL,NULL)", $"UPDATE {table} SET IsApproved = '{approved}'")
        Assert.Equal(status, Sch(bl, "D", "")(0))
    End Sub

    ' A delete whose branch (002, not open to the operating branch) failed stays failed when the
    ' approval check passes.
    <Theory>
    <InlineData("BL_AcctSchDetl", "0")>
    <InlineData("BL_AcctSplSett", "1")>
    <InlineData("BL_AcctPayOuts", "1")>
    Public Sub DeleteKeepsAnEarlierFailure(ByVal bl As String, ByVal status As String)
        ' No instalment row is inserted. These 002/21/2001 rows give each delete a record to find
        ' in branch 002.
        FreshDb(Rows, "INSERT INTO LON_tAcctSchDetl VALUES ('002','21','2001','R1','N');INSERT INTO LON_tAcctSplSett VALUES ('002','21','2001','N');" &
            "INSERT INTO SAM_tAcctPayOuts VALUES ('P2','002','21','2001','N')")
        ' Each BL expects V012, but the statuses differ: the schedule answers "0", while
        ' settlement and payouts answer "1".
        Expect(status, "V012", If(bl = "BL_AcctPayOuts", Pay("D", "BrID=002|PayOutID=P2", ""), Sch(bl, "D", "BrID=002|PrdID=21|AcctID=2001")))
    End Sub

    <Fact>
    Public Sub GoodSpecialSettlementPasses()
        FreshDb(Rows)
        Assert.Equal("-1", Sch("BL_AcctSplSett", "MC", "")(0))
    End Sub

    <Theory>
    <InlineData("BrID=009", "V012,V002", "The Account entered does not exist. 1001")>
    <InlineData("PrdID=L99", "V002", "The Product entered does not exist. L99")>
    <InlineData("AcctID=1009", "V002", "The Account entered does not exist. 1009")>
    Public Sub SpecialSettlementFailures(ByVal fields As String, ByVal codes As String, ByVal text As String)
        FreshDb(Rows)
        ' result(1) is the message XML, and Assert.Contains checks its filled text. For BrID=009
        ' the text still names account 1001.
        Dim result() As String = Sch("BL_AcctSplSett", "MC", fields)
        Expect("0", codes, result)
        Assert.Contains(text, result(1))
    End Sub

    ' ---- BL_AcctPayOuts.FnRecValdtn: the payouts of loan account 001/21/2001 with their grid ----
    Private Const GoodGrid As String = "DISB,60,1,Y,Y,5001;DISB,40,2,N,N,X9;INS,100,3,N,Y,5002"

    ' Grid rows "Type,Pct,Seq,ExcessCredit,OwnBank,Acct;…" (own-bank accounts under 001/10).
    Private Shared Function Grid(ByVal rowsText As String) As String
        ' Empty text or text that is already XML, such as "<GRID/>", passes through unchanged, so
        ' a caller can send no grid or a hand-written one.
        If rowsText = "" OrElse rowsText.StartsWith("<") Then Return rowsText
        Dim g As New XElement("GRID")
        For Each r As String In rowsText.Split(";"c)
            ' Each row needs six comma-separated fields, or f(5) throws. The payout branch and
            ' product are fixed at 001 and 10, where savings accounts 5001 and 5002 exist.
            Dim f() As String = r.Split(","c)
            g.Add(New XElement("ROW", New XAttribute("PayOutType", f(0)), New XAttribute("CreditPercentage", f(1)), New XAttribute("SequenceNo", f(2)),
                New XAttribute("ExcessAmtCredit", f(3)), New XAttribute("IsOwnBank", f(4)), New XAttribute("PayOutBrID", "001"), New XAttribute("PayOutPrdID", "10"), New XAttribute("PayOutAcctID", f(5))))
        Next
        ' DisableFormatting keeps the grid on one line with no indentation inside the attribute
        ' value that carries it.
        Return g.ToString(SaveOptions.DisableFormatting)
    End Function

    Private Shared Function Pay(ByVal op As String, ByVal fields As String, ByVal grd As String) As String()
        ' fields override the payout record's key, e.g. BrID=002 or PayOutID=P9, and the grid
        ' rides in TBLCONTROL as GrdAcctPayOut_GrdXml.
        Return Call1("BL_AcctPayOuts", "FnRecValdtn", Msg(op, "S1", Row("SAM_tAcctPayOuts", "BrID=001|PrdId=21|AcctID=2001|PayOutID=P1", fields),
            Row("TBLCONTROL", "OprBrId=001", "GrdAcctPayOut_GrdXml=" & Grid(grd))))
    End Function

    <Fact>
    Public Sub GoodPayoutsPass()
        FreshDb(Rows)
        ' GoodGrid has DISB shares 60 + 40 = 100, INS 100, sequences 1, 2, 3 and one other-bank
        ' account X9 with IsOwnBank N.
        Expect("-1", "", Pay("MC", "", GoodGrid))
    End Sub

    ''' <summary>
    ''' DISB 60 + 30 = 90 expects V043. Sequences 1 and 3 skip 2 and expect V063 with status "0",
    ''' the only "0" among these cases; the others answer "1".
    ''' </summary>
    <Theory>
    <InlineData("MC", "BrID=002", "", "1", "V012")>
    <InlineData("MC", "PrdId=22", "", "1", "V009,V015")>
    <InlineData("MC", "AcctID=2009", "", "1", "V015")>
    <InlineData("MC", "AcctID=2002|PayOutID=", "<GRID/>", "1", "V285")>
    <InlineData("MC", "PayOutID=P9", "", "1", "V002")>
    <InlineData("A", "PayOutID=", "", "1", "")>
    <InlineData("MC", "", "DISB,60,1,Y,Y,5001;DISB,30,2,N,N,X9", "1", "V043")>
    <InlineData("MC", "", "DISB,100,0,Y,Y,5001", "1", "V002")>
    <InlineData("MC", "", "DISB,100,1,Y,Y,5009", "1", "V002")>
    <InlineData("MC", "", "LOAN,100,1,Y,Y,5001", "1", "V002")>
    <InlineData("MC", "", "DISB,60,1,Y,Y,5001;DISB,40,1,N,N,X9", "1", "V002")>
    <InlineData("MC", "", "DISB,60,1,Y,Y,5001;DISB,40,3,N,N,X9", "0", "V063")>
    <InlineData("MC", "", "DISB,60,1,Y,Y,5001;DISB,40,2,Y,Y,5002", "1", "V042")>
    <InlineData("MC", "", "DISB,60,1,N,Y,5001;DISB,40,2,N,N,X9", "1", "V186")>
    Public Sub PayoutFailures(ByVal op As String, ByVal fields As String, ByVal grd As String, ByVal status As String, ByVal codes As String)
        FreshDb(Rows)
        Expect(status, codes, Pay(op, fields, grd))
    End Sub

    ' A delete passes only while the account's payouts all await approval.
    <Theory>
    <InlineData("N", "-1", "")>
    <InlineData("Y", "1", "V099")>
    Public Sub DeletePayouts(ByVal approved As String, ByVal status As String, ByVal codes As String)
        ' Sets the flag on every payout row, which is P1 alone in Rows.
        FreshDb(Rows, $"UPDATE SAM_tAcctPayOuts SET IsApproved = '{approved}'")
        Expect(status, codes, Pay("D", "", ""))
    End Sub

    ' ---- BL_AcctPayOuts.FnRecValdn: one payout row ----
    Private Shared Function PayRow(ByVal fields As String) As String()
        ' DPayOutBrID and PayoutAcctName go out empty; the passing case expects them back filled.
        Return Call1("BL_AcctPayOuts", "FnRecValdn", Msg("MC", "S1",
            Row("SAM_tAcctPayOuts", "BrID=001|PrdID=21|AcctID=2001|PayOutID=P1|PayOutBrID=001|DPayOutBrID=|PayOutPrdID=10|PayOutAcctID=5001|IsOwnBank=Y|PayOutType=DISB|SequenceNo=1", fields),
            Row("TBLCONTROL", "OprBrId=001|GrdAcctPayOut_GrdXml=|PayoutAcctName=", "")))
    End Function

    <Fact>
    Public Sub GoodPayoutRowPassesAndGetsItsNames()
        FreshDb(Rows)
        Dim result() As String = PayRow("")
        Expect("-1", "", result)
        Dim doc As XElement = XElement.Parse(result(1))
        ' The expected names come from Rows: branch 001 and savings account 001/10/5001.
        Assert.Equal("Main", doc.Element("SAM_tAcctPayOuts").Attribute("DPayOutBrID").Value)
        Assert.Equal("R Kumar", doc.Element("TBLCONTROL").Attribute("PayoutAcctName").Value)
    End Sub

    <Theory>
    <InlineData("PayOutBrID=009", "The Payout Branch entered does not exist.")>
    <InlineData("PayOutPrdID=99", "")>
    <InlineData("PayOutAcctID=5009", "")>
    <InlineData("PayOutPrdID=21|PayOutAcctID=2001", "")>
    <InlineData("PayOutType=LOAN", "")>
    <InlineData("SequenceNo=0", "")>
    Public Sub PayoutRowFailures(ByVal fields As String, ByVal text As String)
        ' Adds loan account 001/21/2001 to SAM_tAcctMst, so the PayOutPrdID=21 case expects V002
        ' even though an account with that key exists.
        FreshDb(Rows, "INSERT INTO SAM_tAcctMst VALUES ('001','21','2001','Loan itself')")
        Dim result() As String = PayRow(fields)
        Expect("0", "V002", result)
        ' An empty text is contained in any message, so only the branch case checks its wording.
        Assert.Contains(text, result(1))
    End Sub

    <Fact>
    Public Sub OtherBanksAccountIsNotLookedUp()
        FreshDb(Rows)
        ' Account X9 is absent from SAM_tAcctMst, yet with IsOwnBank=N a pass is expected.
        Assert.Equal("-1", PayRow("IsOwnBank=N|PayOutAcctID=X9")(0))
    End Sub

    ' One instance, two calls: after a failed check the next good record passes with no messages.
    <Theory>
    <InlineData("BL_AcctCreation", "FnKeyFieldValdtion", "AcctID=9999")>
    <InlineData("BL_AcctCreation", "FnKeyFieldValdtion1", "BrID=009")>
    <InlineData("BL_AcctCreation", "FnRecValdtn", "SectorCode=XX")>
    <InlineData("BL_AcctSchDetl", "FnRecValdtn", "RevID=R9")>
    <InlineData("BL_AcctSplSett", "FnRecValdtn", "BrID=009")>
    <InlineData("BL_AcctPayOuts", "FnRecValdn", "PayOutBrID=009")>
    Public Sub ASecondCallStartsAfresh(ByVal bl As String, ByVal fn As String, ByVal bad As String)
        FreshDb(Rows, InstEnt & "('001','L01','1001','Y','2031-12-01',NULL,NULL)")
        ' Kept routes every Call1 in this case to one instance built with Captions.
        Kept = NewBL(Captions, bl)
        Try
            ' one maps a field change to the helper for the chosen BL and function, so both calls
            ' take the same path.
            Dim one As Func(Of String, String()) = Function(f) If(bl = "BL_AcctPayOuts", PayRow(f), If(bl <> "BL_AcctCreation", Sch(bl, "MC", f),
                If(fn = "FnRecValdtn", Rec("S1", f), Key(fn, "S1", "M", f))))
            ' The first call must fail. The second, with no changes, must pass with no codes,
            ' which shows nothing from the failure carries over inside the instance.
            Assert.NotEqual("-1", one(bad)(0))
            Expect("-1", "", one(""))
        Finally
            ' Clearing the shared Kept in Finally means later cases get fresh instances even when
            ' an assertion throws.
            Kept = Nothing
        End Try
    End Sub
End Class
