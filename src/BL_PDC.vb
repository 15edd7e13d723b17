Imports System
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.DBNull
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.DAL_Loans.DAL_PDC
Imports WELNONO.BL_Loans.BL_PDC
Imports DAL_SAMCommon
Imports WELNONO.WELNONOGEN

''' <summary>
''' Validates a PDC record from the SAM_tPDC table in an XML message. StrRet(0) comes back as "-1"
''' when nothing was flagged, "0" when a check failed, or "1" when FnchkFlds raises a message; slot
''' 1 carries the message text. The record's branch is checked against the operator branch from the
''' TBLCONTROL table, then the product. The account is checked only if the product passed, and
''' FnchkFlds runs last. Status and message text sit in fields reset at each call, and ScrXmlSchema
''' and ScrXmlCaption must be set before calling.
''' </summary>
Public Class BL_PDC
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
    Dim objDAL As New WELNONO.DAL_Loans.DAL_PDC
    Dim objthedll As New StrManip
    Dim objXMLMsg As New clsXMLMessage
    Dim objTHEMEPROCBSGEN As New clsWELNONOGEN
    Dim strerrmsg As String
    Dim strLang As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Dim str As String

    ''' <summary>
    ''' Returns the shared StrRet field. Slot 0 is set at the end from strretval and the FnchkFlds
    ''' result.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Dim lang As String
        Try
            dsOM = New DataSet
            ' The instance keeps these fields between calls, so they are reset before any check
            ' runs.
            strretval = "-1"
            strerrmsg = ""
            StrRet(1) = ""

            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, ScrXmlSchema)

            ' Only row 0 of SAM_tPDC is read; a message without that row throws, and the exception
            ' is rethrown.
            Brid = dsOM.Tables("SAM_tPDC").Rows(0)("BrID")
            prdid = dsOM.Tables("SAM_tPDC").Rows(0)("PrdId")
            acctid = dsOM.Tables("SAM_tPDC").Rows(0)("AcctID")

            Dim strPrdFlag As String

            'Validation for valid branch...
            If dsOM.Tables("SAM_tPDC").Rows(0)("BrID") <> "" Then
                ' The branch is checked against OprBrId from the TBLCONTROL table rather than an
                ' entity variable, together with the evMnuId menu id.
                Dim objDALComm As New DAL_SAMCommon
                Dim evMnuId As String = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
                Dim OprBrId As String = dsOM.Tables("TBLCONTROL").Rows(0)("OprBrId")
                Dim Tbl As String = "SAM_tPDC"
                Dim attr As String = "BrID"
                Dim valid As Boolean = objDALComm.FnIsValidBrId(strunqid, Brid, OprBrId, evMnuId)
                If Not valid Then
                    StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, Tbl, attr)
                    ' A failed branch check is reported with resource V025, while product and
                    ' account failures use V002 in en-US.
                    strerrmsg1 = objthedll.FNReadResource("V025", lang, "MSG")
                    Dim strerrmsg2 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strerrmsg2, "")
                    ' The writes to StrLclRet are overwritten once FnchkFlds returns. The failure
                    ' is carried forward by strretval and StrRet(1).
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If
                Tbl = ""
                attr = ""
                StrMsgParam = ""
                strerrmsg1 = ""
            End If

            If dsOM.Tables("SAM_tPDC").Rows(0)("PrdId") <> "" Then
                ' Any value other than "-1" from FnPrdIDchk is a failed product check.
                retval = objDAL.FnPrdIDchk(strunqid, prdid)
                If retval <> "-1" Then
                    StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tPDC", "PrdID")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    Dim strerrmsg2 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strerrmsg2, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                    ' strPrdFlag is a local that starts as Nothing on each call. It is set only
                    ' when the product fails, which blocks the account check below.
                    strPrdFlag = "1"
                End If
            End If

            ' The empty Then branch means the account check runs only when the product check did
            ' not fail.
            If strPrdFlag = "1" Then
            ElseIf dsOM.Tables("SAM_tPDC").Rows(0)("AcctID") <> "" Then
                ' This account check takes four arguments: branch, product and account, plus the
                ' unique id.
                retval = objDAL.FnAcctIDchk(strunqid, Brid, prdid, acctid)
                If retval <> "-1" Then
                    StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tPDC", "AcctID")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    Dim strerrmsg2 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strerrmsg2, "")
                    StrLclRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    StrRet(1) = strerrmsg
                    strretval = "0"
                End If
            End If

            ' FnchkFlds always runs. Its message reaches StrRet(1) only if no earlier check
            ' failed.
            StrLclRet = objDAL.FnchkFlds(strunqid, Brid, acctid, prdid)
            If StrLclRet(0) = 1 And strretval = "-1" Then
                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                intretval = "-1"
            End If
            ' Example: the product check fails, so strPrdFlag is "1" and the account check is
            ' skipped. FnchkFlds then returns "1", but intretval becomes -1 because strretval is
            ' "0". StrRet(0) ends as "0" with the product message in StrRet(1).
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
        Finally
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
