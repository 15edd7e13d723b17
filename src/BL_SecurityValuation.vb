' Validates a security valuation record before it is saved. FnRecValdtn parses the XML message
' into dsOM using the schema held in ScrXmlSchema, so that property must be set first. It reads
' the first row, then runs account, branch and product checks and a valuation-key check through
' DAL_SecurityValuation. Only element 0 of the returned array is written, with the verdict.
Imports WELNONOFRW.FRW
Imports WELNONO.DAL_Loans
Imports WELNONOFRW.FRW.TTXMLMessage
Public Class BL_SecurityValuation
    Private StrRet(2) As String
    Dim dsOM As DataSet
    Private ColnEntVar() As Collection
    Private objDAL As New DAL_SecurityValuation
    Private objXMLMsg As New TTXMLMessage.clsXMLMessage
    Private strerrmsg As String
    Private _ScrXmlSchema As String
    Private intretval As Integer
    ''' <summary>
    ''' Starts at "-1" and is reset on every call. It becomes "0" as soon as any account, branch or
    ''' product check returns something other than "-1".
    ''' </summary>
    Private strretval As String = "-1"
    Private acctid, prid, brid As String
    Private retval As String
    'function name   : FnRecValdtn

    Public Function FnRecValdtn(ByVal XMLmsg As String, ByVal strunqid As String) As String()
        Try
            ' The field outlives the call, so without this reset a match from a previous record
            ' would leak into the next verdict.
            strretval = "-1"
            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            Dim strValuationID As Object
            strValuationID = dsOM.Tables(0).Rows(0).Item("ValuationID")
            ' The account check runs only when AcctID is filled in. It also passes BrID and PrdId
            ' from the same row, which are read here even if they are blank.
            If Not dsOM.Tables(0).Rows(0).Item("AcctID") = "" Then
                acctid = dsOM.Tables(0).Rows(0).Item("AcctID")
                brid = dsOM.Tables(0).Rows(0).Item("BrID")
                prid = dsOM.Tables(0).Rows(0).Item("PrdId")
                retval = objDAL.FnAcctIDchk(strunqid, brid, prid, acctid)
                If Not retval = "-1" Then
                    strretval = "0"
                End If
            End If

            ' The branch check runs on its own, whether or not the account check above ran, so a
            ' filled BrID can be checked twice.
            If Not dsOM.Tables(0).Rows(0).Item("BrID") = "" Then
                brid = dsOM.Tables(0).Rows(0).Item("BrID")
                retval = objDAL.FnBrIDchk(strunqid, brid)
                If Not retval = "-1" Then
                    strretval = "0"
                End If
            End If

            If Not dsOM.Tables(0).Rows(0).Item("PrdId") = "" Then
                prid = dsOM.Tables(0).Rows(0).Item("PrdId")
                retval = objDAL.FnPrdIDchk(strunqid, prid)
                If Not retval = "-1" Then
                    strretval = "0"
                End If
            End If

            ' The key check always runs, even when ValuationID is blank; its result is held in an
            ' Integer field.
            intretval = objDAL.FnKeyfldExist(strunqid, strValuationID)
            ' The verdict is "-1" only when the key check and every ID check that ran all returned
            ' "-1". For example, a key result of -1 with a branch result of "0" gives "1".
            If (intretval = "-1" And strretval = "-1") Then
                StrRet(0) = "-1"
            Else
                StrRet(0) = "1"
            End If
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
#Region "Property"

    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
#End Region
End Class
