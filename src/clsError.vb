Public Class clsError

    ' Show the exception's message to the user
    Public Shared Sub ShowError(ex As Exception)
        MessageBox.Show(ex.Message, "Error", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub

End Class
