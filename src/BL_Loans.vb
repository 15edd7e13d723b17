' Validates one SAM_tPDC record carried in an XML message and reports the outcome as a two-part
' string array. Three classes hold identical logic and differ only in the data-access object they
' create. FnRecValdtn loads the XML into a DataSet using ScrXmlSchema. It then runs a branch
' check, a product check and an account check, each adding a coded message to one growing text,
' and finally calls FnchkFlds. Callers should set ScrXmlSchema and ScrXmlCaption first, since
' parsing and message captions read them.
Imports WELNONO.DAL_Loans
Imports System.Data.OleDb
Imports System.Math
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.WELNONOGEN
Imports WELNONOFRW.FRW.TTXMLTools
#Region "ProductCode"
''' <summary>
''' Each instance keeps its parse results and messages in fields, so one call at a time per instance
''' keeps the returned pair coherent.
''' </summary>
Public Class BL_PDCCancel_CCC
    Dim IntResult As Integer
    ''' <summary>
    ''' Index 0 receives the outcome code and index 1 the message text; only those two slots are
    ''' used. This array itself is returned, so a later call on the same instance changes the pair
    ''' an earlier caller still holds.
    ''' </summary>
    Dim StrRet(2) As String
    ''' <summary>
    ''' Each failing check writes a scratch pair here, but FnchkFlds replaces the whole array before
    ''' it is read.
    ''' </summary>
    Dim StrLclRet(2) As String
    Dim acctid As String
    Dim prdid As String
    Dim Brid As String
    Dim retval As String
    ''' <summary>
    ''' strretval, strerrmsg and the other fields live as long as the instance; FnRecValdtn empties
    ''' strretval, strerrmsg and StrRet(1) first, so a "0" or a message never reaches the next call.
    ''' </summary>
    Dim strretval As String = "-1"
    Dim intretval As Integer
    Dim dsOM As DataSet
    Dim dshdr As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    ''' <summary>
    ''' Supplies FnPrdIDchk, FnAcctIDchk and FnchkFlds, whose results drive every decision after the
    ''' branch check.
    ''' </summary>
    Dim objDAL As New DAL_PDCCancel_CCC
    Dim objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim strerrmsg As String
    Dim strLang As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    ''' <summary>
    ''' Returns StrRet with index 0 set to "0" when the branch, product or account check failed, "1"
    ''' when none failed and FnchkFlds reported 1, and "-1" otherwise. Index 1 carries the appended
    ''' validation messages or FnchkFlds' text.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()

        Dim strPrdFlag As String

        Try
            dsOM = New DataSet
            strretval = "-1"
            strerrmsg = ""
            StrRet(1) = ""
            ' Fills dsOM and ColnEntVar from the XML message against ScrXmlSchema; every later
            ' lookup depends on the SAM_tPDC and TBLCONTROL tables this produces.
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            ' Only row 0 is read, so a message with several SAM_tPDC rows is validated by its
            ' first row alone. If the table has no rows, this throws and the exception leaves
            ' through the Catch.
            Brid = dsOM.Tables("SAM_tPDC").Rows(0)("BrID")
            prdid = dsOM.Tables("SAM_tPDC").Rows(0)("PrdId")
            acctid = dsOM.Tables("SAM_tPDC").Rows(0)("AcctID")
            '' Branch Validation
            If dsOM.Tables("SAM_tPDC").Rows(0)("BrID") <> "" Then
                Dim objSAMDAL As New DAL_SAMCommon
                Dim strOp As String
                ' The branch check needs the event menu id from the entity collection and the
                ' operator's branch from TBLCONTROL. A non-empty BrID therefore also requires a
                ' TBLCONTROL row.
                Dim strEvent As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
                strOp = dsOM.Tables("TBLCONTROL").Rows(0)("OprBrId")
                Dim tblNme As String
                Dim fldName As String
                Dim strLngId As String
                Dim blnret As Boolean
                tblNme = "SAM_tPDC"
                fldName = "BrID"
                ' A False result adds message V025, worded with the screen caption for
                ' SAM_tPDC.BrID, and marks the record failed through strretval = "0".
                blnret = objSAMDAL.FnIsValidBrId(strunqid, Brid, strOp, strEvent)
                If blnret = False Then
                    StrMsgParam = objXMLMsg.FnReadCaption(_ScrXmlCaption, tblNme, fldName)
                    strerrmsg1 = objthedll.FNReadResource("V025", strLngId, "MSG")
                    Dim Msg As String = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    ' FuncAppendMessage receives the text built so far, so each failure adds to
                    ' the same message rather than replacing it.
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", Msg, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If
                ' Resets the shared caption and resource holders once the branch step is done; the
                ' product and account steps assign them afresh.
                tblNme = ""
                fldName = ""
                StrMsgParam = ""
                strerrmsg1 = ""
            End If
            If dsOM.Tables("SAM_tPDC").Rows(0)("PrdId") <> "" Then
                ' The DAL signals a valid product with "-1"; any other return is treated as a
                ' failure and produces message V002.
                retval = objDAL.FnPrdIDchk(strunqid, prdid)
                If retval <> "-1" Then
                    StrMsgParam = objXMLMsg.FnReadCaption(ScrXmlCaption, "SAM_tPDC", "PrdID")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    Dim Msg As String = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", Msg, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                    ' Records the product failure so the account check below is skipped. A bad
                    ' product and a bad account therefore yield only the product's V002 message.
                    strPrdFlag = "1"
                End If
            End If
            ' The empty Then branch makes the account check run only when the product check did
            ' not fail.
            If strPrdFlag = "1" Then
            ElseIf dsOM.Tables("SAM_tPDC").Rows(0)("AcctID") <> "" Then
                ' The account is checked in the context of the branch and product just read, and
                ' "-1" again means it passed.
                retval = objDAL.FnAcctIDchk(strunqid, Brid, prdid, acctid)
                If retval <> "-1" Then
                    StrMsgParam = objXMLMsg.FnReadCaption(ScrXmlCaption, "SAM_tPDC", "AcctID")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    Dim Msg As String = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", Msg, "")
                    StrLclRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    StrRet(1) = strerrmsg
                    strretval = "0"
                End If
            End If
            ' Runs even when earlier checks failed. Index 0 of its result is compared numerically,
            ' so "1" matches 1.
            StrLclRet = objDAL.FnchkFlds(strunqid, Brid, acctid, prdid)
            If StrLclRet(0) = 1 And strretval = "-1" Then
                ' StrRet(1) takes FnchkFlds' text only when no branch, product or account check
                ' above failed, so their messages still reach the caller.
                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                intretval = "-1"
            End If
            ' Example: branch valid, product returns "-1", account returns "-1" and FnchkFlds
            ' returns "1" gives "1". If the product check returned anything else, strretval is
            ' "0", intretval falls to -1 and the result is "0".
            If intretval = "-1" And strretval = "-1" Then
                StrRet(0) = "-1"
            ElseIf intretval = "1" And strretval = "-1" Then
                StrRet(0) = "1"
            Else
                StrRet(0) = "0"
            End If
            Return StrRet

        Catch ex As Exception
            ' Rethrows the original exception with its stack intact; no partial StrRet is returned
            ' on failure.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Caption source passed to FnReadCaption to name the failing field in the message text.
    ''' </summary>
    Private _ScrXmlCaption As String
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property

    ''' <summary>
    ''' Schema passed to FuncGetXMLString when parsing the incoming message.
    ''' </summary>
    Private _ScrXmlSchema As String
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
    Dim str As String


End Class
''' <summary>
''' Same validation flow as BL_PDCCancel_CCC, with DAL_PDCScreen supplying the product, account and
''' field checks.
''' </summary>
Public Class BL_PDCScreen
    Dim IntResult As Integer
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim acctid As String
    Dim prdid As String
    Dim Brid As String
    Dim retval As String
    Dim strretval As String = "-1"
    Dim intretval As Integer
    Dim dsOM As DataSet
    Dim dshdr As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim objDAL As New DAL_PDCScreen
    Dim objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim strerrmsg As String
    Dim strLang As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    ''' <summary>
    ''' Produces the same "0", "1" or "-1" code in index 0 and the appended message text in index 1
    ''' as the cancel variant.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()

        Dim strPrdFlag As String

        Try
            dsOM = New DataSet
            strretval = "-1"
            strerrmsg = ""
            StrRet(1) = ""
            ' Parsing must succeed before any row access, because the SAM_tPDC values below come
            ' from dsOM.
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            Brid = dsOM.Tables("SAM_tPDC").Rows(0)("BrID")
            prdid = dsOM.Tables("SAM_tPDC").Rows(0)("PrdId")
            acctid = dsOM.Tables("SAM_tPDC").Rows(0)("AcctID")
            '' Branch Validation
            If dsOM.Tables("SAM_tPDC").Rows(0)("BrID") <> "" Then
                Dim objSAMDAL As New DAL_SAMCommon
                Dim strOp As String
                Dim strEvent As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
                strOp = dsOM.Tables("TBLCONTROL").Rows(0)("OprBrId")
                Dim tblNme As String
                Dim fldName As String
                Dim strLngId As String
                Dim blnret As Boolean
                tblNme = "SAM_tPDC"
                fldName = "BrID"
                ' An invalid branch adds V025 and sets strretval to "0", which forces the final
                ' code to "0" whatever FnchkFlds returns.
                blnret = objSAMDAL.FnIsValidBrId(strunqid, Brid, strOp, strEvent)
                If blnret = False Then
                    StrMsgParam = objXMLMsg.FnReadCaption(_ScrXmlCaption, tblNme, fldName)
                    strerrmsg1 = objthedll.FNReadResource("V025", strLngId, "MSG")
                    Dim Msg As String = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", Msg, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If
                tblNme = ""
                fldName = ""
                StrMsgParam = ""
                strerrmsg1 = ""
            End If
            If dsOM.Tables("SAM_tPDC").Rows(0)("PrdId") <> "" Then
                ' Any value other than "-1" from DAL_PDCScreen counts as an invalid product.
                retval = objDAL.FnPrdIDchk(strunqid, prdid)
                If retval <> "-1" Then
                    StrMsgParam = objXMLMsg.FnReadCaption(ScrXmlCaption, "SAM_tPDC", "PrdID")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    Dim Msg As String = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", Msg, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                    strPrdFlag = "1"
                End If
            End If
            ' The account lookup is skipped after a product failure, keeping only one V002
            ' message.
            If strPrdFlag = "1" Then
            ElseIf dsOM.Tables("SAM_tPDC").Rows(0)("AcctID") <> "" Then
                retval = objDAL.FnAcctIDchk(strunqid, Brid, prdid, acctid)
                If retval <> "-1" Then
                    StrMsgParam = objXMLMsg.FnReadCaption(ScrXmlCaption, "SAM_tPDC", "AcctID")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    Dim Msg As String = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", Msg, "")
                    StrLclRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    StrRet(1) = strerrmsg
                    strretval = "0"
                End If
            End If
            ' This replaces StrLclRet; a result of 1 overwrites StrRet(1) only when no check above
            ' failed, so their messages are kept.
            StrLclRet = objDAL.FnchkFlds(strunqid, Brid, acctid, prdid)
            If StrLclRet(0) = 1 And strretval = "-1" Then
                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                intretval = "-1"
            End If
            ' The code is "-1" only when every check passed and FnchkFlds did not return 1.
            If intretval = "-1" And strretval = "-1" Then
                StrRet(0) = "-1"
            ElseIf intretval = "1" And strretval = "-1" Then
                StrRet(0) = "1"
            Else
                StrRet(0) = "0"
            End If
            Return StrRet

        Catch ex As Exception
            ' Rethrows unchanged, leaving handling to the caller.
            Throw
        End Try
    End Function

    Private _ScrXmlCaption As String
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property

    Private _ScrXmlSchema As String
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
    Dim str As String


