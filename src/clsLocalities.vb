Imports System.Net

Public Class clsLocalities

    Public Shared SelectedLocalities As String() = {}

    ' Get localities from the server named in the settings
    Public Shared Function GetLocalities() As String()
        Try
            ' UriBuilder puts an IPv6 address in brackets
            Dim uriLocalities As Uri = New UriBuilder("http", clsSettings.IPAddress, clsSettings.PortNum, "getLocalities").Uri
            Dim strData As String
            Try
                ' DownloadString closes the response
                strData = New WebClient().DownloadString(uriLocalities)
            Catch ex As Exception
                ' An unreachable server or an error answer returns no localities without showing an error.
                Return New String() {}
            End Try
            Return strData.Split(New Char() {vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Catch ex As Exception
            clsError.ShowError(ex)
            Return New String() {}
        End Try
    End Function

End Class
