' Validates loan instrument entries (BL_LoanSuite) and limit-cancellation entries
' (BL_LON_CancelLmt) that arrive as XML messages. Each public method first parses the XML into a
' DataSet and an environment collection through clsXMLMessage.FuncGetXMLString. It reads values
' such as screen, operation, menu and language from that collection, then checks row 0 of the
' entry table with data-access helpers. Each failed check appends a coded message whose text comes
' from StrManip.FNReadResource, and element 0 of the returned array carries the status. Parsed
' data, messages and result arrays are instance fields, so each call on an instance overwrites the
' state left by the previous one.
Imports DAL_SAMCommon
Imports WELNONOFRW.FRW.TTUnAuthorized
Imports System.Data.SqlClient
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONO.WELNONOGEN
Imports WELNONO.DAL_Loans
Imports WELNONOFRW.FRW.TTXMLMessage
Imports System.Globalization

''' <summary>
''' Holds the key-field and record validations for the LON_tInstEnt entry. In the returned arrays,
''' "-1" in element 0 means every check passed and "0" means at least one failed.
''' </summary>
Public Class BL_LoanSuite
    Dim objUnAuth As New TTUnAuthorized
    Dim objDAL As New DAL_LoanSuit
    Dim objBLValdn As New clsDALBusnValidation
    Dim objBSyGen As New clsWELNONOGEN
    Dim objXMLMsg As New clsXMLMessage
    Dim objTDll As New StrManip
    ''' <summary>
    ''' Request context taken from the environment collection on each call; the branch, product and
    ''' account fields below are copied from row 0 of LON_tInstEnt.
    ''' </summary>
    Dim strScrID, strOprBrID As String
    Dim strScrMVal, strUID, strMnuID, strLogDt, strBusDt, strOPRTN, strErrMsg, SectorCode As String
    Dim strlang As String
    Dim StrtblNm, StrFldNm As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    Dim strret1 As String
    Dim strBrID, strPrdID, strAcctID, strAlterAcctID, strCusBrID, strCusID, strAppRegNo, StrDepDate As String
    ''' <summary>
    ''' Bounds of 2 give three elements each; only indexes 0 (status) and 1 (message or XML) are
    ''' written here.
    ''' </summary>
    Dim strIntDiv(2), strIntDivVal(2), strLclRet(2), strGroupID(2) As String
    Dim dblMinIntSpread, dblMaxIntSpread As Double
    Dim intResult As Integer
    ''' <summary>
    ''' strRet is the array handed back to callers, so a caller holding an earlier result sees it
    ''' change on the next call.
    ''' </summary>
    Dim strRet(2), XMLSchema As String
    Dim GDate, GDDate, ValDate As Date
    ''' <summary>
    ''' Filled by FuncGetXMLString with the request's tables (LON_tInstEnt, TBLCONTROL); every
    ''' method reads only row 0 of LON_tInstEnt.
    ''' </summary>
    Dim ds As New DataSet
    Dim dsGroupID As New DataSet
    Dim dsDiv As New DataSet
    Dim dsDivVal As New DataSet
    Dim ColnEntVar() As Collection
    Dim Cinfo As New CultureInfo("hi-IN", True)

    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by the XMLSchema field rather than a dedicated private field.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal value As String)
            XMLSchema = value
        End Set
    End Property

    Private _ScrXmlCaption As String


    ''' <summary>
    ''' Checks the branch, product and account fields of the entry. Screens LS11, LS14 and LS15
    ''' allow an account ID on new ("N") and modify ("M") operations; all other screens reject one
    ''' on "N". The result is strLclRet(0) in element 0 and the re-serialised XML with the gathered
    ''' messages in element 1.
    ''' </summary>
    Public Function FnKeyFieldValdtion(ByVal strUnqID As String, ByVal strXml As String) As String()
        Try
            ' Resets the status to pass; any failed check below sets it to "0" and it is never set
            ' back, so one failure decides the result.
            strLclRet(0) = "-1"
            strErrMsg = ""
            ' Fills ColnEntVar and ds from the request; every lookup below depends on this running
            ' first.
            objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strErrMsg, "")
            strScrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evScrId")
            strUID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strOPRTN = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strLogDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strlang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            Dim Brchval As Boolean
            ' These three screens get the branch of rules that permits an account ID on new
            ' entries.
            If strScrID = "LS11" Or strScrID = "LS14" Or strScrID = "LS15" Then

                Dim DSam As New DAL_SAMCommon
                Dim StrEntBrid As String
                StrEntBrid = ds.Tables("LON_tInstEnt").Rows(0)("OprBrId")
                ' Checks that the entry's branch is valid for the operating branch and menu.
                ' Failure adds V012 but does not stop the remaining checks, so several codes can
                ' build up in strErrMsg.
                Brchval = DSam.FnIsValidBrId(strUnqID, ds.Tables("LON_tInstEnt").Rows(0)("BrID"), StrEntBrid, strMnuID)
                If Brchval = False Then
                    strLclRet(0) = "0"
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strlang, "MSG"), "")
                End If
                ' An empty product name means the product ID was not found, which adds V009.
                If objBLValdn.Fn_SAM_sSelProductName(strUnqID, ds.Tables("LON_tInstEnt").Rows(0)("PrdID")) = "" Then
                    strLclRet(0) = "0"
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V009", "Validation", objTDll.FNReadResource("V009", strlang, "MSG"), "")
                End If
                If strOPRTN = "N" Or strOPRTN = "M" Then
                    If Not ds.Tables("LON_tInstEnt").Rows(0)("AcctID") = "" Then
                        ' A modify request needs TBLCONTROL.NewAccountID; if it is empty, V015 is
                        ' added and the entry fails.
                        If strOPRTN = "M" And ds.Tables("TBLCONTROL").Rows(0)("NewAccountID") = "" Then
                            strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strlang, "MSG"), "")
                            strLclRet(0) = "0"
                            strLclRet(1) = strErrMsg
                            strRet(0) = "0"
                        Else
                            StrtblNm = "LON_tInstEnt" : StrFldNm = "AcctID"
                            strBrID = ds.Tables("LON_tInstEnt").Rows(0)("BrID")
                            strPrdID = ds.Tables("LON_tInstEnt").Rows(0)("PrdID")
                            strAcctID = ds.Tables("LON_tInstEnt").Rows(0)("AcctID")
                            ' V015 is added here only when the branch or product check has already
                            ' failed. For example, an invalid branch with a valid product gives
                            ' V012 then V015, and status "0".
                            If strLclRet(0) = "0" Then
                                strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strlang, "MSG"), "")
                                strLclRet(1) = strErrMsg
                                strRet(0) = "0"
                            End If
                        End If
                    Else
                        StrtblNm = "LON_tInstEnt" : StrFldNm = "AcctID"
                        strBrID = ds.Tables("LON_tInstEnt").Rows(0)("BrID")
                        strPrdID = ds.Tables("LON_tInstEnt").Rows(0)("PrdID")
                        strAcctID = ds.Tables("LON_tInstEnt").Rows(0)("AcctID")
                        If strLclRet(0) = "0" Then
                            strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strlang, "MSG"), "")
                            strLclRet(1) = strErrMsg
                            strRet(0) = "0"
                        End If
                    End If
                End If

                ' strLclRet(0) is copied last, so it overrides any earlier write to strRet(0) in
                ' this method.
                strRet(0) = strLclRet(0)
                strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strErrMsg)
                Return strRet
            Else

                Dim DSam As New DAL_SAMCommon
                Dim StrEntBrid As String
                StrEntBrid = ds.Tables("LON_tInstEnt").Rows(0)("OprBrId")
                Brchval = DSam.FnIsValidBrId(strUnqID, ds.Tables("LON_tInstEnt").Rows(0)("BrID"), StrEntBrid, strMnuID)
                If Brchval = False Then
                    strLclRet(0) = "0"
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strlang, "MSG"), "")
                End If
                If objBLValdn.Fn_SAM_sSelProductName(strUnqID, ds.Tables("LON_tInstEnt").Rows(0)("PrdID")) = "" Then
                    strLclRet(0) = "0"
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V009", "Validation", objTDll.FNReadResource("V009", strlang, "MSG"), "")
                End If
                ' On these other screens an account ID only matters on non-new operations, and
                ' V015 again only follows an earlier failure.
                If strOPRTN <> "N" Then
                    If Not ds.Tables("LON_tInstEnt").Rows(0)("AcctID") = "" Then
                        StrtblNm = "LON_tInstEnt" : StrFldNm = "AcctID"
                        strBrID = ds.Tables("LON_tInstEnt").Rows(0)("BrID")
                        strPrdID = ds.Tables("LON_tInstEnt").Rows(0)("PrdID")
                        strAcctID = ds.Tables("LON_tInstEnt").Rows(0)("AcctID")

                        If strLclRet(0) = "0" Then
                            strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strlang, "MSG"), "")
                            strLclRet(1) = strErrMsg
                            strRet(0) = "0"
                        End If
                    End If
                ElseIf strOPRTN = "N" Then
                    If Not ds.Tables("LON_tInstEnt").Rows(0)("AcctID") = "" Then
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V150", "VALIDATION", objTDll.FNReadResource("V150", strlang, "MSG"), "")
                        strLclRet(1) = strErrMsg
                        strRet(0) = "0"
                        strLclRet(0) = "0"
                    End If

                End If

                strRet(0) = strLclRet(0)
                ' The rebuilt XML carries the accumulated messages back to the caller together
                ' with the possibly updated DataSet.
                strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strErrMsg)
                Return strRet
            End If
        Catch
            Throw
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Same branch and product checks as FnKeyFieldValdtion without the screen split; account rules
    ''' apply only to new ("N") operations.
    ''' </summary>
    Public Function FnKeyFieldValdtion1(ByVal strUnqID As String, ByVal strXml As String) As String()
        Try
            strLclRet(0) = "-1"
            strErrMsg = ""
            objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strErrMsg, "")
            strScrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evScrId")
            strUID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strOPRTN = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strLogDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strlang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            Dim Brchval As Boolean

            Dim DSam As New DAL_SAMCommon
            Dim StrEntBrid As String
            ' Read before the check so the entry's operating branch, not a session value, is
            ' compared with BrID.
            StrEntBrid = ds.Tables("LON_tInstEnt").Rows(0)("OprBrId")
            Brchval = DSam.FnIsValidBrId(strUnqID, ds.Tables("LON_tInstEnt").Rows(0)("BrID"), StrEntBrid, strMnuID)
            If Brchval = False Then
                strLclRet(0) = "0"
                strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strlang, "MSG"), "")
            End If
            If objBLValdn.Fn_SAM_sSelProductName(strUnqID, ds.Tables("LON_tInstEnt").Rows(0)("PrdID")) = "" Then
                strLclRet(0) = "0"
                strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V009", "Validation", objTDll.FNReadResource("V009", strlang, "MSG"), "")
            End If
            If strOPRTN = "N" Then
                ' For a new entry, an empty account ID passes (V015 follows only an earlier failure)
                ' and a filled one adds V150.
                If ds.Tables("LON_tInstEnt").Rows(0)("AcctID") = "" Then
                    If strOPRTN = "N" Then
                        If ds.Tables("LON_tInstEnt").Rows(0)("AcctID") = "" Then
                            StrtblNm = "LON_tInstEnt" : StrFldNm = "AcctID"
                            strBrID = ds.Tables("LON_tInstEnt").Rows(0)("BrID")
                            strPrdID = ds.Tables("LON_tInstEnt").Rows(0)("PrdID")
                            strAcctID = ds.Tables("LON_tInstEnt").Rows(0)("AcctID")
                            If strLclRet(0) = "0" Then
                                strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strlang, "MSG"), "")
                                strLclRet(1) = strErrMsg
                                strRet(0) = "0"
                            End If
                        Else
                            strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strlang, "MSG"), "")
                            strLclRet(1) = strErrMsg
                            strRet(0) = "0"
                            strLclRet(0) = "0"
                        End If
                    End If
                Else
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V150", "VALIDATION", objTDll.FNReadResource("V150", strlang, "MSG"), "")
                    strLclRet(1) = strErrMsg
                    strRet(0) = "0"
                    strLclRet(0) = "0"
                End If

            End If
            ' As in FnKeyFieldValdtion, element 0 comes from strLclRet(0), so the V150 and V015
            ' paths fail the call through strLclRet(0) being "0".
            strRet(0) = strLclRet(0)
            strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strErrMsg)
            Return strRet

        Catch
            Throw
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Parses the request and loads the context values, including the business date, then returns
    ''' pass ("-1") with the re-serialised XML. No record-level rule is applied here.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strUnqID As String, ByVal strXml As String) As String()
        Try
            strLclRet(0) = "-1"
            strErrMsg = ""
            objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strErrMsg, "")
            strScrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evScrId")
            strUID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strOPRTN = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strLogDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strBusDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            strlang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strRet(0) = "-1"
            ' The XML is rebuilt even without checks so the caller always gets element 1 in the
            ' same form.
            strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strErrMsg)
            Return strRet

        Catch
            Throw
        Finally
            ' Runs on success and on exception, so after any call dsGroupID refers to Nothing.
            dsGroupID = Nothing

        End Try
    End Function
    ''' <summary>
    ''' Hands branch, product and account from the entry to FnLngetSecValiddata and returns that
    ''' array. Element 0 is reduced to "-1" when the data layer reports "-1", and to "0" for any
    ''' other value.
    ''' </summary>
    Public Function FnRecValdtn1(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try

            Dim StrBrId As String
            Dim StrPrdID As String
            Dim StrAcctId As String
            ' strErrMsg is not reset here, so it still holds whatever the previous call on this
            ' instance left in it.
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, ds, strErrMsg, "")
            StrBrId = ds.Tables("LON_tInstEnt").Rows(0)("BrID")
            StrPrdID = ds.Tables("LON_tInstEnt").Rows(0)("PrdId")
            StrAcctId = ds.Tables("LON_tInstEnt").Rows(0)("AcctID")
            ' strRet is replaced by the array the data layer returns, so element 1 and beyond are
            ' whatever that call produced.
            strRet = objDAL.FnLngetSecValiddata(strunqid, StrBrId, StrPrdID, StrAcctId)
            If strRet(0) = "-1" Then
                strRet(0) = "-1"
            Else
                strRet(0) = "0"
            End If
            Return strRet
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
''' <summary>
''' Validates a limit-cancellation entry in table SAM_tERT by branch, product and account, then
''' combines the result with a field check from the data layer.
''' </summary>
Public Class BL_LON_CancelLmt

    Dim IntResult As Integer
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim acctid As String
    Dim prdid As String
    Dim Brid As String
    Dim retval As String
    ''' <summary>
    ''' "-1" while every validation passes; set to "0" by the first failure.
    ''' </summary>
    Dim strretval As String = "-1"
    Dim intretval As Integer
    Dim dsOM As DataSet
    Dim dshdr As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim objDAL As New DAL_LON_CancelLmt
    Dim objthedll As New StrManip
    Dim objXMLMsg As New clsXMLMessage
    Dim objWELNONOGEN As New clsWELNONOGEN
    Dim strerrmsg As String
    Dim strLang As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String

    ''' <summary>
    ''' Schema passed to FuncGetXMLString when the request is parsed.
    ''' </summary>
    Dim _ScrXmlSchema As String
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property

    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

    Private _ScrXmlCaption As String
    Dim str As String


    ''' <summary>
    ''' Element 0 is "-1" when all checks pass and FnchkFlds does not report 1, "1" when they pass
    ''' and it does, and "0" when any branch, product or account check fails. Element 1 holds the
    ''' validation messages, or FnchkFlds' message when its result wins.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            Dim VPrdIdchk As String
            Dim Ln As String
            strretval = "-1"
            ' Clears the message and element 1 left by a previous call, since both are instance
            ' fields.
            strerrmsg = "" : StrRet(1) = ""

            ' A fresh DataSet per call keeps tables from an earlier request out of this parse.
            dsOM = New DataSet()
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, ScrXmlSchema)
            Brid = dsOM.Tables("SAM_tERT").Rows(0)("BrID")
            prdid = dsOM.Tables("SAM_tERT").Rows(0)("PrdId")
            acctid = dsOM.Tables("SAM_tERT").Rows(0)("AcctID")
            Dim boolVal As Boolean
            ' The branch check is skipped for an empty BrID.
            If dsOM.Tables("SAM_tERT").Rows(0)("BrID") <> "" Then
                Dim DSam As New DAL_SAMCommon
                Dim mnuid As String
                mnuid = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
                Ln = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
                Dim OprBrid As String
                ' The operating branch comes from TBLCONTROL, not from SAM_tERT.
                OprBrid = dsOM.Tables("TBLCONTROL").Rows(0)("OprBrId")
                Dim StrtblNm1 As String = "SAM_tERT"
                Dim StrFldnm As String = "BrID"
                boolVal = DSam.FnIsValidBrId(strunqid, Brid, OprBrid, mnuid)
                If boolVal = False Then
                    ' The message is built from the screen caption for SAM_tERT.BrID inserted into
                    ' the V025 text in the user's language. The product and account messages below
                    ' read their V002 text with "en-US".
                    StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm1, StrFldnm)
                    strerrmsg1 = objthedll.FNReadResource("V025", Ln, "MSG")
                    Dim OPARAM As String
                    OPARAM = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", OPARAM, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If
                ' Clears the shared caption and text fields before the next check.
                StrtblNm1 = ""
                StrFldnm = "" : StrMsgParam = "" : strerrmsg1 = ""
            End If

            If dsOM.Tables("SAM_tERT").Rows(0)("PrdId") <> "" Then
                ' Any result other than "-1" counts as a failed product lookup and adds V002 with
                ' the PrdID caption.
                retval = objDAL.FnPrdIDchk(strunqid, prdid)
                If retval <> "-1" Then

                    StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tERT", "PrdID")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    Dim OPARAM As String
                    OPARAM = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", OPARAM, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                    VPrdIdchk = "1"
                End If
            End If
            ' The account check runs only when the product check did not fail. VPrdIdchk is "1"
            ' only after a failed product lookup, so an account is never checked against a product
            ' already rejected.
            If VPrdIdchk = "1" Then
            ElseIf dsOM.Tables("SAM_tERT").Rows(0)("AcctID") <> "" Then
                ' Checks the account against both branch and product; as with the product check,
                ' any result but "-1" fails.
                retval = objDAL.FnAcctIDchk(strunqid, Brid, prdid, acctid)
                If retval <> "-1" Then
                    StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tERT", "AcctID")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    Dim oparam As String
                    oparam = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", oparam, "")
                    StrLclRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    StrRet(1) = strerrmsg
                    strretval = "0"

                End If
            End If
            ' This replaces StrLclRet with the array FnchkFlds returns. When its first element is
            ' 1 and every validation passed, its message becomes StrRet(1); after a failed
            ' validation StrRet(1) keeps the validation messages.
            StrLclRet = objDAL.FnchkFlds(strunqid, Brid, acctid, prdid)
            ' StrLclRet(0) is a string compared with the number 1, so VB converts implicitly; a
            ' non-numeric value would make this comparison throw.
            If StrLclRet(0) = 1 And strretval = "-1" Then
                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                ' Assigning "-1" to the Integer field stores -1; the comparisons below with "-1"
                ' and "1" also rely on implicit conversion.
                intretval = "-1"
            End If
            ' For example, all checks passing with FnchkFlds returning "1" gives status "1"; a
            ' product failure gives "0" whatever FnchkFlds returned.
            If intretval = "-1" And strretval = "-1" Then
                StrRet(0) = "-1"
            ElseIf intretval = "1" And strretval = "-1" Then
                StrRet(0) = "1"
            Else
                StrRet(0) = "0"
            End If
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
