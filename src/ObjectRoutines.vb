' Holds the plan's shared object tree and the routines that check, index and search it.
' CreateStaticObjects builds a root Assets item that holds the person, annuity, account,
' insurance, IRA, pension and parameter collections, each also kept in a module field, and
' RemoveAllObjects tears them down and rebuilds them. Parameter change instructions go through two
' stages: BuildParamChangeDictionary turns one item's sorted instructions into one ParmChange per
' effective year, then MergeParamChangeDictionaries expands that into a year-by-year dictionary
' that GetThisYearsParamData and the expense getters read. Data entry checks start at
' TestForInvalidInstructions, which ends by rebuilding these dictionaries. ReturnOwnerDetailObject
' resolves ownership chains by title through ReturnNamedObject and caches the result on the item.
#Region "Imports statements"
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.Exception
#End Region

Module objectRoutines

#Region "Public Variables"
    Friend DialogFormProgress As FormProgress
    Friend DialogFormDataEntry As FormDataEntry
    Friend MDIChildOutline As FormOutline
    ''' <summary>
    ''' Returned by ReturnNamedObject for both the estate planning and combined yearly result
    ''' titles; its Title is overwritten with whichever of the two was asked for.
    ''' </summary>
    Friend PlanResults As PlanItem
    ''' <summary>
    ''' Returned by ReturnNamedObject for the title "Monte Carlo Simulation".
    ''' </summary>
    Friend MonteCarloResults As PlanItem
    Friend MarketSimResults As PlanItem
    Friend Summary As PlanItem


    'Event Log Plan Path Objects
    Friend Assets As PlanItem
    ''' <summary>
    ''' Each of these collection fields is created by CreateStaticObjects, added as a child of
    ''' Assets, and set to Nothing by RemoveAllObjects before being rebuilt.
    ''' </summary>
    Friend Persons As PlanItem
    Friend Accounts As PlanItem
    Friend Annuities As PlanItem
    Friend Insurances As PlanItem
    Friend IRAs As PlanItem
    Friend Pensions As PlanItem
    ''' <summary>
    ''' Parent collection of the plan-wide parameters; MergeParamChangeDictionaries and IsVirginPlan
    ''' read its Item(1).
    ''' </summary>
    Public ParametersCollection As PlanItem
    ''' <summary>
    ''' The single item added to ParametersCollection by CreateStaticObjects; its ParmChanges holds
    ''' the plan-level instruction, year and merged dictionaries.
    ''' </summary>
    Public Parameters As PlanItem
    ''' <summary>
    ''' Set at the end of every MergeParamChangeDictionaries call to the plan-level merged
    ''' dictionary, so it refers to that same dictionary object rather than a copy, whichever object
    ''' was merged.
    ''' </summary>
    Public ThePlanDefaultDictionary As Dictionary(Of Integer, ParmChange)

#End Region

