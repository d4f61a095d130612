' Normalizes free text, mainly company names and addresses, and scores how similar two strings
' are. The cleaning functions scan a string one character at a time and map each character to
' itself, a plain ASCII letter or a space. RemoveDuplicateSpaces then collapses and trims the
' spaces this leaves behind. CleanCompanyNames chains RemoveSpecialCharacters, RemoveFillerWords,
' RemoveDuplicateSpaces and upper-casing in that order, and CleanAndRemoveSpaces builds on it. The
' similarity functions are a capped, memoised Damerau-Levenshtein distance, a Ratcliff/Obershelp
' score built from recursive longest common substrings, and a Soundex code. No state is shared
' between calls; FixEuropeanCharacters rewrites its byte array in place, and every other function
' returns a new string.
Imports System.Text

Public Module StringUtilities

    ''' <summary>
    ''' Builds a new string one output piece per input character, so the result is never shorter
    ''' than the input; for example "Café" followed by a tab and "!" becomes "Cafe !".
    ''' </summary>
    Public Function RemoveUnprintableCharacters(ByVal InputString As String) As String

        'Designed to remove control characters and non-US characters
        Dim Utf8 As New UTF8Encoding
        Dim i As Integer
        Dim CurrentChar As Char
        Dim CharCode As Integer
        Dim ReturnString As String = ""
        Dim ByteArray() As Byte
        Dim ByteCount As Integer
        ByteArray = Encoding.Unicode.GetBytes(InputString) 'This is the right way (Unicode) to get the bytes of a string.  Don't use the Ascii class.
        Dim NewByteArray() As Byte
        Dim ReturnChar As String

        For i = 1 To Len(InputString)
            ' Any character not picked up by a rule below stays a single space, for example "~"
            ' (126) or "{" (123).
            ReturnChar = " "
            CurrentChar = Mid$(InputString, i, 1)
            CharCode = AscW(CurrentChar)
            If CharCode > 127 Then
                'Handle non-US Characters
                ByteCount = Utf8.GetByteCount(CurrentChar)
                ReDim NewByteArray(0 To ByteCount - 1)
                NewByteArray = Utf8.GetBytes(CurrentChar)
            End If

            ' A carriage return comes out as a space plus the CR, so the result gains one
            ' character for every CR.
            If CharCode = 13 Then ReturnChar = " " & Convert.ToChar(CharCode) 'CR. Add space after CR to maintain word separation.
            If CharCode = 10 Then ReturnChar = Convert.ToChar(CharCode) 'Line Feed
            If CharCode = 95 Then ReturnChar = Convert.ToChar(CharCode) 'Underscore (included for convenience).
            If CharCode = 9 Then ReturnChar = " " 'Tab
            ' Codes 33 through 93 and 97 through 122 pass through unchanged; the overlap at 65 is
            ' harmless because both tests give the same character.
            If (CharCode >= 33 AndAlso CharCode <= 65) Then ReturnChar = Convert.ToChar(CharCode) 'Normal readable characters
            If (CharCode >= 65 AndAlso CharCode <= 93) Then ReturnChar = Convert.ToChar(CharCode)
            If (CharCode >= 97 AndAlso CharCode <= 122) Then ReturnChar = Convert.ToChar(CharCode)

            ' Accented vowels in 192 through 252 become the unaccented ASCII vowel with the same
            ' case, e.g. 233 becomes "e"; unlisted codes such as 199 or 209 stay a space.
            If CharCode >= 192 Then
                Select Case CharCode
                    Case 192, 193, 194, 195, 196, 197
                        ReturnChar = "A"
                    Case 200, 201, 202, 203
                        ReturnChar = "E"
                    Case 204, 205, 206, 207
                        ReturnChar = "I"
                    Case 210, 211, 212, 213, 214
                        ReturnChar = "O"
                    Case 217, 218, 219, 220
                        ReturnChar = "U"
                    Case 224, 225, 226, 227, 228, 229
                        ReturnChar = "a"
                    Case 232, 233, 234, 235
                        ReturnChar = "e"
                    Case 236, 237, 238, 239
                        ReturnChar = "i"
                    Case 242, 243, 244, 245, 246
                        ReturnChar = "o"
                    Case 249, 250, 251, 252
                        ReturnChar = "u"
                    Case Else
                        'Do nothing
                End Select
            End If

            ReturnString = ReturnString + ReturnChar
        Next

        RemoveUnprintableCharacters = ReturnString

    End Function 'RemoveUnprintableCharacters

    ''' <summary>
    ''' LF is removed before CR, but because both are deleted outright the order does not change the
    ''' result. No space is put in, so "end\r\nstart" becomes "endstart".
    ''' </summary>
    Public Function RemoveCarriageReturnsAndLineFeeds(ByVal InputString As String) As String
        'Remove only Carriage Return and Line feed
        Dim Temp As String
        'First replace any vbLf charater
        Temp = InputString.Replace(vbLf, "")
        'Second replace any vbCr charater
        Temp = Temp.Replace(vbCr, "")
        RemoveCarriageReturnsAndLineFeeds = Temp
    End Function

    ''' <summary>
    ''' Keeps only digits, ASCII letters and the mapped accented vowels; everything else, including
    ''' space, CR and LF, becomes one space. For example "O'Brien &amp; Co." becomes "O Brien   Co
    ''' ", and RemoveDuplicateSpaces collapses those runs later.
    ''' </summary>
    Public Function RemoveSpecialCharacters(ByVal InputString As String) As String
        'Designed to remove special characters
        'Do not remove Space.  Leave it to RmoveDuplicateSpaces
        'Is also used for removing fields from csv file.
        Dim i As Integer
        Dim CurrentChar As Char
        Dim CharCode As Integer
        Dim ReturnString As String = ""
        Dim ReturnChar As String
        Dim Length As Integer

        Length = Len(InputString)
        For i = 1 To Length
            ' Defaulting to a space keeps word boundaries where punctuation was, which the
            ' space-delimited patterns in RemoveFillerWords depend on.
            ReturnChar = " "
            CurrentChar = Mid$(InputString, i, 1)
            CharCode = AscW(CurrentChar)
            If (CharCode >= 48 AndAlso CharCode <= 57) Then ReturnChar = Convert.ToChar(CharCode) 'Numerals
            If (CharCode >= 65 AndAlso CharCode <= 90) Then ReturnChar = Convert.ToChar(CharCode) 'Capitals
            If (CharCode >= 97 AndAlso CharCode <= 122) Then ReturnChar = Convert.ToChar(CharCode) 'Lowercase
            If CharCode >= 192 Then ' Non-English character
                Select Case CharCode
                    Case 192, 193, 194, 195, 196, 197
                        ReturnChar = "A"
                    Case 200, 201, 202, 203
                        ReturnChar = "E"
                    Case 204, 205, 206, 207
                        ReturnChar = "I"
                    Case 210, 211, 212, 213, 214
                        ReturnChar = "O"
                    Case 217, 218, 219, 220
                        ReturnChar = "U"
                    Case 224, 225, 226, 227, 228, 229
                        ReturnChar = "a"
                    Case 232, 233, 234, 235
                        ReturnChar = "e"
                    Case 236, 237, 238, 239
                        ReturnChar = "i"
                    Case 242, 243, 244, 245, 246
                        ReturnChar = "o"
                    Case 249, 250, 251, 252
                        ReturnChar = "u"
                    Case Else
                        'Do nothing
                End Select
            End If

            ReturnString = ReturnString + ReturnChar
        Next

        RemoveSpecialCharacters = ReturnString

    End Function 'RemoveSpecialCharacters


    ''' <summary>
    ''' Works on word tokens delimited by spaces, so it expects punctuation to have become spaces
    ''' already. The padding spaces it adds stay in the result for the caller to trim.
    ''' </summary>
    Public Function RemoveFillerWords(ByVal InputString As String) As String
        Dim i As Integer
        Dim RemovalList() As String = {" And ", " Authority ", " De ", " For ", " Of ", " Pcl ", " Services ", " USA ", " The "}
        'NOTE: DO NOT REMOVE " A ".  IT'S NEDED FOR "A B Smith Company"
        Dim RemovalItem As String
        'Allow for extra spaces
        InputString = " " + InputString + " "
        'Create standard abbreviations
        InputString = Replace(InputString, "Corporation", "Corp")
        ' These abbreviation replacements use the default binary compare, so they are
        ' case-sensitive and also match inside longer words; they run before CleanCompanyNames
        ' upper-cases the text.
        InputString = Replace(InputString, "Limited", "Ltd")
        InputString = Replace(InputString, "Incorporated", "Inc")
        'Handle variations in output from CleanCompanyNames
        InputString = Replace(InputString, " L P ", " LP ")
        ' Merges the split forms produced when RemoveSpecialCharacters turns "L.P." into "L P ";
        ' for example "Smith L P " is padded to " Smith L P  " and becomes " Smith LP  ".
        InputString = Replace(InputString, " Company ", " Co ")
        InputString = Replace(InputString, " Company ", " Co ")
        InputString = Replace(InputString, " A G ", " AG ")

        ' Each filler pattern carries its own spaces, so only whole words are removed, and each
        ' one is replaced by a single space so the words around it stay separated.
        For i = 0 To UBound(RemovalList)
            RemovalItem = RemovalList(i)
            ' vbTextCompare makes the removal case-insensitive, so " THE " and " the " are removed
            ' as well as " The ".
            InputString = Replace(InputString, RemovalItem, " ", , , vbTextCompare)
        Next

        RemoveFillerWords = InputString

    End Function 'RemoveFillerWords

    Public Function RemoveAddressTypeWords(ByVal InputString As String) As String
        Dim i As Integer
        ' Same pattern as RemoveFillerWords: whole space-delimited words, case-insensitive, each
        ' replaced by one space.
        Dim RemovalList() As String = {" Trail ", " Tr ", " Road ", " Rd ", " Street ", " St ", " Court ", " Ct ", " Drive ", " Dr ", " Place ", _
            " Pl ", " Circle ", " Cir ", " Cr ", " Boulevard ", " Blvd "}
        'NOTE: DO NOT REMOVE " A ".  IT'S NEDED FOR "A B Smith Company"
        Dim RemovalItem As String
        'Allow for extra spaces
        InputString = " " + InputString + " "
        For i = 0 To UBound(RemovalList)
            RemovalItem = RemovalList(i)
            InputString = Replace(InputString, RemovalItem, " ", , , vbTextCompare)
        Next

        ' The result keeps the added leading and trailing spaces; RemoveDuplicateSpaces can strip
        ' them.
        RemoveAddressTypeWords = InputString

    End Function 'RemoveAddressTypeWords

    ''' <summary>
    ''' Only the space character counts; tabs and line breaks are copied as they are. For example "
    ''' a   b " gives " a b " in the loop and "a b" after trimming.
    ''' </summary>
    Public Function RemoveDuplicateSpaces(ByVal InputString As String) As String

        Dim i As Integer
        Dim CurrentChar As String
        Dim Temp As String = ""
        Dim PreviousCharSpace As Boolean

        For i = 1 To Len(InputString)
            CurrentChar = Mid$(InputString, i, 1)
            ' PreviousCharSpace starts False, so the first space of each run is kept and every
            ' later space in the same run is dropped.
            If CurrentChar = " " Then
                If PreviousCharSpace = False Then
                    PreviousCharSpace = True
                    Temp = Temp + CurrentChar
                End If
            Else
                PreviousCharSpace = False
                Temp = Temp + CurrentChar
            End If

        Next

        ' The loop leaves at most one space at each end, and Trim removes it.
        Temp = Trim(Temp)


        RemoveDuplicateSpaces = Temp

    End Function 'RemoveDuplicateSpaces

    ''' <summary>
    ''' Removes only the space character; tabs, CR and LF remain.
    ''' </summary>
    Public Function RemoveAllSpaces(ByVal InputString As String) As String
        'Remove all spaces from the input string
        Dim i As Integer
        Dim CurrentChar As String
        Dim Temp As String = ""

        For i = 1 To Len(InputString)
            CurrentChar = Mid$(InputString, i, 1)
            If CurrentChar <> " " Then Temp = Temp + CurrentChar
        Next

        RemoveAllSpaces = Temp

    End Function

    ''' <summary>
    ''' Unprintable characters become spaces first, so the space collapsing that follows also
    ''' absorbs them.
    ''' </summary>
    Public Function CleanAndTrim(ByVal InputString As String) As String
        'Remove special characters, trim, and remove duplicate spaces

        InputString = RemoveUnprintableCharacters(InputString)
        InputString = RemoveDuplicateSpaces(InputString)
        CleanAndTrim = Trim(InputString)

    End Function 'CleanAndTrim

    ''' <summary>
    ''' Order matters: punctuation must become spaces before the space-delimited filler patterns can
    ''' match, and upper-casing comes last because the abbreviation replacements are case-sensitive.
    ''' For example "The Acme Corporation, Inc." becomes "ACME CORP INC".
    ''' </summary>
    Public Function CleanCompanyNames(ByVal InputString As String) As String
        'Remove all cruft associated with company names
        Dim Temp As String
        Temp = RemoveSpecialCharacters(InputString)
        Temp = RemoveFillerWords(Temp)
        Temp = RemoveDuplicateSpaces(Temp)
        Temp = UCase(Temp)
        CleanCompanyNames = Temp
    End Function


    ''' <summary>
    ''' Gives a space-free key for comparing names, for example "ACMECORPINC" from the example
    ''' above.
    ''' </summary>
    Public Function CleanAndRemoveSpaces(ByVal InputString As String) As String
        'Remove all cruft associated with company names including spaces
        Dim Temp As String
        Temp = CleanCompanyNames(InputString)
        Temp = RemoveAllSpaces(Temp)
        CleanAndRemoveSpaces = Temp

    End Function


    ''' <summary>
    ''' Keeps only the numeric characters or only the rest, with each dropped character replaced by
    ''' a space before collapsing. For example "Suite 12B" gives "12" when IncludeNumerics is True
    ''' and "Suite B" when it is False.
    ''' </summary>
    Public Function IncludeExcludeNumerics(ByVal InputString As String, ByVal IncludeNumerics As Boolean) As String
        'Include or exclude numuerals
        Dim TempString As String
        Dim CharArray() As Char = InputString.ToCharArray
        Dim CharValue As String
        Dim I As Integer

        TempString = ""

        ' An empty input has an upper bound of -1, so the loop does not run and the result is an
        ' empty string.
        For I = 0 To CharArray.GetUpperBound(0)
            CharValue = CharArray(I)
            ' Each character is tested on its own as a one-character string.
            If IsNumeric(CharValue) Then
                If IncludeNumerics = True Then
                    TempString = TempString & CharValue
                Else
                    TempString = TempString & " "
                End If
            Else
                If IncludeNumerics = True Then
                    TempString = TempString & " "
                Else
                    TempString = TempString & CharValue
                End If
            End If
        Next
        IncludeExcludeNumerics = RemoveDuplicateSpaces(TempString)

    End Function

    ''' <summary>
    ''' Returns the edit distance counting insertions, deletions, substitutions and adjacent swaps,
    ''' but any distance at or above the limit is returned as the limit itself.
    ''' </summary>
    Public Function GetDamerauLevenshtein(ByVal s1 As String, ByVal s2 As String) As Integer
        ' The memo table is indexed by the remaining lengths of s1 and s2, which identify each
        ' subproblem because recursion only ever drops leading characters.
        Dim matrix(,) As Integer = New Integer(Len(s1), Len(s2)) {}
        Dim Limit As Integer
        Dim LimitPercent As Integer = 50

        Limit = Len(s1) + Len(s2)
        ' The "/" operator gives a Double and the assignment rounds half to even: a 6-character s2
        ' gives 3+1=4, a 5-character one gives 3.5, which rounds to 4, and a 3-character one gives
        ' 2.5, which rounds to 2.
        Limit = LimitPercent * Len(s2) / 100 + 1
        GetDamerauLevenshtein = damerau_levenshtein(s1, s2, Limit, matrix)

    End Function 'GetDamerauLevenshtein

    ''' <summary>
    ''' The matrix is passed As Object, so indexing it is late-bound. A stored value is the answer
    ''' plus 1, which leaves 0 to mean "not computed yet".
    ''' </summary>
    Private Function damerau_levenshtein(ByVal s1 As String, ByVal s2 As String, ByVal limit As Integer, ByVal matrix As Object) As Integer
        Dim Answer As Integer
        Dim X, Y As Integer

        If matrix(Len(s1), Len(s2)) < 1 Then
            ' If the lengths differ by at least the limit, the distance cannot be below the limit,
            ' so the search stops here.
            If Math.Abs(Len(s1) - Len(s2)) >= limit Then
                Answer = limit
            ElseIf Len(s1) = 0 Or Len(s2) = 0 Then
                ' With one side empty, the distance is the length of the other.
                Answer = Len(s1) + Len(s2)
            ElseIf Mid(s1, 1, 1) = Mid(s2, 1, 1) Then
                ' Matching first characters cost nothing, so the answer is the distance of the two
                ' tails.
                Answer = damerau_levenshtein(Mid(s1, 2), Mid(s2, 2), limit, matrix)
            ElseIf Mid(s1, 1, 1) = Mid(s2, 2, 1) And Mid(s1, 2, 1) = Mid(s2, 1, 1) Then
                X = damerau_levenshtein(Mid(s1, 3), Mid(s2, 3), (limit - 1), matrix)
                ' The transposition result is the limit for the other three branches, as below.
                Y = damerau_levenshtein(Mid(s1, 2), Mid(s2, 2), X, matrix)
                ' Each branch is given the best result found so far as its limit, so it returns
                ' the smaller of that value and its own distance; this chain computes the minimum
                ' without comparisons.
                X = damerau_levenshtein(Mid(s1, 2), s2, Y, matrix)
                X = damerau_levenshtein(s1, Mid(s2, 2), X, matrix)
                ' Tracing "AB" against "BA" with limit 2: the swap branch gives 0, the other
                ' branches are capped at 0, so the answer is 1 and matrix(2,2) is set to 2.
                Answer = 1 + X
            Else
                ' Substitution runs first with limit-1, and its result then limits deletion and
                ' insertion; the extra 1 is added afterwards.
                Y = damerau_levenshtein(Mid(s1, 2), Mid(s2, 2), limit - 1, matrix)
                X = damerau_levenshtein(Mid(s1, 2), s2, Y, matrix)
                X = damerau_levenshtein(s1, Mid(s2, 2), X, matrix)
                Answer = 1 + X
            End If
        Else
            ' A cached value is used even if it was stored under a different limit; the check
            ' below still caps it at the current limit.
            Answer = matrix(Len(s1), Len(s2)) - 1
        End If

        If Answer < limit Then
            damerau_levenshtein = Answer
            ' Only results below the limit are stored, because a capped result is not an exact
            ' distance.
            matrix(Len(s1), Len(s2)) = Answer + 1
        Else
            damerau_levenshtein = limit
        End If

    End Function 'damerau_levenshtein


    ''' <summary>
    ''' Rewrites the bytes in place and leaves values up to 127 untouched. Values from 192 to 255
    ''' map to a similar ASCII letter, for example 199 to "C" and 241 to "n".
    ''' </summary>
    Public Sub FixEuropeanCharacters(ByRef InputArray As Byte())
        Dim i As Integer

        For i = 0 To UBound(InputArray)
            If InputArray(i) > 127 Then
                Select Case InputArray(i)
                    Case 192, 193, 194, 195, 196, 197, 198
                        InputArray(i) = Convert.ToByte("A"c)
                    Case 199
                        InputArray(i) = Convert.ToByte("C"c)
                    Case 200, 201, 202, 203
                        InputArray(i) = Convert.ToByte("E"c)
                    Case 204, 205, 206, 207
                        InputArray(i) = Convert.ToByte("I"c)
                    Case 208
                        InputArray(i) = Convert.ToByte("D"c)
                    Case 209
                        InputArray(i) = Convert.ToByte("N"c)
                    Case 210, 211, 212, 213, 214, 216
                        InputArray(i) = Convert.ToByte("O"c)
                    Case 217, 218, 219, 220
                        InputArray(i) = Convert.ToByte("U"c)
                    Case 221
                        InputArray(i) = Convert.ToByte("Y"c)
                    Case 224, 225, 226, 227, 228, 229, 230
                        InputArray(i) = Convert.ToByte("a"c)
                    Case 231
                        InputArray(i) = Convert.ToByte("c"c)
                    Case 232, 233, 234, 235
                        InputArray(i) = Convert.ToByte("e"c)
                    Case 236, 237, 238, 239
                        InputArray(i) = Convert.ToByte("i"c)
                    Case 240, 242, 243, 244, 245, 246, 248
                        InputArray(i) = Convert.ToByte("o"c)
                    Case 241
                        InputArray(i) = Convert.ToByte("n"c)
                    Case 249, 250, 251, 252
                        InputArray(i) = Convert.ToByte("u"c)
                    Case 253, 255
                        InputArray(i) = Convert.ToByte("y"c)
                    Case 254
                        InputArray(i) = Convert.ToByte("p"c)
                    Case Else
                        ' Any other high byte, such as 128 through 191 or 215, becomes "?", so
                        ' after the call every byte is 127 or below.
                        InputArray(i) = Convert.ToByte("?"c)
                End Select
            End If
        Next
    End Sub 'FixEuropeanCharacters


    ''' <summary>
    ''' Uses 1 percent as the minimum substring size, which GetMaxStringFound raises to its floor of
    ''' 2 characters for any test string of 200 characters or fewer.
    ''' </summary>
    Public Function GetRatcliffObershelpScore(ByVal String1 As String, ByVal String2 As String) As Double
        'Pattern recognition algorithm designed by Ratcliff and Obershelp
        GetRatcliffObershelpScore = GetRatcliffObershelpScore(String1, String2, 1)


    End Function

    Public Function GetRatcliffObershelpScore(ByVal String1 As String, ByVal String2 As String, ByVal MinimumStringPercent As Integer) As Double
        'Incorporate MinimumSubstringPercent for speed and accuracy.
        'Pattern recognition algorithm designed by Ratcliff and Obershelp
        Dim Score As Integer
        Dim SearchString As String
        Dim TestString As String

        ' The longer string becomes the one whose substrings are searched for and whose length is
        ' the denominator; with equal lengths, String1 is used.
        If Len(String2) > Len(String1) Then
            TestString = String2
            SearchString = String1
        Else
            TestString = String1
            SearchString = String2
        End If

        Score = GetMatchScoreCount(TestString, SearchString, MinimumStringPercent)
        ' The count holds two points per matched character, so dividing by the length and by 2
        ' gives the matched fraction of the longer string. For example "ABCD" against "ABXD"
        ' matches "AB" only and scores 4/4/2 = 0.5.
        GetRatcliffObershelpScore = Score / Len(TestString) / 2

    End Function 'GetRatcliffObershelpScore

    ''' <summary>
    ''' Tries lengths from the whole test string downwards and, for each length, starting positions
    ''' from the left. It returns the first substring that also occurs in SearchString, so the
    ''' longest and leftmost match wins.
    ''' </summary>
    Private Function GetMaxStringFound(ByVal TestString As String, ByVal SearchString As String, ByVal MinimumStringPercent As Integer) As String
        'Used with RatcliffObershelp
        Dim LenTest As Integer
        Dim ComparisonString As String
        Dim Length As Integer
        Dim Start As Integer
        Dim Last As Integer

        Start = 0
        GetMaxStringFound = ""
        LenTest = Len(TestString)

        ' Lengths below this are not tried, and never below 2, so single-character matches never
        ' count; 1 percent of a 4-character string rounds to 0 and becomes 2.
        Last = LenTest * MinimumStringPercent / 100
        If Last < 2 Then Last = 2

        ' If the test string is shorter than Last, for example empty or one character long, the
        ' loop does not run and an empty string comes back.
        For Length = LenTest To Last Step -1
            For Start = 0 To LenTest - Length
                ComparisonString = TestString.Substring(Start, Length)
                If SearchString.Contains(ComparisonString) Then
                    GetMaxStringFound = ComparisonString
                    Exit Function
                End If
            Next Start
        Next

    End Function 'GetMaxStringFound


    ''' <summary>
    ''' Adds 2 points per character of the longest common substring, then recurses on the pieces to
    ''' its left and to its right in both strings, so matches must appear in the same order in both.
    ''' </summary>
    Private Function GetMatchScoreCount(ByVal TestString As String, ByVal SearchString As String, ByVal MinimumStringPercent As Integer) As Integer
        'Used with RatcliffObershelp
        Dim MaxString As String

        Dim StringLen As Integer
        Dim TestLen As Integer
        Dim SearchLen As Integer
        Dim TestPos As Integer
        Dim SearchPos As Integer
        Dim Score As Integer

        ' The recursive calls pass 1 percent, so inside the recursion the minimum match length is
        ' the floor of 2.
        MaxString = GetMaxStringFound(TestString, SearchString, MinimumStringPercent)
        StringLen = Len(MaxString)

        If StringLen = 0 Then
            GetMatchScoreCount = 0
            Exit Function
        Else
            Score = StringLen * 2
        End If


        TestLen = Len(TestString)
        SearchLen = Len(SearchString)

        TestPos = TestString.IndexOf(MaxString)
        SearchPos = SearchString.IndexOf(MaxString)

        Dim TempTestString As String
        Dim TempSearchString As String

        ' A left piece shorter than two characters in either string cannot hold a match of length
        ' 2, so it is skipped.
        If TestPos > 1 AndAlso SearchPos > 1 Then

            TempTestString = TestString.Substring(0, TestPos)
            TempSearchString = SearchString.Substring(0, SearchPos)
            Score = Score + GetMatchScoreCount(TempTestString, TempSearchString, 1)

        End If

        ' These now point just past the match, at the start of the right-hand pieces.
        TestPos = TestPos + StringLen
        SearchPos = SearchPos + StringLen

        ' The right-hand recursion runs only if both strings have characters left after the match;
        ' in the "ABCD" example it compares "CD" with "XD" and adds 0.
        If TestPos < TestLen AndAlso SearchPos < SearchLen Then
            TempTestString = TestString.Substring(TestPos)
            TempSearchString = SearchString.Substring(SearchPos)
            Score = Score + GetMatchScoreCount(TempTestString, TempSearchString, 1)
        End If


        GetMatchScoreCount = Score

    End Function 'GetMatchScoreCount

    ''' <summary>
    ''' Returns the path up to and including the last backslash; for example "C:\Data\file.txt"
    ''' gives "C:\Data\". Only "\" counts as a separator.
    ''' </summary>
    Public Function GetFolderFromFilePath(ByVal FilePath As String) As String
        'Extract the folder (and drive) from a file path
        Dim FolderPath As String
        Dim Pos As Integer
        FolderPath = ""

        ' In Visual Basic an empty string compares equal to Nothing, so this branch catches both
        ' cases.
        If FilePath = Nothing Then
            'Simply return empty string
        ElseIf FilePath.Length = 0 Then
            'Simply return empty string
        Else

            Try
                ' InStrRev returns a 1-based position, or 0 when there is no backslash.
                Pos = InStrRev(FilePath, "\")
            Catch ex As Exception
                'Do nothing
                'Simply return empty string if exception is thrown
                GoTo exit_function
            End Try


            If Pos <> -1 Then
                ' With Pos equal to 0, Left returns an empty string, so a path without a backslash
                ' gives an empty folder.
                FolderPath = Left(FilePath, Pos)
            End If

        End If
exit_function:
        GetFolderFromFilePath = FolderPath

    End Function 'GetFolderFromFilePath


    ''' <summary>
    ''' Keeps the first letter and adds up to three digits taken from the table, then pads to four
    ''' characters with zeros.
    ''' </summary>
    Public Function Soundex(ByVal s As String) As String

        ' The table is indexed by the upper-case letter code minus 64, so "A" reads position 1 and
        ' "Z" position 26; a space there means that letter adds no digit.
        Const SoundexDigit$ = " 123 12  22455 12623 1 2 2"
        Dim position%, ChrCode%, lastDigit$, testDigit$
        Dim sSndx$

        ' Empty input, or a first character that is neither an ASCII letter nor in the accepted
        ' extended range, gives "0000".
        If Len(s) = 0 Then Return "0000"    ' Empty string received

        ChrCode = AscW(Mid$(s, 1, 1))       ' Check the first letter
        If (ChrCode >= 65 And ChrCode <= 90) Or (ChrCode >= 97 And ChrCode <= 122) Then
            'If a letter, do nothing
        ElseIf (ChrCode >= 192 And ChrCode <= 214) Or (ChrCode >= 216 And ChrCode <= 246) Or (ChrCode >= 248) Then
            'If exteneded european letters, do nothing
        Else
            Return "0000"                    ' Don't understand!
        End If

        ' The first letter is only upper-cased, never turned into a digit, and an extended first
        ' letter is kept as it is.
        sSndx = UCase(ChrW(ChrCode))   ' Save leading character
        ' Starting with "?" means the first digit found is always added, even if it matches the
        ' first letter's own code.
        lastDigit = "?"

        position = 2
        While Len(sSndx) < 4 And position <= Len(s)
            ' Mid$ without a length returns the rest of the string, and AscW reads its first
            ' character.
            ChrCode = AscW(Mid$(s, position)) ' Load next character
            If ChrCode >= Asc("A") And ChrCode <= Asc("Z") Then
            ElseIf ChrCode >= Asc("a") And ChrCode <= Asc("z") Then
                ChrCode = ChrCode - 32      ' lower case to upper case
            ElseIf (ChrCode >= 192 And ChrCode <= 214) Or (ChrCode >= 216 And ChrCode <= 246) Or (ChrCode >= 248) Then
                'Treat any extended european character as a space
                ChrCode = 0
            Else                            ' Not a letter, stop processing!
                Exit While
            End If

            testDigit = "?"
            ' ChrCode is 0 for extended letters, which counts as False here, so they add no digit.
            If ChrCode Then
                testDigit = Mid$(SoundexDigit, ChrCode - 64, 1)
                ' A digit is skipped only if it equals the one directly before it; table spaces
                ' and extended letters reset lastDigit, so a repeated code after them is added
                ' again.
                If testDigit <> " " And testDigit <> lastDigit Then
                    sSndx = sSndx + testDigit
                End If
            End If
            ' Any character that is neither a letter nor an extended letter, such as a space or a
            ' digit, ends the code early.
            lastDigit = testDigit
            position = position + 1
        End While

        ' If fewer than 4 digits, pad the END with zeros
        If sSndx.Length < 4 Then
            ' Short results are padded on the right, so a single letter like "A" gives "A000".
            sSndx = sSndx.PadRight(4, "0"c)
        End If

        Return sSndx

        'Examples:
        'Soundex("Smith") = S530
        'Soundex("Robert") = R163
        'Soundex("Rubin") = R150
        'Soundex("Rupert") = R163
        'Soundex("Schmidt") = S253

    End Function 'Soundex


End Module
