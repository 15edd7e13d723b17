Option Explicit On

Imports System.Data


Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONO.DAL_WELNONO

Imports System.Windows.Forms
Imports System.Math
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.WELNONOGEN
Imports WELNONO.DAL_Loans

Public Class BL_LONJlMktRt


    Dim objttdev As New StrManip
    Dim ObjTHEMEPROCBS As New clsWELNONO
    Dim objxml As New clsXMLMessage
    Dim objErr As New ErrorHandler
    Dim objTHEMEPROCBSGEN As New clsWELNONOGEN
    Dim objDAL As New DAL_LONJlMktRt
    Dim P_CnStr As String
    Dim P_strType As String
    Dim _ScrXmlSchema As String
    Dim _ScrXmlCaption As String
    Dim mode As String
    Dim strlang As String
    Dim strerrmsg As String
    Dim dsxml As DataSet

    Public Function FuncInitComp()

        Try
            FuncInitComp = objDAL.FuncInitComp()
        Catch
            Throw
        Finally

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
    Public Function FuncSelectDetails(ByVal uniqueid As String, ByVal Bdate As String, ByVal strPrdID As String) As String
        Try
            FuncSelectDetails = objDAL.FuncLON_sSelJwlMktRtVal(uniqueid, Bdate, strPrdID)
        Catch
            Throw
        End Try

    End Function



End Class
