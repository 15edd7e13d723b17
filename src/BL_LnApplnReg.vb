' Validates a loan application registration message. FnRecValdtn parses the XML with the screen
' schema into dsOM and without it into an event header set ds. It builds a unique id from the
' user, the menu and the event time. It then checks the customer, branch, product, application
' number and, for some operations, the sanctioning person. Each failure appends a V002 message in
' the user's browser language. For operation "D" the result comes from FnLnApplnRegChk; otherwise
' StrRet(0) is "0" when any check failed and "-1" when none did.
Imports System.Data
Imports TTDataAccess
Imports WELNONOFRW
Imports WELNONOFRW.FRW
Imports WELNONO.DAL_Loans

Public Class BL_LnApplnReg

    Dim StrRet(2) As String 'Variable to return values to XML Dataset function
    Dim dsOM As DataSet
    Dim ColnEntVar() As Collection
    Dim objDAL As New WELNONO.DAL_Loans.DAL_LnApplnReg()
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim strerrmsg As String
    Private _ScrXmlSchema As String
    Dim intretval As Integer
    Dim strretval As String = "-1"
    Dim cusid As String
    Dim prid As String
    Dim brid As String
    Dim objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip()
    Dim retval As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    Private _ScrXmlCaption As String


    ''' <summary>
    ''' Returns StrRet, where StrRet(1) holds every message appended in this call. StrRet(0) is "-1"
    ''' on success, "0" on a failed check, or "1" when the "D" registration check fails.
    ''' </summary>
    Public Function FnRecValdtn(ByVal XMLmsg As String) As String()

        Try
            ' The result and status fields live on the instance, so they are reset at the start of
            ' each call.
            StrRet(0) = "-1"
            ' intretval is an Integer, and VB converts the text "-1" to the number -1 both here
            ' and in the later comparisons.
            intretval = "-1"
            strretval = "-1"
            strerrmsg = ""
            Dim ds, dt As New DataSet
            dsOM = New DataSet()

            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            'building DataSet object
            objXMLMsg.FuncGetXMLString(XMLmsg, ds, dt, strerrmsg)

            Dim s_LangCodegu, s_LaNo As Object
            s_LangCodegu = ds.Tables(0).Rows(0).Item("evUsrBrwLang")
            s_LaNo = dsOM.Tables(0).Rows(0).Item("LANo")
            ' The unique id joins user id, menu id and event time with spaces removed. For
            ' example, "U1", "M5" and "12 30" give "U1M51230".
            Dim s_Unqid As Object = ds.Tables(0).Rows(0).Item("evUsrId") + ds.Tables(0).Rows(0).Item("evMnuId") +
                   Replace(ds.Tables(0).Rows(0).Item("evDateTime"), " ", "")
            Dim strtranstype As Object
            strtranstype = ds.Tables(0).Rows(0).Item("evOprtnTag")
            ' The customer check runs only when CusID is filled; any result other than "-1" marks
            ' a failure.
            If dsOM.Tables(0).Rows(0).Item("CusID") <> "" Then
                cusid = dsOM.Tables(0).Rows(0).Item("CusID")
                retval = objDAL.FnCustIdchk(s_Unqid, cusid)
                If retval <> "-1" Then
                    strretval = "0"
                    StrMsgParam = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tLnApplnReg", "CusID")
                    strerrmsg1 = objthedll.FNReadResource("V002", s_LangCodegu, "MSG")
                    Dim strmsg As String = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strmsg, "")
                End If
            End If

            If dsOM.Tables(0).Rows(0).Item("BrID") <> "" Then
                brid = dsOM.Tables(0).Rows(0).Item("BrID")

                Dim s_valbranchcode As Object
                Dim s_valmnucode As Object
                s_valbranchcode = ds.Tables(0).Rows(0).Item("evBrId")
                s_valmnucode = ds.Tables(0).Rows(0).Item("evMnuId")
                Dim objbr As New DAL_SAMCommon()
                retval = objbr.FnIsValidBrId(s_Unqid, brid, s_valbranchcode, s_valmnucode)
                ' FnIsValidBrId is compared as text, so a Boolean True converts to "True" and
                ' passes.
                If retval <> "True" Then
                    strretval = "0"
                    StrMsgParam = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tLnApplnReg", "BrID")
                    strerrmsg1 = objthedll.FNReadResource("V002", s_LangCodegu, "MSG")
                    Dim strmsg As String = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strmsg, "")
                End If
            End If

            If dsOM.Tables(0).Rows(0).Item("PrdID") <> "" Then
                prid = dsOM.Tables(0).Rows(0).Item("PrdID")

                retval = objDAL.FnPrdIDchk(s_Unqid, prid)
                If retval <> "-1" Then
                    strretval = "0"
                    StrMsgParam = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tLnApplnReg", "PrdID")
                    strerrmsg1 = objthedll.FNReadResource("V002", s_LangCodegu, "MSG")
                    Dim strmsg As String = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strmsg, "")
                End If
            End If


            ' A result other than -1 means the application number already exists. That is accepted
            ' for the NC, GC and N operations and flagged on LANo for the others.
            intretval = objDAL.FnKeyfldExist(s_Unqid, s_LaNo)
            If intretval <> "-1" Then
                If (strtranstype = "NC" Or strtranstype = "GC" Or strtranstype = "N") Then
                    intretval = "-1"
                Else
                    intretval = "0"
                    StrMsgParam = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tLnApplnReg", "LANo")
                    strerrmsg1 = objthedll.FNReadResource("V002", s_LangCodegu, "MSG")
                    Dim strmsg As String = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strmsg, "")
                End If
            End If

            ' The "D" operation is decided by FnLnApplnRegChk and returns early, so the sanction
            ' check below does not run for it.
            If strtranstype = "D" Then
                objDAL.ScrXmlCaption = Me._ScrXmlCaption
                objDAL.ScrXmlSchema = Me._ScrXmlSchema
                ' strretval is replaced here, so for "D" only this check decides StrRet(0).
                ' Messages from the earlier checks still go out in StrRet(1).
                strretval = objDAL.FnLnApplnRegChk(s_Unqid, brid, prid, s_LaNo)
                If strretval <> "-1" Then
                    Dim strV099Msg As String = objthedll.FNReadResource("V099", s_LangCodegu, "MSG")

                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V099", "VALIDATION", strV099Msg, "")
                End If

                If strretval <> "-1" Then
                    StrRet(0) = "1"
                Else
                    StrRet(0) = "-1"
                End If
                StrRet(1) = strerrmsg
                Return StrRet
            End If


            ' The sanctioning person is checked only for the NC, GC and MC operations, and only
            ' when SanctionBy is filled.
            If (strtranstype = "NC" Or strtranstype = "GC" Or strtranstype = "MC") Then
                objDAL.ScrXmlCaption = Me._ScrXmlCaption
                objDAL.ScrXmlSchema = Me._ScrXmlSchema
                Dim SanctionBy As Object
                SanctionBy = dsOM.Tables(0).Rows(0).Item("SanctionBy")
                If SanctionBy <> "" Then
                    If objDAL.Fnsanctchk(s_Unqid, SanctionBy) <> "-1" Then
                        intretval = "0"
                        StrMsgParam = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tLnApplnReg", "SanctionBy")
                        strerrmsg1 = objthedll.FNReadResource("V002", s_LangCodegu, "MSG")
                        Dim strmsg As String = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strmsg, "")
                    End If
                End If
            End If

            ' strretval carries the customer, branch and product failures, and intretval carries
            ' the application number and sanction failures; either one marks the record as failed.
            If strretval <> "-1" Or intretval <> "-1" Then
                StrRet(0) = "0"
            End If
            StrRet(1) = strerrmsg
            Return StrRet

        Catch Excep As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' scrxmlschema
    ''' </summary>
    ''' <remarks>Schema used to read the screen's XML message</remarks>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

    ''' <summary>
    ''' scrxmlcaption
    ''' </summary>
    ''' <remarks>Used to Read Caption for particular screen and Language selected in enterprise manager</remarks>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property


End Class
