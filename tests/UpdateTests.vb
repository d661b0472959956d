Imports System.Net
Imports Xunit

''' <summary>
''' Checks CheckUpdate against the local file server by pointing the process-wide default proxy at
''' it, and clears that proxy in Finally so later tests go direct.
''' </summary>
Public Class UpdateTests

    ' Only a newer listed version of the program is offered
    <Fact>
    Public Sub CheckUpdateOffersNewerVersion()
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", ServeFile("Versions.txt", "OtherProgram 9.0.0" & vbLf & "CastGroupCheck 1.2.0" & vbLf))
        Try
            Assert.Equal("1.2.0", clsUpdate.CheckUpdate("CastGroupCheck", "1.0.0"))
            Assert.Equal("", clsUpdate.CheckUpdate("CastGroupCheck", "1.2.0"))
            ' An equal or older listed version offers nothing.
            Assert.Equal("", clsUpdate.CheckUpdate("CastGroupCheck", "1.3.0"))
            Assert.Equal("", clsUpdate.CheckUpdate("Unlisted", "1.0.0"))
            Assert.Equal("1.2.0", clsUpdate.CheckUpdate(GetType(clsUpdate).Assembly))
        Finally
            WebRequest.DefaultWebProxy = Nothing
        End Try
    End Sub

    ' A failed download offers nothing and shows no error
    <Fact>
    Public Sub CheckUpdateWithoutServerIsEmpty()
        ' No server listens on this port, so the download fails.
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", ClosedPort())
        Try
            Assert.Equal("", clsUpdate.CheckUpdate("CastGroupCheck", "1.0.0"))
        Finally
            WebRequest.DefaultWebProxy = Nothing
        End Try
    End Sub

End Class
