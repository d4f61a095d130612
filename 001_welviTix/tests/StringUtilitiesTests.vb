Public Class StringUtilitiesTests

    <Fact>
    Public Sub CleansText()
        'A CR gains a space before it, accented vowels fold, other high codes and ^ ~ become spaces
        Assert.Equal("a " & vbCr & "E_   [] ", RemoveUnprintableCharacters("a" & vbCr & ChrW(201) & "_~" & vbTab & ChrW(241) & "[]^"))
        Assert.Equal("ab", RemoveCarriageReturnsAndLineFeeds("a" & vbCrLf & "b"))
        Assert.Equal("O Brien Co e ", RemoveSpecialCharacters("O'Brien-Co " & ChrW(233) & ChrW(241)))
        'Only the ASCII space collapses; a tab stays
        Assert.Equal("a b" & vbTab, RemoveDuplicateSpaces("  a   b" & vbTab & " "))
        Assert.Equal("abc", RemoveAllSpaces(" a b c "))
        Assert.Equal("a b", CleanAndTrim("  a" & vbTab & "  b~ "))
    End Sub

    <Fact>
    Public Sub CleansCompanyNames()
        Assert.Equal(" Acme Corp America ", RemoveFillerWords("Acme Corporation of America"))
        Assert.Equal("A B SMITH CO INC", CleanCompanyNames("The A.B. Smith Company, Inc."))
        Assert.Equal("ABSMITHCOINC", CleanAndRemoveSpaces("The A.B. Smith Company, Inc."))
    End Sub

    <Fact>
    Public Sub CleansAddresses()
        Assert.Equal(" 12 Main ", RemoveAddressTypeWords("12 Main St"))
        Assert.Equal("12", IncludeExcludeNumerics("Suite 12B", True))
        Assert.Equal("Suite B", IncludeExcludeNumerics("Suite 12B", False))
    End Sub

    <Fact>
    Public Sub MeasuresDamerauLevenshteinDistance()
        Assert.Equal(3, GetDamerauLevenshtein("kitten", "sitting"))
        Assert.Equal(1, GetDamerauLevenshtein("abcd", "abdc"))
        'Swapped-looking first letters still try insertion: one inserted "b"
        Assert.Equal(1, GetDamerauLevenshtein("ab", "bab"))
        'Half of Len(s2) plus one caps the result: 6 for ten characters
        Assert.Equal(6, GetDamerauLevenshtein("abcdefghij", "klmnopqrst"))
    End Sub

    <Fact>
    Public Sub ScoresRatcliffObershelp()
        Assert.Equal(0.6, GetRatcliffObershelpScore("HELP", "HELLO"))
        'The remainders on both sides of "FGH" are scored too: "CD" adds 4 to 6
        Assert.Equal(10 / 9 / 2, GetRatcliffObershelpScore("ABCDEFGH", "XYCDQQFGH"))
        'At 80 percent of "HELLO" the shortest match tried is 4 characters, so "HEL" is dropped
        Assert.Equal(0.0, GetRatcliffObershelpScore("HELLO", "HELP", 80))
    End Sub

    <Fact>
    Public Sub CodesSoundex()
        Assert.Equal("S530", Soundex("Smith"))
        Assert.Equal("R163", Soundex("Robert"))
        Assert.Equal("S253", Soundex("Schmidt"))
        Assert.Equal("M200", Soundex("Mc Donald"))
        Assert.Equal("J210", Soundex("Jos" & ChrW(233) & "ph"))
        Assert.Equal("0000", Soundex(""))
        Assert.Equal("0000", Soundex("1abc"))
    End Sub

    <Fact>
    Public Sub FixesEuropeanCharactersInPlace()
        Dim Bytes() As Byte = {65, 201, 241, 215}
        FixEuropeanCharacters(Bytes)
        Assert.Equal(New Byte() {65, AscW("E"c), AscW("n"c), AscW("?"c)}, Bytes)
    End Sub

    <Fact>
    Public Sub GetsFolderFromFilePath()
        Assert.Equal("C:\Data\", GetFolderFromFilePath("C:\Data\a.txt"))
        Assert.Equal("", GetFolderFromFilePath("a.txt"))
        Assert.Equal("", GetFolderFromFilePath(Nothing))
    End Sub

End Class
