' Validates a loan account-entry request that arrives as XML and returns that XML with any
' validation messages attached. Each public method first parses the XML into the ds DataSet and
' the ColnEntVar collection. It then reads the screen, user, operation, menu, date and language
' values from ColnEntVar. Next it checks branch, product, account IDs, dates, amounts and interest
' against the first row of LON_tInstEnt, using lookups through DAL_AcctCreation and related
' helpers. Each failed check appends a localized message to strErrMsg and sets strLclRet(0) to
' "0". The result is a two-element array: element 0 is "-1" when nothing failed and "0" otherwise,
' and element 1 is the XML rebuilt by FuncSetXMLString; all working values sit in instance fields
' that every call overwrites, so concurrent calls on one instance would overwrite each other's
' values.
Option Strict Off
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTXMLMessage
Imports System.Globalization
Imports WELNONO.WELNONOGEN
Imports WELNONO.DAL_Loans


Public Class BL_AcctCreation

    ''' <summary>
    ''' objUnAuth is used only by FnRecValdtn, where FnFetchFrmUnAuth is called with the pipe-joined
    ''' branch, product and account key built from the request.
    ''' </summary>
    Dim objUnAuth As New TTUnAuthorized.TTUnAuthorized
    ''' <summary>
    ''' objDAL supplies the database lookups used here: account IDs, approval status, group,
    ''' designation, employee, sector, customer, registration number and interest deviation. Callers
    ''' treat element 0 = "0" of the returned array as a failed check and parse element 1 as XML
    ''' wherever rows are needed.
    ''' </summary>
    Dim objDAL As New DAL_AcctCreation
    ''' <summary>
    ''' objBLValdn is used only for the product-name lookup; an empty returned name adds message
    ''' V009.
    ''' </summary>
    Dim objBLValdn As New clsDALBusnValidation

    ''' <summary>
    ''' objBSyGen pulls named entries such as evScrId and evOprtnTag out of ColnEntVar after each
    ''' parse.
    ''' </summary>
    Dim objBSyGen As New clsWELNONOGEN
    ''' <summary>
    ''' objXMLMsg converts between the request XML and ds/ColnEntVar and appends each message to
    ''' strErrMsg; its shared FnReadCaption and FnAssgnMsgParam are called through the class name
    ''' instead.
    ''' </summary>
    Dim objXMLMsg As New TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' objTDll reads message text by code and language and turns XML strings returned by the DAL
    ''' into DataSets.
    ''' </summary>
    Dim objTDll As New TTDeveloper.StrManip

    'Declaration of variables.
    Dim strScrID, strOprBrID, strScrMVal, strUID, strMnuID, strLogDt, strBusDt As String
    ''' <summary>
    ''' strErrMsg collects every message of one call; each method resets it to empty before parsing,
    ''' so messages from an earlier call are not returned again.
    ''' </summary>
    Dim strOPRTN, strErrMsg, SectorCode, strlang As String
    ''' <summary>
    ''' StrtblNm and StrFldNm name the table and field whose caption FnReadCaption returns.
    ''' StrMsgParam is a pipe-separated parameter list, such as a SanctionDt caption joined by "|"
    ''' to an ExpiryDt caption, which FnAssgnMsgParam places into the message text.
    ''' </summary>
    Dim StrtblNm, StrFldNm, StrMsgParam, strerrmsg1, strret1, XMLSchema, _ScrXmlCaption As String
    Dim strBrID, strPrdID, strAcctID, strAlterAcctID, strCusBrID, strCusID, strAppRegNo, StrDepDate As String
    ''' <summary>
    ''' Each array is declared with indices 0 to 2. strLclRet(0) holds the running status of a call.
    ''' strRet, strGroupID, strIntDiv and strIntDivVal are replaced by arrays returned from the DAL,
    ''' so their length then depends on what the DAL returns.
    ''' </summary>
    Dim strIntDiv(2), strIntDivVal(2), strLclRet(2), strGroupID(2), strRet(2) As String
    ''' <summary>
    ''' Interest-spread limits for the product; they are read in FnRecValdtn only when the product
    ''' has interest deviation switched on.
    ''' </summary>
    Dim dblMinIntSpread, dblMaxIntSpread As Double
    Dim intResult As Integer
    ''' <summary>
    ''' GDate and GDDate serve as the two sides of every date comparison, so their meaning changes
    ''' from check to check. ValDate is the business date less six months and appears only in
    ''' message V005.
    ''' </summary>
    Dim GDate, GDDate, ValDate As Date
    Dim ds, dsGroupID, dsDiv, dsDivVal As New DataSet
    Dim ColnEntVar() As Collection
    ''' <summary>
    ''' Request dates and the business date are parsed with the hi-IN culture rather than the thread
    ''' culture, so parsing does not depend on the server's regional settings.
    ''' </summary>
    Dim Cinfo As New CultureInfo("hi-IN", True)
    ''' <summary>
    ''' FnRecValdtn passes this value to FnReadCaption for every field caption it places in a
    ''' message, so captions resolve from whatever was assigned here before that call.
    ''' </summary>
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
            Return XMLSchema
        End Get
        Set(ByVal value As String)
            XMLSchema = value
        End Set
    End Property

    ''' <summary>
    ''' Checks the key fields: branch with operating branch, product and account ID. Screens LS11,
    ''' LS14 and LS15 take the first branch, where operations N and M check the account ID against
    ''' existing accounts. Every other screen takes the second branch, where any operation except N
    ''' with a filled account ID is looked up, and N with a filled account ID is refused. Returns
    ''' {status, XML}.
    ''' </summary>
    Public Function FnKeyFieldValdtion(ByVal strUnqID As String, ByVal strXml As String) As String()
        Try
            ' Status starts at "-1" and can only move to "0", so all failures are reported
            ' together and the order of the checks does not change the outcome.
            strLclRet(0) = "-1"
            strErrMsg = ""
            'Conver the XML string to a dataset.
            objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strErrMsg)

            strScrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evScrId")
            strUID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strOPRTN = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strLogDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strlang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            ' Only these three screen IDs take this branch. Both branches share the branch and
            ' product checks but differ in how the account ID is treated.
            If strScrID = "LS11" Or strScrID = "LS14" Or strScrID = "LS15" Then


                'Check for validation of operating branchid and Branch ID
                Dim objDALSAM As New DAL_SAMCommon
                Dim strLclOprBrID As String = ds.Tables("LON_tInstEnt").Rows(0).Item("OprBrId")
                ' FnIsValidBrId checks BrID together with the operating branch and the menu ID; a
                ' False result adds V012, and validation continues.
                Dim blnvalid As Boolean = objDALSAM.FnIsValidBrId(strUnqID, ds.Tables("LON_tInstEnt").Rows(0).Item("BrID"), strLclOprBrID, strMnuID)
                If blnvalid = False Then
                    strLclRet(0) = "0"
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strlang, "MSG"))
                End If


                'Check for product validation.
                If (objBLValdn.Fn_SAM_sSelProductName(strUnqID, ds.Tables("LON_tInstEnt").Rows(0).Item("PrdID"))) = "" Then
                    strLclRet(0) = "0"
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V009", "Validation", objTDll.FNReadResource("V009", strlang, "MSG"))
                End If


                ' On these screens, operations other than N and M skip the account-ID check.
                If strOPRTN = "N" Or strOPRTN = "M" Then
                    ' A filled account ID goes to FnCheckAcctIDRen unless the operation is M with
                    ' a blank NewAccountID. An empty account ID falls to the Else below and is
                    ' checked with FnCheckAcctID as given, blank value included.
                    If ds.Tables("LON_tInstEnt").Rows(0).Item("AcctID") <> "" Then
                        ' For M, NewAccountID in TBLCONTROL must be filled before any lookup. For
                        ' example, operation M with AcctID "A" and NewAccountID "" gives V015 and
                        ' status "0" with no database call.
                        If strOPRTN = "M" And ds.Tables("TBLCONTROL").Rows(0).Item("NewAccountID") = "" Then
                            strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strlang, "MSG"))
                            strLclRet(0) = "0"
                            strLclRet(1) = strErrMsg
                            strRet(0) = "0"
                        Else
                            'New Account shd be existing loan acc
                            StrtblNm = ("LON_tInstEnt")
                            StrFldNm = ("AcctID")

                            strBrID = ds.Tables("LON_tInstEnt").Rows(0).Item("BrID")
                            strPrdID = ds.Tables("LON_tInstEnt").Rows(0).Item("PrdID")
                            strAcctID = ds.Tables("LON_tInstEnt").Rows(0).Item("AcctID")
                            ' strRet now refers to the array FnCheckAcctIDRen returned. Element 0
                            ' = "0" adds V015, and the final assignments overwrite elements 0 and
                            ' 1 of this same array before it is returned.
                            strRet = objDAL.FnCheckAcctIDRen(strUnqID, strBrID, strPrdID, strAcctID)

                            If strRet(0) = "0" Then

                                strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strlang, "MSG"))
                                strLclRet(1) = strErrMsg
                                strLclRet(0) = "0"

                            End If
                        End If
                    Else
                        'New Account shd be existing loan acc
                        StrtblNm = ("LON_tInstEnt")
                        StrFldNm = ("AcctID")

                        strBrID = ds.Tables("LON_tInstEnt").Rows(0).Item("BrID")
                        strPrdID = ds.Tables("LON_tInstEnt").Rows(0).Item("PrdID")
                        strAcctID = ds.Tables("LON_tInstEnt").Rows(0).Item("AcctID")
                        ' Reached for N or M with a blank account ID; FnCheckAcctID receives the
                        ' blank value, and its element 0 decides V015 the same way as above.
                        strRet = objDAL.FnCheckAcctID(strUnqID, strBrID, strPrdID, strAcctID)

                        If strRet(0) = "0" Then

                            strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strlang, "MSG"))
                            strLclRet(1) = strErrMsg
                            strLclRet(0) = "0"

                        End If
                    End If
                End If
                ' Only strLclRet(0) sets the returned status: "-1" when nothing failed, "0"
                ' otherwise.
                strRet(0) = strLclRet(0)
                ' FuncSetXMLString folds strErrMsg back into the request data, so the caller
                ' receives the data and all messages in one XML string.
                strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strErrMsg)
                Return strRet

            Else

                'Check for validation of operating branchid and Branch ID
                Dim objDALSAM As New DAL_SAMCommon
                ' Same branch and product checks as the first branch, applied to every screen ID
                ' other than LS11, LS14 and LS15.
                Dim strLclOprBrID As String = ds.Tables("LON_tInstEnt").Rows(0).Item("OprBrId")
                Dim blnvalid As Boolean = objDALSAM.FnIsValidBrId(strUnqID, ds.Tables("LON_tInstEnt").Rows(0).Item("BrID"), strLclOprBrID, strMnuID)
                If blnvalid = False Then
                    strLclRet(0) = "0"
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strlang, "MSG"))
                End If

                'Check for product validation.
                If (objBLValdn.Fn_SAM_sSelProductName(strUnqID, ds.Tables("LON_tInstEnt").Rows(0).Item("PrdID"))) = "" Then
                    strLclRet(0) = "0"
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V009", "Validation", objTDll.FNReadResource("V009", strlang, "MSG"))
                End If

                ' Here the rule turns on N versus every other operation. A non-N operation with a
                ' filled account ID is checked by FnCheckAcctID, and a blank ID passes without a
                ' lookup; for example, operation M with a blank AcctID adds no account message.
                If strOPRTN <> "N" Then
                    If ds.Tables("LON_tInstEnt").Rows(0).Item("AcctID") <> "" Then
                        StrtblNm = ("LON_tInstEnt")
                        StrFldNm = ("AcctID")

                        strBrID = ds.Tables("LON_tInstEnt").Rows(0).Item("BrID")
                        strPrdID = ds.Tables("LON_tInstEnt").Rows(0).Item("PrdID")
                        strAcctID = ds.Tables("LON_tInstEnt").Rows(0).Item("AcctID")
                        strRet = objDAL.FnCheckAcctID(strUnqID, strBrID, strPrdID, strAcctID)

                        If strRet(0) = "0" Then

                            strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strlang, "MSG"))
                            strLclRet(1) = strErrMsg
                            strLclRet(0) = "0"

                        End If
                    End If

                ElseIf strOPRTN = "N" Then
                    ' Operation N must leave the account ID blank: N with AcctID "A" yields V150
                    ' and status "0", while N with a blank AcctID adds nothing.
                    If ds.Tables("LON_tInstEnt").Rows(0).Item("AcctID") <> "" Then
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V150", "VALIDATION", objTDll.FNReadResource("V150", strlang, "MSG"))
                        strLclRet(1) = strErrMsg
                        strRet(0) = "0"
                        strLclRet(0) = "0"
                    End If

                End If
                ' The status and rebuilt XML are written into strRet, which at this point is
                ' either the field's own array or the array FnCheckAcctID returned.
                strRet(0) = strLclRet(0)
                strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strErrMsg)
                Return strRet

            End If

        Catch Ex As Exception
            ' Exceptions, such as a missing LON_tInstEnt table or row, reach the caller unchanged
            ' with their original stack trace.
            Throw
        Finally
        End Try

    End Function
    ''' <summary>
    ''' A variant of FnKeyFieldValdtion that reads the screen ID but does not branch on it. It
    ''' always runs the branch and product checks, then applies the account-ID rule only for
    ''' operation N. Returns the same {status, XML} pair.
    ''' </summary>
    Public Function FnKeyFieldValdtion1(ByVal strUnqID As String, ByVal strXml As String) As String()
        Try
            ' Same reset and parsing sequence as FnKeyFieldValdtion, so the status and message
            ' list start fresh for this call.
            strLclRet(0) = "-1"
            strErrMsg = ""
            'Conver the XML string to a dataset.
            objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strErrMsg)

            strScrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evScrId")
            strUID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strOPRTN = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strLogDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strlang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            'Check for validation of operating branchid and Branch ID
            Dim objDALSAM As New DAL_SAMCommon
            Dim strLclOprBrID As String = ds.Tables("LON_tInstEnt").Rows(0).Item("OprBrId")
            Dim blnvalid As Boolean = objDALSAM.FnIsValidBrId(strUnqID, ds.Tables("LON_tInstEnt").Rows(0).Item("BrID"), strLclOprBrID, strMnuID)
            If blnvalid = False Then
                strLclRet(0) = "0"
                strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strlang, "MSG"))
            End If


            'Check for product validation.
            If (objBLValdn.Fn_SAM_sSelProductName(strUnqID, ds.Tables("LON_tInstEnt").Rows(0).Item("PrdID"))) = "" Then
                strLclRet(0) = "0"
                strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V009", "Validation", objTDll.FNReadResource("V009", strlang, "MSG"))
            End If


            ' Only operation N gets an account-ID rule here, the one FnKeyFieldValdtion applies
            ' on other screens: a blank account ID passes, one given gets V150. Other
            ' operations get just the branch and product checks.
            If strOPRTN = "N" Then
                If ds.Tables("LON_tInstEnt").Rows(0).Item("AcctID") = "" Then
                    If strOPRTN <> "N" Then
                        If ds.Tables("LON_tInstEnt").Rows(0).Item("AcctID") <> "" Then
                            'New Account shd be existing loan acc
                            StrtblNm = ("LON_tInstEnt")
                            StrFldNm = ("AcctID")

                            strBrID = ds.Tables("LON_tInstEnt").Rows(0).Item("BrID")
                            strPrdID = ds.Tables("LON_tInstEnt").Rows(0).Item("PrdID")
                            strAcctID = ds.Tables("LON_tInstEnt").Rows(0).Item("AcctID")
                            strLclRet = objDAL.FnCheckAcctID(strUnqID, strBrID, strPrdID, strAcctID)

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
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V150", "VALIDATION", objTDll.FNReadResource("V150", strlang, "MSG"))
                    strLclRet(1) = strErrMsg
                    strRet(0) = "0"
                    strLclRet(0) = "0"

                End If
            End If
            ' strLclRet(0) decides the returned status here too; the strRet(0) assignments above
            ' are replaced by this line.
            strRet(0) = strLclRet(0)
            strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strErrMsg)
            Return strRet
        Catch Ex As Exception
            Throw
        Finally
        End Try


    End Function
    ''' <summary>
    ''' Validates a whole account record and returns {"-1" or "0", XML with messages}. It covers the
    ''' sanction date against the business date, the ordering of the opening, expiry, value,
    ''' repayment and deposit dates, amount ceilings, the address flag, several reference lookups
    ''' and interest deviation. Which checks run depends on the operation tag and on the group code
    ''' fetched for the screen ID. Every applicable check runs, and the failures accumulate.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strUnqID As String, ByVal strXml As String) As String()

        Try
            strLclRet(0) = "-1"
            strErrMsg = ""
            'Conver the XML string to a dataset.
            objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strErrMsg)

            strScrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evScrId")
            strUID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strOPRTN = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strLogDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evDateTime")
            ' evBusnsDt, the business date, is the reference for the sanction-age check and the
            ' opening-date check; only this method reads it.
            strBusDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            strlang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")


            'Check for whether a record which has got the inststatus as Pending authorization is already existing for this.
            Dim strApprvRet(2) As String
            ' FnChkApproveStatus is keyed by BrID, PrdID and AcctID. When it returns "-1", element
            ' 1 is XML whose first row carries IsApproved, and the sanction-age and LOD
            ' sanction-versus-deposit checks run only when that value is "N".
            strApprvRet = objDAL.FnChkApproveStatus(strUnqID, ds.Tables("LON_tInstEnt").Rows(0).Item("BrID"), ds.Tables("LON_tInstEnt").Rows(0).Item("PrdID"), ds.Tables("LON_tInstEnt").Rows(0).Item("AcctID"))


            ' The group code is fetched for the screen ID, not the product, and is compared below
            ' against DL, CCR, LOD and JL; a code matching none of these skips every
            ' group-specific check.
            strGroupID = objDAL.FnFetchGroupID(strUnqID, strScrID)

            ' dsGroupID is rebuilt from element 1 of the group lookup; the code is read from the
            ' first column of its first row, so an empty result throws at the first comparison.
            dsGroupID = objTDll.FnXMLToDS(strGroupID(1))


            strOprBrID = ds.Tables("LON_tInstEnt").Rows(0).Item("OprBrID")
            ' strScrMVal joins the key fields with pipes: branch B, product P and account A become
            ' "B|P|A". FnFetchFrmUnAuth looks up this key together with the menu ID and operating
            ' branch.
            strScrMVal = ds.Tables("LON_tInstEnt").Rows(0).Item("BrID") + "|"
            strScrMVal += ds.Tables("LON_tInstEnt").Rows(0).Item("PrdID") + "|"
            strScrMVal += ds.Tables("LON_tInstEnt").Rows(0).Item("AcctID")

            ' strBrID is kept for the employee-name lookup further down; later blocks reassign it
            ' from the same BrID field.
            strBrID = ds.Tables("LON_tInstEnt").Rows(0).Item("BrID")

            Dim strDtlRet(2) As String
            strDtlRet = objUnAuth.FnFetchFrmUnAuth(strUnqID, strMnuID, strScrMVal, strOprBrID)

            ' The sanction-age check runs only when FnFetchFrmUnAuth returns "-1" or "6", and only
            ' for operations NC, GC and MC; any other return code or operation skips it without a
            ' message.
            If strDtlRet(0) = "-1" Or strDtlRet(0) = "6" Then
                If strOPRTN = "NC" Or strOPRTN = "GC" Or strOPRTN = "MC" Then
                    ' For these operations a blank SanctionDt fails with V014. Otherwise the dates
                    ' are compared only when strApprvRet(0) is "-1" and IsApproved is "N".
                    If ds.Tables("LON_tInstEnt").Rows(0).Item("SanctionDt") <> "" Then
                        If strApprvRet(0) = "-1" Then
                            Dim DsRet As DataSet
                            DsRet = objTDll.FnXMLToDS(strApprvRet(1))

                            If (DsRet.Tables(0).Rows(0).Item("IsApproved") = "N") Then
                                ' SanctionDt and strBusDt are parsed only after the blank test
                                ' above; a value that hi-IN cannot parse raises an exception,
                                ' which the Catch rethrows.
                                GDate = Convert.ToDateTime(ds.Tables("LON_tInstEnt").Rows(0).Item("SanctionDt"), Cinfo)
                                GDDate = Convert.ToDateTime(strBusDt, Cinfo)
                                ValDate = DateAdd("m", -6, GDDate)
                                ' DateDiff in months counts calendar-month boundaries crossed, not
                                ' elapsed time. A sanction date late in month 1 against a business
                                ' date early in month 8 gives 7 and fails with V005; the first of
                                ' month 1 against the last day of month 7 gives 6 and passes.
                                If DateDiff("m", GDate, GDDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) > 6 Then


                                    strLclRet(0) = "0"
                                    StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "SanctionDt")
                                    StrMsgParam = StrMsgParam & "|" & ValDate
                                    strret1 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V005", strlang, "MSG"))
                                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V005", "Validation", strret1)

                                ElseIf (DateDiff("d", GDate, GDDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) < 0) Then
                                    strLclRet(0) = "0"
                                    StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "SanctionDt")
                                    StrMsgParam = StrMsgParam & "|" & GDDate
                                    strret1 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V007", strlang, "MSG"))
                                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V007", "Validation", strret1)
                                End If
                            End If
                        End If
                    Else
                        strLclRet(0) = "0"
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V014", "Validation", objTDll.FNReadResource("V014", strlang, "MSG"))
                    End If
                End If
            End If
            If (dsGroupID.Tables(0).Rows(0).Item(0) = "DL") Then
                ' For group DL, a filled EmpDgnCd is checked twice: FnchkDesignation checks the
                ' code, then FnchkEmpName checks SanctionBy against that code and strBrID. Either
                ' failure adds V002 with the failing field's caption, and a blank EmpDgnCd skips
                ' both.
                If ds.Tables("LON_tInstEnt").Rows(0).Item("EmpDgnCd") <> "" Then
                    strRet = objDAL.FnchkDesignation(strUnqID, ds.Tables("LON_tInstEnt").Rows(0).Item("EmpDgnCd"))
                    If strRet(0) = "0" Then
                        strLclRet(0) = "0"
                        StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "EmpDgnCd")
                        strret1 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V002", strlang, "MSG"))
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V002", "Validation", strret1)
                    End If

                    strRet = objDAL.FnchkEmpName(strUnqID, strBrID, ds.Tables("LON_tInstEnt").Rows(0).Item("EmpDgnCd"), ds.Tables("LON_tInstEnt").Rows(0).Item("SanctionBy"))
                    If strRet(0) = "0" Then
                        strLclRet(0) = "0"
                        StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "SanctionBy")
                        strret1 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V002", strlang, "MSG"))
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V002", "Validation", strret1)
                    End If
                End If
            End If

            If ds.Tables("LON_tInstEnt").Rows(0).Item("ExpiryDt") <> "" Then
                ' For DL, CCR and LOD, a filled ExpiryDt needs a SanctionDt: a blank SanctionDt
                ' gives V014, and an expiry earlier than the sanction gives V006. Other groups
                ' skip this block.
                If (dsGroupID.Tables(0).Rows(0).Item(0) = "DL") Or (dsGroupID.Tables(0).Rows(0).Item(0) = "CCR") Or (dsGroupID.Tables(0).Rows(0).Item(0) = "LOD") Then
                    If ds.Tables("LON_tInstEnt").Rows(0).Item("SanctionDt") <> "" Then

                        'Check the account expiry and account sanction date
                        GDate = Convert.ToDateTime(ds.Tables("LON_tInstEnt").Rows(0).Item("ExpiryDt"), Cinfo)
                        GDDate = Convert.ToDateTime(ds.Tables("LON_tInstEnt").Rows(0).Item("SanctionDt"), Cinfo)
                        ' The day count from sanction to expiry is negative only when the expiry
                        ' comes first. For example, sanction on day 10 and expiry on day 5 of the
                        ' same month gives -5 and fails; equal dates give 0 and pass.
                        If DateDiff("d", GDDate, GDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) < 0 Then
                            strLclRet(0) = "0"
                            StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "SanctionDt")
                            StrMsgParam = StrMsgParam & "|" & clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "ExpiryDt")
                            strret1 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V006", strlang, "MSG"))
                            strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V006", "Validation", strret1)
                        End If

                    Else
                        strLclRet(0) = "0"
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V014", "Validation", objTDll.FNReadResource("V014", strlang, "MSG"))
                    End If
                End If
            End If

            ' This block runs only when OpeningDt is filled. The expiry comparison inside also
            ' needs ExpiryDt, but the business-date, sanction and repayment comparisons parse
            ' their other dates without a blank test.
            If ds.Tables("LON_tInstEnt").Rows(0).Item("OpeningDt") <> "" Then
                If ds.Tables("LON_tInstEnt").Rows(0).Item("ExpiryDt") <> "" Then
                    GDate = Convert.ToDateTime(ds.Tables("LON_tInstEnt").Rows(0).Item("ExpiryDt"), Cinfo)
                    GDDate = Convert.ToDateTime(ds.Tables("LON_tInstEnt").Rows(0).Item("OpeningDt"), Cinfo)

                    If DateDiff("d", GDDate, GDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) < 0 Then
                        strLclRet(0) = "0"
                        StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "OpeningDt")
                        StrMsgParam = StrMsgParam & "|" & clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "ExpiryDt")
                        strret1 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V006", strlang, "MSG"))
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V006", "Validation", strret1)
                    End If
                End If

                'Check the account opening date and the current date
                GDate = Convert.ToDateTime(ds.Tables("LON_tInstEnt").Rows(0).Item("OpeningDt"), Cinfo)
                GDDate = Convert.ToDateTime(strBusDt, Cinfo)
                ' An opening date later than the business date fails with V007; the literal
                ' "Current Date", not a caption, is the second message parameter.
                If DateDiff("d", GDate, GDDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) < 0 Then
                    strLclRet(0) = "0"
                    StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "OpeningDt")
                    StrMsgParam = StrMsgParam & "|" & "Current Date"
                    strret1 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V007", strlang, "MSG"))
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V007", "Validation", strret1)
                End If

                If (dsGroupID.Tables(0).Rows(0).Item(0) = "DL") Or (dsGroupID.Tables(0).Rows(0).Item(0) = "CCR") Then
                    'Check the account opening date and the account sanction date
                    GDate = Convert.ToDateTime(ds.Tables("LON_tInstEnt").Rows(0).Item("OpeningDt"), Cinfo)
                    GDDate = Convert.ToDateTime(ds.Tables("LON_tInstEnt").Rows(0).Item("SanctionDt"), Cinfo)
                    ' For DL and CCR the opening date may not precede the sanction date; equal
                    ' dates pass.
                    If DateDiff("d", GDDate, GDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) < 0 Then
                        strLclRet(0) = "0"
                        StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "SanctionDt")
                        StrMsgParam = StrMsgParam & "|" & clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "OpeningDt")
                        strret1 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V007", strlang, "MSG"))
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V007", "Validation", strret1)
                    End If
                End If


                If dsGroupID.Tables(0).Rows(0).Item(0) = "DL" Then
                    If ds.Tables("LON_tInstEnt").Rows(0).Item("RepayStDt") <> "" Then
                        'Check the Repayment start date and opening date
                        GDate = Convert.ToDateTime(ds.Tables("LON_tInstEnt").Rows(0).Item("OpeningDt"), Cinfo)
                        GDDate = Convert.ToDateTime(ds.Tables("LON_tInstEnt").Rows(0).Item("RepayStDt"), Cinfo)
                        ' The sign is reversed from the other checks: the day count from repayment
                        ' start to opening is positive when the account opens after repayment
                        ' starts, and that fails with V005. For example, opening on day 12 with
                        ' repayment starting on day 10 gives 2.
                        If DateDiff("d", GDDate, GDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) > 0 Then
                            strLclRet(0) = "0"
                            StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "RepayStDt")
                            StrMsgParam = StrMsgParam & "|" & clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "OpeningDt")
                            strret1 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V005", strlang, "MSG"))
                            strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V005", "Validation", strret1)
                        End If
                    End If
                End If
            End If

            If dsGroupID.Tables(0).Rows(0).Item(0) = "LOD" Then
                ' For LOD, the deposit date comes from the first row of the grid XML in
                ' TBLCONTROL's LODGrid_GrdXml, so that grid needs at least one row with a DepDt
                ' column.
                StrDepDate = objTDll.FnXMLToDS(ds.Tables("TBLCONTROL").Rows(0).Item("LODGrid_GrdXml")).Tables(0).Rows(0).Item("DepDt")
                If ds.Tables("LON_tInstEnt").Rows(0).Item("OpeningDt") <> "" Then
                    'Check the Account Opening date and the deposit date
                    GDate = Convert.ToDateTime(ds.Tables("LON_tInstEnt").Rows(0).Item("OpeningDt"), Cinfo)
                    GDDate = Convert.ToDateTime(StrDepDate, Cinfo)
                    ' An opening date earlier than the deposit date fails with V005, with the
                    ' literal "Deposit Date" as the second parameter.
                    If DateDiff("d", GDDate, GDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) < 0 Then
                        strLclRet(0) = "0"
                        StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "OpeningDt")
                        StrMsgParam = StrMsgParam & "|" & "Deposit Date"
                        strret1 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V005", strlang, "MSG"))
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V005", "Validation", strret1)
                    End If
                End If


                ' The sanction-versus-deposit check runs behind the same gate as the sanction-age
                ' check: approval lookup "-1" and IsApproved "N". It fails with V005 when the
                ' sanction precedes the deposit.
                If strApprvRet(0) = "-1" Then
                    Dim DsRet As DataSet
                    DsRet = objTDll.FnXMLToDS(strApprvRet(1))

                    If (DsRet.Tables(0).Rows(0).Item("IsApproved") = "N") Then
                        'Check the account sanction date and deposit date.
                        GDate = Convert.ToDateTime(ds.Tables("LON_tInstEnt").Rows(0).Item("SanctionDt"), Cinfo)
                        GDDate = Convert.ToDateTime(StrDepDate, Cinfo)
                        If DateDiff("d", GDDate, GDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) < 0 Then
                            strLclRet(0) = "0"
                            StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "SanctionDt")
                            StrMsgParam = StrMsgParam & "|" & "Date of Deposit"
                            strret1 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V005", strlang, "MSG"))
                            strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V005", "Validation", strret1)
                        End If
                    End If
                End If
            End If


            ' ValueDt and SanctionDt are parsed here with no blank test, so for DL, CCR and LOD
            ' both must hold dates. A value date earlier than the sanction date fails with V007.
            If (dsGroupID.Tables(0).Rows(0).Item(0) = "DL") Or (dsGroupID.Tables(0).Rows(0).Item(0) = "CCR") Or (dsGroupID.Tables(0).Rows(0).Item(0) = "LOD") Then
                GDate = Convert.ToDateTime(ds.Tables("LON_tInstEnt").Rows(0).Item("ValueDt"), Cinfo)
                GDDate = Convert.ToDateTime(ds.Tables("LON_tInstEnt").Rows(0).Item("SanctionDt"), Cinfo)
                If DateDiff("d", GDDate, GDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) < 0 Then
                    strLclRet(0) = "0"
                    StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "SanctionDt")
                    StrMsgParam = StrMsgParam & "|" & clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "ValueDt")
                    strret1 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V007", strlang, "MSG"))
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V007", "Validation", strret1)
                End If
            End If


            ' Amount ceilings for DL, CCR and JL: LnAmt and SanctionAmt may each not exceed
            ' TotEligibleAmt. LnAmt 50000 against TotEligibleAmt 40000 fails with V007, and equal
            ' amounts pass; a blank amount skips only its own comparison.
            If (dsGroupID.Tables(0).Rows(0).Item(0) = "DL") Or (dsGroupID.Tables(0).Rows(0).Item(0) = "CCR") Or (dsGroupID.Tables(0).Rows(0).Item(0) = "JL") Then
                If ds.Tables("LON_tInstEnt").Rows(0).Item("LnAmt") <> "" Then
                    If CDbl(ds.Tables("LON_tInstEnt").Rows(0).Item("LnAmt")) > CDbl(ds.Tables("LON_tInstEnt").Rows(0).Item("TotEligibleAmt")) Then
                        strLclRet(0) = "0"
                        StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "LnAmt")
                        StrMsgParam = StrMsgParam & "|" & clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "TotEligibleAmt")
                        strret1 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V007", strlang, "MSG"))
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V007", "Validation", strret1)
                    End If
                End If

                If ds.Tables("LON_tInstEnt").Rows(0).Item("SanctionAmt") <> "" Then
                    If CDbl(ds.Tables("LON_tInstEnt").Rows(0).Item("SanctionAmt")) > CDbl(ds.Tables("LON_tInstEnt").Rows(0).Item("TotEligibleAmt")) Then
                        strLclRet(0) = "0"
                        StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "SanctionAmt")
                        StrMsgParam = StrMsgParam & "|" & clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "TotEligibleAmt")
                        strret1 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V007", strlang, "MSG"))
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V007", "Validation", strret1)
                    End If
                End If
            End If

            ' LOD applies the same ceilings against TotEligibleAmt, but the message names the
            ' EligibleAmt caption instead.
            If dsGroupID.Tables(0).Rows(0).Item(0) = "LOD" Then
                If ds.Tables("LON_tInstEnt").Rows(0).Item("LnAmt") <> "" Then
                    If CDbl(ds.Tables("LON_tInstEnt").Rows(0).Item("LnAmt")) > CDbl(ds.Tables("LON_tInstEnt").Rows(0).Item("TotEligibleAmt")) Then
                        strLclRet(0) = "0"
                        StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "LnAmt")
                        StrMsgParam = StrMsgParam & "|" & clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "EligibleAmt")
                        strret1 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V007", strlang, "MSG"))
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V007", "Validation", strret1)
                    End If
                End If

                If ds.Tables("LON_tInstEnt").Rows(0).Item("SanctionAmt") <> "" Then
                    If CDbl(ds.Tables("LON_tInstEnt").Rows(0).Item("SanctionAmt")) > CDbl(ds.Tables("LON_tInstEnt").Rows(0).Item("TotEligibleAmt")) Then
                        strLclRet(0) = "0"
                        StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "SanctionAmt")
                        StrMsgParam = StrMsgParam & "|" & clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "EligibleAmt")
                        strret1 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V007", strlang, "MSG"))
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V007", "Validation", strret1)
                    End If
                End If
            End If

            ' For DL, CCR and LOD, a filled LnAmt may not exceed SanctionAmt. SanctionAmt 30000
            ' with LnAmt 35000 fails; SanctionAmt is converted here although only LnAmt is tested
            ' for blank.
            If dsGroupID.Tables(0).Rows(0).Item(0) = "DL" Or (dsGroupID.Tables(0).Rows(0).Item(0) = "CCR") Or (dsGroupID.Tables(0).Rows(0).Item(0) = "LOD") Then
                If ds.Tables("LON_tInstEnt").Rows(0).Item("LnAmt") <> "" Then
                    If CDbl(ds.Tables("LON_tInstEnt").Rows(0).Item("SanctionAmt")) < CDbl(ds.Tables("LON_tInstEnt").Rows(0).Item("LnAmt")) Then
                        strLclRet(0) = "0"
                        StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "LnAmt")
                        StrMsgParam = StrMsgParam & "|" & clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "SanctionAmt")
                        strret1 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V007", strlang, "MSG"))
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V007", "Validation", strret1)
                    End If
                End If
            End If

            If (dsGroupID.Tables(0).Rows(0).Item(0) = "DL") Or (dsGroupID.Tables(0).Rows(0).Item(0) = "CCR") Then
                'Check whether loan amount is more than applied amount

                If ds.Tables("LON_tInstEnt").Rows(0).Item("LnAmt") <> "" Then
                    ' AppliedAmt is the ceiling here: LnAmt 20000 against AppliedAmt 18000 fails
                    ' with V007, and equal amounts pass.
                    If CDbl(ds.Tables("LON_tInstEnt").Rows(0).Item("AppliedAmt")) < CDbl(ds.Tables("LON_tInstEnt").Rows(0).Item("LnAmt")) Then
                        strLclRet(0) = "0"
                        StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "LnAmt")
                        StrMsgParam = StrMsgParam & "|" & clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "AppliedAmt")
                        strret1 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V007", strlang, "MSG"))
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V007", "Validation", strret1)
                    End If
                End If
            End If

            ' AddressHdn in TBLCONTROL is checked for every group and operation; an empty value
            ' adds V013.
            If ds.Tables("TBLCONTROL").Rows(0).Item("AddressHdn") = "" Then
                strLclRet(0) = "0"
                strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V013", "Validation", objTDll.FNReadResource("V013", strlang, "MSG"))
            End If

            ' Sector, customer branch, registration number, alternate account and customer ID all
            ' follow one pattern. A blank value is skipped; otherwise it is looked up through
            ' objDAL, and element 0 = "0" adds V002 with the field's caption.
            If ds.Tables("LON_tInstEnt").Rows(0).Item("SectorCode") <> "" Then
                StrtblNm = ("LON_tInstEnt")
                StrFldNm = ("SectorCode")
                SectorCode = ds.Tables("LON_tInstEnt").Rows(0).Item("SectorCode")


                strRet = objDAL.FnCheckSector(strUnqID, SectorCode)

                If strRet(0) = "0" Then

                    StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                    strerrmsg1 = objTDll.FNReadResource("V002", strlang, "MSG")
                    strret1 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V002", "Validation", strret1)
                    strLclRet(1) = strErrMsg
                    strLclRet(0) = "0"

                End If

            End If


            If ds.Tables("LON_tInstEnt").Rows(0).Item("CusBrID") <> "" Then
                StrtblNm = ("LON_tInstEnt")
                StrFldNm = ("CusBrID")

                strCusBrID = ds.Tables("LON_tInstEnt").Rows(0).Item("CusBrID")

                strRet = objDAL.FnCheckCusBrID(strUnqID, strCusBrID)

                If strRet(0) = "0" Then

                    StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                    strerrmsg1 = objTDll.FNReadResource("V002", strlang, "MSG")
                    strret1 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V002", "Validation", strret1)
                    strLclRet(1) = strErrMsg
                    strLclRet(0) = "0"

                End If


            End If

            If (dsGroupID.Tables(0).Rows(0).Item(0) = "DL") Or (dsGroupID.Tables(0).Rows(0).Item(0) = "CCR") Then
                ' The registration number is checked only for DL and CCR, against branch and
                ' product.
                If ds.Tables("LON_tInstEnt").Rows(0).Item("AppRegNo") <> "" Then
                    StrtblNm = ("LON_tInstEnt")
                    StrFldNm = ("AppRegNo")
                    strBrID = ds.Tables("LON_tInstEnt").Rows(0).Item("BrID")
                    strPrdID = ds.Tables("LON_tInstEnt").Rows(0).Item("PrdID")
                    strAppRegNo = ds.Tables("LON_tInstEnt").Rows(0).Item("AppRegNo")
                    strRet = objDAL.FnCheckAppRegNo(strUnqID, strBrID, strPrdID, strAppRegNo)
                    If strRet(0) = "0" Then
                        StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                        strerrmsg1 = objTDll.FNReadResource("V002", strlang, "MSG")
                        strret1 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V002", "Validation", strret1)
                        strLclRet(1) = strErrMsg
                        strLclRet(0) = "0"
                    End If

                End If


            End If

            If ds.Tables("LON_tInstEnt").Rows(0).Item("AlterAcctID") <> "" Then
                StrtblNm = ("LON_tInstEnt")
                StrFldNm = ("AlterAcctID")
                strBrID = ds.Tables("LON_tInstEnt").Rows(0).Item("BrID")
                strPrdID = ds.Tables("LON_tInstEnt").Rows(0).Item("PrdID")
                strAlterAcctID = ds.Tables("LON_tInstEnt").Rows(0).Item("AlterAcctID")
                strRet = objDAL.FnCheckAlterAcctID(strUnqID, strBrID, strPrdID, strAlterAcctID)
                If strRet(0) = "0" Then
                    StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                    strerrmsg1 = objTDll.FNReadResource("V002", strlang, "MSG")
                    strret1 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V002", "Validation", strret1)
                    strLclRet(1) = strErrMsg
                    strLclRet(0) = "0"

                End If

            End If

            If ds.Tables("LON_tInstEnt").Rows(0).Item("CusID") <> "" Then
                StrtblNm = ("LON_tInstEnt")
                StrFldNm = ("CusID")
                ' The customer ID is looked up together with CusBrID; only CusID is tested for
                ' blank, so CusBrID may be passed empty.
                strCusBrID = ds.Tables("LON_tInstEnt").Rows(0).Item("CusBrID")
                strCusID = ds.Tables("LON_tInstEnt").Rows(0).Item("CusID")
                strRet = objDAL.FnCheckCusID(strUnqID, strCusBrID, strCusID)
                If strRet(0) = "0" Then
                    StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                    strerrmsg1 = objTDll.FNReadResource("V002", strlang, "MSG")
                    strret1 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V002", "Validation", strret1)
                    strLclRet(1) = strErrMsg
                    strLclRet(0) = "0"

                End If

            End If


            strPrdID = ds.Tables("LON_tInstEnt").Rows(0).Item("PrdID")

            ' FnIntDiv supplies the IsIntDev flag and FnIntDivVal the MinIntSpread and
            ' MaxIntSpread limits. Both are keyed by product, and row 0 of each result is read.
            strIntDiv = objDAL.FnIntDiv(strUnqID, strPrdID)
            dsDiv = objTDll.FnXMLToDS(strIntDiv(1))


            strIntDivVal = objDAL.FnIntDivVal(strUnqID, strPrdID)
            dsDivVal = objTDll.FnXMLToDS(strIntDivVal(1))

            ' Only "Y" turns the spread checks on; any other flag skips them, and dsDivVal is then
            ' not read.
            If dsDiv.Tables(0).Rows(0).Item("IsIntDev") = "Y" Then

                dblMinIntSpread = CDbl(dsDivVal.Tables(0).Rows(0).Item("MinIntSpread"))
                dblMaxIntSpread = CDbl(dsDivVal.Tables(0).Rows(0).Item("MaxIntSpread"))
                ' For "Lsthan" the rate is compared with the minimum spread, and for "Grthan" with
                ' the maximum; a rate above the limit fails with V007. For example, MinIntSpread
                ' 1.5 with IntVarRate 2 fails and 1.5 passes, and any other IntVariance value
                ' skips both.
                If (ds.Tables("LON_tInstEnt").Rows(0).Item("IntVariance") = "Lsthan") Then
                    If CDbl(ds.Tables("LON_tInstEnt").Rows(0).Item("IntVarRate")) > dblMinIntSpread Then
                        strLclRet(0) = "0"
                        StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "IntVarRate")
                        ' The limit is appended to the caption as the lookup returned it, not as
                        ' the parsed Double.
                        StrMsgParam += "|" + dsDivVal.Tables(0).Rows(0).Item("MinIntSpread")
                        strret1 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V007", strlang, "MSG"))
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V007", "Validation", strret1)
                    End If
                ElseIf ds.Tables("LON_tInstEnt").Rows(0).Item("IntVariance") = "Grthan" Then
                    If CDbl(ds.Tables("LON_tInstEnt").Rows(0).Item("IntVarRate")) > dblMaxIntSpread Then
                        strLclRet(0) = "0"
                        StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "IntVarRate")
                        StrMsgParam += "|" + dsDivVal.Tables(0).Rows(0).Item("MaxIntSpread")
                        strret1 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objTDll.FNReadResource("V007", strlang, "MSG"))
                        strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V007", "Validation", strret1)

                    End If
                End If
            End If
            ' Turns the running status into the returned status: any failure above gives "0", and
            ' none gives "-1".
            If strLclRet(0) = "0" Then
                strRet(0) = "0"
            Else
                strRet(0) = "-1"

            End If
            ' strRet may now be the array returned by the last objDAL check that ran; its first
            ' two elements are overwritten with the result before it is returned.
            strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strErrMsg)
            Return strRet
        Catch Ex As Exception
            Throw
        Finally
            ' Clears dsGroupID whether the method returns or throws; the next call fetches the
            ' group again near its start.
            dsGroupID = Nothing
        End Try


    End Function

End Class
