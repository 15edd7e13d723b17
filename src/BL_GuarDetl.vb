' Validates a guarantor-to-account link screen. FnRecValdtn parses the XML message and checks the
' branch, product and account IDs from the first LON_tGuarAcctLink row through data-layer calls,
' adding a V002 validation message for each failure. It then runs a field check and folds all
' results into one status code. FnRecordValidation takes the guarantor grid XML from TBLCONTROL,
' checks it with FnChkGuarDetl and builds one message per returned error row. Both functions read
' ScrXmlSchema and ScrXmlCaption, so these are set first.
Imports WELNONO.DAL_Loans
Imports TTDataAccess.FRW.TTDataAccess

Public Class BL_GuarDetl
#Region " Global declarations"


    Dim _ScrXmlSchema As String
    Dim _ScrXmlCaption As String

    'Error declaration 
    Dim strerrmsg As String

    'Form components declaration 
    Dim stracctid As String
    Dim strprdid As String
    Dim strBrid As String
    Dim strRetVals As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    Dim strGrrID As String
    Dim strret1 As String
    ''' <summary>
    ''' FnRecValdtn overwrites this with the array from FnchkFlds after the three ID checks.
    ''' </summary>
    Dim StrLclRet(2) As String
    Dim StrRet(2) As String

    Dim IntResult As Integer
    Dim intretval As Integer
    ''' <summary>
    ''' This is "-1" while every branch, product and account check passes, and "0" once any of them
    ''' fails. It decides the final status code.
    ''' </summary>
    Dim strretval As String = "-1"

    Dim dsOM As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim objDAL As New DAL_GuarDetl
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim stropbrid As String
    Dim strmnuid As String
    Dim BlnResult As Boolean
    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objthedll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objbnksysgen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim ObjDALComm As New DAL_SAMCommon


#End Region


#Region " Function FnRecordValidation "
    ' Purpose              : Function to Record Validation Rules and to add a Message with respect to the operation 
    ' Parameters           : strunqid (Unique ID)
    '                        XMLmsg (Xml as parameter)
    ' Returns              : string array (s(0) as ret val and s(1) as Msg Number)

    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String, Optional ByVal strparentmnuid As String = "") As String()

        Try
            ' These fields persist across calls on the same instance, so they are reset here.
            ' Without the reset, a failure or message from an earlier call would carry into this
            ' one.
            strretval = "-1"
            strerrmsg = "" : StrRet(1) = ""
            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, ScrXmlSchema)

            ' Only the first row of each table is read. A missing table or row throws, and the
            ' Catch below passes the exception on to the caller.
            strGrrID = dsOM.Tables("LON_tGuarDetl").Rows(0).Item("GuarID")
            strBrid = dsOM.Tables("LON_tGuarAcctLink").Rows(0).Item("BrID")
            strprdid = dsOM.Tables("LON_tGuarAcctLink").Rows(0).Item("PrdId")
            stracctid = dsOM.Tables("LON_tGuarAcctLink").Rows(0).Item("AcctID")

            ' The evBrId and evMnuId entries of ColnEntVar are passed to FnIsValidBrId together
            ' with the branch being checked.
            stropbrid = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evBrId")
            strmnuid = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            '----------------------------------------------------

            '------------------Validation for Branch------------------------
            If dsOM.Tables("LON_tGuarAcctLink").Rows(0).Item("BrID") <> "" Then
                ' The branch check runs only when BrID is non-empty. An empty BrID skips it and
                ' does not count as a failure.
                BlnResult = ObjDALComm.FnIsValidBrId(strunqid, strBrid, stropbrid, strmnuid)
                If BlnResult = False Then
                    ' The BrID caption from ScrXmlCaption is inserted into the en-US V002 resource
                    ' text. It is then appended to strerrmsg, so several failures collect into one
                    ' message.
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tGuarAcctLink", "BrID")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strret1)
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    strretval = "0"
                End If
            End If

            '------------------Validation for Product ID------------------------
            If dsOM.Tables("LON_tGuarAcctLink").Rows(0).Item("PrdId") <> "" Then
                ' FnPrdIDchk reports success with "-1", and any other returned value counts as a
                ' failure.
                strRetVals = objDAL.FnPrdIDchk(strunqid, strprdid)
                If strRetVals <> "-1" Then
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tGuarAcctLink", "PrdID")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strret1)
                    StrLclRet(1) = strerrmsg
                    StrRet(1) = strerrmsg

                    StrLclRet(0) = "0"
                    strretval = "0"

                End If
            End If

            '------------------Validation for Account ID------------------------
            If dsOM.Tables("LON_tGuarAcctLink").Rows(0).Item("AcctID") <> "" Then
                ' The account check receives the branch and product read above, plus the optional
                ' parent menu ID. It runs only when AcctID is non-empty.
                strRetVals = objDAL.FnAcctIDchk(strunqid, strBrid, strprdid, stracctid, strparentmnuid)
                If strRetVals <> "-1" Then
                    StrMsgParam = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tGuarAcctLink", "AcctID")
                    strerrmsg1 = objthedll.FNReadResource("V002", "en-US", "MSG")
                    strret1 = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strret1)
                    StrLclRet(1) = strerrmsg
                    StrLclRet(0) = "0"
                    StrRet(1) = strerrmsg
                    strretval = "0"
                End If
            End If

            ' FnchkFlds returns 1 in element 0 when it finds a problem. Its message then
            ' replaces StrRet(1) only when every check above passed, so failures keep theirs.
            StrLclRet = objDAL.FnchkFlds(strunqid, strBrid, stracctid, strprdid)
            If StrLclRet(0) = 1 And strretval = "-1" Then
                StrRet(1) = StrLclRet(1)
                intretval = 1
            Else
                intretval = -1
            End If

            ' With all checks passing and FnchkFlds returning 1, the status is "1". With all
            ' passing and no FnchkFlds problem, it is "-1". Any earlier failure gives "0" whatever
            ' FnchkFlds found.
            If intretval = -1 And strretval = "-1" Then
                StrRet(0) = "-1"
            ElseIf intretval = 1 And strretval = "-1" Then
                StrRet(0) = "1"
            Else
                StrRet(0) = "0"
            End If
            '--------------------------------------------------

            FnRecValdtn = StrRet

        Catch ex As Exception
            ' To raise the Error occured while running.
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    ''' This function uses its own local ColnEntVar and strRet, so FnRecValdtn's StrRet is not
    ''' touched. It still writes the class fields strerrmsg and strret1.
    ''' </summary>
    Public Function FnRecordValidation(ByVal strunqid As String, ByVal strxml As String) As String()
        Try
            Dim ds As New DataSet
            Dim dsGrd As New DataSet
            Dim dsErr As New DataSet
            Dim i As Integer
            Dim strGrdXml As String
            Dim strGrdData As String
            Dim strlang As String
            Dim ColnEntVar() As Collection
            Dim strRet(2) As String
            Dim strMsg(2) As String
            strerrmsg = ""

            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)

            ' The evUsrBrwLang entry selects the language of each error message looked up below.
            strlang = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            Dim strtblNM As String = "LON_tGuarAcctLink"

            '-----------------Grid Validations----------------------------
            strGrdData = ds.Tables("TBLCONTROL").Rows(0).Item("GrdGuarDetl_GrdXml")
            ' The grid arrives as XML text in column GrdGuarDetl_GrdXml of the first TBLCONTROL
            ' row. It is loaded into its own DataSet here.
            dsGrd = objthedll.FnXMLToDS(strGrdData, "")
            ' The AddrDet column is dropped before the grid goes to the data layer.
            ' DataColumnCollection.Remove throws if the column is absent.
            dsGrd.Tables(0).Columns.Remove("AddrDet")
            ' Escaped sequences in the re-serialised grid are turned back into markup, so
            ' FnChkGuarDetl receives tags rather than text. For example, "&amp;quot;" becomes a
            ' double quote, and an escaped "&gt;" followed by an encoded CR LF becomes a single
            ' ">".
            strGrdXml = Replace(Replace(Replace(Replace(Replace(objthedll.FnDSToXML(dsGrd), "&lt;", "<"), "&gt;", ">"), "&amp;quot;", """"), "&amp;lt;", "<"), "&amp;gt;&amp;#xD;&amp;#xA;", ">")

            ' When element 0 is "1", element 1 holds error XML whose rows carry ERRORNO, CTRL and
            ' VALUE.
            strMsg = objDAL.FnChkGuarDetl(strunqid, strGrdXml)
            If strMsg(0) = "1" Then
                dsErr = objthedll.FnXMLToDS(strMsg(1), "")
                For i = 0 To dsErr.Tables(0).Rows.Count - 1
                    ' The message text is found by error number, language and control caption, and
                    ' the row's VALUE is added after a space. For example, text "X" and VALUE
                    ' "G01" give "X G01".
                    strret1 = objXMLMsg.FnGetMsg(dsErr.Tables(0).Rows(i).Item("ERRORNO"), strlang, dsErr.Tables(0).Rows(i).Item("CTRL"), strtblNM, _ScrXmlCaption)
                    strret1 = strret1 + " " + dsErr.Tables(0).Rows(i).Item("VALUE")
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, dsErr.Tables(0).Rows(i).Item("ERRORNO"), "VALIDATION", strret1, "")
                Next
                ' The data-layer "1" is turned into "0" so the status check below reports a
                ' failure.
                strMsg(0) = "0"
                strMsg(1) = strerrmsg
            End If

            ' Any element 0 other than "0", including "-1" from the data layer, gives a status of
            ' "-1".
            If strMsg(0) = "0" Then
                strRet(0) = "0"
            Else
                strRet(0) = "-1"
            End If
            strRet(1) = strerrmsg
            ' Element 1 ends up holding FuncSetXMLString's result, built from ColnEntVar, the
            ' parsed DataSet and the collected messages.
            strRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
            Return strRet
        Catch
            Throw
        Finally
        End Try
    End Function

#End Region

#Region "Properties"
    ''' <summary>
    ''' Both validation functions pass this schema to FuncGetXMLString.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property


    ''' <summary>
    ''' Field captions used in validation messages are read from this value.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property
#End Region

End Class
