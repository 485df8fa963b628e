' Stand-in for the public IP lookup service that GetExternalIPWorker downloads. Not that service:
' it listens on 127.0.0.1 at the port given on its command line and answers each GET with a page
' that holds "Current IP Address: " and the caller's own address. The program reaches it as its
' HTTP proxy (http_proxy=http://127.0.0.1:PORT).
Imports System.Net
Imports System.Net.Sockets
Imports System.IO
Imports System.Text

Module Program
    Sub Main(ByVal Args As String())
        Dim Listener As New TcpListener(IPAddress.Loopback, Integer.Parse(Args(0)))
        Listener.Start()
        Do
            Using Client As TcpClient = Listener.AcceptTcpClient()
                Dim Stream As NetworkStream = Client.GetStream()
                Dim Reader As New StreamReader(Stream, Encoding.ASCII)
                Dim Line As String = Reader.ReadLine()
                Do While Not String.IsNullOrEmpty(Reader.ReadLine())
                Loop
                Dim Body As String
                Dim Status As String = "200 OK"
                If Line IsNot Nothing AndAlso Line.StartsWith("GET ") Then
                    Body = "<html><head><title>Current IP Check</title></head><body>Current IP Address: " &
                        CType(Client.Client.RemoteEndPoint, IPEndPoint).Address.ToString() & "</body></html>"
                Else
                    Status = "405 Method Not Allowed"
                    Body = ""
                End If
                Dim Response As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 " & Status & vbCrLf & "Content-Type: text/html" & vbCrLf &
                    "Content-Length: " & Body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf & Body)
                Stream.Write(Response, 0, Response.Length)
            End Using
        Loop
    End Sub
End Module
