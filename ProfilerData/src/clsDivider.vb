Imports System.Xml

''' <summary>
''' A divider in the cast or crew list, such as an episode or group heading.
''' </summary>
Public Class clsDivider
    Implements IDisposable

    Public Property Caption As String = String.Empty
    ''' <summary>
    ''' Episode, Group or EndDiv.
    ''' </summary>
    Public Property [Type] As String = String.Empty
    ''' <summary>
    ''' The list the divider was read from: "Cast" or "Crew".
    ''' </summary>
    Public Property Group As String = String.Empty

    Public Sub SetDivider(ByVal Divider As XmlNode, ByVal Group As String)
        Try
            Me.Group = Group
            If Divider Is Nothing Then Return
            Caption = GetAttribute(Divider, "Caption")
            [Type] = GetAttribute(Divider, "Type")
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        GC.SuppressFinalize(Me)
    End Sub

End Class
