Imports System.Security
Imports System.Xml.Linq

' Repayments, cheques, receipts and other loan functions: the jewel loan repayment key checks, the
' jewel market rates, the record checks of the ERT, product change, insurance, provision and TDS
' screens, the receipt number checks and the screens that only read their record.
Public Class RepaymentChequeTests
    Private Const Rows As String = "INSERT INTO SAM_tBranch VALUES ('001','Main');INSERT INTO SAM_tBranch VALUES ('002','East');" &
        "INSERT INTO SAM_tProduct VALUES ('L01','Loan');INSERT INTO SAM_tProduct VALUES ('L02','Gold');INSERT INTO LON_tAcctMst VALUES ('001','L01','1001')"
    Private Const Captions As String = "<CAPTIONS><SAM_tERT BrID=""Branch"" PrdID=""Product"" AcctID=""Account""/>" &
        "<Lon_tprdchange BrID=""Branch"" PrdID=""Product"" AcctID=""Account""/><DEP_tDupCertDetl BrID=""Branch"" PrdID=""Product"" AcctID=""Account""/></CAPTIONS>"

    ' Calls a BL function with this area's captions.
    Private Shared Function RunCap(ByVal blName As String, ByVal fn As String, ByVal ParamArray args() As Object) As Object
        Return RunWith(Captions, blName, fn, args)
    End Function

    Private Shared Function Answer(ByVal blName As String, ByVal fn As String, ByVal ParamArray args() As Object) As String()
        Return RunCap(blName, fn, args)
    End Function

    Private Shared Function Record(ByVal table As String, ByVal br As String, ByVal prd As String, ByVal acct As String) As String
        Return Screen($"<{table} BrID=""{br}"" PrdId=""{prd}"" AcctID=""{acct}""/>")
    End Function

    ' ---- Jewel loan repayment: the header (branch, product, account) of the business operation XML.
    Private Shared Function JLRepay(ByVal boRow As String, Optional ByVal oprBr As String = "001") As String()
        Dim strMsg As String = "<SCREEN><ENTVAR evMnuId=""LON01"" evUsrBrwLang=""en-US""/><TBLCONTROL OprBrId=""001"" HdrCnt=""1"" BOXML=""" &
            SecurityElement.Escape("<BO>" & boRow & "</BO>") & """/></SCREEN>"
        Return New WELNONO.BL_LOANS.BL_JLRepayment().FnKeyFieldValdtion("U1", strMsg, oprBr)
    End Function

    <Fact>
    Public Sub JLRepaymentKeyFieldsOfAHeldAccountPass()
        FreshDb(Rows)
        Assert.Equal("-1", JLRepay("<LON_tJLRepay BrID=""001"" PrdID=""L01"" AcctID=""1001"" Amt=""500""/>")(0))
    End Sub

    ' Only the first failing field is reported.
    <Theory>
    <InlineData("009", "L99", "1001", "V012")>
    <InlineData("001", "L99", "9999", "V009")>
    <InlineData("001", "L01", "9999", "V015")>
    Public Sub JLRepaymentReportsTheFirstUnknownKeyField(ByVal br As String, ByVal prd As String, ByVal acct As String, ByVal code As String)
        FreshDb(Rows)
        Dim result() As String = JLRepay($"<LON_tJLRepay BrID=""{br}"" PrdID=""{prd}"" AcctID=""{acct}""/>")
        Assert.Equal("0", result(0))
        Assert.Equal(code, Codes(result))
    End Sub

    ' Each header row is checked on its own: an unknown account in the second row fails; a row
    ' that passes after a failed one adds no message.
    <Theory>
    <InlineData("L01", "9999", "V015")>
    <InlineData("L99", "1001", "V009")>
    Public Sub JLRepaymentChecksEveryHeaderRow(ByVal prd1 As String, ByVal acct2 As String, ByVal code As String)
        FreshDb(Rows)
        Dim result() As String = JLRepay($"<LON_tJLRepay BrID=""001"" PrdID=""{prd1}"" AcctID=""1001""/><LON_tJLRepay BrID=""001"" PrdID=""L01"" AcctID=""{acct2}""/>")
        Assert.Equal("0", result(0))
        Assert.Equal(code, Codes(result))
    End Sub

    ' A business operation row that names no branch takes the operating branch.
    <Theory>
    <InlineData("001", "-1", "")>
    <InlineData("009", "0", "V012")>
    Public Sub JLRepaymentHeaderTakesTheOperatingBranch(ByVal oprBr As String, ByVal status As String, ByVal code As String)
        FreshDb(Rows)
        Dim result() As String = JLRepay("<LON_tJLRepay PrdID=""L01"" AcctID=""1001""/>", oprBr)
        Assert.Equal(status, result(0))
        Assert.Equal(code, Codes(result))
    End Sub

    ' A second call on one instance reports its own rows only.
    <Fact>
    Public Sub JLRepaymentSecondCallStartsClean()
        FreshDb(Rows)
        Dim bl As New WELNONO.BL_LOANS.BL_JLRepayment()
        Dim msg As String = "<SCREEN><ENTVAR evMnuId=""LON01""/><TBLCONTROL OprBrId=""001"" HdrCnt=""1"" BOXML=""{0}""/></SCREEN>"
        Assert.Equal("0", bl.FnKeyFieldValdtion("U1", String.Format(msg, SecurityElement.Escape("<BO><LON_tJLRepay BrID=""009"" PrdID=""L01"" AcctID=""1001""/></BO>")), "001")(0))
        Dim result() As String = bl.FnKeyFieldValdtion("U1", String.Format(msg, SecurityElement.Escape("<BO><LON_tJLRepay BrID=""001"" PrdID=""L99"" AcctID=""1001""/></BO>")), "001")
        Assert.Equal({"0", "V009"}, {result(0), Codes(result)})
    End Sub

    <Fact>
    Public Sub JLRepaymentRecordPasses()
        FreshDb(Rows)
        Assert.Equal("-1", New WELNONO.BL_LOANS.BL_JLRepayment().FnRecordValdtion(Screen("<LON_tJLRepay BrID=""001""/>"))(0))
    End Sub

    ' ---- Jewel market rates.
    Private Const Rates As String = "INSERT INTO LON_tJwlMktRt VALUES ('J01','22K','2026-01-01','5000'),('J01','22K','2026-12-01','5200')," &
        "('J01','18K','2026-06-01','4100'),('J01','22K','2027-01-01','5300'),('J02','22K','2026-01-01','4900')"

    Private Shared Function RateRows(ByVal xml As String) As String
        Return String.Join(";", XDocument.Parse(xml).Root.Elements().Select(Function(e) $"{e.@PrdID},{e.@JwlType},{e.@EffDt},{e.@MktRt}"))
    End Function

    <Fact>
    Public Sub JwlMktRtInitGivesEveryRate()
        FreshDb(Rates)
        Assert.Equal("J01,22K,2026-01-01,5000;J01,18K,2026-06-01,4100;J01,22K,2026-12-01,5200;J01,22K,2027-01-01,5300;J02,22K,2026-01-01,4900",
                     RateRows(RunCap("BL_LONJlMktRt", "FuncInitComp")))
    End Sub

    ' Each jewel type's latest rate on or before the date; none before the first.
    <Theory>
    <InlineData("2026-12-15", "J01", "J01,18K,2026-06-01,4100;J01,22K,2026-12-01,5200")>
    <InlineData("2026-03-01", "J01", "J01,22K,2026-01-01,5000")>
    <InlineData("2025-12-31", "J01", "")>
    Public Sub JwlMktRtSelectGivesTheRatesInForce(ByVal bDate As String, ByVal prd As String, ByVal expected As String)
        FreshDb(Rates)
        Assert.Equal(expected, RateRows(RunCap("BL_LONJlMktRt", "FuncSelectDetails", "U1", bDate, prd)))
    End Sub

    ' ---- Screens that check no field: the record read is all.
    <Theory>
    <InlineData("BL_LoanChqPrint")>
    <InlineData("BL_LoanChqH2H")>
    <InlineData("BL_PREMETCALC")>
    <InlineData("BL_WARENTNASH")>
    <InlineData("BL_LON_SQFA")>
    <InlineData("BL_LonBulkUpload")>
    Public Sub UncheckedRecordPasses(ByVal blName As String)
        FreshDb(Rows)
        Assert.Equal("-1", Answer(blName, "FnRecValdtn", "U1", Record("LON_tChq", "001", "L01", "9999"))(0))
    End Sub

    <Theory>
    <InlineData("BL_LoanChqPrint")>
    <InlineData("BL_LoanChqH2H")>
    <InlineData("BL_PREMETCALC")>
    <InlineData("BL_WARENTNASH")>
    Public Sub UnreadableMessageThrows(ByVal blName As String)
        Assert.ThrowsAny(Of Exception)(Function() RunCap(blName, "FnRecValdtn", "U1", "<SCREEN>"))
    End Sub

    ' A message without the record's row throws to the caller rather than giving Nothing.
    <Theory>
    <InlineData("BL_LON_ERT", "FnRecValdtn")>
    <InlineData("BL_LON_Prdchange", "FnRecValdtn")>
    <InlineData("BL_LON_Insurance", "FnRecValdtn1")>
    <InlineData("BL_LON_Provision", "FnRecValdtn1")>
    <InlineData("BL_LON_SecTDS", "FnRecValdtn1")>
    Public Sub MessageWithoutTheRecordThrows(ByVal blName As String, ByVal fn As String)
        FreshDb(Rows)
        Assert.ThrowsAny(Of Exception)(Function() RunCap(blName, fn, "U1", Screen()))
    End Sub

    ' ---- ERT and product change: branch, product, account, then FnchkFlds on the screen's table.
    Public Shared ReadOnly RecScreens As New TheoryData(Of String, String) From {{"BL_LON_ERT", "SAM_tERT"}, {"BL_LON_Prdchange", "Lon_tprdchange"}}

    <Theory, MemberData(NameOf(RecScreens))>
    Public Sub ErtRecordOfAHeldAccountPasses(ByVal blName As String, ByVal table As String)
        FreshDb(Rows)
        Assert.Equal("-1", Answer(blName, "FnRecValdtn", "U1", Record(table, "001", "L01", "1001"))(0))
    End Sub

    Public Shared ReadOnly RecFailures As New TheoryData(Of String, String, String, String, String, String, String)
    Shared Sub New()
        For Each s As Object() In RecScreens
            RecFailures.Add(s(0), s(1), "009", "L01", "1001", "V025,V002", "The Branch entered is not valid.")
            RecFailures.Add(s(0), s(1), "001", "L99", "1001", "V002", "The Product entered does not exist.")
            RecFailures.Add(s(0), s(1), "001", "L01", "9999", "V002", "The Account entered does not exist.")
        Next
    End Sub

    ' An unknown product skips the account check.
    <Theory, MemberData(NameOf(RecFailures))>
    Public Sub ErtUnknownKeyFails(ByVal blName As String, ByVal table As String, ByVal br As String, ByVal prd As String, ByVal acct As String, ByVal codes1 As String, ByVal text As String)
        FreshDb(Rows)
        Dim result() As String = Answer(blName, "FnRecValdtn", "U1", Record(table, br, prd, acct))
        Assert.Equal("0", result(0))
        Assert.Equal(codes1, Codes(result))
        Assert.Contains(text, result(1))
    End Sub

    ' A record already held warns; beside a failed check the status stays "0" and the failed check's messages stay.
    <Theory>
    <InlineData("BL_LON_ERT", "SAM_tERT", "L01", "1", "V017")>
    <InlineData("BL_LON_ERT", "SAM_tERT", "L99", "0", "V002")>
    <InlineData("BL_LON_Prdchange", "Lon_tprdchange", "L01", "1", "V017")>
    <InlineData("BL_LON_Prdchange", "Lon_tprdchange", "L99", "0", "V002")>
    Public Sub ErtRecordAlreadyHeldWarns(ByVal blName As String, ByVal table As String, ByVal prd As String, ByVal status As String, ByVal code As String)
        FreshDb(Rows, $"INSERT INTO {table} VALUES ('001','{prd}','1001')")
        Dim result() As String = Answer(blName, "FnRecValdtn", "U1", Record(table, "001", prd, "1001"))
        Assert.Equal(status, result(0))
        Assert.Equal(code, Codes(result))
    End Sub

    ' A second call on one instance is judged on its own record: a failed first call leaves no status or message.
    <Theory, MemberData(NameOf(RecScreens))>
    Public Sub ErtSecondCallStartsClean(ByVal blName As String, ByVal table As String)
        FreshDb(Rows)
        Dim bl As Object = NewBL(Captions, blName)
        Dim result() As String = bl.FnRecValdtn("U1", Record(table, "001", "L99", "1001"))
        Assert.Equal("0", result(0))
        result = bl.FnRecValdtn("U1", Record(table, "001", "L01", "1001"))
        Assert.Equal({"-1", ""}, {result(0), Codes(result)})
    End Sub

    <Fact>
    Public Sub ErtEmptyKeysSkipTheirChecks()
        FreshDb(Rows)
        Assert.Equal("-1", Answer("BL_LON_ERT", "FnRecValdtn", "U1", Record("SAM_tERT", "", "", ""))(0))
    End Sub

    <Fact>
    Public Sub ErtOtherBranchNeedsAGrantForTheMenu()
        FreshDb(Rows, "INSERT INTO LON_tAcctMst VALUES ('002','L01','2001')", "INSERT INTO SAM_tBrAccess VALUES ('001','LON01','002')")
        Assert.Equal("-1", Answer("BL_LON_ERT", "FnRecValdtn", "U1", Record("SAM_tERT", "002", "L01", "2001"))(0))
    End Sub

    ' ---- Insurance, provision and TDS: FnRecValdtn (and FnRecValdtn2) read the record only.
    <Theory>
    <InlineData("BL_LON_Insurance", "FnRecValdtn")>
    <InlineData("BL_LON_Provision", "FnRecValdtn")>
    <InlineData("BL_LON_Provision", "FnRecValdtn2")>
    <InlineData("BL_LON_SecTDS", "FnRecValdtn")>
    Public Sub SecRecordIsReadOnly(ByVal blName As String, ByVal fn As String)
        FreshDb(Rows)
        Assert.Equal("-1", Answer(blName, fn, "U1", Record("SAM_tERT", "001", "L01", "9999"))(0))
        Assert.ThrowsAny(Of Exception)(Function() RunCap(blName, fn, "U1", Screen()))
    End Sub

    ' FnRecValdtn1 gives the account's record for second-level supervision, "0" for an account not held.
    <Theory>
    <InlineData("BL_LON_Insurance")>
    <InlineData("BL_LON_Provision")>
    <InlineData("BL_LON_SecTDS")>
    Public Sub SecValidDataOfTheAccount(ByVal blName As String)
        FreshDb(Rows)
        Dim result() As String = Answer(blName, "FnRecValdtn1", "U1", Record("SAM_tERT", "001", "L01", "1001"))
        Assert.Equal("-1", result(0))
        Assert.Equal("1001", XDocument.Parse(result(1)).Root.Element("LON_tAcctMst").@AcctID)
        Assert.Equal("0", Answer(blName, "FnRecValdtn1", "U1", Record("SAM_tERT", "001", "L01", "9999"))(0))
    End Sub

    ' ---- Receipt number modification (both forms of the screen).
    Public Shared ReadOnly Receipts As New TheoryData(Of String) From {"BL_ReceiptNoModification", "BL_ReceiptNoModification_BRS"}
    Private Const Receipt As String = "INSERT INTO DEP_tDupCertDetl VALUES ('001','L01','1001')"

    ' The account's receipt record: found "-1" V023 (operation N a fixed text), not found "0" V031.
    <Theory, MemberData(NameOf(Receipts))>
    Public Sub ReceiptARCAcctID(ByVal blName As String)
        FreshDb(Rows, Receipt, "INSERT INTO LON_tAcctMst VALUES ('001','L01','1002')")
        Dim result() As String = Answer(blName, "FnChkARCAcctID", "U1", "001", "L01", "1001", "", "en-US", "M")
        Assert.Equal({"-1", "V023"}, {result(0), Codes(result)})
        Assert.Contains("The Account entered already exists.", result(1))
        Assert.Contains("Details Already Exist!", Answer(blName, "FnChkARCAcctID", "U1", "001", "L01", "1001", "", "en-US", "N")(1))
        result = Answer(blName, "FnChkARCAcctID", "U1", "001", "L01", "1002", "", "en-US", "M")
        Assert.Equal({"0", "V031"}, {result(0), Codes(result)})
        Assert.Contains("The Account does not exist.", result(1))
    End Sub

    ' The master check looks in the branch, product and account masters; the view check in the
    ' receipt records. Codes 1/11, 2/22, 3/33 name the field; another finds nothing.
    <Theory>
    <InlineData("001", 1, "V023", "V023", "The Branch entered already exists.")>
    <InlineData("002", 11, "V023", "V031", "The Branch ")>
    <InlineData("009", 1, "V031", "V031", "The Branch does not exist.")>
    <InlineData("L01", 22, "V023", "V023", "The Product entered already exists.")>
    <InlineData("L02", 2, "V023", "V031", "The Product ")>
    <InlineData("L99", 2, "V031", "V031", "The Product does not exist.")>
    <InlineData("1001", 3, "V023", "V023", "The Account entered already exists.")>
    <InlineData("1002", 33, "V023", "V031", "The Account ")>
    <InlineData("9999", 3, "V031", "V031", "The Account does not exist.")>
    <InlineData("001", 4, "V031", "V031", "The  does not exist.")>
    Public Sub ReceiptBrPrdAcctChecks(ByVal id As String, ByVal code As Integer, ByVal master As String, ByVal view As String, ByVal text As String)
        FreshDb(Rows, Receipt, "INSERT INTO LON_tAcctMst VALUES ('001','L01','1002')")
        For Each blName As String In {"BL_ReceiptNoModification", "BL_ReceiptNoModification_BRS"}
            For Each check As String() In {({"FnChk_BrdPrdAcct", master}), ({"FnChk_BrdPrdAcct_View", view})}
                Dim result() As String = Answer(blName, check(0), "U1", "001", "L01", id, "", "en-US", code)
                Assert.Equal({If(check(1) = "V023", "-1", "0"), check(1)}, {result(0), Codes(result)})
                Assert.Contains(text, result(1))
            Next
        Next
    End Sub
End Class
