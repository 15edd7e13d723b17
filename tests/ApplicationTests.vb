Imports System.Xml.Linq

' Applications, appraisal and documents: in-principal and risk assessment, the loan application
' register, the defaulters list, document types, loan document details and sector types.
Public Class ApplicationTests
    ''' <summary>
    ''' Fixture rows. Loan accounts are 1001 at branch 001 and 2001 at branch 002. Both BRS_tInstEnt
    ''' records sit at branch 001: 2001 carries other bank B01 and branch OB1, and 2002 leaves both
    ''' blank. Application A1 has no sanctioning officer, while A2 is sanctioned by E1. Customer C2
    ''' is already listed as a defaulter on account 1001. D1 and S1 are the only document and sector
    ''' codes held.
    ''' </summary>
    Private Const Rows As String = "INSERT INTO SAM_tBranch VALUES ('001','Main');INSERT INTO SAM_tBranch VALUES ('002','East');" &
        "INSERT INTO SAM_tProduct VALUES ('L01','Loan');INSERT INTO LON_tAcctMst VALUES ('001','L01','1001');INSERT INTO LON_tAcctMst VALUES ('002','L01','2001');" &
        "INSERT INTO BRS_tInstEnt VALUES ('001','L01','2001','B01','OB1');INSERT INTO BRS_tInstEnt VALUES ('001','L01','2002','','');" &
        "INSERT INTO SAM_tOBnk VALUES ('B01','Other Bank');INSERT INTO SAM_tOBBranches VALUES ('B01','OB1','Other Branch');" &
        "INSERT INTO SAM_tCustomer VALUES ('C1','One','001');INSERT INTO SAM_tCustomer VALUES ('C2','Two','001');" &
        "INSERT INTO LON_tLnApplnReg VALUES ('A1','C1','001','L01','');INSERT INTO LON_tLnApplnReg VALUES ('A2','C1','001','L01','E1');" &
        "INSERT INTO LON_tSanctAuth VALUES ('E1','Officer');INSERT INTO LON_tDefaultersList VALUES ('C2','001','L01','1001');" &
        "INSERT INTO LON_tDocumentType VALUES ('D1','Title deed','');INSERT INTO LON_tSectorType VALUES ('S1','Agriculture','')"

    ''' <summary>
    ''' The caption texts are what the expected messages quote. For example, SanctionBy="Sanctioned
    ''' by" yields "The Sanctioned by entered …" and OBnkID="Other bank" yields "The Other bank
    ''' entered does not exist."
    ''' </summary>
    Private Const Cap As String = "<CAPTIONS><BRS_tInstEnt AcctID=""Account"" OBnkID=""Other bank"" OBrID=""Other branch""/>" &
        "<LON_tLnApplnReg LANo=""Application"" CusID=""Customer"" BrID=""Branch"" PrdID=""Product"" SanctionBy=""Sanctioned by""/>" &
        "<LON_tDefaultersList CusID=""Customer"" AcctID=""Account""/><LON_tDocumentType DocName=""Name"" HighLevel=""High level""/>" &
        "<LON_tSectorType SectorCode=""Code"" SectorName=""Name"" HighLevel=""High level""/><INT_tAcctMst AcctID=""Account""/></CAPTIONS>"

    ' A message with the operation tag and the given rows (no TBLCONTROL: these screens read table 0).
    Private Shared Function Msg(ByVal tag As String, ByVal ParamArray rows() As String) As String
        ' The user (U1) and login branch (001) are fixed. Records whose branch is 002 or 009 are
        ' the cases expected to get V012 in the key-field tests. Rows are appended verbatim and in
        ' order, so a caller can put a TBLCONTROL element after the record.
        Return "<SCREEN><ENTVAR evMnuId=""LON01"" evUsrBrwLang=""en-US"" evOprtnTag=""" & tag & """ evUsrId=""U1"" evScrId=""S1"" evBrId=""001"" " &
            "evBusnsDt=""2026-12-15"" evDateTime=""2026-12-15 10:00:00""/>" & String.Join("", rows) & "</SCREEN>"
    End Function

    ' Calls a BL function as a caller would, with this area's captions.
    Private Shared Function Call1(ByVal blName As String, ByVal fn As String, ByVal ParamArray args() As Object) As Object
        ' The result comes back as Object. Callers assign it straight to String() or pass it as a
        ' String, which relies on late-bound conversion. Element 0 is the status and element 1 the
        ' message text or returned XML.
        Return RunWith(Cap, blName, fn, args)
    End Function

    ''' <summary>
    ''' The default other bank B01 and branch OB1 match the seeded SAM_tOBnk and SAM_tOBBranches
    ''' rows. A record built without overrides therefore passes the other-bank checks.
    ''' </summary>
    Private Shared Function Inst(ByVal br As String, ByVal prd As String, ByVal acct As String, Optional ByVal obnk As String = "B01", Optional ByVal obr As String = "OB1") As String
        Return $"<BRS_tInstEnt BrID=""{br}"" PrdID=""{prd}"" AcctID=""{acct}"" OBnkID=""{obnk}"" OBrID=""{obr}""/>"
    End Function

    ''' <summary>
    ''' Reads the AcctID of every child of the returned root in document order, joined with commas;
    ''' two rows for 2001 and 2002 give "2001,2002". A child without AcctID would throw rather than
    ''' be skipped.
    ''' </summary>
    Private Shared Function AcctIDs(ByVal xml As String) As String
        Return String.Join(",", XDocument.Parse(xml).Root.Elements().Select(Function(e) e.Attribute("AcctID").Value))
    End Function

    ' ---- BL_InPrincipal and BL_RiskAssessment (the same rules on BRS_tInstEnt) ----
    Public Shared ReadOnly InstScreens As New TheoryData(Of String) From {"BL_InPrincipal", "BL_RiskAssessment"}

    ''' <summary>
    ''' Both BRS_tInstEnt rows come back, including 2002 with its blank other bank. Nothing from
    ''' LON_tAcctMst appears, since account 1001 has no BRS_tInstEnt row in this fixture.
    ''' </summary>
    <Theory, MemberData(NameOf(InstScreens))>
    Public Sub FuncInitCompReturnsTheScreensRecords(ByVal blName As String)
        FreshDb(Rows)
        Assert.Equal("2001,2002", AcctIDs(Call1(blName, "FuncInitComp")))
    End Sub

    <Theory, MemberData(NameOf(InstScreens))>
    Public Sub FuncSelectDetailsReturnsTheRecord(ByVal blName As String)
        FreshDb(Rows)
        ' Arguments are user, branch, product and account. Single() also asserts that exactly one
        ' row matches the key.
        Dim row As XElement = XDocument.Parse(Call1(blName, "FuncSelectDetails", "U1", "001", "L01", "2001")).Root.Elements().Single()
        Assert.Equal("2001", row.Attribute("AcctID").Value)
        Assert.Equal("OB1", row.Attribute("OBrID").Value)
        ' An unknown account gives an empty root rather than an error or Nothing.
        Assert.Empty(XDocument.Parse(Call1(blName, "FuncSelectDetails", "U1", "001", "L01", "9999")).Root.Elements())
    End Sub

    <Theory, MemberData(NameOf(InstScreens))>
    Public Sub KeyFieldsOfAGoodRecordPass(ByVal blName As String)
        FreshDb(Rows)
        ' Tag M, branch 001, product L01, account 2001 with B01/OB1. Status "-1" means passed, and
        ' the empty code string means no messages.
        Dim result() As String = Call1(blName, "FnKeyFieldValdtion", "U1", Msg("M", Inst("001", "L01", "2001")))
        Assert.Equal("-1", result(0))
        Assert.Equal("", Codes(result))
    End Sub

    ' A later account check that passes keeps an earlier branch failure; tag N skips the account.
    Public Shared ReadOnly KeyFieldCases As IEnumerable(Of Object()) =
        From bl In {"BL_InPrincipal", "BL_RiskAssessment"}, c In New Object()() {
            New Object() {"M", "009", "L01", "2001", "0", "V012"},
            New Object() {"M", "001", "L09", "2001", "0", "V009,V002"},
            New Object() {"M", "001", "L01", "9999", "0", "V002"},
            New Object() {"N", "001", "L01", "9999", "-1", ""},
            New Object() {"M", "001", "L01", "", "-1", ""}}
        Select New Object() {bl}.Concat(c).ToArray()

    ''' <summary>
    ''' The query crosses the two screen names with five cases, giving ten rows laid out as screen,
    ''' tag, branch, product, account, status, codes. Product L09 gives V009 for the product and
    ''' V002 for the account, because 2001 is not held under L09. A blank account gives "-1", so
    ''' blanks are not looked up.
    ''' </summary>
    <Theory, MemberData(NameOf(KeyFieldCases))>
    Public Sub KeyFieldChecks(ByVal blName As String, ByVal tag As String, ByVal br As String, ByVal prd As String, ByVal acct As String, ByVal status As String, ByVal codes1 As String)
        FreshDb(Rows)
        Dim result() As String = Call1(blName, "FnKeyFieldValdtion", "U1", Msg(tag, Inst(br, prd, acct)))
        Assert.Equal(status, result(0))
        Assert.Equal(codes1, Codes(result))
    End Sub

    ' The other bank and its branch are checked when given; a failure is a V002 message and status
    ' "0".
    Public Shared ReadOnly OtherBankCases As IEnumerable(Of Object()) =
        From bl In {"BL_InPrincipal", "BL_RiskAssessment"}, c In New Object()() {
            New Object() {"B01", "OB1", ""},
            New Object() {"", "", ""},
            New Object() {"B09", "OB1", "The Other bank entered does not exist."},
            New Object() {"B01", "OB9", "The Other branch entered does not exist."}}
        Select New Object() {bl}.Concat(c).ToArray()

    ''' <summary>
    ''' The cross join gives eight rows. Leaving both other-bank fields blank passes, just as the
    ''' known pair does.
    ''' </summary>
    <Theory, MemberData(NameOf(OtherBankCases))>
    Public Sub RecordValidationChecksTheOtherBank(ByVal blName As String, ByVal obnk As String, ByVal obr As String, ByVal text As String)
        FreshDb(Rows)
        Dim result() As String = Call1(blName, "FnRecordValidation", "U1", Msg("M", Inst("001", "L01", "2001", obnk, obr)))
        ' Expected values are derived from the text column. An empty text means status "-1" with
        ' no codes; otherwise status "0" with one V002, and the text must appear in result(1).
        Assert.Equal(If(text = "", "-1", "0"), result(0))
        Assert.Equal(If(text = "", "", "V002"), Codes(result))
        If text <> "" Then Assert.Contains(text, result(1))
    End Sub

    ' A message without the screen's record is an error passed on to the caller, not Nothing.
    <Theory>
    <InlineData("BL_InPrincipal", "FnKeyFieldValdtion")>
    <InlineData("BL_DefaultersLst", "FnRecValdtn")>
    <InlineData("BL_DocMst", "FnRecValdtn")>
    Public Sub MissingRecordThrows(ByVal blName As String, ByVal fn As String)
        FreshDb(Rows)
        ' ThrowsAny is used rather than Throws, so any exception type satisfies the test,
        ' including one raised through the late-bound call.
        Assert.ThrowsAny(Of Exception)(Function() Call1(blName, fn, "U1", Screen()))
    End Sub

    <Theory, MemberData(NameOf(InstScreens))>
    Public Sub DeleteIsRefusedOnceTheLoanAccountIsOpened(ByVal blName As String)
        ' The extra row gives account 1001, which LON_tAcctMst holds at branch 001, a BRS_tInstEnt
        ' record. Deleting it is refused with "0" and V099. Account 2001 is held in LON_tAcctMst
        ' only at branch 002, so deleting it at 001 passes with "-1".
        FreshDb(Rows, "INSERT INTO BRS_tInstEnt VALUES ('001','L01','1001','','')")
        Dim result() As String = Call1(blName, "FnChkDelBRSAcctCreation", "U1", Msg("D", Inst("001", "L01", "2001")))
        Assert.Equal("-1", result(0))
        result = Call1(blName, "FnChkDelBRSAcctCreation", "U1", Msg("D", Inst("001", "L01", "1001")))
        Assert.Equal("0", result(0))
        Assert.Equal("V099", Codes(result))
    End Sub

    ' ---- BL_LnApplnReg ----
    Private Shared Function Appln(ByVal tag As String, ByVal laNo As String, ByVal cus As String, ByVal br As String, ByVal prd As String, ByVal sanct As String) As String()
        ' This screen's FnRecValdtn takes only the message, with no user id, unlike the
        ' BRS_tInstEnt screens.
        Return Call1("BL_LnApplnReg", "FnRecValdtn", Msg(tag, $"<LON_tLnApplnReg LANo=""{laNo}"" CusID=""{cus}"" BrID=""{br}"" PrdID=""{prd}"" SanctionBy=""{sanct}""/>"))
    End Function

    <Fact>
    Public Sub ApplicationGoodRecordPasses()
        FreshDb(Rows)
        Dim result() As String = Appln("M", "A1", "C1", "001", "L01", "")
        Assert.Equal("-1", result(0))
        Assert.Equal("", Codes(result))
    End Sub

    ' A new application (N, NC, GC) need not be registered; the sanctioning officer is checked for
    ' NC, GC and MC only; blank fields are not checked.
    <Theory>
    <InlineData("M", "A1", "C9", "001", "L01", "", "0", "The Customer entered")>
    <InlineData("M", "A1", "C1", "009", "L01", "", "0", "The Branch entered")>
    <InlineData("M", "A1", "C1", "001", "L09", "", "0", "The Product entered")>
    <InlineData("M", "A9", "C1", "001", "L01", "", "0", "The Application entered")>
    <InlineData("N", "A9", "C1", "001", "L01", "", "-1", "")>
    <InlineData("NC", "A9", "C1", "001", "L01", "E9", "0", "The Sanctioned by entered")>
    <InlineData("MC", "A1", "C1", "001", "L01", "E1", "-1", "")>
    <InlineData("MC", "A1", "C9", "001", "L01", "E1", "0", "The Customer entered")>
    <InlineData("M", "A1", "", "", "", "", "-1", "")>
    Public Sub ApplicationChecks(ByVal tag As String, ByVal laNo As String, ByVal cus As String, ByVal br As String, ByVal prd As String, ByVal sanct As String, ByVal status As String, ByVal text As String)
        ' Case traces: N with unregistered A9 passes. NC with A9 fails only on officer E9, which
        ' is not in LON_tSanctAuth. MC with A1 and E1 passes. The last case leaves customer,
        ' branch and product blank and passes, so blanks are not looked up.
        FreshDb(Rows)
        Dim result() As String = Appln(tag, laNo, cus, br, prd, sanct)
        Assert.Equal(status, result(0))
        ' One V002 is expected per failing case, and the quoted caption text identifies which
        ' field failed.
        Assert.Equal(If(text = "", "", "V002"), Codes(result))
        If text <> "" Then Assert.Contains(text, result(1))
    End Sub

    ' A delete is refused ("1", V099) once the application is sanctioned, or when it is not registered.
    <Theory>
    <InlineData("A1", "-1", "")>
    <InlineData("A2", "1", "V099")>
    <InlineData("A9", "1", "V002,V099")>
    Public Sub ApplicationDelete(ByVal laNo As String, ByVal status As String, ByVal codes1 As String)
        ' A1 has no officer and deletes with "-1". A2 is sanctioned by E1, giving "1" V099. A9 is
        ' unregistered and gets V002 followed by V099, yet the status stays "1" rather than "0".
        FreshDb(Rows)
        Dim result() As String = Appln("D", laNo, "C1", "001", "L01", "")
        Assert.Equal(status, result(0))
        Assert.Equal(codes1, Codes(result))
    End Sub

    ' ---- BL_DefaultersLst ----
    ' Unknown customer "0" V025; a customer already listed warns "1" V017.
    <Theory>
    <InlineData("C1", "-1", "")>
    <InlineData("C9", "0", "V025")>
    <InlineData("C2", "1", "V017")>
    Public Sub DefaulterCustomer(ByVal cus As String, ByVal status As String, ByVal codes1 As String)
        ' C1 exists and is not listed, so it passes. C9 is not in SAM_tCustomer, giving "0" V025.
        ' C2 is already in LON_tDefaultersList, giving the warning status "1" with V017.
        FreshDb(Rows)
        Dim result() As String = Call1("BL_DefaultersLst", "FnRecValdtn", "U1", Msg("M", $"<LON_tDefaultersList CusID=""{cus}""/>"))
        Assert.Equal(status, result(0))
        Assert.Equal(codes1, Codes(result))
    End Sub

    Private Shared Function Grid(ByVal ParamArray rows() As String) As String
        ' An empty list yields an empty string rather than an empty ROOT, so the grid attribute in
        ' the message is blank.
        If rows.Length = 0 Then Return ""
        ' Each "account:status" entry becomes one ITEMDET row at branch 001 and product L01. An
        ' entry without a colon would throw on index 1. DisableFormatting keeps the XML on one
        ' line before it is stored as an attribute value.
        Return New XElement("ROOT", rows.Select(Function(r) New XElement("ITEMDET", New XAttribute("BrID", "001"), New XAttribute("PrdID", "L01"),
            New XAttribute("AcctID", r.Split(":"c)(0)), New XAttribute("GrdRecStatus", r.Split(":"c)(1))))).ToString(SaveOptions.DisableFormatting)
    End Function

    ' Grid rows "account:status"; only rows marked NI are checked: the loan account must be held
    ' (V002) and not listed for the customer yet (V017).
    <Theory>
    <InlineData("C1", "1001:NI", "-1", "")>
    <InlineData("C1", "", "-1", "")>
    <InlineData("C1", "9999:NI", "0", "V002")>
    <InlineData("C2", "1001:NI", "0", "V017")>
    <InlineData("C2", "9999:M,1001:M", "-1", "")>
    <InlineData("C2", "9999:M,9999:NI,1001:NI", "0", "V002,V017")>
    <InlineData("C1", "9999:NI,1001:M", "0", "V002")>
    Public Sub DefaulterAccounts(ByVal cus As String, ByVal grd As String, ByVal status As String, ByVal codes1 As String)
        ' Trace of "9999:M,9999:NI,1001:NI" for C2: the M row is skipped, the NI row for 9999 is
        ' not held (V002), and the NI row for 1001 is already listed for C2 (V017). Here V017
        ' comes with status "0", unlike the "1" that DefaulterCustomer expects.
        FreshDb(Rows)
        ' Splitting on commas gives one grid row per entry, and an empty column gives no rows at
        ' all.
        Dim ctl As New XElement("TBLCONTROL", New XAttribute("GDefaulterLst_GrdXml", Grid(If(grd = "", New String() {}, grd.Split(","c)))))
        Dim result() As String = Call1("BL_DefaultersLst", "FnChkDefaulterlst", "U1", Msg("M", $"<LON_tDefaultersList CusID=""{cus}""/>", ctl.ToString()))
        Assert.Equal(status, result(0))
        Assert.Equal(codes1, Codes(result))
        ' The failing account value is appended after the caption text, which is what separates
        ' this from a bare "does not exist" message.
        If codes1 = "V002" Then Assert.Contains("The Account entered does not exist. Account 9999", result(1))
    End Sub

    ' ---- BL_DocMst ----
    ' An existing code warns "1" (not for NC/GC); a new type may not take a held description (V023);
    ' the high level must be a document code (V002).
    <Theory>
    <InlineData("N", "D2", "Valuation", "D1", "-1", "")>
    <InlineData("M", "D1", "Title deed", "", "1", "")>
    <InlineData("NC", "D1", "Other", "", "-1", "")>
    <InlineData("N", "D2", "Title deed", "", "0", "V023")>
    <InlineData("N", "D2", "", "D9", "0", "V002")>
    Public Sub DocumentType(ByVal tag As String, ByVal code As String, ByVal name As String, ByVal high As String, ByVal status As String, ByVal codes1 As String)
        ' In "N D2, blank name, high D9", only the high level fails (V002). In "NC D1" the code
        ' already exists, yet the tag gives "-1" instead of the "1" warning that M gives.
        FreshDb(Rows)
        Dim result() As String = Call1("BL_DocMst", "FnRecValdtn", "U1", Msg(tag, $"<LON_tDocumentType DocCode=""{code}"" DocName=""{name}"" HighLevel=""{high}""/>"))
        Assert.Equal(status, result(0))
        Assert.Equal(codes1, Codes(result))
    End Sub

    ' ---- BL_LonDocDetl ----
    <Theory>
    <InlineData("001", "L01", "1001", "-1", "")>
    <InlineData("002", "L01", "2001", "0", "V012")>
    <InlineData("001", "L09", "1001", "0", "V009,V025")>
    <InlineData("001", "L01", "9999", "0", "V025")>
    Public Sub DocumentDetailKeyFields(ByVal br As String, ByVal prd As String, ByVal acct As String, ByVal status As String, ByVal codes1 As String)
        FreshDb(Rows)
        ' Argument order here is message then user, the reverse of the BRS_tInstEnt screens.
        ' Branch 002 with account 2001 gets V012 even though that account is held at 002. Product
        ' L09 gets V009 plus V025, and an unknown account gets V025 worded "is not valid".
        Dim result() As String = Call1("BL_LonDocDetl", "FnKeyFiledValdtion", Msg("N", $"<LON_tDocDetl BrID=""{br}"" PrdID=""{prd}"" AcctID=""{acct}""/>"), "U1")
        Assert.Equal(status, result(0))
        Assert.Equal(codes1, Codes(result))
        If acct = "9999" Then Assert.Contains("The Account entered is not valid", result(1))
    End Sub

    ' ---- SectorType ----
    ' The high level must be another sector's code; the code must exist except for NC/GC; a new
    ' sector (NC/GC) may not take a held name (V023).
    <Theory>
    <InlineData("NC", "S2", "Industry", "S1", "-1", "")>
    <InlineData("NC", "S2", "Industry", "S9", "0", "V002")>
    <InlineData("M", "S1", "Agriculture", "S1", "0", "V002")>
    <InlineData("M", "S9", "Industry", "", "0", "V002")>
    <InlineData("NC", "S2", "Agriculture", "", "0", "V023")>
    <InlineData("M", "S1", "Agriculture", "", "-1", "")>
    <InlineData("M", "S9", "Agriculture", "", "0", "V002")>
    Public Sub SectorTypeChecks(ByVal tag As String, ByVal code As String, ByVal name As String, ByVal high As String, ByVal status As String, ByVal codes1 As String)
        FreshDb(Rows)
        ' "M S1 high S1" fails with V002 because a sector cannot be its own high level. "M S9
        ' Agriculture" gets only V002, not V023, because the name check applies to NC and GC. "NC
        ' S2 Agriculture" gets V023 because S1 already holds that name.
        Dim result() As String = Call1("SectorType", "FnRecValdtn", Msg(tag, $"<LON_tSectorType SectorCode=""{code}"" SectorName=""{name}"" HighLevel=""{high}""/>"))
        Assert.Equal(status, result(0))
        Assert.Equal(codes1, Codes(result))
    End Sub

    ' ---- Two calls on one instance, the first failing: the second returns only its own messages ----
    Private Shared Function Dfl(ByVal cus As String, ByVal grd As String) As String
        ' The grid string goes to Grid as one ParamArray element, so "9999:NI" becomes a single NI
        ' row. The result is the defaulter record followed by its TBLCONTROL.
        Return $"<LON_tDefaultersList CusID=""{cus}""/>" & New XElement("TBLCONTROL", New XAttribute("GDefaulterLst_GrdXml", Grid(grd))).ToString()
    End Function

    ''' <summary>
    ''' Six rows cross the two BRS screens with three failing first records, each followed by the
    ''' good key 001/L01/2001. Six more rows follow, one per other screen. In the defaulters row
    ''' both calls use C9, so the second call must report V025 once, not twice.
    ''' </summary>
    Public Shared ReadOnly SecondCallCases As IEnumerable(Of Object()) =
        (From bl In {"BL_InPrincipal", "BL_RiskAssessment"}, c In New Object()() {
            New Object() {"FnKeyFieldValdtion", Inst("009", "L01", "2001")},
            New Object() {"FnRecordValidation", Inst("001", "L01", "2001", "B09")},
            New Object() {"FnChkDelBRSAcctCreation", Inst("001", "L01", "1001")}}
         Select New Object() {bl, c(0), c(1), Inst("001", "L01", "2001"), "-1", ""}).Concat(New Object()() {
            New Object() {"BL_DefaultersLst", "FnRecValdtn", "<LON_tDefaultersList CusID='C9'/>", "<LON_tDefaultersList CusID='C9'/>", "0", "V025"},
            New Object() {"BL_DefaultersLst", "FnChkDefaulterlst", Dfl("C1", "9999:NI"), Dfl("C1", "1001:NI"), "-1", ""},
            New Object() {"BL_DocMst", "FnRecValdtn", "<LON_tDocumentType DocCode='D2' DocName='Title deed' HighLevel=''/>", "<LON_tDocumentType DocCode='D2' DocName='Valuation' HighLevel=''/>", "-1", ""},
            New Object() {"BL_LnApplnReg", "FnRecValdtn", "<LON_tLnApplnReg LANo='A1' CusID='C9' BrID='001' PrdID='L01' SanctionBy=''/>", "<LON_tLnApplnReg LANo='A1' CusID='C1' BrID='001' PrdID='L01' SanctionBy=''/>", "-1", ""},
            New Object() {"SectorType", "FnRecValdtn", "<LON_tSectorType SectorCode='S9' SectorName='Agriculture' HighLevel=''/>", "<LON_tSectorType SectorCode='S1' SectorName='Agriculture' HighLevel=''/>", "-1", ""},
            New Object() {"BL_LonDocDetl", "FnKeyFiledValdtion", "<LON_tDocDetl BrID='002' PrdID='L01' AcctID='2001'/>", "<LON_tDocDetl BrID='001' PrdID='L01' AcctID='1001'/>", "-1", ""}})

    <Theory, MemberData(NameOf(SecondCallCases))>
    Public Sub SecondCallOnOneInstanceReturnsOnlyItsOwnMessages(ByVal blName As String, ByVal fn As String, ByVal first As String, ByVal second As String, ByVal status As String, ByVal codes1 As String)
        ' The extra 1001 row gives the delete check a refusable first record, matching the "0"
        ' V099 in DeleteIsRefusedOnceTheLoanAccountIsOpened.
        FreshDb(Rows, "INSERT INTO BRS_tInstEnt VALUES ('001','L01','1001','','')")
        ' A single instance serves both calls. The first call's result is discarded, so only
        ' leftovers from it could change the second result.
        Dim bl As Object = NewBL(Cap, blName)
        CallOn(bl, fn, Msg("N", first))
        ' If messages from the first call carried over, the expected empty or single code list
        ' here would gain the first call's codes.
        Dim result() As String = CallOn(bl, fn, Msg("N", second))
        Assert.Equal(status, result(0))
        Assert.Equal(codes1, Codes(result))
    End Sub
End Class
