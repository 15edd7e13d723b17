' Provides the record validation hook for the loan cheque H2H screen. It parses the incoming XML
' with ScrXmlSchema into dsOM and ColnEntVar and then reports that no check failed.
Imports TTDataAccess
Imports WELNONO.DAL_LOANS
Imports System.Data
Imports WELNONOFRW.FRW


Public Class BL_LoanChqH2H

    Dim IntResult As Integer

    Dim StrRet(2), StrLclRet(2) As String 'Variable to return values to XML Dataset function
    Dim acctid As String
    Dim prdid As String
    Dim Brid As String
    Dim retval As String
    Dim strretval As String = "-1"
    Dim intretval As Integer
    Dim dsOM, dshdr As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim objDAL As New WELNONO.DAL_LOANS.DAL_LoanChqH2H()
    Dim objDAL1 As New WELNONO.DAL_LOANS.DAL_LoanChqH2H()
    Dim objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip()
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objTHEMEPROCBSGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN()
    Dim strerrmsg As String
    Dim strLang As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Dim str As String

    ''' <summary>
    ''' strunqid is not read. A call whose parse does not raise returns StrRet(0) = "-1". StrRet(1)
    ''' is not assigned in this class, so it keeps whatever the field already held.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()

        Try
            dsOM = New DataSet()
            ' If parsing raises, the exception reaches the caller through the Throw below instead
            ' of a result array.
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)

            StrRet(0) = "-1"
            Return StrRet

        Catch ex As Exception

            ' The exception is rethrown to the caller.
            Throw


        End Try

    End Function

    ''' <summary>
    ''' Stored for the screen, but FnRecValdtn here reads only the schema and not the caption.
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
    ''' Should be set before FnRecValdtn, which passes it to the parse.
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
