' Runs one BL function as a caller would:
'   dotnet run --project example -- <BL class> <function> [--schema FILE] [--caption FILE] ARG...
' An ARG written @FILE is that file's text. Each element of the result is printed on its own line.
Imports System.IO
Imports System.Reflection

Module Program
    Function Main(ByVal args() As String) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: <BL class> <function> [--schema FILE] [--caption FILE] ARG...")
            Return 2
        End If
        Dim blType As Type = Array.Find(GetType(WELNONO.BL_LOANS.BL_ChgSanAmt).Assembly.GetTypes(), Function(t) String.Equals(t.Name, args(0), StringComparison.OrdinalIgnoreCase))
        If blType Is Nothing Then
            Console.Error.WriteLine("no BL class " & args(0))
            Return 2
        End If
        Dim bl As Object = Activator.CreateInstance(blType)
        Dim callArgs As New List(Of Object)
        Dim i As Integer = 2
        While i < args.Length
            If args(i) = "--schema" Then
                bl.ScrXmlSchema = File.ReadAllText(args(i + 1))
                i += 1
            ElseIf args(i) = "--caption" Then
                bl.ScrXmlCaption = File.ReadAllText(args(i + 1))
                i += 1
            Else
                callArgs.Add(If(args(i).StartsWith("@"), File.ReadAllText(args(i).Substring(1)), args(i)))
            End If
            i += 1
        End While
        Dim result As Object = CallByName(bl, args(1), CallType.Method, callArgs.ToArray())
        If TypeOf result Is Array Then
            For Each item As Object In CType(result, Array)
                Console.WriteLine(item)
            Next
        Else
            Console.WriteLine(result)
        End If
        Return 0
    End Function
End Module
