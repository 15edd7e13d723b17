REM ****************************************************
REM   09/FEB/2009 Document mast
REM ****************************************************
REM ****************************************************
REM   29/SEP/2011 Age upgradation
REM ****************************************************
Imports Microsoft.VisualBasic
Imports WELNONO.DAL_Loans
Imports WELNONOFRW
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONO.WELNONOGEN
REM DocumentMast class is Doctype Module BL Layer
REM **************************************************
Public Class BL_DocMst
    ' strMsgParam is a variable to set the parameters for appending the corresponding message number
    ' Instance variable to set the value that is to be returned

    Dim IntResult As Integer

    Dim StrRet(2) As String
    Dim StrLclRet(2) As String

	REM Instance of Data Set (DS)
	Dim dsOM As DataSet
	
	REM Instance of Collection Class (Col)
	Dim colParam As Collection

    REM Collection Object
    Dim ColnEntVar() As Collection

    REM Object created for DAL
    Dim objDAL As New DAL_DocType

    REM Object created for class CLSXMLMESSAGE
    Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Dim objbnksysgen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objthedll As New FRW.TTDeveloper.StrManip

	'Variable for passing an error message
    Dim strerrmsg As String
    Dim StrMsgParam As String
    Dim strerrmsg1 As String

    REM Used To Store the Value That is Passed on to it By the property ScrXml Schema
    Private _ScrXmlSchema As String

    REM Used To Store the Value That is Passed on to it By the property ScrXml Caption
    Private _scrxmlcaption As String

    Dim strlang As String
    Dim dshdr As String
    Dim intretval As Integer
    Dim highlevel As String
    Dim str As String
    Dim dt As String

    REM ****************************************************************************************
    REM FUNCTION		: FnRecValdtn
    REM PURPOSE		    : THE FUNCTION IS USED TO VALIDATE
    REM INPUT PARAMETERS: DocMast key Field and data fields
    REM CHANGE LOG      : 09/FEB/2009
    REM USER INPUT      : TRUE
    REM ****************************************************************************************
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()
        ' Validates a document type. Slot 0 is "-1" when the code check gives -1, no duplicate
        ' description is found and the high level is not flagged. It is "1" when the code exists
        ' and nothing else is flagged. It is "0" in every other case.
        Try

            Dim strlang As String
            IntResult = -1
            StrLclRet(0) = "-1"
            strerrmsg = "" : StrRet(1) = ""
            REM Creation of DataSet
            dsOM = New DataSet

            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, ScrXmlSchema)
            strlang = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            Dim opertn As String = objbnksysgen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            Dim DocCode As Object
            Dim DocName As Object
            ' Only the first table and row of dsOM are read, using the columns DocCode, DocName
            ' and HighLevel.
            DocCode = dsOM.Tables(0).Rows(0).Item("DocCode")
            DocName = dsOM.Tables(0).Rows(0).Item("DocName")
            Dim intretval1 As Integer = -1
            highlevel = dsOM.Tables(0).Rows(0).Item("HighLevel")
            ' -------------------------Pri-validation----------------------------------------------

            intretval = objDAL.FnKeyfldExist(strunqid, DocCode)
            ' For NC and GC operations the key result is forced to -1, so an existing code never
            ' yields "1".
            If (opertn = "NC" Or opertn = "GC") Then
                intretval = -1
            End If
            ' An empty DocName skips the duplicate-description check and leaves intretval1 at -1.
            If DocName <> "" Then
                intretval1 = objDAL.FnChkDesc(strunqid, DocName, opertn)
                If intretval1 = 1 Then
                    StrMsgParam = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tDocumentType", "DocName")
                    ' V023 is read in en-US, while V002 below uses the browser language from
                    ' evUsrBrwLang.
                    strerrmsg1 = objthedll.FNReadResource("V023", "en-US", "MSG")
                    Dim strfinalstr As String = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V023", "VALIDATION", strfinalstr, "")
                    StrRet(1) = strerrmsg
                    ' A value of 0 here falls into the final "0" branch.
                    intretval1 = "0"
                End If

            End If
            ' An empty HighLevel leaves StrLclRet(0) at the "-1" set at the start.
            If highlevel <> "" Then
                StrLclRet = objDAL.FnchkHghLvl(strunqid, highlevel)
                If StrLclRet(0) = "1" Then
                    StrMsgParam = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tDocumentType", "HighLevel")
                    strerrmsg1 = objthedll.FNReadResource("V002", strlang, "MSG")
                    Dim strfinalstr As String
                    strfinalstr = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "VALIDATION", strfinalstr, "")
                    StrRet(1) = strerrmsg
                    StrRet(0) = "0"
                End If
            Else
                StrRet(0) = "-1"
            End If
            ' For example, intretval 1 with StrLclRet(0) "-1" and intretval1 -1 gives "1". Any
            ' flagged description or high level gives "0".
            If intretval = -1 And StrLclRet(0) = "-1" And intretval1 = -1 Then
                StrRet(0) = "-1"

            ElseIf intretval = 1 And StrLclRet(0) = "-1" And intretval1 = -1 Then

                StrRet(0) = "1"
            Else
                StrRet(0) = "0"
            End If

            Return StrRet

        Catch ex As Exception
            Throw
        End Try

    End Function
	
	
    Public Property ScrXmlSchema() As String
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
        Get
            Return _ScrXmlSchema
        End Get
    End Property

    Public Property ScrXmlCaption() As String
        Set(ByVal value As String)
            _scrxmlcaption = value
        End Set
        Get
            Return _scrxmlcaption
        End Get
    End Property
End Class
