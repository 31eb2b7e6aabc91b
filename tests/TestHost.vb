Imports System.Reflection

''' <summary>
''' Runs xunit's console runner over this assembly in this process, one test at a time, so that the
''' Projector started here reads this process's first argument as its connection string.
''' </summary>
Public Module TestHost
    Public Function Main(ByVal args() As String) As Integer
        Dim results As String = IO.Path.GetTempFileName()
        Dim runnerArgs As New List(Of String) From {Assembly.GetExecutingAssembly().Location, "-noappdomain", "-parallel", "none", "-xml", results}
        runnerArgs.AddRange(args.Skip(1))
        Dim failures As Integer = Xunit.ConsoleClient.Program.Main(runnerArgs.ToArray())
        Dim doc As New Xml.XmlDocument
        doc.Load(results)
        Dim summary As Xml.XmlElement = doc.SelectSingleNode("//assembly")
        Console.WriteLine("tests: " & summary.GetAttribute("passed") & " passed, " & summary.GetAttribute("failed") & " failed")
        Return failures
    End Function
End Module
