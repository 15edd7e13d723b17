' Turns yes/no answers from DAL_ReceiptNoModification about branch, product and account IDs into a
' status and a captioned validation message. Each of the three functions follows the same path. It
' makes one DAL call and looks up the caption of a DEP_tDupCertDetl column in the caption XML set
' through ScrXmlCaption. It then reads resource message V023 or V031 in the given language and
' appends the result to the incoming message text. A True answer gives status "-1" with V023, and
' a False answer gives "0" with V031. Each call builds its own result array, so calls share no
' state except the caption text and the DAL object.
Imports WELNONO.BL_LOANS
Imports Microsoft.VisualBasic.Collection
Imports WELNONOFRW.FRW
Namespace Global.WELNONO
''' <summary>
''' Declared inside Namespace Global.WELNONO, so its full name is WELNONO.BL_ReceiptNoModification
''' whatever the project's root namespace is.
''' </summary>
Public Class BL_ReceiptNoModification

    '-----------------------------------------------------------------------
    '------------------- variables used for this class ---------------------
    '-----------------------------------------------------------------------

    Dim ObjDAL As New DAL_ReceiptNoModification
    '-----------------------------------------------------------------------
    '------------------- properites used for this class --------------------
    '-----------------------------------------------------------------------

    Private _ScrXmlCaption As String
    Private _ScrXmlSchema As String

    ''' <summary>
    ''' Every branch of the three check functions reads a column caption from this value, so it is
    ''' set before they are called.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property

    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
    '-----------------------------------------------------------------------
    '------------------- functions used for this class ---------------------
    '-----------------------------------------------------------------------

    '-----------------------------------------------------------------------
    '   Name                    :   FnChkARCAcctID 
    '   Purpose                 :   to check given ARC Acct ID exists or not
    '   Input Parameters        :   Unique Id, BrnId, PrdID, AcctID, StrErrMsg
    '   Output Parameter        :   String Array  
    '                               String Array 
    '   Returns Value.          :   String Array    
    '------------------------------------------------------------------------
    Public Function FnChkARCAcctID(ByVal UniqueId As String, ByVal BrnID As String, ByVal PrdID As String, ByVal AcctID As String, ByVal StrErrMsg As String, ByVal strlang As String, ByVal strOPRTN As String) As String()
        ' A local array, so each call returns a new one: slot 0 holds the status and slot 1 the
        ' message text.
        Dim StrRslt(2) As String
        Dim objStrMnpl As New TTDeveloper.StrManip
        Dim objXMLMsg As New TTXMLMessage.clsXMLMessage
        '-----------------------------------------------------------------------
        '------------------- operations performed in this functions -------------
        '-----------------------------------------------------------------------
        Dim strMsg, strTableCode As String
        Dim strMsgParam As String
        Dim strKeyFldCap As String
        Dim strColumnCode As String

        ' strOPRTN is passed to the DAL and also chooses the message wording below. The caption is
        ' always taken for column AcctID of DEP_tDupCertDetl.
        If ObjDAL.IsARCAcctID(UniqueId, BrnID, PrdID, AcctID, strOPRTN) Then

            strTableCode = "DEP_tDupCertDetl"
            strColumnCode = "AcctID"
            strKeyFldCap = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTableCode, strColumnCode)
            strMsgParam = objStrMnpl.FNReadResource("V023", strlang, "MSG")
            ' With "N", the fixed English text "Details Already Exist!" replaces the captioned
            ' V023 text. With any other value, the AcctID caption is merged into the V023 resource
            ' text.
            If strOPRTN = "N" Then
                strMsg = "Details Already Exist!"
            Else
                strMsg = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strKeyFldCap, strMsgParam)
            End If
            ' StrErrMsg is ByVal, so the caller's variable is not changed. Whatever the caller
            ' passed is the base the new message is appended to, and the result reaches the caller
            ' only through StrRslt(1).
            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", strMsg, "")
            StrRslt(0) = "-1"
            StrRslt(1) = StrErrMsg

        Else
            strTableCode = "DEP_tDupCertDetl"
            strColumnCode = "AcctID"
            strKeyFldCap = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTableCode, strColumnCode)
            strMsgParam = objStrMnpl.FNReadResource("V031", strlang, "MSG")
            ' The False branch always uses the captioned V031 form, whatever strOPRTN holds.
            strMsg = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strKeyFldCap, strMsgParam)
            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", strMsg, "")
            StrRslt(0) = "0"
            StrRslt(1) = StrErrMsg
        End If
        '-----------------------------------------------------------------------
        '------------------- operations performed in this functions -------------
        '-----------------------------------------------------------------------

        Return StrRslt
    End Function
#Region "Checking Brd Prd Acct(Multi1)"
    '-----------------------------------------------------------------------
    '------------------- section demarkator of functions -------------------
    '-----------------------------------------------------------------------
    Public Function FnChk_BrdPrdAcct(ByVal UniqueId As String, ByVal strBrId As String, ByVal strPrdId As String, ByVal strID As String, ByVal StrErrMsg As String, ByVal strlang As String, ByVal intIDCode As Integer) As String()
        Dim StrRslt(2) As String
        Dim objStrMnpl As New TTDeveloper.StrManip
        Dim objXMLMsg As New TTXMLMessage.clsXMLMessage
        '-----------------------------------------------------------------------
        '------------------- operations performed in this functions -------------
        '-----------------------------------------------------------------------

        Dim strMsg, strTableCode As String
        Dim strMsgParam As String
        Dim strKeyFldCap As String
        Dim strColumnCode As String


        ' The DAL gets all three IDs plus intIDCode. True gives status "-1" with V023, and False
        ' gives "0" with V031.
        If ObjDAL.IsBrPrdAcctID(UniqueId, strBrId, strPrdId, strID, intIDCode) Then
            strTableCode = "DEP_tDupCertDetl"
            ' Maps intIDCode to the column whose caption names the field: 1 or 11 give "BrID", 2
            ' or 22 "PrdID", 3 or 33 "AcctID", and any other code "". For example, 22 fails the
            ' first test and passes the second, giving "PrdID". IIf evaluates every argument,
            ' which does no harm here since all of them are constants.
            strColumnCode = IIf(intIDCode = 1 Or intIDCode = 11, "BrID", IIf(intIDCode = 2 Or intIDCode = 22, "PrdID", IIf(intIDCode = 3 Or intIDCode = 33, "AcctID", "")))
            strKeyFldCap = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTableCode, strColumnCode)
            strMsgParam = objStrMnpl.FNReadResource("V023", strlang, "MSG")
            strMsg = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strKeyFldCap, strMsgParam)
            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", strMsg, "")
            StrRslt(0) = "-1"
            StrRslt(1) = StrErrMsg
        Else
            strTableCode = "DEP_tDupCertDetl"
            ' Same mapping as above. An unmapped code such as 4 asks FnReadCaption for column "",
            ' and the message is built from whatever that returns.
            strColumnCode = IIf(intIDCode = 1 Or intIDCode = 11, "BrID", IIf(intIDCode = 2 Or intIDCode = 22, "PrdID", IIf(intIDCode = 3 Or intIDCode = 33, "AcctID", "")))
            strKeyFldCap = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTableCode, strColumnCode)
            strMsgParam = objStrMnpl.FNReadResource("V031", strlang, "MSG")
            strMsg = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strKeyFldCap, strMsgParam)
            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", strMsg, "")
            StrRslt(0) = "0"
            ' The new array carries the passed-in text with V031 appended; the caller's own
            ' StrErrMsg stays as it was.
            StrRslt(1) = StrErrMsg
        End If
        '-----------------------------------------------------------------------
        '------------------- operations performed in this functions -------------
        '-----------------------------------------------------------------------

        Return StrRslt
    End Function
#End Region
#Region "Checking Brd Prd Acct_View(Multi1)"
    '-----------------------------------------------------------------------
    '------------------- section demarkator of functions -------------------
    '-----------------------------------------------------------------------
    Public Function FnChk_BrdPrdAcct_View(ByVal UniqueId As String, ByVal strBrId As String, ByVal strPrdId As String, ByVal strID As String, ByVal StrErrMsg As String, ByVal strlang As String, ByVal intIDCode As Integer) As String()
        Dim StrRslt(2) As String
        Dim objStrMnpl As New TTDeveloper.StrManip
        Dim objXMLMsg As New TTXMLMessage.clsXMLMessage
        '-----------------------------------------------------------------------
        '------------------- operations performed in this functions -------------
        '-----------------------------------------------------------------------

        Dim strMsg, strTableCode As String
        Dim strMsgParam As String
        Dim strKeyFldCap As String
        Dim strColumnCode As String


        ' Same flow as FnChk_BrdPrdAcct, differing only in calling IsBrPrdAcctID_View. A change to
        ' the mapping or message building is needed in both functions to keep them alike.
        If ObjDAL.IsBrPrdAcctID_View(UniqueId, strBrId, strPrdId, strID, intIDCode) Then
            strTableCode = "DEP_tDupCertDetl"
            strColumnCode = IIf(intIDCode = 1 Or intIDCode = 11, "BrID", IIf(intIDCode = 2 Or intIDCode = 22, "PrdID", IIf(intIDCode = 3 Or intIDCode = 33, "AcctID", "")))
            strKeyFldCap = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTableCode, strColumnCode)
            strMsgParam = objStrMnpl.FNReadResource("V023", strlang, "MSG")
            strMsg = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strKeyFldCap, strMsgParam)
            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V023", "VALIDATION", strMsg, "")
            StrRslt(0) = "-1"
            StrRslt(1) = StrErrMsg
        Else
            strTableCode = "DEP_tDupCertDetl"
            ' Column chosen by the same intIDCode mapping: 1/11 BrID, 2/22 PrdID, 3/33 AcctID,
            ' otherwise "".
            strColumnCode = IIf(intIDCode = 1 Or intIDCode = 11, "BrID", IIf(intIDCode = 2 Or intIDCode = 22, "PrdID", IIf(intIDCode = 3 Or intIDCode = 33, "AcctID", "")))
            strKeyFldCap = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTableCode, strColumnCode)
            strMsgParam = objStrMnpl.FNReadResource("V031", strlang, "MSG")
            strMsg = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strKeyFldCap, strMsgParam)
            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V031", "VALIDATION", strMsg, "")
            StrRslt(0) = "0"
            StrRslt(1) = StrErrMsg
        End If
        '-----------------------------------------------------------------------
        '------------------- operations performed in this functions -------------
        '-----------------------------------------------------------------------

        Return StrRslt
    End Function
#End Region
End Class
End Namespace
