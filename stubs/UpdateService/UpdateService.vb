'Stand-in for the update web service CheckVersion (http://talnovan.com/AppUpdate/CheckVersion.asmx), which can't be had here.
'Run: mono UpdateService.exe PORT CATALOGUE
'It listens on 127.0.0.1:PORT and answers the SOAP 1.1 call GetUpdateDetails(SoftwareName) from the catalogue file,
'read anew for each request: one package a line, "name AppVersion InstallerPath" (the installer path is the rest of the
'line). A name that is not in the catalogue gets a SOAP fault. It takes the absolute request line that a client sends to
'a proxy, so a program whose http_proxy points here reaches it with its own URL.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Xml.Linq

Module UpdateService
    Private ReadOnly Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    Private ReadOnly Service As XNamespace = "http://talnovan.com/AppUpdate/CheckVersion"
    Private Const GetUpdateDetailsAction As String = """http://talnovan.com/AppUpdate/CheckVersion/GetUpdateDetails"""

    Sub Main(ByVal args() As String)
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        listener.Start()
        Console.WriteLine("CheckVersion stand-in listening on 127.0.0.1:" & args(0))
        Do
            Using client As TcpClient = listener.AcceptTcpClient()
                Try
                    Answer(client.GetStream(), args(1))
                Catch ex As Exception
                    Console.Error.WriteLine(ex.Message)
                End Try
            End Using
        Loop
    End Sub

    Private Sub Answer(ByVal stream As NetworkStream, ByVal catalogue As String)
        Dim headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim requestLine As String = ReadLine(stream)
        Dim line As String = ReadLine(stream)
        Do While line.Length > 0
            Dim colon As Integer = line.IndexOf(":"c)
            headers(line.Substring(0, colon).Trim()) = line.Substring(colon + 1).Trim()
            line = ReadLine(stream)
        Loop
        Console.WriteLine(requestLine)
        If headers.ContainsKey("Expect") Then Send(stream, "HTTP/1.1 100 Continue" & vbCrLf & vbCrLf)

        Dim body(Integer.Parse(headers("Content-Length")) - 1) As Byte
        Dim read As Integer = 0
        Do While read < body.Length
            read += stream.Read(body, read, body.Length - read)
        Loop

        Dim softwareName As XElement = XDocument.Parse(Encoding.UTF8.GetString(body)).Descendants(Service + "SoftwareName").FirstOrDefault()
        Dim package As String() = Nothing
        If headers.ContainsKey("SOAPAction") AndAlso headers("SOAPAction") = GetUpdateDetailsAction AndAlso softwareName IsNot Nothing Then
            package = File.ReadAllLines(catalogue).Select(Function(entry) entry.Split(New Char() {" "c, ControlChars.Tab}, 3, StringSplitOptions.RemoveEmptyEntries)) _
                .FirstOrDefault(Function(fields) fields.Length = 3 AndAlso fields(0) = softwareName.Value)
        End If

        Dim status As String
        Dim result As XElement
        If package Is Nothing Then
            status = "500 Internal Server Error"
            result = New XElement(Soap + "Fault",
                                  New XElement("faultcode", "soap:Client"),
                                  New XElement("faultstring", If(softwareName Is Nothing, "The request is not a GetUpdateDetails call.", "No package named " & softwareName.Value & " is in the catalogue.")))
        Else
            status = "200 OK"
            result = New XElement(Service + "GetUpdateDetailsResponse",
                                  New XElement(Service + "GetUpdateDetailsResult",
                                               New XElement(Service + "AppVersion", package(1)),
                                               New XElement(Service + "InstallerPath", package(2))))
        End If
        Dim envelope As New XElement(Soap + "Envelope", New XAttribute(XNamespace.Xmlns + "soap", Soap.NamespaceName), New XElement(Soap + "Body", result))
        Dim content As Byte() = Encoding.UTF8.GetBytes(envelope.ToString(SaveOptions.DisableFormatting))
        Send(stream, "HTTP/1.1 " & status & vbCrLf & "Content-Type: text/xml; charset=utf-8" & vbCrLf &
                     "Content-Length: " & content.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
        stream.Write(content, 0, content.Length)
    End Sub

    Private Function ReadLine(ByVal stream As NetworkStream) As String
        Dim line As New StringBuilder
        Dim character As Integer = stream.ReadByte()
        Do While character >= 0 AndAlso character <> 10
            If character <> 13 Then line.Append(ChrW(character))
            character = stream.ReadByte()
        Loop
        Return line.ToString()
    End Function

    Private Sub Send(ByVal stream As NetworkStream, ByVal text As String)
        Dim bytes As Byte() = Encoding.ASCII.GetBytes(text)
        stream.Write(bytes, 0, bytes.Length)
    End Sub
End Module
