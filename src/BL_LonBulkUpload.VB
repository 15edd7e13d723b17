Imports System.Windows.Forms
Imports System.Math
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONO
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage

Public Class BL_LonBulkUpload
    Dim objDAL As New WELNONO.DAL_Loans.DAL_LonBulkUpload
    Dim IntResult As Integer
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim dsOM As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim strerrmsg As String
    Dim _ScrXmlSchema As String
    Dim _ScrXmlCaption As String
    Dim str As String
    Dim CusId As String
    Dim Brid As String
    Dim retval As String
    Dim strretval As String = "-1"
    Dim intretval As Integer
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    Dim strMnuId As String
    Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim strcrtdby As String
    Dim strcrtddt As String
    Dim strlang As String
    Dim mode As String
    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objbnksysgen As New WELNONO.WELNONOGEN.clsWELNONOGEN


    Public Function FnRecValdtn(ByVal strunqid As String, ByVal Code As String) As String()
        Try
            dsOM = New DataSet
            Dim ObjDALSAMCommon As New DAL_SAMCommon
            Dim lang As String
            lang = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            If StrLclRet(0) = 1 Then
                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                intretval = "-1"
            End If

            If intretval = "-1" And strretval = "-1" Then
                StrRet(0) = "-1"
            ElseIf intretval = "1" And strretval = "-1" Then
                StrRet(0) = "1"
            Else
                StrRet(0) = "0" 'Validation Failer
            End If

            Return StrRet

        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Property ScrXmlSchema() As String
        Get
            ScrXmlSchema = _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property


    Public Property ScrXmlCaption() As String
        Get
            ScrXmlCaption = _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property

End Class
