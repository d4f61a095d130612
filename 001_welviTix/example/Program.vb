''' <summary>
''' Cleans two company names from the command line with CleanCompanyNames, then prints each with its
''' Soundex code and compares the cleaned pair by Damerau-Levenshtein distance and
''' Ratcliff/Obershelp score.
''' </summary>
Module Program

    Sub Main(ByVal Args() As String)
        'Compare two company names as a caller of StringUtilities would
        Dim Name1 As String
        Dim Name2 As String

        If Args.Length < 2 Then
            Console.Error.WriteLine("Usage: welviTix.Example ""company name"" ""company name""")
            ' Exits with code 1 before Args(1) is read.
            Environment.Exit(1)
        End If

        Name1 = CleanCompanyNames(Args(0))
        Name2 = CleanCompanyNames(Args(1))
        Console.WriteLine(Args(0) & " -> " & Name1 & " (Soundex " & Soundex(Name1) & ")")
        Console.WriteLine(Args(1) & " -> " & Name2 & " (Soundex " & Soundex(Name2) & ")")
        ' Both measures use the cleaned names.
        Console.WriteLine("Damerau-Levenshtein distance: " & GetDamerauLevenshtein(Name1, Name2))
        Console.WriteLine("Ratcliff/Obershelp score: " & GetRatcliffObershelpScore(Name1, Name2))

    End Sub 'Main

End Module
