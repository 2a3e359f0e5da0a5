Imports System.Xml

''' <summary>
''' Who watched a profile and when, read from an Events/Event node whose EventType is Watched.
''' </summary>
Public Class clsWatchedBy
    Implements IDisposable

    Public Property FirstName As String = String.Empty
    Public Property LastName As String = String.Empty
    Public Property Timestamp As Date

    Public Sub SetWatchedBy(ByVal [Event] As XmlNode)
        Try
            If [Event] Is Nothing Then Return
            FirstName = GetAttribute([Event].SelectSingleNode("User"), "FirstName")
            LastName = GetAttribute([Event].SelectSingleNode("User"), "LastName")
            Timestamp = GetDate([Event], "Timestamp")
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        GC.SuppressFinalize(Me)
    End Sub

End Class
