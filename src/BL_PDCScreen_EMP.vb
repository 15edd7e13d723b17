' Checks one record parsed from an XML message and returns a two-slot status and message array.
' FnRecValdtn parses the message into dsOM and ColnEntVar using ScrXmlSchema. It then checks the
' BrID, PrdId and AcctID of the first SAM_tPDC row in that order, and each failed check adds a
' captioned validation message. A final DAL_PDCScreen_EMP field check chooses between the two
' passing statuses. The parsed data, messages and result array are class fields, so calls on one
' instance overwrite each other's results.
Imports Microsoft.VisualBasic.Collection
Imports WELNONO.DAL_Loans
Public Class BL_PDCScreen_EMP
    '-----------------------------------------------------------------------
    '------------------- variables used for this class ---------------------
    '-----------------------------------------------------------------------
    Dim IntResult As Integer
    ''' <summary>
    ''' Result handed back to the caller. Slot 0 holds the status: "-1" when every check passed, "1"
    ''' when every check passed and FnchkFlds answered "1", and "0" when a check failed. Slot 1
    ''' holds the message text. Because this is a field, every call returns the same array object,
    ''' so a caller that keeps it sees the next call's values.
    ''' </summary>
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim acctid As String
    Dim prdid As String
    Dim Brid As String
    Dim retval As String
    ''' <summary>
    ''' Set back to "-1" (with strerrmsg and StrRet(1) emptied) at the start of each FnRecValdtn
    ''' call and set to "0" by a failed check, so one call's failure never reaches the next.
    ''' </summary>
    Dim strretval As String = "-1"
    Dim intretval As Integer
    ''' <summary>
    ''' Refilled by the parse on each call; the checks read only row 0 of its SAM_tPDC and
    ''' TBLCONTROL tables.
    ''' </summary>
    Dim dsOM As DataSet
    Dim dshdr As DataSet
    Dim colParam As Collection
    ''' <summary>
    ''' Entity values taken from the XML message by the parse; the branch check reads the menu ID
    ''' "evMnuId" from them.
    ''' </summary>
    Dim ColnEntVar() As Collection
    Dim objDAL As New WELNONO.DAL_Loans.DAL_PDCScreen_EMP
    Dim objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objTHEMEPROCBSGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN

    Dim strerrmsg As String
    Dim strLang As String
    '----- the longer notations with the namespaces are used to 
    '--------- avoid confusion with other dlls used for this project
    Dim StrMsgParam As String
    Dim strerrmsg1 As String

    ''' <summary>
    ''' Schema handed to the parser and caption XML used to name fields in messages; FnRecValdtn
    ''' reads both on every call, so they are set through the properties beforehand.
    ''' </summary>
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Dim str As String


    '-----------------------------------------------------------------------
    '------------------- functions used for this class ---------------------
    '-----------------------------------------------------------------------
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Dim strPrdFlag As String
        Try

            dsOM = New DataSet
            strretval = "-1"
            strerrmsg = ""
            StrRet(1) = ""

            ' Parsing comes first because every later step reads dsOM and ColnEntVar. If a message
            ' has no SAM_tPDC row, the next lines throw and the Catch block rethrows the exception
            ' to the caller unchanged.
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            Brid = dsOM.Tables("SAM_tPDC").Rows(0).Item("BrID")
            prdid = dsOM.Tables("SAM_tPDC").Rows(0).Item("PrdId")
            acctid = dsOM.Tables("SAM_tPDC").Rows(0).Item("AcctID")
            ' The branch check runs only for a non-empty BrID. It tests BrID against the operating
            ' branch from TBLCONTROL and the menu ID, and a False answer adds message V025 with
            ' the BrID caption.
            If dsOM.Tables("SAM_tPDC").Rows(0).Item("BrID") <> "" Then
                Dim objDALSAMCommon As New DAL_SAMCommon
                Dim strMnuId As String = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
                Dim strOprBrId, strtable, strcolumn, strLngCode As String
                strOprBrId = dsOM.Tables("TBLCONTROL").Rows(0).Item("OprBrId")
                strtable = "SAM_tPDC"
                strcolumn = "BrID"
                Dim Isvalidbrid As Boolean = objDALSAMCommon.FnIsValidBrId(strunqid, Brid, strOprBrId, strMnuId)
                If Not Isvalidbrid Then
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strtable, strcolumn)
                    strerrmsg1 = objthedll.FNReadResource("V025", strLngCode, "MSG")
                    Dim strassgmsgparam As String = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    ' The returned text replaces strerrmsg, so each later failing check in this
                    ' call builds on the messages already gathered.
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strassgmsgparam, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If

                strtable = ""
                strcolumn = ""
                StrMsgParam = ""
                strerrmsg1 = ""
            End If

            If dsOM.Tables("SAM_tPDC").Rows(0).Item("PrdId") <> "" Then

                ' Only a return of "-1" passes. Any other value, such as "0", adds V002 with the
                ' PrdID caption, read in the fixed culture "en-US".
                retval = objDAL.FnPrdIDchk(strunqid, prdid)
                If retval <> "-1" Then

                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tPDC", "PrdID") 'getting the caption 
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    Dim strassgmsgparam As String = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strassgmsgparam, "")

                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                    ' This flag makes the account check below be skipped, so a bad product yields
                    ' only the product message.
                    strPrdFlag = "1"  ''''29/06/2009
                End If
            End If


            ' strPrdFlag starts as Nothing and is set only by a failed product check. For example,
            ' an empty PrdId or a passing product both lead on to the account check.
            If strPrdFlag = "1" Then
                '''''29/06/2009
            Else
                If dsOM.Tables("SAM_tPDC").Rows(0).Item("AcctID") <> "" Then

                    ' The account is checked together with the parsed branch and product. As with
                    ' the product, only "-1" passes; otherwise V002 with the AcctID caption is
                    ' appended.
                    retval = objDAL.FnAcctIDchk(strunqid, Brid, prdid, acctid)
                    If retval <> "-1" Then

                        StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tPDC", "AcctID") 'getting the caption 

                        strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                        Dim strassgmsgparam As String = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strassgmsgparam, "")
                        StrLclRet(1) = strerrmsg
                        StrLclRet(0) = "0"

                        StrRet(1) = strerrmsg
                        strretval = "0"
                    End If
                End If
            End If
            ''1. Check Branch Exists or not
            StrLclRet = objDAL.FnchkFlds(strunqid, Brid, acctid, prdid)
            ' When FnchkFlds returns "1" in its first slot and no check above failed, its message
            ' replaces StrRet(1).
            If StrLclRet(0) = 1 And strretval = "-1" Then
                ' For example, if all checks pass and FnchkFlds returns {"1", msg}, StrRet becomes
                ' {"1", msg}. Any other first slot leaves StrRet(1) as "" with status "-1".
                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                intretval = "-1"
            End If
            ' A failed check (strretval "0") wins whatever FnchkFlds said. A failed product check
            ' with FnchkFlds returning "1" still yields {"0", V002 message}.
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
        End Try
    End Function

    ''' <summary>
    ''' Caption XML from which FnReadCaption takes the SAM_tPDC column captions put into messages.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property

    ''' <summary>
    ''' Schema passed to FuncGetXMLString each time FnRecValdtn parses a message.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

End Class
