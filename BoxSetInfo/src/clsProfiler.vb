''' <summary>
''' Selects a profile in the running DVD Profiler directly, without the HTTPJolie plugin.
''' </summary>
Public Class clsProfiler

    Private Const cProcessName As String = "DVDPro"

    ''' <summary>
    ''' The profile last handed to SelectProfile.
    ''' </summary>
    Public Shared Property LastOpenedProfile As ProfilerData.clsProfile

    ''' <summary>
    ''' Starts DVD Profiler's program file again with the profile's ID, which the running instance
    ''' selects; " /edit" opens it for editing.
    ''' </summary>
    Public Shared Sub SelectProfile(Profile As ProfilerData.clsProfile)

        Try
            LastOpenedProfile = Profile
            Dim Running() As Process = Process.GetProcessesByName(cProcessName)
            If Running.Length = 0 Then
                MessageBox.Show("DVD Profiler is not running!", "BoxSetInfo", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            Dim Arguments As String = Profile.ID
            If clsSettings.EditOnDoubleClick Then Arguments &= " /edit"
            Process.Start(Running(0).MainModule.FileName, Arguments)

        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try

    End Sub

End Class
