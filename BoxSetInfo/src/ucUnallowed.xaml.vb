''' <summary>
''' Lists profiles that fail a check in a grid and lets the user jump to them. Callers Add rows and
''' then call Show, since Add alone does not refresh the grid. Double-clicking a row, or the popup's
''' NextItem event, runs SelectItem, which selects the profile either by ID over HTTP or directly.
''' It can also show the row's notes in a reused popup.
''' </summary>
Public Class ucUnallowed

    ''' <summary>
    ''' A single popup exists for the control's lifetime; HidePopup only hides it, so the same
    ''' window can be shown again.
    ''' </summary>
    WithEvents m_Popup As New winPopup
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

    Public Sub HidePopup()

        Try
            m_Popup.Hide()

        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try

    End Sub

    Public Sub SelectItem()

        Try

            If dgData.SelectedIndex < 0 Then Exit Sub
            Dim obj As clsBoxErrors = DirectCast(dgData.SelectedItem, clsBoxErrors)

            'Don't load a new profile if we're clicking on a currently open profile were trying to edit
            If clsEditWindow.IsOpen(clsProfiler.LastOpenedProfile) Then Exit Sub

            If clsSettings.UseHTTPJolie Then
                clsJolie.SelectProfile(obj.Profile.ID)
            Else
                clsProfiler.SelectProfile(obj.Profile)
            End If

            If clsSettings.ShowPopup Then
                'Show the Popup form
                m_Popup.ShowNotes(obj)
                m_Popup.Show()
            End If

        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try

    End Sub

    Public Sub Show()

        Try
            ' Clearing ItemsSource first makes the grid re-read the list. A List raises no change
            ' notifications, so reassigning the same reference would not refresh the grid.
            dgData.ItemsSource = Nothing
            dgData.ItemsSource = m_Errors
            ' Flag export is offered only when there are rows.
            cmnuFlag.IsEnabled = (dgData.Items.Count > 0)

        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try

    End Sub

#End Region

#Region "Private Methods"

    Private Sub cmnuFlag_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmnuFlag.Click
        Call SaveFlags(m_Errors, "BoxSetInfo_Non-compliant")
    End Sub

    Private Sub dgData_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles dgData.MouseDoubleClick
        Call SelectItem()
    End Sub

    Private Sub m_Popup_NextItem() Handles m_Popup.NextItem

        Try

            ' At the last row the request is ignored, so the popup stays on the current item.
            If dgData.SelectedIndex < dgData.Items.Count - 1 Then
                'Select the next item
                dgData.SelectedIndex += 1
                Call SelectItem()
            End If

        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try

    End Sub

#End Region

End Class
