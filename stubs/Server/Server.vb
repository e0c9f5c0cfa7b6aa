' Stand-in for the outside web servers that the program names (see README, "Stand-ins"): one small
' HTTP server on 127.0.0.1 that takes proxy-style requests (the full URL in the request line), as
' Mono's WebClient and WebRequest send them when http_proxy points here, and answers each site by
' host and path (Sites.vb) from its own data (sites.txt).
' "Server.exe install ROOT" is instead the stand-in for the host program's install: it names ROOT
' as the storage root in the registry, with the first NAIPS user's credentials, and makes the
' FlightPlans folder.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Class Reply
    Public Status As String = "200 OK"
    Public ContentType As String = "text/html"
    Public Body As Byte()
End Class

Module Server
    Sub Main(ByVal args() As String)
        Sites.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sites.txt"))
        If args(0) = "install" Then
            Install(args(1))
            Return
        End If
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Do
            Dim client = listener.AcceptTcpClient()
            Dim worker As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            worker.Start()
        Loop
    End Sub

    Sub Install(ByVal root As String)
        Dim user = Sites.Users(0)
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\PocketFMS", "PocketFMSUserStorageRoot", root)
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\WAD\PocketFMS\AUSWXSettings", "ASAUsername", user(1))
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\WAD\PocketFMS\AUSWXSettings", "ASAPassword", user(2))
        Directory.CreateDirectory(Path.Combine(root, "PocketFMS", "FlightPlans"))
    End Sub

    Sub Serve(ByVal client As TcpClient)
        Try
            Using client
                Dim stream = client.GetStream()
                Dim head As New StringBuilder
                Do Until head.ToString.EndsWith(vbCrLf & vbCrLf)
                    Dim b = stream.ReadByte()
                    If b < 0 Then Exit Sub
                    head.Append(ChrW(b))
                Loop
                Dim lines = head.ToString.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                Dim request = lines(0).Split(" "c)
                Dim headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                For Each line In lines.Skip(1)
                    Dim colon = line.IndexOf(":"c)
                    If colon > 0 Then headers(line.Substring(0, colon).Trim()) = line.Substring(colon + 1).Trim()
                Next
                If headers.ContainsKey("Expect") Then Send(stream, "HTTP/1.1 100 Continue" & vbCrLf & vbCrLf)
                Dim body(If(headers.ContainsKey("Content-Length"), CInt(headers("Content-Length")), 0) - 1) As Byte
                Dim got = 0
                Do While got < body.Length
                    Dim read = stream.Read(body, got, body.Length - got)
                    If read = 0 Then Exit Sub
                    got += read
                Loop
                Dim url = If(request(1).StartsWith("/"), New Uri("http://" & headers("Host") & request(1)), New Uri(request(1)))
                Dim form = Fields(url.Query.TrimStart("?"c) & "&" & Encoding.UTF8.GetString(body))
                Dim reply = If(Sites.Answer(url, form), New Reply With {.Status = "404 Not Found", .Body = Encoding.UTF8.GetBytes("<html><body>Not Found</body></html>")})
                Send(stream, "HTTP/1.1 " & reply.Status & vbCrLf & "Content-Type: " & reply.ContentType & vbCrLf &
                     "Content-Length: " & reply.Body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                stream.Write(reply.Body, 0, reply.Body.Length)
            End Using
        Catch ex As IOException
        End Try
    End Sub

    Sub Send(ByVal stream As Stream, ByVal text As String)
        Dim bytes = Encoding.ASCII.GetBytes(text)
        stream.Write(bytes, 0, bytes.Length)
    End Sub

    ' The fields of a query or a form body, names as sent.
    Function Fields(ByVal encoded As String) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each pair In encoded.Split({"&"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim parts = pair.Split({"="c}, 2)
            result(Decode(parts(0))) = If(parts.Length > 1, Decode(parts(1)), "")
        Next
        Return result
    End Function

    Function Decode(ByVal text As String) As String
        Return Uri.UnescapeDataString(text.Replace("+", " "))
    End Function
End Module
