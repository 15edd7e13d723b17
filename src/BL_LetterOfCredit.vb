' Validates loan and letter-of-credit entry screens sent as XML. Each public method parses the
' request into the shared ColnEntVar collection and the ds DataSet, reads values such as the
' operation tag, menu, language and business date, and then checks the branch, product, account,
' dates, amounts and code lookups on the first row of the screen table. Every failed check sets
' strLclRet(0) to "0" and appends a coded message through FuncAppendMessage, using resource text
' in the user's language and field captions read from ScrXmlCaption. Each method returns the
' status in element 0, "0" for failure and "-1" for success, and the request XML rebuilt with the
' collected messages in element 1. All parsed values sit in instance fields that every call
' overwrites, so an instance serves one call at a time.
Imports System.Xml.XPath
Imports WELNONOFRW.FRW
Imports WELNONO.DAL_Loans
Imports WELNONO
Imports WELNONO.WELNONOGEN
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Globalization


Public Class BL_LetterOfCredit
    ''' <summary>
    ''' Collaborators are created once per instance and reused by every call: objDAL runs the
    ''' database checks, objXMLMsg parses and rebuilds the XML and gathers messages, objTDll reads
    ''' resources and turns XML into DataSets, and objBSyGen pulls environment values out of
    ''' ColnEntVar.
    ''' </summary>
    Dim objUnAuth As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized
    Dim objDAL As New DAL_LetterOfCredit
    Dim objBLValdn As New clsDALBusnValidation
    Dim objBSyGen As New clsWELNONOGEN
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    ''' <summary>
    ''' Request state is held in fields rather than locals, so each public method must reassign what
    ''' it reads before using it; values left from an earlier call stay in place until they are
    ''' overwritten.
    ''' </summary>
    Dim strScrID, strOprBrID, strScrMVal As String
    Dim strUID, strMnuID, strLogDt, strBusDt, strOPRTN, strErrMsg As String
    Dim SectorCode, strlang As String
    Dim StrtblNm, StrFldNm, StrMsgParam, strerrmsg1, strret1, XMLSchema, _ScrXmlCaption As String
    Dim strBrID, strPrdID, strAcctID, strAlterAcctID, strCusBrID, strCusID, strAppRegNo As String
    Dim StrDepDate As String
    ''' <summary>
    ''' Each array has three elements (indexes 0 to 2); element 0 holds a status code and element 1
    ''' an XML or message payload. strRet is replaced by the array each DAL check returns, then its
    ''' first two elements are overwritten with the final result.
    ''' </summary>
    Dim strIntDiv(2), strIntDivVal(2), strLclRet(2), strGroupID(2), strRet(2) As String
    Dim dblMinIntSpread, dblMaxIntSpread As Double
    Dim intResult As Integer
    ''' <summary>
    ''' Scratch dates reused by every date check in FnRecValdtn; GDate and GDDate are reloaded
    ''' before each comparison, so no check depends on values left by the previous one.
    ''' </summary>
    Dim GDate, GDDate, ValDate As Date
    Dim ds As New DataSet
    Dim dsGroupID As New DataSet
    Dim dsDiv As New DataSet
    Dim dsDivVal As New DataSet
    ''' <summary>
    ''' Filled by FuncGetXMLString with the request's environment entries, which FnRtnEntColValue
    ''' then reads by key, for example "evOprtnTag".
    ''' </summary>
    Dim ColnEntVar() As Collection
    ''' <summary>
    ''' Every Convert.ToDateTime call parses screen dates and the business date with the hi-IN
    ''' culture's formats, so the incoming text must follow them; True lets user overrides of that
    ''' culture apply.
    ''' </summary>
    Dim Cinfo As New CultureInfo("hi-IN", True)

    ''' <summary>
    ''' Caption XML of the screen, passed to FnReadCaption so that messages name fields by their
    ''' screen captions; FnRecValdtn reads it for most of its messages, so it should be set before
    ''' that method is called.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property

    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal Value As String)
            XMLSchema = Value
        End Set
    End Property

    ''' <summary>
    ''' Key-field check for the LON_tLCCreation screen: operational branch access (V012), product
    ''' existence (V009) and, for any operation other than "N", that a given AcctID passes
    ''' FnCheckAcctID (V015). Failures accumulate rather than stopping early, so one call can report
    ''' several messages.
    ''' </summary>
    Public Function FnKeyFieldValdtion(ByVal strUnqID As String, ByVal strXml As String) As String()
        Try
            ' strLclRet is a shared field, so it is reset to "-1" (pass) on every call; the checks
            ' below only ever lower it to "0".
            strLclRet(0) = "-1"
            ' Cleared so that messages from a previous call on this instance are not returned
            ' again.
            strErrMsg = ""

            ' Fills ColnEntVar and ds from the request; every later step reads row 0 of the named
            ' tables, so the XML must contain TBLCONTROL and LON_tLCCreation with at least one row
            ' each, or Rows(0) throws.
            objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strErrMsg)
            strScrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evScrId")
            strUID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strOPRTN = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strLogDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strlang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            Dim bValdtnChk As Boolean


            Dim strSrcOprBrID As String
            Dim objValDALCommon As New DAL_SAMCommon
            'Operational Branch Locking Checking
            strSrcOprBrID = ds.Tables("TBLCONTROL").Rows(0)("OprBrid")
            ' The branch check takes the record's BrID, the operational branch from the control
            ' table and the menu ID; a False result adds V012 but the remaining checks still run.
            bValdtnChk = objValDALCommon.FnIsValidBrId(strUnqID, ds.Tables("LON_tLCCreation").Rows(0)("BrID"), strSrcOprBrID, strMnuID)

            If Not bValdtnChk Then
                strLclRet(0) = "0"
                strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strlang, "MSG"))
            End If
            'If product id not exist
            If objBLValdn.Fn_SAM_sSelProductName(strUnqID, ds.Tables("LON_tLCCreation").Rows(0)("PrdID")) = "" Then
                strLclRet(0) = "0"
                strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V009", "Validation", objTDll.FNReadResource("V009", strlang, "MSG"))
            End If

            'LOCAL VALIDATION
            If strOPRTN <> "N" AndAlso ds.Tables("LON_tLCCreation").Rows(0)("AcctID") <> "" Then
                StrtblNm = "LON_tInstEnt"
                StrFldNm = "AcctID"
                strBrID = ds.Tables("LON_tLCCreation").Rows(0)("BrID")
                strPrdID = ds.Tables("LON_tLCCreation").Rows(0)("PrdID")
                strAcctID = ds.Tables("LON_tLCCreation").Rows(0)("AcctID")

                strRet = objDAL.FnCheckAcctID(strUnqID, strBrID, strPrdID, strAcctID)
                If strRet(0) = "0" Then
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strlang, "MSG"))
                    strLclRet(1) = strErrMsg
                    strLclRet(0) = "0"
                End If
            End If
            ' The status comes from strLclRet(0), so a "0" from any earlier check survives even
            ' though strRet was replaced by the DAL result.
            strRet(0) = strLclRet(0)
            ' The response XML is rebuilt from the same ColnEntVar and ds with strErrMsg attached,
            ' so the caller gets back the submitted data together with every appended message.
            strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strErrMsg)

            Return strRet
        Catch ex As Exception
            Throw
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Counterpart of FnKeyFieldValdtion for the LON_tInstEnt table, with the account rule
    ''' reversed: only operation "N" checks the account, and there AcctID is required. Branch (V012)
    ''' and product (V009) checks run for every operation.
    ''' </summary>
    Public Function FnKeyFieldValdtion1(ByVal strUnqID As String, ByVal strXml As String) As String()
        Try
            strLclRet(0) = "-1"
            strErrMsg = ""

            objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strErrMsg)
            strScrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evScrId")
            strUID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strOPRTN = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strLogDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strlang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            Dim bValdtnChk As Boolean


            Dim strSrcOprBrID As String
            Dim objValDALCommon As New DAL_SAMCommon
            'Operational Branch Locking Checking
            strSrcOprBrID = ds.Tables("LON_tInstEnt").Rows(0)("OprBrId")
            bValdtnChk = objValDALCommon.FnIsValidBrId(strUnqID, ds.Tables("LON_tInstEnt").Rows(0)("BrID"), strSrcOprBrID, strMnuID)

            If Not bValdtnChk Then
                strLclRet(0) = "0"
                strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strlang, "MSG"))
            End If

            'If product id not exist
            If objBLValdn.Fn_SAM_sSelProductName(strUnqID, ds.Tables("LON_tInstEnt").Rows(0)("PrdID")) = "" Then
                strLclRet(0) = "0"
                strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V009", "Validation", objTDll.FNReadResource("V009", strlang, "MSG"))
            End If
            'LOCAL VALIDATION
            If strOPRTN = "N" Then
                If ds.Tables("LON_tInstEnt").Rows(0)("AcctID") <> "" Then
                    StrtblNm = "LON_tInstEnt"
                    StrFldNm = "AcctID"
                    strBrID = ds.Tables("LON_tInstEnt").Rows(0)("BrID")
                    strPrdID = ds.Tables("LON_tInstEnt").Rows(0)("PrdID")
                    strAcctID = ds.Tables("LON_tInstEnt").Rows(0)("AcctID")

                    strRet = objDAL.FnCheckAcctID(strUnqID, strBrID, strPrdID, strAcctID)
                    If strRet(0) = "0" Then
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strlang, "MSG"))
                        strLclRet(1) = strErrMsg
                        strLclRet(0) = "0"
                    End If
                Else
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strlang, "MSG"))
                    strLclRet(1) = strErrMsg
                    strRet(0) = "0"
                    strLclRet(0) = "0"
                End If
            End If
            ' Element 0 is overwritten here with the local status, so the value set in the
            ' empty-AcctID branch does not reach the caller on its own.
            strRet(0) = strLclRet(0)
            strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strErrMsg)

            Return strRet
        Catch ex As Exception
            Throw
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Record-level validation of LON_tInstEnt. Checks the sanction date, expiry, opening,
    ''' repayment start, deposit and value dates, compares the loan, sanction, applied and eligible
    ''' amounts, checks the address flag, looks up sector, customer branch, application number,
    ''' alternate account and customer, and tests the interest spread. The group ID fetched for the
    ''' screen decides which checks apply, and every failure is gathered before the combined status
    ''' is returned.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strUnqID As String, ByVal strXml As String) As String()
        Try
            strLclRet(0) = "-1"
            strErrMsg = ""

            objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strErrMsg)
            strScrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evScrId")
            strUID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strOPRTN = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strLogDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evDateTime")
            ' Business date of the session; the sanction-age and opening-date checks compare
            ' against it, so it must be text the hi-IN culture can parse.
            strBusDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            strlang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            Dim strApproveStatus(2) As String
            ' The approval status is fetched once and used by both the sanction-date check and the
            ' LOD deposit check; only a "-1" status carries a parsable IsApproved value in element
            ' 1.
            strApproveStatus = objDAL.FnChkApproveStatus(strUnqID, ds.Tables("LON_tInstEnt").Rows(0)("BrID"), ds.Tables("LON_tInstEnt").Rows(0)("PrdID"), ds.Tables("LON_tInstEnt").Rows(0)("AcctID"))

            strGroupID = objDAL.FnFetchGroupID(strUnqID, strScrID)
            ' The first cell of the first row of this DataSet is the screen's group ID ("DL",
            ' "CCR", "LOD" or "JL" below), and it selects which of the following checks run; any
            ' other value skips all group-specific checks.
            dsGroupID = objTDll.FnXMLToDS(strGroupID(1))
            strOprBrID = ds.Tables("LON_tInstEnt").Rows(0)("OprBrID")
            ' Builds the record key as BrID|PrdID|AcctID, for example "01|LN|123", to look the
            ' record up in the unauthorized store.
            strScrMVal = ds.Tables("LON_tInstEnt").Rows(0)("BrID") + "|"
            strScrMVal = strScrMVal + ds.Tables("LON_tInstEnt").Rows(0)("PrdID") + "|"
            strScrMVal = strScrMVal + ds.Tables("LON_tInstEnt").Rows(0)("AcctID")
            strBrID = ds.Tables("LON_tInstEnt").Rows(0)("BrID")

            Dim strUnAuth(2) As String
            strUnAuth = objUnAuth.FnFetchFrmUnAuth(strUnqID, strMnuID, strScrMVal, strOprBrID)
            ' Sanction-date checks run only when FnFetchFrmUnAuth returns "-1" or "6", and only
            ' for the operation tags NC, GC and MC.
            If strUnAuth(0) = "-1" Or strUnAuth(0) = "6" Then
                If strOPRTN = "NC" Or strOPRTN = "GC" Or strOPRTN = "MC" Then
                    If ds.Tables("LON_tInstEnt").Rows(0)("SanctionDt") <> "" Then
                        If strApproveStatus(0) = "-1" Then
                            Dim dsApp As DataSet = objTDll.FnXMLToDS(strApproveStatus(1))
                            ' The date checks apply only to records whose IsApproved flag is "N";
                            ' approved records keep their sanction date unchecked.
                            If dsApp.Tables(0).Rows(0)("IsApproved") = "N" Then
                                GDate = Convert.ToDateTime(ds.Tables("LON_tInstEnt").Rows(0)("SanctionDt"), Cinfo)
                                GDDate = Convert.ToDateTime(strBusDt, Cinfo)
                                ' ValDate, six months before the business date, is used only as
                                ' the message parameter telling the user the earliest date
                                ' accepted.
                                ValDate = DateAdd("m", -6, GDDate)
                                ' DateDiff with "m" counts calendar-month boundaries crossed and
                                ' ignores the day, so a sanction in January against a business
                                ' date in August gives 7 and fails with V005, while exactly six
                                ' months passes. The ElseIf means a date found too old is not also
                                ' tested for being later than the business date.
                                If DateDiff("m", GDate, GDDate) > 6 Then
                                    strLclRet(0) = "0"
                                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "SanctionDt")
                                    StrMsgParam = StrMsgParam + "|" + ValDate
                                    strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V005", strlang, "MSG"))
                                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V005", "Validation", strret1)
                                ElseIf DateDiff("d", GDate, GDDate) < 0 Then
                                    strLclRet(0) = "0"
                                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "SanctionDt")
                                    StrMsgParam = StrMsgParam + "|" + GDDate
                                    strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V007", strlang, "MSG"))
                                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V007", "Validation", strret1)
                                End If
                            End If
                        End If
                    Else
                        ' For these operations an empty sanction date gives V014; the expiry check
                        ' below can append V014 again for the same empty field.
                        strLclRet(0) = "0"
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V014", "Validation", objTDll.FNReadResource("V014", strlang, "MSG"))
                    End If
                End If
            End If

            If dsGroupID.Tables(0).Rows(0)(0) = "DL" Then
                If ds.Tables("LON_tInstEnt").Rows(0)("EmpDgnCd") <> "" Then
                    strRet = objDAL.FnchkDesignation(strUnqID, ds.Tables("LON_tInstEnt").Rows(0)("EmpDgnCd"))
                    If strRet(0) = "0" Then
                        StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "EmpDgnCd")
                        strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V002", strlang, "MSG"))
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V002", "Validation", strret1)
                        strLclRet(0) = "0"
                    End If

                    strRet = objDAL.FnchkEmpName(strUnqID, strBrID, ds.Tables("LON_tInstEnt").Rows(0)("EmpDgnCd"), ds.Tables("LON_tInstEnt").Rows(0)("SanctionBy"))
                    If strRet(0) = "0" Then
                        StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "SanctionBy")
                        strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V002", strlang, "MSG"))
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V002", "Validation", strret1)
                        strLclRet(0) = "0"
                    End If
                End If
            End If

            ' For DL, CCR and LOD, an entered expiry date needs a sanction date (V014) and must
            ' not fall before it: sanction on the 10th and expiry on the 5th of the same month
            ' gives -5 and V006; equal dates pass.
            If ds.Tables("LON_tInstEnt").Rows(0)("ExpiryDt") <> "" Then
                If dsGroupID.Tables(0).Rows(0)(0) = "DL" Or dsGroupID.Tables(0).Rows(0)(0) = "CCR" Or dsGroupID.Tables(0).Rows(0)(0) = "LOD" Then
                    If ds.Tables("LON_tInstEnt").Rows(0)("SanctionDt") <> "" Then

                        GDate = Convert.ToDateTime(ds.Tables("LON_tInstEnt").Rows(0)("ExpiryDt"), Cinfo)
                        GDDate = Convert.ToDateTime(ds.Tables("LON_tInstEnt").Rows(0)("SanctionDt"), Cinfo)

                        If DateDiff("d", GDDate, GDate) < 0 Then
                            strLclRet(0) = "0"
                            StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "SanctionDt")
                            StrMsgParam = StrMsgParam + "|" + WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "ExpiryDt")
                            strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V006", strlang, "MSG"))
                            strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V006", "Validation", strret1)
                        End If
                    Else
                        strLclRet(0) = "0"
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V014", "Validation", objTDll.FNReadResource("V014", strlang, "MSG"))
                    End If
                End If
            End If

            ' Opening-date checks run only when OpeningDt is entered; the expiry and business-date
            ' comparisons below apply to every group.
            If ds.Tables("LON_tInstEnt").Rows(0)("OpeningDt") <> "" Then
                If ds.Tables("LON_tInstEnt").Rows(0)("ExpiryDt") <> "" Then
                    GDate = Convert.ToDateTime(ds.Tables("LON_tInstEnt").Rows(0)("ExpiryDt"), Cinfo)
                    GDDate = Convert.ToDateTime(ds.Tables("LON_tInstEnt").Rows(0)("OpeningDt"), Cinfo)
                    ' An expiry date earlier than the opening date gives V006, naming both
                    ' captions.
                    If DateDiff("d", GDDate, GDate) < 0 Then
                        strLclRet(0) = "0"
                        StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "OpeningDt")
                        StrMsgParam = StrMsgParam + "|" + WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "ExpiryDt")
                        strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V006", strlang, "MSG"))
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V006", "Validation", strret1)
                    End If
                End If

                GDate = Convert.ToDateTime(ds.Tables("LON_tInstEnt").Rows(0)("OpeningDt"), Cinfo)
                GDDate = Convert.ToDateTime(strBusDt, Cinfo)
                ' An opening date after the business date gives V007; the second parameter is the
                ' fixed text "Current Date" rather than a caption.
                If DateDiff("d", GDate, GDDate) < 0 Then
                    strLclRet(0) = "0"
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "OpeningDt")
                    StrMsgParam = StrMsgParam + "|" + "Current Date"
                    strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V007", strlang, "MSG"))
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V007", "Validation", strret1)
                End If

                ' For DL and CCR the opening date must not fall before an entered sanction date,
                ' otherwise V007.
                If (dsGroupID.Tables(0).Rows(0)(0) = "DL" Or dsGroupID.Tables(0).Rows(0)(0) = "CCR") AndAlso ds.Tables("LON_tInstEnt").Rows(0)("SanctionDt") <> "" Then
                    GDate = Convert.ToDateTime(ds.Tables("LON_tInstEnt").Rows(0)("OpeningDt"), Cinfo)
                    ' Only a sanction date that was entered is compared; an empty one is left to
                    ' the V014 check above.
                    GDDate = Convert.ToDateTime(ds.Tables("LON_tInstEnt").Rows(0)("SanctionDt"), Cinfo)
                    If DateDiff("d", GDDate, GDate) < 0 Then
                        strLclRet(0) = "0"
                        StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "SanctionDt")
                        StrMsgParam = StrMsgParam + "|" + WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "OpeningDt")
                        strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V007", strlang, "MSG"))
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V007", "Validation", strret1)
                    End If
                End If

                ' For DL, an entered repayment start date must not fall before the opening date: a
                ' positive day difference from repayment start to opening fails with V005, and the
                ' same day passes.
                If dsGroupID.Tables(0).Rows(0)(0) = "DL" Then
                    If ds.Tables("LON_tInstEnt").Rows(0)("RepayStDt") <> "" Then
                        GDate = Convert.ToDateTime(ds.Tables("LON_tInstEnt").Rows(0)("OpeningDt"), Cinfo)
                        GDDate = Convert.ToDateTime(ds.Tables("LON_tInstEnt").Rows(0)("RepayStDt"), Cinfo)

                        If DateDiff("d", GDDate, GDate) > 0 Then
                            strLclRet(0) = "0"
                            StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "RepayStDt")
                            StrMsgParam = StrMsgParam + "|" + WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "OpeningDt")
                            strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V005", strlang, "MSG"))
                            strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V005", "Validation", strret1)
                        End If

                    End If
                End If

            End If

            If dsGroupID.Tables(0).Rows(0)(0) = "LOD" Then
                ' The deposit date is read from the first row of the grid XML held in TBLCONTROL's
                ' LODGrid_GrdXml column, so for LOD that grid must contain at least one row with a
                ' DepDt value, and it is read even when OpeningDt is empty.
                StrDepDate = objTDll.FnXMLToDS(ds.Tables("TBLCONTROL").Rows(0)("LODGrid_GrdXml")).Tables(0).Rows(0)("DepDt")
                If ds.Tables("LON_tInstEnt").Rows(0)("OpeningDt") <> "" Then
                    GDate = Convert.ToDateTime(ds.Tables("LON_tInstEnt").Rows(0)("OpeningDt"), Cinfo)
                    GDDate = Convert.ToDateTime(StrDepDate, Cinfo)
                    ' An opening date earlier than the deposit date gives V005 with the fixed
                    ' parameter "Deposit Date".
                    If DateDiff("d", GDDate, GDate) < 0 Then
                        strLclRet(0) = "0"
                        StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "OpeningDt")
                        StrMsgParam = StrMsgParam + "|" + "Deposit Date"
                        strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V005", strlang, "MSG"))
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V005", "Validation", strret1)
                    End If
                End If
                ' For LOD records not yet approved, the sanction date must not fall before the
                ' deposit date. An empty SanctionDt is not compared.
                If strApproveStatus(0) = "-1" Then
                    Dim dsApp As DataSet = objTDll.FnXMLToDS(strApproveStatus(1))
                    If dsApp.Tables(0).Rows(0)("IsApproved") = "N" AndAlso ds.Tables("LON_tInstEnt").Rows(0)("SanctionDt") <> "" Then
                        GDate = Convert.ToDateTime(ds.Tables("LON_tInstEnt").Rows(0)("SanctionDt"), Cinfo)
                        GDDate = Convert.ToDateTime(StrDepDate, Cinfo)
                        If DateDiff("d", GDDate, GDate) < 0 Then
                            strLclRet(0) = "0"
                            StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "SanctionDt")
                            StrMsgParam = StrMsgParam + "|" + "Date of Deposit"
                            strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V005", strlang, "MSG"))
                            strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V005", "Validation", strret1)
                        End If
                    End If
                End If
            End If

            If (dsGroupID.Tables(0).Rows(0)(0) = "DL" Or dsGroupID.Tables(0).Rows(0)(0) = "CCR" Or dsGroupID.Tables(0).Rows(0)(0) = "LOD") AndAlso ds.Tables("LON_tInstEnt").Rows(0)("SanctionDt") <> "" Then
                ' ValueDt is required here, since empty text throws FormatException; an empty
                ' SanctionDt skips the check. The value date must not fall before the sanction
                ' date (V007).
                GDate = Convert.ToDateTime(ds.Tables("LON_tInstEnt").Rows(0)("ValueDt"), Cinfo)
                GDDate = Convert.ToDateTime(ds.Tables("LON_tInstEnt").Rows(0)("SanctionDt"), Cinfo)
                If DateDiff("d", GDDate, GDate) < 0 Then
                    strLclRet(0) = "0"
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "SanctionDt")
                    StrMsgParam = StrMsgParam + "|" + WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "ValueDt")
                    strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V007", strlang, "MSG"))
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V007", "Validation", strret1)
                End If
            End If

            ' For DL, CCR and JL, neither an entered loan amount nor an entered sanction amount
            ' may exceed TotEligibleAmt (V007); TotEligibleAmt must then hold a number, because
            ' CDbl of empty text throws InvalidCastException.
            If dsGroupID.Tables(0).Rows(0)(0) = "DL" Or dsGroupID.Tables(0).Rows(0)(0) = "CCR" Or dsGroupID.Tables(0).Rows(0)(0) = "JL" Then
                If ds.Tables("LON_tInstEnt").Rows(0)("LnAmt") <> "" Then
                    If CDbl(ds.Tables("LON_tInstEnt").Rows(0)("LnAmt")) > CDbl(ds.Tables("LON_tInstEnt").Rows(0)("TotEligibleAmt")) Then
                        strLclRet(0) = "0"
                        StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "LnAmt")
                        StrMsgParam = StrMsgParam + "|" + WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "TotEligibleAmt")
                        strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V007", strlang, "MSG"))
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V007", "Validation", strret1)
                    End If
                End If
                If ds.Tables("LON_tInstEnt").Rows(0)("SanctionAmt") <> "" Then
                    If CDbl(ds.Tables("LON_tInstEnt").Rows(0)("SanctionAmt")) > CDbl(ds.Tables("LON_tInstEnt").Rows(0)("TotEligibleAmt")) Then
                        strLclRet(0) = "0"
                        StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "SanctionAmt")
                        StrMsgParam = StrMsgParam + "|" + WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "TotEligibleAmt")
                        strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V007", strlang, "MSG"))
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V007", "Validation", strret1)
                    End If
                End If
            End If

            ' LOD runs the same two comparisons against TotEligibleAmt, with the EligibleAmt
            ' caption as the second message parameter.
            If dsGroupID.Tables(0).Rows(0)(0) = "LOD" Then
                If ds.Tables("LON_tInstEnt").Rows(0)("LnAmt") <> "" Then
                    If CDbl(ds.Tables("LON_tInstEnt").Rows(0)("LnAmt")) > CDbl(ds.Tables("LON_tInstEnt").Rows(0)("TotEligibleAmt")) Then
                        strLclRet(0) = "0"
                        StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "LnAmt")
                        StrMsgParam = StrMsgParam + "|" + WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "EligibleAmt")
                        strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V007", strlang, "MSG"))
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V007", "Validation", strret1)
                    End If
                End If
                If ds.Tables("LON_tInstEnt").Rows(0)("SanctionAmt") <> "" Then
                    If CDbl(ds.Tables("LON_tInstEnt").Rows(0)("SanctionAmt")) > CDbl(ds.Tables("LON_tInstEnt").Rows(0)("TotEligibleAmt")) Then
                        strLclRet(0) = "0"
                        StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "SanctionAmt")
                        StrMsgParam = StrMsgParam + "|" + WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "EligibleAmt")
                        strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V007", strlang, "MSG"))
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V007", "Validation", strret1)
                    End If
                End If
            End If

            If dsGroupID.Tables(0).Rows(0)(0) = "DL" Or dsGroupID.Tables(0).Rows(0)(0) = "CCR" Or dsGroupID.Tables(0).Rows(0)(0) = "LOD" Then
                If ds.Tables("LON_tInstEnt").Rows(0)("LnAmt") <> "" AndAlso ds.Tables("LON_tInstEnt").Rows(0)("SanctionAmt") <> "" Then
                    ' The sanction amount must cover the loan amount: sanction 90000 with loan
                    ' 100000 fails, and equal amounts pass. An empty SanctionAmt is not compared.
                    If CDbl(ds.Tables("LON_tInstEnt").Rows(0)("SanctionAmt")) < CDbl(ds.Tables("LON_tInstEnt").Rows(0)("LnAmt")) Then
                        strLclRet(0) = "0"
                        StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "LnAmt")
                        StrMsgParam = StrMsgParam + "|" + WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "SanctionAmt")
                        strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V007", strlang, "MSG"))
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V007", "Validation", strret1)
                    End If
                End If
            End If

            ' For DL and CCR an entered loan amount may not exceed AppliedAmt: applied 50000 with
            ' loan 60000 gives V007. AppliedAmt is converted without an empty check, so it must be
            ' numeric whenever LnAmt is entered.
            If dsGroupID.Tables(0).Rows(0)(0) = "DL" Or dsGroupID.Tables(0).Rows(0)(0) = "CCR" Then
                If ds.Tables("LON_tInstEnt").Rows(0)("LnAmt") <> "" Then
                    If CDbl(ds.Tables("LON_tInstEnt").Rows(0)("AppliedAmt")) < CDbl(ds.Tables("LON_tInstEnt").Rows(0)("LnAmt")) Then
                        strLclRet(0) = "0"
                        StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "LnAmt")
                        StrMsgParam = StrMsgParam + "|" + WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "AppliedAmt")
                        strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V007", strlang, "MSG"))
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V007", "Validation", strret1)
                    End If
                End If
            End If

            ' The hidden address field on the control table must be filled; empty text gives V013
            ' for every group.
            If ds.Tables("TBLCONTROL").Rows(0)("AddressHdn") = "" Then
                strLclRet(0) = "0"
                strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V013", "Validation", objTDll.FNReadResource("V013", strlang, "MSG"))
            End If

            ' Each lookup below runs only for a non-empty field, treats a "0" from the DAL as not
            ' found, and reports V002 with the field's caption; strLclRet(1) gets the message text
            ' so far, but the returned XML comes from strErrMsg.
            If ds.Tables("LON_tInstEnt").Rows(0)("SectorCode") <> "" Then
                StrtblNm = "LON_tInstEnt"
                StrFldNm = "SectorCode"
                SectorCode = ds.Tables("LON_tInstEnt").Rows(0)("SectorCode")
                strRet = objDAL.FnCheckSector(strUnqID, SectorCode)
                If strRet(0) = "0" Then
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                    strerrmsg1 = objTDll.FNReadResource("V002", strlang, "MSG")
                    strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V002", "Validation", strret1)
                    strLclRet(1) = strErrMsg
                    strLclRet(0) = "0"
                End If
            End If

            ' The customer branch is checked on its own here and then used again as the branch for
            ' the customer ID lookup below.
            If ds.Tables("LON_tInstEnt").Rows(0)("CusBrID") <> "" Then
                StrtblNm = "LON_tInstEnt"
                StrFldNm = "CusBrID"
                strCusBrID = ds.Tables("LON_tInstEnt").Rows(0)("CusBrID")
                strRet = objDAL.FnCheckCusBrID(strUnqID, strCusBrID)
                If strRet(0) = "0" Then
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                    strerrmsg1 = objTDll.FNReadResource("V002", strlang, "MSG")
                    strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V002", "Validation", strret1)
                    strLclRet(1) = strErrMsg
                    strLclRet(0) = "0"
                End If
            End If

            ' The application registration number is looked up against branch and product, and
            ' only for DL and CCR.
            If dsGroupID.Tables(0).Rows(0)(0) = "DL" Or dsGroupID.Tables(0).Rows(0)(0) = "CCR" Then
                If ds.Tables("LON_tInstEnt").Rows(0)("AppRegNo") <> "" Then
                    StrtblNm = "LON_tInstEnt"
                    StrFldNm = "AppRegNo"
                    strBrID = ds.Tables("LON_tInstEnt").Rows(0)("BrID")
                    strPrdID = ds.Tables("LON_tInstEnt").Rows(0)("PrdID")
                    strAppRegNo = ds.Tables("LON_tInstEnt").Rows(0)("AppRegNo")
                    strRet = objDAL.FnCheckAppRegNo(strUnqID, strBrID, strPrdID, strAppRegNo)
                    If strRet(0) = "0" Then
                        StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                        strerrmsg1 = objTDll.FNReadResource("V002", strlang, "MSG")
                        strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V002", "Validation", strret1)
                        strLclRet(1) = strErrMsg
                        strLclRet(0) = "0"
                    End If
                End If
            End If

            If ds.Tables("LON_tInstEnt").Rows(0)("AlterAcctID") <> "" Then
                StrtblNm = "LON_tInstEnt"
                StrFldNm = "AlterAcctID"
                strBrID = ds.Tables("LON_tInstEnt").Rows(0)("BrID")
                strPrdID = ds.Tables("LON_tInstEnt").Rows(0)("PrdID")
                strAlterAcctID = ds.Tables("LON_tInstEnt").Rows(0)("AlterAcctID")
                strRet = objDAL.FnCheckAlterAcctID(strUnqID, strBrID, strPrdID, strAlterAcctID)
                If strRet(0) = "0" Then
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                    strerrmsg1 = objTDll.FNReadResource("V002", strlang, "MSG")
                    strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V002", "Validation", strret1)
                    strLclRet(1) = strErrMsg
                    strLclRet(0) = "0"
                End If
            End If

            ' The customer ID is checked together with CusBrID taken from the row, which is passed
            ' even when it is empty.
            If ds.Tables("LON_tInstEnt").Rows(0)("CusID") <> "" Then
                StrtblNm = "LON_tInstEnt"
                StrFldNm = "CusID"
                strCusBrID = ds.Tables("LON_tInstEnt").Rows(0)("CusBrID")
                strCusID = ds.Tables("LON_tInstEnt").Rows(0)("CusID")
                strRet = objDAL.FnCheckCusID(strUnqID, strCusBrID, strCusID)
                If strRet(0) = "0" Then
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                    strerrmsg1 = objTDll.FNReadResource("V002", strlang, "MSG")
                    strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V002", "Validation", strret1)
                    strLclRet(1) = strErrMsg
                    strLclRet(0) = "0"
                End If
            End If

            strPrdID = ds.Tables("LON_tInstEnt").Rows(0)("PrdID")
            ' Two product-level settings are fetched: whether interest deviation is allowed
            ' (IsIntDev) and the minimum and maximum spreads; the spread check runs only when
            ' IsIntDev is "Y", and both DataSets must then have a first row.
            strIntDiv = objDAL.FnIntDiv(strUnqID, strPrdID)
            dsDiv = objTDll.FnXMLToDS(strIntDiv(1))
            strIntDivVal = objDAL.FnIntDivVal(strUnqID, strPrdID)
            dsDivVal = objTDll.FnXMLToDS(strIntDivVal(1))
            If dsDiv.Tables(0).Rows(0)("IsIntDev") = "Y" Then
                dblMinIntSpread = dsDivVal.Tables(0).Rows(0)("MinIntSpread")
                dblMaxIntSpread = dsDivVal.Tables(0).Rows(0)("MaxIntSpread")
                ' With IntVariance "Lsthan" the entered rate is compared with MinIntSpread and
                ' with "Grthan" against MaxIntSpread; a rate above the chosen limit gives V007,
                ' for example 2.5 against a maximum of 2. Other IntVariance values skip the check,
                ' and IntVarRate must be numeric when one of the two applies.
                If ds.Tables("LON_tInstEnt").Rows(0)("IntVariance") = "Lsthan" Then
                    If CDbl(ds.Tables("LON_tInstEnt").Rows(0)("IntVarRate")) > dblMinIntSpread Then
                        strLclRet(0) = "0"
                        StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "IntVarRate")
                        StrMsgParam = StrMsgParam + "|" + dsDivVal.Tables(0).Rows(0)("MinIntSpread")
                        strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V007", strlang, "MSG"))
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V007", "Validation", strret1)
                    End If
                ElseIf ds.Tables("LON_tInstEnt").Rows(0)("IntVariance") = "Grthan" Then
                    If CDbl(ds.Tables("LON_tInstEnt").Rows(0)("IntVarRate")) > dblMaxIntSpread Then
                        strLclRet(0) = "0"
                        StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "IntVarRate")
                        StrMsgParam = StrMsgParam + "|" + dsDivVal.Tables(0).Rows(0)("MaxIntSpread")
                        strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V007", strlang, "MSG"))
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V007", "Validation", strret1)
                    End If
                End If
            End If
            ' strLclRet(0) starts at "-1" and only ever moves to "0", so any failed check above
            ' makes the method report "0" even when later checks pass.
            If strLclRet(0) = "0" Then
                strRet(0) = "0"
            Else
                strRet(0) = "-1"
            End If

            ' Element 1 is the request XML rebuilt with every message from this call, whatever the
            ' status.
            strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strErrMsg)

            Return strRet
        Catch ex As Exception
            Throw
        Finally
            ' Releases the group DataSet after each call; the next call reassigns it from
            ' FnFetchGroupID before reading it, so nothing depends on the value left here.
            dsGroupID = Nothing
        End Try
    End Function

End Class
