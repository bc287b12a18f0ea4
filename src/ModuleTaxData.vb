' Holds the shared tax state for a year-by-year plan projection, plus the functions that read it.
' SetTaxAct2003Switch and SetTaxAct2001Switch set module fields for one year: the capital-gains
' thresholds and rates, and the NotTaxAct2001 flag. InitializeTaxTables runs both switches for a
' starting year. The estate, gift, dividend and capital-gains getters read those fields, so they
' give the right year's answer only after the switches have run for that same year.
' GetYearlyGiftLimit works out the annual gift exclusion, either from the per-year plan dictionary
' or by indexing a base amount. It also writes GiftThresholdAmount and GiftThresholdDelta as side
' results.
Imports System.Math

Module ModuleTaxData

#Region " Global Tax Module "

#Region "   Module Constants "

    ''' <summary>
    ''' Each switch treats a year at or past its sunset year as rescinded only when the matching
    ''' "RescindedAtSunsetYear" parameter is set. BuildMiscTaxData resets both sunset years to 2011.
    ''' </summary>
    Public TaxAct2003SunsetYear As Int32 = 2011     '   Changes back to "2011"
    Public TaxAct2001SunsetYear As Int32 = 2011        ' Repeal of EGTRRA for 2003, If OFF then set to greater than current fyear

#End Region

#Region "   Module Variables "

    '   Global Tax Variables
    Public GlobalTaxNormalRate As Decimal

    ''' <summary>
    ''' This is True when the 2001 act does not apply, meaning before 2002 or rescinded after its
    ''' sunset. Estate and gift rates read it, so SetTaxAct2001Switch must run for the year first.
    ''' </summary>
    Public NotTaxAct2001 As Boolean

    ''' <summary>
    ''' SetTaxAct2003Switch sets these per year. GetLongTermCapitalGainsTax compares the plan's
    ''' federal rate with ThresholdFedTax to choose the high or the low rate.
    ''' </summary>
    Public ThresholdFedTax As Decimal
    Public HighLongTermCapitalGainsTax As Decimal
    Public LowLongTermCapitalGainsTax As Decimal
    Public MidTermCapitalGainsTax As Decimal

    Public ExcessDistributionTaxStartYear As Int32
    Public ExcessAnnualDistributionThresholdAmount As Decimal
    Public ExcessLumpsumDistributionThresholdAmount As Decimal
    Public ExcessDistributionExciseTax As Decimal
    Public EarlyWithdrawalPenaltyTax As Decimal

    Public SocialSecurityThreshold1 As Decimal
    Public SocialSecurityThreshold2 As Decimal
    Public SocialSecurityInclude1 As Decimal
    Public SocialSecurityInclude2 As Decimal

#End Region

