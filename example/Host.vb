''' <summary>
''' Starts an ASP.NET application in-process over a site folder and sends it one request for
''' TOPrint.ashx with the query string given as the argument, writing the response to the console.
''' </summary>
Public Class Host
    Inherits MarshalByRefObject

    Public Shared Sub Main(ByVal args() As String)
        Console.Write(Print(Path.GetDirectoryName(AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c)), args(0)))
    End Sub

    ''' <summary>The response to TOPrint.ashx?query in the application over siteDir, whose bin/ holds this assembly.</summary>
    Public Shared Function Print(ByVal siteDir As String, ByVal query As String) As String
        Return CType(ApplicationHost.CreateApplicationHost(GetType(Host), "/", siteDir), Host).Request(query)
    End Function

    Public Function Request(ByVal query As String) As String
        Dim writer As New StringWriter
        HttpRuntime.ProcessRequest(New SimpleWorkerRequest("TOPrint.ashx", query, writer))
        Return writer.ToString
    End Function
End Class
