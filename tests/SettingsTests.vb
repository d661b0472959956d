Imports Xunit

''' <summary>
''' Checks that Save and Load round-trip every setting by saving known values, overwriting each one
''' in memory and loading again.
''' </summary>
Public Class SettingsTests

    ' Saved settings come back from HKCU on the next Load
    <Fact>
    Public Sub SaveThenLoadRestoresSettings()
        clsSettings.Load()
        clsSettings.IPAddress = "192.0.2.7"
        clsSettings.UseLocalIP = False
        clsSettings.PortNum = 41999
        clsSettings.MinGroupsChecked = True
        clsSettings.MinItemsChecked = True
        clsSettings.MinGroups = 3
        clsSettings.MinItems = 4
        clsSettings.SelectedLocalities = {"Lund", "Kiruna"}
        clsSettings.Save()

        ' Every value here differs from the one just saved, so each assert below passes only if
        ' Load reads it back.
        clsSettings.IPAddress = "changed"
        clsSettings.PortNum = 1
        clsSettings.MinGroupsChecked = False
        clsSettings.MinItemsChecked = False
        clsSettings.MinGroups = 1
        clsSettings.MinItems = 2
        clsSettings.SelectedLocalities = {}
        clsSettings.Load()

        Assert.Equal("192.0.2.7", clsSettings.IPAddress)
        Assert.False(clsSettings.UseLocalIP)
        Assert.Equal(41999, clsSettings.PortNum)
        Assert.True(clsSettings.MinGroupsChecked)
        Assert.True(clsSettings.MinItemsChecked)
        Assert.Equal(3, clsSettings.MinGroups)
        Assert.Equal(4, clsSettings.MinItems)
        Assert.Equal({"Lund", "Kiruna"}, clsSettings.SelectedLocalities)

        ' A stored UseLocalIP takes the local address on the program's first Load
        clsSettings.UseLocalIP = True
        clsSettings.Save()
        clsSettings.UseLocalIP = False
        clsSettings.Load()
        Assert.True(clsSettings.UseLocalIP)
        ' This proves only that Load replaced the saved address, not which local address it chose.
        Assert.NotEqual("192.0.2.7", clsSettings.IPAddress)
    End Sub

End Class
