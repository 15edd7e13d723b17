' Validates an insurance master record before it is saved. The screen's XML message is parsed
' against ScrXmlSchema, and the code, category and top-level values from its first data row are
' then checked through DAL_InsMst. Messages for failed checks are built from captions in
' ScrXmlCaption and from language resources. FnRecValdtn returns a result with the status in slot
' 0 and the accumulated message in slot 1. Both properties must be set before the call, and the
' result arrays are instance fields reused by every call.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.DateAndTime
Imports System.DateTime
Imports WELNONO.DAL_Loans
Public Class BL_InsMst
    Dim IntResult As Integer
    ''' <summary>
    ''' Result array with three slots (0 to 2): slot 0 holds the status string and slot 1 the
    ''' validation message. FnRecValdtn returns this same array object.
    ''' </summary>
    Dim StrRet(2) As String
    ''' <summary>
    ''' Holds the top-level check result from the data layer. Its slot 0 is reset to "-1" on each
    ''' call, so an empty TopLvl counts as passing in the final decision.
    ''' </summary>
    Dim StrLclRet(2) As String
    Dim dsOM As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim objDAL As New DAL_InsMst
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objbnksysgen As New WELNONOGEN.clsWELNONOGEN
    Dim objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim strerrmsg As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    Private _ScrXmlSchema As String
    Dim _scrxmlcaption As String
    Dim strlang, dshdr As String
    Dim intretval As Integer
    Dim highlevel As String
    Dim str As String
    Dim dt As String


    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            IntResult = -1
            StrLclRet(0) = "-1"
            strerrmsg = "" : StrRet(1) = ""
            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, ScrXmlSchema)
            Dim Lstrlang As String = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            Dim Lstroprtntag As String = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")

            Dim LstrCode, LstrDscr As Object
            LstrCode = dsOM.Tables(0).Rows(0)("InsCode")
            LstrDscr = dsOM.Tables(0).Rows(0)("InsCatg")
            Dim LintRes As Integer = -1
            highlevel = dsOM.Tables(0).Rows(0)("TopLvl")
            intretval = objDAL.FnKeyfldExist(strunqid, LstrCode)
            ' For NC and GC the key lookup result is replaced by -1, so key existence alone never
            ' yields status "1" for those operations.
            If (Lstroprtntag = "NC" Or Lstroprtntag = "GC") Then
                intretval = "-1"
            End If
            If LstrDscr <> "" Then
                LintRes = objDAL.FnChkName(strunqid, LstrDscr, Lstroprtntag)
                ' Only a result of 1 is reported, as V023 captioned by InsCatg. LintRes is then
                ' set to 0 so the final decision gives "0". An empty InsCatg leaves LintRes at -1.
                If LintRes = "1" Then
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tInsHead", "InsCatg")
                    strerrmsg1 = objthedll.FNReadResource("V023", Lstrlang, "MSG")
                    Dim strErr As String = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", strErr)
                    StrRet(1) = strerrmsg
                    LintRes = "0"
                End If
            End If
            If highlevel <> "" Then
                StrLclRet = objDAL.FnchkHghLvl(strunqid, highlevel)
                ' Only a data-layer slot 0 of "1" is reported, as V002 captioned by TopLvl.
                If StrLclRet(0) = "1" Then
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tInsHead", "TopLvl")
                    strerrmsg1 = objthedll.FNReadResource("V002", Lstrlang, "MSG")
                    Dim strErr As String = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strErr)
                    StrRet(1) = strerrmsg
                    StrRet(0) = "0"
                End If
            Else
                StrRet(0) = "-1"
            End If
            ' This final status replaces anything set above. It is "-1" when every check is -1,
            ' "1" when the key lookup gave 1 and nothing else failed, and "0" otherwise. For
            ' example, operation M with a key lookup of 1, a name check of -1 and an empty TopLvl
            ' gives "1".
            If intretval = -1 And StrLclRet(0) = "-1" And LintRes = "-1" Then
                StrRet(0) = "-1"
            ElseIf intretval = 1 And StrLclRet(0) = "-1" And LintRes = "-1" Then
                StrRet(0) = "1"
            Else
                StrRet(0) = "0"
            End If
            Return StrRet
        Catch ex As Exception
            Throw

        End Try
    End Function

    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
    Public Property ScrXmlCaption() As String
        Get
            Return _scrxmlcaption
        End Get
        Set(ByVal value As String)
            _scrxmlcaption = value
        End Set
    End Property
End Class
