Imports System.Xml

''' <summary>
''' Where a profile is left out, read from the Exclusions node.
''' </summary>
Public Class clsExclusions
    Implements IDisposable

    ''' <summary>
    ''' Every flag is False unless its element holds text that CBool reads as True.
    ''' </summary>
    Public Property MoviePick As Boolean
    Public Property Mobile As Boolean
    Public Property WebCollection As Boolean

    Public Sub SetExclusions(ByVal Exclusions As XmlNode)
        Try
            ' When there is no Exclusions node, all three flags stay False.
            If Exclusions Is Nothing Then Return
            MoviePick = GetFlag(Exclusions, "MoviePick")
            Mobile = GetFlag(Exclusions, "Mobile")
            WebCollection = GetFlag(Exclusions, "WebCollection")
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