#Region " Routine to Get Year Gift Limit "

    Public YearlyGiftLimit As Decimal = 10000D
    Public LifeTimeGiftExclusion As Decimal = 1000000D
    Public GiftTaxIndexStartYear1 As Int32 = 1999
    Public YearlyGiftInitialLimit1 As Decimal = 10000D
    Public GiftTaxIndexStartYear2 As Int32 = 2006
    Public YearlyGiftInitialLimit2 As Decimal = 12000D

    ''' <summary>
    ''' On an exception this shows a message and falls off the end, so it returns 0D.
    ''' </summary>
    Public Function GetYearlyGiftLimit(ByVal CurrentYear As Int32, Optional ByVal GetTheDefault As Boolean = False) As Decimal
        ' 4/2018 Ability the get the default values so that the Access routine can get them for the UI
        Try


            'Calculate And Return Current Year's Gift Tax Exclusion
            If Not GetTheDefault Then
                ' A dictionary entry for the year overrides the indexed calculation, unless
                ' GetTheDefault is set. A negative exclusion counts as unset and falls through to
                ' the indexing. GiftThresholdDelta is left unchanged on this path.
                If ThePlanDefaultDictionary IsNot Nothing AndAlso ThePlanDefaultDictionary.Count > 0 Then
                    If ThePlanDefaultDictionary.ContainsKey(CurrentYear) AndAlso ThePlanDefaultDictionary(CurrentYear).IndividualYearlyGiftTaxExclusion >= 0D Then
                        YearlyGiftLimit = ThePlanDefaultDictionary(CurrentYear).IndividualYearlyGiftTaxExclusion
                        GiftThresholdAmount = YearlyGiftLimit
                        Return YearlyGiftLimit
                    End If
                End If
            End If

            '   Supports Backrevs   
            YearlyGiftLimit = YearlyGiftInitialLimit1
            ' Before 1999 the delta stays 0, so the unindexed 10000 is returned and
            ' GiftThresholdAmount is not written.
            GiftThresholdDelta = 0
            If CurrentYear >= GiftTaxIndexStartYear1 Then
                GiftThresholdDelta = CurrentYear - GiftTaxIndexStartYear1
                YearlyGiftLimit = YearlyGiftInitialLimit1
                GiftThresholdAmount = YearlyGiftLimit
            End If

            ' From 2006 the second base replaces the first, and years are counted from 2006. So
            ' 2006 itself returns 12000 with no indexing.
            If CurrentYear >= GiftTaxIndexStartYear2 Then
                GiftThresholdDelta = CurrentYear - GiftTaxIndexStartYear2
                YearlyGiftLimit = YearlyGiftInitialLimit2
                GiftThresholdAmount = YearlyGiftLimit
            End If

            If GiftThresholdDelta > 0 Then
                Dim ColaRate As Decimal = Parameters.CostOfLivingAdjustment
                ' The cost-of-living rate is capped so a high plan inflation rate cannot inflate
                ' the exclusion past MaxYearlyGiftLimitIndexRate.
                If ColaRate > MaxYearlyGiftLimitIndexRate Then ColaRate = MaxYearlyGiftLimitIndexRate
                ' Compounds the base by the capped rate for each year since the base year. For
                ' 2010 at 3%: 12000 × 1.03^4 = 13506.1, which Fix turns into 13506.
                GiftThresholdAmount = Fix((((1D + ColaRate) ^ GiftThresholdDelta) * YearlyGiftLimit))

                '   Round To Lowest K
                GiftThresholdAmount /= 1000D
                ' Rounds down to a whole thousand: 13506 / 1000 = 13.506, floored to 13, then
                ' times 1000 gives 13000.
                GiftThresholdAmount = Floor(GiftThresholdAmount)
                GiftThresholdAmount = GiftThresholdAmount * 1000D
                YearlyGiftLimit = GiftThresholdAmount
            End If

            Return YearlyGiftLimit

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & ControlChars.CrLf & ControlChars.CrLf & "1. GetYearlyGiftLimit", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End Try

    End Function

#End Region

#Region " Estate Tax Functions "

#Region "   Estate Tax Routines and Functions"

    ''' <summary>
    ''' Each bracket taxes the part of the estate between LowValue and HiValue at TaxRate. Bracket
    ''' 0's LowValue is the exemption amount.
    ''' </summary>
    Public Structure EstateTaxLevel
        Friend LowValue As Decimal
        Friend HiValue As Decimal
        Friend TaxRate As Decimal
    End Structure

    ''' <summary>
    ''' Seven slots, 0 to 6. Slot 6 is never filled, so its zero range and rate add nothing to a
    ''' sum.
    ''' </summary>
    Public EstateTax(6) As EstateTaxLevel

    Private EstateTaxYearLast As Int32
    Public EstateTaxRate As Decimal

    'Returns taxes based on year and account value
    Public Function GetEstateTax(ByVal CurrentYear As Int32, ByVal AccountValue As Decimal) As Decimal

        'For this, we need to set the rate as the percentage which the account value 
        'adds/subtracts from the net worth.
        'That is, net worth is reduced to that much.

        Dim EstateNetWorth As Decimal
        If EstateTaxYearLast <> CurrentYear OrElse EstateNetWorth = 0 Then
            ' The plan's total net worth for the year becomes a single effective rate. That rate
            ' is kept in EstateTaxRate and applied to each account's value.
            EstateNetWorth = GetNetWorthOfPlan(CurrentYear)
            EstateTaxRate = SetEstateTaxRate(CurrentYear, EstateNetWorth)
            EstateTaxYearLast = CurrentYear
        End If

        ' The account's share of estate tax is its value times the effective rate, rounded to
        ' whole units. For example, 250000 at 0.17 gives 42500.
        Return Round(AccountValue * EstateTaxRate, 0)

    End Function

    'Returns estate tax rate based on year and estate value
    Private Function SetEstateTaxRate(ByVal CurrentYear As Int32, ByVal EstateValue As Decimal) As Decimal
        Dim TaxAmount As Decimal
        Dim TaxRate As Decimal

        ' A zero estate returns at once, which also keeps the division at the end from dividing by
        ' zero.
        If EstateValue = 0 Then Return 0

        '   No Estate Taxes This Year?
        If Not NotTaxAct2001 And CurrentYear >= 2010 Then Return 0

        '   Unlimited Credit
        If NotTaxAct2001 Then
            ' Sets the exemption for the year when the 2001 act is off. Years from 2007 on keep
            ' 1000000.
            EstateTax(0).LowValue = 600000
            Select Case CurrentYear
                Case Is <= 1998
                    EstateTax(0).LowValue = 625000
                Case 1999
                    EstateTax(0).LowValue = 650000
                Case 2000
                    EstateTax(0).LowValue = 675000
                Case 2001
                    EstateTax(0).LowValue = 675000
                Case 2002
                    EstateTax(0).LowValue = 700000
                Case 2003
                    EstateTax(0).LowValue = 700000
                Case 2004
                    EstateTax(0).LowValue = 850000
                Case 2005
                    EstateTax(0).LowValue = 950000
                Case 2006
                    EstateTax(0).LowValue = 1000000
                Case Is >= 2007
                    EstateTax(0).LowValue = 1000000
            End Select
            ' Bracket 0's upper bound stays 1000000 even when the exemption is above it. The
            ' bracket search below then moves the start into a higher bracket.
            EstateTax(0).HiValue = 1000000
            EstateTax(0).TaxRate = 0.38

        Else
            ' Sets the exemption for the year when the act is on. Years from 2010 already returned
            ' 0 above, so 2009 is the last year set here.
            EstateTax(0).LowValue = 600000

            Select Case CurrentYear
                Case Is <= 1998
                    EstateTax(0).LowValue = 625000
                Case 1999
                    EstateTax(0).LowValue = 650000
                Case 2000
                    EstateTax(0).LowValue = 675000
                Case 2001
                    EstateTax(0).LowValue = 675000
                Case 2002
                    EstateTax(0).LowValue = 1000000
                Case 2003
                    EstateTax(0).LowValue = 1000000
                Case 2004
                    EstateTax(0).LowValue = 1500000
                Case 2005
                    EstateTax(0).LowValue = 1500000
                Case 2006
                    EstateTax(0).LowValue = 2000000
                Case 2007
                    EstateTax(0).LowValue = 2000000
                Case 2008
                    EstateTax(0).LowValue = 2000000
                Case 2009
                    EstateTax(0).LowValue = 3500000
            End Select
            EstateTax(0).HiValue = 1000000
            EstateTax(0).TaxRate = 0.38

        End If

        ' Brackets 1 to 5 are rebuilt on every call. This undoes the LowValue and TaxRate changes
        ' the loops below made on the previous call.
        EstateTax(1).LowValue = 1000000
        EstateTax(1).HiValue = 1500000
        EstateTax(1).TaxRate = 0.4

        EstateTax(2).LowValue = 1500000
        EstateTax(2).HiValue = 2000000
        EstateTax(2).TaxRate = 0.42

        EstateTax(3).LowValue = 2000000
        EstateTax(3).HiValue = 3000000
        EstateTax(3).TaxRate = 0.45

        EstateTax(4).LowValue = 3000000
        EstateTax(4).HiValue = 5000000
        EstateTax(4).TaxRate = 0.5

        EstateTax(5).LowValue = 5000000
        EstateTax(5).HiValue = 9999999999999D
        EstateTax(5).TaxRate = 0.55

        ' An estate at or below the exemption owes nothing.
        If EstateValue <= EstateTax(0).LowValue Then Return 0

        'First, determine which bracket is applicable
        Dim Bracket As Int32
        ' Searches from the top for the highest bracket whose range holds the exemption, then
        ' raises that bracket's lower bound to the exemption. With a 2000000 exemption, bracket 3
        ' (2M to 3M) matches before bracket 2, whose top is also 2M.
        For Bracket = UBound(EstateTax) To 0 Step -1
            If EstateTax(Bracket).LowValue <= EstateTax(0).LowValue And EstateTax(0).LowValue <= EstateTax(Bracket).HiValue Then
                EstateTax(Bracket).LowValue = EstateTax(0).LowValue
                Exit For
            End If
        Next Bracket

        TaxAmount = 0
        ' Sums from the starting bracket upward. While the act is on, each bracket's rate is
        ' capped by year: 50% in 2002, falling to 45% from 2007.
        For Bracket = Bracket To UBound(EstateTax)
            If Not NotTaxAct2001 Then
                If CurrentYear = 2002 And EstateTax(Bracket).TaxRate > 0.5 Then EstateTax(Bracket).TaxRate = 0.5
                If CurrentYear = 2003 And EstateTax(Bracket).TaxRate > 0.49 Then EstateTax(Bracket).TaxRate = 0.49
                If CurrentYear = 2004 And EstateTax(Bracket).TaxRate > 0.48 Then EstateTax(Bracket).TaxRate = 0.48
                If CurrentYear = 2005 And EstateTax(Bracket).TaxRate > 0.47 Then EstateTax(Bracket).TaxRate = 0.47
                If CurrentYear = 2006 And EstateTax(Bracket).TaxRate > 0.46 Then EstateTax(Bracket).TaxRate = 0.46
                If CurrentYear >= 2007 And EstateTax(Bracket).TaxRate > 0.45 Then EstateTax(Bracket).TaxRate = 0.45
            End If

            ' A bracket the estate passes contributes its full width. The bracket holding the
            ' estate contributes only the part up to the estate and ends the sum. For 2005, with a
            ' 1.5M exemption and a 2.5M estate: (2M − 1.5M) × 0.42 = 210000, plus (2.5M − 2M) ×
            ' 0.45 = 225000, for 435000 in total.
            If EstateValue > EstateTax(Bracket).HiValue Then
                TaxAmount += Round((EstateTax(Bracket).HiValue - EstateTax(Bracket).LowValue) * EstateTax(Bracket).TaxRate, 0)
            Else
                TaxAmount += Round((EstateValue - EstateTax(Bracket).LowValue) * EstateTax(Bracket).TaxRate, 0)
                Exit For
            End If
        Next Bracket

        ' 435000 / 2500000 = 0.174, which rounds to 0.17. The effective rate is kept to two
        ' decimals.
        TaxRate = Round(TaxAmount / EstateValue, 2)

        Return TaxRate

    End Function

#End Region

#End Region

#Region " Initialize Tax Tables "

    'This routine will be called when the Settings Table is read, but AFTER the Parameter Table is read, so we'll have values there to use
    Public Sub InitializeTaxTables(Optional ByVal ThisYear As Int32 = 0)

        ' Both switches read ParametersCollection.Item(1), so nothing is set until parameters are
        ' loaded.
        If ParametersCollection.Count <= 0 Then Exit Sub

        If ThisYear = 0 Then ThisYear = Now.Year
        '   Sets the Thresholds and credits now to prevent an inadvertant reset during backwards projection
        SetTaxAct2003Switch(ThisYear)
        '   For Backwards-Reversibility
        SetTaxAct2001Switch(ThisYear)

    End Sub

    ''' <summary>
    ''' Sets fixed values that do not depend on the year. Running it again restores both sunset
    ''' years to 2011.
    ''' </summary>
    Public Sub BuildMiscTaxData()

        '   IRA Excess Distribution Penatly
        ExcessDistributionTaxStartYear = 2000
        ExcessAnnualDistributionThresholdAmount = 160000
        ExcessLumpsumDistributionThresholdAmount = 800000
        ExcessDistributionExciseTax = 0.15

        '   IRA and Qual Plan Early Withdrawal Penalty
        EarlyWithdrawalPenaltyTax = 0.1

        '  Social Security Thresholds
        SocialSecurityThreshold1 = 25000
        SocialSecurityThreshold2 = 34000
        SocialSecurityInclude1 = 0.5
        SocialSecurityInclude2 = 0.85

        ' 2011 sunset reintroduces higher rates
        TaxAct2003SunsetYear = 2011
        TaxAct2001SunsetYear = 2011

    End Sub

#End Region

#Region " Gift Tax Rate Calculation Routine "

    ''' <summary>
    ''' This reads NotTaxAct2001, so SetTaxAct2001Switch should run for the same year first. With
    ''' the act on, years outside 2002 to 2009 fall to 0.35.
    ''' </summary>
    Public Function GetGiftTaxRate(ByVal CurrentYear As Int32) As Decimal

        If NotTaxAct2001 Then
            Return 0.55
        Else
            Select Case CurrentYear
                Case 2002
                    Return 0.5
                Case 2003
                    Return 0.49
                Case 2004
                    Return 0.48
                Case 2005
                    Return 0.47
                Case 2006
                    Return 0.46
                Case 2007
                    Return 0.45
                Case 2008
                    Return 0.45
                Case 2009
                    Return 0.45
                Case Else
                    Return 0.35
            End Select
        End If

    End Function

#End Region

#Region " GetDividendTaxRate "

    ''' <summary>
    ''' Uses the same test as SetTaxAct2003Switch. Because Or evaluates both sides,
    ''' ParametersCollection.Item(1) is read even for pre-2003 years. The ordinary branch passes
    ''' PlanRateOnly, so it returns federal plus state with no account-type rules.
    ''' </summary>
    Public Function GetDividendTaxRate(ByVal CurrentYear As Int32, ByVal CallerObject As PlanItem) As Decimal

        If CurrentYear < 2003 Or (ParametersCollection.Item(1).TaxAct2003RescindedAtSunsetYear And CurrentYear >= TaxAct2003SunsetYear) Then
            Return GetOrdinaryIncomeTaxRate(CallerObject, False, True)
        Else
            Return GetLongTermCapitalGainsTax(CallerObject.ParamData)
        End If

    End Function

