Imports System.Xml

''' <summary>
''' The video format of a profile, read from its Format node by SetFormat.
''' </summary>
Public Class clsFormat
    Implements IDisposable

    ''' <summary>
    ''' The aspect ratio is the only text value; all the other properties are flags that stay False
    ''' when their element is missing.
    ''' </summary>
    Public Property FormatAspectRatio As String = String.Empty
    Public Property FormatLetterBox As Boolean
    Public Property FormatPanAndScan As Boolean
    Public Property FormatFullFrame As Boolean
    Public Property Format16X9 As Boolean
    Public Property ClrColor As Boolean
    Public Property ClrBlackAndWhite As Boolean
    Public Property ClrColorized As Boolean
    Public Property ClrMixed As Boolean
    Public Property Dim2D As Boolean
    Public Property Dim3DAnaglyph As Boolean
    Public Property Dim3DBluRay As Boolean

    Public Sub SetFormat(ByVal Format As XmlNode)
        Try
            If Format Is Nothing Then Return
            ' These names are XPath paths relative to the Format node; the first five are direct
            ' children.
            FormatAspectRatio = GetValue(Format, "FormatAspectRatio")
            FormatLetterBox = GetFlag(Format, "FormatLetterBox")
            FormatPanAndScan = GetFlag(Format, "FormatPanAndScan")
            FormatFullFrame = GetFlag(Format, "FormatFullFrame")
            Format16X9 = GetFlag(Format, "Format16X9")
            ' The colour and dimension flags are one level deeper, under FormatColor and
            ' Dimensions; when the whole group is missing, all its flags are False.
            ClrColor = GetFlag(Format, "FormatColor/ClrColor")
            ClrBlackAndWhite = GetFlag(Format, "FormatColor/ClrBlackAndWhite")
            ClrColorized = GetFlag(Format, "FormatColor/ClrColorized")
            ClrMixed = GetFlag(Format, "FormatColor/ClrMixed")
            Dim2D = GetFlag(Format, "Dimensions/Dim2D")
            Dim3DAnaglyph = GetFlag(Format, "Dimensions/Dim3DAnaglyph")
            ' A CBool failure on any element stops the reading there, leaving that flag and the
            ' ones after it at their defaults.
            Dim3DBluRay = GetFlag(Format, "Dimensions/Dim3DBluRay")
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
