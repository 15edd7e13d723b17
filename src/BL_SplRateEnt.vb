' Validates a special rate entry record and collects localized error messages. FnRecValdtn parses
' the XML message into dsOM and the envelope collection ColnEntVar, and reads the operation tag
' and browser language from them. It then runs three checks through DAL_SplRateEnt: key existence,
' name, and high level. Each failed check appends a captioned message to strerrmsg and copies it
' into StrRet(1). StrRet(0) is decided at the end from the three check states. Set ScrXmlSchema
' and ScrXmlCaption before calling, since parsing and caption lookup use them.
Imports System
Imports System.Math
Imports System.Type
Imports WELNONOFRW.FRW
Imports WELNONO.DAL_Loans
Imports WELNONOFRW.FRW.TTXMLMessage
Public Class BL_SplRateEnt
    Private IntResult As Integer
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Dim dsOM As DataSet
    Private colParam As Collection
    Private ColnEntVar() As Collection
    Private objDAL As New DAL_SplRateEnt
    Private objXMLMsg As New TTXMLMessage.clsXMLMessage
    Private objthedll As New TTDeveloper.StrManip
    Private strerrmsg As String
    Private StrMsgParam As String
    Private strerrmsg1 As String
    Private _ScrXmlSchema As String
    Private _scrxmlcaption As String
    Private objbnksysgen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Private intretval As Integer
    Private highlevel As String
    Private str As String

    'Purpose /Action : Record validations for Spl Rate Entry Master

    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            Dim strSpecialRateID As Object
            Dim strSpecialRateName As Object
            Dim stroptag As String
            Dim strUsrBrwLang As String

            ' Every check state starts at -1, meaning "no problem seen". These fields persist
            ' between calls, so they must be reset here, or one record's failure would mark the
            ' next record as failed.
            IntResult = -1
            StrLclRet(0) = "-1"
            intretval = "-1"
            StrRet(1) = ""
            strerrmsg = ""
            Dim ChkDesc As Integer = -1
            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            strSpecialRateID = dsOM.Tables(0).Rows(0).Item("SplRateID")
            strSpecialRateName = dsOM.Tables(0).Rows(0).Item("SplRateName")
            stroptag = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strUsrBrwLang = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")

            ' The key existence check is skipped for the NC and GC operation tags. In that case
            ' intretval keeps its reset value of -1.
            If Not ((stroptag = "NC") Or (stroptag = "GC")) Then
                intretval = objDAL.FnKeyfldExist(strunqid, strSpecialRateID)
                ' A key result of -1 reports V002 for SplRateID. intretval is then set to 0, so
                ' the final test falls to "0".
                If intretval = "-1" Then
                    StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tSplRateMst", "SplRateID")
                    strerrmsg1 = objthedll.FNReadResource("V002", strUsrBrwLang, "MSG")
                    Dim strtempmsg As String = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strtempmsg)
                    StrRet(1) = strerrmsg
                    StrRet(0) = 0
                    intretval = "0"
                End If
            End If
            ' Blank names are not checked, so ChkDesc stays -1 for them.
            If strSpecialRateName <> "" Then
                ChkDesc = objDAL.FnChkDesc(strunqid, strSpecialRateName, stroptag)
                ' A name result of 1 appends V023, read with the fixed language "en-US" rather
                ' than strUsrBrwLang. ChkDesc is then set to 0, which forces the final verdict to
                ' "0".
                If ChkDesc = "1" Then
                    StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tSplRateMst", "SplRateName")
                    strerrmsg1 = objthedll.FNReadResource("V023", "en-US", "MSG")
                    Dim strtempmsg As String = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", strtempmsg)
                    StrRet(1) = strerrmsg
                    ChkDesc = "0"
                End If
            End If
            highlevel = dsOM.Tables(0).Rows(0).Item("HighLevel")
            If Not highlevel = "" Then
                ' The whole local array is replaced by the one the DAL returns. Only element 0 is
                ' examined afterwards.
                StrLclRet = objDAL.FnchkHghLvl(strunqid, highlevel)
                If StrLclRet(0) = "1" Then
                    StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tSplRateMst", "HighLevel")
                    strerrmsg1 = objthedll.FNReadResource("V002", strUsrBrwLang, "MSG")
                    Dim strtempmsg As String = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strtempmsg)
                    StrRet(1) = strerrmsg
                    StrRet(0) = "0"
                End If
            Else
                ' This value is overwritten by the final decision below. When HighLevel is blank,
                ' StrLclRet(0) keeps its reset value of "-1".
                StrRet(0) = "-1"
            End If
            ' Example: a record with a blank name and a blank high level under tag NC leaves all
            ' three states at -1, so the result is "-1". A key result of 1 with the other two
            ' states at -1 gives "1". Any other combination gives "0".
            If (intretval = -1 And StrLclRet(0) = "-1" And ChkDesc = "-1") Then
                StrRet(0) = "-1"
            ElseIf (intretval = 1 And StrLclRet(0) = "-1" And ChkDesc = "-1") Then
                StrRet(0) = "1"
            Else
                StrRet(0) = "0"
            End If
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function

#Region "Property"

    Property ScrXmlCaption() As String
        Get
            ScrXmlCaption = _scrxmlcaption
        End Get
        Set(ByVal Value As String)
            _scrxmlcaption = Value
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
#End Region

End Class
