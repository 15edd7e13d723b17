' Parses an XML message into a DataSet and reads the branch and account IDs from the first
' SAM_tERT row. FnRecValdtn1 then passes them to the data layer for validation and returns a
' status array. Both functions keep their working values in shared class fields, so one instance
' carries state between calls. ScrXmlSchema should be set before either function is called,
' because the parse receives it.
Imports WELNONO.DAL_Loans

Public Class BL_FAM_AMC

    Dim IntResult As Integer
    ''' <summary>
    ''' Both functions return this field itself. FnRecValdtn1 replaces it with the array from the
    ''' data layer, so a later call on the same instance writes into the array an earlier caller
    ''' received.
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
    Dim objDAL As New DAL_FAM_AMC
    Dim objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim strerrmsg As String
    Dim strLang As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String

    'Variable to Hold the Schema
    Dim _ScrXmlSchema As String
    Dim _ScrXmlCaption As String
    Dim str As String
#Region "Public Functions"
    ''' <summary>
    ''' Reads the first SAM_tERT row. When parsing succeeds, the status is always "-1". An
    ''' exception is passed on to the caller.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            dsOM = New DataSet
            ' The rows read below come from dsOM as filled by this call. A missing SAM_tERT table
            ' or row throws, and the Catch rethrows it.
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)

            Brid = dsOM.Tables("SAM_tERT").Rows(0).Item("BrID")
            prdid = dsOM.Tables("SAM_tERT").Rows(0).Item("BrID")
            acctid = dsOM.Tables("SAM_tERT").Rows(0).Item("AcctID")

            StrRet(0) = "-1"
            FnRecValdtn = StrRet
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function
    Public Function FnRecValdtn1(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)

            Brid = dsOM.Tables("SAM_tERT").Rows(0).Item("BrID")
            acctid = dsOM.Tables("SAM_tERT").Rows(0).Item("AcctID")

            ' Element 0 from the data layer is normalised: "-1" is kept and any other value
            ' becomes "0", so "1" is returned as "0". The other elements are passed through
            ' unchanged.
            StrRet = objDAL.FnLngetSecValiddata(strunqid, Brid, acctid)
            If StrRet(0) = "-1" Then
                StrRet(0) = "-1"
            Else
                StrRet(0) = "0"
            End If
            FnRecValdtn1 = StrRet
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function
#End Region

#Region "Properties"
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property


    ''' <summary>
    ''' Both functions pass this schema to FuncGetXMLString when parsing their message.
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
