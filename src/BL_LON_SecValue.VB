Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports System.Math
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports System.Data

Public Class BL_LON_SecValue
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
    Dim objDAL As New WELNONO.DAL_Loans.DAL_LON_SecValue
    Dim objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objTHEMEPROCBSGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim strerrmsg As String
    Dim strLang As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String

    Dim _ScrXmlSchema As String
    Dim _ScrXmlCaption As String
    Dim str As String

    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)

            Brid = dsOM.Tables("SAM_tERT").Rows(0)("BrID")
            prdid = dsOM.Tables("SAM_tERT").Rows(0)("PrdId")
            acctid = dsOM.Tables("SAM_tERT").Rows(0)("AcctID")
            StrRet(0) = "-1"
            Return StrRet

        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FnRecValdtn1(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)

            Brid = dsOM.Tables("SAM_tERT").Rows(0)("BrID")
            prdid = dsOM.Tables("SAM_tERT").Rows(0)("PrdId")
            acctid = dsOM.Tables("SAM_tERT").Rows(0)("AcctID")

            StrRet = objDAL.FnLngetSecValiddata(strunqid, Brid, prdid, acctid)
            If StrRet(0) = "-1" Then
                StrRet(0) = "-1"
            Else
                StrRet(0) = "0"
            End If
            Return StrRet

        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Property ScrXmlCaption() As String
        Get
            ScrXmlCaption = _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property


    Public Property ScrXmlSchema() As String
        Get
            ScrXmlSchema = _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property


End Class
