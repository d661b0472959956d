Class Application

    ' Startup: load the settings, check for an update, show the filter dialog and save what it sets
    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        Try
            clsSettings.Load()
            Dim strVersion As String = clsUpdate.CheckUpdate()
            If strVersion <> String.Empty Then
                MessageBox.Show(String.Format("Version {0} is available.", strVersion), "Update", MessageBoxButton.OK, MessageBoxImage.Information)
            End If
            If New winFilter().ShowDialog() = True Then
                clsSettings.Save()
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Me.Shutdown()
    End Sub

End Class
