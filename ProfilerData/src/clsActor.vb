Imports System.Xml

''' <summary>
''' One cast member, read from the attributes of an Actors/Actor node.
''' </summary>
Public Class clsActor
    Implements IDisposable

    ''' <summary>
    ''' The strings start empty, so an attribute that is missing, or a node that is Nothing, gives
    ''' "" rather than Nothing.
    ''' </summary>
    Public Property FirstName As String = String.Empty
    Public Property MiddleName As String = String.Empty
    Public Property LastName As String = String.Empty
    Public Property BirthYear As Integer
    Public Property Role As String = String.Empty
    Public Property CreditedAs As String = String.Empty
    Public Property Voice As Boolean
    Public Property Uncredited As Boolean

    ''' <summary>
    ''' Values come from the node's attributes, not from child elements.
    ''' </summary>
    Public Sub SetActor(ByVal Actor As XmlNode)
        Try
            If Actor Is Nothing Then Return
            FirstName = GetAttribute(Actor, "FirstName")
            MiddleName = GetAttribute(Actor, "MiddleName")
            LastName = GetAttribute(Actor, "LastName")
            ' An empty or missing year gives 0.
            BirthYear = CInt(Val(GetAttribute(Actor, "BirthYear")))
            Role = GetAttribute(Actor, "Role")
            CreditedAs = GetAttribute(Actor, "CreditedAs")
            ' GetAttributeFlag gives False for a missing attribute; text that CBool cannot convert
            ' throws, and the handler leaves Uncredited at its default.
            Voice = GetAttributeFlag(Actor, "Voice")
            Uncredited = GetAttributeFlag(Actor, "Uncredited")
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The class holds no resources, so Dispose only suppresses finalization and the object stays
    ''' usable afterwards.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        GC.SuppressFinalize(Me)
    End Sub

End Class