End Class
''' <summary>
''' Same validation flow again, backed by DAL_PDCScreen_CCC.
''' </summary>
Public Class BL_PDCScreen_CCC
    Dim IntResult As Integer
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim acctid As String
    Dim prdid As String
    Dim Brid As String
    Dim retval As String
    Dim strretval As String = "-1"
    Dim intretval As Integer
    Dim dsOM As DataSet
    Dim dshdr As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim objDAL As New DAL_PDCScreen_CCC
    Dim objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim strerrmsg As String
    Dim strLang As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    ''' <summary>
    ''' Fields are reset at the start of each call, but StrRet(0) is always reassigned at the end,
    ''' so only index 1 needed clearing.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()

        Dim strPrdFlag As String

        Try
            dsOM = New DataSet
            strretval = "-1"
            strerrmsg = ""
            StrRet(1) = ""
            ' The schema set through ScrXmlSchema governs how this XML is loaded into dsOM.
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            Brid = dsOM.Tables("SAM_tPDC").Rows(0)("BrID")
            prdid = dsOM.Tables("SAM_tPDC").Rows(0)("PrdId")
            acctid = dsOM.Tables("SAM_tPDC").Rows(0)("AcctID")
            '' Branch Validation
            If dsOM.Tables("SAM_tPDC").Rows(0)("BrID") <> "" Then
                Dim objSAMDAL As New DAL_SAMCommon
                Dim strOp As String
                Dim strEvent As String = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
                strOp = dsOM.Tables("TBLCONTROL").Rows(0)("OprBrId")
                Dim tblNme As String
                Dim fldName As String
                Dim strLngId As String
                Dim blnret As Boolean
                tblNme = "SAM_tPDC"
                fldName = "BrID"
                ' The operator branch and event id decide validity, not the branch code alone.
                blnret = objSAMDAL.FnIsValidBrId(strunqid, Brid, strOp, strEvent)
                If blnret = False Then
                    StrMsgParam = objXMLMsg.FnReadCaption(_ScrXmlCaption, tblNme, fldName)
                    strerrmsg1 = objthedll.FNReadResource("V025", strLngId, "MSG")
                    Dim Msg As String = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", Msg, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If
                tblNme = ""
                fldName = ""
                StrMsgParam = ""
                strerrmsg1 = ""
            End If
            If dsOM.Tables("SAM_tPDC").Rows(0)("PrdId") <> "" Then
                ' The product check runs only for a non-empty PrdId; an empty one skips it and
                ' leaves the account check free to run.
                retval = objDAL.FnPrdIDchk(strunqid, prdid)
                If retval <> "-1" Then
                    StrMsgParam = objXMLMsg.FnReadCaption(ScrXmlCaption, "SAM_tPDC", "PrdID")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    Dim Msg As String = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", Msg, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                    strPrdFlag = "1"
                End If
            End If
            ' An empty AcctID also skips the account lookup, so neither the product nor the
            ' account step can fail on empty input.
            If strPrdFlag = "1" Then
            ElseIf dsOM.Tables("SAM_tPDC").Rows(0)("AcctID") <> "" Then
                retval = objDAL.FnAcctIDchk(strunqid, Brid, prdid, acctid)
                If retval <> "-1" Then
                    StrMsgParam = objXMLMsg.FnReadCaption(ScrXmlCaption, "SAM_tPDC", "AcctID")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    Dim Msg As String = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", Msg, "")
                    StrLclRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    StrRet(1) = strerrmsg
                    strretval = "0"
                End If
            End If
            ' This replaces StrLclRet; a result of 1 overwrites StrRet(1) only when no check above
            ' failed, so their messages are kept.
            StrLclRet = objDAL.FnchkFlds(strunqid, Brid, acctid, prdid)
            If StrLclRet(0) = 1 And strretval = "-1" Then
                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                intretval = "-1"
            End If
            ' Any failure recorded in strretval wins over FnchkFlds' result.
            If intretval = "-1" And strretval = "-1" Then
                StrRet(0) = "-1"
            ElseIf intretval = "1" And strretval = "-1" Then
                StrRet(0) = "1"
            Else
                StrRet(0) = "0"
            End If
            Return StrRet

        Catch ex As Exception
            ' Rethrows without adding context.
            Throw
        End Try
    End Function

    Private _ScrXmlCaption As String
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property

    ''' <summary>
    ''' Read at parse time; changing it between calls changes how the next message is loaded.
    ''' </summary>
    Private _ScrXmlSchema As String
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
    Dim str As String


End Class
#End Region
