Imports System
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.DBNull
Imports TTDataAccess.FRW.TTDataAccess
Imports TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.DAL_Loans.DAL_Nparegular

''' <summary>
''' Validates a mandate record sent as an XML message against branch access, product and account
''' rules. It returns StrRet, where slot 0 is "-1" (nothing flagged), "0" (a check failed) or "1"
''' (FnchkFlds raised a message), and slot 1 holds the message text. FnRecValdtn parses the message
''' once with ScrXmlSchema for the Lon_tNachmandate row and entity variables, and again for the
''' operation tag and job role. It then runs each DAL check in turn and folds the results into one
''' status. Working values are fields reset at the start of each call, so an instance handles one
''' validation at a time.
''' </summary>
Public Class BL_Nparegular
    Dim IntResult As Integer
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim objXMLMsg As New clsXMLMessage
    Dim dsOM As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection

    Dim strerrmsg As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Dim str As String
    Dim acctid As String
    Dim prdid As String
    Dim Brid As String
    Dim Uniqueid As String
    Dim retval As String
    Dim strretval As String = "-1"
    Dim intretval As Integer
    Dim stropbrid As String
    Dim strmnuid As String

    Dim objdb As New DataAccess
    Dim objthedll As New StrManip
    Dim objDAL As New WELNONO.DAL_Loans.DAL_Nparegular

    Dim ObjDALComm As New DAL_SAMCommon
    Dim objBSGen As New WELNONO.WELNONOGEN.clsWELNONOGEN

    ''' <summary>
    ''' The struserrole argument is replaced by evJobRole from the message before any check uses it.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String, ByVal struserrole As String) As String()
        Try
            Dim validbr As Boolean
            ' Clearing the status and message fields is needed because they persist across calls
            ' on the same instance.
            strretval = "-1"
            strerrmsg = ""
            StrRet(1) = ""
            dsOM = New DataSet
            Dim dstemp As DataSet

            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, ScrXmlSchema)

            ' BrID, AcctID and PrdID are taken from row 0 only. A message with no such row throws
            ' here, and the exception is rethrown.
            Brid = dsOM.Tables("Lon_tNachmandate").Rows(0)("BrID")
            acctid = dsOM.Tables("Lon_tNachmandate").Rows(0)("AcctID")
            prdid = dsOM.Tables("Lon_tNachmandate").Rows(0)("PrdID")


            ' The operator branch and menu id come from the entity-variable collections and are
            ' used only by the branch-access check.
            stropbrid = objBSGen.FnRtnEntColValue(ColnEntVar, "evBrId")
            strmnuid = objBSGen.FnRtnEntColValue(ColnEntVar, "evMnuId")


            dstemp = New DataSet
            ' The second parse, without the schema, exposes the entity variables as columns of
            ' dstemp's first table.
            objXMLMsg.FuncGetXMLString(XMLmsg, dstemp, dsOM, strerrmsg)

            Dim stroptag = dstemp.Tables(0).Rows(0)("evOprtnTag")
            struserrole = dstemp.Tables(0).Rows(0)("evJobRole")

            ' Records with an empty BrID, or users in job role EDPCLRK, bypass the branch check.
            If dsOM.Tables("Lon_tNachmandate").Rows(0)("BrID") <> "" And struserrole <> "EDPCLRK" Then
                validbr = ObjDALComm.FnIsValidBrId(strunqid, Brid, stropbrid, strmnuid)
                If Not validbr Then
                    retval = "0"
                    If retval <> "-1" Then
                        StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tInstEnt", "BrID")
                        ' Each failure message is resource V002 in en-US, filled with the caption
                        ' of the failing field from ScrXmlCaption.
                        strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                        Dim strerrmsg2 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strerrmsg2, "")
                        StrRet(1) = strerrmsg
                        StrRet(0) = "0"
                        strretval = "0"
                    End If
                Else
                    retval = "-1"
                End If
            End If

            ' The product check runs whatever the branch result was. The column is named PrdId
            ' here but PrdID above; DataRow lookup by name still matches it because it falls back
            ' to a case-insensitive match.
            If dsOM.Tables("Lon_tNachmandate").Rows(0)("PrdId") <> "" Then
                ' Any value other than "-1" from FnPrdIDchk is treated as an invalid product.
                retval = objDAL.FnPrdIDchk(strunqid, prdid)
                If retval <> "-1" Then
                    StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tInstEnt", "PrdID")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    Dim strerrmsg2 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strerrmsg2, "")
                    StrRet(1) = strerrmsg
                    StrRet(0) = "0"
                    strretval = "0"
                End If
            End If

            ' The account check also runs after earlier failures, so up to three V002 messages can
            ' pile up in strerrmsg and be returned together in StrRet(1).
            If dsOM.Tables("Lon_tNachmandate").Rows(0)("AcctID") <> "" Then
                retval = objDAL.FnAcctIDchk(strunqid, Brid, prdid, acctid, stroptag, struserrole)
                If retval <> "-1" Then
                    StrMsgParam = clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tInstEnt", "AcctID")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    Dim strerrmsg2 = clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strerrmsg2, "")
                    StrRet(1) = strerrmsg
                    StrRet(0) = "0"
                    strretval = "0"
                End If
            End If


            ' FnchkFlds runs on every call. Its slot 0 decides the "1" status only when strretval
            ' is still "-1".
            StrLclRet = objDAL.FnchkFlds(strunqid, Brid, acctid, prdid, stroptag, struserrole)
            If StrLclRet(0) = 1 And strretval = "-1" Then
                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                intretval = "-1"
            End If
            ' Example: all three checks pass and FnchkFlds returns "0". intretval is -1 and
            ' strretval is "-1", so StrRet(0) is "-1". If FnchkFlds instead returns "1", StrRet(0)
            ' becomes "1" and its message replaces slot 1.
            If intretval = "-1" And strretval = "-1" Then
                StrRet(0) = "-1"
            ElseIf intretval = "1" Then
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
