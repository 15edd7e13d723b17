REM .................................................
REM 11/FEB/2009 Defaulters List
REM .................................................

Option Strict Off
Option Explicit On 


Imports Microsoft.VisualBasic

Imports WELNONO.DAL_Loans
Imports WELNONOFRW
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper

'UPGRADE_NOTE: Class was upgraded to CLS. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'
Public Class BL_DefaultersLst
	
	Dim IntResult As Integer

    Dim StrRet(2) As String
    Dim StrLclRet(2) As String

	' Instance of DataSet class
	Dim dsOM As DataSet ' Data set used to take content of the xml file passed from the XSLT
	
	' Instance of Collection class
	Dim colParam As Collection ' parameter collection
	
	' Collection Object
	Dim ColnEntVar() As Collection

	'Object created for DAL
	Dim objDAL As New DAL_DefaultersLst
	
	' Object created for class CLSXMLMESSAGE
	Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
	
	Dim strerrmsg As String

    Dim intretval As Integer
    Dim str As String
    Dim dshdr As New DataSet
    Dim ds As New DataSet
    Dim strScrID As String
    Dim strUsrID As String
    Dim strUnqid As String
    Dim strLogdt As String
    Dim strmode As String
    Dim objthedll As New FRW.TTDeveloper.StrManip
    Dim StrMsgParam As String
    Dim strerrmsg1 As String

    ''' <summary>
    ''' Checks the customer id in LON_tDefaultersList. Slot 0 is "1" when FnChkCusID passes and
    ''' FnChkCusIDLst reports "1". It is "-1" when FnChkCusID passes and FnChkCusIDLst reports
    ''' anything else. It is "0" when FnChkCusID returned "0", and in that case message V025 is
    ''' appended.
    ''' </summary>
    Public Function FnRecValdtn(ByVal strUnqid As String, ByVal XMLmsg As String) As String()
        Try

            IntResult = -1
            Dim IsOutst As String
            Dim isNU As String = "-1"
            StrLclRet(0) = "-1"
            strerrmsg = ""
            dsOM = New System.Data.DataSet
            objXMLMsg.FuncGetXMLString(XMLmsg, ColnEntVar, dsOM, strerrmsg, ScrXmlSchema)


            'BEGIN VALIDATION
            ' --------------------------------- master key Fields Validation Start ----------------------------------------------------------
            Dim Cusid As String = dsOM.Tables("LON_tDefaultersList").Rows(0).Item("CusID")
            StrRet = objDAL.FnChkCusID(strUnqid, Cusid)

            If StrRet(0) = "0" Then
                StrMsgParam = FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, "LON_tDefaultersList", "CusID")

                ' The V025 text is always read in en-US here, whatever the user's language.
                strerrmsg1 = objthedll.FNReadResource("V025", "en-US", "MSG")

                Dim strfinalstr As String = FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(StrMsgParam, strerrmsg1)

                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V025", "VALIDATION", strfinalstr, "")
                StrRet(1) = strerrmsg
                StrRet(0) = "0"
                ' isNU receives the number 0 and holds "0" from then on, so the later test isNU =
                ' "-1" fails and slot 0 ends as "0".
                isNU = 0
            End If

            ' This assignment replaces all three slots with FnChkCusIDLst's array; the V025 text
            ' is put back into slot 1 below when the customer check failed.
            StrRet = objDAL.FnChkCusIDLst(strUnqid, Cusid)
            If StrRet(0) = "1" Then
                IsOutst = "0"
            Else
                IsOutst = "-1"
            End If

            ' For example, isNU "-1" with IsOutst "0" gives "1", and isNU "-1" with IsOutst "-1"
            ' gives "-1". Any run where isNU is "0" gives "0".
            If isNU = "-1" And IsOutst = "0" Then
                StrRet(0) = "1"
            ElseIf isNU = "-1" And IsOutst = "-1" Then
                StrRet(0) = "-1"
            Else
                StrRet(0) = "0"
                StrRet(1) = strerrmsg
            End If
            Return StrRet
            ' --------------------------------- dependent Field Validation End ----------------------------------------------------------
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Sends the grid rows marked NI to FnChkActid as one NewDataSet document and turns each row it
    ''' returns into a validation message. Slot 0 is "0" when FnChkActid reported "1" and "-1"
    ''' otherwise. Slot 1 returns the screen XML re-serialized with the messages.
    ''' </summary>
    Public Function FnChkDefaulterlst(ByVal strUnqid As String, ByVal XMLstr As String) As String()
        ' This local declaration shadows the field, so entity values parsed here do not reach the
        ' instance.
        Dim ColnEntVar() As Collection
        Try


            Dim strcusid As String
            Dim drrownew As DataRow
            Dim dsxmlnew As New System.Data.DataSet
            Dim dsxml As DataSet
            Dim strgrid As DataSet
            Dim strchkAct As DataSet
            Dim i As Integer
            Dim k As Integer
            Dim j As Integer
            Dim strgridtbl As String
            Dim strActid As String
            Dim strFinalResult As String()
            Dim StrRet(2) As String

            strFinalResult = New String(2) {}
            dsxml = New DataSet()
            strgrid = New DataSet()
            strchkAct = New DataSet()
            strerrmsg = ""

            objXMLMsg.FuncGetXMLString(XMLstr, ColnEntVar, dsxml, strerrmsg, ScrXmlSchema)
            strcusid = dsxml.Tables("LON_tDefaultersList").Rows(0).Item("CusID")

            Dim capxml As String
            capxml = "LON_tDefaultersList"

            strgridtbl = dsxml.Tables("TBLCONTROL").Rows(0).Item("GDefaulterLst_GrdXml")

            ' An empty grid XML skips the DAL call and yields "-1".
            If Not (strgridtbl = "") Then

                strgrid = objthedll.FnXMLToDS(strgridtbl, "")
                If strgrid.Tables.Count > 0 Then
                    ' dsxmlnew holds a single ITEMDET row that is used as a buffer for serializing
                    ' one grid row at a time.
                    dsxmlnew.Tables.Add("ITEMDET")
                    strActid = ""
                    For i = 0 To strgrid.Tables("ITEMDET").Rows.Count - 1
                        For k = 0 To strgrid.Tables("ITEMDET").Columns.Count - 1
                            ' Columns are copied only while reading the first source row, so the
                            ' buffer's column order matches the grid's.
                            If i = 0 Then
                                dsxmlnew.Tables("ITEMDET").Columns.Add(strgrid.Tables("ITEMDET").Columns(k).ColumnName)
                            End If
                            ' Only rows whose GrdRecStatus is "NI" are copied. Column k of the
                            ' buffer row takes column k of the source row.
                            If strgrid.Tables("ITEMDET").Rows(i).Item("GrdRecStatus") = "NI" Then
                                If dsxmlnew.Tables("ITEMDET").Rows.Count < 1 Then
                                    drrownew = dsxmlnew.Tables("ITEMDET").NewRow
                                    dsxmlnew.Tables("ITEMDET").Rows.Add(drrownew)
                                End If
                                dsxmlnew.Tables("ITEMDET").Rows(0).Item(k) = strgrid.Tables("ITEMDET").Rows(i).Item(k)
                            End If
                        Next
                        If strgrid.Tables("ITEMDET").Rows(i).Item("GrdRecStatus") = "NI" Then
                            strActid = strActid + objthedll.FnXMLInAttrFrmt(dsxmlnew)
                        End If

                    Next
                    ' Each serialization carries its own NewDataSet wrapper. Stripping the
                    ' wrappers and adding one outer wrapper gives the DAL a single document. For
                    ' example, two fragments "<NewDataSet><ITEMDET …/></NewDataSet>" become
                    ' "<NewDataSet><ITEMDET …/><ITEMDET …/></NewDataSet>".
                    strActid = Replace(strActid, "<NewDataSet>", "")
                    strActid = Replace(strActid, "</NewDataSet>", "")
                    strActid = "<NewDataSet>" + strActid + "</NewDataSet>"
                    strFinalResult = objDAL.FnChkActid(strUnqid, strActid, strcusid)
                Else
                    strFinalResult(0) = "-1"
                End If
                ' A "1" from FnChkActid means slot 1 holds XML rows with ERRORNO, CTRL and VALUE
                ' columns.
                If strFinalResult(0) = "1" Then
                    strchkAct = objthedll.FnXMLToDS(strFinalResult(1), "")
                    For j = 0 To strchkAct.Tables(0).Rows.Count - 1
                        Dim strmessage As String
                        strmessage = objXMLMsg.FnGetMsg(strchkAct.Tables(0).Rows(j).Item("ERRORNO"), "en-US", strchkAct.Tables(0).Rows(j).Item("CTRL"), capxml, ScrXmlCaption)
                        ' Each message is built as the error text, then the AcctID caption, then
                        ' the offending VALUE, joined by single spaces.
                        strmessage = strmessage + " " + FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrXmlCaption, capxml, "AcctID")
                        strmessage = strmessage + " " + strchkAct.Tables(0).Rows(j).Item("VALUE")
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, strchkAct.Tables(0).Rows(j).Item("ERRORNO"), "VALIDATION", strmessage, "")
                    Next
                    strFinalResult(0) = "0"
                    strFinalResult(1) = strerrmsg

                End If
            Else
                strFinalResult(0) = "-1"
            End If

            If strFinalResult(0) = "0" Then
                StrRet(0) = "0"
            Else
                StrRet(0) = "-1"
            End If
            StrRet(1) = strerrmsg
            ' Slot 1 ends as the screen XML re-serialized with the accumulated messages, replacing
            ' the plain text set on the line above.
            StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsxml, strerrmsg)
            Return StrRet
        Catch
            ' Like FnRecValdtn, this function passes exceptions on to the caller.
            Throw
        End Try
    End Function

    REM Properties Used desribing the variables
	REM ---------------------------------------
	
	REM Used To Store the Value That is Passed on to it By the property ScrXml Schema
    Private _ScrXmlSchema As String
	
	REM Used To Store the Value That is Passed on to it By the property ScrXml Caption
    Private _ScrXmlCaption As String
	
	REM Properies Used to override in  the Classes used by this class
	REM -------------------------------------------------------------

    'Used To Store the Value That is Passed on to it by the property ScrXmlCaption
    Public Property ScrXmlCaption() As String
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
        Get
            Return _ScrXmlCaption
        End Get
    End Property

    'Used To Store the Value That is Passed on to it by the property ScrXmlSchema
    Public Property ScrXmlSchema() As String
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
        Get
            Return _ScrXmlSchema
        End Get
    End Property


End Class
