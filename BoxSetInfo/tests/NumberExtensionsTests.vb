''' <summary>
''' Checks ToWords on integers: capitalised words, hyphenated tens and hundreds without "and".
''' </summary>
Public Class NumberExtensionsTests

    <Fact>
    Public Sub ToWordsWritesTheCountForTheInvalidChildIdsNote()
        Dim NumInvalid As Integer = 2

        Assert.Equal("Two", NumInvalid.ToWords)
        Assert.Equal("Twenty-one", 21.ToWords)
        Assert.Equal("One hundred fifteen", 115.ToWords)
    End Sub

End Class
