Imports System.Globalization
Imports System.Xml

''' <summary>
''' Reads child elements and attributes for the classes that fill themselves from one node. A
''' missing child or attribute gives the type's default.
''' </summary>
Friend Module modXml

    Public Function GetValue(Node As XmlNode, NodeName As String) As String
        Dim child As XmlNode = Node.SelectSingleNode(NodeName)
        If child Is Nothing Then Return String.Empty
        Return child.InnerText
    End Function

    Public Function GetFlag(Node As XmlNode, NodeName As String) As Boolean
        Dim s As String = GetValue(Node, NodeName)
        Return s <> String.Empty AndAlso CBool(s)
    End Function

    Public Function GetDate(Node As XmlNode, NodeName As String) As Date
        Dim s As String = GetValue(Node, NodeName)
        If s = String.Empty Then Return Nothing
        Return Date.Parse(s, CultureInfo.InvariantCulture)
    End Function

    Public Function GetAttribute(Node As XmlNode, Name As String) As String
        If Node Is Nothing OrElse Node.Attributes(Name) Is Nothing Then Return String.Empty
        Return Node.Attributes(Name).Value
    End Function

    Public Function GetAttributeFlag(Node As XmlNode, Name As String) As Boolean
        Dim s As String = GetAttribute(Node, Name)
        Return s <> String.Empty AndAlso CBool(s)
    End Function

End Module
