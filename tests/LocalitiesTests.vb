Imports Xunit

Public Class LocalitiesTests

    ' The localities come in order from the server that the settings name, blank lines left out
    <Fact>
    Public Sub GetLocalitiesReadsTheServer()
        clsSettings.IPAddress = "127.0.0.1"
        clsSettings.PortNum = ServeFile("getLocalities", "Lund" & vbCrLf & vbCrLf & "Kiruna" & vbCrLf)
        Assert.Equal({"Lund", "Kiruna"}, clsLocalities.GetLocalities())
    End Sub

    ' With nothing listening there are no localities, and no error is shown
    <Fact>
    Public Sub GetLocalitiesWithoutServerIsEmpty()
        clsSettings.IPAddress = "127.0.0.1"
        clsSettings.PortNum = ClosedPort()
        Assert.Empty(clsLocalities.GetLocalities())
    End Sub

End Class
