' Validates a security master record and builds the messages shown to the user. FnRecValdtn parses
' the same XML message twice. The first pass, into dsOM with the schema, gives the record fields.
' The second pass, into dsMain, gives the envelope: operation tag, user, menu, time and language.
' Three checks then run through Cls_BL_SecMaster's DAL: top level, key existence, and security
' name. Each failure appends a localized V002 or V023 message. Finally StrRet(0) becomes "0" if
' any check failed and otherwise stays "-1", and StrRet(1) holds the messages. ScrXmlSchema and
' ScrXmlCaption must be set first.
Imports System
Imports System.Math
Imports System.Type
Imports WELNONOFRW.FRW
Imports WELNONO.DAL_Loans
Imports WELNONOFRW.FRW.TTXMLMessage
Public Class Cls_BL_SecMaster
#Region " Developer Declarations "

    Private strretval As String
    Private strvalhigh As String
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Dim dsOM As DataSet
    Private colParam As Collection
    Private ColnEntVar() As Collection

    Private objDAL As New Cls_DAL_SecMaster
    Private objXMLMsg As New TTXMLMessage.clsXMLMessage
    Private strerrmsg As String
    Private _ScrXmlSchema As String
    Private retval As String

    Private objthedll As New TTDeveloper.StrManip
#End Region

    Public Function FnRecValdtn(ByVal XMLmsg As String) As String()
        Try
            ' All three states are reset because they are instance fields that persist between
            ' calls.
            strretval = "-1"
            StrRet(0) = "-1"
            strvalhigh = "-1"
            strerrmsg = ""
            dsOM = New DataSet
            Dim ent As New DataSet
            Dim dsMain As New DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            objXMLMsg.FuncGetXMLString(XMLmsg, dsMain, ent, strerrmsg)
            Dim seccode, secname, toplvl As Object
            Dim strOpTag As Object
            Dim strUnqID As Object
            Dim strLang As Object
            seccode = dsOM.Tables(0).Rows(0).Item("SecCode")
            secname = dsOM.Tables(0).Rows(0).Item("SecName")
            toplvl = dsOM.Tables(0).Rows(0).Item("TopLevel")
            strOpTag = dsMain.Tables(0).Rows(0).Item("evOprtnTag")
            ' The unique ID is the user ID, menu ID and time string joined together with spaces
            ' removed. For example, "U1", "M2" and "12 30" give "U1M21230".
            strUnqID = dsMain.Tables(0).Rows(0).Item("evUsrId") + dsMain.Tables(0).Rows(0).Item("evMnuId") + Replace(dsMain.Tables(0).Rows(0).Item("evDateTime"), " ", "")
            strLang = dsMain.Tables(0).Rows(0).Item("evUsrBrwLang")

            ' The top level check runs only when TopLevel is filled in.
            If Not dsOM.Tables(0).Rows(0).Item("TopLevel") = "" Then
                retval = objDAL.FnTopLvlChk(strUnqID, toplvl)
                ' A record naming its own SecCode as its top level is forced to fail, whatever the
                ' DAL returned.
                If dsOM.Tables(0).Rows(0).Item("TopLevel") = dsOM.Tables(0).Rows(0).Item("SecCode") Then retval = "0"
                If Not retval = "-1" Then
                    strvalhigh = "0"
                    StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tSecMaster", "TopLevel")
                    strerrmsg1 = objthedll.FNReadResource("V002", strLang, "MSG")
                    Dim strtempmsg As String = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strtempmsg)
                End If
            End If
            ' An existing key is ignored under NC and GC, where strretval stays "-1". Under any
            ' other tag it is reported as V002 on SecCode.
            retval = objDAL.FnKeyfldExist(strUnqID, seccode)
            If Not retval = "-1" Then
                If strOpTag = "NC" Or strOpTag = "GC" Then
                    strretval = "-1"
                Else
                    strretval = "0"
                    StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tSecMaster", "SecCode")
                    strerrmsg1 = objthedll.FNReadResource("V002", strLang, "MSG")
                    Dim strtempmsg As String = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strtempmsg)
                End If
            End If
            ' The name check runs only for NC, GC and MC. A result of "-1" adds V023 only under NC
            ' or GC, so under MC the call never produces a message.
            If strOpTag = "NC" Or strOpTag = "GC" Or strOpTag = "MC" Then
                retval = objDAL.FnSecNameChk(strUnqID, secname)
                Select Case retval
                    Case Is = "-1"
                        If strOpTag = "NC" Or strOpTag = "GC" Then
                            strretval = "0"
                            StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tSecMaster", "SecName")
                            strerrmsg1 = objthedll.FNReadResource("V023", strLang, "MSG")
                            Dim strtempmsg As String = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                            strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", strtempmsg)
                        End If
                End Select
            End If
            ' Either state turning "0" marks the record invalid. StrRet(0) was reset to "-1" at
            ' the top of the call.
            If (Not strretval = "-1") Or (Not strvalhigh = "-1") Then
                StrRet(0) = "0"
            End If
            ' Always assigned, so it is an empty string when every check passed.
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

    ''' <summary>
    ''' These fields hold the caption text and message parts that FnRecValdtn reads and writes
    ''' during message building.
    ''' </summary>
    Dim _ScrXmlCaption As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String

End Class
