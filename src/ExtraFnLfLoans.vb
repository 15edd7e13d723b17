' Five classes here each parse an XML message into a DataSet, read the branch, product and account
' IDs from the first row of one table, and return a string array with a status in element 0.
' BL_LON_ERT and BL_LON_Prdchange run real checks. They validate the branch through DAL_SAMCommon
' and check the product and account through their own DAL object. They then call FnchkFlds and
' merge all outcomes into "-1", "1" or "0". BL_LON_Insurance, BL_LON_Provision and BL_LON_SecTDS
' return "-1" from their first-level methods, and their FnRecValdtn1 folds the status from
' FnLngetSecValiddata into "-1" or "0". ScrXmlSchema and ScrXmlCaption should be set before any
' call, because parsing and message captions read them.
Imports WELNONOFRW
Imports WELNONOFRW.FRW
Imports WELNONO.DAL_Loans

''' <summary>
''' Business checks for a record from the SAM_tERT table. StrRet, strretval, strerrmsg and StrLclRet
''' are fields; FnRecValdtn resets the status and messages first, so a second call on the same
''' instance is judged on its own record.
''' </summary>
Public Class BL_LON_ERT
    Dim IntResult As Integer
    ''' <summary>
    ''' Declares indexes 0 to 2, but only 0 (status) and 1 (message text) are written. This same
    ''' array object is what FnRecValdtn returns, so a later call on the instance rewrites an array
    ''' an earlier caller may still hold.
    ''' </summary>
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim acctid As String
    Dim prdid As String
    Dim Brid As String
    Dim retval As String
    ''' <summary>
    ''' Holds "-1" while no branch, product or account check has failed in the current call, and "0"
    ''' once any has. FnRecValdtn resets it first, so the field starting at "-1" matters only for
    ''' the first call.
    ''' </summary>
    Dim strretval As String = "-1"
#Region "Data members"
    ''' <summary>
    ''' Integer outcome of the FnchkFlds step: 1 when FnchkFlds reported 1 and nothing earlier
    ''' failed, otherwise -1.
    ''' </summary>
    Dim intretval As Integer
#End Region
    Dim dsOM As DataSet
    Dim dshdr As DataSet
    Dim colParam As Collection
    ''' <summary>
    ''' Passed to FuncGetXMLString with dsOM, then searched by FnRtnEntColValue for the evMnuId
    ''' entry used in the branch check.
    ''' </summary>
    Dim ColnEntVar() As Collection
    Dim objDAL As New DAL_LON_ERT
    Dim objthedll As New FRW.TTDeveloper.StrManip
    Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Dim objTHEMEPROCBSGEN As New WELNONOGEN.clsWELNONOGEN
    Dim strerrmsg As String
    Dim strLang As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    ''' <summary>
    ''' Handed to FuncGetXMLString on every parse, so the ScrXmlSchema property must be set before
    ''' FnRecValdtn runs.
    ''' </summary>
    Private _ScrXmlSchema As String
    ''' <summary>
    ''' Source that FnReadCaption searches for the table and column caption used to fill the
    ''' validation message text.
    ''' </summary>
    Dim _ScrXmlCaption As String
    Dim str As String
#Region " Public Method  FnRecValdtn "
    ''' <summary>
    ''' Returns a status in element 0 and messages in element 1. Any exception, including a missing
    ''' table, a missing row or a DBNull in BrID, PrdId or AcctID, is rethrown to the caller.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Dim strPrdFlag As String
        Dim strLngId As String
        Try
            strretval = "-1"
            strerrmsg = ""
            StrRet(1) = ""
            ' A fresh DataSet on each call keeps tables from an earlier message from being read as
            ' part of this one.
            dsOM = New DataSet
            ' The return value of this call is not inspected. A message with no SAM_tERT row fails
            ' at the row read below instead, and the Catch rethrows that exception.
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            ' Only row 0 is used, so any further rows in SAM_tERT are ignored. The Object from
            ' Item is converted implicitly to String.
            Brid = dsOM.Tables("SAM_tERT").Rows(0).Item("BrID")
            prdid = dsOM.Tables("SAM_tERT").Rows(0).Item("PrdId")
            acctid = dsOM.Tables("SAM_tERT").Rows(0).Item("AcctID")
            ' The test reads the row value again rather than Brid. An empty branch skips the
            ' branch check entirely, so a blank branch never produces V025.
            If (dsOM.Tables("SAM_tERT").Rows(0).Item("BrID") <> "") Then
                Dim DaL As New DAL_SAMCommon
                Dim strMnuId As String = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
                ' A TBLCONTROL table with an OprBrId column must be present whenever BrID is
                ' non-empty; otherwise this row read throws.
                Dim strOprBrId As String = dsOM.Tables("TBLCONTROL").Rows(0).Item("OprBrId")
                Dim strTName As String = "SAM_tERT"
                Dim strColName As String = "BrID"
                ' Validity is judged from the record's branch together with the operator's branch
                ' and the menu ID. A False result adds message V025.
                Dim blnRtn As Boolean = DaL.FnIsValidBrId(strunqid, Brid, strOprBrId, strMnuId)
                If blnRtn = False Then
                    ' The caption for SAM_tERT.BrID is read from the caption XML and merged into
                    ' the V025 resource text by FnAssgnMsgParam, giving the final message.
                    StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTName, strColName)
                    strerrmsg1 = objthedll.FNReadResource("V025", strLngId, "MSG")
                    Dim strFnlMsg As String = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    ' FuncAppendMessage adds to strerrmsg rather than replacing it, so later
                    ' product or account failures in the same call are appended after this entry.
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strFnlMsg, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    ' Setting strretval to "0" fixes the final status at "0", whatever FnchkFlds
                    ' returns later.
                    strretval = "0"

                End If
                ' Clears the shared message-building fields so the product and account steps start
                ' without this step's caption or resource text.
                strTName = ""
                strColName = ""
                StrMsgParam = ""
                strerrmsg1 = ""
            End If
            'Check Prdid
            If (dsOM.Tables("SAM_tERT").Rows(0).Item("PrdId") <> "") Then
                ' Any result other than "-1" counts as a failure. For example, "0" or an empty
                ' string both lead to a V002 message.
                retval = objDAL.FnPrdIDchk(strunqid, prdid)
                If retval <> "-1" Then
                    StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tERT", "PrdID")
                    ' The product message is read with the fixed language en-US.
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    Dim strFnlMsg As String = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strFnlMsg, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                    ' Setting the flag only inside this failure branch means an empty PrdId leaves
                    ' the flag unset, so the account check still runs.
                    strPrdFlag = "1"

                End If

            End If
            ' The account check runs only if the product check raised no message in this call,
            ' because FnAcctIDchk is also keyed on the product. The local strPrdFlag starts as Nothing on
            ' each call, so an earlier call does not skip it.
            If strPrdFlag = "1" Then

            Else


                ' An empty AcctID skips the account check, so FnAcctIDchk is reached only with a
                ' non-empty branch, product and account combination as read from the row.
                If (dsOM.Tables("SAM_tERT").Rows(0).Item("AcctID") <> "") Then


                    ' The account is checked against the branch and product read from the same
                    ' row, so a blank branch or product is still passed through here as it stands.
                    retval = objDAL.FnAcctIDchk(strunqid, Brid, prdid, acctid)
                    ' As with the product check, any return other than "-1" is treated as a
                    ' failure and appends V002 with the AcctID caption.
                    If retval <> "-1" Then
                        StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "SAM_tERT", "AcctID")
                        strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                        Dim strFnlMsg As String = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strFnlMsg, "")
                        StrLclRet(1) = strerrmsg
                        StrLclRet(0) = "0"
                        StrRet(1) = strerrmsg
                        strretval = "0"

                    End If

                End If
            End If


            ' This replaces StrLclRet with the array from FnchkFlds, so the values set by the
            ' checks above are dropped. If it reports 1 and no check above failed, its message
            ' becomes StrRet(1); after a failed check StrRet(1) keeps that check's messages.
            StrLclRet = objDAL.FnchkFlds(strunqid, Brid, acctid, prdid)
            ' This comparison is numeric, so a text that is not a number in StrLclRet(0) throws.
            If StrLclRet(0) = 1 And strretval = "-1" Then

                ' FnchkFlds' message reaches the caller only on this path; when an earlier check
                ' failed, its text is not returned.
                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                ' The string "-1" is converted to the Integer -1 on assignment.
                intretval = "-1"
            End If


            ' Worked cases: if all checks pass and FnchkFlds reports 0, then intretval is -1 and
            ' strretval is "-1", giving "-1". If FnchkFlds reports 1 with no earlier failure, the
            ' status is "1". If the branch check failed, strretval is "0" and the status is "0".
            ' The comparisons of intretval with "-1" and "1" are numeric.
            If (intretval = "-1") And (strretval = "-1") Then
                StrRet(0) = "-1"
            ElseIf intretval = "1" And strretval = "-1" Then
                StrRet(0) = "1"
            Else
                StrRet(0) = "0"
            End If

            ' Returns the StrRet field itself rather than a new array.
            Return StrRet
        Catch ex As Exception
            ' A bare Throw rethrows the exception with its original stack trace.
            Throw
        End Try
    End Function
