' Helpers for locating the flag-set folder through the registry, opening it, and writing a list
' file of profile IDs into it, plus a null-or-empty string test.
Imports System.IO
Imports System.Text
Imports System.Windows
Imports Microsoft.Win32
Imports ProfilerData

Module modCommon

#Region "Declarations"

    Public g_Dict As Dictionary(Of String, clsProfile)

#End Region

#Region "Public methods"

    Public Function GetFlagPath() As String

        Dim strpath As String = String.Empty

        Try
            ' Read from the current user's hive; a missing key or value leaves the path empty and
            ' triggers the message below.
            Dim profilerKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Invelos Software\DVD Profiler")

            If profilerKey IsNot Nothing Then
                strpath = CType(profilerKey.GetValue("PathFlagSets"), String)
                profilerKey.Close()
            End If

            If strpath = String.Empty Then
                MessageBox.Show("Could not find DVD Profiler's flag folder!")
            Else

                ' The trailing backslash lets callers append a file name directly, as SaveFlags
                ' does.
                If Not strpath.EndsWith("\") Then
                    strpath = strpath & "\"
                End If

            End If

        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try

        Return strpath

    End Function

    Public Sub OpenFlagFolder()

        Try
            ' An empty path makes Process.Start throw, and that error is reported after the
            ' message box from GetFlagPath.
            Process.Start(GetFlagPath())
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try

    End Sub

    Public Sub SaveFlags(ErrList As List(Of clsBoxErrors), FlagName As String)

        Try
            Dim Fileloc As String = GetFlagPath() & FlagName & ".lst"
            Dim sb As New StringBuilder

            For Each ErrItem As clsBoxErrors In ErrList
                sb.AppendLine(ErrItem.Profile.ID)
            Next

            ' Overwrites any existing list; each row's profile ID goes on its own line.
            Using sw As StreamWriter = New StreamWriter(Fileloc, False)
                sw.Write(sb.ToString)
            End Using

        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try

    End Sub

    Public Function HasData(Indata As String) As Boolean

        HasData = True

        ' Whitespace-only strings count as having data.
        If Indata Is Nothing Then
            Return False
        ElseIf Indata = String.Empty Then
            Return False
        End If

    End Function

#End Region


End Module
