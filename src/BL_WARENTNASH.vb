Imports System
Imports System.Data
Imports WELNONO.DAL_LOANS
Imports System.Math
Imports WELNONOFRW.FRW
Imports System.Data.OleDb

''' <summary>
''' Record validation entry for loan cheque printing, with the same FnRecValdtn signature as the
''' other masters.
''' </summary>
Public Class BL_WARENTNASH

    Dim IntResult As Integer
    ''' <summary>
    ''' Three-element array (indices 0 to 2) kept as a field, so every call returns the same
    ''' instance; only element 0 is set here.
    ''' </summary>
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim acctid, prdid, Brid As String
    Dim retval As String
    Dim strretval As String = "-1"
    Dim intretval As Integer
    Dim dsOM, dshdr As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim objDAL As New DAL_LoanChqPrint
    Dim objDAL1 As New DAL_LoanChqPrint
    Dim objthedll As New TTDeveloper.StrManip
    ''' <summary>
    ''' One parser instance is reused by every FnRecValdtn call on this object.
    ''' </summary>
    Dim objXMLMsg As New TTXMLMessage.clsXMLMessage
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim strerrmsg As String

    Dim strLang As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    Dim _ScrXmlSchema As String
    Dim _ScrXmlCaption As String
    Private str As String

    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            ' A fresh DataSet on each call keeps tables from an earlier message out of this parse.
            dsOM = New DataSet
            ' The schema text comes from the ScrXmlSchema property, so that property should be
            ' assigned before this call.
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)

            ' No rule is checked: once the XML parses, the status is always "-1". An exception is
            ' rethrown.
            StrRet(0) = "-1"
            Return StrRet
        Catch ex As Exception
            ' A bare Throw keeps the original stack trace, unlike Throw ex.
            Throw
        End Try
    End Function

#Region "Property"
    Property ScrXmlCaption() As String
        Get
            ScrXmlCaption = _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the schema that FnRecValdtn hands to the XML parser along with the message.
    ''' </summary>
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
