Imports WELNONO.DAL_Loans
Imports WELNONO.DAL_WELNONO.clsWELNONO

''' <summary>
''' Validates in-principal account creation and deletion against branch, product, account and
''' other-bank data.
''' </summary>
Public Class BL_InPrincipal
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim P_strType As String
    Dim P_CnStr As String
    Dim objDAL As New DAL_InPrincipal
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    'Variable to Hold the Schema
    Dim _ScrXmlSchema As String
    ''' <summary>
    ''' Caption XML set through ScrXmlCaption. FnReadCaption looks up a field's caption here to fill
    ''' the V002 message, and FnChkDelBRSAcctCreation also hands it to the DAL.
    ''' </summary>
    Dim _ScrXmlCaption As String
#Region " Global declarations"
    Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' The message text is a class field shared by every validation method. Each method resets it
    ''' to empty before appending its own messages, so messages from an earlier call do not carry
    ''' over.
    ''' </summary>
    Dim strerrmsg As String
    Dim strscreen As String
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim struniqueid As String
    Dim strMnuId As String
    Dim strlang As String
    Dim mode As String
    Dim retval As String
    Dim intretval As Integer
    Dim intResult As Integer
    Dim CusId As String
    Dim Brid As String
    Dim StrOprBrID As String
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim strretval As String = "-1"
    Dim objttdev As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim strScrID As String
    Dim strUID As String
    Dim strLogDt As String
    Dim strBusDt As String
    ''' <summary>
    ''' Only FnKeyFieldValdtion fills this field. The other two methods declare a local ColnEntVar
    ''' of the same name, which hides it.
    ''' </summary>
    Dim ColnEntVar() As Collection
    Dim strOPRTN As String
    Dim SectorCode As String
    Dim objBLValdn As New clsDALBusnValidation()
    Dim objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim StrtblNm As String
    Dim StrFldNm As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String, strret1 As String
    Dim objbnksysgen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim XMLSchema As String

    ''' <summary>
    ''' Key values stored in fields. Both FnKeyFieldValdtion and FnChkDelBRSAcctCreation overwrite
    ''' them on each call, so their values reflect the most recent call only.
    ''' </summary>
    Dim strBrID As String
    Dim strPrdID As String
    Dim strAcctID As String
    Dim strAlterAcctID As String
    Dim strCusBrID As String
    Dim strCusID As String
    Dim strAppRegNo As String
    ''' <summary>
    ''' In VB, Dim x(2) creates three elements, indexes 0 to 2. The methods use index 0 for the
    ''' status and index 1 for the message text.
    ''' </summary>
    Dim strIntDiv(2) As String
    Dim strIntDivVal(2) As String
    Dim strLclRet(2) As String
    Dim strGroupID(2) As String
    ''' <summary>
    ''' FnKeyFieldValdtion returns this field array itself, not a copy. A later call on the same
    ''' object therefore overwrites the array a caller got earlier.
    ''' </summary>
    Dim strRet(2) As String
    ''' <summary>
    ''' FnKeyFieldValdtion parses into this shared DataSet. The other methods declare a local ds
    ''' instead.
    ''' </summary>
    Dim ds As New DataSet

    ''' <summary>
    ''' Returns the DAL's initial data unchanged. The bare Throw rethrows any exception with its
    ''' original stack.
    ''' </summary>
    Public Function FuncInitComp()
        Try
            Return objDAL.FuncInitComp()
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Passes straight through to the DAL select for one account, identified by branch, product and
    ''' account id.
    ''' </summary>
    Public Function FuncSelectDetails(ByVal UniqueId As String, ByVal Brid As String, ByVal prdid As String, ByVal acctid As String) As String
        Try
            Return objDAL.FuncBRS_sSelAcctCreation(UniqueId, Brid, prdid, acctid)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Checks the key fields: branch, product and, except for operation tag "N", the account
    ''' id.
    ''' </summary>
    Public Function FnKeyFieldValdtion(ByVal strUnqID As String, ByVal strXml As String) As String()
        Try
            ' strLclRet is a field, so it is reset to the pass value "-1" on every call.
            strLclRet(0) = "-1"
            strerrmsg = ""
            ' Splits the request XML into the session values (ColnEntVar) and the screen data
            ' (ds). The session values are then read by name, for example the operation tag and
            ' the browser language used to pick message text.
            objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strerrmsg, "")
            strScrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evScrId")
            strUID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strOPRTN = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strMnuId = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strLogDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evDateTime")
            strlang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            StrOprBrID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBrId")
            ' Only the first row of BRS_tInstEnt is read. If that table or row is missing, an
            ' exception is raised and the Catch rethrows it.
            strBrID = ds.Tables("BRS_tInstEnt").Rows(0).Item("BrID")
            Dim BlnResult As Boolean
            Dim ObjDALComm As New DAL_SAMCommon
            ' The branch must be valid for the operator's branch and menu. A failure adds
            ' V012.
            BlnResult = ObjDALComm.FnIsValidBrId(strUnqID, strBrID, StrOprBrID, strMnuId)

            If BlnResult = False Then
                strLclRet(0) = "0"
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V012", "Validation", objTDll.FNReadResource("V012", strlang, "MSG"))
            End If
            ' An empty product name means the product is unknown, which adds V009.
            If objBLValdn.Fn_SAM_sSelProductName(strUnqID, ds.Tables("BRS_tInstEnt").Rows(0).Item("PrdID")) = "" Then
                strLclRet(0) = "0"
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V009", "Validation", objTDll.FNReadResource("V009", strlang, "MSG"))
            End If
            ' With operation tag "N" the account id is not checked.
            If strOPRTN <> "N" Then
                If ds.Tables("BRS_tInstEnt").Rows(0).Item("AcctID") <> "" Then
                    StrtblNm = "BRS_tInstEnt"
                    StrFldNm = "AcctID"
                    strAcctID = ds.Tables("BRS_tInstEnt").Rows(0).Item("AcctID")
                    strPrdID = ds.Tables("BRS_tInstEnt").Rows(0).Item("PrdID")
                    ' FnCheckAcctID returns an array. A first element of "0" means the product and
                    ' account id pair is rejected.
                    If objDAL.FnCheckAcctID(strUnqID, strPrdID, strAcctID)(0) = "0" Then
                        strLclRet(0) = "0"
                        ' The V002 text is built in three steps: look up the AcctID caption in the
                        ' caption XML, read the V002 resource in the user's language, then insert
                        ' the caption into it.
                        StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, StrtblNm, StrFldNm)
                        strerrmsg1 = objTDll.FNReadResource("V002", strlang, "MSG")
                        strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "Validation", strret1)
                        strLclRet(1) = strerrmsg
                        strRet(0) = "0"
                    End If
                End If
            End If
            ' The returned status is "-1" for pass and "0" when a check appended a message.
            strRet(0) = strLclRet(0)
            ' Packs the DataSet and the collected messages back into one XML string, which is the
            ' second element of the result.
            strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
            Return strRet
        Catch ex As Exception

            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Checks the other bank and other branch ids. strRet(0) is "0" when one fails, with its
    ''' message in strRet(1), and "-1" otherwise.
    ''' </summary>
    Public Function FnRecordValidation(ByVal strunqid As String, ByVal strxml As String) As String()
        Try

            ' These locals hide the class fields of the same names. This method therefore leaves
            ' the shared ds, ColnEntVar, strRet and strlang unchanged, but it still writes the
            ' shared strerrmsg and StrMsgParam.
            Dim ds As New DataSet
            Dim strOBnkID As String
            Dim strOBrID As String
            Dim strlang As String
            Dim strtblNM As String
            Dim strFldNM As String
            Dim strOBrFldNM As String
            Dim strret1 As String
            Dim ColnEntVar() As Collection
            Dim strRet(2) As String
            Dim strMsg(2) As String
            strerrmsg = ""

            ' Unlike FnKeyFieldValdtion, this parse passes the screen schema set through
            ' ScrXmlSchema.
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)

            strlang = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strtblNM = ""
            StrMsgParam = ""
            strerrmsg1 = ""
            '-----------------Validations----------------------------

            strtblNM = "BRS_tInstEnt"
            strFldNM = "OBnkID"
            strOBrFldNM = "OBrID"
            ' Both ids come from the first row of BRS_tInstEnt.
            strOBnkID = ds.Tables("BRS_tInstEnt").Rows(0).Item("OBnkID")
            strOBrID = ds.Tables("BRS_tInstEnt").Rows(0).Item("OBrID")

            ' An empty other-bank id is not checked.
            If strOBnkID <> "" Then
                ' The DAL returns an array. A first element of "0" means the other bank id was not
                ' found valid.
                strMsg = objDAL.FuncIsValidOBnkID(strunqid, strOBnkID)
                If strMsg(0) = "0" Then
                    strRet(0) = "0"
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strtblNM, strFldNM)
                    strerrmsg1 = objthedll.FNReadResource("V002", strlang, "MSG")
                    strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strret1)

                End If
            End If

            ' This check runs whether or not the bank check failed. If both ids are rejected, two
            ' V002 messages are appended and the status stays "0".
            If strOBrID <> "" Then
                strMsg = objDAL.FuncIsValidOBBranches(strunqid, strOBrID)
                If strMsg(0) = "0" Then
                    strRet(0) = "0"
                    ' The caption comes from the OBrID field, so the message names the branch
                    ' field, not the bank field.
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strtblNM, strOBrFldNM)
                    strerrmsg1 = objthedll.FNReadResource("V002", strlang, "MSG")
                    strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strret1)
                End If

            End If
            ' strRet is a fresh local array, so its status is Nothing unless a check set it to
            ' "0". For example, with both ids empty no check runs, and the status becomes "-1".
            If strRet(0) <> "0" Then strRet(0) = "-1"
            strRet(1) = strerrmsg
            ' The returned message element is the repacked XML of the DataSet plus the messages.
            strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
            Return strRet
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Checks whether an account-creation record may be deleted.
    ''' </summary>
    Public Function FnChkDelBRSAcctCreation(ByVal struniqueid As String, ByVal strxml As String) As String()
        Try
            Dim ds As New DataSet
            Dim ColnEntVar() As Collection
            Dim StrRet(2) As String
            Dim StrLclRet(2) As String
            strerrmsg = ""
            ' The parse uses the screen schema, and any parse messages go into strerrmsg.
            objxml.FuncGetXMLString(strxml, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            strcrtdby = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strcrtddt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strMnuId = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strBrID = ds.Tables("BRS_tInstEnt").Rows(0).Item("BrID")
            strPrdID = ds.Tables("BRS_tInstEnt").Rows(0).Item("PrdID")
            strAcctID = ds.Tables("BRS_tInstEnt").Rows(0).Item("AcctID")
            mode = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")

            ' The modification check runs with the same branch, product and account keys before
            ' the deletion check.
            StrLclRet = objDAL.Fn_schkModBRSAcctCreation(struniqueid, strBrID, strPrdID, strAcctID)
            ' The DAL receives the screen schema and caption before FnBRSAcctCreationChk runs.
            objDAL.ScrXmlCaption = _ScrXmlCaption
            objDAL.ScrXmlSchema = _ScrXmlSchema
            ' The deletion check's result decides the outcome on its own. Only "-1" lets the
            ' record be deleted.
            retval = objDAL.FnBRSAcctCreationChk(struniqueid, strBrID, strPrdID, strAcctID)
            ' Any result other than "-1" blocks the request with V099.
            If retval <> "-1" Then
                StrRet(0) = "0"
                strerrmsg = objxml.FuncAppendMessage(strerrmsg, "V099", "VALIDATION", objttdev.FNReadResource("V099", strlang, "MSG"))
                StrRet(1) = strerrmsg
                Return StrRet
            ElseIf retval = "-1" Then
                ' The pass result carries whatever strerrmsg holds after parsing, with no V099
                ' added.
                StrRet(0) = "-1"
                StrRet(1) = strerrmsg
                Return StrRet
            End If

        Catch
            Throw
        End Try
    End Function

#End Region

#Region "Properties"
    ''' <summary>
    ''' Set this before FnRecordValidation or FnChkDelBRSAcctCreation, since both pass the schema to
    ''' the XML parse.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property


    ''' <summary>
    ''' Set this before validating, or the V002 messages cannot be filled with a field caption.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property
#End Region

End Class
