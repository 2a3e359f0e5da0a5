' Shows one item's notes in a list, and is hidden rather than closed so the same window can be
' reused by later ShowNotes calls. The Next button raises NextItem for whoever handles it. Ctrl+A
' and Ctrl+C put fixed XML for an empty cast or empty crew on the clipboard.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports System.ComponentModel

Partial Public Class winPopup

    Public Event NextItem()

    Private Sub btnNext_Click(sender As Object, e As RoutedEventArgs) Handles btnNext.Click
        RaiseEvent NextItem()
    End Sub

    Private Sub EmptyCast()
        Try
            Clipboard.SetDataObject("<?xml version=""1.0"" encoding=""ISO-8859-1""?><CastInformation><Title>(Empty Cast)</Title><Actors/></CastInformation>")

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub EmptyCrew()
        Try
            Clipboard.SetDataObject("<?xml version=""1.0"" encoding=""ISO-8859-1""?><CrewInformation><Title>(Empty Crew)</Title><Credits/></CrewInformation>")

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Public Sub ShowNotes(BoxErrors As clsBoxErrors)
        Try
            lstErrors.Items.Clear()

            ' Notes are split on commas and trimmed, so "Missing disc, No cover" becomes two
            ' entries.
            Dim Errors() As String = BoxErrors.Notes.Split(","c)

            For Each ErrorText As String In Errors
                lstErrors.Items.Add(ErrorText.Trim)
            Next

            Title = BoxErrors.Profile.Title

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub winPopup_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            ' Cancelling the close keeps the window alive, so it can be shown again with new
            ' notes.
            Hide()
            e.Cancel = True

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub winPopup_KeyUp(sender As Object, e As KeyEventArgs) Handles MyBase.KeyUp
        ' The Ctrl state is read from the keyboard when the key is released, so Ctrl must still be
        ' held as A or C comes up.
        If Keyboard.IsKeyDown(Key.LeftCtrl) Or Keyboard.IsKeyDown(Key.RightCtrl) Then
            Select Case e.Key
                Case Key.A
                    EmptyCast()

                Case Key.C
                    EmptyCrew()
            End Select
        End If
    End Sub
End Class
