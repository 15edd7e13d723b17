' Validates the key fields of repayment header rows for a business operation. FnKeyFieldValdtion
' parses the message into dsDep and takes the business XML from its TBLCONTROL row. FnBuildHdrXML
' turns that XML into a dataset of branch, product and account values, which are checked row by
' row through the business-validation data layer. Messages use en-US resources, and the result
' pairs a status in slot 0 with the re-serialised message in slot 1.
Imports System.Data.SqlClient
Public Class BL_JLRepayment
    Dim IntResult As Integer
    Dim strMnuID As String
    Dim strOPRTN As String
    Dim strBusnDt As String
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim StrErrMsg As String
    Dim XMLSchema As String
    Dim strBsnsXML As String
    ''' <summary>
    ''' Language for every resource lookup in this class; it is not read from the message.
    ''' </summary>
    Dim strLang As String = "en-US"
    Dim dsHdrDet As DataSet
    ''' <summary>
    ''' Parsed message shared by the validation functions and FnBuildHdrXML. Each parse replaces it,
    ''' so FnBuildHdrXML depends on the parse done just before it.
    ''' </summary>
    Dim dsDep As DataSet
    Dim colParam As Collection
    Dim ColnEntVar() As Collection
    Dim inti As Integer

    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objBLVldn As New clsDALBusnValidation
    Dim objILP As New clsInstLdgrPosting
    Dim objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objBsnscmp As New clsBusnsOprtnComp

    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal value As String)
            XMLSchema = value
        End Set
    End Property
    Public Function FnKeyFieldValdtion(ByVal strUniqueID As String, ByVal strXML As String, ByVal strOprBrID As String) As String()
        Try
            IntResult = -1 ''To Set The Record Validated Successfully
            StrLclRet(0) = "-1"
            StrErrMsg = ""
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            strBsnsXML = dsDep.Tables("TBLCONTROL").Rows(0)("BOXML")
            dsHdrDet = New DataSet
            dsHdrDet = FnBuildHdrXML(strUniqueID, strBsnsXML, strOprBrID)
            ' Every row gets its branch checked. Once any check has set IntResult to 0, the
            ' product and account checks are skipped for all remaining rows. Bad branches on later
            ' rows still add V012.
            For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                StrLclRet(0) = "-1"
                ''Branch ID
                If objBLVldn.Fn_SAM_sSelBrName(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID")) = "" Then
                    StrLclRet(0) = "0"
                End If
                If StrLclRet(0) <> "-1" Then
                    IntResult = 0
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V012", "PROCESS", objTDll.FNReadResource("V012", strLang, "MSG"))
                End If
                If IntResult <> 0 Then
                    ''Product ID
                    If objBLVldn.Fn_SAM_sSelProductName(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("PrdID")) = "" Then
                        StrLclRet(0) = "0"
                    End If
                    If StrLclRet(0) <> "-1" Then
                        IntResult = 0
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V009", "VALIDATION", objTDll.FNReadResource("V009", strLang, "MSG"))
                    End If
                End If
                If IntResult <> 0 Then
                    ''Account ID
                    If objBLVldn.Fn_SAM_sSelAcctID(strUniqueID, dsHdrDet.Tables(0).Rows(inti)("BrID"), dsHdrDet.Tables(0).Rows(inti)("PrdID"), dsHdrDet.Tables(0).Rows(inti)("AcctID")) = "" Then
                        StrLclRet(0) = "0"
                    End If
                    If StrLclRet(0) <> "-1" Then
                        IntResult = 0
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V015", "VALIDATION", objTDll.FNReadResource("V015", strLang, "MSG"))
                    End If
                End If
            Next
            ' Status is "0" if any check failed and "-1" otherwise. For two rows where only the
            ' second has an unknown branch, the result is "0" with one V012 message.
            If IntResult = 0 Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If
            ' The parsed message is serialised again with the accumulated messages attached.
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function FnRecordValdtion(ByVal strxml As String) As String()
        Try
            IntResult = -1 ''To Set The Record Validated Successfully
            StrLclRet(0) = "-1"
            dsDep = New DataSet
            objXMLMsg.FuncGetXMLString(strxml, ColnEntVar, dsDep, StrErrMsg, XMLSchema)
            If StrLclRet(0) = "0" Then
                IntResult = 0
            End If
            ' The status comes from IntResult, which is set to -1 on entry, and is stored in its
            ' string form.
            StrRet(0) = IntResult
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsDep, StrErrMsg)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function
    Private Function FnBuildHdrXML(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strOprBrID As String) As DataSet
        Try
            Dim strHdrDet As String
            Dim intHdrCntrl As Integer
            ''Generating Header Details
            strHdrDet = "BrID,PrdID,AcctID"
            intHdrCntrl = dsDep.Tables("TBLCONTROL").Rows(0)("HdrCnt")
            ' The header details come back as XML and are loaded into a dataset. dsDep must
            ' already hold the parsed message, because TBLCONTROL is read from it.
            Return objTDll.FnXMLToDS(objBsnscmp.FnGenHdrDetails(strUniqueID, strBsnsXML, strHdrDet, strOprBrID))
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
