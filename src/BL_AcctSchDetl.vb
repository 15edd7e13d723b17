Imports System.Math
Imports System.Data.SqlClient
Imports System.Collections.ArrayList
Imports System.Collections.CollectionBase
Imports System.ApplicationException
Imports TTDataAccess.DataAccess
Imports TTDataAccess.DataAccess.DB_Trans
Imports System.EventArgs
Imports WELNONOFRW.FRW.TTDeveloper
Imports System.Data.SqlClient.SqlParameterCollection
Imports WELNONO.DAL_Loans
Imports WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
Imports WELNONOFRW.FRW.TTXMLMessage

''' <summary>
''' Validates an account schedule detail request. It parses the XML message into an entity dataset
''' and an event dataset, then runs a chain of checks through DAL_AcctSchDetl and DAL_SAMCommon.
''' Each failure is appended to an error XML string, and the method returns the status and that
''' string in an array.
''' </summary>
Public Class BL_AcctSchDetl

    ''' <summary>
    ''' StrRet(0) carries the status code and StrRet(1) the accumulated error XML; the array has
    ''' three slots (0 to 2) but only the first two are written.
    ''' </summary>
    Dim StrRet(2) As String
    Dim dsOM As DataSet
    Dim ColnEntVar() As Collection
    Dim objDAL As New DAL_AcctSchDetl

    Dim objXMLMsg As New clsXMLMessage
    ''' <summary>
    ''' FnRecValdtn resets strerrmsg to this same empty ERRMSG element at the start of every call,
    ''' so messages from an earlier call on the same instance do not carry over.
    ''' </summary>
    Dim strerrmsg As String = "<ERRMSG></ERRMSG>"
    Dim _ScrXmlSchema As String
    Dim objthedll As New StrManip
    Dim intretval As Integer
    ''' <summary>
    ''' strretval stays "-1" unless the key-exists check or the delete approval check changes it; at
    ''' the end a non "-1" value replaces StrRet(0).
    ''' </summary>
    Dim strretval As String = "-1"
    Dim _ScrXmlCaption As String
    Dim acctid As String
    Dim prid As String
    Dim brid As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    Dim strbusndt As String
    Dim retval As String


    ''' <summary>
    ''' StrRet(0) is "-1" when nothing failed and "0" when a validation failed; for delete it can
    ''' also be "1". The checks do not stop at the first failure, so one call can append several
    ''' messages.
    ''' </summary>
    Function FnRecValdtn(ByVal XMLmsg As String) As String()
        Try
            dsOM = New DataSet()
            Dim IntSpdMaximum, IntSpdMinmum As Double
            Dim dsEV As New DataSet()
            Dim dsEV1 As New DataSet()
            ' The instance keeps its status fields between calls, so they are reset here before
            ' any check runs.
            StrRet(0) = "-1"
            strretval = "-1"
            strerrmsg = "<ERRMSG></ERRMSG>"

            ' The ScrXmlSchema value is passed into this parse, so the property should be set
            ' before FnRecValdtn is called.
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)

            ' This overload fills dsEV, whose first table holds the event context values read
            ' below.
            objXMLMsg.FuncGetXMLString(XMLmsg, dsEV, dsEV1, strerrmsg)
            Dim strrevid As Object = dsOM.Tables(0).Rows(0)("RevID")
            strbusndt = dsEV.Tables(0).Rows(0)("evBusnsDt")

            Dim stroprtag As Object = dsEV.Tables(0).Rows(0)("evOprtnTag")
            ' CtxUsrId joins user id, menu id and the event time with spaces removed: user "U1",
            ' menu "M7" and time "10 30" give "U1M71030". It is the first argument to every DAL
            ' call here.
            Dim CtxUsrId As Object = dsEV.Tables(0).Rows(0)("evUsrId") + dsEV.Tables(0).Rows(0)("evMnuId") + Replace(CType(dsEV.Tables(0).Rows(0)("evDateTime"), String), " ", "")

            Dim struselang As Object = dsEV.Tables(0).Rows(0)("evUsrBrwLang")
            Dim strevBrid As Object = dsEV.Tables(0).Rows(0)("evBrId")
            Dim strevMnuid As Object = dsEV.Tables(0).Rows(0)("evMnuId")
            brid = CType(dsOM.Tables(0).Rows(0)("BrID"), String)
            prid = CType(dsOM.Tables(0).Rows(0)("PrdId"), String)
            acctid = CType(dsOM.Tables(0).Rows(0)("AcctID"), String)
            'Checking for row exists in the table
            retval = objDAL.FnKeyfldExist(CtxUsrId, brid, prid, acctid, strrevid)
            ' Any result other than "-1" is treated as an existing row for this branch, product,
            ' account and revision. For tags NC, GC or N that only sets intretval to 1. Any other
            ' tag records V002 with the RevID caption and sets strretval to "0".
            If retval <> "-1" Then
                If stroprtag = "NC" Or stroprtag = "GC" Or stroprtag = "N" Then
                    intretval = 1
                Else
                    intretval = 0
                    strretval = "0"
                    Dim StrMsgParam As String = FnReadCaption(ScrXmlCaption, "LON_tAcctSchDetl", "RevID")
                    Dim strerrmsg1 As String = objthedll.FNReadResource("V002", struselang, "MSG")
                    Dim strerrmsg2 As String = FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strerrmsg2, "")
                End If
            End If

            'Checking Branch exists or not
            Dim objBLSamcommon As New DAL_SAMCommon
            ' The result is converted to a string and compared with "True", so only a True result
            ' passes the branch check.
            retval = CType(objBLSamcommon.FnIsValidBrId(CtxUsrId, brid, strevBrid, strevMnuid), String)
            If retval <> "True" Then
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V012", "VALIDATION", objthedll.FNReadResource("V012", struselang, "MSG"), "")
                StrRet(1) = strerrmsg
                StrRet(0) = "0"
            End If

            'Checking PrdId is exists in product hdr table
            retval = objDAL.FnPrdIDchk(CtxUsrId, prid)
            If retval <> "-1" Then
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V009", "VALIDATION", objthedll.FNReadResource("V009", struselang, "MSG"), "")
                StrRet(1) = strerrmsg
                StrRet(0) = "0"
            End If

            ' The expiry check FnExpAcctIDchk runs only when the account check passed and the
            ' event job role is not EDPCLRK.
            retval = objDAL.FnAcctIDchk(CtxUsrId, brid, prid, acctid)
            If retval <> "-1" Then
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V015", "VALIDATION", objthedll.FNReadResource("V015", struselang, "MSG"), "")
                StrRet(1) = strerrmsg
                StrRet(0) = "0"
            Else
                If dsEV.Tables(0).Rows(0)("evJobRole") <> "EDPCLRK" Then
                    retval = objDAL.FnExpAcctIDchk(CtxUsrId, brid, prid, acctid, strbusndt)
                    If retval <> "-1" Then
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V256", "VALIDATION", objthedll.FNReadResource("V256", struselang, "MSG"), "")
                        StrRet(1) = strerrmsg
                        StrRet(0) = "0"
                    End If
                End If
            End If

            ' Purpose checks apply only to tags NC, GC and MC. The three purpose comparisons are
            ' independent, but one row holds one purpose, so at most one block runs.
            If stroprtag = "NC" Or stroprtag = "GC" Or stroprtag = "MC" Then
                If dsOM.Tables("LON_tAcctSchDetl").Rows(0)("PurPose") = "Rephase" Then
                    'if accnt is not rephased then stop processing
                    retval = objDAL.FnRegAcctIDchk(CtxUsrId, brid, prid, acctid, strbusndt)
                    If retval <> "-1" Then
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V257", "VALIDATION", objthedll.FNReadResource("V257", struselang, "MSG"), "")
                        StrRet(1) = strerrmsg
                        StrRet(0) = "0"
                    End If
                End If
                ' For Regularise, V258 is recorded if FnForeAcctIDchk fails. FnRegAcctIDchk is
                ' tried only when it passes, so at most one of V258 and V257 is appended.
                If dsOM.Tables("LON_tAcctSchDetl").Rows(0)("PurPose") = "Regularise" Then
                    'if accnt is not regularised then
                    retval = objDAL.FnForeAcctIDchk(CtxUsrId, brid, prid, acctid, strbusndt)
                    If retval <> "-1" Then
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V258", "VALIDATION", objthedll.FNReadResource("V258", struselang, "MSG"), "")
                        StrRet(1) = strerrmsg
                        StrRet(0) = "0"
                    Else
                        'if accnt is not regularised
                        retval = objDAL.FnRegAcctIDchk(CtxUsrId, brid, prid, acctid, strbusndt)
                        If retval <> "-1" Then
                            strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V257", "VALIDATION", objthedll.FNReadResource("V257", struselang, "MSG"), "")
                            StrRet(1) = strerrmsg
                            StrRet(0) = "0"
                        End If


                    End If
                End If
                If dsOM.Tables("LON_tAcctSchDetl").Rows(0)("PurPose") = "Foreclosure" Then
                    'if accnt is not forecloser then 
                    retval = objDAL.FnForeAcctIDchk(CtxUsrId, brid, prid, acctid)
                    If retval <> "-1" Then
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V259", "VALIDATION", objthedll.FNReadResource("V259", struselang, "MSG"), "")
                        StrRet(1) = strerrmsg
                        StrRet(0) = "0"
                    End If

                End If
            End If
            Dim DsPrdSch As New DataSet
            Dim DsIntDv As New DataSet

            Dim strintdiv() As String
            Dim intdiv() As String
            Dim prdidx As String

            prdidx = dsOM.Tables("LON_tAcctSchDetl").Rows(0)("PrdID")
            ' Both DAL calls return an array whose second element is XML. FnXMLToDS turns it into
            ' a DataSet, and only the first row of each is read.
            strintdiv = objDAL.FnIntDiv(CtxUsrId, prdidx)
            DsPrdSch = objthedll.FnXMLToDS(strintdiv(1), "")
            intdiv = objDAL.FnIntDivVal(CtxUsrId, prdidx)
            DsIntDv = objthedll.FnXMLToDS(intdiv(1), "")

            ' The spread check runs only when the product has IsIntDev "Y". RevIntVariance picks
            ' the bound: "Lsthan" uses MinIntSpread and "Grthan" uses MaxIntSpread. Any other
            ' value skips the check.
            If DsPrdSch.Tables(0).Rows(0)("IsIntDev") = "Y" Then

                IntSpdMinmum = DsIntDv.Tables(0).Rows(0)("MinIntSpread")

                IntSpdMaximum = DsIntDv.Tables(0).Rows(0)("MaxIntSpread")

                If dsOM.Tables("LON_tAcctSchDetl").Rows(0)("RevIntVariance") = "Lsthan" Then

                    If CType(dsOM.Tables("LON_tAcctSchDetl").Rows(0)("RevIntVarRate"), Double) > IntSpdMinmum Then
                        StrRet(0) = "0"
                        StrMsgParam = FnReadCaption(_ScrXmlCaption, "LON_tAcctSchDetl", "RevIntVarRate")
                        StrMsgParam = StrMsgParam + "|" + DsIntDv.Tables(0).Rows(0)("MinIntSpread")
                        Dim strerrmsg2 As String = FnAssgnMsgParam(StrMsgParam, objthedll.FNReadResource("V007", struselang, "MSG"))
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V007", "Validation", strerrmsg2, "")
                    End If


                ElseIf dsOM.Tables("LON_tAcctSchDetl").Rows(0)("RevIntVariance") = "Grthan" Then
                    ' Example: MaxIntSpread 2.5 and a Grthan rate of 3 give 3 > 2.5, so V007 is
                    ' recorded with the parameter "caption|2.5".
                    If CType(dsOM.Tables("LON_tAcctSchDetl").Rows(0)("RevIntVarRate"), Double) > IntSpdMaximum Then
                        StrRet(0) = "0"
                        StrMsgParam = FnReadCaption(_ScrXmlCaption, "LON_tAcctSchDetl", "RevIntVarRate")
                        StrMsgParam = StrMsgParam + "|" + DsIntDv.Tables(0).Rows(0)("MaxIntSpread")
                        Dim strerrmsg2 As String = FnAssgnMsgParam(StrMsgParam, objthedll.FNReadResource("V007", struselang, "MSG"))
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V007", "Validation", strerrmsg2, "")
                    End If


                End If
            End If
            ' For delete, FnAcctSchAppChk overwrites strretval, and a non "-1" result sets
            ' StrRet(0) to "1". The method then returns early, skipping the override below. A "-1"
            ' result leaves StrRet(0) as the earlier checks set it.
            If stroprtag = "D" Then
                strretval = objDAL.FnAcctSchAppChk(CtxUsrId, brid, prid, acctid, strrevid)
                If strretval <> "-1" Then
                    StrRet(0) = "1"
                End If
                StrRet(1) = strerrmsg
                Return StrRet
            End If
            ' Outside delete, strretval differs from "-1" only after the key check recorded V002,
            ' and then StrRet(0) becomes "0".
            If strretval <> "-1" Then
                StrRet(0) = strretval
            End If
            StrRet(1) = strerrmsg
            Return StrRet

        Catch ex As Exception
            ' A bare Throw rethrows the exception with its original stack trace.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Read by FnRecValdtn as the schema for the entity parse.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            ScrXmlSchema = _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
    ''' <summary>
    ''' Supplies the caption XML used to name fields in message parameters.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            ScrXmlCaption = _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property

End Class
''' <summary>
''' Validates an account special settlement request with the same parse-then-check flow as
''' BL_AcctSchDetl, using DAL_AcctSplSet for the account checks.
''' </summary>
Public Class BL_AcctSplSett
    Dim StrRet(2) As String
    Dim dsOM As DataSet
    Dim ColnEntVar() As Collection
    Dim objDAL As New DAL_AcctSplSet
    Dim objXMLMsg As New clsXMLMessage
    Dim strerrmsg As String
    Dim _ScrXmlSchema As String
    Dim intretval As Integer
    Dim strretval As String = "-1"
    Dim _ScrXmlCaption As String
    Dim acctid As String
    Dim prid As String
    Dim brid As String
    Dim objthedll As New StrManip  ' Developer Note: Declare an instance here for the BL.
    Dim retval As String
    ''' <summary>
    ''' strlclret receives the FnAcctIDchk result: element 0 is the status, element 1 is XML rows
    ''' describing each error.
    ''' </summary>
    Dim strlclret(2) As String
    Dim dsvald As New DataSet
    Function FnRecValdtn(ByVal XMLmsg As String) As String()
        Try
            StrRet(0) = "-1"
            strretval = "-1"
            ' Here strerrmsg starts as an empty string rather than an empty ERRMSG element.
            strerrmsg = ""
            StrRet(1) = ""
            ' This dsOM is a local, so the class field dsOM is not set by this method.
            Dim dsOM As New DataSet()
            Dim dsEV As New DataSet()
            Dim dsEV1 As New DataSet()
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            objXMLMsg.FuncGetXMLString(XMLmsg, dsEV, dsEV1, strerrmsg)
            Dim struselang As Object = dsEV.Tables(0).Rows(0)("evUsrBrwLang")
            Dim CtxUsrId As Object = dsEV.Tables(0).Rows(0)("evUsrId") + dsEV.Tables(0).Rows(0)("evMnuId") + Replace(CType(dsEV.Tables(0).Rows(0)("evDateTime"), String), " ", "")
            Dim stroprtag As Object = dsEV.Tables(0).Rows(0)("evOprtnTag")
            acctid = CType(dsOM.Tables(0).Rows(0)("AcctID"), String)
            brid = CType(dsOM.Tables(0).Rows(0)("BrID"), String)
            prid = CType(dsOM.Tables(0).Rows(0)("PrdId"), String)
            'Checking Branch exists or not
            Dim strevBrid As Object = dsEV.Tables(0).Rows(0)("evBrId")
            Dim strevMnuid As Object = dsEV.Tables(0).Rows(0)("evMnuId")
            Dim objBLSamcommon As New DAL_SAMCommon
            ' StrRet(0) briefly holds the branch check result, while the failure itself is tracked
            ' by setting strretval to "0". Every return path overwrites StrRet(0) afterwards.
            StrRet(0) = CType(objBLSamcommon.FnIsValidBrId(CtxUsrId, brid, strevBrid, strevMnuid), String)
            If StrRet(0) <> "True" Then
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V012", "VALIDATION", objthedll.FNReadResource("V012", struselang, "MSG"), "")
                strretval = "0"
            End If
            strlclret = objDAL.FnAcctIDchk(CtxUsrId, brid, prid, acctid)
            If strlclret(0) <> "-1" Then
                ' Each returned row supplies ERRORNO, CTRL and VALUE. FnGetMsg builds the text
                ' from the LON_tInstEnt caption of CTRL, and VALUE is appended after a space.
                ' Every row is appended before strretval is set to "0".
                dsvald = objthedll.FnXMLToDS(strlclret(1), "")
                For irow As Integer = 0 To dsvald.Tables(0).Rows.Count - 1
                    Dim strmsg As String = objXMLMsg.FnGetMsg(CType(dsvald.Tables(0).Rows(irow)("ERRORNO"), String), struselang, CType(dsvald.Tables(0).Rows(irow)("CTRL"), String), "LON_tInstEnt", _ScrXmlCaption)
                    strmsg = strmsg + " " + dsvald.Tables(0).Rows(irow)("VALUE")
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, dsvald.Tables(0).Rows(irow)("ERRORNO"), "VALIDATION", strmsg, "")
                Next
                strretval = "0"
            End If
            If stroprtag = "D" Then
                ' The approval check FnAcctSplAppChk runs only if no earlier check failed. So a
                ' delete with an invalid branch leaves strretval at "0", skips the call and
                ' returns StrRet(0) "1".
                If strretval = "-1" Then strretval = objDAL.FnAcctSplAppChk(CtxUsrId, brid, prid, acctid)
                If strretval <> "-1" Then
                    StrRet(0) = "1"
                Else
                    StrRet(0) = "-1"
                End If
                StrRet(1) = strerrmsg
                Return StrRet
            End If


            ' Outside delete, StrRet(1) is set only on failure; on success it keeps the empty
            ' string set at the start.
            If strretval = "-1" Then
                StrRet(0) = "-1"

            Else
                StrRet(0) = "0"
                StrRet(1) = strerrmsg

            End If


            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Passed into the entity parse, so it should be set before FnRecValdtn runs.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            ScrXmlSchema = _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property
    ''' <summary>
    ''' FnGetMsg receives this caption XML when building each error message.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            ScrXmlCaption = _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property
End Class
