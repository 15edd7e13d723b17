' Parses an XML message into a DataSet against the schema set through ScrXmlSchema and reports a
' fixed status. A caller sets the schema and caption properties, then calls FnRecValdtn, which
' fails only by rethrowing a parse exception.
Imports Microsoft.VisualBasic.Collection
Public Class BL_PREMETCALC
    '-----------------------------------------------------------------------
    '------------------- variables used for this class ---------------------
    '-----------------------------------------------------------------------
    Dim IntResult As Integer
    ''' <summary>
    ''' Because this is a field, each call returns the same array. Only slot 0 is written here, so
    ''' slot 1 stays Nothing.
    ''' </summary>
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
    Dim objDAL As New WELNONO.DAL_LOANS.DAL_LoanChqPrint
    Dim objDAL1 As New WELNONO.DAL_LOANS.DAL_LoanChqPrint
    Dim objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objTHEMEPROCBSGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN

    Dim strerrmsg As String
    Dim strLang As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String

    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Dim str As String

    '-----------------------------------------------------------------------
    '------------------- functions used for this class ---------------------
    '-----------------------------------------------------------------------
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        ' The message is parsed but no field is checked, so every record that parses gets status
        ' "-1". A parse exception is rethrown.
        Try

            ' A fresh DataSet per call keeps tables from an earlier message out of this parse.
            dsOM = New DataSet

            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            StrRet(0) = "-1"
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property

    ''' <summary>
    ''' FnRecValdtn passes this value to FuncGetXMLString, so it takes effect only if set before the
    ''' call.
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
