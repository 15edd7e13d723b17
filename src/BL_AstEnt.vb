Option Explicit On

Imports WELNONOFRW.FRW.TTDeveloper.StrManip
Imports WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage

''' <summary>
''' Validates one asset class row from an XML message through a key lookup, a description check and
''' a bounds check, combining the three outcomes into one status.
''' </summary>
Public Class BL_AstEnt
    Dim IntResult As Integer
    Dim StrRet(2), StrLclRet(2) As String
    Dim dsOM, dshdr As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection

    Dim objDAL As New WELNONO.DAL_Loans.Dal_AstClsEnt
    Dim objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim strerrmsg As String
    Dim strLang As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    Dim _ScrXmlSchema As String
    Private _ScrXmlCaption As String

    ''' <summary>
    ''' Returns StrLclRet: (0) is "-1" when all three checks return -1, "1" when only the key check
    ''' returns 1, and "0" otherwise; (1) holds the messages added by failed checks.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            IntResult = -1
            StrLclRet(0) = "-1"
            strerrmsg = "" : StrLclRet(1) = ""
            dsOM = New DataSet
            dshdr = New DataSet
            'Retrive the structure of the xml file view the schema 

            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            ' This overload fills dshdr, whose first table holds the browser language and
            ' operation tag read below.
            objXMLMsg.FuncGetXMLString(XMLmsg, dshdr, dsOM, strerrmsg)
            Dim StrBrwLang, StrOperationTag As Object
            Dim AssetCode, AssetDesc, LowBound, UpperBound As Object
            Dim retVal As Integer
            Dim intkeyexist As Object
            Dim IntChkDesc, retDesc As Integer
            ' These values are Objects, so the later comparisons with strings and numbers are
            ' late-bound conversions.
            StrBrwLang = dshdr.Tables(0).Rows(0).Item("evUsrBrwLang")
            StrOperationTag = dshdr.Tables(0).Rows(0).Item("evOprtnTag")
            AssetCode = dsOM.Tables(0).Rows(0).Item("AssetCode")
            AssetDesc = dsOM.Tables(0).Rows(0).Item("AssetDesc")
            LowBound = dsOM.Tables(0).Rows(0).Item("LowBound")
            UpperBound = dsOM.Tables(0).Rows(0).Item("UpperBound")
            IntChkDesc = "-1"
            retVal = objDAL.FnKeyfldExist(strunqid, AssetCode)
            ' For "NC" and "GC" operations the key lookup result is overridden to -1, so the key
            ' result does not change the status.
            If StrOperationTag = "NC" Or StrOperationTag = "GC" Then
                retVal = -1
            End If
            If AssetDesc <> "" Then
                IntChkDesc = objDAL.FnChkDesc(strunqid, AssetDesc, StrOperationTag)
                ' A result of 1 flags the description; IntChkDesc becomes 0, which forces status
                ' "0" below.
                If IntChkDesc = "1" Then
                    StrMsgParam = FnReadCaption(ScrXmlCaption, "LON_tAssetClass", "AssetDesc")
                    strerrmsg1 = objthedll.FNReadResource("V023", StrBrwLang, "MSG")
                    Dim strMsg = FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", strMsg, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    IntChkDesc = "0"
                End If
            End If
            ' Fnchkbound replaces the whole StrRet array; an element 0 of "1" adds message V026
            ' and marks the record as failed.
            StrRet = objDAL.Fnchkbound(strunqid, AssetCode, LowBound, UpperBound, StrOperationTag)
            If StrRet(0) = "1" Then
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V026", "VALIDATION", objthedll.FNReadResource("V026", StrBrwLang, "MSG"), "")
                StrLclRet(0) = "0"
                StrLclRet(1) = strerrmsg
            End If
            ' Example: key 1, bounds "-1" and description -1 give "1"; key 1 with bounds "1" gives
            ' "0", as does any key result other than -1 or 1.
            If retVal = "-1" And StrRet(0) = "-1" And IntChkDesc = "-1" Then
                StrLclRet(0) = "-1"
            Else
                If retVal = "1" And StrRet(0) = "-1" And IntChkDesc = "-1" Then
                    StrLclRet(0) = "1"
                Else
                    StrLclRet(0) = "0"
                End If
            End If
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
