' The post-dated cheque screens: each FnRecValdtn checks branch, product, account, then FnchkFlds.
Public Class PdcTests
    Private Const Rows As String = "INSERT INTO SAM_tBranch VALUES ('001','Main');INSERT INTO SAM_tBranch VALUES ('002','East');" &
        "INSERT INTO SAM_tProduct VALUES ('L01','Loan');INSERT INTO LON_tAcctMst VALUES ('001','L01','1001')"

    ''' <summary>
    ''' Wraps one SAM_tPDC row in a screen message and sends it to the named BL's FnRecValdtn as
    ''' user U1. The asserts below read result(0) as the status: "-1" passes, "0" fails and "1"
    ''' warns. result(1) holds the message text.
    ''' </summary>
    Private Shared Function Check(ByVal blName As String, ByVal br As String, ByVal prd As String, ByVal acct As String) As String()
        Return Run(blName, "FnRecValdtn", "U1", Screen($"<SAM_tPDC BrID=""{br}"" PrdId=""{prd}"" AcctID=""{acct}""/>"))
    End Function

    ''' <summary>
    ''' Every Theory below runs once for each of these nine BL classes, so each rule is asserted for
    ''' all of them.
    ''' </summary>
    Public Shared ReadOnly Screens As New TheoryData(Of String) From {
        "BL_PDC", "BL_PDCBatch", "BL_PDCBatch_CCC", "BL_PDCCancel", "BL_PDCScreen_EMP", "BL_PDCScreen_NEW",
        "BL_PDCScreen", "BL_PDCScreen_CCC", "BL_PDCCancel_CCC"}

    <Theory, MemberData(NameOf(Screens))>
    Public Sub ValidRecordPasses(ByVal blName As String)
        ' Seeds the database with Rows. Branch 002 exists but has no account and no SAM_tBrAccess
        ' row.
        FreshDb(Rows)
        Dim result() As String = Check(blName, "001", "L01", "1001")
        Assert.Equal("-1", result(0))
    End Sub

    <Theory, MemberData(NameOf(Screens))>
    Public Sub UnknownBranchIsV025(ByVal blName As String)
        FreshDb(Rows)
        ' Branch 009 is in no table and yields two codes, V025 then V002. Compare the unknown
        ' product case, which yields V002 alone.
        Dim result() As String = Check(blName, "009", "L01", "1001")
        Assert.Equal("0", result(0))
        Assert.Equal("V025,V002", Codes(result))
        Assert.Contains("The Branch entered is not valid.", result(1))
    End Sub

    <Theory, MemberData(NameOf(Screens))>
    Public Sub UnknownProductIsV002AndSkipsTheAccount(ByVal blName As String)
        FreshDb(Rows)
        ' Product L99 is not seeded, so only the product message appears and no account code
        ' follows.
        Dim result() As String = Check(blName, "001", "L99", "1001")
        Assert.Equal("0", result(0))
        Assert.Equal("V002", Codes(result))
        Assert.Contains("The Product entered does not exist.", result(1))
    End Sub

    <Theory, MemberData(NameOf(Screens))>
    Public Sub UnknownAccountIsV002(ByVal blName As String)
        FreshDb(Rows)
        ' Branch and product are valid, but account 9999 is not in LON_tAcctMst.
        Dim result() As String = Check(blName, "001", "L01", "9999")
        Assert.Equal("0", result(0))
        Assert.Equal("V002", Codes(result))
        Assert.Contains("The Account entered does not exist.", result(1))
    End Sub

    <Theory, MemberData(NameOf(Screens))>
    Public Sub ExistingChequeRecordWarnsWithV017(ByVal blName As String)
        ' The existing SAM_tPDC row matches the key exactly. The status is "1" and the only code
        ' is V017.
        FreshDb(Rows, "INSERT INTO SAM_tPDC VALUES ('001','L01','1001','C1')")
        Dim result() As String = Check(blName, "001", "L01", "1001")
        Assert.Equal("1", result(0))
        Assert.Equal("V017", Codes(result))
    End Sub

    ' A branch not granted to 001 fails with V025; the record already in SAM_tPDC must not replace that message.
    <Theory, MemberData(NameOf(Screens))>
    Public Sub FailedCheckKeepsItsMessageOverAnExistingRecord(ByVal blName As String)
        ' Account 2001 exists under branch 002 and already has a cheque row, but no SAM_tBrAccess
        ' row grants branch 002.
        FreshDb(Rows, "INSERT INTO LON_tAcctMst VALUES ('002','L01','2001')", "INSERT INTO SAM_tPDC VALUES ('002','L01','2001','C1')")
        Dim result() As String = Check(blName, "002", "L01", "2001")
        Assert.Equal("0", result(0))
        Assert.Equal("V025", Codes(result))
    End Sub

    <Fact>
    Public Sub OtherBranchNeedsAGrantForTheMenu()
        ' The two runs differ only by the SAM_tBrAccess row ('001','LON01','002'), which turns
        ' status "0" into "-1".
        FreshDb(Rows, "INSERT INTO LON_tAcctMst VALUES ('002','L01','2001')")
        Assert.Equal("0", Check("BL_PDC", "002", "L01", "2001")(0))
        FreshDb(Rows, "INSERT INTO LON_tAcctMst VALUES ('002','L01','2001')", "INSERT INTO SAM_tBrAccess VALUES ('001','LON01','002')")
        Assert.Equal("-1", Check("BL_PDC", "002", "L01", "2001")(0))
    End Sub

    ' A message without the record's row raises the error to the caller instead of answering Nothing.
    <Theory, MemberData(NameOf(Screens))>
    Public Sub MessageWithoutTheRecordThrows(ByVal blName As String)
        FreshDb(Rows)
        ' Screen() called with no argument builds a message that carries no SAM_tPDC row.
        Assert.ThrowsAny(Of Exception)(Function() Run(blName, "FnRecValdtn", "U1", Screen()))
    End Sub

    ' One instance checks a bad product, then a valid record: the second answer keeps nothing of the first.
    <Theory, MemberData(NameOf(Screens))>
    Public Sub SecondRecordOnOneInstanceStartsClean(ByVal blName As String)
        FreshDb(Rows)
        ' One instance serves both calls, so anything kept from the failed first call would show
        ' in the second answer.
        Dim bl As Object = NewBL(Caption, blName)
        Dim result() As String = bl.FnRecValdtn("U1", Screen("<SAM_tPDC BrID=""001"" PrdId=""L99"" AcctID=""1001""/>"))
        Assert.Equal("0", result(0))
        result = bl.FnRecValdtn("U1", Screen("<SAM_tPDC BrID=""001"" PrdId=""L01"" AcctID=""1001""/>"))
        Assert.Equal("-1", result(0))
        ' An empty Codes result means the second answer carries no message code.
        Assert.Equal("", Codes(result))
    End Sub
End Class
