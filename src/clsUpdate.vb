' Asks a remote version list whether a newer release of a program exists and returns that version
' text, or an empty string when there is none or anything fails. The three CheckUpdate overloads
' differ only in where the name and major.minor.build version come from, and all end in the
' two-argument one. That overload has BuildDictionary download the list into the shared dict, then
' has NewExists compare version parts numerically against it.
Imports System.Net
Imports System.Net.NetworkInformation

Public Class clsUpdate

    ''' <summary>
    ''' Maps program name to listed version text. It is replaced on every BuildDictionary call, so
    ''' NewExists relies on that call having run first.
    ''' </summary>
    Private Shared dict As Dictionary(Of String, String)
    Private Const VersionFile As String = "http://updates.northwind.example/Versions.txt"

    ' Check update based on program name and current program version
    Public Shared Function CheckUpdate(ProgName As String, CurrentVersion As String) As String
        Try
            ' Is network available?
            If Not NetworkInterface.GetIsNetworkAvailable Then
                Return String.Empty
            End If
            ' Build available program-version dictionary
            If Not BuildDictionary() Then
                Return String.Empty
            End If
            ' Is program in dictionary?
            If Not dict.ContainsKey(ProgName) Then
                Return String.Empty
            End If
            ' Same version?
            If dict.Item(ProgName) = CurrentVersion Then
                Return String.Empty
            End If
            ' Is new version really newer?
            If Not NewExists(ProgName, CurrentVersion) Then
                Return String.Empty
            End If
            Return dict.Item(ProgName)
        Catch ex As Exception
            clsError.ShowError(ex)
            Return String.Empty
        End Try
    End Function

    ' Check update based on assembly
    Public Shared Function CheckUpdate(assembly As System.Reflection.Assembly) As String
        ' Program name
        Dim strParts() As String = assembly.FullName.Split(CChar(","))
        Dim ProgName As String = strParts(0)
        ' Program version
        strParts = strParts(1).Split(CChar("="))(1).Split(CChar("."))
        Dim Version As String = String.Join(".", strParts(0), strParts(1), strParts(2))
        Return CheckUpdate(ProgName, Version)
    End Function

    ' Check update automatically
    Public Shared Function CheckUpdate() As String
        Dim appVersion As Version = My.Application.Info.Version
        Dim Ver As String = String.Format("{0}.{1}.{2}", appVersion.Major, appVersion.Minor, appVersion.Build)
        Return CheckUpdate(My.Application.Info.ProductName, Ver)
    End Function

    ' Build dictionary
    Private Shared Function BuildDictionary() As Boolean
        Dim DictOK As Boolean = False
        Try
            dict = New Dictionary(Of String, String)
            ' Load from nät
            Dim wc As New WebClient
            Dim dataStream As System.IO.Stream
            Try
                wc.Headers.Add("User-Agent: Other")
                dataStream = wc.OpenRead(VersionFile)
            Catch ex As Exception
                ' An unreachable list counts as no update, and no error is shown.
                Return False
            End Try
            ' Closing the reader closes the response, also when a row throws
            Using sr As New System.IO.StreamReader(dataStream)
                Do While sr.Peek() >= 0
                    ' Split with no arguments splits on whitespace, so each used row is "Name
                    ' Version", and rows with any other part count are skipped. A repeated name
                    ' makes Add throw; the outer Catch reports it and keeps the rows already
                    ' added.
                    Dim row As String() = sr.ReadLine().Split()
                    If row.Count = 2 Then
                        dict.Add(row(0), row(1))
                        DictOK = True
                    End If
                Loop
            End Using
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return DictOK
    End Function

    ' Check if newer version exists
    Private Shared Function NewExists(ProgName As String, CurrentVersion As String) As Boolean
        Try
            ' Compare version numbers
            Dim CurVer As String() = CurrentVersion.Split(CChar("."))
            Dim DictVer As String() = dict(ProgName).Split(CChar("."))
            ' Major
            If CInt(CurVer(0)) > CInt(DictVer(0)) Then
                Return False
            ElseIf CInt(CurVer(0)) < CInt(DictVer(0)) Then
                Return True
            End If
            ' Minor
            If CInt(CurVer(1)) > CInt(DictVer(1)) Then
                Return False
            ElseIf CInt(CurVer(1)) < CInt(DictVer(1)) Then
                Return True
            End If
            ' Build
            If CInt(CurVer(2)) > CInt(DictVer(2)) Then
                Return False
            ElseIf CInt(CurVer(2)) < CInt(DictVer(2)) Then
                Return True
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        ' Reached when all three parts are equal or a part fails to convert, so equal versions
        ' never count as newer.
        Return False
    End Function

End Class