#End Region

#Region "Properties"
    ''' <summary>
    ''' Read by FnReadCaption through both the field and this property; both give the same value.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property
    ''' <summary>
    ''' Supplies the schema FuncGetXMLString uses when it parses the incoming message.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property


#End Region
End Class
''' <summary>
''' Reads branch, product and account IDs from a SAM_tERT record. The first-level method returns a
''' fixed status, and the second-level method delegates to DAL_LON_Insurance.FnLngetSecValiddata.
''' </summary>
Public Class BL_LON_Insurance
    Dim IntResult As Integer
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim acctid As String
    Dim prdid As String
    Dim Brid As String
    Dim retval As String
    Dim strretval As String = "-1"
#Region "Data members"
    Dim intretval As Integer
#End Region
    Dim dsOM As DataSet
    Dim dshdr As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim objDAL As New DAL_LON_Insurance
    Dim objthedll As New FRW.TTDeveloper.StrManip
    Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Dim objTHEMEPROCBSGEN As New WELNONOGEN.clsWELNONOGEN
    Dim strerrmsg As String
    Dim strLang As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    Private _ScrXmlSchema As String
    Dim _ScrXmlCaption As String
    Dim str As String
#Region " Public Method  FnRecValdtn "
    ''' <summary>
    ''' Once the record parses and the first SAM_tERT row is read, the status is always "-1". Any
    ''' exception is rethrown.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            ' These reads still throw on a missing table, missing row or DBNull, so a malformed
            ' record fails here even though the status that follows is fixed.
            Brid = dsOM.Tables("SAM_tERT").Rows(0).Item("BrID")
            prdid = dsOM.Tables("SAM_tERT").Rows(0).Item("PrdId")
            acctid = dsOM.Tables("SAM_tERT").Rows(0).Item("AcctID")


            ' Only element 0 is set. Element 1 keeps whatever the array held before, which after a
            ' FnRecValdtn1 call on this instance is the array that FnLngetSecValiddata returned.
            StrRet(0) = "-1"
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region


#Region " StrRet Second Leval Supervision "

    ''' <summary>
    ''' Parses the record as FnRecValdtn does, then passes the unique ID, branch, product and
    ''' account to FnLngetSecValiddata and returns its array with element 0 normalised.
    ''' </summary>
    Public Function FnRecValdtn1(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try

            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            Brid = dsOM.Tables("SAM_tERT").Rows(0).Item("BrID")
            prdid = dsOM.Tables("SAM_tERT").Rows(0).Item("PrdId")
            acctid = dsOM.Tables("SAM_tERT").Rows(0).Item("AcctID")
            ' Replaces the StrRet field with the array from the DAL, so its length and element 1
            ' come from there, and later calls on this instance write into that array.
            StrRet = objDAL.FnLngetSecValiddata(strunqid, Brid, prdid, acctid)
            ' Folds the status: "-1" is kept and any other value, such as "1", becomes "0". The
            ' remaining elements pass through unchanged.
            If StrRet(0) = "-1" Then
                StrRet(0) = "-1"
            Else
                StrRet(0) = "0"
            End If
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region
#Region "Properties"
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


#End Region
End Class
''' <summary>
''' Same checks as BL_LON_ERT, except the record is read from the Lon_tprdchange table. A message
''' that has only SAM_tERT fails the first row read and throws.
''' </summary>
Public Class BL_LON_Prdchange
    Dim IntResult As Integer
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim acctid As String
    Dim prdid As String
    Dim Brid As String
    Dim retval As String
    Dim strretval As String = "-1"
#Region "Data members"
    Dim intretval As Integer
#End Region
    Dim dsOM As DataSet
    Dim dshdr As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim objDAL As New DAL_LON_Prdchange
    Dim objthedll As New FRW.TTDeveloper.StrManip
    Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Dim objTHEMEPROCBSGEN As New WELNONOGEN.clsWELNONOGEN
    Dim strerrmsg As String
    Dim strLang As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    Private _ScrXmlSchema As String
    Dim _ScrXmlCaption As String
    Dim str As String
#Region " Public Method  FnRecValdtn "
    ''' <summary>
    ''' Same contract as BL_LON_ERT.FnRecValdtn: StrRet(0) is "-1", "1" or "0", StrRet(1) holds the
    ''' messages, and an exception is rethrown.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Dim strPrdFlag As String
        Dim strLngId As String
        Try
            strretval = "-1"
            strerrmsg = ""
            StrRet(1) = ""
            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            ' Every ID comes from row 0 of Lon_tprdchange. The caption lookups below also use
            ' Lon_tprdchange as the table name.
            Brid = dsOM.Tables("Lon_tprdchange").Rows(0).Item("BrID")
            prdid = dsOM.Tables("Lon_tprdchange").Rows(0).Item("PrdId")
            acctid = dsOM.Tables("Lon_tprdchange").Rows(0).Item("AcctID")
            If (dsOM.Tables("Lon_tprdchange").Rows(0).Item("BrID") <> "") Then
                Dim DaL As New DAL_SAMCommon
                Dim strMnuId As String = objTHEMEPROCBSGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
                ' As in BL_LON_ERT, a non-empty BrID requires TBLCONTROL with OprBrId in the same
                ' message.
                Dim strOprBrId As String = dsOM.Tables("TBLCONTROL").Rows(0).Item("OprBrId")
                Dim strTName As String = "Lon_tprdchange"
                Dim strColName As String = "BrID"
                Dim blnRtn As Boolean = DaL.FnIsValidBrId(strunqid, Brid, strOprBrId, strMnuId)
                If blnRtn = False Then
                    StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(_ScrXmlCaption, strTName, strColName)
                    strerrmsg1 = objthedll.FNReadResource("V025", strLngId, "MSG")
                    Dim strFnlMsg As String = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strFnlMsg, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"

                End If
                strTName = ""
                strColName = ""
                StrMsgParam = ""
                strerrmsg1 = ""
            End If
            'Check Prdid
            If (dsOM.Tables("Lon_tprdchange").Rows(0).Item("PrdId") <> "") Then
                ' FnPrdIDchk here belongs to DAL_LON_Prdchange, so the product check is the one
                ' defined for product-change records.
                retval = objDAL.FnPrdIDchk(strunqid, prdid)
                If retval <> "-1" Then
                    StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "Lon_tprdchange", "PrdID")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    Dim strFnlMsg As String = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strFnlMsg, "")
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                    ' Marks a failed product check so the account check below is skipped for this
                    ' call.
                    strPrdFlag = "1"

                End If

            End If
            If strPrdFlag = "1" Then

            Else


                If (dsOM.Tables("Lon_tprdchange").Rows(0).Item("AcctID") <> "") Then


                    ' Reached only when the product check did not fail and AcctID is non-empty.
                    retval = objDAL.FnAcctIDchk(strunqid, Brid, prdid, acctid)
                    If retval <> "-1" Then
                        StrMsgParam = TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "Lon_tprdchange", "AcctID")
                        strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                        Dim strFnlMsg As String = TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strFnlMsg, "")
                        StrLclRet(1) = strerrmsg
                        StrLclRet(0) = "0"
                        StrRet(1) = strerrmsg
                        strretval = "0"

                    End If

                End If
            End If


            ' The returned array replaces StrLclRet, and a result of 1 replaces StrRet(1) with its
            ' own message when no check above failed.
            StrLclRet = objDAL.FnchkFlds(strunqid, Brid, acctid, prdid)
            ' As in BL_LON_ERT, StrLclRet(0) is compared with 1 numerically, so a non-numeric
            ' value throws and the exception is rethrown.
            If StrLclRet(0) = 1 And strretval = "-1" Then

                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                intretval = "-1"
            End If



            ' Same mapping as BL_LON_ERT: "-1" when nothing failed and FnchkFlds did not report 1,
            ' "1" when only FnchkFlds reported 1, and "0" after any failed branch, product or
            ' account check.
            If (intretval = "-1") And (strretval = "-1") Then
                StrRet(0) = "-1"
            ElseIf intretval = "1" And strretval = "-1" Then
                StrRet(0) = "1"
            Else
                StrRet(0) = "0"
            End If

            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "Properties"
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