#End Region

#Region " GetOrdinaryIncomeTaxRate "

    Public Function GetOrdinaryIncomeTaxRate(ByVal CallerObject As PlanItem, Optional ByVal ForWithdrawal As Boolean = False, Optional ByVal PlanRateOnly As Boolean = False) As Decimal
        '
        '   Calculates Tax Rates for Tax Normal items 
        '   ForWithdrawal does NOT apply to Gifting Strategies, NeedsAnalysis, and WithdrawalStrategies
        '
        '   If PlanRateOnly = True, then the User Entered plan rate is returned.
        '
        Dim Tax As Decimal
        Dim TaxRate As Decimal

        '   Get Plan Specified Tax Rates
        TaxRate = 0D
        With CallerObject
            ' Only positive entered rates are added, so a negative rate counts as unset. For
            ' example, federal 0.25 and state 0.05 give 0.30.
            If .ParamData.FederalIncomeTax > 0D Then TaxRate += .ParamData.FederalIncomeTax
            If .ParamData.StateIncomeTax > 0D Then TaxRate += .ParamData.StateIncomeTax
            If PlanRateOnly Then Return TaxRate
            ' Only accounts vary by tax treatment; every other item pays the full combined rate. A
            ' deferred account is free of tax except on withdrawal. On withdrawal it falls through
            ' to the exemption checks and usually ends at the full rate.
            If .ObjectType = "account" Then
                If .TaxNormal Then
                    Tax = TaxRate
                ElseIf .TaxNormalDeferred AndAlso Not ForWithdrawal Then
                    Tax = 0D
                ElseIf .TaxExemptFed AndAlso .TaxExemptState Then
                    Tax = 0D
                ElseIf .TaxExemptState Then
                    ' Exempt from state only means federal applies alone. Max turns a negative
                    ' entered rate into 0.
                    Tax = Max(.ParamData.FederalIncomeTax, 0D)
                ElseIf .TaxExemptFed Then
                    Tax = Max(.ParamData.StateIncomeTax, 0D)
                Else
                    Tax = TaxRate
                End If
            Else
                Tax = TaxRate
            End If
        End With

        Return Tax

    End Function

