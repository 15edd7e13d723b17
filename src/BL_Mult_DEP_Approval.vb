Imports System
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.DBNull
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.DAL_Loans.DAL_Mult_DEP_Approval
Imports WELNONO.BL_Loans.BL_Mult_DEP_Approval
Imports DAL_SAMCommon
Imports WELNONO.WELNONOGEN

''' <summary>
''' Parses an incoming XML message into dsOM and the entity-variable collections, passing the screen
''' schema held in ScrXmlSchema, then reports status "-1". ScrXmlSchema has to be set before
''' FnRecValdtn is called, because the parse step reads it.
''' </summary>
Public Class BL_Mult_DEP_Approval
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
    Dim objDAL As New WELNONO.DAL_Loans.DAL_Mult_DEP_Approval
    Dim objDAL1 As New WELNONO.DAL_Loans.DAL_Mult_DEP_Approval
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
    ''' Returns the shared StrRet field. Only slot 0 is written here, so slot 1 keeps whatever it
    ''' held before the call.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            dsOM = New DataSet

            ' FuncGetXMLString fills dsOM and ColnEntVar from XMLmsg. Any error text lands in
            ' strerrmsg, and nothing later in this method reads that text.
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, ScrXmlSchema)

            ' "-1" is the status the other validators in this code return when no check has
            ' flagged the record.
            StrRet(0) = "-1"
            Return StrRet
        Catch ex As Exception
            ' A bare Throw rethrows the exception with its original stack trace.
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
