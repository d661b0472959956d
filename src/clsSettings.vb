' Keeps the program's settings in shared fields and stores them under a per-user registry key.
' Load reads each value, falling back to a default when it is missing, and Save writes every field
' back. Between those calls the rest of the program reads and changes the fields directly. Until
' Load runs, the fields hold their declared initial values. Errors in either method are reported
' through clsError.ShowError and not thrown.
Imports System.Net

Public Class clsSettings

    ' Constants
    Private Const cIpAddress As String = "IpAddress"
    Private Const cPortNum As String = "PortNum"
    Private Const cUseHTTPJolie As String = "UseHTTPJolie"
    Private Const cUseLocalIP As String = "UseLocalIP"
    Private Const cMinGroupsChecked As String = "MinGroupsChecked"
    Private Const cMinItemsChecked As String = "MinItemsChecked"
    Private Const cMinGroups As String = "MinGroups"
    Private Const cMinItems As String = "MinItems"
    Private Const cSelectedLocalities = "SelectedLocalities"

    ' Settings
    Public Shared IPAddress As String
    Public Shared PortNum As Integer
    Public Shared UseHTTPJolie As Boolean
    Public Shared UseLocalIP As Boolean
    Public Shared HTTPJolieAvailable As Boolean = False
    Public Shared MinGroupsChecked As Boolean
    Public Shared MinItemsChecked As Boolean

    ' MainWindow
    Public Shared MinGroups As Integer = 1
    Public Shared MinItems As Integer = 2
    Public Shared SelectedLocalities As String() = {}

    ' Registry key
    Private Shared RegKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Northwind Tools\CastGroupCheck")

    ' Load settings from HKCU
    Public Shared Sub Load()
        Try
            ' Defaults to True when nothing is stored, so a first run uses this machine's own
            ' address.
            UseLocalIP = CBool(RegKey.GetValue(cUseLocalIP, True))
            ' IP address either from registry or local
            If UseLocalIP Then
                IPAddress = GetIpAddress()
            Else
                ' GetIpAddress still runs to supply the default argument even when an address is
                ' stored, because arguments are evaluated before the call.
                IPAddress = CStr(RegKey.GetValue(cIpAddress, GetIpAddress))
            End If
            PortNum = CInt(RegKey.GetValue(cPortNum, 41415))
            UseHTTPJolie = CBool(RegKey.GetValue(cUseHTTPJolie, True))
            ' These two flags are saved as text by Save, so the default is also the text "False",
            ' which CBool parses just like a stored "True" or "False".
            MinGroupsChecked = CBool(RegKey.GetValue(cMinGroupsChecked, "False"))
            MinItemsChecked = CBool(RegKey.GetValue(cMinItemsChecked, "False"))
            MinGroups = CInt(RegKey.GetValue(cMinGroups, 1))
            MinItems = CInt(RegKey.GetValue(cMinItems, 2))
            Dim sLoc As String = CStr(RegKey.GetValue(cSelectedLocalities, String.Empty))
            If sLoc <> String.Empty Then
                SelectedLocalities = sLoc.Split(CChar(","))
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    ' Save settings to HKCU
    Public Shared Sub Save()
        Try
            RegKey.SetValue(cIpAddress, IPAddress, Microsoft.Win32.RegistryValueKind.String)
            RegKey.SetValue(cPortNum, PortNum, Microsoft.Win32.RegistryValueKind.DWord)
            RegKey.SetValue(cUseHTTPJolie, UseHTTPJolie, Microsoft.Win32.RegistryValueKind.DWord)
            RegKey.SetValue(cUseLocalIP, UseLocalIP, Microsoft.Win32.RegistryValueKind.DWord)
            RegKey.SetValue(cMinGroupsChecked, MinGroupsChecked.ToString(), Microsoft.Win32.RegistryValueKind.String)
            RegKey.SetValue(cMinItemsChecked, MinItemsChecked.ToString(), Microsoft.Win32.RegistryValueKind.String)
            RegKey.SetValue(cMinGroups, MinGroups, Microsoft.Win32.RegistryValueKind.DWord)
            RegKey.SetValue(cMinItems, MinItems, Microsoft.Win32.RegistryValueKind.DWord)
            ' An empty array is stored as an empty string, which Load treats as nothing selected
            ' and so keeps SelectedLocalities empty.
            RegKey.SetValue(cSelectedLocalities, String.Join(",", SelectedLocalities), Microsoft.Win32.RegistryValueKind.String)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    ' Get ip-address
    Private Shared Function GetIpAddress() As String
        GetIpAddress = String.Empty
        ' Get local ip address
        Try
            For Each ipa As IPAddress In Dns.GetHostAddresses(Dns.GetHostName())
                ' Later matches overwrite earlier ones, so the result is the last listed address
                ' that is not IPv6 link-local. It stays empty when the lookup fails or every
                ' address is link-local.
                If Not ipa.IsIPv6LinkLocal Then
                    GetIpAddress = ipa.ToString()
                End If
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Function

End Class
