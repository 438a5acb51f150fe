' Stand-in for the update server, whose hosts can't be reached from here. It listens on 127.0.0.1 and answers
' proxied GETs (GET http://updates.example/Updates/UpdateInfo.txt) with the file at that URL's path under a
' folder, 404 when absent. Usage: UpdateServer.exe FOLDER PORT
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

''' <summary>
''' Start returns the listener at once, while a background thread accepts connections and queues
''' each one to the thread pool. There, Answer reads the request line, skips the headers, and sends
''' an HTTP/1.0 reply with the whole file as its body.
''' </summary>
Public Module UpdateServer
    Public Sub Main(ByVal args() As String)
        Start(args(0), CInt(args(1)))
        Console.WriteLine("Serving " & args(0) & " on 127.0.0.1:" & args(1))
        Thread.Sleep(Timeout.Infinite)
    End Sub

    Public Function Start(ByVal Folder As String, ByVal Port As Integer) As TcpListener
        Dim listener As New TcpListener(IPAddress.Loopback, Port)
        listener.Start()
        Dim acceptor As New Thread(Sub()
                                       Do
                                           Dim client As TcpClient = listener.AcceptTcpClient()
                                           ThreadPool.QueueUserWorkItem(Sub(state) Answer(client, Folder))
                                       Loop
                                   End Sub)
        acceptor.IsBackground = True
        acceptor.Start()
        Return listener
    End Function

    Private Sub Answer(ByVal Client As TcpClient, ByVal Folder As String)
        Using Client
            Dim stream As NetworkStream = Client.GetStream()
            Dim reader As New StreamReader(stream, Encoding.ASCII)
            Dim requestLine() As String = reader.ReadLine().Split(" "c)
            Do While reader.ReadLine() > ""
            Loop
            Dim urlPath As String = Uri.UnescapeDataString(New Uri(New Uri("http://localhost"), requestLine(1)).AbsolutePath)
            Dim filePath As String = Path.Combine(Folder, urlPath.TrimStart("/"c))
            Dim body() As Byte = Encoding.ASCII.GetBytes("Not found")
            Dim status As String = "404 Not Found"
            If requestLine(0) = "GET" And File.Exists(filePath) Then
                body = File.ReadAllBytes(filePath)
                status = "200 OK"
            End If
            Console.WriteLine(requestLine(0) & " " & requestLine(1) & " " & status)
            Dim header() As Byte = Encoding.ASCII.GetBytes("HTTP/1.0 " & status & vbCrLf & "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
            stream.Write(header, 0, header.Length)
            stream.Write(body, 0, body.Length)
        End Using
    End Sub
End Module
