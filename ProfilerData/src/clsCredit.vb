Imports System.Xml

''' <summary>
''' One crew member, read from the attributes of a Credits/Credit node.
''' </summary>
Public Class clsCredit
    Implements IDisposable

    ''' <summary>
    ''' The strings start empty, so a missing attribute gives "" and FullName never meets Nothing.
    ''' </summary>
    Public Property FirstName As String = String.Empty
    Public Property MiddleName As String = String.Empty
    Public Property LastName As String = String.Empty
    Public Property BirthYear As Integer
    Public Property CreditType As String = String.Empty
    Public Property CreditSubtype As String = String.Empty
    Public Property CreditedAs As String = String.Empty

    ''' <summary>
    ''' The name parts that are not empty, joined by one space.
    ''' </summary>
    Public ReadOnly Property FullName As String
        Get
            ' The empty parts are dropped before joining; First "John", Middle "" and Last "Smith"
            ' give "John Smith" with one space, not two.
            Return String.Join(" ", {FirstName, MiddleName, LastName}.Where(Function(s) s <> String.Empty))
        End Get
    End Property

    Public Sub SetCredit(ByVal Credit As XmlNode)
        Try
            If Credit Is Nothing Then Return
            FirstName = GetAttribute(Credit, "FirstName")
            MiddleName = GetAttribute(Credit, "MiddleName")
            LastName = GetAttribute(Credit, "LastName")
            ' Val takes the leading number, so an empty attribute gives 0 and "1950s" gives 1950.
            BirthYear = CInt(Val(GetAttribute(Credit, "BirthYear")))
            CreditType = GetAttribute(Credit, "CreditType")
            CreditSubtype = GetAttribute(Credit, "CreditSubtype")
            ' An exception stops the reading at the failing attribute; properties set before it
            ' keep their values and later ones keep their defaults.
            CreditedAs = GetAttribute(Credit, "CreditedAs")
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
