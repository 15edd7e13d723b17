Option Strict Off

Imports System.Windows.Forms
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONO
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports System.Globalization
Imports System.Math
Public Class BL_LonDocDetl
    Dim dsOM As DataSet
    Dim ColnEntVar() As Collection
    Dim colParam As Collection
    Dim strLang As String = "en-US"
    Dim XMLSchema As String
    Dim StrErrMsg As String
    Dim strBusnDt As String
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim strUnqID As String
    Dim strLogDtTime As String
    Dim strUsrID As String
    Dim strMnuID As String
    Dim strScrID As String
    Dim strOprBrID As String
    Dim strLogDt As String
    Dim strOPRTN As String
    Dim XMLCaption As String
    Dim StrtblNm As String


    Dim objDAL As New WELNONO.DAL_Loans.DAL_LonDocDetl
    Dim objBusVldn As New clsDALBusnValidation
    Dim objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objBLVldn As New clsDALBusnValidation
    Dim objTTDepr As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim Cinfo As New System.Globalization.CultureInfo("hi-IN", True)


    Public Property ScrXmlSchema() As String
        Get
            ScrXmlSchema = XMLSchema
        End Get
        Set(ByVal Value As String)
            XMLSchema = Value
        End Set
    End Property

    Public Property ScrXmlCaption() As String
        Get
            ScrXmlCaption = XMLCaption
        End Get
        Set(ByVal Value As String)
            XMLCaption = Value
        End Set
    End Property


    Public Function FnKeyFiledValdtion(ByVal strxml As String, ByVal strUnqID As String) As String()

        Dim bVldtn As Boolean
        Dim cntrNvar() As Collection
        Dim dt As DataSet
        Dim DALPrd As DAL_SAMCommon
        Dim strBrID As String
        Dim ProductID As String
        Dim RetVal(2) As String
        Dim StrAcctId As String
        Dim strFldDesc As String
        Dim stresourcemsg As String
        Dim strmsgvalue As String
        Dim strMsgParam As String

        Try
            dt = New DataSet
            ReDim StrRet(2)
            ReDim RetVal(2)
            RetVal(0) = "-1"
            StrErrMsg = ""
            objXMLMsg.FuncGetXMLString(strxml, cntrNvar, dt, StrErrMsg, XMLSchema)

            strMnuID = objBSyGen.FnRtnEntColValue(cntrNvar, "evMnuId")
            strOprBrID = objBSyGen.FnRtnEntColValue(cntrNvar, "evBrID")
            StrtblNm = "INT_tAcctMst"
            'Branch code Validation
            strBrID = dt.Tables(0).Rows(0)("BrID")
            DALPrd = New DAL_SAMCommon
            bVldtn = DALPrd.FnIsValidBrId(strUnqID, strBrID, strOprBrID, strMnuID)

            If bVldtn Then
            Else
                RetVal(0) = "0"
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "Validation", objTTDepr.FNReadResource("V012", strLang, "MSG"), "")
            End If

            ProductID = dt.Tables(0).Rows(0)("PrdID")
            If objDAL.FnChkProductID(strUnqID, ProductID) = "" Then
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTTDepr.FNReadResource("V009", strLang, "MSG"), "")
                RetVal(0) = "0"
            End If

            ''' Acct ID
            colParam = New Collection
            colParam.Add(dt.Tables(0).Rows(0)("BrID")) 'StrKeyFld1
            colParam.Add(dt.Tables(0).Rows(0)("PrdID")) 'StrKeyFld2
            colParam.Add(dt.Tables(0).Rows(0)("AcctID")) 'StrKeyFld3

            StrRet = objBusVldn.FuncCheckAcctID(strUnqID, colParam)
            If StrRet(0) = "0" Then
                RetVal(0) = "0"

                strFldDesc = "AcctID"
                stresourcemsg = objTTDepr.FNReadResource("V025", strLang, "MSG")
                strMsgParam = objXMLMsg.FnReadCaption(XMLCaption, StrtblNm, strFldDesc)

                strmsgvalue = objXMLMsg.FnAssgnMsgParam(strMsgParam, stresourcemsg)
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V025", "VALIDATION", strmsgvalue, "")

            End If
            RetVal(1) = objXMLMsg.FuncSetXMLString(cntrNvar, dt, StrErrMsg)

            Return RetVal
        Catch
            Throw
        End Try
    End Function


End Class
