' Validates and relays account-creation requests for a risk-assessment screen, sitting between the
' caller and DAL_RiskAssessment. Each validation method takes an XML request and splits it with
' clsXMLMessage into environment entries (ColnEntVar) and a DataSet. The first row of that
' DataSet's BRS_tInstEnt table holds the record. The method then runs lookups and appends coded
' messages (V002, V009, V012, V099) to one error string. It returns a string array: slot 0 is a
' status ("0" failed, "-1" passed) and slot 1 carries the messages. Callers set ScrXmlSchema and
' ScrXmlCaption first, since parsing, caption lookup and the DAL read them.
Option Explicit On
Imports WELNONOFRW
Imports WELNONOFRW.FRW
Imports WELNONO.DAL_Loans
Imports WELNONO.DAL_WELNONO
Public Class BL_RiskAssessment
#Region "Global Variables"
    ''' <summary>
    ''' Several fields hold separate objects of one helper type (three StrManip, three
    ''' clsWELNONOGEN, two clsXMLMessage), and each method reads through its own picks, e.g.
    ''' FnKeyFieldValdtion uses objBSyGen for most environment values but objWELNONOGEN for the
    ''' operator branch.
    ''' </summary>
    Private objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Private objDAL As New DAL_Loans.DAL_RiskAssessment
    Private ObjWELNONO As New DAL_WELNONO.clsWELNONO
    Private objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private objttdev As New FRW.TTDeveloper.StrManip
    Private objthedll As New FRW.TTDeveloper.StrManip
    Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private objBLValdn As New clsDALBusnValidation
    Private objTDll As New FRW.TTDeveloper.StrManip
    Private objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private objbnksysgen As New WELNONO.WELNONOGEN.clsWELNONOGEN

    Private P_strType As String
    Private P_CnStr As String

    Private strerrmsg As String
    Private strscreen As String
    Private strcrtdby As String
    Private strcrtddt As String
    Private struniqueid As String
    Private strMnuId As String
    Private strlang As String
    Private mode As String

    Private retval As String
    Private intretval As Integer
    Private intResult As Integer
    Private CusId As String
    Private Brid As String
    Private StrOprBrID As String
    Private strretval As String = "-1"
    ''' <summary>
    ''' Filled by FuncGetXMLString with the request's environment entries, read by key ("evUsrId",
    ''' "evOprtnTag" and so on) through FnRtnEntColValue, then handed back to FuncSetXMLString to
    ''' rebuild the reply; as a field it is overwritten by each call.
    ''' </summary>
    Private ColnEntVar() As Collection
    Private strScrID As String
    Private strUID As String
    Private strLogDt As String
    Private strBusDt As String
    Private strOPRTN As String
    Private SectorCode As String

    Private StrtblNm As String
    Private StrFldNm As String
    Private StrMsgParam As String
    Private strerrmsg1 As String
    Private strret1 As String
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Private XMLSchema As String

    Private strBrID As String
    Private strPrdID As String
    Private strAcctID As String
    Private strAlterAcctID As String
    Private strCusBrID As String
    Private strCusID As String
    Private strAppRegNo As String

    ''' <summary>
    ''' Each "(2)" array has three slots, 0 to 2, and as fields they keep their contents between
    ''' calls, so FnKeyFieldValdtion resets slot 0 of strLclRet at its start.
    ''' </summary>
    Private strIntDiv(2) As String
    Private strIntDivVal(2) As String
    Private strLclRet(2) As String
    Private strGroupID(2) As String
    Private strRet(2) As String
    ''' <summary>
    ''' Class-level DataSet filled only by FnKeyFieldValdtion; the other two methods parse into a
    ''' local DataSet.
    ''' </summary>
    Dim ds As New DataSet


    Public Function FuncInitComp() As Object
        Try
            ' Passes the DAL's initial data straight through; the Catch rethrows without change.
            Return objDAL.FuncInitComp()
        Catch ex As Exception
            Throw
        Finally

        End Try
    End Function

    Public Function FuncSelectDetails(ByVal UniqueId As String, ByVal Brid As String, ByVal prdid As String, ByVal acctid As String) As String
        Try
            ' Forwards unique id, branch, product and account to the DAL's account-creation select
            ' and returns its string as is.
            Return objDAL.FuncBRS_sSelAcctCreation(UniqueId, Brid, prdid, acctid)
        Catch ex As Exception
            Throw
        End Try

    End Function

    Public Function FnKeyFieldValdtion(ByVal strUnqID As String, ByVal strXml As String) As String()

        Try
            ' Status starts at "-1" (passed); any failed check below sets it to "0", and all
            ' checks run so every failure adds its message.
            strLclRet(0) = "-1"
            strerrmsg = ""

            ' Parsed with an empty schema argument, unlike the other methods, which pass the
            ' screen schema.
            objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strerrmsg, "")


            strScrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evScrId")
            strUID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strOPRTN = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strMnuId = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strLogDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strlang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            StrOprBrID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBrId")

            ' Reads the first row of BRS_tInstEnt, so the request must carry that table with at
            ' least one row.
            strBrID = ds.Tables("BRS_tInstEnt").Rows(0).Item("BrID")

            Dim blnvalidbrid As Boolean
            Dim objSAMComm As New DAL_SAMCommon
            ' Checks the record's branch against the operator's branch and menu; a false result
            ' adds V012.
            blnvalidbrid = objSAMComm.FnIsValidBrId(strUnqID, strBrID, StrOprBrID, strMnuId)
            If blnvalidbrid = False Then
                strLclRet(0) = "0"
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V012", "Validation", objTDll.FNReadResource("V012", strlang, "MSG"), "")
            End If

            ' An empty product name from the lookup means the product is not known, giving V009.
            If objBLValdn.Fn_SAM_sSelProductName(strUnqID, ds.Tables("BRS_tInstEnt").Rows(0).Item("PrdID")) = "" Then

                strLclRet(0) = "0"
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V009", "Validation", objTDll.FNReadResource("V009", strlang, "MSG"), "")

            End If
            ' Operation tag "N" skips the account check; any other tag, e.g. "M" with AcctID
            ' "123", checks that the account exists for the product.
            If strOPRTN <> "N" Then

                If ds.Tables("BRS_tInstEnt").Rows(0).Item("AcctID") <> "" Then
                    StrtblNm = "BRS_tInstEnt"
                    StrFldNm = "AcctID"
                    strAcctID = ds.Tables("BRS_tInstEnt").Rows(0).Item("AcctID")
                    strPrdID = ds.Tables("BRS_tInstEnt").Rows(0).Item("PrdID")

                    If objDAL.FnCheckAcctID(strUnqID, strPrdID, strAcctID)(0) = "0" Then
                        strLclRet(0) = "0"
                        ' The field's caption from the screen caption XML is put into the V002
                        ' text, so the message names the AcctID field as the screen shows it.
                        StrMsgParam = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                        strerrmsg1 = objTDll.FNReadResource("V002", strlang, "MSG")
                        strret1 = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "Validation", strret1, "")
                        strLclRet(1) = strerrmsg
                        strRet(0) = "0"
                    End If


                End If

            End If

            ' The final status is copied from strLclRet(0), so it reflects every check above.
            strRet(0) = strLclRet(0)

            ' Slot 1 gets the reply XML built from the environment entries, the DataSet and the
            ' collected messages.
            strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)


            Return strRet

        Catch ex As Exception
            Throw
        End Try

    End Function


    Public Function FnRecordValidation(ByVal strunqid As String, ByVal strxml As String) As String()
        Try

            ' Local arrays here, so this method does not touch the shared status fields of
            ' FnKeyFieldValdtion.
            Dim StrRet(2) As String
            Dim StrLcRet(2) As String
            Dim xmlds As New DataSet
            Dim strtbl As String
            Dim strOBnkFldNm As String
            Dim strOBrFldNm As String
            Dim strOBnkID As String
            Dim strOBrID As String
            Dim strLang As String
            strerrmsg = ""

            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, xmlds, strerrmsg, _ScrXmlSchema)
            strLang = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strtbl = ""
            StrMsgParam = ""
            strerrmsg1 = ""
            strtbl = "BRS_tInstEnt"
            strOBnkFldNm = "OBnkID"
            strOBrFldNm = "OBrID"
            strOBnkID = xmlds.Tables("BRS_tInstEnt").Rows(0).Item("OBnkID")
            strOBrID = xmlds.Tables("BRS_tInstEnt").Rows(0).Item("OBrID")
            ' An empty bank id skips its check; a value the DAL reports as "0" adds V002 with the
            ' OBnkID caption.
            If strOBnkID <> "" Then
                StrLcRet = objDAL.FuncIsValidOBnkID(strunqid, strOBnkID)
                If StrLcRet(0) = "0" Then
                    StrRet(0) = "0"
                    StrMsgParam = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strtbl, strOBnkFldNm)
                    strerrmsg1 = objthedll.FNReadResource("V002", strLang, "MSG")
                    strret1 = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strret1, "")
                End If
            End If

            ' Same rule for the branch id, checked independently, so both fields can each add a
            ' V002 message.
            If strOBrID <> "" Then
                StrLcRet = objDAL.FuncIsValidOBBranches(strunqid, strOBrID)
                If StrLcRet(0) = "0" Then
                    StrRet(0) = "0"
                    StrMsgParam = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strtbl, strOBrFldNm)
                    strerrmsg1 = objthedll.FNReadResource("V002", strLang, "MSG")
                    strret1 = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strret1, "")
                End If
            End If

            ' Slot 0 is "0" when a check failed (its V002 entries are in the returned XML), "-1"
            ' otherwise.
            If StrRet(0) <> "0" Then StrRet(0) = "-1"
            StrRet(1) = strerrmsg

            ' Slot 1 is replaced by the reply XML that carries the messages together with the
            ' parsed record.
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, xmlds, strerrmsg)

            Return StrRet

        Catch ex As Exception
            Throw
        End Try
    End Function


    Public Function FnChkDelBRSAcctCreation(ByVal struniqueid As String, ByVal strxml As String) As String()

        Dim xmlds As New DataSet
        Dim StrRet(2) As String
        Dim strLclRet1(2) As String
        Try
            strerrmsg = ""
            objxml.FuncGetXMLString(strxml, ColnEntVar, xmlds, strerrmsg, ScrXmlSchema)
            ' These environment values are kept in class fields, overwriting whatever an earlier
            ' call left there.
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strMnuId = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")

            strBrID = xmlds.Tables("BRS_tInstEnt").Rows(0).Item("BrID")
            strPrdID = xmlds.Tables("BRS_tInstEnt").Rows(0).Item("PrdID")
            strAcctID = xmlds.Tables("BRS_tInstEnt").Rows(0).Item("AcctID")
            mode = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")

            strLclRet1 = objDAL.Fn_schkModBRSAcctCreation(struniqueid, strBrID, strPrdID, strAcctID)


            ' Caption and schema are copied onto objDAL before the check call, since the DAL keeps
            ' its own copies.
            objDAL.ScrXmlCaption = ScrXmlCaption
            objDAL.ScrXmlSchema = ScrXmlSchema


            retval = objDAL.FnBRSAcctCreationChk(struniqueid, strBrID, strPrdID, strAcctID)
            ' Any result other than "-1" blocks the request with V099 and status "0"; "-1" returns
            ' status "-1" with this call's messages.
            If retval <> "-1" Then
                StrRet(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V099", "VALIDATION", objttdev.FNReadResource("V099", strlang, "MSG"), "")
                ' The message string is returned as it stands, not rebuilt into reply XML as in
                ' the other two methods.
                StrRet(1) = strerrmsg
                Return StrRet
            ElseIf retval = "-1" Then
                StrRet(0) = "-1"
                StrRet(1) = strerrmsg
                Return StrRet
            End If

        Catch ex As Exception

            Throw
        End Try


    End Function


    ''' <summary>
    ''' This Property is used to get/set information to DAL_RiskAssessment
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            ' Backs _ScrXmlSchema, the schema passed when FnRecordValidation and
            ' FnChkDelBRSAcctCreation parse their requests.
            Return _ScrXmlSchema
        End Get
        Set(value As String)
            _ScrXmlSchema = value
        End Set
    End Property

    ''' <summary>
    ''' This Property is used to get/set XML Document which contains the Caption of the Screen
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            ' Backs _ScrXmlCaption, which FnReadCaption searches by table and field name to name
            ' fields in V002 messages.
            Return _ScrXmlCaption
        End Get
        Set(value As String)
            _ScrXmlCaption = value
        End Set
    End Property
#End Region
End Class
