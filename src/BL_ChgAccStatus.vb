Imports WELNONOFRW.FRW.TTDeveloper.StrManip
Imports WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage

''' <summary>
''' Validates one LON_tInstEnt row from an XML message: branch, product and account checks add V002
''' messages, then FnchkFlds decides between statuses "-1" and "1".
''' </summary>
Public Class BL_ChgAccStatus
    Dim IntResult As Integer
    Dim StrRet(2), StrLclRet(2) As String
    Dim dsOM As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim strerrmsg As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Dim str As String
    Dim acctid, prdid, Brid As String
    Dim retval As String
    ''' <summary>
    ''' Holds "0" once any branch, product or account check fails; reset to "-1" at the start of
    ''' each call.
    ''' </summary>
    Dim strretval As String = "-1"
    Dim intretval As Integer
    Dim stropbrid As String
    Dim strmnuid As String

    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objDAL As New WELNONO.DAL_Loans.DAL_ChgAccStatus
    Dim ObjDALComm As New DAL_SAMCommon
    Private objBSGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    ''' <summary>
    ''' The struserrole argument is replaced by the message's evJobRole before use, and being ByVal
    ''' the caller's value stays unchanged. Returns StrRet: (0) "0" on any failed check, "1" when
    ''' all pass and FnchkFlds reports 1, otherwise "-1".
    ''' </summary>
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String, ByVal struserrole As String) As String()
        Try
            Dim blnValidBrId As Boolean
            Dim dstemp As New DataSet
            strretval = "-1"
            strerrmsg = ""
            StrRet(1) = ""
            dsOM = New DataSet
            'Retrive the structure of the xml file view the schema 
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            ' Only the first row is read; an absent row raises an exception that the Catch
            ' rethrows.
            Brid = dsOM.Tables("LON_tInstEnt").Rows(0).Item("BrID")
            acctid = dsOM.Tables("LON_tInstEnt").Rows(0).Item("AcctID")
            prdid = dsOM.Tables("LON_tInstEnt").Rows(0).Item("PrdId")

            Dim OprBrId As String
            Dim strUsrBrwLang As String
            Dim strCntrlEntity, strCntrlField As String
            '****Read Operating BranchId
            stropbrid = objBSGen.FnRtnEntColValue(ColnEntVar, "evBrId")
            strmnuid = objBSGen.FnRtnEntColValue(ColnEntVar, "evMnuId")

            Dim strLang As String
            Dim StrOperationTag As Object
            Dim dstempnew As New DataSet

            ' A second parse fills dstempnew, whose first table supplies the operation tag and job
            ' role.
            objXMLMsg.FuncGetXMLString(XMLmsg, dstempnew, dsOM, strerrmsg)

            StrOperationTag = dstempnew.Tables(0).Rows(0).Item("evOprtnTag")
            struserrole = dstempnew.Tables(0).Rows(0).Item("evJobRole")

            ' Users in the "EDPCLRK" role, and rows with an empty BrID, skip the branch check. The
            ' operating branch compared comes from the evBrId entity variable.
            If dsOM.Tables("LON_tInstEnt").Rows(0).Item("BrID") <> "" And struserrole <> "EDPCLRK" Then
                '****Check For Valid Branch
                blnValidBrId = ObjDALComm.FnIsValidBrId(strunqid, Brid, stropbrid, strmnuid)
                If blnValidBrId = False Then
                    ' Setting retval to "0" makes the following test always true, so an invalid
                    ' branch always adds its message.
                    retval = "0"
                    If retval <> "-1" Then
                        StrMsgParam = FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "BrID")
                        ' All three messages are read in "en-US" regardless of the user's browser
                        ' language.
                        strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                        Dim strMsg = FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsg, "")
                        StrRet(1) = strerrmsg
                        StrRet(0) = "0"
                        strretval = "0"
                    End If
                Else
                    retval = "-1"
                End If

            End If

            If dsOM.Tables("LON_tInstEnt").Rows(0).Item("PrdId") <> "" Then
                ' Any result except "-1" is a failure, adding V002 with the PrdID caption.
                retval = objDAL.FnPrdIDchk(strunqid, prdid)
                If retval <> "-1" Then
                    StrMsgParam = FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "PrdID")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    Dim strMsg = FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsg, "")
                    StrRet(1) = strerrmsg
                    StrRet(0) = "0"
                    strretval = "0"
                End If
            End If

            If dsOM.Tables("LON_tInstEnt").Rows(0).Item("AcctID") <> "" Then

                ' The account check receives branch, product, operation tag and job role along
                ' with the account ID; any result except "-1" adds V002.
                retval = objDAL.FnAcctIDchk(strunqid, Brid, prdid, acctid, StrOperationTag, struserrole)
                If retval <> "-1" Then
                    StrMsgParam = FnReadCaption(_ScrXmlCaption, "LON_tInstEnt", "AcctID")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    Dim strMsg = FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsg, "")
                    StrRet(1) = strerrmsg
                    StrRet(0) = "0"
                    strretval = "0"
                End If
            End If
            'Fncall of the function to check whether the primary keys exist are not
            StrLclRet = objDAL.FnchkFlds(strunqid, Brid, acctid, prdid, StrOperationTag, struserrole)
            ' FnchkFlds counts only when no earlier check failed; StrRet(1) is then still the
            ' empty string set at the start, so taking FnchkFlds's message loses nothing.
            If StrLclRet(0) = 1 And strretval = "-1" Then
                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                intretval = "-1"
            End If

            ' Example: all checks pass and FnchkFlds returns 1, giving "1"; FnchkFlds returns 0,
            ' giving "-1"; a failed product check gives "0" whatever FnchkFlds said.
            If intretval = "-1" And strretval = "-1" Then
                StrRet(0) = "-1"
            ElseIf intretval = "1" And strretval = "-1" Then
                StrRet(0) = "1"
            Else
                StrRet(0) = "0"
            End If
            ' StrRet is a field, so the returned array is the same object on each call of this
            ' instance.
            FnRecValdtn = StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function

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
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
End Class
