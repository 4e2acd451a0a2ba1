' Stand-in for the download server the installer reaches at http://www.downloads.example/...: an
' HTTP server on 127.0.0.1 that the programs reach unchanged as their proxy (http_proxy). GET and
' HEAD answer the file of the served folder named by the URL's path, 404 a file that is not there.
' Usage: mono DownloadServer.exe [port] [served folder]   (defaults: 8765, stubs/downloads)
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module Program

    Private servedFolder As String

    Sub Main(args As String())
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 8765)
        servedFolder = Path.GetFullPath(If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "downloads")))
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("Download server stand-in: http://127.0.0.1:{0}/ serving {1}", port, servedFolder)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim worker As New Thread(Sub() Answer(client)) With {.IsBackground = True}
            worker.Start()
        Loop
    End Sub

    Private Sub Answer(client As TcpClient)
        Try
            Using connection As TcpClient = client, stream As NetworkStream = client.GetStream(), reader As New StreamReader(stream, Encoding.ASCII, False, 1024, True)
                Dim requestLine As String = reader.ReadLine()
                While Not String.IsNullOrEmpty(reader.ReadLine())
                End While
                If requestLine Is Nothing Then Return
                Dim parts As String() = requestLine.Split(" "c)
                ' Through a proxy the target is the whole URL; only its path names the file.
                Dim target As String = parts(1)
                If Not target.StartsWith("/") Then target = New Uri(target).AbsolutePath
                Dim relative As String = Uri.UnescapeDataString(target).TrimStart("/"c)
                Dim file As String = Path.GetFullPath(Path.Combine(servedFolder, relative))
                Dim found As Boolean = file.StartsWith(servedFolder) AndAlso IO.File.Exists(file)
                Dim body As Byte() = If(found, IO.File.ReadAllBytes(file), Encoding.ASCII.GetBytes("Not found"))
                Dim header As String = String.Format("HTTP/1.1 {0}" & vbCrLf & "Content-Type: application/octet-stream" & vbCrLf & "Content-Length: {1}" & vbCrLf & "Connection: close" & vbCrLf & vbCrLf,
                                                     If(found, "200 OK", "404 Not Found"), body.Length)
                Dim headerBytes As Byte() = Encoding.ASCII.GetBytes(header)
                stream.Write(headerBytes, 0, headerBytes.Length)
                If parts(0) <> "HEAD" Then stream.Write(body, 0, body.Length)
                Console.WriteLine("{0} {1} -> {2}", parts(0), parts(1), If(found, 200, 404))
            End Using
        Catch ex As IOException
        End Try
    End Sub

End Module
