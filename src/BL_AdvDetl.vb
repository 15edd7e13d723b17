Imports WELNONOFRW.FRW.TTDeveloper.StrManip
Imports WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage

''' <summary>
''' Validates the branch and advance identifiers of one SAM_tAdvDetl row taken from an XML message,
''' and separately asks the data layer to check that row's key fields; every failure is added as a
''' localized message to one accumulated error string.
''' </summary>
Public Class BL_AdvDetl
    ''' <summary>
    ''' Each array has indices 0 to 2; element 0 carries the status ("0" failed, "-1" passed) and
    ''' element 1 the messages. StrRet is a field and is returned as is, so a later call on the same
    ''' instance writes into the array an earlier caller received.
    ''' </summary>
    Dim StrRet(2), StrLclRet(2) As String
    Dim dsOM As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection

    Dim objDAL As New WELNONO.DAL_Loans.DAL_AdvDetl
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim strerrmsg As String
    Private _ScrXmlSchema As String
    Dim retval As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    Dim strvalhigh As String
    Dim objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim strretval As String
    Private _ScrXmlCaption As String
    Dim objBLValdn As New clsDALBusnValidation
    Dim StrBrId, StrAdvId As String
    Dim intretval As Integer
    Dim strOPRTN As String

    Private objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    ''' <summary>
    ''' Returns StrRet with (0) "0" when either check fails and "-1" otherwise, and (1) the joined
    ''' messages; ScrXmlSchema and ScrXmlCaption are read here, so they are set before the call.
    ''' </summary>
    Public Function FnRecValdtn(ByVal XMLmsg As String, ByVal strunqid As String) As String()
        Try
            StrLclRet(0) = "-1"
            strerrmsg = ""
            dsOM = New DataSet()
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            ' An operation tag of "NC" or "GC" skips the advance ID check further down.
            strOPRTN = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            Dim strLang As String
            strLang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            ' Only the first row is read; a message without a SAM_tAdvDetl row raises an
            ' exception, which the Catch rethrows unchanged.
            StrBrId = dsOM.Tables("SAM_tAdvDetl").Rows(0).Item("BrID")
            StrAdvId = dsOM.Tables("SAM_tAdvDetl").Rows(0).Item("AdvID")

            If dsOM.Tables("SAM_tAdvDetl").Rows(0).Item("BrID") <> "" Then
                Dim objDALCommon As New DAL_SAMCommon
                Dim blnValidBrId As Boolean
                Dim OprBrId As String
                Dim strUsrBrwLang As String
                Dim strCntrlEntity, strCntrlField As String
                Dim StrMnuId As String


                StrMnuId = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")

                ' The operating branch comes from the TBLCONTROL table of the same parsed message,
                ' not from the entity variables.
                OprBrId = dsOM.Tables("TBLCONTROL").Rows(0).Item("OprBrId")
                strCntrlEntity = "SAM_tAdvDetl"
                strCntrlField = "BrID"

                '****Check For Valid Branch
                blnValidBrId = objDALCommon.FnIsValidBrId(strunqid, StrBrId, OprBrId, StrMnuId)
                If blnValidBrId = False Then
                    StrMsgParam = FnReadCaption(_ScrXmlCaption, strCntrlEntity, strCntrlField)
                    strerrmsg1 = objthedll.FNReadResource("V025", strLang, "MSG")
                    Dim strMsg = FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    ' FuncAppendMessage adds to strerrmsg rather than replacing it, so a branch
                    ' failure and an advance ID failure both reach the caller.
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strMsg, "")

                    StrLclRet(1) = strerrmsg
                    StrRet(0) = "0"
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If
            End If


            If dsOM.Tables("SAM_tAdvDetl").Rows(0).Item("AdvID") <> "" And strOPRTN <> "NC" And strOPRTN <> "GC" Then
                ' Any return other than "-1" counts as a failure; for example "1" adds message
                ' V002 naming the AdvID caption.
                retval = objDAL.FnAdvIdchk(strunqid, StrAdvId)
                If retval <> "-1" Then
                    StrMsgParam = FnReadCaption(ScrXmlCaption, "SAM_tAdvDetl", "AdvID")
                    strerrmsg1 = objthedll.FNReadResource("V002", strLang, "MSG")
                    Dim strMsg = FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsg, "")
                    ' The integer 0 is stored as the string "0", which is what the status test
                    ' below compares.
                    StrLclRet(0) = 0
                End If
            End If
            If StrLclRet(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If
            StrRet(1) = strerrmsg
            FnRecValdtn = StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Parses strxml into its own dataset and collections, passes the row's BrID and AdvID to
    ''' FnchkFlds, and returns a fresh array: "0" with message V017 when the data layer's first
    ''' element is "0", otherwise "-1".
    ''' </summary>
    Public Function FnChkExists(ByVal strUniqueid As String, ByVal strxml As String) As String()
        Try
            Dim strmsg_cd As String
            Dim strmsg_param As String
            Dim dsParams As DataSet
            Dim ColParameter As Collections.Specialized.StringCollection
            Dim colnt() As Collection
            Dim retval As String
            Dim strmsg As String
            Dim strLang As String
            Dim Strary(2), arrStr(2) As String
            strerrmsg = ""
            dsParams = New DataSet
            objXMLMsg.FuncGetXMLString(strxml, colnt, dsParams, strerrmsg, _ScrXmlSchema)
            strLang = objWELNONOGEN.FnRtnEntColValue(colnt, "evUsrBrwLang")
            StrBrId = dsParams.Tables("SAM_tAdvDetl").Rows(0).Item("BrID")
            StrAdvId = dsParams.Tables("SAM_tAdvDetl").Rows(0).Item("AdvID")
            arrStr = objDAL.FnchkFlds(strUniqueid, StrBrId, StrAdvId)

            If arrStr(0) = "0" Then
                arrStr(0) = "0"
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V017", "PROCESS", objthedll.FNReadResource("V017", strLang, "MSG"), "")
            Else
                arrStr(0) = "-1"
            End If
            If arrStr(0) = "0" Then
                Strary(0) = "0"
            Else
                Strary(0) = "-1"
            End If
            Strary(1) = strerrmsg
            FnChkExists = Strary
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property
End Class
