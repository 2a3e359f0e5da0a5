''' <summary>
''' Shows rows for one check in a grid, without a popup. Rows are queued by Add and appear when Show
''' rebinds the grid. Double-clicking selects the row's profile, and the context menu writes all
''' rows to a flag list.
''' </summary>
Public Class ucUnwatched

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
            ' Rebinding through Nothing forces the grid to re-read the list, which raises no
            ' change notifications.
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
        ' Saved as BoxSetInfo_Unwatched.lst in the flag folder.
        Call SaveFlags(m_Errors, "BoxSetInfo_Unwatched")
    End Sub

    Private Sub dgData_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles dgData.MouseDoubleClick

        Try
            If dgData.SelectedIndex < 0 Then Exit Sub

            ' Profile is read late-bound at run time; any failure there is reported through
            ' clsError.
            Dim obj As Object = dgData.SelectedItem

            'Don't load a new profile if we're clicking on a currently open profile were trying to edit
            If clsEditWindow.IsOpen(clsProfiler.LastOpenedProfile) Then Exit Sub
            Call SelectProfile(obj.Profile)

        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' With the HTTP setting only the profile's ID is sent; otherwise the profile object itself is
    ''' passed.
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
