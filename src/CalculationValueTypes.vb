' Holds one year's calculation parameters as ParmChange records and carries a pension payment
' result in PensionIncome. In ParmChange, -1 means "not given" for every numeric field, so a
' sparse change record can carry only the values it changes. Revise merges such a record into the
' running state, and Clone copies a prior record. Both can grow living expense and the yearly gift
' exclusion by the record's own InflationRate before replacing that rate with the source's.
' CompareTo orders records by EffectiveYear alone.
#Region "Option Statements"

Option Explicit On
Option Strict On
Option Infer Off

#End Region

''' <summary>
''' Parameter set where any negative numeric field, and mostly exactly -1, is treated as unset by
''' Clone and Revise.
''' </summary>
Public Class ParmChange
    Implements IComparable


#Region "Members"


    ''' <summary>
    ''' Clear restores this same -1 sentinel, so a cleared record reads as fully unset.
    ''' </summary>
    Public EffectiveYear As Integer = -1
    Public EarningsRate As Decimal = -1
    Public FederalIncomeTax As Decimal = -1
    Public StateIncomeTax As Decimal = -1
    Public CapitalGainsTax As Decimal = -1
    Public CapitalGainsTaxOverride As Boolean = False
    Public InflationRate As Decimal = -1
    Public LivingExpenseAdjusted As Decimal = -1
    Public LivingExpenseSpecified As Decimal = -1
    Public LivingExpenseChangeFactor As Decimal = -1
    Public IndividualYearlyGiftTaxExclusion As Decimal = -1
    Public IndividualYearlyGiftTaxExclusionLastChangeYear As Integer = -1      'base year for IGTX indexing
    Public LifeTimeGiftTaxExclusion As Decimal = -1
    Public ParamCount As Integer = -1
    ''' <summary>
    ''' When True, Revise starts by calling Clear, so only values supplied by the incoming record
    ''' survive.
    ''' </summary>
    Public Reset As Boolean = False

#End Region

#Region "IComparable Implementation"

    ''' <summary>
    ''' Records with the same EffectiveYear compare equal; Nothing or any other type throws
    ''' ArgumentException.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        If TypeOf obj Is ParmChange Then
            Dim Other As ParmChange = CType(obj, ParmChange)
            Return Me.EffectiveYear.CompareTo(Other.EffectiveYear)
        Else
            Throw New ArgumentException("object is not a ParmChange")
        End If
    End Function

