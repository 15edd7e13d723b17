' Validates a letter-of-credit entry message from the screen before it is saved. FnRecValdtn
' parses the XML message twice. One pass uses the screen schema and fills dsOM and ColnEntVar; the
' other fills an event header set. It then checks the branch, product and account on the first
' LON_tLCCreation row through the data-access objects. Each failed check appends a V002 validation
' message built from that field's caption and a resource text. ScrXmlSchema and ScrXmlCaption
' should be set before the call, because the parse and the captions read them.
Imports System.Data
Imports TTDataAccess
Imports WELNONO.DAL_Loans
Imports WELNONO.WELNONOGEN
Imports WELNONOFRW
Imports WELNONOFRW.FRW

Public Class BL_Letterofcreditentry

    Dim IntResult As Integer
    Dim StrRet(2), StrLclRet(2) As String 'Variable to return values to XML Dataset function
    ''' <summary>
    ''' Holds the screen data parsed with ScrXmlSchema and is replaced with a new DataSet on every
    ''' call.
    ''' </summary>
    Dim dsOM As DataSet
    Dim colParam As Collection
    ''' <summary>
    ''' Read after the schema parse to get the event branch and menu ids.
    ''' </summary>
    Dim ColnEntVar() As Collection
    Dim ObjDALComm As New DAL_SAMCommon()
    Dim objDAL As New WELNONO.DAL_Loans.DAL_Letterofcreditentry()
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objbnksysgen As New WELNONO.WELNONOGEN.clsWELNONOGEN()
    Dim objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip()
    Dim strerrmsg As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    Private _ScrXmlSchema As String
    Private _scrxmlcaption As String

    Dim strlang As String
    Dim dshdr As String
    Dim intretval As Integer
    Dim highlevel As String
    Dim str As String
    Dim dt As String

    ''' <summary>
    ''' StrRet(0) is "-1" when no check failed and 0 when any check failed. StrRet(1) holds this
    ''' call's appended messages, empty when no check failed.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()

        ' Checks run in the order branch, product, account, and each one runs only when its field
        ' is non-empty. A failure does not stop the later checks, so StrRet(1) can carry several
        ' messages.
        Try


            Dim strEvBrId As String

            Dim strBrID, strPrdID, strError As String
            Dim strAcctID As String
            Dim strRetVal As String
            Dim blnChk As Boolean
            strRetVal = "-1"
            ' StrRet and strerrmsg are fields, so clearing them here keeps messages from an
            ' earlier call on the same instance out of this result.
            strerrmsg = "" : StrRet(1) = ""


            'building DataSet object
            dsOM = New DataSet()
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)

            ' Only the first row is read; a message with no row raises here, and the Throw below
            ' passes the exception to the caller.
            strBrID = dsOM.Tables("LON_tLCCreation").Rows(0).Item("BrID")
            strAcctID = dsOM.Tables("LON_tLCCreation").Rows(0).Item("AcctID")
            strPrdID = dsOM.Tables("LON_tLCCreation").Rows(0).Item("PrdId")

            ' The event branch and menu ids come from the entity collection rather than dsOM, and
            ' are passed to the branch-access check below.
            strEvBrId = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evBrId")
            Dim strMnuId As String = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evMnuId")

            Dim dsEvHdr As DataSet
            dsEvHdr = New DataSet
            ' This second parse fills dsEvHdr, whose first row supplies evOprtnTag, the operation
            ' type used by the account check.
            objXMLMsg.FuncGetXMLString(XMLmsg, dsEvHdr, dsOM, strerrmsg)


            Dim strtranstype As Object
            strtranstype = dsEvHdr.Tables(0).Rows(0).Item("evOprtnTag")
            If dsOM.Tables("LON_tLCCreation").Rows(0).Item("BrID") <> "" Then
                strError = objDAL.FnBrIDchk(strunqid, strBrID)

                ' FnIsValidBrId decides whether this branch is accepted for the event branch and
                ' menu, and a False result leads to the V002 message.
                blnChk = ObjDALComm.FnIsValidBrId(strunqid, strBrID, strEvBrId, strMnuId)
                If blnChk = False Then
                    strError = "0"

                    ' With strError just set to "0", this block runs whenever FnIsValidBrId
                    ' returns False.
                    If strError <> "-1" Then
                        ' The caption of the field is read for this screen and inserted into the
                        ' V002 text, which is always read in en-US here, whatever the user's
                        ' language.
                        StrMsgParam = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tLCCreation", "BrID")
                        strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                        Dim strmsg As String = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                        ' FuncAppendMessage adds to strerrmsg rather than replacing it, so
                        ' messages build up in check order.
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strmsg, "")
                        StrRet(1) = strerrmsg
                        StrRet(0) = "0"
                        strRetVal = "0"
                    End If

                Else
                    strError = "-1"
                End If
            End If


            If dsOM.Tables("LON_tLCCreation").Rows(0).Item("PrdId") <> "" Then
                ' Any product check result other than "-1" counts as a failure.
                strError = objDAL.FnPrdIDchk(strunqid, strPrdID)
                If strError <> "-1" Then

                    StrMsgParam = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tLCCreation", "PrdID")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    Dim strmsg As String = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strmsg, "")
                    StrRet(1) = strerrmsg
                    StrRet(0) = "0"
                    strRetVal = "0"
                End If
            End If

            If dsOM.Tables("LON_tLCCreation").Rows(0).Item("AcctID") <> "" Then
                ' The account is checked together with branch, product and the operation tag from
                ' the event header.
                strError = objDAL.FnAcctIDchk(strunqid, strBrID, strPrdID, strAcctID, strtranstype)
                If strError <> "-1" Then

                    StrMsgParam = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tLCCreation", "AcctID")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    Dim strmsg As String = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strmsg, "")
                    StrRet(1) = strerrmsg
                    StrRet(0) = "0"
                    strRetVal = "0"

                End If

            End If

            ' strRetVal stays "-1" only when no check set it to "0". Numbers stored in the String
            ' array become text, so StrRet(0) ends as "-1" or "0".
            If strRetVal = "-1" Then
                StrRet(0) = -1
            ElseIf strRetVal = "-1" Then
                StrRet(0) = 1
            Else
                StrRet(0) = 0
            End If

            Return StrRet
        Catch ex As Exception
            ' The exception is passed on to the caller.
            Throw
        End Try
    End Function


    ''' <summary>
    ''' scrxmlschema
    ''' </summary>
    ''' <remarks>Schema used to read the screen's XML message</remarks>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property


    ''' <summary>
    ''' scrxmlcaption
    ''' </summary>
    ''' <remarks>Used to Read Caption for particular screen and Language selected in enterprise manager</remarks>
    Public Property ScrXmlCaption() As String
        Get
            Return _scrxmlcaption
        End Get
        Set(ByVal value As String)
            _scrxmlcaption = value
        End Set
    End Property

End Class
