''' <summary>
''' The library's error reporter. It has no window, so the message goes to standard error and the
''' caller goes on.
''' </summary>
Friend Module clsError

    Public Sub ShowError(ex As Exception)
        Console.Error.WriteLine(ex.Message)
    End Sub

End Module
