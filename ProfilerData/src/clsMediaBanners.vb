Imports System.Xml

''' <summary>
''' The media banners shown on the front and back cover, read from the MediaBanners node.
''' </summary>
Public Class clsMediaBanners
    Implements IDisposable

    Public Property Front As String = String.Empty
    Public Property Back As String = String.Empty

    Public Sub SetMediaBanners(ByVal MediaBanners As XmlNode)
        Try
            If MediaBanners Is Nothing Then Return
            Front = GetValue(MediaBanners, "Front")
            Back = GetValue(MediaBanners, "Back")
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        GC.SuppressFinalize(Me)
    End Sub

End Class