#End Region
End Class
''' <summary>
''' Reads the IDs from a SAM_tERT record. FnRecValdtn and FnRecValdtn2 return a fixed "-1" status,
''' while FnRecValdtn1 takes its status from DAL_LON_Provision.FnLngetSecValiddata.
''' </summary>
Public Class BL_LON_Provision
    Dim IntResult As Integer
    Dim StrRet(2) As String
    Dim stgofcons(2) As String
    Dim StrLclRet(2) As String
    Dim acctid As String
    Dim prdid As String
    Dim Brid As String
    Dim retval As String
    Dim strretval As String = "-1"
#Region "Data members"
    Dim intretval As Integer
#End Region
    Dim dsOM As DataSet
    Dim dshdr As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim objDAL As New DAL_LON_Provision
    Dim objthedll As New FRW.TTDeveloper.StrManip
    Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Dim objTHEMEPROCBSGEN As New WELNONOGEN.clsWELNONOGEN
    Dim strerrmsg As String
    Dim strLang As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    Private _ScrXmlSchema As String
    Dim _ScrXmlCaption As String
    Dim str As String
#Region " Public Method  FnRecValdtn "
    ''' <summary>
    ''' Once the SAM_tERT row is read, the status is always "-1". A parse or row failure is
    ''' rethrown.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            Brid = dsOM.Tables("SAM_tERT").Rows(0).Item("BrID")
            prdid = dsOM.Tables("SAM_tERT").Rows(0).Item("PrdId")
            ' The row reads are the only steps that can fail, and any failure leaves through the
            ' Catch.
            acctid = dsOM.Tables("SAM_tERT").Rows(0).Item("AcctID")
            StrRet(0) = "-1"
            Return StrRet

        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region


#Region " StrRet Second Leval Supervision "

    ''' <summary>
    ''' Parses the record, then returns the array from FnLngetSecValiddata with element 0 reduced to
    ''' "-1" or "0".
    ''' </summary>
    Public Function FnRecValdtn1(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try

            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            Brid = dsOM.Tables("SAM_tERT").Rows(0).Item("BrID")
            prdid = dsOM.Tables("SAM_tERT").Rows(0).Item("PrdId")
            acctid = dsOM.Tables("SAM_tERT").Rows(0).Item("AcctID")
            ' The DAL's array becomes the StrRet field, so FnRecValdtn and FnRecValdtn2 later
            ' write their status into that array.
            StrRet = objDAL.FnLngetSecValiddata(strunqid, Brid, prdid, acctid)
            ' A DAL status of "-1" is kept; any other value, for example "1", is returned as "0".
            If StrRet(0) = "-1" Then
                StrRet(0) = "-1"
            Else
                StrRet(0) = "0"
            End If
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region


#Region " Function for Record Validation "

    ''' <summary>
    ''' Reads the IDs and always reports "-1" because the status is set just before the test. Only
    ''' an exception changes the outcome, and then it is rethrown.
    ''' </summary>
    Public Function FnRecValdtn2(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            Brid = dsOM.Tables("SAM_tERT").Rows(0).Item("BrID")
            prdid = dsOM.Tables("SAM_tERT").Rows(0).Item("PrdId")
            acctid = dsOM.Tables("SAM_tERT").Rows(0).Item("AcctID")
            StrRet(0) = "-1"
            If StrRet(0) = "-1" Then
                StrRet(0) = "-1"
            Else
                StrRet(0) = "0"
            End If

            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "Properties"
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


#End Region

End Class
''' <summary>
''' Reads IDs from a SAM_tERT record. FnRecValdtn returns a fixed "-1", and FnRecValdtn1 takes its
''' status from DAL_LON_SecTDS.FnLngetSecValiddata.
''' </summary>
Public Class BL_LON_SecTDS
    Dim IntResult As Integer
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim acctid As String
    Dim prdid As String
    Dim Brid As String
    Dim retval As String
    Dim strretval As String = "-1"
#Region "Data members"
    Dim intretval As Integer
#End Region
    Dim dsOM As DataSet
    Dim dshdr As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim objDAL As New DAL_LON_SecTDS
    Dim objthedll As New FRW.TTDeveloper.StrManip
    Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Dim objTHEMEPROCBSGEN As New WELNONOGEN.clsWELNONOGEN
    Dim strerrmsg As String
    Dim strLang As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    Private _ScrXmlSchema As String
    Dim _ScrXmlCaption As String
    Dim str As String
#Region " Public Method  FnRecValdtn "
    ''' <summary>
    ''' Once the SAM_tERT row is read, the status is always "-1". Any exception is rethrown.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try
            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            Brid = dsOM.Tables("SAM_tERT").Rows(0).Item("BrID")
            prdid = dsOM.Tables("SAM_tERT").Rows(0).Item("PrdId")
            acctid = dsOM.Tables("SAM_tERT").Rows(0).Item("AcctID")


            ' Element 1 is not cleared, so it can still hold text from an earlier FnRecValdtn1
            ' result on this instance.
            StrRet(0) = "-1"
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region


#Region " StrRet Second Leval Supervision "

    ''' <summary>
    ''' Same pattern as the other second-level methods: parse, read row 0 of SAM_tERT, delegate to
    ''' the DAL, then normalise the status.
    ''' </summary>
    Public Function FnRecValdtn1(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        Try

            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, _ScrXmlSchema)
            Brid = dsOM.Tables("SAM_tERT").Rows(0).Item("BrID")
            prdid = dsOM.Tables("SAM_tERT").Rows(0).Item("PrdId")
            acctid = dsOM.Tables("SAM_tERT").Rows(0).Item("AcctID")
            ' The array returned by the DAL replaces the StrRet field, and its element 1 reaches
            ' the caller unchanged.
            StrRet = objDAL.FnLngetSecValiddata(strunqid, Brid, prdid, acctid)
            ' "-1" passes through; any other status, such as "2", becomes "0".
            If StrRet(0) = "-1" Then
                StrRet(0) = "-1"
            Else
                StrRet(0) = "0"
            End If
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region
#Region "Properties"
    ''' <summary>
    ''' Has no reader in this class; it is kept only through the property.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property
    ''' <summary>
    ''' Passed to FuncGetXMLString in both FnRecValdtn and FnRecValdtn1, so it must be set before
    ''' either is called.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property


#End Region
End Class
