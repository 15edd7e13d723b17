REM ****************************************************
REM   04/MAR/2009 Effective date validation
REM ****************************************************
Imports WELNONO.DAL_Loans
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW
''' <summary>
''' Business-layer checks for the effective-date screen. Each function parses the screen XML into
''' dsOM and returns the three-slot StrRet array, whose slot 0 carries the status the caller reads.
''' </summary>
Public Class BL_Effectivedate_UPD
	Private IntResult As Integer
	
	''' <summary>
	''' StrRet is a field, so slots 1 and 2 keep whatever an earlier call on the same instance left
	''' in them unless a call replaces the whole array.
	''' </summary>
	Private StrRet(2) As String
	Private StrLclRet(2) As String
	Private acctid As String
    Private prdid As String
    Private Brid As String
	Private retval As String
    Private strretval As String = "-1"
	Private intretval As Integer
	
	Private dsOM As DataSet
	Private dshdr As DataSet
	
	Private colParam As Collection
	Private ColnEntVar() As Collection
	
	Dim objDAL As New DAL_Loans.DAL_Effectivedate_UPD 'Object created for DAL

    Dim objthedll As New FRW.TTDeveloper.StrManip

    Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Dim objTHEMEPROCBSGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
	Dim strerrmsg As String
	Dim strLang As String
	Dim StrMsgParam As String
    Dim strerrmsg1 As String


	REM Used To Store the Value That is Passed on to it By the property ScrXml Schema
    Private _ScrXmlSchema As String
	
	REM Used To Store the Value That is Passed on to it By the property ScrXml Caption
    Private _ScrXmlCaption As String

    Private str As String

	REM ****************************************************************************************
	REM FUNCTION		: FnInsertEffdt
	REM
	REM PURPOSE		    : THE FUNCTION IS USED TO Get the Branchid productid, accountid from the XML
	REM
	REM INPUT PARAMETERS	:   Stringtype
	REM
	REM RETURN VALUES	: Type string,
	REM
	REM CHANGE LOG   :   26/Feb/2009
	REM
	REM USER INPUT VALIDATIONS	: TRUE
	REM *****************************************************************************************
	Public Function FnInsertEffdt(ByVal strunqid As String, ByVal XMLmsg As String, ByVal strusrid As String) As String()
		Try



			dsOM = New DataSet
			' ScrXmlSchema must be set before this call because the parse uses it. The SAM_tERT
			' table must hold at least one row, because only row 0 is read.
			objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, ScrXmlSchema)
			Brid = dsOM.Tables("SAM_tERT").Rows(0).Item("BrID")
            prdid = dsOM.Tables("SAM_tERT").Rows(0).Item("PrdId")
			acctid = dsOM.Tables("SAM_tERT").Rows(0).Item("AcctID")
            ' No database check runs here, so a successful parse always reports "-1" in slot 0.
            StrRet(0) = "-1"

            Return StrRet

        Catch ex As Exception
            Throw
        End Try
    End Function
    REM ****************************************************************************************
REM FUNCTION		: FnRecValdtn
REM
REM PURPOSE		    : THE FUNCTION IS USED TO Get the Branchid productid, accountid from the XML
REM
REM INPUT PARAMETERS	:   Stringtype
REM
REM RETURN VALUES	: Type string,
REM
REM CHANGE LOG   :   26/Feb/2009
REM
REM USER INPUT VALIDATIONS	: TRUE
REM *****************************************************************************************
Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()

        Try



            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, ScrXmlSchema)
            Brid = dsOM.Tables("SAM_tERT").Rows(0).Item("BrID")
            prdid = dsOM.Tables("SAM_tERT").Rows(0).Item("PrdId")

            acctid = dsOM.Tables("SAM_tERT").Rows(0).Item("AcctID")
            ' This is the same as FnInsertEffdt: the ids are read but not checked, and slot 0 is
            ' always "-1" once parsing succeeds.
            StrRet(0) = "-1"

            Return StrRet

        Catch ex As Exception
            Throw
        End Try
    End Function
	REM ****************************************************************************************
	REM FUNCTION		: FnRecValdtn1
	REM
	REM PURPOSE		    : THE FUNCTION IS USED TO Get the Branchid productid, accountid from the XML
	REM
	REM INPUT PARAMETERS	:   Stringtype
	REM
	REM RETURN VALUES	: Type string,
	REM
	REM CHANGE LOG   :   26/Feb/2009
	REM
	REM USER INPUT VALIDATIONS	: TRUE
	REM *****************************************************************************************
	Public Function FnRecValdtn1(ByVal strunqid As String, ByVal XMLmsg As String) As String()
		Try



			dsOM = New DataSet
			objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, ScrXmlSchema)
			Brid = dsOM.Tables("SAM_tERT").Rows(0).Item("BrID")
            prdid = dsOM.Tables("SAM_tERT").Rows(0).Item("PrdId")
			acctid = dsOM.Tables("SAM_tERT").Rows(0).Item("AcctID")
            ' The DAL's array replaces StrRet entirely, so slots 1 and 2 are whatever
            ' FnLngetSecValiddata returns.
            StrRet = objDAL.FnLngetSecValiddata(strunqid, Brid, prdid, acctid)
			' Any DAL status other than "-1" is reduced to "0", so the caller sees only "-1" or
			' "0".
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
	
	REM Properties Used desribing the variables
	REM ---------------------------------------
    Public Property ScrXmlCaption() As String
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
        Get
            Return _ScrXmlCaption
        End Get
    End Property
	
	REM Properties descrbing the variables
	REM ----------------------------------
    Public Property ScrXmlSchema() As String
        Set(ByVal value As String)
            ' Every Fn method passes this schema to FuncGetXMLString, so it must be assigned
            ' first.
            _ScrXmlSchema = value
        End Set
        Get
            Return _ScrXmlSchema
        End Get
    End Property
	
End Class
