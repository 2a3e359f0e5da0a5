''' <summary>
''' One row of the Unallowed, Watched and Unwatched tabs. The grids make a column of every public
''' property, so the profile is held in a field and shows no column.
''' </summary>
Public Class clsBoxErrors

    Public Property CollNr As Integer
    Public Property Name As String
    ''' <summary>
    ''' The reasons a box set is listed, separated by commas.
    ''' </summary>
    Public Property Notes As String

    Public Profile As ProfilerData.clsProfile

    Public Sub New(CollNr As Integer, Name As String, Errors As String, Profile As ProfilerData.clsProfile)
        Me.CollNr = CollNr
        Me.Name = Name
        Me.Notes = Errors
        Me.Profile = Profile
    End Sub

End Class
