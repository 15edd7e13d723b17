Imports Microsoft.Data.Sqlite
Imports System.Xml.Linq

' WELNONO_DB is one setting for the whole process, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module TestDb
    Public Const Caption As String = "<CAPTIONS><SAM_tPDC BrID=""Branch"" PrdID=""Product"" AcctID=""Account""/></CAPTIONS>"

    ' A fresh database from dal/Schema.sql with the given rows, and WELNONO_DB pointing at it.
    Public Sub FreshDb(ByVal ParamArray sql() As String)
        Dim path As String = IO.Path.GetTempFileName()
        Using conn As New SqliteConnection("Data Source=" & path)
            conn.Open()
            Dim cmd As SqliteCommand = conn.CreateCommand()
            cmd.CommandText = IO.File.ReadAllText(IO.Path.Combine(AppContext.BaseDirectory, "Schema.sql")) & String.Join(";", sql)
            cmd.ExecuteNonQuery()
        End Using
        SqliteConnection.ClearAllPools()
        Environment.SetEnvironmentVariable("WELNONO_DB", path)
    End Sub

    ' A screen's message: the entity variables, the operating branch 001, then the given rows.
    Public Function Screen(ByVal ParamArray rows() As String) As String
        Return "<SCREEN><ENTVAR evMnuId=""LON01"" evUsrBrwLang=""en-US"" evOprtnTag=""A"" evUsrId=""U1"" evScrId=""S1"" evBrId=""001"" evBusnsDt=""2026-12-15""/>" &
            "<TBLCONTROL OprBrId=""001""/>" & String.Join("", rows) & "</SCREEN>"
    End Function

    ' The codes of the messages in a result's element 1, comma-separated.
    Public Function Codes(ByVal result() As String) As String
        If result(1) = "" Then Return ""
        Return String.Join(",", XDocument.Parse(result(1)).Descendants("MESSAGE").Select(Function(m) m.Attribute("CODE").Value))
    End Function

    ' Creates a BL class by name, sets its caption and calls one of its functions late bound.
    Public Function Run(ByVal blName As String, ByVal fn As String, ByVal ParamArray args() As Object) As Object
        Return RunWith(Caption, blName, fn, args)
    End Function

    ' The same with other captions.
    Public Function RunWith(ByVal captions As String, ByVal blName As String, ByVal fn As String, ByVal ParamArray args() As Object) As Object
        Return CallByName(NewBL(captions, blName), fn, CallType.Method, args)
    End Function

    ' Creates a BL class by name with the given captions; a class without the ScrXmlCaption property gets none.
    Public Function NewBL(ByVal captions As String, ByVal blName As String) As Object
        Dim bl As Object = Activator.CreateInstance(GetType(WELNONO.BL_LOANS.BL_ChgSanAmt).Assembly.GetTypes().First(Function(t) t.Name = blName))
        If bl.GetType().GetProperty("ScrXmlCaption") IsNot Nothing Then bl.ScrXmlCaption = captions
        Return bl
    End Function

    ' Calls fn on the instance bl with the message xml, user U1 and job role CLERK, each given to
    ' the parameter that its name fits.
    Public Function CallOn(ByVal bl As Object, ByVal fn As String, ByVal xml As String) As String()
        Return CallByName(bl, fn, CallType.Method, bl.GetType().GetMethod(fn).GetParameters().Select(
            Function(p) CObj(If(p.Name.ToLower().Contains("xml"), xml, If(p.Name = "struserrole", "CLERK", "U1")))).ToArray())
    End Function
End Module
