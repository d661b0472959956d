Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

Public Module modTestServer

    ' Serve a new folder holding one file with the stand-in of stubs/ on a free port of this machine, and return the port
    Public Function ServeFile(strName As String, strText As String) As Integer
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(strFolder)
        File.WriteAllText(Path.Combine(strFolder, strName), strText)
        Dim lsnServer As New TcpListener(IPAddress.Loopback, 0)
        lsnServer.Start()
        Dim thrServer As New Thread(Sub() modFileServer.Serve(lsnServer, strFolder))
        thrServer.IsBackground = True
        thrServer.Start()
        Return CType(lsnServer.LocalEndpoint, IPEndPoint).Port
    End Function

    ' A port of this machine that nothing listens on
    Public Function ClosedPort() As Integer
        Dim lsnFree As New TcpListener(IPAddress.Loopback, 0)
        lsnFree.Start()
        ClosedPort = CType(lsnFree.LocalEndpoint, IPEndPoint).Port
        lsnFree.Stop()
    End Function

End Module
