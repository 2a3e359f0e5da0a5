''' <summary>
''' Spells out a 32-bit integer in English words with only the first letter capitalised. Billions,
''' millions, thousands and hundreds are peeled off in turn: each quotient is converted by a
''' recursive call and followed by its scale word. The last value under 100 comes from the two word
''' tables.
''' </summary>
Module NumberExtensions

    ''' <summary>
    ''' Converts a number to its English word equivalent.
    ''' </summary>
    ''' <param name="number">The number to convert.</param>
    ''' <returns>A <see cref="String"/> representing
    ''' the number in English words.</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ToWords(number As Int32) As String

        If number = 0 Then Return "zero"
        ' The "minus" prefix is returned without going through the capitalising step at the end,
        ' so negative results start in lowercase.
        If number < 0 Then Return "minus " & ToWords(Math.Abs(number)).ToLower
        Dim words As String = ""

        ' Only the outermost call starts with a capital, so the inner results are lowered.
        If (number \ 1000000000) > 0 Then
            words += ToWords(number \ 1000000000).ToLower & " billion "
            number = number Mod 1000000000
        End If

        If (number \ 1000000) > 0 Then
            words += ToWords(number \ 1000000).ToLower & " million "
            number = number Mod 1000000
        End If

        If (number \ 1000) > 0 Then
            words += ToWords(number \ 1000).ToLower & " thousand "
            number = number Mod 1000
        End If

        If (number \ 100) > 0 Then
            words += ToWords(number \ 100).ToLower & " hundred "
            number = number Mod 100
        End If

        If (number > 0) Then
            Dim one_to_nineteen() As String = {"zero", "one", "two", "three", "four", "five", "six", "seven", "eight", "nine", "ten", "eleven", "twelve", "thirteen", "fourteen", "fifteen", "sixteen", "seventeen", "eighteen", "nineteen"}
            Dim ten_to_ninety() As String = {"zero", "ten", "twenty", "thirty", "forty", "fifty", "sixty", "seventy", "eighty", "ninety"}

            If (number < 20) Then
                words += one_to_nineteen(number)
            Else
                ' For 1234: "one thousand " leaves 234, "two hundred " leaves 34, then "thirty"
                ' and "-four" are added; no "and" is inserted.
                words += ten_to_ninety(number \ 10)
                If (number Mod 10) > 0 Then
                    words += "-" & one_to_nineteen(number Mod 10)
                End If
            End If
        End If

        ' Trim drops the space left after the last scale word, e.g. 2000 gives "two thousand "
        ' before trimming.
        Dim s As String = words.Trim
        Return s.Substring(0, 1).ToUpper & s.Substring(1, s.Length - 1)

    End Function

End Module
