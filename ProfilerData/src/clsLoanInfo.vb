Imports System.Xml

''' <summary>
''' Whether a profile is on loan, to whom and until when, read from the LoanInfo node.
''' </summary>
Public Class clsLoanInfo
    Implements IDisposable

    Public Property Loaned As Boolean
    Public Property Due As Date
    Public Property FirstName As String = String.Empty
    Public Property LastName As String = String.Empty

    Public Sub SetLoanInfo(ByVal LoanInfo As XmlNode)
        Try
            If LoanInfo Is Nothing Then Return
            Loaned = GetFlag(LoanInfo, "Loaned")
            FirstName = GetAttribute(LoanInfo.SelectSingleNode("User"), "FirstName")
            LastName = GetAttribute(LoanInfo.SelectSingleNode("User"), "LastName")
            Due = GetDate(LoanInfo, "Due")
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        GC.SuppressFinalize(Me)
    End Sub

End Class
