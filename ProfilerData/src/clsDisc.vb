Imports System.Xml

''' <summary>
''' One disc of a profile, read from a Discs/Disc node.
''' </summary>
Public Class clsDisc
    Implements IDisposable

    ''' <summary>
    ''' The strings start empty, so a missing child element gives "".
    ''' </summary>
    Public Property DescriptionSideA As String = String.Empty
    Public Property DescriptionSideB As String = String.Empty
    Public Property DiscIdSideA As String = String.Empty
    Public Property DiscIdSideB As String = String.Empty
    Public Property LabelSideA As String = String.Empty
    Public Property LabelSideB As String = String.Empty
    Public Property DualLayeredSideA As Boolean
    Public Property DualLayeredSideB As Boolean
    Public Property DualSided As Boolean
    Public Property Location As String = String.Empty
    Public Property Slot As String = String.Empty

    Public Sub SetDisc(ByVal Disc As XmlNode)
        Try
            If Disc Is Nothing Then Return
            ' These are child elements read with GetValue; each XPath name must match the export's
            ' element exactly, including case.
            DescriptionSideA = GetValue(Disc, "DescriptionSideA")
            DescriptionSideB = GetValue(Disc, "DescriptionSideB")
            ' The element names are spelt DiscIDSideA and DiscIDSideB, which differ in case from
            ' the properties; XPath is case-sensitive, so they must stay as written.
            DiscIdSideA = GetValue(Disc, "DiscIDSideA")
            DiscIdSideB = GetValue(Disc, "DiscIDSideB")
            LabelSideA = GetValue(Disc, "LabelSideA")
            LabelSideB = GetValue(Disc, "LabelSideB")
            ' GetFlag gives False for a missing element; text that CBool cannot convert throws,
            ' and the handler leaves this flag and all later ones at their defaults.
            DualLayeredSideA = GetFlag(Disc, "DualLayeredSideA")
            DualLayeredSideB = GetFlag(Disc, "DualLayeredSideB")
            DualSided = GetFlag(Disc, "DualSided")
            Location = GetValue(Disc, "Location")
            Slot = GetValue(Disc, "Slot")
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
