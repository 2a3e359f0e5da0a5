''' <summary>
''' Takes the place of BoxSetInfo's clsError, whose message box needs a window: the tests read the
''' errors that were shown.
''' </summary>
Module clsError

    Public ReadOnly Shown As New List(Of String)

    Public Sub ShowError(ex As Exception)
        Shown.Add(ex.Message)
    End Sub

End Module
