''' <summary>
''' Shows an error that a handler caught in a message box; the program goes on.
''' </summary>
Module clsError

    Public Sub ShowError(ex As Exception)
        MessageBox.Show(ex.Message, "BoxSetInfo", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub

End Module