#End Region

    ''' <summary>
    ''' Puts every field back to its declared initial value.
    ''' </summary>
    Public Sub Clear()

        EffectiveYear = -1
        EarningsRate = Decimal.MinusOne
        FederalIncomeTax = Decimal.MinusOne
        StateIncomeTax = Decimal.MinusOne
        CapitalGainsTax = Decimal.MinusOne
        CapitalGainsTaxOverride = False
        InflationRate = Decimal.MinusOne
        LivingExpenseAdjusted = Decimal.MinusOne
        LivingExpenseSpecified = Decimal.MinusOne
        LivingExpenseChangeFactor = Decimal.MinusOne
        IndividualYearlyGiftTaxExclusion = Decimal.MinusOne
        IndividualYearlyGiftTaxExclusionLastChangeYear = -1                     'base year for IGTX indexing
        LifeTimeGiftTaxExclusion = Decimal.MinusOne
        ParamCount = -1
        Reset = False

    End Sub 'Clear

    ''' <summary>
    ''' EffectiveYear is copied first so the gift exclusion step below measures elapsed years from
    ''' this record's base year to the source's year. EarningsRate and both income taxes are copied
    ''' even when -1, unlike in Revise.
    ''' </summary>
    Public Sub Clone(ByVal SourceObject As ParmChange, Optional ByVal InflateLivingExpense As Boolean = True)

        Me.EffectiveYear = SourceObject.EffectiveYear
        Me.EarningsRate = SourceObject.EarningsRate
        Me.FederalIncomeTax = SourceObject.FederalIncomeTax
        Me.StateIncomeTax = SourceObject.StateIncomeTax

        ' A non-negative overriding rate from the source wins; an existing override here is kept;
        ' otherwise the rate comes from SetTaxAct2003Switch for the year just copied.
        If SourceObject.CapitalGainsTax >= Decimal.Zero AndAlso SourceObject.CapitalGainsTaxOverride = True Then
            Me.CapitalGainsTax = SourceObject.CapitalGainsTax
            Me.CapitalGainsTaxOverride = SourceObject.CapitalGainsTaxOverride
        ElseIf Me.CapitalGainsTaxOverride Then
            Me.CapitalGainsTax = Me.CapitalGainsTax
        Else
            Me.CapitalGainsTax = SetTaxAct2003Switch(Me.EffectiveYear, False)
        End If

        If InflateLivingExpense = True AndAlso Me.IndividualYearlyGiftTaxExclusion >= Decimal.Zero AndAlso Me.InflationRate >= Decimal.Zero Then
            'Inflates the existing IndividualYearlyGiftTaxExclusion instead of reverting back to the SourceObject
            'The typical consumer will call this function to populate this structure with a previously added record
            Me.IndividualYearlyGiftTaxExclusion = InflateIndividualYearlyGiftTaxExclusion(Me)
        ElseIf SourceObject.IndividualYearlyGiftTaxExclusion >= Decimal.Zero Then
            Me.IndividualYearlyGiftTaxExclusion = SourceObject.IndividualYearlyGiftTaxExclusion
            Me.IndividualYearlyGiftTaxExclusionLastChangeYear = SourceObject.EffectiveYear
        End If

        If InflateLivingExpense = True AndAlso Me.LivingExpenseAdjusted >= Decimal.Zero AndAlso Me.InflationRate >= Decimal.Zero Then
            ' Uses this record's old rate, not the source's, because InflationRate is replaced
            ' only afterwards; 40000 at 0.03 gives 41200, rounded to whole units with banker's
            ' rounding.
            Me.LivingExpenseAdjusted = Decimal.Round(Me.LivingExpenseAdjusted * (Decimal.One + Me.InflationRate), 0)
        ElseIf SourceObject.LivingExpenseAdjusted >= Decimal.Zero Then
            Me.LivingExpenseAdjusted = SourceObject.LivingExpenseAdjusted
        End If

        ' Replacing the rate last means the next Clone or Revise inflates with this source's rate.
        Me.InflationRate = SourceObject.InflationRate

    End Sub

    ''' <summary>
    ''' Compounds the exclusion from its base year, truncates to whole units and floors to a 1000
    ''' step. It writes back into its argument, always Me here, only when the result is higher.
    ''' Example: 10000 at 0.03 after 3 years gives 10927, then 10000, unchanged, so the base year
    ''' stays; after 4 years 11255 floors to 11000, which is stored with the base year moved.
    ''' </summary>
    Private Function InflateIndividualYearlyGiftTaxExclusion(ByVal SourceObject As ParmChange) As Decimal

        Dim InflationYears As Integer
        Dim Inflate As Decimal = SourceObject.InflationRate
        Dim IndividualYearlyGiftTaxExclusionValue As Decimal

        ' The rate is clamped to at most Globals.MaxYearlyGiftLimitIndexRate and then at least
        ' 0.02; the floor is applied second, so it wins if the cap is lower.
        If Inflate > Globals.MaxYearlyGiftLimitIndexRate Then Inflate = Globals.MaxYearlyGiftLimitIndexRate
        If CDbl(Inflate) < 0.02 Then Inflate = 0.02D
        InflationYears = SourceObject.EffectiveYear - SourceObject.IndividualYearlyGiftTaxExclusionLastChangeYear
        IndividualYearlyGiftTaxExclusionValue = CDec(Fix((CDbl(Decimal.One + Inflate) ^ InflationYears) * CDbl(SourceObject.IndividualYearlyGiftTaxExclusion)))
        'Because IRS rev proc changes the amounts in $1000 increments, we will try to emulate
        IndividualYearlyGiftTaxExclusionValue = IndividualYearlyGiftTaxExclusionValue / CDec(1000)
        IndividualYearlyGiftTaxExclusionValue = Decimal.Floor(IndividualYearlyGiftTaxExclusionValue)
        IndividualYearlyGiftTaxExclusionValue = IndividualYearlyGiftTaxExclusionValue * CDec(1000)

        'Now that we have a valid value for the new year, is it time to reset the current value and base year
        If SourceObject.IndividualYearlyGiftTaxExclusion < IndividualYearlyGiftTaxExclusionValue Then
            SourceObject.IndividualYearlyGiftTaxExclusion = IndividualYearlyGiftTaxExclusionValue
            SourceObject.IndividualYearlyGiftTaxExclusionLastChangeYear = SourceObject.EffectiveYear
        End If

        Return SourceObject.IndividualYearlyGiftTaxExclusion

    End Function

    ''' <summary>
    ''' Merges a sparse record: each field is taken from the source only when that field is set
    ''' there, otherwise the current value is kept or grown.
    ''' </summary>
    Public Sub Revise(ByVal SourceObject As ParmChange, Optional ByVal InflateLivingExpense As Boolean = True)

        If Reset Then
            Clear()
        End If

        If SourceObject.EffectiveYear >= 0 Then
            EffectiveYear = SourceObject.EffectiveYear
        End If

        If SourceObject.EarningsRate >= Decimal.Zero Then
            EarningsRate = SourceObject.EarningsRate
        End If

        If SourceObject.FederalIncomeTax >= Decimal.Zero Then
            FederalIncomeTax = SourceObject.FederalIncomeTax
        End If

        If SourceObject.StateIncomeTax >= Decimal.Zero Then
            StateIncomeTax = SourceObject.StateIncomeTax
        End If

        If SourceObject.CapitalGainsTax >= Decimal.Zero AndAlso SourceObject.CapitalGainsTaxOverride = True Then
            Me.CapitalGainsTax = SourceObject.CapitalGainsTax
            Me.CapitalGainsTaxOverride = SourceObject.CapitalGainsTaxOverride
        ElseIf Me.CapitalGainsTaxOverride Then
            Me.CapitalGainsTax = Me.CapitalGainsTax
        Else
            Me.CapitalGainsTax = SetTaxAct2003Switch(Me.EffectiveYear, False)
        End If

        ' Unlike Clone, an explicit exclusion in the source takes priority over inflating the
        ' current one.
        If SourceObject.IndividualYearlyGiftTaxExclusion >= Decimal.Zero Then
            IndividualYearlyGiftTaxExclusion = SourceObject.IndividualYearlyGiftTaxExclusion
            IndividualYearlyGiftTaxExclusionLastChangeYear = SourceObject.EffectiveYear
        ElseIf InflateLivingExpense = True AndAlso Me.IndividualYearlyGiftTaxExclusion >= Decimal.Zero AndAlso Me.InflationRate >= Decimal.Zero Then
            'Inflates the existing IndividualYearlyGiftTaxExclusion instead of reverting back to the SourceObject
            'The typical consumer will call this function to populate this structure with a previously added record
            Me.IndividualYearlyGiftTaxExclusion = InflateIndividualYearlyGiftTaxExclusion(Me)
        End If

        'First we inflate the current value.  That allows the sub value passed in to override the inflated value


        If InflateLivingExpense = True AndAlso Me.LivingExpenseAdjusted >= Decimal.Zero AndAlso Me.InflationRate >= Decimal.Zero Then
            ' Inflation runs before the adjustments below, so a delta or factor applies to the
            ' already inflated amount.
            Me.LivingExpenseAdjusted = Decimal.Round(Me.LivingExpenseAdjusted * (Decimal.One + Me.InflationRate), 0)
        End If

        ' Any value other than -1 counts as a delta, so negative amounts lower the expense: 41200
        ' plus -2000 gives 39200.
        If SourceObject.LivingExpenseSpecified <> Decimal.MinusOne AndAlso Me.LivingExpenseAdjusted >= Decimal.Zero Then
            Me.LivingExpenseAdjusted = Me.LivingExpenseAdjusted + SourceObject.LivingExpenseSpecified
        ElseIf SourceObject.LivingExpenseChangeFactor >= Decimal.Zero AndAlso Me.LivingExpenseAdjusted >= Decimal.Zero Then
            Me.LivingExpenseAdjusted = Decimal.Round(Me.LivingExpenseAdjusted * SourceObject.LivingExpenseChangeFactor, 0)
        ElseIf SourceObject.LivingExpenseAdjusted >= Decimal.Zero Then
            Me.LivingExpenseAdjusted = SourceObject.LivingExpenseAdjusted
        End If

        If SourceObject.InflationRate >= Decimal.Zero Then
            InflationRate = SourceObject.InflationRate
        End If

    End Sub

End Class

''' <summary>
''' Payment result holder; amounts start at zero and Success at False, so an instance left unfilled
''' reads as an unsuccessful zero payment.
''' </summary>
Public Class PensionIncome

#Region "Members"

    Friend Success As Boolean = False
    Friend CurrentPayment As Decimal = Decimal.Zero
    Friend TaxPayment As Decimal = Decimal.Zero
    Friend NetPayment As Decimal = Decimal.Zero
    Friend CurrentBeneficialOwner As String

#End Region

End Class
