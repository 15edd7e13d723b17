' Runs record validation for DAL_PDCCancel: one SAM_tPDC row from an XML screen message is checked
' for branch, product and account, then passed to FnchkFlds, and the outcome returns as a string
' array. FnRecValdtn reads the row's BrID, PrdId and AcctID once into instance fields and hands
' those same values to every data-layer call. Failed checks each add a captioned message to one
' shared text and force status "0". Messages depend on ScrXmlCaption and parsing on ScrXmlSchema,
' both set through the properties before use.
Imports System.Data
Imports WELNONOFRW.FRW.TTXMLMessage
Imports Microsoft.VisualBasic.Strings
Imports System.Security.Cryptography
Imports WELNONOFRW.FRW.TTDeveloper
Imports System.Data.SqlClient
Imports System.Math
Imports WELNONO.DAL_WELNONO
Imports WELNONO.WELNONOGEN
Imports WELNONO.DAL_Loans

Public Class BL_PDCCancel

    Dim IntResult As Integer      '** Integer Variable Used to Hold the Return Value from this Class
    ''' <summary>
    ''' Receives FnchkFlds' array, which replaces this initial three-slot one.
    ''' </summary>
    Dim StrRet(2) As String       '** String Variable Used to Hold the Return Value from this Class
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
    Dim ColnEntVar() As Collection   '** Objects Used
    ''' <summary>
    ''' Product, account and field checks all go through this object.
    ''' </summary>
    Dim objDAL As New DAL_PDCCancel
    Dim objthedll As New StrManip
    Dim objXMLMsg As New clsXMLMessage
    Dim objTHEMEPROCBSGEN As New clsWELNONOGEN

    Dim strerrmsg As String '** String Used for Storing the Error Message
    Dim strLang As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String

    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Dim str As String

    ''' <summary>
    ''' Worked case: branch valid, FnPrdIDchk returns "0". strretval becomes "0", the account check
    ''' is skipped, FnchkFlds still runs but its text is ignored, and the result is {"0", V002
    ''' product message}.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()

        Dim strRetPrdIDChk As String

        Dim DAL_SAM As DAL_SAMCommon
        Dim blnRetvalue As Boolean

        Dim FieldTableName As String
        Dim FieldFieldName As String
        Dim MnuID As String
        Dim strOprBrId As String
        Dim strLangId As String
        Dim strMsgText As String

        Try

            dsOM = New DataSet
            strretval = "-1"
            strerrmsg = ""
            StrRet(1) = ""
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            ' Only row 0 of SAM_tPDC is read; further rows in the message are not checked.
            Brid = dsOM.Tables("SAM_tPDC").Rows(0).Item("BrID")

            prdid = dsOM.Tables("SAM_tPDC").Rows(0).Item("PrdId")
            acctid = dsOM.Tables("SAM_tPDC").Rows(0).Item("AcctID")

            If dsOM.Tables("SAM_tPDC").Rows(0).Item("BrID") <> "" Then
                DAL_SAM = New DAL_SAMCommon

                MnuID = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")

                ' TBLCONTROL is read only inside this branch, so a message with a blank BrID needs
                ' no control row.
                strOprBrId = dsOM.Tables("TBLCONTROL").Rows(0).Item("OprBrId")

                FieldTableName = "SAM_tPDC"
                FieldFieldName = "BrID"

                blnRetvalue = DAL_SAM.FnIsValidBrId(strunqid, Brid, strOprBrId, MnuID)
                If blnRetvalue = False Then
                    ' Caption lookup pulls the BrID caption from ScrXmlCaption for the message
                    ' parameter.
                    StrMsgParam = clsXMLMessage.FnReadCaption(_ScrXmlCaption, FieldTableName, FieldFieldName)
                    strerrmsg1 = objthedll.FNReadResource("V025", strLangId, "MSG")
                    strMsgText = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strMsgText, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If

                FieldTableName = ""
                FieldFieldName = ""
                StrMsgParam = ""
                strerrmsg1 = ""

            End If

            If dsOM.Tables("SAM_tPDC").Rows(0).Item("PrdId") <> "" Then
                ' Any result other than exactly "-1" is treated as a product failure.
                retval = objDAL.FnPrdIDchk(strunqid, prdid)
                If retval <> "-1" Then
                    StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tPDC", "PrdID")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    strMsgText = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsgText, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                    strRetPrdIDChk = "1"
                End If
            End If
            ' Empty Then branch: after a product failure nothing is done here, so the account
            ' check is skipped.
            If strRetPrdIDChk = "1" Then
            ElseIf dsOM.Tables("SAM_tPDC").Rows(0).Item("AcctID") <> "" Then
                retval = objDAL.FnAcctIDchk(strunqid, Brid, prdid, acctid)
                If retval <> "-1" Then
                    StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tPDC", "AcctID")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    strMsgText = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsgText, "")
                    StrLclRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    StrRet(1) = strerrmsg
                    strretval = "0"
                End If
            End If

            ' This result replaces StrLclRet. When it reports 1 and every check above passed, its
            ' text replaces whatever StrRet(1) held.
            StrLclRet = objDAL.FnchkFlds(strunqid, Brid, acctid, prdid)
            If StrLclRet(0) = 1 And strretval = "-1" Then
                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                ' Assigning the string "-1" to this Integer field stores -1, which the comparisons
                ' below match against "-1" and "1".
                intretval = "-1"
            End If

            ' With no earlier failure the outcome follows FnchkFlds: status 1 gives "1", anything
            ' else "-1".
            If intretval = "-1" And strretval = "-1" Then
                StrRet(0) = "-1"
            ElseIf intretval = "1" And strretval = "-1" Then
                StrRet(0) = "1"
            Else
                StrRet(0) = "0"
            End If

            Return StrRet

        Catch Ex As Exception
            ' The exception is rethrown unchanged, so the instance fields keep whatever this call
            ' had set.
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


    ''' <summary>
    ''' Schema text handed to FuncGetXMLString along with each message.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
End Class
