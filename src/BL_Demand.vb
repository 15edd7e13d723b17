REM ****************************************************
REM   17/FEB/2009 Demand Servicing layer
REM ****************************************************
REM   06/AUG/2009 Updated
REM **************************************************
REM   08/SEP/2009 Updated
REM **************************************************
REM   12/AUG/2010 updated as a part of THEMEPROCBS17373
REM **************************************************,
REM   27/0CT/2010 GOOFING CHANGES
REM **************************************************
REM   29/SEP/2011 Age upgradation
REM **************************************************
REM   14/jUN/2012 CDS changes
REM **************************************************
Imports System.Data
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.Compatibility
Imports TTDataAccess.FRW
Imports WELNONO.DAL_Loans
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW
''' <summary>
''' Validation for the demand header screen (LON_tDemandHdr), plus a lookup of charge ids for a
''' product.
''' </summary>
Public Class BL_Demand
    Dim strscrid As String
    Dim IntResult As Integer

    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
	
	Dim dsOM As DataSet
	
	Dim colParam As Collection
	
    Dim ColnEntVar() As Collection
	Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Dim strerrmsg As String
	
	REM Used To Store the Value That is Passed on to it By the property ScrXml Schema
    Private _ScrXmlSchema As String
	
	REM Used To Store the Value That is Passed on to it By the property ScrXml Caption
    Private _ScrXmlCaption As String
    Dim str As String
    Dim acctid As String
    Dim prdid As String
    Dim Brid As String

    Dim retval As String
    Dim strretval As String = "-1"
    Dim intretval As Integer
    Dim StrMsgParam As String
    Dim strerrmsg1 As String
    Dim strmode As String
    Dim stroprbrid As String
    Dim strmnuid As String
    Dim BlnResult As Boolean
    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objthedll As New FRW.TTDeveloper.StrManip
    Dim objDAL As New DAL_DemandCharges
    Dim ObjDALComm As New DAL_SAMCommon

    REM ****************************************************************************************
    REM FUNCTION		: FnRecValdtn
    REM PURPOSE		    : THE FUNCTION IS USED TO Get the Branchid productid, accountid from the XML
    REM INPUT PARAMETERS: String type
    REM CHANGE LOG      : 26/Feb/2009
    REM USER INPUT      : TRUE
    REM ****************************************************************************************
    Public Function FnRecValdtn(ByVal strunqid As String, ByVal XMLmsg As String) As String()

        ' Checks the branch, product and account ids, then the record itself. strretval becomes
        ' "0" on any failed id check, and intretval holds the record check's outcome.
        Try


            strretval = "-1"
            strerrmsg = ""
            StrRet(1) = ""
            dsOM = New DataSet
            Dim Demandhdrid As Object
            Dim dsscrflds As New DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, ScrXmlSchema)
            ' The second parse fills dsscrflds with screen entity values. Only its first row is
            ' read, for evScrId, evOprtnTag, evMnuId and evBrId.
            objXMLMsg.FuncGetXMLString(XMLmsg, dsscrflds, dsOM, strerrmsg)
            strscrid = dsscrflds.Tables(0).Rows(0).Item("evScrId")
            strmode = dsscrflds.Tables(0).Rows(0).Item("evOprtnTag")
            strmnuid = dsscrflds.Tables(0).Rows(0).Item("evMnuId")
            stroprbrid = dsscrflds.Tables(0).Rows(0).Item("evBrId")
            Demandhdrid = dsOM.Tables("LON_tDemandHdr").Rows(0).Item("DemandHdrID")
            Brid = dsOM.Tables("LON_tDemandHdr").Rows(0).Item("BrID")
            prdid = dsOM.Tables("LON_tDemandHdr").Rows(0).Item("PrdID")
            acctid = dsOM.Tables("LON_tDemandHdr").Rows(0).Item("AcctID")

            ' FnBrIDchk runs only when FnIsValidBrId rejects the branch for the operator's branch
            ' and menu. A message is added only if FnBrIDchk also returns a value other than "-1".
            BlnResult = ObjDALComm.FnIsValidBrId(strunqid, Brid, stroprbrid, strmnuid)
            If BlnResult = False Then
                retval = "0"
                retval = objDAL.FnBrIDchk(strunqid, Brid)

                If Not (retval = "-1") Then
                    StrMsgParam = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tDemandHdr", "BrID")

                    strerrmsg1 = objthedll.FNReadResource("V025", "en-US", "MSG")
                    Dim strfinalstr As String = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)

                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strfinalstr, "")
                    StrRet(1) = strerrmsg
                    StrRet(0) = "0"
                    strretval = "0"
                End If
            Else
                retval = "-1"
            End If


            ' These id checks return "-1" when there is no problem. Any other value appends V025
            ' with the field's caption and sets strretval to "0".
            retval = objDAL.FnPrdIDchk(strunqid, prdid)
            If Not (retval = "-1") Then
                StrMsgParam = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tDemandHdr", "PrdID")

                strerrmsg1 = objthedll.FNReadResource("V025", "en-US", "MSG")
                Dim strfinalstr As String = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)

                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strfinalstr, "")
                StrRet(1) = strerrmsg
                StrRet(0) = "0"
                strretval = "0"
            End If


            ' The account is checked together with the Brid and prdid read from the same row.
            retval = objDAL.FnAcctIDchk(strunqid, Brid, prdid, acctid)
            If Not (retval = "-1") Then
                StrMsgParam = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tDemandHdr", "AcctID")

                strerrmsg1 = objthedll.FNReadResource("V025", "en-US", "MSG")
                Dim strfinalstr As String = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)

                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strfinalstr, "")
                StrRet(1) = strerrmsg
                StrRet(0) = "0"
                strretval = "0"

            End If


            If Not (strmode = "N") And Not (strmode = "NC") Then
                REM        IF PASSES GOOFING-GOOFING if condition added for goofing
                StrLclRet = objDAL.FnchkFlds(strunqid, strscrid, Brid, prdid, acctid, Demandhdrid)
                ' On status 1, FnchkFlds' own message replaces slot 1 only when every id check
                ' passed; a failed check keeps its messages. Otherwise V025 is appended for
                ' DemandHdrID.
                If StrLclRet(0) = 1 Then
                    If strretval = "-1" Then StrRet(1) = StrLclRet(1)
                    intretval = 1
                Else
                    StrMsgParam = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tDemandHdr", "DemandHdrID")

                    strerrmsg1 = objthedll.FNReadResource("V025", "en-US", "MSG")
                    Dim strfinalstr As String = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)

                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strfinalstr, "")
                    StrRet(1) = strerrmsg
                    intretval = "-1"
                End If
            Else
                intretval = "-1"
            End If

            ' For example, if every id check passes and FnchkFlds returns 1, the result is "1". If
            ' every id check passes and the record check does not, the result is "-1". Any failed
            ' id check gives "0", whatever the record check says.
            If intretval = "-1" And strretval = "-1" Then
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

    REM ****************************************************************************************
    REM FUNCTION		: FnChargeValidation
    REM PURPOSE		    : THE FUNCTION IS USED TO VALIDATE THE CHARGE ID OF A PRODUCT
    REM INPUT PARAMETERS: String type
    REM CHANGE LOG      : 12/AUG/2010 updated as a part of THEMEPROCBS17373
    REM USER INPUT      : TRUE
    REM ****************************************************************************************
    Public Function FnChargeValidation(ByVal StrUniqueId As String, ByVal PrdId As String, ByVal ChargeId As String) As Boolean
        ' Returns the DAL's answer for whether ChargeId is valid for PrdId. Exceptions are passed
        ' on to the caller.
        Try
            Dim blnValid As Boolean
            blnValid = objDAL.FnIsValidChargeId(StrUniqueId, PrdId, ChargeId)
            If blnValid = True Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
	
	REM Properties Used desribing the variables
	REM ---------------------------------------
	
	REM Used To Store the Value That is Passed on to it By the property ScrXml Caption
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
            _ScrXmlSchema = value
        End Set
        Get
            Return _ScrXmlSchema
        End Get
    End Property
End Class
