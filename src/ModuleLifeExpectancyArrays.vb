Module ModuleLifeExpectancyArrays

    ' BestGuess life expectancy
    Public BestGuessLifeExpectancy() As Decimal

    ' Life expectancy for IRAs - Single
    Public IRAsSingleLifeExpectancy() As Decimal

    ' Life expectancy for IRAs - Non-Spouse Joint
    Public IRAsNonSpouseLifeExpectancy() As Decimal

    ' Life expectancy for IRAs - With Spouse
    Public IRAsWithSpouseLifeExpectancy(3, 3) As Decimal

#Region "Build Life Expectancy Arrays"
    ''' <summary>
    ''' Must run before any table is read; ReDim discards earlier contents.
    ''' </summary>
    Public Sub BuildLifeExpectancyArrays()
        Dim LEStrings() As String
        Dim Index As Integer
        Dim Indx As Integer
        Dim CharsScanned As Integer

        ' Initialize life expectancy-related string arrays
        InitializeStrings()

        ' Redimension the BestGuess life expectancy array based on its upper bound
        ReDim BestGuessLifeExpectancy(BGLEUpperBound)

        ' Process the BestGuess life expectancy data
        LEStrings = Split(BGLEData, ",")
        ' Data starts at element 0 while the table fills from the lower bound, so ages below it
        ' stay zero.
        Indx = 0
        For Index = BGLELowerBound To BGLEUpperBound
            ' Only a decimal point is allowed, so values must be unsigned, without spaces or group
            ' separators.
            BestGuessLifeExpectancy(Index) = CDec(Decimal.Parse(LEStrings(Indx), Globalization.NumberStyles.AllowDecimalPoint))
            Indx += 1
        Next

        ' Redimension the Single IRA life expectancy Array based on its upper bound
        ReDim IRAsSingleLifeExpectancy(SLEUpperBound)

        ' Process the Single IRA life expectancy data
        LEStrings = Split(SLEData, ",")
        Indx = 0
        For Index = SLELowerBound To SLEUpperBound
            IRAsSingleLifeExpectancy(Index) = CDec(LEStrings(Indx))
            Indx += 1
        Next

        ' Redimension the Non-spouse IRA life expectancy Array based on its upper bound
        ReDim IRAsNonSpouseLifeExpectancy(NSJLEUpperBound)

        ' Process the Non-spouse IRA life expectancy data
        LEStrings = Split(NSJLEData, ",")
        Indx = 0
        For Index = NSJLELowerBound To NSJLEUpperBound
            IRAsNonSpouseLifeExpectancy(Index) = CDec(LEStrings(Indx))
            Indx += 1
        Next

        ' Redimension the With-Spouse IRA life expectancy Array based on its row and column upper bounds
        ReDim IRAsWithSpouseLifeExpectancy(WSLERowUpperBound, WSLEColUpperBound)

        ' Process the With-Spouse IRA life expectancy data
        For Index = WSLERowLowerBound To WSLERowUpperBound
            CharsScanned = 1
            For Indx = WSLEColLowerBound To WSLEColUpperBound
                ' Fields are four characters plus one separator, so column N from the lower bound
                ' starts at character 1 + 5*N; the third column is characters 11 to 14.
                IRAsWithSpouseLifeExpectancy(Index, Indx) = CDec(Mid(WSLErows(Index), CharsScanned, 4))
                CharsScanned += 5
            Next
        Next
    End Sub
#End Region
End Module
