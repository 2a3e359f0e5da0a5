Partial Public Class winAbout

    ''' <summary>
    ''' Setting DialogResult closes the window only when it was opened with ShowDialog; on a window
    ''' opened with Show, WPF throws instead.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        DialogResult = True
    End Sub

    Private Sub winAbout_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' The name and version are filled in before the update check, so they still show when
            ' CheckUpdate throws and the handler reports it.
            txbName.Text = My.Application.Info.ProductName
            txbVersion.Text = String.Format("Version {0}", My.Application.Info.Version)
            ' CheckUpdate gives empty when no newer version is listed.
            Dim NewVersion As String = clsUpdate.CheckUpdate()
            If NewVersion = String.Empty Then
                txbUpdate.Text = "This version is current."
            Else
                txbUpdate.Text = String.Format("Version {0} is available.", NewVersion)
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
