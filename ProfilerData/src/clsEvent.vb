Imports System.Xml

''' <summary>
''' One event of a profile, such as Watched, Borrowed or Returned, read from an Events/Event node.
''' </summary>
Public Class clsEvent
    Implements IDisposable

    Public Property EventType As String = String.Empty
    Public Property Timestamp As Date
    Public Property Note As String = String.Empty
    Public Property FirstName As String = String.Empty
    Public Property LastName As String = String.Empty

    Public Sub SetEvent(ByVal [Event] As XmlNode)
        Try
            If [Event] Is Nothing Then Return
            EventType = GetValue([Event], "EventType")
            Note = GetValue([Event], "Note")
            ' SelectSingleNode gives Nothing when there is no User child, and GetAttribute turns
            ' that into "".
            FirstName = GetAttribute([Event].SelectSingleNode("User"), "FirstName")
            LastName = GetAttribute([Event].SelectSingleNode("User"), "LastName")
            ' The timestamp is read last, so a text that Date.Parse rejects leaves the type, note
            ' and names filled in; a missing one gives the default Date.
            Timestamp = GetDate([Event], "Timestamp")
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The class holds nothing to release, so Dispose only suppresses finalization.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        GC.SuppressFinalize(Me)
    End Sub

End Class
