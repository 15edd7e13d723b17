' Validates the key fields of a loan entry that arrives as an XML message, and returns the message
' rebuilt with any validation errors. Each public method first unpacks the XML into the shared
' ColnEntVar collection and the ds DataSet. The key-field methods then read screen, user,
' operation tag, menu, time and language values and check row 0 of the LON_tInstEnt table.
' FnKeyFieldValdtion, FnKeyFieldValdtion1 and FnRecValdtn return an array whose slot 0 is "-1"
' when no check failed and "0" otherwise, with slot 1 holding XML from FuncSetXMLString;
' FnRecValdtn1 returns the data layer's array instead. Status, messages, the DataSet and the
' result array are class fields that every call reuses.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Globalization
Imports System.Web
Imports WELNONOFRW
Imports WELNONO.DAL_Loans
Imports WELNONOFRW.FRW.TTXMLMessage

Public Class BL_LoanSarfaesi

    ''' <summary>
    ''' Helpers used by the methods: objXMLMsg converts between the XML and ColnEntVar/ds and
    ''' appends coded messages, objBSyGen reads environment values, objTDll looks up message text by
    ''' language, objBLValdn checks the product and objDAL runs the record check in FnRecValdtn1.
    ''' </summary>
    Dim objUnAuth As New FRW.TTUnAuthorized.TTUnAuthorized
    Dim objDAL As New DAL_Loans.DAL_LoanSarfaesi
    Dim objBLValdn As New clsDALBusnValidation
    Dim objBSyGen As New WELNONOGEN.clsWELNONOGEN
    Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Dim objTDll As New FRW.TTDeveloper.StrManip

    Dim strScrID As String
    Dim strOprBrID As String
    Dim strScrMVal As String
    Dim strUID As String
    Dim strMnuID As String
    Dim strLogDt As String
    Dim strBusDt As String
    Dim strOPRTN As String
    ''' <summary>
    ''' Accumulates messages during a call; each FuncAppendMessage returns the string with one more
    ''' coded entry, and the final text is passed to FuncSetXMLString.
    ''' </summary>
    Dim strErrMsg As String

    Dim SectorCode As String
    Dim strlang As String
    Dim StrtblNm As String
    Dim StrFldNm As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    Dim strret1 As String

    Dim XMLSchema As String
    Dim _ScrXmlCaption As String

    Dim strBrID As String
    Dim strPrdID As String
    Dim strAcctID As String
    Dim strAlterAcctID As String
    Dim strCusBrID As String
    Dim strCusID As String
    Dim strAppRegNo As String
    Dim StrDepDate As String

    Dim strIntDiv(2) As String
    Dim strIntDivVal(2) As String
    ''' <summary>
    ''' Working status: slot 0 starts each key-field call at "-1" and becomes "0" once a check
    ''' fails, which later steps read to decide whether to add V015; slot 1 holds the message text
    ''' at the time of a failure.
    ''' </summary>
    Dim strLclRet(2) As String
    Dim strGroupID(2) As String
    ''' <summary>
    ''' Array handed back to callers; slot 0 is copied from strLclRet(0) just before returning, so
    ''' writes to strRet(0) inside the checks are replaced.
    ''' </summary>
    Dim strRet(2) As String
    Dim dblMinIntSpread As Double
    Dim dblMaxIntSpread As Double
    Dim intResult As Int32
    Dim GDate As Date
    Dim GDDate As Date
    Dim ValDate As Date
    ''' <summary>
    ''' Tables unpacked from the XML; the checks expect LON_tInstEnt with at least one row and, for
    ''' operation M on screens LS11, LS14 and LS15 with a filled account number, a TBLCONTROL table
    ''' as well.
    ''' </summary>
    Dim ds As New DataSet
    Dim dsGroupID As New DataSet
    Dim dsDiv As New DataSet
    Dim dsDivVal As New DataSet
    ''' <summary>
    ''' Environment values parsed from the XML message, read through FnRtnEntColValue and passed
    ''' back to FuncSetXMLString when the reply is built.
    ''' </summary>
    Dim ColnEntVar() As Collection
    Dim Cinfo As New CultureInfo("hi-IN", True)

    Public Property ScrXmlCaption() As String
        Get
            ScrXmlCaption = _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property

    ''' <summary>
    ''' ScrXmlSchema reads and writes the XMLSchema field.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            ScrXmlSchema = XMLSchema
        End Get
        Set(ByVal Value As String)
            XMLSchema = Value
        End Set
    End Property

    ''' <summary>
    ''' Checks branch, product and account number; screens LS11, LS14 and LS15 follow one rule set
    ''' and all other screens another. Both paths run the branch check (V012) and the product check
    ''' (V009) without stopping at a failure, so every message is collected.
    ''' </summary>
    Public Function FnKeyFieldValdtion(ByVal strUnqID As String, ByVal strXml As String) As String()
        Try
            strLclRet(0) = "-1"
            strErrMsg = ""

            Call objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strErrMsg, "")

            strScrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evScrId")
            strUID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strOPRTN = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strLogDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strlang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")


            ' On these screens operations N and M both look at the account number; any other tag
            ' gets only the branch and product checks.
            If strScrID = "LS11" Or strScrID = "LS14" Or strScrID = "LS15" Then

                Dim blnValdBrId As Boolean
                Dim objDALMain As New DAL_SAMCommon

                ' This local variable hides the class field of the same name, so the field is left
                ' unchanged.
                Dim strOprBrID As String = ds.Tables("LON_tInstEnt").Rows(0).Item("OprBrId")
                ' FnIsValidBrId decides whether the entered BrID is allowed for the operating
                ' branch and menu; a false result adds V012.
                blnValdBrId = objDALMain.FnIsValidBrId(strUnqID, ds.Tables("LON_tInstEnt").Rows(0).Item("BrID"), strOprBrID, strMnuID)

                If blnValdBrId = False Then
                    strLclRet(0) = "0"
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strlang, "MSG"), "")
                End If

                ' An empty product name from the lookup means PrdID was not found, and the entry
                ' fails with V009.
                If objBLValdn.Fn_SAM_sSelProductName(strUnqID, ds.Tables("LON_tInstEnt").Rows(0).Item("PrdID")) = "" Then
                    strLclRet(0) = "0"
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V009", "Validation", objTDll.FNReadResource("V009", strlang, "MSG"), "")

                End If


                If strOPRTN = "N" Or strOPRTN = "M" Then

                    If ds.Tables("LON_tInstEnt").Rows(0).Item("AcctID") <> "" Then
                        ' Modifying an entry that has an account number requires NewAccountID in
                        ' the control table; if it is empty the entry fails with V015 even when
                        ' branch and product passed.
                        If strOPRTN = "M" And ds.Tables("TBLCONTROL").Rows(0).Item("NewAccountID") = "" Then
                            strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strlang, "MSG"), "")
                            strLclRet(0) = "0"
                            strLclRet(1) = strErrMsg
                            strRet(0) = "0"
                        Else

                            ' Records the table and field under check and copies BrID, PrdID and
                            ' AcctID into fields; V015 is added only after an earlier failure.
                            ' Example: an invalid branch with a valid product gives V012 then V015
                            ' and status "0".
                            StrtblNm = "LON_tInstEnt"
                            StrFldNm = "AcctID"
                            strBrID = ds.Tables("LON_tInstEnt").Rows(0).Item("BrID")
                            strPrdID = ds.Tables("LON_tInstEnt").Rows(0).Item("PrdID")
                            strAcctID = ds.Tables("LON_tInstEnt").Rows(0).Item("AcctID")


                            If strLclRet(0) = "0" Then
                                strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strlang, "MSG"), "")
                                strLclRet(1) = strErrMsg
                                strRet(0) = "0"
                            End If
                        End If
                    Else

                        StrtblNm = "LON_tInstEnt"
                        StrFldNm = "AcctID"
                        strBrID = ds.Tables("LON_tInstEnt").Rows(0).Item("BrID")
                        strPrdID = ds.Tables("LON_tInstEnt").Rows(0).Item("PrdID")
                        strAcctID = ds.Tables("LON_tInstEnt").Rows(0).Item("AcctID")

                        If strLclRet(0) = "0" Then
                            strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strlang, "MSG"), "")
                            strLclRet(1) = strErrMsg
                            strRet(0) = "0"
                        End If
                    End If
                End If
                ' The status is "-1" only when no check set strLclRet(0) to "0".
                strRet(0) = strLclRet(0)

                ' Rebuilds the XML from the environment values, the DataSet and the accumulated
                ' messages as slot 1.
                strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strErrMsg)

                Return strRet
            Else

                Dim blnValdBrId As Boolean
                Dim objDALMain As New DAL_SAMCommon

                Dim strOprBrID As String = ds.Tables("LON_tInstEnt").Rows(0).Item("OprBrId")
                blnValdBrId = objDALMain.FnIsValidBrId(strUnqID, ds.Tables("LON_tInstEnt").Rows(0).Item("BrID"), strOprBrID, strMnuID)

                If blnValdBrId = False Then
                    strLclRet(0) = "0"
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strlang, "MSG"), "")
                End If

                If objBLValdn.Fn_SAM_sSelProductName(strUnqID, ds.Tables("LON_tInstEnt").Rows(0).Item("PrdID")) = "" Then
                    strLclRet(0) = "0"
                    strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V009", "Validation", objTDll.FNReadResource("V009", strlang, "MSG"), "")

                End If

                ' For any tag other than N, a filled account number is copied as above and gets
                ' V015 only after an earlier failure; an empty one adds nothing.
                If strOPRTN <> "N" Then

                    If ds.Tables("LON_tInstEnt").Rows(0).Item("AcctID") <> "" Then
                        StrtblNm = "LON_tInstEnt"
                        StrFldNm = "AcctID"
                        strBrID = ds.Tables("LON_tInstEnt").Rows(0).Item("BrID")
                        strPrdID = ds.Tables("LON_tInstEnt").Rows(0).Item("PrdID")
                        strAcctID = ds.Tables("LON_tInstEnt").Rows(0).Item("AcctID")


                        If strLclRet(0) = "0" Then
                            strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strlang, "MSG"), "")
                            strLclRet(1) = strErrMsg
                            strRet(0) = "0"
                        End If
                    End If
                Else

                    ' Inside this Else the tag is always N; a new entry must come without an
                    ' account number, or it fails with V150.
                    If strOPRTN = "N" Then

                        If ds.Tables("LON_tInstEnt").Rows(0).Item("AcctID") <> "" Then
                            strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V150", "VALIDATION", objTDll.FNReadResource("V150", strlang, "MSG"), "")
                            strLclRet(1) = strErrMsg
                            strRet(0) = "0"
                            strLclRet(0) = "0"

                        End If
                    End If
                End If
                strRet(0) = strLclRet(0)

                strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strErrMsg)

                Return strRet


            End If

        Catch Ex As Exception
            ' Rethrowing keeps the original exception and its stack trace, so a missing table or
            ' row reaches the caller as is.
            Throw

        Finally
        End Try

    End Function
    ''' <summary>
    ''' Applies the non-LS rules of FnKeyFieldValdtion to every screen: branch and product checks,
    ''' then the account check for new entries only; other tags get no account check.
    ''' </summary>
    Public Function FnKeyFieldValdtion1(ByVal strUnqID As String, ByVal strXml As String) As String()
        Try
            strLclRet(0) = "-1"
            strErrMsg = ""

            Call objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strErrMsg, "")

            strScrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evScrId")
            strUID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strOPRTN = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strLogDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strlang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            Dim blnValdBrId As Boolean
            Dim objDALMain As New DAL_SAMCommon

            Dim strOprBrID As String = ds.Tables("LON_tInstEnt").Rows(0).Item("OprBrId")
            blnValdBrId = objDALMain.FnIsValidBrId(strUnqID, ds.Tables("LON_tInstEnt").Rows(0).Item("BrID"), strOprBrID, strMnuID)

            If blnValdBrId = False Then
                strLclRet(0) = "0"
                strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V012", "Validation", objTDll.FNReadResource("V012", strlang, "MSG"), "")
            End If

            If objBLValdn.Fn_SAM_sSelProductName(strUnqID, ds.Tables("LON_tInstEnt").Rows(0).Item("PrdID")) = "" Then
                strLclRet(0) = "0"
                strErrMsg = objXMLMsg.FuncAppendMessage(strErrMsg, "V009", "Validation", objTDll.FNReadResource("V009", strlang, "MSG"), "")
            End If

            ' Only new entries get the account check here. For N an empty account number passes
            ' (V015 follows only an earlier failure), and a filled one fails with V150.
            If strOPRTN = "N" Then

                If ds.Tables("LON_tInstEnt").Rows(0).Item("AcctID") = "" Then
                    If strOPRTN = "N" Then

                        ' This branch is reached only when the account number is empty.
                        If ds.Tables("LON_tInstEnt").Rows(0).Item("AcctID") = "" Then
                            StrtblNm = "LON_tInstEnt"
                            StrFldNm = "AcctID"
                            strBrID = ds.Tables("LON_tInstEnt").Rows(0).Item("BrID")
                            strPrdID = ds.Tables("LON_tInstEnt").Rows(0).Item("PrdID")
                            strAcctID = ds.Tables("LON_tInstEnt").Rows(0).Item("AcctID")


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
            strRet(0) = strLclRet(0)

            strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strErrMsg)

            Return strRet

        Catch Ex As Exception
            Throw

        Finally
        End Try

    End Function

    ''' <summary>
    ''' Reads the environment values, including the business date, but runs no checks; the status is
    ''' always "-1" and slot 1 is rebuilt from strErrMsg as it stands after parsing.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strUnqID As String, ByVal strXml As String) As String()
        Try

            strLclRet(0) = "-1"
            strErrMsg = ""

            Call objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strErrMsg, "")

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

        Catch Ex As Exception
            Throw
        Finally
            ' Runs on every exit and leaves the dsGroupID field set to Nothing for later calls on
            ' this instance.
            dsGroupID = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Passes row 0's BrID, PrdId and AcctID to FnLngetSecValiddata for a record-level check.
    ''' Unlike the other methods, it neither resets strErrMsg nor reads environment values.
    ''' </summary>
    Public Function FnRecValdtn1(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try

            Dim strBrid, strprdid, strAcctID As String

            Call objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, ds, strErrMsg, "")


            strBrid = ds.Tables("LON_tInstEnt").Rows(0).Item("BrID")
            strprdid = ds.Tables("LON_tInstEnt").Rows(0).Item("PrdId")
            strAcctID = ds.Tables("LON_tInstEnt").Rows(0).Item("AcctID")

            ' Replaces the shared result array with the one from the data layer, so its remaining
            ' slots go back to the caller unchanged.
            strRet = objDAL.FnLngetSecValiddata(strunqid, strBrid, strprdid, strAcctID)

            ' Only "-1" counts as passing; any other status, for example "1" or an empty string,
            ' is reported as "0".
            If strRet(0) = "-1" Then
                strRet(0) = "-1"
            Else
                strRet(0) = "0"

            End If


            Return strRet

        Catch ex As Exception
            ' Any exception is passed on to the caller.
            Throw
        End Try


    End Function
End Class