#Region "Subroutines"

    Public Function FileVersionBeforeSpecifiedVersion( _
    ByVal VersionString As String, _
    ByVal Major As Integer, _
    ByVal Minor As Integer, _
    ByVal Build As Integer) As Boolean

        ' A missing string, or one under six characters, is treated as coming from an older
        ' version.
        If VersionString Is Nothing OrElse VersionString.Length() < 6 Then Return True

        Dim FileSavedVersionData() As String = Split(VersionString, ".")

        ' CInt raises an exception if a part is not numeric; Val is not used here.
        If CInt(FileSavedVersionData(0)) > Major Then Return False
        If CInt(FileSavedVersionData(0)) < Major Then Return True
        If CInt(FileSavedVersionData(1)) > Minor Then Return False
        If CInt(FileSavedVersionData(1)) < Minor Then Return True
        If CInt(FileSavedVersionData(2)) >= Build Then Return False

        Return True

    End Function

    Public Function FileSavedInLaterVersion(ByVal FileSavedVersionString As String) As Boolean

        ' A file with no saved version string is never treated as newer.
        If FileSavedVersionString Is Nothing Then Return False

        Dim FileSavedVersionData() As String = Split(FileSavedVersionString, ".")
        Dim ThisVersionData() As String = Split(FullVersionCaption, ".")

        ' Val reads leading digits and gives 0 when there are none, so non-numeric parts compare
        ' as zero instead of raising an error.
        If Val(FileSavedVersionData(0)) > Val(ThisVersionData(0)) Then Return True
        If Val(FileSavedVersionData(0)) < Val(ThisVersionData(0)) Then Return False
        If Val(FileSavedVersionData(1)) > Val(ThisVersionData(1)) Then Return True
        If Val(FileSavedVersionData(1)) < Val(ThisVersionData(1)) Then Return False
        If Val(FileSavedVersionData(2)) > Val(ThisVersionData(2)) Then Return True
        If Val(FileSavedVersionData(2)) < Val(ThisVersionData(2)) Then Return False
        If Val(FileSavedVersionData(3)) > Val(ThisVersionData(3)) Then Return True
        If Val(FileSavedVersionData(3)) < Val(ThisVersionData(3)) Then Return False
        Return False

    End Function

    ''' <summary>
    ''' Runs the data entry checks in a fixed order and returns the first non-empty message, or ""
    ''' when all pass. Every call ends by rebuilding parameter change dictionaries through
    ''' ProcessAllParameterChangeInstructions, so it has side effects even when nothing is wrong.
    ''' </summary>
    Public Function TestForInvalidInstructions(ByVal DataEntryObject As PlanItem) As String
        Dim ValidationMessage As String

        ValidationMessage = ""

        ' Any exception is published and shown, and the method then returns "", so the caller
        ' carries on as if the entry were valid.
        Try
            'If any instructions remove funds from an account, then make sure withdrawals from the account are allowed.
            If (DataEntryObject.ObjectType = "transfer" OrElse DataEntryObject.ObjectType = "withdrawal") AndAlso _
            DataEntryObject.Parent.Parent.WithdrawalsForPlanPayoutNotAllowed Then
                ' For a transfer or withdrawal instruction, Parent is the instruction collection
                ' and Parent.Parent is the owning account, whose flag and Title are read here.
                ValidationMessage = "You have mistakenly specified a " & DataEntryObject.ObjectType & " from " & _
                DataEntryObject.Parent.Parent.Title & " but withdrawals from this account are specified by you as " & _
                "not allowed." & ControlChars.CrLf & "Please correct."
                Return ValidationMessage
            End If

            ' The reverse check: when an account is marked as not allowing withdrawals, it fails
            ' as soon as it already has any transfer or payout instruction.
            If DataEntryObject.ObjectType = "account" AndAlso _
            DataEntryObject.WithdrawalsForPlanPayoutNotAllowed Then
                If DataEntryObject.Transfers.Count > 0 OrElse _
                DataEntryObject.Payouts.Count > 0 Then

                    ValidationMessage = "You have mistakenly specified " & DataEntryObject.Title & " as withdrawals not allowed, " & _
                    "but there are instructions that remove funds." & ControlChars.CrLf & "Please correct."
                    Return ValidationMessage
                End If
            End If

            'Test for percintage instructions where the sum of percentages exceeds 100%
            If (DataEntryObject.ObjectType = "transfer" OrElse _
            DataEntryObject.ObjectType = "withdrawal" OrElse _
            DataEntryObject.ObjectType = "beneficiary") Then
                ' Only transfer, withdrawal and beneficiary entries reach the percentage test; the
                ' message it returns ends the checks early.
                ValidationMessage = TestSumOfPercentages(DataEntryObject)
                If ValidationMessage.Length > 0 Then Return ValidationMessage

            End If

            ' Reached by every object type that passes the earlier checks; types that
            ' ProcessAllParameterChangeInstructions does not handle give "".
            ValidationMessage = ProcessAllParameterChangeInstructions(DataEntryObject)
            Return ValidationMessage

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & ControlChars.CrLf & ControlChars.CrLf & _
            "1. TestForInvalidInstructions", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
            ValidationMessage = ""
        End Try
        Return ValidationMessage
    End Function

    ''' <summary>
    ''' Sums the percentage fields of all instructions in the same collection as the entry, and
    ''' returns an error text when the sum is above 1. Percentages are held as fractions, so 1 means
    ''' 100%. The entry itself sits in its parent collection, so its own value is part of the sum.
    ''' </summary>
    Public Function TestSumOfPercentages(ByVal DataEntryObject As PlanItem) As String
        Dim SumOfPercentages As String
        Dim Percent As Decimal
        Dim InstructionType As String
        Dim InstructionYear As Integer
        Dim InstructionObject As PlanItem
        Dim PlanObject As PlanItem
        Dim MyObject As PlanItem

        SumOfPercentages = ""
        Percent = 0
        InstructionType = ""
        InstructionYear = 0

        ' When the entry's own percentage is zero, no branch sums anything, Percent stays 0 and
        ' the result is "".
        InstructionObject = DataEntryObject
        With InstructionObject
            Select Case .ObjectType
                Case "transfer"
                    If .TransferPercent > 0 Then
                        InstructionYear = DataEntryObject.TransferStartYear
                        PlanObject = .Parent
                        ' Transfers are summed only across siblings that start in the same year,
                        ' so 0.6 and 0.5 in 2020 give 1.1 and fail, while the same values in 2020
                        ' and 2021 pass.
                        For Each MyObject In PlanObject.theCollection
                            With MyObject
                                If .TransferStartYear = InstructionYear Then
                                    Percent += .TransferPercent
                                End If
                            End With
                        Next MyObject
                        InstructionType = ("transfer")
                    End If
                Case "withdrawal"
                    If .PayoutPercent > 0 Then
                        InstructionYear = DataEntryObject.PayoutStartYear
                        PlanObject = .Parent
                        For Each MyObject In PlanObject.theCollection
                            With MyObject
                                If .PayoutStartYear = InstructionYear Then
                                    Percent += .PayoutPercent
                                End If
                            End With
                        Next MyObject
                        InstructionType = ("withdrawal")
                    End If
                Case "beneficiary"
                    If .BeneficiaryPercent > 0 Then
                        PlanObject = .Parent
                        ' Beneficiary shares are summed across the whole collection with no year
                        ' filter.
                        For Each MyObject In PlanObject.theCollection
                            With MyObject
                                Percent += .BeneficiaryPercent
                            End With
                        Next MyObject
                        InstructionType = ("beneficiary")
                    End If
            End Select

            ' PlanObject is only read here, and it has been set in every branch that can raise
            ' Percent above zero.
            If Percent > 1 Then
                SumOfPercentages = "You have mistakenly specified " & InstructionType & _
                " percentage amounts from " & PlanObject.Parent.Title
                ' Only transfers and withdrawals are grouped by year, so only their message names
                ' the year.
                If .ObjectType = "transfer" OrElse _
                .ObjectType = "withdrawal" Then SumOfPercentages &= " in the year " & CStr(InstructionYear)
                SumOfPercentages &= " that add up to over 100%. Check each instruction's percentage."
            End If
        End With

        Return SumOfPercentages
    End Function

    ''' <summary>
    ''' Rebuilds the instruction dictionary for the item that was edited and decides whether to
    ''' merge. For asset items the build's message is discarded, so only "params" and
    ''' "parameterchange" entries can return an error text.
    ''' </summary>
    Public Function ProcessAllParameterChangeInstructions(ByVal DataEntryObject As PlanItem) As String
        Dim ErrorMsg As String
        Dim TempObject As PlanItem

        ErrorMsg = ""
        TempObject = DataEntryObject
        With TempObject
            Select Case .ObjectType
                Case "annuity", "account", "insurance", "ira", "pension"
                    BuildParamChangeDictionary(.ParmChanges)
                Case "params"
                    ErrorMsg = BuildParamChangeDictionary(.ParmChanges)
                Case "parameterchange"
                    ' A parameter change instruction is itself an element, so its Parent is the
                    ' ParmChanges collection that holds the instructions to rebuild.
                    ErrorMsg = BuildParamChangeDictionary(.Parent)
            End Select

            ' Only a successful rebuild triggers the merge, and the merge always runs on the
            ' plan-level Parameters object, whichever collection was rebuilt.
            If ErrorMsg.Length = 0 AndAlso _
            (.ObjectType = "parameterchange" OrElse .ObjectType = "params") Then
                MergeParamChangeDictionaries(Parameters)
            End If
        End With

        Return ErrorMsg
    End Function

    ''' <summary>
    ''' Returns the plan-level living expense change factor for CurrentYear from the instruction
    ''' dictionary, not the merged one. Zero means no positive factor was given for that exact year;
    ''' it also covers a missing dictionary or Parameters, since any exception returns 0.
    ''' </summary>
    Public Function GetParmChangeExpenseChangeFactor(ByVal CurrentYear As Integer) As Decimal
        Dim ParmChangeData As ParmChange

        Try
            ParmChangeData = New ParmChange
            With Parameters.ParmChanges
                ' TryGetValue replaces the new ParmChange with the stored entry when the year
                ' exists; otherwise the method falls through to 0.
                If .ParamChangeDictionary.TryGetValue(CurrentYear, ParmChangeData) Then
                    If ParmChangeData.LivingExpenseChangeFactor > 0 Then Return ParmChangeData.LivingExpenseChangeFactor
                End If
            End With
            Return 0
        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Like the change factor getter, but for the specified living expense, where -1 marks a value
    ''' that was not given; a missing year, -1, or any exception all give 0.
    ''' </summary>
    Public Function GetParmChangeExpenseChangeSpecified(ByVal CurrentYear As Integer) As Decimal
        Dim ParmChangeData As ParmChange

        Try
            ParmChangeData = New ParmChange
            With Parameters.ParmChanges
                If .ParamChangeDictionary.TryGetValue(CurrentYear, ParmChangeData) Then
                    If ParmChangeData.LivingExpenseSpecified <> -1 Then Return ParmChangeData.LivingExpenseSpecified
                End If
            End With
            Return 0
        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds the instruction dictionaries for the plan and for every item in the annuity,
    ''' account, insurance, IRA and pension collections. Validation messages from each build are
    ''' discarded, and no merge is done here.
    ''' </summary>
    Public Sub BuildAllParamChangeDictionaries()

        BuildParamChangeDictionary(Parameters.ParmChanges)
        BuildParamChangeDictionaries(Annuities)
        BuildParamChangeDictionaries(Accounts)
        BuildParamChangeDictionaries(Insurances)
        BuildParamChangeDictionaries(IRAs)
        BuildParamChangeDictionaries(Pensions)

    End Sub

    ''' <summary>
    ''' Skips collections that are Nothing or empty, then rebuilds each item's own ParmChanges
    ''' dictionary.
    ''' </summary>
    Private Sub BuildParamChangeDictionaries(ByVal AssetCollection As PlanItem)
        Dim MyObject As PlanItem

        If AssetCollection Is Nothing Then Exit Sub
        If AssetCollection.Count = 0 Then Exit Sub
        For Each MyObject In AssetCollection.theCollection
            BuildParamChangeDictionary(MyObject.ParmChanges)
        Next MyObject
    End Sub

    ''' <summary>
    ''' Turns the parameter change instructions in InstructionCollection into ParamChangeDictionary,
    ''' keyed by effective year, with one ParmChange per year that carries the values in force from
    ''' then on. It starts from a base entry for the plan start year, sorts the instructions by
    ''' year, commits an entry each time the year moves forward, and returns a titled message for a
    ''' year outside the plan or for two differing values of one kind in the same year. A negative
    ''' value, or -1 for the specified living expense, marks a field as not set.
    ''' </summary>
    Public Function BuildParamChangeDictionary(ByVal InstructionCollection As PlanItem) As String
        Dim MyInstruction As PlanItem
        Dim ValidationMsg, ValidationTitle, ChangeType As String
        Dim ParameterChangeDataToAdd As ParmChange
        Dim ParmChangeSubArrayListToSort As ArrayList
        Dim ControlCount As Integer
        Dim IndexCount As Integer

        ValidationMsg = ""
        ValidationTitle = ""
        Try
            ControlCount = 0
            ValidationMsg = ""
            ChangeType = ""
            ParmChangeSubArrayListToSort = New ArrayList
            ParameterChangeDataToAdd = New ParmChange
            ' Instruction years are checked against this end year, which is the plan start year
            ' plus the longest life period.
            LastPlanYear = Parameters.PlanCalculationStartYear + FindLongestLifePeriod(Parameters.PlanCalculationStartYear)


            With InstructionCollection
                ' The plan's own collection starts from the plan-wide rates and always counts as
                ' one parameter. An account-level collection starts from the account's specific
                ' rates and counts only those that are zero or more, so an account with none set
                ' has ParamCount 0.
                If .Parent.ObjectType = "params" Then
                    ParameterChangeDataToAdd.EffectiveYear = Parameters.PlanCalculationStartYear
                    ParameterChangeDataToAdd.EarningsRate = Parameters.YourEstimatedROI
                    ParameterChangeDataToAdd.FederalIncomeTax = Parameters.YourFederalTaxRate
                    ParameterChangeDataToAdd.StateIncomeTax = Parameters.YourStateTaxRate
                    ParameterChangeDataToAdd.CapitalGainsTax = SetTaxAct2003Switch(Parameters.PlanCalculationStartYear, False)
                    ParameterChangeDataToAdd.InflationRate = Parameters.CostOfLivingAdjustment
                    ParameterChangeDataToAdd.LivingExpenseAdjusted = Parameters.PlanYearlyBuyingPower
                    ParameterChangeDataToAdd.IndividualYearlyGiftTaxExclusion = GetYearlyGiftLimit( _
                    Parameters.PlanCalculationStartYear, True)
                    ParameterChangeDataToAdd.IndividualYearlyGiftTaxExclusionLastChangeYear = _
                    Parameters.PlanCalculationStartYear
                    ParameterChangeDataToAdd.ParamCount = 1
                    ValidationTitle = "Error in parameter change instructions for the plan details."
                Else
                    ParameterChangeDataToAdd.EffectiveYear = Parameters.PlanCalculationStartYear
                    ParameterChangeDataToAdd.EarningsRate = .Parent.SpecificROIForThisAccount
                    ParameterChangeDataToAdd.CapitalGainsTax = .Parent.SpecificLongTermTaxRateForThisAccount
                    ' A capital gains rate given for the account marks the entry as overriding the
                    ' plan's rate.
                    If ParameterChangeDataToAdd.CapitalGainsTax >= 0 Then _
                    ParameterChangeDataToAdd.CapitalGainsTaxOverride = True
                    ParameterChangeDataToAdd.FederalIncomeTax = .Parent.SpecificFedTaxRateForThisAccount
                    ParameterChangeDataToAdd.StateIncomeTax = .Parent.SpecificStateTaxRateForThisAccount

                    If ParameterChangeDataToAdd.EarningsRate >= 0 Then
                        ControlCount += 1
                    End If
                    If ParameterChangeDataToAdd.CapitalGainsTax >= 0 Then
                        ControlCount += 1
                    End If
                    If ParameterChangeDataToAdd.FederalIncomeTax >= 0 Then
                        ControlCount += 1
                    End If
                    If ParameterChangeDataToAdd.StateIncomeTax >= 0 Then
                        ControlCount += 1
                    End If
                    ParameterChangeDataToAdd.ParamCount = ControlCount
                    ValidationTitle = "Error in parameter change instructions for " & .Parent.Title & "."
                End If

                ' The dictionary is reused and cleared, so entries from any earlier build never
                ' survive a rebuild.
                If .ParamChangeDictionary Is Nothing Then
                    .ParamChangeDictionary = New Dictionary(Of Integer, ParmChange)
                Else
                    .ParamChangeDictionary.Clear()
                End If

                For Each MyInstruction In .theCollection()
                    ' Instructions flagged IgnoreNow are left out entirely, as if they did not
                    ' exist.
                    If MyInstruction.IgnoreNow Then
                        GoTo NextMyInstruction
                    Else
                        ParmChangeSubArrayListToSort.Add(MyInstruction)
                    End If
NextMyInstruction:
                Next MyInstruction

                ' With no active instructions, only the base entry is stored, and only when it
                ' carries at least one value, so an account with no specific rates ends with an
                ' empty dictionary.
                If ParmChangeSubArrayListToSort.Count = 0 Then
                    'if there are no next-action instructions then just add the standards
                    If ParameterChangeDataToAdd.ParamCount <> 0 Then _
                    .ParamChangeDictionary.Add(ParameterChangeDataToAdd.EffectiveYear, ParameterChangeDataToAdd)
                    Return ""
                End If

                '******************************************************************
                'sort to make sure instructions are in date order for correct
                'treatment of changes in efective Earnings Rate.

                CurrentSortTarget = SortTarget.PARAMETERCHANGEDATE
                ' CurrentSortTarget is a shared setting, switched to the parameter change date
                ' only for this Sort and reset straight after it.
                ParmChangeSubArrayListToSort.Sort()
                CurrentSortTarget = SortTarget.NOTARGET

                For IndexCount = 0 To ParmChangeSubArrayListToSort.Count - 1
                    ' Because the list is sorted, the first instruction before the start year or
                    ' after LastPlanYear stops the build; entries already committed stay in the
                    ' dictionary.
                    If ParameterChangeDataToAdd.EffectiveYear > _
                    ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeEffectiveYear Then
                        ValidationMsg = "The effective year of " & CStr(ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeEffectiveYear) & _
                        " is before the plan's calculation start year."
                        GoTo ReturnPoint
                    End If
                    If LastPlanYear < ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeEffectiveYear Then
                        ValidationMsg = "The effective year of " & CStr(ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeEffectiveYear) & _
                        " is past the plan's calculation end year."
                        GoTo ReturnPoint
                    End If
                    ' A later year closes the entry being built: it is stored if it holds any
                    ' value, and a fresh ParmChange is started for the new year. The sort
                    ' guarantees each year is added only once.
                    If ParameterChangeDataToAdd.EffectiveYear < ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeEffectiveYear Then
                        If ParameterChangeDataToAdd.ParamCount <> 0 Then
                            .ParamChangeDictionary.Add(ParameterChangeDataToAdd.EffectiveYear, ParameterChangeDataToAdd)
                        End If
                        ParameterChangeDataToAdd = New ParmChange
                        ParameterChangeDataToAdd.EffectiveYear = CInt(ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeEffectiveYear)
                    End If
                    ' The else branch runs only for the first instruction when it falls in the
                    ' plan start year; it overwrites the base values. Every later instruction,
                    ' including a second one in the start year, goes through the conflict test.
                    If Parameters.PlanCalculationStartYear <> ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeEffectiveYear OrElse IndexCount > 0 Then
                        'if effectiveyear is other than the original year then test for changes for Earnings Rate, Federal Income Tax,
                        'State income Tax and Inflation
                        If ParameterChangeDataToAdd.EarningsRate >= 0 AndAlso _
                        ParameterChangeDataToAdd.EarningsRate <> ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeEarningsRate AndAlso _
                        ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeEarningsRate >= 0 Then ChangeType = "ROI"
                        If ParameterChangeDataToAdd.FederalIncomeTax >= 0 AndAlso _
                        ParameterChangeDataToAdd.FederalIncomeTax <> ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeFederalIncomeTax AndAlso _
                        ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeFederalIncomeTax >= 0 Then ChangeType = "Federal Tax"
                        If ParameterChangeDataToAdd.StateIncomeTax >= 0 AndAlso _
                        ParameterChangeDataToAdd.StateIncomeTax <> ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeStateIncomeTax AndAlso _
                        ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeStateIncomeTax >= 0 Then ChangeType = "State Tax"
                        If ParameterChangeDataToAdd.InflationRate >= 0 AndAlso _
                        ParameterChangeDataToAdd.InflationRate <> ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeInflationRate AndAlso _
                        ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeInflationRate >= 0 Then ChangeType = "COLA"
                        If ParameterChangeDataToAdd.CapitalGainsTax >= 0 AndAlso _
                        ParameterChangeDataToAdd.CapitalGainsTax <> ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeCapitalGainsTax AndAlso _
                        ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeCapitalGainsTax >= 0 Then ChangeType = "Capital Gains Tax"
                        If ParameterChangeDataToAdd.LivingExpenseSpecified <> -1 AndAlso _
                        ParameterChangeDataToAdd.LivingExpenseSpecified <> ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeLivingExpenseSpecified AndAlso _
                        ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeLivingExpenseSpecified <> -1 Then ChangeType = "Specified Living Expense"
                        If ParameterChangeDataToAdd.LivingExpenseChangeFactor >= 0 AndAlso _
                        ParameterChangeDataToAdd.LivingExpenseChangeFactor <> ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeLivingExpenseChangeFactor AndAlso _
                        ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeLivingExpenseChangeFactor >= 0 Then ChangeType = "Living Expense Change Factor"
                        If ParameterChangeDataToAdd.IndividualYearlyGiftTaxExclusion >= 0 AndAlso _
                        ParameterChangeDataToAdd.IndividualYearlyGiftTaxExclusion <> ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeIndividualYearlyGiftTaxExclusion AndAlso _
                        ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeIndividualYearlyGiftTaxExclusion >= 0 Then ChangeType = "Individual Yearly Gift Tax Exclusion"
                        If ParameterChangeDataToAdd.LifeTimeGiftTaxExclusion >= 0 AndAlso _
                        ParameterChangeDataToAdd.LifeTimeGiftTaxExclusion <> ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeLifeTimeGiftTaxExclusion AndAlso _
                        ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeLifeTimeGiftTaxExclusion >= 0 Then ChangeType = "Life Time Gift Tax Exclusion"
                        ' ChangeType is never cleared, but any non-empty value returns at once, so
                        ' it cannot carry over to the next instruction.
                        If ChangeType.Length > 0 Then
                            'we have more than one of an exact type on a date so complain about duplicate dates
                            ValidationMsg = "Conflicting parameter change specifications for " & ControlChars.Quote & ChangeType & ControlChars.Quote & " in year " & _
                            CStr(ParameterChangeDataToAdd.EffectiveYear) & "."
                            GoTo ReturnPoint
                        End If
                        ' With no conflict, the instruction fills only the fields still unset in
                        ' the current year's entry, so the values already present are kept.
                        If ParameterChangeDataToAdd.EarningsRate < 0 Then
                            ParameterChangeDataToAdd.EarningsRate = CDec(ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeEarningsRate)
                        End If
                        If ParameterChangeDataToAdd.FederalIncomeTax < 0 Then
                            ParameterChangeDataToAdd.FederalIncomeTax = CDec(ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeFederalIncomeTax)
                        End If
                        If ParameterChangeDataToAdd.StateIncomeTax < 0 Then
                            ParameterChangeDataToAdd.StateIncomeTax = CDec(ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeStateIncomeTax)
                        End If
                        If ParameterChangeDataToAdd.InflationRate < 0 Then
                            ParameterChangeDataToAdd.InflationRate = CDec(ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeInflationRate)
                        End If
                        If ParameterChangeDataToAdd.CapitalGainsTax < 0 Then
                            ParameterChangeDataToAdd.CapitalGainsTax = CDec(ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeCapitalGainsTax)
                        End If
                        If ParameterChangeDataToAdd.LivingExpenseSpecified = -1 Then
                            ParameterChangeDataToAdd.LivingExpenseSpecified = CDec(ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeLivingExpenseSpecified)
                        End If
                        If ParameterChangeDataToAdd.LivingExpenseChangeFactor < 0 Then
                            ParameterChangeDataToAdd.LivingExpenseChangeFactor = CDec(ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeLivingExpenseChangeFactor)
                        End If
                    Else
                        ' Example: plan start 2010 and one instruction in 2010 with an earnings
                        ' rate of 0.07; this branch replaces the base rate, and ReturnPoint stores
                        ' the entry under 2010.
                        If ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeEarningsRate >= 0 Then _
                        ParameterChangeDataToAdd.EarningsRate = CDec(ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeEarningsRate)

                        If ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeFederalIncomeTax >= 0 Then _
                        ParameterChangeDataToAdd.FederalIncomeTax = CDec(ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeFederalIncomeTax)

                        If ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeStateIncomeTax >= 0 Then _
                        ParameterChangeDataToAdd.StateIncomeTax = CDec(ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeStateIncomeTax)

                        If ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeInflationRate >= 0 Then _
                        ParameterChangeDataToAdd.InflationRate = CDec(ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeInflationRate)

                        If ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeCapitalGainsTax >= 0 Then _
                        ParameterChangeDataToAdd.CapitalGainsTax = CDec(ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeCapitalGainsTax)

                        If ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeLivingExpenseSpecified <> -1 Then _
                        ParameterChangeDataToAdd.LivingExpenseSpecified = CDec(ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeLivingExpenseSpecified)

                        If ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeLivingExpenseChangeFactor >= 0 Then _
                        ParameterChangeDataToAdd.LivingExpenseChangeFactor = CDec(ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeLivingExpenseChangeFactor)
                    End If
                    ' Reset is taken from whichever instruction for the year was processed last.
                    ParameterChangeDataToAdd.Reset = CBool(ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeReset)

                    ' This runs after either branch, so a capital gains rate from any instruction
                    ' replaces the entry's rate and sets the override flag.
                    If ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeCapitalGainsTax >= 0 Then
                        ParameterChangeDataToAdd.CapitalGainsTax = CDec(ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeCapitalGainsTax)
                        ParameterChangeDataToAdd.CapitalGainsTaxOverride = True
                    End If

                    ' The gift exclusion values are also copied from any instruction that gives
                    ' them, after the conflict test has compared them.
                    If ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeIndividualYearlyGiftTaxExclusion >= 0 Then _
                        ParameterChangeDataToAdd.IndividualYearlyGiftTaxExclusion = CDec(ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeIndividualYearlyGiftTaxExclusion)

                    If ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeLifeTimeGiftTaxExclusion >= 0 Then _
                        ParameterChangeDataToAdd.LifeTimeGiftTaxExclusion = CDec(ParmChangeSubArrayListToSort.Item(IndexCount).ParmChangeLifeTimeGiftTaxExclusion)


                Next

' On failure the message is prefixed with the title chosen above; on success the last open entry
' is stored, since the loop only stores an entry when a later year begins.
ReturnPoint:    If ValidationMsg.Length > 0 Then
                    ValidationMsg = ValidationTitle & ControlChars.CrLf & ControlChars.CrLf & ValidationMsg
                Else
                    .ParamChangeDictionary.Add(ParameterChangeDataToAdd.EffectiveYear, ParameterChangeDataToAdd)
                End If
            End With

        Catch ex As Exception
            ' An exception is shown to the user and the method returns "", which callers read as
            ' success.
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & ControlChars.CrLf & ControlChars.CrLf & _
            "1. BuildParamChangeDictionary", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
            ValidationMsg = ""
        End Try

        Return ValidationMsg

    End Function

    ''' <summary>
    ''' Fills MergedParamChangeDictionary on AcctObject with one ParmChange for each year from the
    ''' plan start year to LastPlanYear. Running objects move year by year: the entry for the start
    ''' year is cloned, and the entry for each later year is applied with Revise, so values carry on
    ''' until a later entry changes them. Each year's merged object is a new instance, so stored
    ''' entries do not share state with the running objects.
    ''' </summary>
    Public Sub MergeParamChangeDictionaries(ByRef AcctObject As PlanItem)
        Dim MyYear, PlanFirstYear As Integer
        Dim TempParmChangeObject As ParmChange
        Dim ParmChangePlanObject As ParmChange
        Dim MergedParmChangeObject As ParmChange
        Dim ParmChangePlanCollection As Dictionary(Of Integer, ParmChange)
        Dim AcctParmChangeCollection As Dictionary(Of Integer, ParmChange)

        Try
            TempParmChangeObject = New ParmChange
            ParmChangePlanObject = New ParmChange
            ' The plan-level instruction dictionary is taken from ParametersCollection.Item(1), so
            ' BuildParamChangeDictionary must have run for the plan first.
            PlanFirstYear = ParametersCollection.Item(1).PlanCalculationStartYear
            ParmChangePlanCollection = ParametersCollection.Item(1).ParmChanges.ParamChangeDictionary

            ' Cleared rather than replaced when present, so any reference already held, such as
            ' ThePlanDefaultDictionary, sees the rebuilt contents.
            If AcctObject.ParmChanges.MergedParamChangeDictionary Is Nothing Then
                AcctObject.ParmChanges.MergedParamChangeDictionary = New Dictionary(Of Integer, ParmChange)
            Else
                AcctObject.ParmChanges.MergedParamChangeDictionary.Clear()
            End If

            LastPlanYear = Parameters.PlanCalculationStartYear + FindLongestLifePeriod(Parameters.PlanCalculationStartYear)

            AcctParmChangeCollection = AcctObject.ParmChanges.ParamChangeDictionary

            'fills the merged collection with parameter change data
            For MyYear = Parameters.PlanCalculationStartYear To LastPlanYear
                MergedParmChangeObject = New ParmChange
                ' The plan object has only one source, so its merged entry is just the running
                ' plan values for that year.
                If AcctObject.ObjectType = "params" Then
                    If AcctParmChangeCollection.ContainsKey(MyYear) Then
                        If MyYear = Parameters.PlanCalculationStartYear Then
                            TempParmChangeObject.Clone(AcctParmChangeCollection(MyYear), False)
                        Else
                            TempParmChangeObject.Revise(AcctParmChangeCollection(MyYear), True)
                        End If
                    Else
                        ' A year with no entry keeps the running values, with only the effective
                        ' year moved on.
                        TempParmChangeObject.EffectiveYear = MyYear
                        TempParmChangeObject.Clone(TempParmChangeObject, True)
                    End If
                    MergedParmChangeObject.Clone(TempParmChangeObject, False)
                Else
                    ' For an account, the running account values and the running plan values move
                    ' forward separately, each using its own dictionary.
                    If AcctParmChangeCollection.ContainsKey(MyYear) AndAlso ParmChangePlanCollection.ContainsKey(MyYear) Then
                        If MyYear = Parameters.PlanCalculationStartYear Then
                            TempParmChangeObject.Clone(AcctParmChangeCollection(MyYear), False)
                            ParmChangePlanObject.Clone(ParmChangePlanCollection(MyYear), False)
                        Else
                            TempParmChangeObject.Revise(AcctParmChangeCollection(MyYear), True)
                            ParmChangePlanObject.Revise(ParmChangePlanCollection(MyYear), True)
                        End If
                    ElseIf AcctParmChangeCollection.ContainsKey(MyYear) Then
                        If MyYear = Parameters.PlanCalculationStartYear Then
                            TempParmChangeObject.Clone(AcctParmChangeCollection(MyYear), False)
                        Else
                            TempParmChangeObject.Revise(AcctParmChangeCollection(MyYear), True)
                        End If
                        ParmChangePlanObject.EffectiveYear = MyYear
                        ParmChangePlanObject.Clone(ParmChangePlanObject, True)
                    ElseIf ParmChangePlanCollection.ContainsKey(MyYear) Then
                        If MyYear = Parameters.PlanCalculationStartYear Then
                            ParmChangePlanObject.Clone(ParmChangePlanCollection(MyYear), False)
                        Else
                            ParmChangePlanObject.Revise(ParmChangePlanCollection(MyYear), True)
                        End If
                        TempParmChangeObject.EffectiveYear = MyYear
                        TempParmChangeObject.Clone(TempParmChangeObject, True)
                    Else
                        TempParmChangeObject.EffectiveYear = MyYear
                        TempParmChangeObject.Clone(TempParmChangeObject, True)
                        ParmChangePlanObject.EffectiveYear = MyYear
                        ParmChangePlanObject.Clone(ParmChangePlanObject, True)
                    End If

                    ' The plan values are cloned first and then revised with the account's values,
                    ' so the account's entry is applied last.
                    MergedParmChangeObject.Clone(ParmChangePlanObject, False)
                    MergedParmChangeObject.Revise(TempParmChangeObject, False)
                End If

                AcctObject.ParmChanges.MergedParamChangeDictionary.Add(MergedParmChangeObject.EffectiveYear, MergedParmChangeObject)
            Next MyYear
            ' Reset on every merge, including when an account is merged.
            ThePlanDefaultDictionary = Parameters.ParmChanges.MergedParamChangeDictionary
            AcctParmChangeCollection = Nothing

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & ControlChars.CrLf & ControlChars.CrLf & _
            "1. MergeParamChangeDictionary", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the merged ParmChange for CurrentYear. A year outside the merged range, or an item
    ''' that was never merged, makes the indexer throw; that is shown to the user and Nothing is
    ''' returned.
    ''' </summary>
    Public Function GetThisYearsParamData(ByVal CurrentYear As Integer, ByVal AcctObject As PlanItem) As ParmChange
        Dim ThisYearsParmData As ParmChange

        Try
            ThisYearsParmData = AcctObject.ParmChanges.MergedParamChangeDictionary(CurrentYear)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & ControlChars.CrLf & ControlChars.CrLf & _
            "1. GetThisYearsParamData", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
            ThisYearsParmData = Nothing
        End Try

        Return ThisYearsParmData

    End Function

    ''' <summary>
    ''' Returns True as soon as any annuity, account, IRA or insurance item has a specific SD above
    ''' zero. Pensions are not in this list, and a Function that reaches its end without Return
    ''' gives False.
    ''' </summary>
    Public Function TestAllForSpecificSDForAccountROI() As Boolean
        If TestForSpecificSDForAccountROI(Annuities) Then _
        Return True
        If TestForSpecificSDForAccountROI(Accounts) Then _
        Return True
        If TestForSpecificSDForAccountROI(IRAs) Then _
        Return True
        If TestForSpecificSDForAccountROI(Insurances) Then _
        Return True
    End Function

    ''' <summary>
    ''' Stops at the first item with a positive SD; if none has one, the Function returns its
    ''' default, False.
    ''' </summary>
    Private Function TestForSpecificSDForAccountROI(ByVal myCollection As PlanItem) As Boolean
        Dim AccountObject As PlanItem
        Dim MyObject As PlanItem

        For Each MyObject In myCollection.theCollection
            AccountObject = MyObject
            With AccountObject
                If .SpecificSDForThisAccountROI > 0 Then Return True
            End With
        Next
    End Function

    ''' <summary>
    ''' Writes titles and keys with Debug.Print, which only produces output in a debug build. With
    ''' no argument it lists the accounts.
    ''' </summary>
    Public Sub TestCollectionObjects(Optional ByRef Collection1 As PlanItem = Nothing)

        If Collection1 Is Nothing Then Collection1 = Accounts

        ' A "collection" object has its items listed directly; any other object has each item's
        ' five instruction collections listed in turn.
        If Collection1.ObjectType = "collection" Then
            For Each MyObject As PlanItem In Collection1.theCollection
                With MyObject
                    Debug.Print("Title=" + .Title + ", Key=" + .Key)
                End With
            Next MyObject
        Else
            Dim theAccount As PlanItem
            Dim theAssetsBeneficiary As PlanItem
            Dim theAssetsPayin As PlanItem
            Dim theAssetsPayout As PlanItem
            Dim theAssetsTransfer As PlanItem
            Dim theAssetsDeposit As PlanItem
            Dim theAsset As PlanItem

            For Each MyObject As PlanItem In Collection1.theCollection
                theAsset = MyObject
                With theAsset
                    theAssetsBeneficiary = .Beneficiaries
                    For Each MyObject2 As PlanItem In theAssetsBeneficiary.theCollection
                        theAccount = MyObject2
                        With theAccount
                            Debug.Print("Title=" + .Title + ", Key=" + .Key)
                        End With
                        theAccount = Nothing
                    Next
                    theAssetsPayin = .Payins
                    For Each MyObject2 As PlanItem In theAssetsPayin.theCollection
                        theAccount = MyObject2
                        With theAccount
                            Debug.Print("Title=" + .Title + ", Key=" + .Key)
                        End With
                        theAccount = Nothing
                    Next
                    theAssetsPayout = .Payouts
                    For Each MyObject2 As PlanItem In theAssetsPayout.theCollection
                        theAccount = MyObject2
                        With theAccount
                            Debug.Print("Title=" + .Title + ", Key=" + .Key)
                        End With
                        theAccount = Nothing
                    Next
                    theAssetsTransfer = .Transfers
                    For Each MyObject2 As PlanItem In theAssetsTransfer.theCollection
                        theAccount = MyObject2
                        With theAccount
                            Debug.Print("Title=" + .Title + ", Key=" + .Key)
                        End With
                        theAccount = Nothing
                    Next
                    theAssetsDeposit = .Deposits
                    For Each MyObject2 As PlanItem In theAssetsDeposit.theCollection
                        theAccount = MyObject2
                        With theAccount
                            Debug.Print("Title=" + .Title + ", Key=" + .Key)
                        End With
                        theAccount = Nothing
                    Next
                    theAsset = Nothing
                End With
            Next MyObject
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the empty plan skeleton: the parameter collection with its single Parameters item,
    ''' a new Summary, and the six asset collections. Assets receives the collections in this order,
    ''' which is the order TitleIsUnique walks them.
    ''' </summary>
    Private Sub CreateStaticObjects()

        ParametersCollection = New PlanItem("params", True)
        Parameters = ParametersCollection.AddNewItem(Nothing)

        Summary = New PlanItem("summary", False)

        'this defines the basic structure of the plan records in the eventlog file
        Assets = New PlanItem("assetcollection", True)
        Persons = New PlanItem("person", True)
        Annuities = New PlanItem("annuity", True)
        Accounts = New PlanItem("account", True)
        Insurances = New PlanItem("insurance", True)
        IRAs = New PlanItem("ira", True)
        Pensions = New PlanItem("pension", True)

        Assets.AddNewItem(Persons)
        Assets.AddNewItem(Annuities)
        Assets.AddNewItem(Accounts)
        Assets.AddNewItem(Insurances)
        Assets.AddNewItem(IRAs)
        Assets.AddNewItem(Pensions)
        Assets.AddNewItem(ParametersCollection)

    End Sub

    ''' <summary>
    ''' Clears every collection and its instruction sub-collections, sets the module fields to
    ''' Nothing, and then calls CreateStaticObjects so the fields again point to a fresh, empty
    ''' tree.
    ''' </summary>
    Friend Sub RemoveAllObjects()

        ' Because this handler sits in the caller, an error inside one of the helper calls
        ' abandons the rest of that helper and resumes at the next statement here.
        On Error Resume Next
        ' Instruction sub-collections are cleared before the collection that owns them, because
        ' RemoveObjects leaves no way to reach them afterwards.
        RemoveChildObjects(ParametersCollection)
        RemoveObjects(ParametersCollection)
        ParametersCollection = Nothing
        RemoveChildObjects(Persons)
        RemoveObjects(Persons)
        Persons = Nothing
        RemoveChildObjects(Annuities)
        RemoveObjects(Annuities)
        Annuities = Nothing
        RemoveChildObjects(Accounts)
        RemoveObjects(Accounts)
        Accounts = Nothing
        RemoveChildObjects(Insurances)
        RemoveObjects(Insurances)
        Insurances = Nothing
        RemoveChildObjects(IRAs)
        RemoveObjects(IRAs)
        IRAs = Nothing
        RemoveChildObjects(Pensions)
        RemoveObjects(Pensions)
        Pensions = Nothing

        RemoveObjects(Assets)
        Assets = Nothing

        CreateStaticObjects()

    End Sub

    ''' <summary>
    ''' For each item in the collection, clears each of its five instruction collections and sets
    ''' those properties to Nothing.
    ''' </summary>
    Private Sub RemoveChildObjects(ByRef Collection1 As PlanItem)
        Dim MyObject As PlanItem
        Dim ChildObject As PlanItem
        Dim ParentCollection As PlanItem

        If Collection1 Is Nothing Then Exit Sub

        For Each MyObject In Collection1.theCollection
            ParentCollection = MyObject
            With ParentCollection
                ChildObject = .Beneficiaries
                RemoveObjects(ChildObject)
                .Beneficiaries = Nothing
                ChildObject = .Payins
                RemoveObjects(ChildObject)
                .Payins = Nothing
                ChildObject = .Payouts
                RemoveObjects(ChildObject)
                .Payouts = Nothing
                ChildObject = .Transfers
                RemoveObjects(ChildObject)
                .Transfers = Nothing
                ChildObject = .Deposits
                RemoveObjects(ChildObject)
                .Deposits = Nothing
            End With
        Next MyObject
    End Sub

    ''' <summary>
    ''' Clears the collection and, since the parameter is ByRef, sets the caller's own variable to
    ''' Nothing.
    ''' </summary>
    Private Sub RemoveObjects(ByRef Collection3 As PlanItem)
        If Collection3 Is Nothing Then Exit Sub

        Collection3.Clear()
        Collection3 = Nothing
    End Sub

    ''' <summary>
    ''' Instruction types are the six that hang under an account; the rest, such as accounts and
    ''' persons, give False.
    ''' </summary>
    Friend Function IsInstructionObject(ByVal ForecasterObject As PlanItem) As Boolean
        Dim ObjectType As String
        ObjectType = ForecasterObject.ObjectType
        Select Case ObjectType
            Case "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange"
                Return True
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Refresh repaints the form first, so the line drawn through CreateGraphics is not wiped
    ''' straight away; it is not kept, and the next repaint of the form removes it.
    ''' </summary>
    Friend Sub DrawLineOnForm(ByVal theForm As Form, ByVal x1 As Single, ByVal y1 As Single, _
ByVal x2 As Single, ByVal y2 As Single)
        Using myBrush As Brush = New SolidBrush(Color.Black)
            Using myPen As Pen = New Pen(myBrush, 3)
                Using MyGraphics As Graphics = theForm.CreateGraphics()
                    theForm.Refresh()
                    MyGraphics.DrawLine(myPen, x1, y1, x2, y2)
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Removes the object from its parent by Key and returns the parent, or Nothing when there is
    ''' no parent.
    ''' </summary>
    Friend Function RemoveThisObject(ByVal ThisObject As PlanItem) As PlanItem
        If ThisObject.HasParent = True Then
            ThisObject.Parent.Remove(ThisObject.Key)
            Return ThisObject.Parent
        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' A plan counts as untouched only when all six asset collections are empty and the parameters
    ''' item has no payout start year above zero.
    ''' </summary>
    Friend Function IsVirginPlan() As Boolean
        If Persons.Count > 0 Then Return False
        If Annuities.Count > 0 Then Return False
        If Accounts.Count > 0 Then Return False
        If Insurances.Count > 0 Then Return False
        If IRAs.Count > 0 Then Return False
        If Pensions.Count > 0 Then Return False
        If ParametersCollection.Count > 0 AndAlso ParametersCollection.Item(1).PlanPayoutStartYear > 0 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Hides, disables and clears the text of every button, then sets up the first
    ''' ToolStripButtonCount buttons for CallingObject. Each visible button gets CallingObject in
    ''' its Tag. The first two take their text and images from the object; indexes 2 to 7 are the
    ''' fixed instruction buttons, in this order.
    ''' </summary>
    Friend Sub SetupToolStripButtons(ByRef CallingObject As PlanItem, ByRef myToolStrip As ToolStrip)
        Dim MyToolStripItemIndex As Integer
        Dim NewtoolStripItem As ToolStripItem

        'clear the items collection
        For MyToolStripItemIndex = 0 To myToolStrip.Items.Count - 1
            With myToolStrip.Items.Item(MyToolStripItemIndex)
                .Visible = False
                .Enabled = False
                .Text = ""
            End With
        Next

        For MyToolStripItemIndex = 0 To CallingObject.ToolStripButtonCount - 1
            NewtoolStripItem = myToolStrip.Items.Item(MyToolStripItemIndex)
            With NewtoolStripItem
                .Tag = CallingObject
                .Visible = True
                .Enabled = True
                .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                .TextImageRelation = TextImageRelation.ImageAboveText
                ' Short button text is centred under the image; otherwise both image and text are
                ' aligned to the left.
                If CallingObject.ToolStripButtonShortText Then
                    .ImageAlign = ContentAlignment.TopCenter
                    .TextAlign = ContentAlignment.BottomCenter
                Else
                    .ImageAlign = ContentAlignment.TopLeft
                    .TextAlign = ContentAlignment.BottomLeft
                End If


                Select Case MyToolStripItemIndex
                    Case 0
                        .ToolTipText = CallingObject.ToolTipText1
                        .Text = CallingObject.ToolStripButtonText1
                        .Image = CallingObject.ToolStripButtonImage1
                    Case 1
                        .ToolTipText = CallingObject.ToolTipText2
                        .Text = CallingObject.ToolStripButtonText2
                        .Image = CallingObject.ToolStripButtonImage2
                    Case 2
                        .ToolTipText = ("Add A Deposit Instruction")
                        .Text = ("Deposit")
                        .Image = My.Resources.Deposit36
                    Case 3
                        .ToolTipText = ("Add A Withdrawal Instruction")
                        .Text = ("Wthdrw")
                        .Image = My.Resources.Withdrawal36
                    Case 4
                        .ToolTipText = ("Add A Transfer Instruction")
                        .Text = ("Xfer")
                        .Image = My.Resources.Transfer36
                    Case 5
                        .ToolTipText = ("Add A Cost Instruction")
                        .Text = ("Cost")
                        .Image = My.Resources.Cost36
                    Case 6
                        .ToolTipText = ("Add A Beneficiary Instruction")
                        .Text = ("Bnfcry")
                        .Image = My.Resources.Beneficiary36
                    Case 7
                        .ToolTipText = ("Add A Parameter Change Instruction")
                        .Text = ("ParmChg")
                        .Image = My.Resources.parameterchange36
                End Select
            End With
        Next

    End Sub

    ''' <summary>
    ''' Checks, ignoring case, whether any other item in any collection under Assets, including
    ''' persons and parameters, already has this title. The item being edited is skipped by
    ''' ObjectIDStamp, so keeping its own title passes.
    ''' </summary>
    Public Function TitleIsUnique(ByVal myObject As PlanItem, ByVal TheTitle As String) As Boolean
        Dim MyObject2 As PlanItem
        Dim AssetObject As PlanItem
        Dim TempTitle As String

        TempTitle = LCase(TheTitle)
        For Each MyObject2 In Assets.theCollection
            With MyObject2
                For Each AssetObject In .theCollection
                    With AssetObject
                        If .ObjectIDStamp <> myObject.ObjectIDStamp Then
                            If LCase(.Title) = TempTitle Then Return False
                        End If
                    End With
                Next
            End With
        Next
        Return True
    End Function

    ''' <summary>
    ''' Looks an object up by title. Two fixed titles return the shared result objects; any other
    ''' title is searched, ignoring case, in persons, accounts, IRAs, annuities, insurances and
    ''' pensions in that order, so a title found in more than one collection returns the earlier
    ''' one.
    ''' </summary>
    Public Function ReturnNamedObject(ByVal TheTitle As String) As PlanItem
        Dim ListCollection As PlanItem
        Dim ReturnObject As PlanItem

        ' Or evaluates both comparisons, which has no effect here since neither has side effects.
        If TheTitle = ("Estate Planning Results") Or TheTitle = ("Combined Yearly Results") Then
            'test for the one search of names of special plan results object
            PlanResults.Title = TheTitle
            Return PlanResults

        ElseIf TheTitle = ("Monte Carlo Simulation") Then

            'test for special object created when user requests a monte carlo simulation
            Return MonteCarloResults

        Else

            ListCollection = Persons
            ReturnObject = CheckCollectionForNamedObject(ListCollection, TheTitle)
            If ReturnObject IsNot Nothing Then
                Return ReturnObject
            Else
                ListCollection = Accounts
                ReturnObject = CheckCollectionForNamedObject(ListCollection, TheTitle)
                If ReturnObject IsNot Nothing Then
                    Return ReturnObject
                Else
                    ListCollection = IRAs
                    ReturnObject = CheckCollectionForNamedObject(ListCollection, TheTitle)
                    If ReturnObject IsNot Nothing Then
                        Return ReturnObject
                    Else
                        ListCollection = Annuities
                        ReturnObject = CheckCollectionForNamedObject(ListCollection, TheTitle)
                        If ReturnObject IsNot Nothing Then
                            Return ReturnObject
                        Else
                            ListCollection = Insurances
                            ReturnObject = CheckCollectionForNamedObject(ListCollection, TheTitle)
                            If ReturnObject IsNot Nothing Then
                                Return ReturnObject
                            Else
                                ListCollection = Pensions
                                ReturnObject = CheckCollectionForNamedObject(ListCollection, TheTitle)
                                If ReturnObject IsNot Nothing Then
                                    Return ReturnObject
                                Else
                                    Return Nothing
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns the first item whose title matches, ignoring case, or Nothing for a missing or empty
    ''' collection or when there is no match.
    ''' </summary>
    Public Function CheckCollectionForNamedObject(ByRef coll1 As PlanItem, ByVal TheTitle As String) As PlanItem
        Dim Object1 As PlanItem
        Dim testTitle As String

        If coll1 Is Nothing Then
            Return Nothing
        End If
        If coll1.Count = 0 Then
            Return Nothing
        End If
        testTitle = LCase(TheTitle)
        For Each Object1 In coll1.theCollection
            If LCase(Object1.Title) = testTitle Then Return Object1
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Flags, and reports to the user, any item with a joint owner where either owner is "Third
    ''' Party". With no joint owner, a third-party owner alone is accepted.
    ''' </summary>
    Public Function ThirdPartyOwnerError(ByVal myObject As PlanItem) As Boolean
        Dim ErrMsg As String
        ErrMsg = ""

        If Len(myObject.InitialJointOwner) > 0 AndAlso _
        (myObject.InitialOwner = "Third Party" OrElse _
        myObject.InitialJointOwner = "Third Party") Then
            ErrMsg = "Joint owners must be persons, not a third party. " & _
            "Please correct owners of " & ControlChars.Quote & myObject.Title & ControlChars.Quote
            ShowMsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Builds the OwnerDetails for an item by following owner titles upward until it reaches a
    ''' person, an irrevocable trust account or an accepted third party, then resolves any joint
    ''' owner the same way. The result is cached on SubjectObject. A failed search throws
    ''' ForecasterException and caches nothing, so the next call searches again.
    ''' </summary>
    Public Function ReturnOwnerDetailObject( _
    ByVal SubjectObject As PlanItem, _
    Optional ByVal JointOwnersMustBePersons As Boolean = True) _
    As OwnerDetails

        Dim ParentObject As PlanItem
        Dim ExaminedObject As PlanItem = Nothing

        Dim PointerTitle As String = ""
        Dim SourceTitle As String = ""
        Dim OwnerDetailsObject As OwnerDetails = Nothing
        Dim StopPointer As Boolean
        Dim MyOwnerDetailsObject As OwnerDetails
        Dim SearchString As String

        ' A cached result has only its dead flags refreshed from the owner objects; all other
        ' owner details stay as first resolved.
        If SubjectObject.OwnerDetailsObject IsNot Nothing Then
            ' we have already been here so the details object has been constructed
            OwnerDetailsObject = SubjectObject.OwnerDetailsObject
            If OwnerDetailsObject.OwnerIsAPerson Then OwnerDetailsObject.OwnerDead = OwnerDetailsObject.OwnerObject.Dead
            If OwnerDetailsObject.JointOwnerIsAPerson Then OwnerDetailsObject.JointOwnerDead = OwnerDetailsObject.JointOwnerObject.Dead
            Return OwnerDetailsObject
        Else
            OwnerDetailsObject = New OwnerDetails
            MyOwnerDetailsObject = OwnerDetailsObject

            'first isolate the real owner of the Account Object. Of course if the owner is a third party then we are done

            'set a flag if the object is an insurance policy so we will know how to handle the joint owner if there is one
            If SubjectObject.ObjectType = ("insurance") Then MyOwnerDetailsObject.ObjectIsInsurancePolicy = True

            ParentObject = SubjectObject
            StopPointer = False

            ' Each pass reads the owner fields of the object reached so far, which is the subject
            ' itself on the first pass, so an account owned by another account climbs one more
            ' level.
            Do
                'if the object is a person then no tree climbing is required
                If SubjectObject.ObjectType = ("person") Then
                    ' A person subject looks up its own title, finds itself and stops on the
                    ' person branch; PointerTitle stays empty, so no joint owner is resolved.
                    SearchString = ParentObject.Title
                Else
                    PointerTitle = ParentObject.JointOwner
                    SourceTitle = ParentObject.Title
                    ExaminedObject = ParentObject
                    ' The current beneficial owner, when set, takes the place of the recorded
                    ' owner.
                    SearchString = ParentObject.CurrentBeneficialOwner
                    If Len(SearchString) = 0 Then SearchString = ParentObject.Owner
                End If

                'if the situation calls for a joint owner situtation then make sure we test for Third party
                'because a third party does not have a joint owner.
                'by definition the owner-pointer connection is always established in the Owner String-Key
                'so a Key needs to be found for each string

                If (Len(PointerTitle) = Nothing) OrElse (JointOwnersMustBePersons = False) Then
                    If SearchString = ("Third Party") Then
                        MyOwnerDetailsObject.OwnerTitle = (ParentObject.Title)
                        MyOwnerDetailsObject.OwnerPersonName = (ParentObject.Title)
                        MyOwnerDetailsObject.OwnerIs3rdParty = True

                        MyOwnerDetailsObject.OwnerObject = ParentObject
                        Exit Do
                    End If
                End If

                ' SourceTitle keeps the last object examined, so a failure message can name the
                ' intermediate owner.
                SourceTitle = ParentObject.Title
                If SearchString = ("Third Party") Then
                    SearchString = "Third Party"
                End If
                ' A third party is only accepted above; otherwise "Third Party" is looked up like
                ' any other title.
                ParentObject = ReturnNamedObject(SearchString)

                If ParentObject Is Nothing Then
                    MyOwnerDetailsObject.OwnerNotFound = True
                    ' StopPointer is False only before the first successful lookup, so the longer
                    ' message, which names the intermediate owner, is used once at least one level
                    ' has been climbed.
                    If StopPointer Then
                        MyOwnerDetailsObject.OwnerNotFoundErrMsg = ("Unable to find owner " & SearchString & _
                            " of " & SourceTitle & ", the owner of " & SubjectObject.Title & ".")
                    Else
                        MyOwnerDetailsObject.OwnerNotFoundErrMsg = ("Unable to find owner " & SearchString & _
                        " of " & SubjectObject.Title & ".")
                    End If
                    Exit Do
                End If

                StopPointer = True

                If ParentObject.ObjectType = ("person") Then
                    MyOwnerDetailsObject.OwnerTitle = (ParentObject.Title)
                    MyOwnerDetailsObject.OwnerPersonName = (ParentObject.Title)
                    MyOwnerDetailsObject.OwnerDead = (ParentObject.Dead)
                    MyOwnerDetailsObject.OwnerIsAPerson = True
                    MyOwnerDetailsObject.OwnerIsASpouse = ParentObject.IsASpouse
                    MyOwnerDetailsObject.OwnerIsSourceOfFunds = ParentObject.IsASourceOfPayoutFunds
                    MyOwnerDetailsObject.OwnerBirthDate = ParentObject.BirthDate

                    MyOwnerDetailsObject.OwnerObject = ParentObject
                    Exit Do
                    'exit a person is found
                ElseIf (JointOwnersMustBePersons AndAlso Len(PointerTitle) > 0) Then
                    MyOwnerDetailsObject.OwnerNotFound = True
                    MyOwnerDetailsObject.OwnerNotFoundErrMsg = ("The joint owner " & SearchString & _
                    " of " & SourceTitle & ", must be a person.")
                    Exit Do
                    'exit if the next Key in the chain is not a person when joint owners are being treated.
                ElseIf ParentObject.ObjectType = "account" AndAlso ParentObject.IrrevocableTrust Then
                    MyOwnerDetailsObject.OwnerTitle = (ParentObject.Title)
                    MyOwnerDetailsObject.OwnerIsIrrevocableTrust = True

                    MyOwnerDetailsObject.OwnerObject = ParentObject
                    Exit Do
                End If
            Loop

            'next isolate the joint owner if the there is one 
            If Len(PointerTitle) > 0 AndAlso MyOwnerDetailsObject.OwnerNotFound = False Then
                SearchString = PointerTitle
                SourceTitle = SourceTitle

                'Now isolate the joint owner of the Account Object
                Do
                    ' An accepted third-party joint owner points back to the examined object
                    ' itself, not to a separate owner.
                    If SearchString = "Third Party" And _
                    JointOwnersMustBePersons = False Then
                        MyOwnerDetailsObject.JointOwnerExists = True
                        MyOwnerDetailsObject.JointOwnerTitle = (ExaminedObject.Title)
                        MyOwnerDetailsObject.JointOwnerPersonName = (ExaminedObject.Title)
                        MyOwnerDetailsObject.JointOwnerIs3rdParty = True

                        MyOwnerDetailsObject.JointOwnerObject = ExaminedObject
                        Exit Do
                    End If

                    ParentObject = ReturnNamedObject(SearchString)
                    If ParentObject Is Nothing Then
                        MyOwnerDetailsObject.OwnerNotFound = True
                        ' StopPointer was already set by the first loop, so the longer message
                        ' form is used here.
                        If StopPointer Then
                            MyOwnerDetailsObject.OwnerNotFoundErrMsg = ("Unable to find joint owner " & SearchString & _
                                " of " & SourceTitle & ", the owner of " & SubjectObject.Title & ".")
                        Else
                            MyOwnerDetailsObject.OwnerNotFoundErrMsg = ("Unable to find joint owner " & SearchString & _
                            " of " & SubjectObject.Title & ".")
                        End If
                        Exit Do
                    End If

                    StopPointer = True

                    If ParentObject.ObjectType = ("person") Then
                        MyOwnerDetailsObject.JointOwnerExists = True
                        MyOwnerDetailsObject.JointOwnerTitle = (ParentObject.Title)
                        MyOwnerDetailsObject.JointOwnerDead = (ParentObject.Dead)
                        MyOwnerDetailsObject.JointOwnerPersonName = (ParentObject.Title)
                        MyOwnerDetailsObject.JointOwnerIsAPerson = True
                        MyOwnerDetailsObject.JointOwnerIsASpouse = ParentObject.IsASpouse
                        MyOwnerDetailsObject.JointOwnerIsSourceOfFunds = ParentObject.IsASourceOfPayoutFunds
                        MyOwnerDetailsObject.JointOwnerBirthDate = ParentObject.BirthDate

                        MyOwnerDetailsObject.JointOwnerObject = ParentObject
                        Exit Do
                        'exit if a joint owner is a person and insurance is not an issue
                    ElseIf JointOwnersMustBePersons Then
                        MyOwnerDetailsObject.OwnerNotFound = True
                        MyOwnerDetailsObject.OwnerNotFoundErrMsg = ("The joint owner " & SearchString & _
                        " of " & SourceTitle & ", must be a person.")
                        Exit Do
                        'exit if the next Key in the chain is not a person when joint owners are being treated
                    ElseIf ParentObject.ObjectType = ("account") Then
                        If ParentObject.IrrevocableTrust Then
                            MyOwnerDetailsObject.JointOwnerExists = True
                            MyOwnerDetailsObject.JointOwnerTitle = (ParentObject.Title)
                            MyOwnerDetailsObject.JointOwnerIsIrrevocableTrust = True

                            MyOwnerDetailsObject.JointOwnerObject = ParentObject
                            Exit Do
                            'exit if an irrevocable trust is found and insurance is not an issue
                        End If

                    End If
                    'step to next level down
                    SearchString = ParentObject.CurrentBeneficialOwner
                    If Len(SearchString) = 0 Then SearchString = ParentObject.Owner
                    SourceTitle = ParentObject.Title
                Loop
            End If

            ' The exception carries the message built above; the owner details are not stored on
            ' the subject.
            If MyOwnerDetailsObject.OwnerNotFound = True Then Throw New ForecasterException(MyOwnerDetailsObject.OwnerNotFoundErrMsg)

            ' Caching here means later calls skip the search and only refresh the dead flags.
            SubjectObject.OwnerDetailsObject = OwnerDetailsObject

            Return OwnerDetailsObject

        End If
    End Function

#End Region

End Module
