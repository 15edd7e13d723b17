Imports System.Xml.Linq

' The collateral, guarantor, security, asset class and insurance screens.
Public Class CollateralTests
    ''' <summary>
    ''' Accounts 1001 and 1002 are at branch 001 and 2001 at branch 002. Only 1001 carries
    ''' collateral, a guarantor link or a valuation in the master rows.
    ''' </summary>
    Private Const Rows As String = "INSERT INTO SAM_tBranch VALUES ('001','Main');INSERT INTO SAM_tBranch VALUES ('002','East');" &
        "INSERT INTO SAM_tProduct VALUES ('L01','Loan');INSERT INTO LON_tAcctMst VALUES ('001','L01','1001');" &
        "INSERT INTO LON_tAcctMst VALUES ('001','L01','1002');INSERT INTO LON_tAcctMst VALUES ('002','L01','2001')"
    ''' <summary>
    ''' Asset class bands are 0–90 and 181–365, so 91–180 is free. S1 sits under the top security
    ''' S0, and I1 sits under the top insurance head I0. Collateral C1 is on account 1001 with
    ''' security S1, guarantors G1 and G2 exist, and valuation VAL1 is on 1001. Master codes other
    ''' than these are unknown, which the tests use to provoke failures.
    ''' </summary>
    Private Const Masters As String = "INSERT INTO LON_tAssetClass VALUES ('AS1','Standard',0,90);INSERT INTO LON_tAssetClass VALUES ('AS2','Doubtful',181,365);" &
        "INSERT INTO SAM_tAdvDetl (BrID, AdvID) VALUES ('001','ADV1');INSERT INTO LON_tVehType VALUES ('V1','Car');" &
        "INSERT INTO LON_tArticle VALUES ('ART1','Chain');INSERT INTO SAM_tCustomer (CusID, CusName) VALUES ('CU1','Ravi');" &
        "INSERT INTO LON_tSecMaster VALUES ('S0','Tangible',NULL);INSERT INTO LON_tSecMaster VALUES ('S1','Gold','S0');" &
        "INSERT INTO LON_tCollatDetl VALUES ('C1','001','L01','1001','S1');INSERT INTO LON_tGuarDetl VALUES ('G1','Anand');" &
        "INSERT INTO LON_tGuarDetl VALUES ('G2','Bala');INSERT INTO LON_tSecValuation VALUES ('VAL1','001','L01','1001');" &
        "INSERT INTO LON_tInsHead VALUES ('I0','Property',NULL);INSERT INTO LON_tInsHead VALUES ('I1','Fire','I0')"
    ''' <summary>
    ''' The captions supply the field names quoted in "The {caption} entered does not exist." and
    ''' "already exists." messages.
    ''' </summary>
    Private Const Cap As String = "<CAPTIONS><LON_tCollatDetl AssetType=""Asset type"" AuditorName=""Auditor"" VehicleType=""Vehicle type"" " &
        "ArticleType=""Article"" SecOwnerBrID=""Owner branch"" SecOwnerCusID=""Owner customer"" SecCode=""Security""/>" &
        "<LON_tGuarAcctLink BrID=""Branch"" PrdID=""Product"" AcctID=""Account"" GuarID=""Guarantor""/>" &
        "<LON_tSecMaster SecCode=""Security code"" SecName=""Security name"" TopLevel=""Top level""/>" &
        "<LON_tAssetClass AssetDesc=""Description""/><LON_tInsHead InsCatg=""Category"" TopLvl=""Top level""/></CAPTIONS>"
    ''' <summary>
    ''' Each attribute names a code seeded in Masters (AS1, ADV1 at branch 001, V1, ART1, 001, CU1).
    ''' Changing any one of them makes only that field fail.
    ''' </summary>
    Private Const GoodGrid As String = "<GRID><ROW AssetType=""AS1"" AuditorName=""ADV1"" VehicleType=""V1"" ArticleType=""ART1"" SecOwnerBrID=""001"" SecOwnerCusID=""CU1""/></GRID>"

    ' A message: the entity variables with the operation tag, then the rows (the record first).
    Private Shared Function Msg(ByVal tag As String, ByVal ParamArray rows() As String) As String
        ' ParamArray lets a TBLCONTROL or a second record follow the main record inside the same
        ' SCREEN.
        Return $"<SCREEN><ENTVAR evMnuId=""LON01"" evUsrBrwLang=""en-US"" evOprtnTag=""{tag}"" evUsrId=""U1"" evScrId=""S1"" evBrId=""001"" " &
            "evBusnsDt=""2026-12-15"" evDateTime=""2026-12-15 10:00:00""/>" & String.Join("", rows) & "</SCREEN>"
    End Function

    ' Creates the BL class, gives it the captions (where it has them) and calls the function.
    Private Shared Function Go(ByVal blName As String, ByVal fn As String, ByVal ParamArray args() As Object) As String()
        ' Element 0 is the status: "-1" passed, "0" failed and "1" warned. Element 1 is the
        ' message text or the returned XML.
        Return RunWith(Cap, blName, fn, args)
    End Function

    ''' <summary>
    ''' The defaults describe a valid record: collateral C1 on 001/L01/1001, no security code, the
    ''' good grid, and CollExists "Y". Named arguments change one field at a time.
    ''' </summary>
    Private Shared Function Coll(ByVal tag As String, Optional ByVal sec As String = "", Optional ByVal collID As String = "C1", Optional ByVal acct As String = "1001",
                                 Optional ByVal br As String = "001", Optional ByVal prd As String = "L01", Optional ByVal grid As String = GoodGrid) As String
        ' The grid travels as the ColtDetGrd_GrdXml attribute. CollExists sits on the same element
        ' and is what FnRecValdn consults for an unknown collateral id.
        Return Msg(tag, $"<LON_tCollatDetl BrID=""{br}"" PrdId=""{prd}"" AcctID=""{acct}"" Coll_ID=""{collID}"" SecCode=""{sec}""/>",
                   New XElement("TBLCONTROL", New XAttribute("ColtDetGrd_GrdXml", grid), New XAttribute("CollExists", "Y")).ToString())
    End Function

    Private Shared Function GridWith(ByVal field As String, ByVal value As String) As String
        Dim grid As XElement = XElement.Parse(GoodGrid)
        ' Setting a value of "" keeps the attribute with an empty value instead of removing it,
        ' which is how blank-field cases are built.
        grid.Element("ROW").SetAttributeValue(field, value)
        Return grid.ToString()
    End Function

    ' ---- BL_CollDetl.FnRecValdtn
    <Fact>
    Public Sub CollateralWithKnownSecurityPassesAndReturnsIt()
        FreshDb(Rows, Masters)
        ' Tag NC with security S1 and no collateral id passes. The returned XML is the record with
        ' SecName filled in from LON_tSecMaster.
        Dim result() As String = Go("BL_CollDetl", "FnRecValdtn", Coll("NC", sec:="S1", collID:=""))
        Assert.Equal("-1", result(0))
        Assert.Contains("SecName=""Gold""", result(1))
    End Sub

    <Theory>
    <InlineData("AssetType", "AS9", "Asset type")>
    <InlineData("AuditorName", "ADV9", "Auditor")>
    <InlineData("VehicleType", "V9", "Vehicle type")>
    <InlineData("ArticleType", "ART9", "Article")>
    <InlineData("SecOwnerBrID", "009", "Owner branch")>
    <InlineData("SecOwnerCusID", "CU9", "Owner customer")>
    Public Sub UnknownGridCodeIsV002(ByVal field As String, ByVal value As String, ByVal caption As String)
        FreshDb(Rows, Masters)
        ' Tag MC makes the grid codes get looked up. Exactly one V002 is expected, showing that
        ' the other five grid fields still pass.
        Dim result() As String = Go("BL_CollDetl", "FnRecValdtn", Coll("MC", grid:=GridWith(field, value)))
        Assert.Equal("0", result(0))
        Assert.Equal("V002", Codes(result))
        Assert.Contains($"The {caption} entered does not exist.", result(1))
    End Sub

    <Theory>
    <InlineData("NC", "AssetType", "")>
    <InlineData("GC", "ArticleType", "0")>
    <InlineData("A", "AssetType", "AS9")>
    Public Sub GridBlanksArticleZeroAndOtherTagsAreNotLookedUp(ByVal tag As String, ByVal field As String, ByVal value As String)
        ' Trace: under NC a blank asset type passes, under GC an article of "0" passes, and under
        ' tag A even unknown AS9 passes.
        FreshDb(Rows, Masters)
        Assert.Equal("-1", Go("BL_CollDetl", "FnRecValdtn", Coll(tag, grid:=GridWith(field, value)))(0))
    End Sub

    <Theory>
    <InlineData("002", "L01", "2001", "V012")>
    <InlineData("001", "L99", "1001", "V009")>
    <InlineData("001", "L01", "9999", "V015")>
    <InlineData("001", "L01", "1001", "V002")>
    Public Sub CollateralHeaderChecksStopAtTheFirstFailure(ByVal br As String, ByVal prd As String, ByVal acct As String, ByVal code As String)
        ' Only one code is expected per case, so later checks are not run after a failure. Branch
        ' 002 gives V012 although account 2001 is held there. Product L99 gives V009, and account
        ' 9999 gives V015. Only a valid header with security S9 reaches the V002.
        FreshDb(Rows, Masters)
        Dim result() As String = Go("BL_CollDetl", "FnRecValdtn", Coll("A", sec:=If(code = "V002", "S9", ""), acct:=acct, br:=br, prd:=prd))
        Assert.Equal("0", result(0))
        Assert.Equal(code, Codes(result))
    End Sub

    <Fact>
    Public Sub UnknownCollateralIdIsV002()
        FreshDb(Rows, Masters)
        ' C9 is not in LON_tCollatDetl, while the header and grid are otherwise valid.
        Dim result() As String = Go("BL_CollDetl", "FnRecValdtn", Coll("A", collID:="C9"))
        Assert.Equal("0", result(0))
        Assert.Equal("V002", Codes(result))
    End Sub

    <Theory>
    <InlineData("A", "1001", "1")>
    <InlineData("R", "1001", "1")>
    <InlineData("D", "1001", "-1")>
    <InlineData("D", "1002", "1")>
    <InlineData("D", "1002", "1", "S1")>
    Public Sub WithoutSecurityOrIdAuthoriseWarnsAndDeleteNeedsCollateral(ByVal tag As String, ByVal acct As String, ByVal status As String, Optional ByVal sec As String = "")
        ' No collateral id or security is given. Tags A and R warn with "1" and no codes. Deleting
        ' on 1001, which holds C1, passes. Deleting on 1002, which has no collateral, warns "1"
        ' even when security S1 is given.
        FreshDb(Rows, Masters)
        Dim result() As String = Go("BL_CollDetl", "FnRecValdtn", Coll(tag, sec:=sec, collID:="", acct:=acct))
        Assert.Equal(status, result(0))
        Assert.Equal("", Codes(result))
    End Sub

    ' ---- BL_CollDetl.FnRecValdn
    <Fact>
    Public Sub KnownCollateralIdPassesWithTheMessageBack()
        FreshDb(Rows, Masters)
        ' The message comes back as result(1) with its single LON_tCollatDetl record.
        Dim result() As String = Go("BL_CollDetl", "FnRecValdn", Coll("A"))
        Assert.Equal("-1", result(0))
        Assert.Single(XDocument.Parse(result(1)).Root.Elements("LON_tCollatDetl"))
    End Sub

    <Theory>
    <InlineData("Y", "0", "V002")>
    <InlineData("N", "-1", "")>
    Public Sub UnknownCollateralIdFailsUnlessFlaggedNew(ByVal collExists As String, ByVal status As String, ByVal code As String)
        FreshDb(Rows, Masters)
        ' Only the CollExists value is swapped in the built message. "N" lets unknown C9 pass with
        ' no code, while "Y" fails it with V002.
        Dim result() As String = Go("BL_CollDetl", "FnRecValdn", Coll("A", collID:="C9").Replace("CollExists=""Y""", $"CollExists=""{collExists}"""))
        Assert.Equal(status, result(0))
        Assert.Equal(code, Codes(result))
    End Sub

    ' One instance judges each record afresh: an earlier failure or warning does not stay in the status.
    <Fact>
    Public Sub OneInstanceKeepsNoEarlierStatus()
        FreshDb(Rows, Masters)
        ' The class is built directly, and ScrXmlCaption is set in the object initializer in place
        ' of NewBL.
        Dim c As New WELNONO.BL_LOANS.BL_CollDetl With {.ScrXmlCaption = Cap}
        ' Tag A without a collateral id warns "1"; the next call, on C1, must still come back
        ' "-1".
        Assert.Equal("1", c.FnRecValdtn(Coll("A", collID:=""))(0))
        Assert.Equal("-1", c.FnRecValdtn(Coll("A"))(0))
        Dim g As New WELNONO.BL_LOANS.BL_GuarDetl With {.ScrXmlCaption = Cap}
        Assert.Equal("0", g.FnRecValdtn("U1", Guar("001", "L01", "9999"))(0))
        Assert.Equal("-1", g.FnRecValdtn("U1", Guar("001", "L01", "1001"))(0))
        ' No captions are set here. This class takes the message before the user id, and an
        ' unknown account only warns ("1") instead of failing.
        Dim v As New WELNONO.BL_LOANS.BL_SecurityValuation
        Assert.Equal("1", v.FnRecValdtn(Msg("A", "<LON_tSecValuation ValuationID=""VAL1"" BrID=""001"" PrdId=""L01"" AcctID=""9999""/>"), "U1")(0))
        Assert.Equal("-1", v.FnRecValdtn(Msg("A", "<LON_tSecValuation ValuationID=""VAL1"" BrID=""001"" PrdId=""L01"" AcctID=""1001""/>"), "U1")(0))
    End Sub

    ' Nor do its messages: a failing record, then a valid one that comes back "-1" with none.
    <Theory>
    <MemberData(NameOf(FailingThenValid))>
    Public Sub OneInstanceKeepsNoEarlierMessages(ByVal blName As String, ByVal fn As String, ByVal bad() As Object, ByVal good() As Object)
        FreshDb(Rows, Masters)
        Dim bl As Object = NewBL(Cap, blName)
        ' CallByName spreads the argument array over the method's parameters, so each case lists
        ' its own argument order.
        Dim first() As String = CallByName(bl, fn, CallType.Method, bad)
        Assert.Equal("0", first(0))
        Dim result() As String = CallByName(bl, fn, CallType.Method, good)
        Assert.Equal("-1", result(0))
        Assert.Equal("", Codes(result))
    End Sub

    ''' <summary>
    ''' The AstEnt case fails because AS2 already holds "Doubtful" (V023). The InsMst case fails
    ''' because I1 already holds "Fire". The SecMaster case fails because S9 is not a top level.
    ''' Cls_BL_SecMaster takes only the message.
    ''' </summary>
    Public Shared Iterator Function FailingThenValid() As IEnumerable(Of Object())
        Yield New Object() {"BL_CollDetl", "FnRecValdtn", New Object() {Coll("A", collID:="C9")}, New Object() {Coll("A")}}
        Yield New Object() {"BL_CollDetl", "FnRecValdn", New Object() {Coll("A", collID:="C9")}, New Object() {Coll("A")}}
        Yield New Object() {"BL_GuarDetl", "FnRecValdtn", New Object() {"U1", Guar("001", "L01", "9999")}, New Object() {"U1", Guar("001", "L01", "1001")}}
        Yield New Object() {"BL_GuarDetl", "FnRecordValidation", New Object() {"U1", GuarGrid("G9")}, New Object() {"U1", GuarGrid("G1")}}
        Yield New Object() {"BL_AstEnt", "FnRecValdtn", New Object() {"U1", Msg("NC", "<LON_tAssetClass AssetCode=""AS3"" AssetDesc=""Doubtful"" LowBound=""91"" UpperBound=""180""/>")},
                            New Object() {"U1", Msg("MC", "<LON_tAssetClass AssetCode=""AS1"" AssetDesc=""Standard"" LowBound=""0"" UpperBound=""90""/>")}}
        Yield New Object() {"BL_InsMst", "FnRecValdtn", New Object() {"U1", Msg("NC", "<LON_tInsHead InsCode=""I2"" InsCatg=""Fire"" TopLvl=""I0""/>")},
                            New Object() {"U1", Msg("MC", "<LON_tInsHead InsCode=""I1"" InsCatg=""Fire"" TopLvl=""I0""/>")}}
        Yield New Object() {"Cls_BL_SecMaster", "FnRecValdtn", New Object() {Msg("NC", "<LON_tSecMaster SecCode=""S2"" SecName=""Silver"" TopLevel=""S9""/>")},
                            New Object() {Msg("MC", "<LON_tSecMaster SecCode=""S1"" SecName=""Gold"" TopLevel=""S0""/>")}}
    End Function

    ' A message without the record's row throws instead of returning Nothing.
    <Theory>
    <InlineData("BL_AstEnt", "FnRecValdtn")>
    <InlineData("BL_Effectivedate_UPD", "FnInsertEffdt")>
    <InlineData("BL_Effectivedate_UPD", "FnRecValdtn")>
    <InlineData("BL_Effectivedate_UPD", "FnRecValdtn1")>
    <InlineData("BL_GuarDetl", "FnRecValdtn")>
    <InlineData("BL_InsMst", "FnRecValdtn")>
    <InlineData("BL_SecurityValuation", "FnRecValdtn")>
    <InlineData("BL_FAM_AMC", "FnRecValdtn")>
    <InlineData("BL_FAM_AMC", "FnRecValdtn1")>
    <InlineData("BL_LON_SecValue", "FnRecValdtn")>
    <InlineData("BL_LON_SecValue", "FnRecValdtn1")>
    Public Sub RecordMissingFromTheMessageThrows(ByVal blName As String, ByVal fn As String)
        FreshDb(Rows, Masters)
        ' FnInsertEffdt takes a third argument, so a second "U1" is appended. Reversing the
        ' two-item list puts the message first for BL_SecurityValuation.
        Dim args As New List(Of Object) From {"U1", Screen()}
        If fn = "FnInsertEffdt" Then args.Add("U1")
        If blName = "BL_SecurityValuation" Then args.Reverse()
        Assert.ThrowsAny(Of Exception)(Sub() Go(blName, fn, args.ToArray()))
    End Sub

    ' ---- BL_GuarDetl
    Private Shared Function Guar(ByVal br As String, ByVal prd As String, ByVal acct As String) As String
        ' Tag A with guarantor G1, followed by the account link row that the field checks read.
        Return Msg("A", "<LON_tGuarDetl GuarID=""G1""/>", $"<LON_tGuarAcctLink BrID=""{br}"" PrdId=""{prd}"" AcctID=""{acct}""/>")
    End Function

    <Fact>
    Public Sub GuarantorForHeldAccountPasses()
        FreshDb(Rows, Masters)
        Assert.Equal("-1", Go("BL_GuarDetl", "FnRecValdtn", "U1", Guar("001", "L01", "1001"))(0))
    End Sub

    <Theory>
    <InlineData("002", "L01", "2001", "V002", "The Branch entered does not exist.")>
    <InlineData("001", "L99", "1001", "V002,V002", "The Product entered does not exist.")>
    <InlineData("001", "L01", "9999", "V002", "The Account entered does not exist.")>
    Public Sub GuarantorFieldChecksAreV002(ByVal br As String, ByVal prd As String, ByVal acct As String, ByVal codes As String, ByVal text As String)
        FreshDb(Rows, Masters)
        ' Branch 002 fails with the branch caption even though it exists in SAM_tBranch. Product
        ' L99 yields two V002 codes, and account 9999 yields one.
        Dim result() As String = Go("BL_GuarDetl", "FnRecValdtn", "U1", Guar(br, prd, acct))
        Assert.Equal("0", result(0))
        Assert.Equal(codes, TestDb.Codes(result))
        Assert.Contains(text, result(1))
    End Sub

    <Theory>
    <InlineData("001", "1001", "1", "V017")>
    <InlineData("002", "2001", "0", "V002")>
    Public Sub LinkedAccountWarnsButFailuresKeepTheirMessages(ByVal br As String, ByVal acct As String, ByVal status As String, ByVal codes As String)
        ' The inserted link puts guarantor G2 on the same account. For 001/1001 that gives the
        ' warning "1" V017. For 002/2001 the branch V002 keeps status "0", and V017 does not
        ' appear.
        FreshDb(Rows, Masters, $"INSERT INTO LON_tGuarAcctLink VALUES ('{br}','L01','{acct}','G2')")
        Dim result() As String = Go("BL_GuarDetl", "FnRecValdtn", "U1", Guar(br, "L01", acct))
        Assert.Equal(status, result(0))
        Assert.Equal(codes, TestDb.Codes(result))
    End Sub

    Private Shared Function GuarGrid(ByVal ParamArray ids() As String) As String
        Dim grid As New XElement("GRID", ids.Select(Function(id) New XElement("ROW", New XAttribute("GuarID", id), New XAttribute("AddrDet", "Street 1"))))
        ' This message carries no guarantor record, only the TBLCONTROL holding the grid.
        Return Msg("A", New XElement("TBLCONTROL", New XAttribute("GrdGuarDetl_GrdXml", grid.ToString())).ToString())
    End Function

    <Fact>
    Public Sub GuarantorGridOfKnownGuarantorsPasses()
        FreshDb(Rows, Masters)
        Assert.Equal("-1", Go("BL_GuarDetl", "FnRecordValidation", "U1", GuarGrid("G1", "G2"))(0))
    End Sub

    <Fact>
    Public Sub EachUnknownGuarantorInTheGridIsV002WithItsValue()
        FreshDb(Rows, Masters)
        ' Known G1 sits between the unknown G8 and G9. Each unknown row gets its own V002 with its
        ' value appended, giving two codes.
        Dim result() As String = Go("BL_GuarDetl", "FnRecordValidation", "U1", GuarGrid("G8", "G1", "G9"))
        Assert.Equal("0", result(0))
        Assert.Equal("V002,V002", Codes(result))
        Assert.Contains("The Guarantor entered does not exist. G8", result(1))
        Assert.Contains("The Guarantor entered does not exist. G9", result(1))
    End Sub

    ' ---- BL_SecurityValuation
    <Theory>
    <InlineData("VAL1", "001", "L01", "1001", "-1")>
    <InlineData("VAL9", "001", "L01", "1001", "1")>
    <InlineData("VAL1", "001", "L01", "9999", "1")>
    <InlineData("VAL1", "009", "L01", "1001", "1")>
    <InlineData("VAL1", "001", "L99", "1001", "1")>
    Public Sub ValuationNeedsItsIdBranchProductAndAccount(ByVal valID As String, ByVal br As String, ByVal prd As String, ByVal acct As String, ByVal status As String)
        FreshDb(Rows, Masters)
        Dim xml As String = Msg("A", $"<LON_tSecValuation ValuationID=""{valID}"" BrID=""{br}"" PrdId=""{prd}"" AcctID=""{acct}""/>")
        ' Every failing case, whatever field is unknown, gives "1" rather than "0", so these
        ' checks only warn.
        Assert.Equal(status, Go("BL_SecurityValuation", "FnRecValdtn", xml, "U1")(0))
    End Sub

    ' ---- Cls_BL_SecMaster
    Private Shared Function Sec(ByVal tag As String, ByVal code As String, ByVal name As String, ByVal top As String) As String()
        ' This screen's FnRecValdtn takes the message alone.
        Return Go("Cls_BL_SecMaster", "FnRecValdtn", Msg(tag, $"<LON_tSecMaster SecCode=""{code}"" SecName=""{name}"" TopLevel=""{top}""/>"))
    End Function

    <Theory>
    <InlineData("MC", "S1", "Gold")>
    <InlineData("NC", "S2", "Silver")>
    Public Sub SecurityOfKnownTopLevelPasses(ByVal tag As String, ByVal code As String, ByVal name As String)
        FreshDb(Rows, Masters)
        Assert.Equal("-1", Sec(tag, code, name, "S0")(0))
    End Sub

    <Theory>
    <InlineData("NC", "S2", "Silver", "S9", "V002", "The Top level entered does not exist.")>
    <InlineData("NC", "S2", "Silver", "S2", "V002", "The Top level entered does not exist.")>
    <InlineData("A", "S2", "Silver", "S0", "V002", "The Security code entered does not exist.")>
    <InlineData("MC", "S9", "Gold", "S0", "V002", "The Security code entered does not exist.")>
    <InlineData("GC", "S2", "Gold", "S0", "V023", "The Security name entered already exists.")>
    Public Sub SecurityChecksFail(ByVal tag As String, ByVal code As String, ByVal name As String, ByVal top As String, ByVal codes As String, ByVal text As String)
        FreshDb(Rows, Masters)
        ' Trace: S2 naming itself as top level fails like the unknown S9. Under A or MC the
        ' security code must already exist. Under GC, "Gold" is already held by S1, giving V023.
        Dim result() As String = Sec(tag, code, name, top)
        Assert.Equal("0", result(0))
        Assert.Equal(codes, TestDb.Codes(result))
        Assert.Contains(text, result(1))
    End Sub

    ' ---- BL_LON_SecValue, BL_Effectivedate_UPD, BL_FAM_AMC (a SAM_tERT record)
    Private Shared Function Ert(ByVal br As String, ByVal prd As String, ByVal acct As String) As String
        Return Msg("A", $"<SAM_tERT BrID=""{br}"" PrdId=""{prd}"" AcctID=""{acct}""/>")
    End Function

    <Theory>
    <InlineData("BL_LON_SecValue", "FnRecValdtn")>
    <InlineData("BL_Effectivedate_UPD", "FnRecValdtn")>
    <InlineData("BL_Effectivedate_UPD", "FnInsertEffdt")>
    <InlineData("BL_FAM_AMC", "FnRecValdtn")>
    Public Sub ErtRecordThatParsesPasses(ByVal blName As String, ByVal fn As String)
        ' Only Rows are seeded, and branch 009, product L99 and account 9999 are all unknown.
        ' Status "-1" shows these functions do no lookups.
        FreshDb(Rows)
        Dim args As New List(Of Object) From {"U1", Ert("009", "L99", "9999")}
        If fn = "FnInsertEffdt" Then args.Add("U1")
        Assert.Equal("-1", Go(blName, fn, args.ToArray())(0))
    End Sub

    <Theory>
    <InlineData("BL_LON_SecValue", "L01", "1001", "-1")>
    <InlineData("BL_LON_SecValue", "L01", "9999", "0")>
    <InlineData("BL_Effectivedate_UPD", "L01", "1001", "-1")>
    <InlineData("BL_Effectivedate_UPD", "L99", "1001", "0")>
    <InlineData("BL_FAM_AMC", "L99", "1001", "-1")>
    <InlineData("BL_FAM_AMC", "L01", "9999", "0")>
    Public Sub ErtAccountMustBeHeld(ByVal blName As String, ByVal prd As String, ByVal acct As String, ByVal status As String)
        FreshDb(Rows)
        ' FnRecValdtn1 checks different fields per class. SecValue rejects account 9999,
        ' Effectivedate_UPD rejects product L99, and FAM_AMC accepts L99 but rejects 9999. A pass
        ' returns the record in result(1).
        Dim result() As String = Go(blName, "FnRecValdtn1", "U1", Ert("001", prd, acct))
        Assert.Equal(status, result(0))
        If status = "-1" Then Assert.Contains("AcctID=""1001""", result(1))
    End Sub

    ' ---- BL_AstEnt
    Private Shared Function Ast(ByVal tag As String, ByVal code As String, ByVal desc As String, ByVal low As String, ByVal up As String) As String()
        Return Go("BL_AstEnt", "FnRecValdtn", "U1", Msg(tag, $"<LON_tAssetClass AssetCode=""{code}"" AssetDesc=""{desc}"" LowBound=""{low}"" UpperBound=""{up}""/>"))
    End Function

    <Theory>
    <InlineData("MC", "AS1", "Standard", "0", "90", "-1", "")>
    <InlineData("NC", "AS3", "Substandard", "91", "180", "-1", "")>
    <InlineData("MC", "AS3", "Substandard", "91", "180", "1", "")>
    <InlineData("NC", "AS3", "Doubtful", "91", "180", "0", "V023")>
    <InlineData("NC", "AS3", "Substandard", "60", "120", "0", "V026")>
    <InlineData("NC", "AS3", "Substandard", "180", "91", "0", "V026")>
    Public Sub AssetClassChecks(ByVal tag As String, ByVal code As String, ByVal desc As String, ByVal low As String, ByVal up As String, ByVal status As String, ByVal codes As String)
        ' Trace: MC on unknown AS3 only warns "1". NC with "Doubtful" collides with AS2 (V023).
        ' The band 60–120 overlaps AS1's 0–90, and a lower bound above the upper bound both give
        ' V026. Only 91–180 fits the free gap.
        FreshDb(Rows, Masters)
        Dim result() As String = Ast(tag, code, desc, low, up)
        Assert.Equal(status, result(0))
        Assert.Equal(codes, TestDb.Codes(result))
    End Sub

    ' ---- BL_InsMst
    <Theory>
    <InlineData("MC", "I1", "Fire", "I0", "-1", "")>
    <InlineData("NC", "I2", "Flood", "", "-1", "")>
    <InlineData("MC", "I2", "Flood", "I0", "1", "")>
    <InlineData("NC", "I2", "Fire", "I0", "0", "V023")>
    <InlineData("NC", "I2", "Flood", "I9", "0", "V002")>
    Public Sub InsuranceHeadChecks(ByVal tag As String, ByVal code As String, ByVal catg As String, ByVal top As String, ByVal status As String, ByVal codes As String)
        FreshDb(Rows, Masters)
        ' NC with a blank top level passes, and MC on unknown I2 warns "1". NC with "Fire"
        ' collides with I1 (V023), and top level I9 is unknown (V002).
        Dim result() As String = Go("BL_InsMst", "FnRecValdtn", "U1", Msg(tag, $"<LON_tInsHead InsCode=""{code}"" InsCatg=""{catg}"" TopLvl=""{top}""/>"))
        Assert.Equal(status, result(0))
        Assert.Equal(codes, TestDb.Codes(result))
    End Sub
End Class
