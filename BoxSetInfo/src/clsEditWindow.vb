''' <summary>
''' Tells whether DVD Profiler shows a profile, by the title of its main window.
''' </summary>
Public Class clsEditWindow

    ''' <summary>
    ''' False for Nothing and when DVD Profiler isn't running.
    ''' </summary>
    Public Shared Function IsOpen(Profile As ProfilerData.clsProfile) As Boolean

        Try
            If Profile Is Nothing Then Return False
            For Each Running As Process In Process.GetProcessesByName("DVDPro")
                If Running.MainWindowTitle.Contains(Profile.Title) Then Return True
            Next

        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try

        Return False

    End Function

End Class
