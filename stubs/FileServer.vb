' Stand-in for the localities server and the update server: serves the files of a folder over HTTP.
' Start it with the folder and the port: FileServer.exe stubs/data 41415
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

Public Module modFileServer

    ' Serve the folder of the first argument on the port of the second, on every address of the machine
    Public Sub Main(args As String())
        Dim lsnServer As New TcpListener(IPAddress.IPv6Any, CInt(args(1)))
        lsnServer.Server.DualMode = True
        lsnServer.Start()
        Serve(lsnServer, args(0))
    End Sub

    ' Answer each request with the file named by the last segment of its path
    Public Sub Serve(lsnServer As TcpListener, strFolder As String)
        Do
            Try
                Using tcpClient As TcpClient = lsnServer.AcceptTcpClient(), stmClient As NetworkStream = tcpClient.GetStream()
                    Dim srRequest As New StreamReader(stmClient)
                    ' The request line names the path, or the whole address when it comes through a proxy
                    Dim strPath As String = srRequest.ReadLine().Split(" "c)(1)
                    Do While srRequest.ReadLine() <> String.Empty
                    Loop
                    Dim strFile As String = Path.Combine(strFolder, strPath.Substring(strPath.LastIndexOf("/"c) + 1))
                    Dim strStatus As String = "200 OK"
                    Dim bytBody As Byte() = {}
                    If File.Exists(strFile) Then
                        bytBody = File.ReadAllBytes(strFile)
                    Else
                        strStatus = "404 Not Found"
                    End If
                    Dim bytHead As Byte() = Text.Encoding.ASCII.GetBytes(String.Format("HTTP/1.1 {0}{1}Content-Type: text/plain; charset=utf-8{1}Content-Length: {2}{1}Connection: close{1}{1}", strStatus, vbCrLf, bytBody.Length))
                    stmClient.Write(bytHead, 0, bytHead.Length)
                    stmClient.Write(bytBody, 0, bytBody.Length)
                End Using
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
        Loop
    End Sub

End Module
