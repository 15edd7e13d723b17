' Validates a sector type record and gathers localized validation messages. FnRecValdtn parses the
' XML message twice. The schema pass gives the record fields into dsOM, and the envelope pass
' gives the operation tag, unique ID parts and language into dsMain. It then runs high level, key
' and name checks through DAL_SectType. Each failure appends a captioned V002 or V023 message.
' StrRet(0) becomes "0" on any failure, and StrRet(1) carries the messages. ScrXmlSchema and
' ScrXmlCaption must be set before the call.
Imports System
Imports System.Math
Imports System.Type
Imports WELNONOFRW.FRW
Imports WELNONO.DAL_Loans
Imports WELNONOFRW.FRW.TTXMLMessage
Public Class SectorType
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Dim dsOM As DataSet
    Private colParam As Collection
    Private ColnEntVar() As Collection
    Private objDAL As New DAL_SectType
    Private objXMLMsg As New TTXMLMessage.clsXMLMessage
    Private strerrmsg As String
    Private _ScrXmlSchema As String
    Private retval As String
    Private StrMsgParam As String
    Private strerrmsg1 As String
    Private strvalhigh As String
    Private objthedll As New TTDeveloper.StrManip
    Private strretval As String

    Public Function FnRecValdtn(ByVal XMLmsg As String) As String()
        Try
            ' Each check state is reset at the start of every call, because it is stored in a
            ' field rather than a local.
            strvalhigh = "-1"
            StrRet(0) = "-1"
            strretval = "-1"
            strerrmsg = ""
            Dim ent As New DataSet
            Dim dsMain As New DataSet
            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            objXMLMsg.FuncGetXMLString(XMLmsg, dsMain, ent, strerrmsg)

            Dim SCode, SName, TopLvlCode As Object
            Dim strOpTag As Object
            Dim strUnqID As Object
            Dim strLang As Object
            SCode = dsOM.Tables(0).Rows(0).Item("SectorCode")
            SName = dsOM.Tables(0).Rows(0).Item("SectorName")
            TopLvlCode = dsOM.Tables(0).Rows(0).Item("HighLevel")
            strOpTag = dsMain.Tables(0).Rows(0).Item("evOprtnTag")
            ' The unique ID passed to every DAL call is user ID, menu ID and the time with its
            ' spaces removed, joined together.
            strUnqID = dsMain.Tables(0).Rows(0).Item("evUsrId") + dsMain.Tables(0).Rows(0).Item("evMnuId") + Replace(dsMain.Tables(0).Rows(0).Item("evDateTime"), " ", "")

            strLang = dsMain.Tables(0).Rows(0).Item("evUsrBrwLang")

            ' A blank HighLevel skips this check, which leaves strvalhigh at "-1".
            If Not dsOM.Tables(0).Rows(0).Item("HighLevel") = "" Then
                retval = objDAL.FnHighLvlChk(strUnqID, TopLvlCode)
                ' A sector listed as its own high level is always rejected, regardless of what
                ' FnHighLvlChk returned.
                If dsOM.Tables(0).Rows(0).Item("HighLevel") = dsOM.Tables(0).Rows(0).Item("SectorCode") Then retval = "0"
                If Not retval = "-1" Then
                    strvalhigh = "0"
                    StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tSectorType", "HighLevel")
                    strerrmsg1 = objthedll.FNReadResource("V002", strLang, "MSG")
                    Dim strtempmsg As String = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strtempmsg)
                End If
            End If
            ' Under NC or GC a found key does not fail the record. Under other tags it fails with
            ' V002 on SectorCode.
            retval = objDAL.FnKeyfldExist(strUnqID, SCode)
            If Not retval = "-1" Then
                If strOpTag = "NC" Or strOpTag = "GC" Then
                    strretval = "-1"
                Else
                    strretval = "0"
                    StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tSectorType", "SectorCode")
                    strerrmsg1 = objthedll.FNReadResource("V002", strLang, "MSG")
                    Dim strtempmsg As String = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strtempmsg)
                End If
            End If

            ' The name check runs for every operation tag. A result of "-1" fails the record only
            ' under NC or GC.
            retval = objDAL.FnSecNameChk(strUnqID, SName)
            If retval = "-1" Then
                If strOpTag = "NC" Or strOpTag = "GC" Then
                    strretval = "0"
                    StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tSectorType", "SectorName")
                    strerrmsg1 = objthedll.FNReadResource("V023", strLang, "MSG")
                    Dim strtempmsg As String = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", strtempmsg)
                End If
            End If

            ' Example: under tag MC with a found key, strretval becomes "0", so StrRet(0) is "0"
            ' even when the high level check passed.
            If (Not strretval = "-1") Or (Not strvalhigh = "-1") Then
                StrRet(0) = "0"
            End If
            ' Always assigned, so StrRet(1) is an empty string when no check added a message.
            StrRet(1) = strerrmsg
            Return StrRet
        Catch
            Throw
        End Try
    End Function

#Region "Property"

    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
#End Region

    Property ScrXmlCaption() As String
        Get
            ScrXmlCaption = _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property

    Dim _ScrXmlCaption As String


End Class