#End Region

#Region " GetLongTermTaxRate "

    ''' <summary>
    ''' Unrealized gains carry no tax. Realized gains use the capital-gains rate for the item's
    ''' parameters.
    ''' </summary>
    Public Function GetLongTermTaxRate(ByVal CallerObject As PlanItem, ByVal Realized As Boolean) As Decimal

        If Not Realized Then
            Return 0
        Else
            Return GetLongTermCapitalGainsTax(CallerObject.ParamData)
        End If

    End Function

#End Region

#Region " GetLongTermCapitalGainsTax Routine "

    ''' <summary>
    ''' On an exception this shows a message and returns 0D.
    ''' </summary>
    Public Function GetLongTermCapitalGainsTax(Optional ByRef ParmChangeObject As ParmChange = Nothing) As Decimal

        Try
            Dim Tax As Decimal
            With ParmChangeObject
                ' The object's own capital-gains rate wins if it is non-negative. Otherwise an
                ' unset federal rate (0 or less), or one above ThresholdFedTax, gets the high
                ' rate, and the rest get the low rate. After the 2005 switch, federal 0.25 gives
                ' 0.15 and federal 0.10 gives 0.05.
                If ParmChangeObject IsNot Nothing AndAlso .CapitalGainsTax >= 0D Then
                    Tax = .CapitalGainsTax
                ElseIf ParametersCollection.Item(1).YourFederalTaxRate <= 0 Then
                    Tax = HighLongTermCapitalGainsTax
                ElseIf ParametersCollection.Item(1).YourFederalTaxRate > ThresholdFedTax Then
                    Tax = HighLongTermCapitalGainsTax
                Else
                    Tax = LowLongTermCapitalGainsTax
                End If
                ' A non-negative state rate is added in every case, even when the object's own
                ' capital-gains rate was used. So 0.15 plus state 0.05 gives 0.20.
                If ParmChangeObject IsNot Nothing AndAlso .StateIncomeTax >= 0D Then Tax += .StateIncomeTax
            End With
            Return Tax
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & ControlChars.CrLf & ControlChars.CrLf & "1. GetLongTermCapitalGainsTax", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End Try

    End Function

#End Region

#Region " SetTaxAct2003Switch Routine "

    ''' <summary>
    ''' Returns the high rate it sets. ThresholdFedTax is 0.15 in both branches; only the
    ''' capital-gains rates change.
    ''' </summary>
    Public Function SetTaxAct2003Switch(ByVal CurrentYear As Int32, Optional ByVal LogEstateEntry As Boolean = False) As Decimal

        '   Setting the select year again?
        If CurrentYear < 2003 Or (ParametersCollection.Item(1).TaxAct2003RescindedAtSunsetYear And CurrentYear >= TaxAct2003SunsetYear) Then
            ThresholdFedTax = 0.15
            HighLongTermCapitalGainsTax = 0.2
            LowLongTermCapitalGainsTax = 0.1
            If LogEstateEntry Then
                ' The rescission is logged only for years after 2003, and only once per flag.
                ' Pre-2003 years, which also take this branch, are never logged.
                If CurrentYear > 2003 And Not DoneOnceTaxAct2003Rescinded Then
                    DoneOnceTaxAct2003Rescinded = True
                    PlanResults.LogEstateEntry(CurrentYear, -3, "Tax Act Of 2003 Rescinded After Dec 31, " & (TaxAct2003SunsetYear - 1).ToString)
                End If
            End If
        Else
            ThresholdFedTax = 0.15
            HighLongTermCapitalGainsTax = 0.15
            ' In 2008 the low rate is 0, so plans at or below the threshold pay only state tax on
            ' long-term gains.
            If CurrentYear = 2008 Then
                LowLongTermCapitalGainsTax = 0
            Else
                LowLongTermCapitalGainsTax = 0.05
            End If
        End If

        Return HighLongTermCapitalGainsTax

    End Function

#End Region

#Region " SetTaxAct2001Switch Routine "

    ''' <summary>
    ''' Years before 2002 and rescinded years after the sunset both set NotTaxAct2001. The estate
    ''' and gift routines then use the tables without the act.
    ''' </summary>
    Public Sub SetTaxAct2001Switch(ByVal CurrentYear As Int32, Optional ByVal LogEstateEntry As Boolean = False)

        '   CurrentYear FYear may be from a Backrev
        If CurrentYear < 2002 Or (ParametersCollection.Item(1).TaxAct2001RescindedAtSunsetYear And CurrentYear >= TaxAct2001SunsetYear) Then
            NotTaxAct2001 = True
            '   Note the rescinding year
            If LogEstateEntry Then
                ' Logs once, only for years after 2002, so a backward projection into pre-2002
                ' years makes no entry.
                If CurrentYear > 2002 And Not DoneOnceTaxAct2001Rescinded Then
                    DoneOnceTaxAct2001Rescinded = True
                    PlanResults.LogEstateEntry(CurrentYear, -3, "Tax Act Of 2001 Rescinded After Dec 31, " & (TaxAct2001SunsetYear - 1).ToString)
                End If
            End If
        Else
            NotTaxAct2001 = False
        End If

    End Sub

#End Region

#End Region

End Module
