''' <summary>
''' Holds the watched list in a grid. Add queues rows, and Show rebinds dgData and enables the flag
''' menu only when rows exist. A double-click passes the selected row's profile to SelectProfile,
''' unless an edit window for the last opened profile is open.
''' </summary>
Public Class ucWatched

    Private m_Errors As New List(Of clsBoxErrors)

#Region "Public Methods"

    Public Sub Add(CollNr As Int32, Name As String, Errors As String, Profile As ProfilerData.clsProfile)

        Try
            m_Errors.Add(New clsBoxErrors(CollNr, Name, Errors, Profile))

        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try

    End Sub

    Public Sub Clear()
        m_Errors.Clear()
        Call Show()
    End Sub

    Public Sub Show()

        Try
            dgData.ItemsSource = Nothing
            dgData.ItemsSource = m_Errors
            cmnuFlag.IsEnabled = (dgData.Items.Count > 0)

        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try

    End Sub

#End Region

#Region "Private Methods"

    Private Sub cmnuFlag_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmnuFlag.Click
        ' Overwrites BoxSetInfo_Watched.lst in the flag folder with one profile ID per line.
        Call SaveFlags(m_Errors, "BoxSetInfo_Watched")
    End Sub

    Private Sub dgData_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles dgData.MouseDoubleClick

        Try
            If dgData.SelectedIndex < 0 Then Exit Sub
            ' Late-bound; Profile is resolved only when the call below runs.
            Dim obj As Object = dgData.SelectedItem
            'Don't load a new profile if we're clicking on a currently open profile were trying to edit
            If clsEditWindow.IsOpen(clsProfiler.LastOpenedProfile) Then Exit Sub
            Call SelectProfile(obj.Profile)

        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Chooses between selecting by ID through clsJolie and passing the whole profile to
    ''' clsProfiler, according to clsSettings.UseHTTPJolie.
    ''' </summary>
    Private Sub SelectProfile(Profile As ProfilerData.clsProfile)

        If clsSettings.UseHTTPJolie Then
            clsJolie.SelectProfile(Profile.ID)
        Else
            clsProfiler.SelectProfile(Profile)
        End If

    End Sub

#End Region

End Class
