Imports System.Globalization
Imports System.Xml

''' <summary>
''' A price, such as SRP or PurchaseInfo/PurchasePrice: the element's text as a number and its
''' currency attributes.
''' </summary>
Public Class clsAmount
    Implements IDisposable

    Public Property Value As Double
    Public Property DenominationType As String = String.Empty
    Public Property DenominationDesc As String = String.Empty
    Public Property FormattedValue As String = String.Empty

    Public Sub SetAmount(ByVal Amount As XmlNode)
        Try
            If Amount Is Nothing Then Return
            DenominationType = GetAttribute(Amount, "DenominationType")
            DenominationDesc = GetAttribute(Amount, "DenominationDesc")
            FormattedValue = GetAttribute(Amount, "FormattedValue")
            ' The export writes the number with a dot, whatever the user's culture.
            If Amount.InnerText <> String.Empty Then
                Value = Double.Parse(Amount.InnerText, CultureInfo.InvariantCulture)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        GC.SuppressFinalize(Me)
    End Sub

End Class
