' Validates an interest master record. The XML message is parsed once against ScrXmlSchema for the
' data row (CODE, DESCR, SEQORDER) and once for its header (user, screen, menu, operation tag,
' language). The code, description and sequence-order checks then run in turn through
' DAL_InterestMaster, and each one chooses its outcome by the operation tag. Every failure appends
' a captioned, language-specific message. Status starts at "-1", any failed check sets it to "0",
' and the accumulated messages are returned in slot 1.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.DateAndTime
Imports System.DateTime
Imports WELNONO.DAL_Loans

Public Class BL_InterestMaster
    Dim IntResult As Integer
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim dsOM As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection

    Dim objDAL As New DAL_InterestMaster
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim strerrmsg As String
    Private _ScrXmlSchema As String
    Dim _ScrXmlCaption As String
    ''' <summary>
    ''' Header values captured on each call. strunqid is the key passed to every data-layer check.
    ''' </summary>
    Dim str, strunqid, strscrid, strusrid, strlogdt As String
    Dim dshdr As DataSet
    Dim strOPRTN As String
    Dim strretval As String = "-1"
    Dim objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip


    Public Function FnRecValdtn(ByVal XMLmsg As String) As String()
        Try
            Dim Code, Descr, SeqOrdr, Lstrlang
            Dim ds As New DataSet
            Dim LintRes As Integer
            StrRet(0) = "-1"
            strerrmsg = ""
            dsOM = New DataSet
            dshdr = New DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, ScrXmlSchema)
            ' The second parse reads the header fields into dshdr, which supplies the user,
            ' screen, operation tag and language used below.
            objXMLMsg.FuncGetXMLString(XMLmsg, dshdr, ds, strerrmsg)
            strusrid = dshdr.Tables(0).Rows(0)("evUsrId")
            strscrid = dshdr.Tables(0).Rows(0)("evScrId")
            strOPRTN = dshdr.Tables(0).Rows(0)("evOprtnTag")
            ' The unique id is the user id, menu id and timestamp with spaces removed. For user
            ' "u7", menu "m3" and time "10 30 15" it becomes "u7m3103015".
            strunqid = dshdr.Tables(0).Rows(0)("evUsrId") + dshdr.Tables(0).Rows(0)("evMnuId") + Replace(dshdr.Tables(0).Rows(0)("evDateTime"), " ", "")
            Code = dsOM.Tables(0).Rows(0)("CODE")
            Descr = dsOM.Tables(0).Rows(0)("DESCR")
            SeqOrdr = dsOM.Tables(0).Rows(0)("SEQORDER")
            Lstrlang = dshdr.Tables(0).Rows(0)("evUsrBrwLang")
            LintRes = objDAL.FnKeyfldExist(strunqid, strscrid, Code)
            ' A -1 from the code lookup fails NC, GC and N with V023. Any other value fails every
            ' other operation with V002. For example, operation M with a lookup result of 0 sets
            ' status "0" and appends V002.
            If LintRes <> "-1" Then
                If strOPRTN = "NC" Or strOPRTN = "GC" Or strOPRTN = "N" Then
                    StrRet(0) = "-1"
                Else
                    Dim StrMsgParam As String
                    StrRet(0) = "0"
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tInterestMaster", "CODE")
                    Dim strerr, strerr1 As String
                    strerr = objTheDll.FNReadResource("V002", Lstrlang, "MSG")
                    strerr1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerr)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strerr1)
                End If
            Else
                If strOPRTN = "NC" Or strOPRTN = "GC" Or strOPRTN = "N" Then
                    StrRet(0) = "0"
                    Dim StrMsgParam As String
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tInterestMaster", "CODE")
                    Dim strerr, strerr1 As String
                    strerr = objTheDll.FNReadResource("V023", Lstrlang, "MSG")
                    strerr1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerr)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", strerr1)
                Else
                    StrRet(0) = "-1"
                End If
            End If
            ' A recorded description fails NC and GC; it leaves the code check's status as it is.
            LintRes = objDAL.FnDescrExist(strunqid, strscrid, Descr)
            If LintRes = "-1" Then
                If strOPRTN = "NC" Or strOPRTN = "GC" Then
                    StrRet(0) = "0"
                    Dim StrMsgParam As String
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tInterestMaster", "DESCR")
                    Dim strerr, strerr1 As String
                    strerr = objTheDll.FNReadResource("V023", Lstrlang, "MSG")
                    strerr1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerr)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", strerr1)
                End If
            End If
            ' Sequence order is checked only for NC, MC and GC, not for N. A data-layer slot 0 of
            ' "-1" passes, "1" appends V054 followed by the detail text from slot 1, and any other
            ' value appends V023. Both failures set status "0".
            If strOPRTN = "NC" Or strOPRTN = "MC" Or strOPRTN = "GC" Then
                Dim strmsg As String
                StrLclRet = objDAL.FnSeqOrderExist(strunqid, strscrid, SeqOrdr, strOPRTN, Code)
                If StrLclRet(0) <> "-1" Then
                    If StrLclRet(0) = "1" Then
                        strmsg = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tInterestMaster", "SEQORDER")
                        ' The caption gets a trailing "|" before the V054 resource is filled in,
                        ' and the data layer's slot 1 text is added after a space.
                        strmsg = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(strmsg & "|", objTheDll.FNReadResource("V054", Lstrlang, "MSG"))
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V054", "VALIDATION", strmsg & " " & StrLclRet(1))
                        StrRet(0) = "0"
                    Else
                        Dim StrMsgParam As String
                        StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tInterestMaster", "SEQORDER")
                        Dim strerr, strerr1 As String
                        strerr = objTheDll.FNReadResource("V023", Lstrlang, "MSG")
                        strerr1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerr)
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", strerr1)
                        StrRet(0) = "0"
                    End If
                End If
            End If
            ' Messages from all failing checks accumulate here, because no check stops the later
            ' ones from running.
            StrRet(1) = strerrmsg
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Schema for the data-row parse; it must be set before FnRecValdtn is called.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

    ''' <summary>
    ''' Source of the field captions used in the validation messages.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property

End Class
