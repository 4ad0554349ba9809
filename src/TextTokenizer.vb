' Breaks search text into comparable words. RemoveDiacritics decomposes the text, drops combining
' marks and lower-cases it. SplitWords then cuts the result into runs of letters and digits, where
' a character of category OtherLetter, such as an ideograph, is appended and then closes the
' current word. GetDistinctWords and ContainsAllWords build on SplitWords, while HasIdeographs and
' ToTitleCase work on the text as given.
Imports System
Imports System.Globalization.CultureInfo
Imports System.Globalization.UnicodeCategory
Imports System.Text
Imports System.Globalization

Public Class TextTokenizer
    Private Shared dummyWordSeparators As String() = New String() {" "}

    Public Shared Function GetDistinctWords(ByVal query As String) As String()
        Return SplitWords(query).Distinct().ToArray()
    End Function

    Public Shared Function SplitWords(ByVal query As String) As String()
        ' Words are compared in folded form, so "Café" and "cafe" both give the word "cafe".
        query = RemoveDiacritics(query)

        Dim words As New List(Of String)()
        Dim currentWord As StringBuilder = Nothing
        Dim wordStarted = True

        For i = 0 To query.Length - 1
            Dim ch As Char = query(i)
            Dim endsWord As Boolean
            If Char.IsLetter(ch) OrElse Char.IsDigit(ch) Then
                If wordStarted Then
                    currentWord = New StringBuilder()
                    wordStarted = False
                End If
                currentWord.Append(ch)
                ' OtherLetter closes the word it joins, so "ab中文" gives "ab中" and "文", and each
                ' ideograph in a run becomes its own word.
                If Char.GetUnicodeCategory(ch) <> OtherLetter Then
                    endsWord = False
                Else
                    endsWord = True
                End If

            Else
                endsWord = True
            End If
            If endsWord Then
                If currentWord IsNot Nothing Then
                    words.Add(currentWord.ToString())
                    currentWord = Nothing
                End If

                wordStarted = True
            End If
        Next

        If currentWord IsNot Nothing Then
            words.Add(currentWord.ToString())
        End If

        Return words.ToArray()
    End Function

    Public Shared Function ContainsAllWords(ByVal query As String, ByVal words As String()) As Boolean
        Dim q_words = SplitWords(query)
        ' The given words are compared exactly as passed and are not folded, so they match only if
        ' already lower-cased and free of diacritics.
        Return Array.TrueForAll(words, Function(c) q_words.Contains(c))
    End Function

    Public Shared Function RemoveDiacritics(ByVal str As String) As String
        Dim normalized As String = str.Normalize(Text.NormalizationForm.FormD)
        Dim sb As StringBuilder = New StringBuilder()

        For Each c As Char In normalized

            If CharUnicodeInfo.GetUnicodeCategory(c) <> UnicodeCategory.NonSpacingMark Then sb.Append(c)

        Next

        ' ToLower uses the current culture, so the folded form can differ between cultures.
        Return sb.ToString().ToLower()
    End Function

    ''' <summary>
    ''' Any OtherLetter character counts, which takes in kana, Hangul, Arabic and Hebrew letters as
    ''' well as ideographs.
    ''' </summary>
    Public Shared Function HasIdeographs(ByVal query As String) As Boolean
        For Each c As Char In query
            Dim category As UnicodeCategory = Char.GetUnicodeCategory(c)

            If category = UnicodeCategory.OtherLetter Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Upper-cases the first character and each one after a space and lower-cases the rest, so
    ''' "hELLO wORLD" becomes "Hello World"; tabs and other separators do not start a new word.
    ''' </summary>
    Public Shared Function ToTitleCase(ByVal s As String) As String
        Dim lowerstr As String = s.ToLower()
        Dim upperstr As String = s.ToUpper()

        Dim sb As StringBuilder = New StringBuilder()

        Dim turnOn As Boolean = True

        For i As Integer = 0 To s.Length - 1
            If turnOn Then
                sb.Append(upperstr(i))
                turnOn = False
            Else
                sb.Append(lowerstr(i))
            End If

            If s(i) = " " Then
                turnOn = True

            End If
        Next
        Return sb.ToString()
    End Function
End Class
