Imports System.Net

''' <summary>
''' The client of DVD Profiler's HTTPJolie plugin, at the address and port of the HTTP settings.
''' </summary>
Public Class clsJolie

#Region "Public methods"

    ''' <summary>
    ''' Returns the plugin's version, or 0.0 when nothing answers or the answer is no version.
    ''' </summary>
    Public Shared Function Ping() As Version

        Try
            Dim cWeb As WebClient = New WebClient
            Dim PluginVersion As Version = Nothing
            If Version.TryParse(cWeb.DownloadString(BaseAddress() & "Version").Trim, PluginVersion) Then
                Return PluginVersion
            End If
        Catch ex As Exception
            ' No answer is the plugin not running, which the caller handles.
        End Try

        Return New Version(0, 0)

    End Function

    ''' <summary>
    ''' Has DVD Profiler select the profile, and open it for editing when "Edit on double click" is
    ''' set.
    ''' </summary>
    Public Shared Sub SelectProfile(ID As String)

        Try
            Dim cWeb As WebClient = New WebClient
            cWeb.DownloadString(String.Format("{0}SelectDVDByProfileID?ProfileID={1}&Edit={2}",
                                              BaseAddress(), Uri.EscapeDataString(ID), clsSettings.EditOnDoubleClick))
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try

    End Sub

#End Region

#Region "Private methods"

    Private Shared Function BaseAddress() As String
        Return String.Format("http://{0}:{1}/", clsSettings.IpAddress, clsSettings.PortNum)
    End Function

#End Region

End Class
