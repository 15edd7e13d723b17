Option Explicit On

Imports WELNONOFRW.FRW.TTDeveloper.StrManip
Imports WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage

''' <summary>
''' Validates one charge row from an XML message through a ChargeId key lookup and a ChargeName
''' description check.
''' </summary>
Public Class BL_ChrgsEntity
    Dim IntResult As Integer
    Dim StrRet(2), StrLclRet(2) As String
    Dim dsOM As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection

    Dim objDAL As New WELNONO.DAL_Loans.Dal_ChrgsEntity
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objbnksysgen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim strerrmsg As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    Dim _ScrXmlSchema As String
    Private _ScrXmlCaption As String

    ''' <summary>
    ''' Returns StrLclRet: (0) is "-1" or "1" when neither check fails and "0" otherwise; (1) holds
    ''' the accumulated messages, empty when all checks pass.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            IntResult = -1
            StrLclRet(0) = "-1"
            StrLclRet(1) = ""
            strerrmsg = ""
            Dim ChargeId, ChargeName As Object
            Dim intkeyexist As Integer
            Dim StrLang, StrOperationTag As String
            Dim retDesc As Integer = -1
            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            StrLang = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            StrOperationTag = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            ChargeId = dsOM.Tables(0).Rows(0).Item("ChargeId")
            ChargeName = dsOM.Tables(0).Rows(0).Item("ChargeName")
            intkeyexist = "-1"
            'Fnvalidtn of validating the primary key
            If StrOperationTag <> "NC" And StrOperationTag <> "GC" Then
                intkeyexist = objDAL.FnKeyfldExist(strunqid, ChargeId)
                If intkeyexist = "-1" Then
                    StrMsgParam = FnReadCaption(_ScrXmlCaption, "SAM_tChargeEntity", "ChargeId")
                    ' V002 uses the browser language, while V023 below is always read in "en-US".
                    strerrmsg1 = objthedll.FNReadResource("V002", StrLang, "MSG")
                    Dim strMsg = FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strMsg, "")
                    StrLclRet(1) = strerrmsg
                    StrLclRet(0) = 0
                    intkeyexist = "0"
                End If
            End If
            If ChargeName <> "" Then
                retDesc = objDAL.FnChkDesc(strunqid, ChargeName, StrOperationTag)
                ' A result of 1 adds V023 with the ChargeName caption; retDesc becomes 0, so the
                ' final status is "0".
                If retDesc = "1" Then
                    StrMsgParam = FnReadCaption(_ScrXmlCaption, "SAM_tChargeEntity", "ChargeName")
                    strerrmsg1 = objthedll.FNReadResource("V023", "en-US", "MSG")
                    Dim strMsg = FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", strMsg, "")
                    StrLclRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    retDesc = "0"
                End If
            End If
            ' Example: an "NC" operation with an accepted name gives -1 and -1, so "-1"; another
            ' operation whose key lookup returns 1 with an accepted name gives "1"; a failed key
            ' lookup gives 0, so "0".
            If intkeyexist = "-1" And retDesc = "-1" Then
                StrLclRet(0) = "-1"
            ElseIf intkeyexist = "1" And retDesc = "-1" Then
                StrLclRet(0) = "1"
            Else
                StrLclRet(0) = "0"
            End If
            ' StrLclRet is a field, so each call of this instance returns the same array object.
            FnRecValdtn = StrLclRet
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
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
End Class
