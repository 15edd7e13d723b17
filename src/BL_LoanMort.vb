' Validates the key fields of an entry request that arrives as an XML message, and returns a
' verdict together with the message rebuilt to carry any validation texts. clsXMLMessage parses
' the XML into an entity collection (ColnEntVar) and a DataSet (ds), and later serialises them
' back. clsWELNONOGEN reads named envelope values, StrManip supplies localised message text, and
' the data-layer objects check branch, product and account data. The parsed data, the accumulated
' messages and the result arrays are all class fields. Each call overwrites them, and the array a
' caller receives is the same object that the next call on this instance refills.
Imports System.text
Imports WELNONOFRW
Imports WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
Imports System.Globalization
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTUnAuthorized
Imports WELNONOFRW.FRW.TTErrHand

Public Class BL_LoanMort

    Private objUnAuth As New FRW.TTUnAuthorized.TTUnAuthorized
    Private objDAL As New DAL_Loans.DAL_LoanMort
    Private objBLValdn As New clsDALBusnValidation
    Private objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    ''' <summary>
    ''' Parses incoming XML and rebuilds it with the appended messages; every public method passes
    ''' through it.
    ''' </summary>
    Private objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Used here only for FNReadResource, which looks up message text by message code and language
    ''' (strlang).
    ''' </summary>
    Private objTDll As New FRW.TTDeveloper.StrManip
    Private strScrID, strOprBrID As String
    Private strScrMVal, strUID As String
    Private strMnuID, strLogDt, strBusDt As String
    ''' <summary>
    ''' Operation tag from evOprtnTag; the checks compare it with "N" and "M".
    ''' </summary>
    Private strOPRTN As String
    ''' <summary>
    ''' Accumulated message text. FuncAppendMessage returns it with one more coded message added, so
    ''' successive failed checks add to it rather than replace it.
    ''' </summary>
    Private strErrMsg As String
    Private SectorCode As String
    Private strlang As String
    ''' <summary>
    ''' StrtblNm and StrFldNm record the table and field (LON_tInstEnt.AcctID) whose value was last
    ''' examined.
    ''' </summary>
    Private StrtblNm As String
    Private StrFldNm As String
    Private StrMsgParam As String
    Private strerrmsg1 As String
    Private strret1 As String
    Private XMLSchema As String
    Private _ScrXmlCaption As String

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

    Dim strBrID, strPrdID, strAcctID As String
    Dim strAlterAcctID As String
    Dim strCusBrID, strCusID, strAppRegNo As String
    Dim StrDepDate As String
    ''' <summary>
    ''' An upper bound of 2 gives each array three slots, indices 0 to 2.
    ''' </summary>
    Dim strIntDiv(2), strIntDivVal(2) As String
    ''' <summary>
    ''' strLclRet(0) is the running verdict ("-1" pass, "0" fail) and strLclRet(1) the message text.
    ''' strRet is the array handed back: (0) the verdict, (1) the re-serialised XML.
    ''' </summary>
    Dim strLclRet(2), strGroupID(2), strRet(2) As String
    Dim dblMinIntSpread As Double
    Dim dblMaxIntSpread As Double
    Dim intResult As Integer
    Dim GDate As Date
    Dim GDDate As Date
    Dim ValDate As Date
    ''' <summary>
    ''' As New gives each name its own DataSet instance; ds is the one refilled from each message.
    ''' </summary>
    Dim ds, dsGroupID, dsDiv, DsDivVal As New DataSet
    Dim ColnEntVar() As Microsoft.VisualBasic.Collection
    Dim Cinfo As New CultureInfo("hi-IN", True)

    ''' <summary>
    ''' Checks the operating branch, the product and the account number of the first LON_tInstEnt
    ''' row. The verdict starts at "-1" and any failed check turns it to "0". Screens LS11, LS14 and
    ''' LS15 use the new/modify account rules. Every other screen uses the rule that a new entry
    ''' must not carry an account number.
    ''' </summary>
    Public Function FnKeyFieldValdtion(ByVal strUnqID As String, ByVal strXml As String) As String()
        Try
            ' Reset on each call because strLclRet is a field and still holds the previous call's
            ' verdict.
            strLclRet(0) = "-1"
            strErrMsg = ""
            ' The reads that follow rely on this call filling ColnEntVar with the envelope values
            ' and ds with the message tables.
            objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strErrMsg)
            strScrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evScrId")
            strUID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strOPRTN = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strLogDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strlang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            ' Only the account rules differ between the two branches; the branch and product
            ' checks are the same.
            If strScrID = "LS11" Or strScrID = "LS14" Or strScrID = "LS15" Then
                Dim objDALSAMCom As New DAL_SAMCommon
                ' Only row 0 is read. A missing table or an empty table throws, and the Catch
                ' passes that exception to the caller.
                Dim strOprBrID As String = ds.Tables("LON_tInstEnt").Rows(0)("OprBrId")
                Dim IsOprBrId As Boolean
                ' Asks the data layer whether the operating branch may act for the row's branch
                ' under this menu; false adds V012.
                IsOprBrId = objDALSAMCom.FnIsValidBrId(strUnqID, CStr(ds.Tables("LON_tInstEnt").Rows(0)("BrID")), strOprBrID, strMnuID)
                If IsOprBrId = False Then
                    ''OprID
                    strLclRet(0) = "0"
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strlang, "MSG"))
                End If

                ' An empty product name from the lookup means the product ID is not known, which
                ' adds V009.
                If objBLValdn.Fn_SAM_sSelProductName(strUnqID, CType(ds.Tables("LON_tInstEnt").Rows(0)("PrdID"), String)) = "" Then
                    ''Check product ID validity
                    strLclRet(0) = "0"
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V009", "Validation", objTDll.FNReadResource("V009", strlang, "MSG"))
                End If
                If strOPRTN = "N" Or strOPRTN = "M" Then
                    ' For N or M with an empty account number, the Else path below only records
                    ' the key values.
                    If ds.Tables("LON_tInstEnt").Rows(0)("AcctID") <> "" Then
                        ' A modify request with an account number must also name the new account
                        ' in TBLCONTROL.NewAccountID; if that is empty, V015 is added at once.
                        If strOPRTN = "M" And ds.Tables("TBLCONTROL").Rows(0)("NewAccountID") = "" Then

                            strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strlang, "MSG"))
                            strLclRet(0) = "0"
                            strLclRet(1) = strErrMsg
                            strRet(0) = "0"

                        Else
                            StrtblNm = "LON_tInstEnt"
                            StrFldNm = "AcctID"
                            ' The key values are copied into fields, and V015 is added only if an
                            ' earlier branch or product check has already failed.
                            strBrID = ds.Tables("LON_tInstEnt").Rows(0)("BrID")
                            strPrdID = ds.Tables("LON_tInstEnt").Rows(0)("PrdID")
                            strAcctID = ds.Tables("LON_tInstEnt").Rows(0)("AcctID")
                            If strLclRet(0) = "0" Then
                                strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strlang, "MSG"))
                                strLclRet(1) = strErrMsg
                                strRet(0) = "0"
                            End If
                        End If

                    Else
                        StrtblNm = "LON_tInstEnt"
                        StrFldNm = "AcctID"
                        strBrID = ds.Tables("LON_tInstEnt").Rows(0)("BrID")
                        strPrdID = ds.Tables("LON_tInstEnt").Rows(0)("PrdID")
                        strAcctID = ds.Tables("LON_tInstEnt").Rows(0)("AcctID")

                        If strLclRet(0) = "0" Then
                            strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strlang, "MSG"))
                            strLclRet(1) = strErrMsg
                            strRet(0) = "0"
                        End If
                    End If
                End If
                ' The assignments to strRet(0) inside the branches are overwritten here, so
                ' strLclRet(0) alone decides the verdict. Example: a valid branch and product with
                ' AcctID filled on a new request returns "-1" on screen LS11, but "0" with V150 on
                ' any other screen.
                strRet(0) = strLclRet(0)
                ' Re-serialises the entity collection and tables together with the accumulated
                ' messages into the XML returned in slot 1.
                strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strErrMsg)
                Return strRet
            Else
                Dim objDALSAMCom As New DAL_SAMCommon
                Dim strOprBrID As String = ds.Tables("LON_tInstEnt").Rows(0)("OprBrId")
                Dim IsOprBrId As Boolean
                IsOprBrId = objDALSAMCom.FnIsValidBrId(strUnqID, CStr(ds.Tables("LON_tInstEnt").Rows(0)("BrID")), strOprBrID, strMnuID)
                If IsOprBrId = False Then
                    ''OprID
                    strLclRet(0) = "0"
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strlang, "MSG"))
                End If

                If objBLValdn.Fn_SAM_sSelProductName(strUnqID, CType(ds.Tables("LON_tInstEnt").Rows(0)("PrdID"), String)) = "" Then
                    ''Check product ID validity
                    strLclRet(0) = "0"
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V009", "Validation", objTDll.FNReadResource("V009", strlang, "MSG"))
                End If
                ' Any operation other than N that carries an account number repeats the
                ' record-and-report step. With an empty account number, nothing beyond the branch
                ' and product checks applies.
                If strOPRTN <> "N" Then
                    If ds.Tables("LON_tInstEnt").Rows(0)("AcctID") <> "" Then
                        StrtblNm = "LON_tInstEnt"
                        StrFldNm = "AcctID"
                        strBrID = ds.Tables("LON_tInstEnt").Rows(0)("BrID")
                        strPrdID = ds.Tables("LON_tInstEnt").Rows(0)("PrdID")
                        strAcctID = ds.Tables("LON_tInstEnt").Rows(0)("AcctID")
                        If strLclRet(0) = "0" Then
                            strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strlang, "MSG"))
                            strLclRet(1) = strErrMsg
                            strRet(0) = "0"
                        End If
                    End If
                ElseIf strOPRTN = "N" Then
                    ' A new entry that already has an account number is rejected with V150.
                    If ds.Tables("LON_tInstEnt").Rows(0)("AcctID") <> "" Then
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V150", "VALIDATION", objTDll.FNReadResource("V150", strlang, "MSG"))
                        strLclRet(1) = strErrMsg
                        strRet(0) = "0"
                        strLclRet(0) = "0"
                    End If
                End If
                strRet(0) = strLclRet(0)
                strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strErrMsg)
                Return strRet
            End If
        Catch ex As Exception
            ' A bare Throw rethrows the same exception with its original stack trace.
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Applies the same branch and product checks on every screen, but tests the account number
    ''' only for new (N) operations. An empty account number passes and a filled one gives V150.
    ''' Other operations end after the two common checks.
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
            Dim objDALSAMCom As New DAL_SAMCommon
            Dim strOprBrID As String = ds.Tables("LON_tInstEnt").Rows(0)("OprBrId")
            Dim IsOprBrId As Boolean
            IsOprBrId = objDALSAMCom.FnIsValidBrId(strUnqID, CStr(ds.Tables("LON_tInstEnt").Rows(0)("BrID")), strOprBrID, strMnuID)
            If IsOprBrId = False Then
                ''OprID
                strLclRet(0) = "0"
                strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strlang, "MSG"))
            End If

            If objBLValdn.Fn_SAM_sSelProductName(strUnqID, CType(ds.Tables("LON_tInstEnt").Rows(0)("PrdID"), String)) = "" Then
                ''Check product ID validity
                strLclRet(0) = "0"
                strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V009", "Validation", objTDll.FNReadResource("V009", strlang, "MSG"))
            End If
            ''If operation is new product
            If strOPRTN = "N" Then
                If ds.Tables("LON_tInstEnt").Rows(0)("AcctID") = "" Then
                    If strOPRTN = "N" Then
                        ' A new entry without an account number passes; V015 follows only an
                        ' earlier failure.
                        If ds.Tables("LON_tInstEnt").Rows(0)("AcctID") = "" Then
                            StrtblNm = "LON_tInstEnt"
                            StrFldNm = "AcctID"
                            strBrID = ds.Tables("LON_tInstEnt").Rows(0)("BrID")
                            strPrdID = ds.Tables("LON_tInstEnt").Rows(0)("PrdID")
                            strAcctID = ds.Tables("LON_tInstEnt").Rows(0)("AcctID")
                            If strLclRet(0) = "0" Then
                                strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strlang, "MSG"))
                                strLclRet(1) = strErrMsg
                                strRet(0) = "0"
                            End If
                        Else
                            strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strlang, "MSG"))
                            strLclRet(1) = strErrMsg
                            strRet(0) = "0"
                            strLclRet(0) = "0"
                        End If
                    End If
                Else
                    ' Reached when a new entry already carries an account number.
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V150", "VALIDATION", objTDll.FNReadResource("V150", strlang, "MSG"))
                    strLclRet(1) = strErrMsg
                    strRet(0) = "0"
                    strLclRet(0) = "0"
                End If
            End If
            ' As in FnKeyFieldValdtion, strLclRet(0) alone decides the returned verdict.
            strRet(0) = strLclRet(0)
            strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strErrMsg)
            Return strRet

        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Reads the envelope values, including the business date from evBusnsDt, but tests no rule.
    ''' The result is always "-1" with the message rebuilt from what was parsed.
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
            strBusDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            strlang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strRet(0) = "-1"
            strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strErrMsg)
            Return strRet
        Catch ex As Exception
            Throw
        Finally
            ' Runs whether the body returns or throws.
            dsGroupID = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the branch, product and account of the first LON_tInstEnt row to the data layer's
    ''' FnLngetSecValiddata. It returns that result with slot 0 normalised to "-1" or "0".
    ''' </summary>
    Public Function FnRecValdtn1(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            Dim strAcctNID As String
            Dim strbrid As String
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, ds, strErrMsg)
            strbrid = ds.Tables("LON_tInstEnt").Rows(0)("BrID")
            Dim Prdid As String = ds.Tables("LON_tInstEnt").Rows(0)("PrdId")
            strAcctNID = ds.Tables("LON_tInstEnt").Rows(0)("AcctID")

            ' After this assignment strRet refers to the array the data layer returned, so any
            ' slots past 0 carry whatever that call put there.
            strRet = objDAL.FnLngetSecValiddata(strunqid, strbrid, Prdid, strAcctNID)
            ' Only an exact "-1" counts as a pass. Example: a returned "1" or an empty string
            ' comes back as "0".
            If strRet(0) = "-1" Then
                strRet(0) = "-1"
            Else
                strRet(0) = "0"
            End If
            Return strRet

        Catch ex As Exception
            ' The error is passed on to the caller.
            Throw
        End Try

    End Function

End Class
