Imports System.Reflection
Imports System.Xml

''' <summary>
''' The disc features of a profile. Every property is a Boolean read from the child of the
''' Features node with its name.
''' </summary>
Public Class clsFeatures
    Implements IDisposable

    ''' <summary>
    ''' SetFeatures finds these by reflection, so each public property must be a writable Boolean
    ''' named exactly like its child element.
    ''' </summary>
    Public Property SceneAccess As Boolean
    Public Property Commentary As Boolean
    Public Property Trailer As Boolean
    Public Property BonusTrailers As Boolean
    Public Property PhotoGallery As Boolean
    Public Property DeletedScenes As Boolean
    Public Property MakingOf As Boolean
    Public Property ProductionNotes As Boolean
    Public Property Game As Boolean
    Public Property DVDROMContent As Boolean
    Public Property MultiAngle As Boolean
    Public Property MusicVideos As Boolean
    Public Property Interviews As Boolean
    Public Property StoryboardComparisons As Boolean
    Public Property Outtakes As Boolean
    Public Property ClosedCaptioned As Boolean
    Public Property THXCertified As Boolean
    Public Property PIP As Boolean
    Public Property BDLive As Boolean
    Public Property DigitalCopy As Boolean

    Public Sub SetFeatures(ByVal Features As XmlNode)
        Try
            If Features Is Nothing Then Return
            ' GetProperties gives every public property; a String or read-only one would make
            ' SetValue throw, and the handler would end the loop.
            For Each prop As PropertyInfo In Me.GetType.GetProperties
                ' A missing child gives False; the order in which properties are returned isn't
                ' fixed, so after a failure which ones were set is undefined.
                prop.SetValue(Me, GetFlag(Features, prop.Name), Nothing)
            Next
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
