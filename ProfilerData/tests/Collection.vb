Imports System.Xml

''' <summary>
''' Builds collection XML for the tests: one DVD element with what every profile of an export
''' holds, plus the elements a test adds.
''' </summary>
Friend Module Collection

    Public Function Dvd(ID As String, Optional Extra As String = "", Optional Parent As String = "", Optional Contents As String() = Nothing,
                        Optional MediaTypes As String = "<DVD>True</DVD><HDDVD>False</HDDVD><BluRay>False</BluRay>",
                        Optional Review As String = "<Review Film=""0"" Video=""0"" Audio=""0"" Extras=""0""/>") As String
        Dim ContentXml As String = String.Concat(If(Contents, {}).Select(Function(c) "<Content>" & c & "</Content>"))
        Return "<DVD><ID>" & ID & "</ID>" &
            "<MediaTypes>" & MediaTypes & "</MediaTypes>" & Review &
            "<BoxSet><Parent>" & Parent & "</Parent><Contents>" & ContentXml & "</Contents></BoxSet>" &
            Extra & "</DVD>"
    End Function

    Public Function ReadProfile(DvdXml As String) As clsProfile
        Dim doc As New XmlDocument
        doc.LoadXml(DvdXml)
        Dim Profile As New clsProfile
        Profile.SetProfile(doc.DocumentElement)
        Return Profile
    End Function

End Module
