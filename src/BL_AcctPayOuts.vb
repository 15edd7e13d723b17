' Validates account payout records held in XML messages and returns a status and message array.
' FnRecValdtn checks a whole record and its grid of payout rows. FnRecValdn checks one payout row
' and writes derived values back into the XML. Both parse the message into dsOM and an envelope
' DataSet, build a request id, call DAL_AcctPayOuts checks that return "-1" when clean, and append
' coded messages to the shared strerrmsg. Callers set ScrXmlSchema before a call, because the
' parse uses it, and ScrXmlCaption, because the message text uses it.
Option Strict Off
Imports System.IO
Imports WELNONOFRW.FRW
Imports WELNONO.DAL_Loans
Imports WELNONO.DAL_SAMCommon


Public Class BL_AcctPayOuts
    ''' <summary>
    ''' Return array shared by FnRecValdtn calls: element 0 holds the status ("-1" clean, "1" or "0"
    ''' failed) and element 1 holds the message XML. FnAcctIDchk can replace it with the array the
    ''' DAL returns.
    ''' </summary>
    Dim StrRet(2) As String
    Dim dsOM As DataSet
    ''' <summary>
    ''' Collection array passed to FuncGetXMLString when parsing and to FuncSetXMLString when
    ''' writing dsOM back to XML.
    ''' </summary>
    Dim ColnEntVar() As Collection
    ''' <summary>
    ''' Data-access object for all payout checks. The delete branch sets its ScrXmlCaption and
    ''' ScrXmlSchema before calling FnPayoutAppChk.
    ''' </summary>
    Dim objDAL As New DAL_AcctPayOuts
    Dim objthedll As New TTDeveloper.StrManip
    Dim objXMLMsg As New TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Empty message envelope. Checks append to it during a call, and each Finally block resets it
    ''' so messages do not carry over to the next call.
    ''' </summary>
    Dim strerrmsg As String = "<ERRMSG></ERRMSG>"
    Dim _ScrXmlSchema As String
    Dim stroprtn As String
    Dim _ScrXmlCaption As String
    Dim intretval As Integer
    ''' <summary>
    ''' "-1" means no failure recorded yet. A non-fatal check sets it to "0" and validation goes on,
    ''' so several messages can build up before the final status is set.
    ''' </summary>
    Dim strretval As String = "-1"
    Dim acctid As String
    Dim prid As String
    Dim brid As String
    Dim StrMsgParam As String
    Dim strlang As String
    Dim retval As String
    Dim strerr As String
    Dim strerrmsg1 As String
    ''' <summary>
    ''' Validates the whole payout record. Checks that only record a failure keep going, but grid
    ''' and sequence failures return at once. Each return carries every message appended so far.
    ''' </summary>
    Public Function FnRecValdtn(ByVal XMLmsg As String) As String()
        Try
            dsOM = New DataSet
            ' Reset on each call because strretval is a field and would otherwise keep a failure
            ' from the previous record.
            strretval = "-1"
            Dim dsXml As New DataSet
            Dim dsMsg As New DataSet
            ' The first parse fills dsOM with the entity tables (SAM_tAcctPayOuts and TBLCONTROL).
            ' The second fills dsXml with the envelope fields read below.
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            objXMLMsg.FuncGetXMLString(XMLmsg, dsXml, dsMsg, strerrmsg)
            strlang = dsXml.Tables(0).Rows(0).Item("evUsrBrwLang")
            Dim payid, optag, mnuid, brchid, strunqid, grd_xml
            Dim crntrow As DataRow
            payid = dsOM.Tables("SAM_tAcctPayOuts").Rows(0).Item("PayOutID")
            optag = dsXml.Tables(0).Rows(0).Item("evOprtnTag")
            crntrow = dsOM.Tables(0).Rows(0)
            ' Request id passed to every DAL call: user id, menu id and the timestamp with its
            ' spaces removed. For example "u1", "m2" and "t1 t2" give "u1m2t1t2".
            strunqid = dsXml.Tables(0).Rows(0).Item("evUsrId") + dsXml.Tables(0).Rows(0).Item("evMnuId") + _
            Replace(dsXml.Tables(0).Rows(0).Item("evDateTime"), " ", "")
            acctid = dsOM.Tables(0).Rows(0).Item("AcctID")
            brid = dsOM.Tables(0).Rows(0).Item("BrID")
            prid = dsOM.Tables(0).Rows(0).Item("PrdId")
            brchid = dsXml.Tables(0).Rows(0).Item("evBrId")
            mnuid = dsXml.Tables(0).Rows(0).Item("evMnuId")
            Dim objRecValdtn As New DAL_SAMCommon
            retval = objRecValdtn.FnIsValidBrId(strunqid, brid, brchid, mnuid)
            ' FnIsValidBrId returns the text "True" on success. Any other text records V012.
            If retval <> "True" Then
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V012", "VALIDATION", _
                objthedll.FNReadResource("V012", strlang, "MSG"), "")
                strretval = "0"
            End If
            ' Unlike the branch check, this DAL check uses "-1" for success, so any other value
            ' records V009.
            retval = objDAL.FnPayoutPrdIDchk(strunqid, prid)
            If retval <> "-1" Then
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V009", "VALIDATION", _
                objthedll.FNReadResource("V009", strlang, "MSG"), "")
                strretval = "0"
            End If
            grd_xml = dsOM.Tables("TBLCONTROL").Rows(0).Item("GrdAcctPayOut_GrdXml")
            Dim dsgrd As New DataSet
            ' The grid XML is parsed, rewritten through FnXMLInEltFrmt and parsed again, so dsgrd
            ' comes from the rewritten text. An empty grid leaves dsgrd with no tables.
            If grd_xml <> "" Then
                dsgrd = objthedll.FnXMLToDS(grd_xml, "")
                grd_xml = objthedll.FnXMLInEltFrmt(dsgrd)
                dsgrd = objthedll.FnXMLToDS(grd_xml, "")
            End If
            retval = objDAL.FnPayoutAcctIDchk(strunqid, brid, prid, acctid)
            ' "2" fails only when grid XML was sent but produced no table. "-1" with no grid
            ' records nothing. "0" always records V015. Any other value records nothing.
            If retval = "2" Then
                If dsgrd.Tables.Count <= 0 And grd_xml <> "" Then
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V285", "VALIDATION", _
                    objthedll.FNReadResource("V285", strlang, "MSG") & " " & brid & "|" & prid & "|" & acctid, "")
                    strretval = "0"
                End If
            ElseIf retval = "-1" And dsgrd.Tables.Count <= 0 Then
            ElseIf retval = "0" Then
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V015", "VALIDATION", _
                objthedll.FNReadResource("V015", strlang, "MSG") & " " & brid & "|" & prid & "|" & acctid, "")
                strretval = "0"
            End If
            ' Every operation except delete runs the grid and key checks. Delete runs only the
            ' application check in the ElseIf branch.
            If optag <> "D" Then
                Dim grdval As Object
                Dim rowcnt As Integer
                Dim intMaxSeqNo As Integer
                Dim grdrowcnt As Integer
                Dim intPctTotal As Integer
                Dim ExcescrdtYcnt As Integer
                Dim IsOwnBankcnt As Integer
                grdval = dsOM.Tables("TBLCONTROL").Rows(0).Item("GrdAcctPayOut_GrdXml")
                Dim _loandsgrd As New DataSet
                IsOwnBankcnt = 0
                grdrowcnt = 0
                Dim dsPayType As New DataSet
                Dim strxsd As String
                Dim strsubxsd As String
                ' Only these four operation tags check the payout grid. Other tags, such as "R",
                ' go straight to the PayoutID check.
                If (optag = "NC" Or optag = "MC") Or optag = "A" Or optag = "GC" Then
                    If grdval <> "" Then
                        _loandsgrd = objthedll.FnXMLToDS(grdval, "")
                        grdval = objthedll.FnXMLInEltFrmt(_loandsgrd)
                        _loandsgrd = objthedll.FnXMLToDS(grdval, "")
                        ' The grid schema is kept so that each per-type DataSet built below gets
                        ' the same columns, which lets LoadDataRow accept whole ItemArray copies
                        ' in column order.
                        strxsd = _loandsgrd.GetXmlSchema.ToString
                        ' This starting value is not used by the sequence check; intMaxSeqNo is
                        ' set to the row count before it is compared.
                        intMaxSeqNo = 1
                        If _loandsgrd.Tables.Count > 0 Then
                            If _loandsgrd.Tables(0).Rows.Count > 0 Then
                                ' Rows are grouped by PayOutType. When a row starts a new type
                                ' (the first row, or a type different from the row above), every
                                ' row of that type is copied into dsPayType and the credit
                                ' percentages are summed. A row that continues the same type
                                ' leaves dsPayType empty, so its group is not summed twice.
                                For rowcnt = 0 To _loandsgrd.Tables(0).Rows.Count - 1
                                    If rowcnt > 0 Then
                                        If _loandsgrd.Tables(0).Rows(rowcnt).Item("PayOutType") <> _loandsgrd.Tables(0).Rows(rowcnt - 1).Item("PayOutType") Then
                                            Dim intloopcntr As Integer
                                            Dim dr1() As DataRow
                                            Dim arr1() As Object
                                            ' Select matches every row of this type anywhere in
                                            ' the grid, not only the rows next to it.
                                            dr1 = _loandsgrd.Tables(0).Select("PayoutType='" + _loandsgrd.Tables(0).Rows(rowcnt).Item("PayoutType") + "'")
                                            dsPayType = New DataSet
                                            Dim objstrm As StringReader
                                            objstrm = New StringReader(strxsd)
                                            dsPayType.ReadXmlSchema(objstrm)
                                            For intloopcntr = 0 To dr1.Length - 1
                                                arr1 = dr1(intloopcntr).ItemArray
                                                dsPayType.Tables(0).LoadDataRow(arr1, True)
                                            Next
                                            ' The schema of the per-type copy is kept for the
                                            ' duplicate-sequence check further down, which builds
                                            ' its own DataSet from it.
                                            strsubxsd = dsPayType.GetXmlSchema().ToString()
                                        Else
                                            dsPayType = New DataSet
                                        End If
                                    Else
                                        Dim intloopcntr As Integer
                                        Dim dr1() As DataRow
                                        Dim arr1() As Object
                                        ' The first row always starts a group, so the type of row
                                        ' 0 is summed even when the grid has a single row.
                                        dr1 = _loandsgrd.Tables(0).Select("PayoutType='" + _loandsgrd.Tables(0).Rows(rowcnt).Item("PayoutType") + "'")
                                        dsPayType = New DataSet
                                        Dim objstrm As StringReader
                                        objstrm = New StringReader(strxsd)
                                        dsPayType.ReadXmlSchema(objstrm)
                                        For intloopcntr = 0 To dr1.Length - 1
                                            arr1 = dr1(intloopcntr).ItemArray
                                            dsPayType.Tables(0).LoadDataRow(arr1, True)
                                        Next
                                        strsubxsd = dsPayType.GetXmlSchema().ToString()
                                    End If
                                    If dsPayType.Tables.Count > 0 Then
                                        If dsPayType.Tables(0).Rows.Count > 0 Then
                                            Dim intTypeRow As Integer
                                            For intTypeRow = 0 To dsPayType.Tables(0).Rows.Count - 1
                                                ' Blank or single-space percentages count as 0. The
                                                ' change is made only in the copy: LoadDataRow
                                                ' placed copies into dsPayType, so the grid rows keep
                                                ' their values.
                                                If dsPayType.Tables(0).Rows(intTypeRow).Item("CreditPercentage") = "" Or _
                                                    dsPayType.Tables(0).Rows(intTypeRow).Item("CreditPercentage") = " " Then
                                                    dsPayType.Tables(0).Rows(intTypeRow).Item("CreditPercentage") = "0"
                                                End If
                                                ' CInt turns the text percentage into a whole
                                                ' number. Text that is not numeric raises an
                                                ' exception, which the Catch rethrows. For example,
                                                ' a type with 60 and 40 totals 100 and passes, while
                                                ' 60 and 30 totals 90 and fails.
                                                intPctTotal = intPctTotal + CInt(dsPayType.Tables(0).Rows(intTypeRow).Item("CreditPercentage"))
                                            Next
                                            ' A group total of 0 is allowed as well as 100, so a
                                            ' type whose percentages are all blank passes.
                                            If intPctTotal <> 0 And intPctTotal <> 100 Then
                                                StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "SAM_tAcctPayOuts", "CreditPercentage")
                                                Dim strResMsg, strFnlMsg As String
                                                strResMsg = objthedll.FNReadResource("V043", strlang, "MSG")
                                                strFnlMsg = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strResMsg)
                                                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V043", "VALIDATION", strFnlMsg, "")
                                                StrRet(0) = "1"
                                                StrRet(1) = strerrmsg
                                                ' intPctTotal is reset on both branches so the next
                                                ' type group starts from zero.
                                                intPctTotal = 0
                                                FnRecValdtn = StrRet
                                                Exit Function
                                            Else
                                                intPctTotal = 0
                                            End If
                                        End If
                                    End If
                                    ' Sequence numbers are compared as text, so only the exact
                                    ' value "0" is rejected here.
                                    If _loandsgrd.Tables(0).Rows(rowcnt).Item("SequenceNo") = "0" Then
                                        StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "SAM_tAcctPayOuts", "SequenceNo")
                                        Dim strResMsg, strFnlMsg As String
                                        strResMsg = objthedll.FNReadResource("V002", strlang, "MSG")
                                        strFnlMsg = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strResMsg)
                                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strFnlMsg, "")
                                        StrRet(0) = "1"
                                        StrRet(1) = strerrmsg
                                        FnRecValdtn = StrRet
                                        Exit Function
                                    End If
                                Next
                            End If
                            ' The total row count is kept for the own-bank rule after the loop.
                            grdrowcnt = _loandsgrd.Tables(0).Rows.Count
                            For rowcnt = 0 To _loandsgrd.Tables(0).Rows.Count - 1
                                ' A row with IsOwnBank "Y" and ExcessAmtCredit "Y" counts as an
                                ' excess-credit row, and a row with IsOwnBank "N" counts as
                                ' another bank. An own-bank row without excess credit is counted
                                ' in neither.
                                If _loandsgrd.Tables(0).Rows(rowcnt).Item("ExcessAmtCredit") = "Y" _
                                 And _loandsgrd.Tables(0).Rows(rowcnt).Item("IsOwnBank") = "Y" Then
                                    ExcescrdtYcnt = ExcescrdtYcnt + 1
                                ElseIf _loandsgrd.Tables(0).Rows(rowcnt).Item("IsOwnBank") = "N" Then
                                    IsOwnBankcnt = IsOwnBankcnt + 1
                                End If
                                If _loandsgrd.Tables(0).Rows(rowcnt).Item("IsOwnBank") = "Y" Then
                                    ' Own-bank rows are checked against the payout branch, product
                                    ' and account, together with the record's own product and
                                    ' account. The DAL's array replaces StrRet, and "-1" in
                                    ' element 0 means clean.
                                    StrRet = objDAL.FnAcctIDchk(strunqid, _loandsgrd.Tables(0).Rows(rowcnt).Item("PayOutBrID"), _
                                                                _loandsgrd.Tables(0).Rows(rowcnt).Item("PayOutPrdID"), _
                                                                _loandsgrd.Tables(0).Rows(rowcnt).Item("PayOutAcctID"), _
                                                                    prid, acctid)
                                    If StrRet(0) <> "-1" Then
                                        ' The message parameter joins the caption with the payout
                                        ' branch, product and account, so the user can see which
                                        ' row failed.
                                        StrMsgParam = "PayOut " + TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "SAM_tAcctPayOuts", "AcctID") + " " + _
                                                      _loandsgrd.Tables(0).Rows(rowcnt).Item("PayOutBrID") + _
                                                      _loandsgrd.Tables(0).Rows(rowcnt).Item("PayOutPrdID") + _
                                                      _loandsgrd.Tables(0).Rows(rowcnt).Item("PayOutAcctID")
                                        Dim strResMsg, strFnlMsg As String
                                        strResMsg = objthedll.FNReadResource("V002", strlang, "MSG")
                                        strFnlMsg = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strResMsg)
                                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strFnlMsg, "")
                                        StrRet(0) = "1"
                                        StrRet(1) = strerrmsg
                                        FnRecValdtn = StrRet
                                        Exit Function
                                    End If
                                End If
                                If _loandsgrd.Tables(0).Rows(rowcnt).Item("PayOutType") <> "" Then
                                    ' The payout type is checked against the record's own BrID,
                                    ' PrdID and AcctID, taken from dsOM's header row, not from the
                                    ' grid row.
                                    retval = objDAL.FnPayoutTypeExist(strunqid, dsOM.Tables(0).Rows(0).Item("BrID"), dsOM.Tables(0).Rows(0).Item("PrdID"), dsOM.Tables(0).Rows(0).Item("AcctID"), _
                                                   _loandsgrd.Tables(0).Rows(rowcnt).Item("PayOutType"))
                                    If retval <> "-1" Then
                                        ' The property returns the same _ScrXmlCaption field used
                                        ' elsewhere.
                                        StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tAcctPayOuts", "PayOutType")
                                        Dim strResMsg, strFnlMsg As String
                                        strResMsg = objthedll.FNReadResource("V002", strlang, "MSG")
                                        strFnlMsg = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strResMsg)
                                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strFnlMsg, "")
                                        StrRet(0) = "1"
                                        StrRet(1) = strerrmsg
                                        FnRecValdtn = StrRet
                                        Exit Function
                                    End If
                                End If
                            Next
                        End If
                        If _loandsgrd.Tables.Count > 0 Then
                            For rowcnt = 0 To _loandsgrd.Tables(0).Rows.Count - 1
                                Dim intloopcntr As Integer
                                Dim dr1() As DataRow
                                Dim arr1() As Object
                                ' Each row's sequence number is looked up across the whole grid,
                                ' and more than one match fails. For example, rows numbered 1, 2
                                ' and 2 fail when the second row is reached.
                                dr1 = _loandsgrd.Tables(0).Select("SequenceNo='" + _loandsgrd.Tables(0).Rows(rowcnt).Item("SequenceNo") + "'")
                                Dim dsseq As New DataSet
                                Dim objstrm As StringReader
                                ' Uses the schema captured from the last per-type copy, so dsseq
                                ' has the grid's columns.
                                objstrm = New StringReader(strsubxsd)
                                dsseq.ReadXmlSchema(objstrm)
                                For intloopcntr = 0 To dr1.Length - 1
                                    arr1 = dr1(intloopcntr).ItemArray
                                    dsseq.Tables(0).LoadDataRow(arr1, True)
                                Next
                                If dsseq.Tables(0).Rows.Count > 1 Then
                                    StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "SAM_tAcctPayOuts", "SequenceNo")
                                    Dim strResMsg, strFnlMsg As String
                                    strResMsg = objthedll.FNReadResource("V002", strlang, "MSG")
                                    strFnlMsg = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strResMsg)
                                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strFnlMsg, "")
                                    StrRet(0) = "1"
                                    StrRet(1) = strerrmsg
                                    FnRecValdtn = StrRet
                                    Exit Function
                                End If
                            Next
                            intMaxSeqNo = _loandsgrd.Tables(0).Rows.Count
                            Dim rck As Integer
                            Dim PayOuttype As String
                            ' The highest sequence number must not exceed the row count. Because
                            ' intMaxSeqNo starts at the row count, only larger values are recorded.
                            ' For example, three rows numbered 1, 2 and 5 end with intMaxSeqNo = 5 >
                            ' 3, which fails with V063 and names the type of the row numbered 5.
                            For rck = 0 To _loandsgrd.Tables(0).Rows.Count - 1
                                ' With Option Strict Off, the SequenceNo value is converted for
                                ' the comparison against the Integer.
                                If intMaxSeqNo < _loandsgrd.Tables(0).Rows(rck).Item("SequenceNo") Then
                                    intMaxSeqNo = _loandsgrd.Tables(0).Rows(rck).Item("SequenceNo")
                                    PayOuttype = _loandsgrd.Tables(0).Rows(rck).Item("PayOutType")
                                End If
                            Next
                            If intMaxSeqNo > _loandsgrd.Tables(0).Rows.Count Then
                                StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tAcctPayOuts", "SequenceNo")
                                StrMsgParam = (StrMsgParam) & "|" & _loandsgrd.Tables(0).Rows.Count
                                StrMsgParam = (StrMsgParam) & "|" & TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tAcctPayOuts", "PayOutType") & " " & PayOuttype
                                StrMsgParam = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, objthedll.FNReadResource("V063", strlang, "MSG"))
                                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V063", "VALIDATION", StrMsgParam, "")
                                ' This failure returns status "0", while the other early returns
                                ' in this method return "1".
                                StrRet(0) = "0"
                                StrRet(1) = strerrmsg
                                intMaxSeqNo = 0
                                FnRecValdtn = StrRet
                                Exit Function
                            End If
                            intMaxSeqNo = 0
                        End If
                    End If
                    ' No more than one own-bank row may take excess credit.
                    If ExcescrdtYcnt > 1 Then
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V042", "VALIDATION", _
                         objthedll.FNReadResource("V042", strlang, "MSG"), "")
                        StrRet(0) = "1"
                        StrRet(1) = strerrmsg
                        FnRecValdtn = StrRet
                        Exit Function
                    Else
                        ' CDbl needs prid to be numeric text. Products other than 1 need exactly
                        ' one excess-credit row whenever any row is not another bank. For example,
                        ' 3 rows with 1 marked "N" give 3 - 1 = 2, so a grid with no excess-credit
                        ' row fails with V186.
                        If CDbl(prid) <> 1 Then
                            If grdrowcnt - IsOwnBankcnt >= 1 And ExcescrdtYcnt = 0 Then
                                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V186", "VALIDATION", _
                                objthedll.FNReadResource("V186", strlang, "MSG"), "")
                                StrRet(0) = "1"
                                StrRet(1) = strerrmsg
                                FnRecValdtn = StrRet
                                Exit Function
                            End If
                        End If
                    End If
                End If
                ' A PayoutID that is present must pass FnKeyfldExist. When it is empty, tags "A"
                ' and "R" record a failure without adding a message.
                If payid <> "" Then
                    retval = objDAL.FnKeyfldExist(strunqid, payid)
                    If retval <> "-1" Then
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", _
                       objthedll.FNReadResource("V002", strlang, "MSG") & " PayoutID", "")
                        strretval = "0"
                    End If
                Else
                    If optag = "A" Or optag = "R" Then
                        strretval = "0"
                    End If
                End If
                ' Any recorded failure turns into status "1"; otherwise "-1" reports success.
                If strretval <> "-1" Then
                    StrRet(0) = "1"
                Else
                    StrRet(0) = "-1"
                End If
                StrRet(1) = strerrmsg
                FnRecValdtn = StrRet
            ElseIf optag = "D" Then
                objDAL.ScrXmlCaption = _ScrXmlCaption
                objDAL.ScrXmlSchema = _ScrXmlSchema
                retval = objDAL.FnPayoutAppChk(strunqid, brid, prid, acctid)
                If retval <> "-1" Then
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V099", "VALIDATION", _
                    objthedll.FNReadResource("V099", strlang, "MSG"), "")
                    strretval = "0"
                End If
                If strretval <> "-1" Then
                    StrRet(0) = "1"
                Else
                    StrRet(0) = "-1"
                End If
                StrRet(1) = strerrmsg
                FnRecValdtn = StrRet
            End If
        Catch ex As Exception
            ' Throw rethrows the exception with its stack intact, and the Finally block still
            ' resets strerrmsg.
            Throw
        Finally
            strerrmsg = "<ERRMSG></ERRMSG>"
        End Try
    End Function
    ''' <summary>
    ''' Schema text passed to FuncGetXMLString when the message is parsed into dsOM. Set it before
    ''' calling either validation function.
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
    ''' Validates a single payout row. It stops at the first failure, and on success it returns dsOM
    ''' as XML with the looked-up branch value and account name filled in.
    ''' </summary>
    Public Function FnRecValdn(ByVal XMLmsg As String) As String()
        Try
            Dim dsXml As New DataSet
            Dim dsMsg As DataSet
            Dim lnprid, strunqid, opertag, acid
            ' This local StrRet hides the class field, so the two methods do not share the return
            ' array.
            Dim StrRet(2) As String, grd_xml
            dsMsg = New DataSet
            StrRet(0) = "-1"
            dsOM = New DataSet
            strretval = "-1"
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            objXMLMsg.FuncGetXMLString(XMLmsg, dsXml, dsMsg, strerrmsg)
            strlang = dsXml.Tables(0).Rows(0).Item("evUsrBrwLang")
            ' Here brid, prid and acctid hold the payout target, while lnprid and acid hold the
            ' loan's PrdID and AcctID.
            brid = dsOM.Tables("SAM_tAcctPayOuts").Rows(0).Item("PayOutBrID")
            prid = dsOM.Tables("SAM_tAcctPayOuts").Rows(0).Item("PayOutPrdID")
            acctid = dsOM.Tables("SAM_tAcctPayOuts").Rows(0).Item("PayOutAcctID")
            lnprid = dsOM.Tables("SAM_tAcctPayOuts").Rows(0).Item("PrdID")
            acid = dsOM.Tables("SAM_tAcctPayOuts").Rows(0).Item("AcctID")
            opertag = dsXml.Tables(0).Rows(0).Item("evOprtnTag")
            Dim paytype = dsOM.Tables("SAM_tAcctPayOuts").Rows(0).Item("PayOutType")
            Dim seqno = dsOM.Tables("SAM_tAcctPayOuts").Rows(0).Item("SequenceNo")
            strunqid = dsXml.Tables(0).Rows(0).Item("evUsrId") + dsXml.Tables(0).Rows(0).Item("evMnuId") + _
            Replace(dsXml.Tables(0).Rows(0).Item("evDateTime"), " ", "")
            grd_xml = dsOM.Tables("TBLCONTROL").Rows(0).Item("GrdAcctPayOut_GrdXml")
            If Trim(brid) <> "" Then
                ' FnBrIDchk returns an array: element 0 is "-1" when the branch is valid, and
                ' element 1 supplies the value written to DPayOutBrID below.
                StrRet = objDAL.FnBrIDchk(strunqid, brid)
                If StrRet(0) <> "-1" Then
                    StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "SAM_tAcctPayOuts", "PayOutBrID")
                    strerrmsg1 = objthedll.FNReadResource("V002", strlang, "MSG")
                    Dim strFnlMsg As String
                    strFnlMsg = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strFnlMsg, "")
                    StrRet(1) = strerrmsg
                    StrRet(0) = "0"
                    FnRecValdn = StrRet
                    Exit Function
                End If
                ' The derived value goes into dsOM so that the final FuncSetXMLString call sends
                ' it back to the caller.
                dsOM.Tables("SAM_tAcctPayOuts").Rows(0).Item("DPayOutBrID") = StrRet(1)
            End If
            If Trim(prid) <> "" Then
                retval = objDAL.FnPrdIDchk(strunqid, prid)
                If retval <> "-1" Then
                    StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "SAM_tAcctPayOuts", "PayOutPrdID")
                    strerrmsg1 = objthedll.FNReadResource("V002", strlang, "MSG")
                    Dim strFnlMsg As String
                    strFnlMsg = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strFnlMsg, "")
                    StrRet(1) = strerrmsg
                    ' The status returned here is the DAL's own code, not a fixed "0".
                    StrRet(0) = retval
                    FnRecValdn = StrRet
                    Exit Function
                End If
            End If
            If Trim(acctid) <> "" Then
                ' Account checks apply only to own-bank payouts. Another bank's account number is
                ' accepted without a lookup.
                If dsOM.Tables("SAM_tAcctPayOuts").Rows(0).Item("IsOwnBank") = "Y" Then
                    StrRet = objDAL.FnAcctIDchk(strunqid, brid, prid, acctid, lnprid, acid)
                    ' On failure, element 0 keeps whatever status FnAcctIDchk returned.
                    If StrRet(0) <> "-1" Then
                        StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "SAM_tAcctPayOuts", "PayOutAcctID")
                        strerrmsg1 = objthedll.FNReadResource("V002", strlang, "MSG")
                        Dim strFnlMsg As String
                        strFnlMsg = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strFnlMsg, "")
                        StrRet(1) = strerrmsg
                        FnRecValdn = StrRet
                        Exit Function
                    End If
                    ' The account name from the DAL's second element is written to TBLCONTROL, so
                    ' it goes back in the returned XML.
                    dsOM.Tables("TBLCONTROL").Rows(0).Item("PayoutAcctName") = StrRet(1)
                End If
            End If
            If paytype <> "" Then
                ' As in the grid check, the payout type is checked against the record's own BrID,
                ' PrdID and AcctID.
                retval = objDAL.FnPayoutTypeExist(strunqid, dsOM.Tables("SAM_tAcctPayOuts").Rows(0).Item("BrID"), dsOM.Tables("SAM_tAcctPayOuts").Rows(0).Item("PrdID"), dsOM.Tables("SAM_tAcctPayOuts").Rows(0).Item("AcctID"), _
                                                      paytype)
                If retval <> "-1" Then
                    StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tAcctPayOuts", "PayOutType")
                    strerrmsg1 = objthedll.FNReadResource("V002", strlang, "MSG")
                    Dim strFnlMsg As String
                    strFnlMsg = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strFnlMsg, "")
                    StrRet(1) = strerrmsg
                    StrRet(0) = "0"
                    FnRecValdn = StrRet
                    Exit Function
                End If
            End If
            ' Sequence number "0" is rejected here, as it is in the grid check.
            If seqno = "0" Then
                StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, "SAM_tAcctPayOuts", "SequenceNo")
                strerrmsg1 = objthedll.FNReadResource("V002", strlang, "MSG")
                Dim strFnlMsg As String
                strFnlMsg = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strFnlMsg, "")
                StrRet(1) = strerrmsg
                StrRet(0) = "0"
                FnRecValdn = StrRet
                Exit Function
            End If
            ' When every check passes, element 1 carries dsOM written back to XML rather than a
            ' message list.
            If StrRet(0) = "-1" Then
                StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, strerrmsg)
                FnRecValdn = StrRet
                Exit Function
            End If
        Catch ex As Exception
            Throw
        Finally
            ' Resets the shared message envelope even when an exception is rethrown.
            strerrmsg = "<ERRMSG></ERRMSG>"
        End Try
    End Function
    ''' <summary>
    ''' Caption text that FnReadCaption uses to name fields in the message parameters. Set it before
    ''' calling either validation function.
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
