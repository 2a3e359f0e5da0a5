Imports System.Xml

''' <summary>
''' One audio track of a profile, read from an Audio/AudioTrack node.
''' </summary>
Public Class clsAudioTrack
    Implements IDisposable

    ''' <summary>
    ''' The strings start empty, so a missing element or a node that is Nothing gives "".
    ''' </summary>
    Public Property AudioContent As String = String.Empty
    Public Property AudioFormat As String = String.Empty
    Public Property AudioChannels As String = String.Empty

    ''' <summary>
    ''' Unlike clsActor, the values come from the text of child elements, through GetValue, not from
    ''' attributes.
    ''' </summary>
    Public Sub SetAudioTrack(ByVal AudioTrack As XmlNode)
        Try
            If AudioTrack Is Nothing Then Return
            AudioContent = GetValue(AudioTrack, "AudioContent")
            AudioFormat = GetValue(AudioTrack, "AudioFormat")
            AudioChannels = GetValue(AudioTrack, "AudioChannels")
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
