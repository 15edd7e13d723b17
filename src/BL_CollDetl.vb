' Validates a collateral-detail request before it is saved. The request arrives as an XML message.
' Each field is checked through lookup calls in the loans data layer, and the result is a status
' code plus an XML error-message string. Each public function parses the message twice: once
' against the screen schema into ColnEntVar and dsOM, and again into a header table holding the
' operation tag, user, menu, time, language and branch. ScrXmlSchema and ScrXmlCaption should be
' set first, because the parse and the caption lookups for error text read them. In FnRecValdtn,
' slot 0 of the result array is "0" on a validation failure, and slot 1 holds the accumulated
' message XML.
Imports System
Imports System.Data
Imports System.Math
Imports WELNONO.DAL_Loans
Imports WELNONOFRW
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTXMLMessage
Imports TTDevEnvironment


Public Class BL_CollDetl
    ''' <summary>
    ''' Result array used by FnRecValdtn. The field itself is what gets returned, so a caller
    ''' keeping an earlier result sees it rewritten by the next call. Declared with (2), it has
    ''' slots 0 to 2.
    ''' </summary>
    Dim StrRet(2) As String
    Dim dsOM As DataSet
    Dim ColnEntVar() As Collection
    Dim objDAL As New DAL_CollatDet
    Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Dim objthedll As New FRW.TTDeveloper.StrManip
    ''' <summary>
    ''' Message XML that validation errors are appended to. Each public function resets it to the
    ''' empty element on entry.
    ''' </summary>
    Dim strerrmsg As String = "<ERRMSG></ERRMSG>"
    Dim _ScrXmlSchema As String
    Dim _ScrXmlCaption As String
    Dim intretval As Integer
    ''' <summary>
    ''' Outcome carried to the final step of FnRecValdtn. It is reset to "-1" on each call and set
    ''' to "0" only for an A or R operation that has neither a security code nor a collateral ID.
    ''' </summary>
    Dim strretval As String = "-1"
    Dim acctid, prid, brid As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    ''' <summary>
    ''' Last data-layer answer. For the DAL checks here, "-1" lets validation continue, and any
    ''' other value produces an error message, except in the branch check, which expects "True".
    ''' </summary>
    Dim retval As String

    ''' <summary>
    ''' Checks grid rows, then branch, product, account, security code or collateral ID, and delete
    ''' eligibility, in that order. It stops at the first failure with slot 0 = "0" and slot 1 =
    ''' message XML. Otherwise slot 0 ends as "1" or "-1", set at label Here, or "-1" taken directly
    ''' from FnSecTypeChk when a security code passes.
    ''' </summary>
    Public Function FnRecValdtn(ByVal XMLmsg As String) As String()
        Dim Coll_ID As Object
        Dim dsHdr As DataSet
        Dim dstemp As DataSet
        Dim intindex As Integer
        Dim objSAM As DAL_SAMCommon
        Dim filteValues As DataRow
        Dim strOprtn As Object
        Dim AssetType, Auditor, VehicleType, ArticleType, SecOwnerBrID, SecOwnerCusID As Object
        Dim SecCode As Object
        Dim usrID As Object
        Dim strBrwLng As Object
        Dim LoginBrID, mnuID As Object
        Dim StrMsgText As String
        Try
            strretval = "-1"
            strerrmsg = "<ERRMSG></ERRMSG>"
            dsOM = New DataSet
            dsHdr = New DataSet
            Dim StrRet1(2) As String
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            ' This second parse fills dsHdr with the ev* header fields (operation tag, user,
            ' menu, time, language, branch) read below.
            objXMLMsg.FuncGetXMLString(XMLmsg, dsHdr, dsOM, strerrmsg)
            Coll_ID = dsOM.Tables("LON_tCollatDetl").Rows(0)("Coll_ID")
            strOprtn = dsHdr.Tables(0).Rows(0)("evOprtnTag")
            filteValues = dsOM.Tables(0).Rows(0)
            SecCode = dsOM.Tables("LON_tCollatdetl").Rows(0)("SecCode")

            ' The user key passed to every DAL check joins user ID, menu ID and the request time
            ' with no separator, after removing spaces from the time. For example, "U1" + "M5" +
            ' "10 30" gives "U1M51030". FnRecValdn builds the key without removing spaces.
            usrID = dsHdr.Tables(0).Rows(0)("evUsrId") + dsHdr.Tables(0).Rows(0)("evMnuId") + Replace(dsHdr.Tables(0).Rows(0)("evDateTime"), " ", "")
            strBrwLng = dsHdr.Tables(0).Rows(0)("evUsrBrwLang")
            dstemp = New DataSet
            ' Only the NC, MC and GC operations check a grid. Its rows arrive as an XML string in
            ' TBLCONTROL and are parsed into dstemp.
            If strOprtn = "NC" Or strOprtn = "MC" Or strOprtn = "GC" Then
                dstemp = objthedll.FnXMLToDS(dsOM.Tables("TBLCONTROL").Rows(0)("ColtDetGrd_GrdXml"), "")
                For intindex = 0 To dstemp.Tables(0).Rows.Count - 1
                    AssetType = dstemp.Tables(0).Rows(intindex)("AssetType")
                    Auditor = dstemp.Tables(0).Rows(intindex)("AuditorName")
                    VehicleType = dstemp.Tables(0).Rows(intindex)("VehicleType")
                    ArticleType = dstemp.Tables(0).Rows(intindex)("ArticleType")
                    SecOwnerBrID = dstemp.Tables(0).Rows(intindex)("SecOwnerBrID")
                    SecOwnerCusID = dstemp.Tables(0).Rows(intindex)("SecOwnerCusID")
                    ' Each grid field is checked only when it is non-blank. The first rejected
                    ' field in the first failing row ends the call, with that field's screen
                    ' caption substituted into resource message V002.
                    If Trim(AssetType) <> "" Then
                        retval = objDAL.FnAssTypechk(usrID, AssetType)
                        If retval <> "-1" Then
                            StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tCollatDetl", "AssetType")
                            strerrmsg1 = objthedll.FNReadResource("V002", strBrwLng, "MSG")
                            StrMsgText = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                            strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", StrMsgText, "")
                            StrRet(0) = "0"
                            StrRet(1) = strerrmsg
                            Return StrRet
                        End If
                    End If
                    If Trim(Auditor) <> "" Then
                        retval = objDAL.FnAdvIDChk(usrID, Auditor)
                        If retval <> "-1" Then
                            StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tCollatDetl", "AuditorName")
                            strerrmsg1 = objthedll.FNReadResource("V002", strBrwLng, "MSG")
                            StrMsgText = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                            strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", StrMsgText, "")
                            StrRet(0) = "0"
                            StrRet(1) = strerrmsg
                            Return StrRet
                        End If
                    End If
                    If Trim(VehicleType) <> "" Then
                        retval = objDAL.FnVehDescrChk(usrID, VehicleType)
                        If retval <> "-1" Then
                            StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tCollatDetl", "VehicleType")
                            strerrmsg1 = objthedll.FNReadResource("V002", strBrwLng, "MSG")
                            StrMsgText = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                            strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", StrMsgText, "")
                            StrRet(0) = "0"
                            StrRet(1) = strerrmsg
                            Return StrRet
                        End If
                    End If
                    ' An ArticleType of "0" is treated like a blank and skipped, so such a row
                    ' never reaches FnarticleCodeChk.
                    If Trim(ArticleType) <> "" And ArticleType <> "0" Then
                        retval = objDAL.FnarticleCodeChk(usrID, ArticleType)
                        If retval <> "-1" Then
                            StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tCollatDetl", "ArticleType")
                            strerrmsg1 = objthedll.FNReadResource("V002", strBrwLng, "MSG")
                            StrMsgText = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                            strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", StrMsgText, "")
                            StrRet(0) = "0"
                            StrRet(1) = strerrmsg
                            Return StrRet
                        End If
                    End If
                    If Trim(SecOwnerBrID) <> "" Then
                        retval = objDAL.FnBrIDchk(usrID, SecOwnerBrID)
                        If retval <> "-1" Then
                            StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tCollatDetl", "SecOwnerBrID")
                            strerrmsg1 = objthedll.FNReadResource("V002", strBrwLng, "MSG")
                            StrMsgText = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                            strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", StrMsgText, "")
                            StrRet(0) = "0"
                            StrRet(1) = strerrmsg
                            Return StrRet
                        End If
                    End If
                    If Trim(SecOwnerCusID) <> "" Then
                        retval = objDAL.FnCustIdchk(usrID, SecOwnerCusID)
                        If retval <> "-1" Then
                            StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tCollatDetl", "SecOwnerCusID")
                            strerrmsg1 = objthedll.FNReadResource("V002", strBrwLng, "MSG")
                            StrMsgText = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                            strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", StrMsgText, "")
                            StrRet(0) = "0"
                            StrRet(1) = strerrmsg
                            Return StrRet
                        End If
                    End If
                Next
            End If

            acctid = dsOM.Tables(0).Rows(0)("AcctID")
            brid = dsOM.Tables(0).Rows(0)("BrID")
            prid = dsOM.Tables(0).Rows(0)("PrdId")
            LoginBrID = dsHdr.Tables(0).Rows(0)("evBrId")
            mnuID = dsHdr.Tables(0).Rows(0)("evMnuId")

            objSAM = New DAL_SAMCommon
            ' This check takes the login branch and menu as well as the request branch, and it
            ' passes only on the literal string "True".
            retval = objSAM.FnIsValidBrId(usrID, brid, LoginBrID, mnuID)
            If retval <> "True" Then
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V012", "VALIDATION", objthedll.FNReadResource("V012", strBrwLng, "MSG"), "")
                StrRet(1) = strerrmsg
                StrRet(0) = "0"
                Return StrRet
            End If


            retval = objDAL.FnPrdIDchk(usrID, prid)
            If retval <> "-1" Then
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V009", "VALIDATION", objthedll.FNReadResource("V009", strBrwLng, "MSG"), "")
                StrRet(1) = strerrmsg
                StrRet(0) = "0"
                Return StrRet
            End If
            ' The account check runs after the product check and also receives the operation tag,
            ' so a product failure (V009) is reported before any account failure (V015).
            retval = objDAL.FnAcctIDchk(usrID, brid, prid, acctid, strOprtn)
            If retval <> "-1" Then
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V015", "VALIDATION", objthedll.FNReadResource("V015", strBrwLng, "MSG"), "")
                StrRet(1) = strerrmsg
                StrRet(0) = "0"
                Return StrRet
            End If
            'fn validate 
            If SecCode <> "" Then
                ' Only one of three branches runs. A security code takes priority over a
                ' collateral ID, and the A/R default applies only when both are empty.
                StrRet1 = objDAL.FnSecTypeChk(usrID, SecCode)
                If StrRet1(0) <> "-1" Then
                    StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tCollatDetl", "SecCode")
                    strerrmsg1 = objthedll.FNReadResource("V002", strBrwLng, "MSG")
                    StrMsgText = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", StrMsgText, "")
                    StrRet(0) = "0"
                    StrRet(1) = strerrmsg
                    Return StrRet
                Else
                    ' On success the result from FnSecTypeChk is returned as is, so element 0 is
                    ' "-1". A delete goes on to its own check below.
                    StrRet(1) = StrRet1(1)
                    StrRet(0) = StrRet1(0)
                    If strOprtn <> "D" Then Return StrRet
                End If
            ElseIf Coll_ID <> "" Then
                ' If the collateral-ID check returns "-1", control jumps to Here. For a non-delete
                ' operation strretval is still "-1" at that point, so the call returns "-1".
                retval = objDAL.FnKeyfldExist(usrID, Coll_ID)
                If retval = "-1" Then
                    GoTo Here
                Else
                    ' Unlike the caption-based messages above, this V002 text has " Security ID"
                    ' appended directly.
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", objthedll.FNReadResource("V002", strBrwLng, "MSG") + " Security ID", "")
                    StrRet(0) = "0"
                    StrRet(1) = strerrmsg
                    Return StrRet
                End If
            ElseIf strOprtn = "A" Or strOprtn = "R" Then
                ' For example, operation "A" with empty SecCode and Coll_ID sets "0" here, so the
                ' final step returns "1". Operation "M" in the same case keeps "-1" and returns
                ' "-1".
                strretval = "0"
            End If
Here:
            ' A delete always ends with FncollatAppChk on branch, product and account, whatever
            ' value strretval was left with. Slot 0 becomes "1" when that check returns anything
            ' other than "-1".
            If strOprtn = "D" Then
                strretval = objDAL.FncollatAppChk(usrID, brid, prid, acctid)
                If strretval <> "-1" Then
                    StrRet(0) = "1"
                Else
                    StrRet(0) = "-1"
                End If
                StrRet(1) = strerrmsg
                Return StrRet
            Else
                If strretval <> "-1" Then
                    StrRet(0) = "1"
                Else
                    StrRet(0) = "-1"
                End If
                StrRet(1) = strerrmsg
                Return StrRet
            End If
        Catch ex As Exception
            ' The exception is rethrown unchanged, so a parse or data-layer failure reaches the
            ' caller as an exception rather than as a "0" result.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' A lighter check on the collateral ID alone. It fails only when FnKeyfldExist does not return
    ''' "-1" and TBLCONTROL's CollExists flag is not "N". On failure it returns the DAL answer in
    ''' slot 0 and message V002 plus " CollID". Otherwise slot 0 is "-1" and slot 1 is XML rebuilt
    ''' by FuncSetXMLString from the parsed collections.
    ''' </summary>
    Public Function FnRecValdn(ByVal XMLmsg As String) As String()
        Try
            Dim dssecTemp As New DataSet
            ' A local array, unlike the shared field that FnRecValdtn returns, so each call gets a
            ' fresh result.
            Dim StrRet(2) As String
            StrRet(0) = "-1"
            strerrmsg = "<ERRMSG></ERRMSG>"
            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            objXMLMsg.FuncGetXMLString(XMLmsg, dssecTemp, dsOM, strerrmsg)
            Dim strOprtn, Coll_ID, CollExists As Object
            strOprtn = dssecTemp.Tables(0).Rows(0)("evOprtnTag")
            Coll_ID = dsOM.Tables("LON_tCollatDetl").Rows(0)("Coll_ID")
            CollExists = dsOM.Tables("TBLCONTROL").Rows(0)("CollExists")
            Dim usrID As Object = dssecTemp.Tables(0).Rows(0)("evUsrId") + dssecTemp.Tables(0).Rows(0)("evMnuId") + dssecTemp.Tables(0).Rows(0)("evDateTime")
            Dim strBrwLng As Object
            strBrwLng = dssecTemp.Tables(0).Rows(0)("evUsrBrwLang")

            retval = objDAL.FnKeyfldExist(usrID, Coll_ID)
            ' Example: a DAL answer of "1" with CollExists "N" still passes, while the same answer
            ' with any other flag value fails.
            If retval <> "-1" And CollExists <> "N" Then
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", objthedll.FNReadResource("V002", strBrwLng, "MSG") + " CollID", "")
                StrRet(0) = retval
                StrRet(1) = strerrmsg
                Return StrRet
            Else
                StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, strerrmsg)
                StrRet(0) = "-1"
                Return StrRet
            End If

        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Schema passed to the first FuncGetXMLString parse in both functions. Set it before calling
    ''' either one.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
    ''' <summary>
    ''' Caption source that FnReadCaption reads to name the failing field in V002 messages. Only
    ''' FnRecValdtn uses it.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property

End Class
