' A stand-in for the licensing server. It answers the Register3 SOAP call of
' src/org/mvps/xport/Reference.vb, prints one line of what each request sends, and always refuses:
' it never issues a licence. Direct requests and requests sent to it as a proxy are answered alike.
' Usage: mono LicenseServer.exe [PORT]   (8080 by default)
Imports System.IO
Imports System.Net
Imports System.Security
Imports System.Text
Imports System.Xml

''' <summary>
''' Handles requests one at a time in a single loop: each body is read as XML, the Register3 fields
''' are pulled out by namespace and logged, and Reply wraps the refusal in a SOAP envelope; a
''' missing element or unparsable body gets a 500 fault instead.
''' </summary>
Module LicenseServer

    Private Const NS As String = "http://licensing.example/xPortTools3"

    Sub Main(ByVal args() As String)
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://*:" & If(args.Length > 0, args(0), "8080") & "/")
        listener.Start()
        Console.WriteLine("Licence-server stand-in listening on " & listener.Prefixes.First())
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Try
                Dim request As New XmlDocument
                request.XmlResolver = Nothing
                request.Load(context.Request.InputStream)
                Dim names As New XmlNamespaceManager(request.NameTable)
                names.AddNamespace("x", NS)
                Dim call3 As XmlNode = request.SelectSingleNode("//x:Register3", names)
                Dim cdKey As String = call3.SelectSingleNode("x:CdKey", names).InnerText
                Dim product As String = call3.SelectSingleNode("x:ProductToActivate", names).InnerText
                Console.WriteLine("Register3 {0} CdKey={1} IDs={2} IDs2={3} ProductToActivate={4} Reactivate={5}",
                    context.Request.RawUrl, cdKey, Strings(call3, "x:IDs/x:string", names),
                    Strings(call3, "x:IDs2/x:string", names), product, call3.SelectSingleNode("x:Reactivate", names).InnerText)
                Reply(context, 200, "<Register3Response xmlns=""" & NS & """><Register3Result /><lcMessage>" &
                    SecurityElement.Escape("The CD key " & cdKey & " is not valid for " & product & ". No licence was issued.") &
                    "</lcMessage></Register3Response>")
            Catch ex As Exception
                Console.WriteLine("Bad request " & context.Request.RawUrl & ": " & ex.Message)
                Reply(context, 500, "<soap:Fault><faultcode>soap:Client</faultcode><faultstring>" & SecurityElement.Escape(ex.Message) & "</faultstring></soap:Fault>")
            End Try
        Loop
    End Sub

    Private Function Strings(ByVal parent As XmlNode, ByVal path As String, ByVal names As XmlNamespaceManager) As String
        Return String.Join("-", parent.SelectNodes(path, names).Cast(Of XmlNode).Select(Function(n) n.InnerText))
    End Function

    Private Sub Reply(ByVal context As HttpListenerContext, ByVal status As Integer, ByVal body As String)
        Dim bytes() As Byte = Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" & body & "</soap:Body></soap:Envelope>")
        context.Response.StatusCode = status
        context.Response.ContentType = "text/xml; charset=utf-8"
        context.Response.ContentLength64 = bytes.Length
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
    End Sub

End Module
