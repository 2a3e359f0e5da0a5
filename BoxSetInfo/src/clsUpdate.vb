' Checks whether a newer release of a program is listed in a remote plain-text version file. Each
' CheckUpdate overload reduces its input to a program name and a major.minor.build string, then
' hands off to the two-argument form. That form needs network availability, fills the shared
' dictionary through BuildDictionary, and asks NewExists for a numeric comparison. An empty string
' means either no newer release or a failure; otherwise the listed version is returned.
Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Reflection

Public Class clsUpdate

#Region "Declarations"

    Private Const VersionFile As String = "http://updates.example/Versions.txt"

    ''' <summary>
    ''' Maps program name to listed version; it is replaced on every BuildDictionary call, and
    ''' NewExists reads it, so NewExists must run after a successful build.
    ''' </summary>
    Private Shared dict As Dictionary(Of String, String)

#End Region

#Region "Public methods"

    Public Shared Function CheckUpdate(ProgName As String, CurrentVersion As String) As String

        Try

            'Only perform update check if we're online
            If Not NetworkInterface.GetIsNetworkAvailable Then Return String.Empty

            'Build the version dictionary from the webserver
            If Not BuildDictionary() Then Return String.Empty

            'Check for existence of Program Name
            If Not dict.ContainsKey(ProgName) Then Return String.Empty

            'Check for new version
            If dict.Item(ProgName) = CurrentVersion Then Return String.Empty

            ' Returned exactly as listed, e.g. "1.10.0" when the current version is "1.9.0".
            Dim NewVersion As String = dict.Item(ProgName)

            'Check for New version existence
            If Not NewExists(ProgName, CurrentVersion) Then Return String.Empty

            Return NewVersion

        Catch ex As Exception
            ' Failures are reported, then fall through to the empty result below.
            Call clsError.ShowError(ex)
        End Try

        Return String.Empty

    End Function

    Public Shared Function CheckUpdate(assembly As Assembly) As String

        Dim parts() As String = assembly.FullName.Split(","c)
        Dim ProgName As String = parts(0)
        'Keep major, minor and build; shave off the revision
        parts = parts(1).Split("="c)(1).Split("."c)

        Dim CurrentVersion As String = String.Join(".", {parts(0), parts(1), parts(2)})

        Return CheckUpdate(ProgName, CurrentVersion)

    End Function

    Public Shared Function CheckUpdate() As String

        'Shortcut to current Assembly version
        Dim AppVersion As Version = My.Application.Info.Version
        Dim CurrentVersion As String = String.Format("{0}.{1}.{2}", AppVersion.Major, AppVersion.Minor, AppVersion.Build)
        ' In this overload the product name, not the assembly name, is the lookup key.
        Return CheckUpdate(My.Application.Info.ProductName, CurrentVersion)

    End Function

#End Region

#Region "Private methods"

    Private Shared Function BuildDictionary() As Boolean

        Dim bCreated As Boolean = False

        Try

            'Create a Dictionary mapping Assemblies to version
            dict = New Dictionary(Of String, String)

            'Load the list from website
            Dim cWeb As WebClient = New WebClient
            Dim SR As StreamReader
            Dim ResponseStream As Stream

            Try
                'Trick to circumvent 404 error for bots
                cWeb.Headers.Add("User-Agent: Other")
                ' A failed download returns False without reporting an error, so CheckUpdate
                ' quietly returns an empty string.
                ResponseStream = cWeb.OpenRead(VersionFile)

            Catch ex As Exception
                Return False
            End Try

            SR = New StreamReader(ResponseStream)

            ' Closing the reader closes the response stream and with it the connection.
            Using SR
                Do While SR.Peek >= 0
                    ' Split with no arguments breaks on whitespace. Only lines with exactly two
                    ' tokens, name then version, are kept, so doubled spaces or extra fields cause
                    ' a line to be skipped.
                    Dim Lijn As String() = SR.ReadLine.Split()

                    If Lijn.Count = 2 Then
                        ' A repeated name throws here; the error is reported, and the result then
                        ' reflects only the lines stored before it.
                        dict.Add(Lijn(0), Lijn(1))
                        bCreated = True
                    End If
                Loop
            End Using
            cWeb.Dispose()

        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try

        ' True only if at least one valid line was stored; an empty file gives False.
        Return bCreated

    End Function

    Private Shared Function NewExists(ProgName As String, CurrentVersion As String) As Boolean

        Try

            Dim CurVer() As String = CurrentVersion.Split("."c)
            Dim NewVer() As String = dict.Item(ProgName).Split("."c)

            ' Parts are compared as integers, major first. A current 1.9.0 against a listed 1.10.0
            ' gives True at the minor step, while a listed version older than the current one
            ' gives False.
            If CInt(CurVer(0)) > CInt(NewVer(0)) Then Return False
            If CInt(CurVer(0)) < CInt(NewVer(0)) Then Return True
            If CInt(CurVer(1)) > CInt(NewVer(1)) Then Return False
            If CInt(CurVer(1)) < CInt(NewVer(1)) Then Return True
            If CInt(CurVer(2)) > CInt(NewVer(2)) Then Return False
            If CInt(CurVer(2)) < CInt(NewVer(2)) Then Return True

        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try

        ' Equal triples, non-numeric parts and versions with fewer than three parts all end here
        ' as False.
        Return False

    End Function

#End Region

End Class
