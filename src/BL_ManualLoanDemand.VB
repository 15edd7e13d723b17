Option Strict Off
Imports System.Windows.Forms
Imports System.Math
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONO
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports System.Globalization

Public Class BL_ManualLoanDemand
    Dim strscrid As String
    Dim StrOpeningDate As String
    Dim StrDemandDt As String
    Dim strret1 As String
    Dim strlang As String
    Dim IntResult As Integer
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim dsOM As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim objDAL As New WELNONO.DAL_Loans.DAL_ManualLoanDemand
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim strerrmsg As String
    Dim _ScrXmlSchema As String
    Dim _ScrXmlCaption As String
    Dim str As String
    Dim acctid As String
    Dim prdid As String
    Dim Brid As String
    Dim retval As String
    Dim strretval As String = "-1"
    Dim intretval As Integer
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    Dim strmode As String
    Dim StrOpeDt(2) As String
    Dim dsOpeDt As New DataSet
    Dim GDate As DateTime
    Dim GDDate As DateTime
    Dim Cinfo As New System.Globalization.CultureInfo("hi-IN", True)
    Dim stropbrid As String
    Dim strmnuid As String
    Dim BlnResult As Boolean

    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim ObjDALComm As New DAL_SAMCommon

    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            strretval = "-1"
            strerrmsg = ""
            StrRet(1) = ""
            dsOM = New DataSet
            Dim objrecord As Object
            Dim dsValues As New DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            objXMLMsg.FuncGetXMLString(XMLmsg, dsValues, dsOM, strerrmsg)
            strscrid = dsValues.Tables(0).Rows(0)("evScrId")
            strmode = dsValues.Tables(0).Rows(0)("evOprtnTag")
            strlang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            stropbrid = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBrId")
            strmnuid = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")

            objrecord = dsOM.Tables("LON_tDemandHdr").Rows(0)("DemandHdrID")
            Brid = dsOM.Tables("LON_tDemandHdr").Rows(0)("BrID")
            prdid = dsOM.Tables("LON_tDemandHdr").Rows(0)("PrdID")
            acctid = dsOM.Tables("LON_tDemandHdr").Rows(0)("AcctID")
            StrDemandDt = dsOM.Tables("LON_tDemandHdr").Rows(0)("BusnDt")
            BlnResult = ObjDALComm.FnIsValidBrId(strunqid, Brid, stropbrid, strmnuid)

            If Not BlnResult Then
                StrMsgParam = objXMLMsg.FnReadCaption(ScrXmlCaption, "LON_tDemandHdr", "BrID")
                strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", objXMLMsg.FnAssgnMsgParam(StrMsgParam, strerrmsg1), "")
                StrRet(1) = strerrmsg
                StrRet(0) = "0"
                'Validation Failer
                strretval = "0"
            End If


            retval = objDAL.FnPrdIDchk(strunqid, prdid)
            If retval <> "-1" Then
                StrMsgParam = objXMLMsg.FnReadCaption(ScrXmlCaption, "LON_tDemandHdr", "PrdID")
                strerrmsg1 = objthedll.FNReadResource("V025", "en-US", "MSG")
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", objXMLMsg.FnAssgnMsgParam(StrMsgParam, strerrmsg1), "")
                StrRet(1) = strerrmsg
                StrRet(0) = "0"
                'Validation Failer
                strretval = "0"
            End If

            retval = objDAL.FnAcctIDchk(strunqid, Brid, prdid, acctid)

            If retval <> "-1" Then
                StrMsgParam = objXMLMsg.FnReadCaption(ScrXmlCaption, "LON_tDemandHdr", "AcctID")
                strerrmsg1 = objthedll.FNReadResource("V025", "en-US", "MSG")
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", objXMLMsg.FnAssgnMsgParam(StrMsgParam, strerrmsg1), "")
                StrRet(1) = strerrmsg
                StrRet(0) = "0"
                'Validation Failer
                strretval = "0"

            End If

            If strretval = "-1" Then
                StrOpeDt = objDAL.FnGetOpeDt(strunqid, Brid, prdid, acctid)
                dsOpeDt = objthedll.FnXMLToDS(StrOpeDt(1), "")
                StrOpeningDate = dsOpeDt.Tables(0).Rows(0)(0)
                If Not StrOpeningDate = "" And Not StrDemandDt = "" Then
                    GDate = Convert.ToDateTime(StrDemandDt, Cinfo)
                    GDDate = Convert.ToDateTime(StrOpeningDate, Cinfo)
                    If DateDiff("d", GDDate, GDate) < 0 Then
                        StrLclRet(0) = "0"
                        StrMsgParam = objXMLMsg.FnReadCaption(_ScrXmlCaption, "LON_tDemandHdr", "BusnDt")
                        StrMsgParam = StrMsgParam & "|Opening Date"
                        strret1 = objXMLMsg.FnAssgnMsgParam((StrMsgParam), objthedll.FNReadResource("V005", strlang, "MSG"))
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V005", "Validation", strret1, "")
                        StrLclRet(1) = strerrmsg
                        Return StrLclRet
                    End If
                End If

            End If
            StrLclRet = objDAL.FnchkFlds(strunqid, strscrid, Brid, prdid, acctid, objrecord)
            If StrLclRet(0) = 1 And strretval = "-1" Then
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
