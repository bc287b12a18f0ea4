Option Strict Off
Option Explicit On

Imports System.Math
Imports ChartFX.WinForms

Partial Module ModuleCalculation2

    Private CachedValue As Decimal
    ''' <summary>
    ''' Cached result of GetTotalCosts, valid only for the year held in LastCurrentYearTotalCosts.
    ''' </summary>
    Private glng_TotCosts As Decimal

#Region "       Utility Functions"
    ''' <summary>
    ''' Returns the base rate plus EarlyWithdrawalPenaltyTax when the penalty applies. Disabled
    ''' owners and 457 plans never get the penalty.
    ''' </summary>
    Public Function GetIRADistributionTaxRate(ByVal PersonObject As PlanItem, ByVal CurrentYear As Integer, ByVal CallerObject As PlanItem, Optional ByVal SpecificTaxRate As Decimal = 0D) As Decimal
        '     Purpose :	Estimate tax rate on normal withdrawals from a traditional IRA.
        '   Called By :	WithdrawalFromCalcTax, AddGrossNeedToAccount
        '      Calls  :	GetOrdinaryIncomeTaxRate

        Dim PenaltyRate As Decimal
        Dim PersonAge As Integer
        Dim CallerObj As PlanItem
        ' is this a roth account?
        CallerObj = CallerObject
        ' A Roth account only zeroes the base rate. The early-withdrawal test below is independent
        ' of it and can still add the penalty.
        If (CallerObj.RothIRA OrElse CallerObj.Roth401kPlan) Then
            PenaltyRate = 0            ' no tax
        Else
            ' what rate do we pay on other income?
            If SpecificTaxRate > 0 Then
                ' Only a positive SpecificTaxRate overrides the lookup. The default 0, or any
                ' negative value, falls through to the marginal rate.
                PenaltyRate = SpecificTaxRate
            Else
                PenaltyRate = GetOrdinaryIncomeTaxRate(CallerObject, False, True)                ' so we start,  Use marg rate, not average rate.  That's the way we calc retirement needs.
            End If
        End If

        'UPGRADE_WARNING: Couldn't resolve default property of object PersonObject.IsDisabled. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        If Not PersonObject.IsDisabled And Not CallerObject.Normal457Plan Then
            ' what about the ten percent penalty?   not for disabled people
            PersonAge = CurrentYear - Year(PersonObject.BirthDate)
            'UPGRADE_WARNING: Couldn't resolve default property of object PersonObject.BirthDate. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            If PersonAge < 59 Or (PersonAge = 59 And Month(PersonObject.BirthDate) > 6) Then
                ' premature
                PenaltyRate = PenaltyRate + EarlyWithdrawalPenaltyTax
                Trace(CurrentYear, CallerObj.Title & ", Penalty tax rate of " & FormatPercent(EarlyWithdrawalPenaltyTax) & " added for early IRA withdrawal")
            End If
        End If

        Return PenaltyRate
    End Function

    ''' <summary>
    ''' Sums only the taxable net payout portion of four collections, in order: insurances, IRAs,
    ''' accounts, annuities. PayoutPortion is filled but never added.
    ''' </summary>
    Public Function GetTotalCosts(ByVal CurrentYear As Integer) As Decimal
        '     Called By:	CalcAndReportReturnSummary, CalculateTaxesAndFinalize
        '      Purpose:	Returns Total costs for the current year
        '      Calls  :	DoTopLevelCollAllAccounts
        Dim PayoutPortion As Decimal
        'UPGRADE_WARNING: Couldn't resolve default property of object TaxableNetPayoutPortion. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        Dim TaxableNetPayoutPortion As Decimal
        Dim CallerObj As PlanItem
        Dim TotalCosts As Decimal
        ' The same payout order is passed for every collection.
        Dim PayoutOrder As Integer = 12

        TotalCosts = 0.0

        ' Outside the development environment every runtime error in this function is skipped and
        ' execution resumes. Inside it, errors propagate to the caller.
        If Not InDevEnv() Then
            On Error Resume Next
        End If


        ' Only one year is cached. A repeat call for the same year returns the stored total
        ' without re-reading any account, even if account data changed since.
        If LastCurrentYearTotalCosts = CurrentYear Then Return glng_TotCosts

        ' The year is stamped before any collection is summed, so if a cancellation exits early,
        ' glng_TotCosts stays 0 and later calls for this year return 0 from the cache.
        LastCurrentYearTotalCosts = CurrentYear
        glng_TotCosts = 0

        CallerObj = Insurances

        ' insurance costs
        DoTopLevelCollAllAccounts(CallerObj, PayoutOrder, CurrentYear, PayoutPortion, TaxableNetPayoutPortion)
        TotalCosts = TotalCosts + TaxableNetPayoutPortion
        TaxableNetPayoutPortion = 0.0
        ' A cancelled calculation returns 0 from here, not the partial total.
        If CalculationCancelled Then
            Exit Function
        End If

        ' IRA costs
        'UPGRADE_WARNING: Couldn't resolve default property of object CallerObj. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        CallerObj = IRAs
        DoTopLevelCollAllAccounts(CallerObj, PayoutOrder, CurrentYear, PayoutPortion, TaxableNetPayoutPortion)
        TotalCosts = TotalCosts + TaxableNetPayoutPortion
        TaxableNetPayoutPortion = 0.0
        If CalculationCancelled Then
            Exit Function
        End If

        ' Account costs
        'UPGRADE_WARNING: Couldn't resolve default property of object CallerObj. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        CallerObj = Accounts
        DoTopLevelCollAllAccounts(CallerObj, PayoutOrder, CurrentYear, PayoutPortion, TaxableNetPayoutPortion)
        TotalCosts = TotalCosts + TaxableNetPayoutPortion
        TaxableNetPayoutPortion = 0.0
        If CalculationCancelled Then
            Exit Function
        End If

        ' Annuity costs
        'UPGRADE_WARNING: Couldn't resolve default property of object CallerObj. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        CallerObj = Annuities
        DoTopLevelCollAllAccounts(CallerObj, PayoutOrder, CurrentYear, PayoutPortion, TaxableNetPayoutPortion)
        TotalCosts = TotalCosts + TaxableNetPayoutPortion
        TaxableNetPayoutPortion = 0.0
        If CalculationCancelled Then
            Exit Function
        End If

        glng_TotCosts = TotalCosts
        Return TotalCosts
    End Function



    ''' <summary>
    ''' Sums pension income, the IRA amounts, and first-year gains on accounts not taxed as
    ''' long-term realized gains. GrossTaxableIncome is not a local, so the result also stays there
    ''' after return.
    ''' </summary>
    Public Function GetGrossTaxableIncome(ByVal CurrentYear As Integer) As Decimal
        Dim PayoutPortion As Decimal
        Dim TaxableNetPayoutPortion As Decimal
        Dim AmtLeftToPayOut As Decimal
        Dim Account As PlanItem
        Dim IRA As PlanItem
        Dim OwnerObj As PlanItem

        GrossTaxableIncome = 0.0

        ' this would be difficult to do in 457 accounts, due to lumping
        GrossTaxableIncome = CollectPensionIncomeAccountingData(CurrentYear, True)

        ' cycle through the IRA accounts
        For Each IRA In IRAs.theCollection

            ' is this a person object that we want to include
            GrossTaxableIncome = GrossTaxableIncome + IraAcctCalc(IRA, 45, CurrentYear, PayoutPortion, TaxableNetPayoutPortion, 0, True)

        Next

        ' cycle through the account objects.  
        ' may need one of these routines for each tax type handled at the start of each scenario.
        For Each Account In Accounts.theCollection
            'UPGRADE_WARNING: Couldn't resolve default property of object Account. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            OwnerObj = Account
            'UPGRADE_WARNING: Couldn't resolve default property of object OwnerObj.YearsIncome. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            'UPGRADE_WARNING: Couldn't resolve default property of object OwnerObj.TaxNormalLongTermRealizedGains. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            'UPGRADE_WARNING: Couldn't resolve default property of object OwnerObj.YearsTaxPayments. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            'UPGRADE_WARNING: Couldn't resolve default property of object OwnerObj.YearsStartingBalance. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            'UPGRADE_WARNING: Couldn't resolve default property of object OwnerObj.YearsReceipts. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            'UPGRADE_WARNING: Couldn't resolve default property of object OwnerObj.YearsTransfers. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            'UPGRADE_WARNING: Couldn't resolve default property of object OwnerObj.YearsNetPayout. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            If Not OwnerObj.TaxNormalLongTermRealizedGains Then
                AmtLeftToPayOut = OwnerObj.YearsStartingBalance + OwnerObj.YearsIncome + OwnerObj.YearsReceipts - OwnerObj.YearsTaxPayments - OwnerObj.YearsTransfers - OwnerObj.YearsNetPayout
                ' Gain is the starting balance times this year's ROI. Math.Round to 0 digits uses
                ' banker's rounding: 10,000 × 0.05 = 500, and a gain of 2.5 rounds to 2.
                GrossTaxableIncome = GrossTaxableIncome + Round(OwnerObj.YearsStartingBalance * OwnerObj.ROIForThisAccount, 0)          ' gains
            End If
            OwnerObj = Nothing                      '   contains ROI for this year


        Next

        Return GrossTaxableIncome
    End Function


    ''' <summary>
    ''' Returns the first person, in 1-based collection order, who is flagged as a spouse, is not
    ''' named Name, and is still alive in CurrentYear. An empty collection returns Nothing.
    ''' </summary>
    Public Function ReturnLiveSpouseObject(ByVal CurrentYear As Integer, ByVal Name As String) As PlanItem
        Dim SpouseObj As PlanItem
        Dim PersonCount As Integer
        Dim index As Integer

        With Persons
            If .Count = 0 Then
                Return Nothing
            End If

            PersonCount = .Count
            For index = 1 To PersonCount
                SpouseObj = .Item(index)
                If (SpouseObj.Title <> Name) AndAlso (SpouseObj.IsASpouse) Then
                    'UPGRADE_WARNING: Couldn't resolve default property of object SpouseObj.BirthDate. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    'UPGRADE_WARNING: Couldn't resolve default property of object SpouseObj.LifeExpectancy. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    If (CurrentYear - Year(SpouseObj.BirthDate)) < SpouseObj.LifeExpectancy Then
                        ' Age is the year difference only. An age equal to LifeExpectancy already
                        ' counts as not living.
                        Return SpouseObj
                    End If
                End If
            Next
        End With
        Return Nothing
    End Function


    Public Function IsBeneficiaryTheSpouse(ByRef BeneficiaryObject As PlanItem) As Boolean

        Dim BenefitingObject As PlanItem

        BenefitingObject = ReturnNamedObject(BeneficiaryObject.BeneficiaryName)

        ' Only a person object flagged as a spouse counts; any other object type returns False.
        If BenefitingObject IsNot Nothing AndAlso BenefitingObject.ObjectType = "person" AndAlso BenefitingObject.IsASpouse Then Return True

        Return False
    End Function


    ''' <summary>
    ''' Each source type is checked first. A pension or annuity with no beneficiaries, or with a
    ''' term-certain or contingent option, exits silently. Other unsupported cases throw, and the
    ''' throw is caught below.
    ''' </summary>
    Public Sub PayOutAllBeneficiaries(ByVal TransCode As Integer, ByVal CurrentYear As Integer, ByVal SourceObject As PlanItem)
        ' Purpose : do all the owner estate benefits for this type of object.  The
        '               contingent owner and the beneficiaries get paid.  It is called
        '               for ira, annuity, pension, account, and insurance.
        ' Called by: NewProcOwnersDeath
        ' Calls   :  PayOutBeneficiary for each beneficiary

        Dim BeneficiaryDetailsObj As BenefitDetails
        Dim BeneficiaryObj As PlanItem = Nothing
        Dim BenefitingObject As PlanItem
        Dim OwnerName As String
        Dim OwnerDetailsA As OwnerDetails = Nothing
        Dim OwnerDetailsB As OwnerDetails = Nothing
        Dim BeneficiariesAssigned As Integer = 0

        ' check applicability conditions and enter costBasis information
        Try
            With SourceObject
                Dim Beneficiaries As PlanItem
                Beneficiaries = .Beneficiaries
                Select Case .ObjectType

                    Case "pension"
                        If Beneficiaries.Count = 0 Then
                            Exit Sub                 ' no beneficiaries here...  catch this problem early, before more resources are expended
                        ElseIf .TermCertainPayoutOption Then
                            Exit Sub
                        Else
                            Throw New ForecasterException("Beneficiary payments are not supported in pensions such as " & .Title & ". Use a life insurance account to produce the effect of this financial goal.")
                        End If
                    Case "annuity"
                        If Beneficiaries.Count = 0 Then
                            Exit Sub                 ' no beneficiaries here...  catch this problem early, before more resources are expended
                        ElseIf .ContingentAnnuitantPolicy OrElse .TermCertainAnnuityPolicy Then
                            Exit Sub
                        ElseIf (.VariableAnnuity AndAlso (CurrentYear < .AnnuityCommencementYear OrElse .AnnuityCommencementYear = 0)) Then
                            'continue below
                        Else
                            If .VariableAnnuity Then
                                Throw New ForecasterException("Beneficiary payments are not supported in " & .Title & ", a variable annuity that has been annuitized.")
                            Else
                                Throw New ForecasterException("Beneficiary payments are not supported in annuity " & .Title & ".")
                            End If
                        End If


                    Case "ira"
                        'continue below
                    Case "account"
                        'continue below
                        If Beneficiaries.Count > 0 AndAlso .TotalBalanceIsSpentYearly Then Throw New ForecasterException("You mistakenly specified a beneficiary in " & .Title & ", but total balance is spent yearly so there is never money for a benefit.")
                    Case "insurance"
                        'continue below
                End Select

                ' enter costBasis information
                OwnerDetailsA = ReturnOwnerDetailObject(SourceObject, True)
                ' A zero or negative beneficiary amount pays nothing and exits silently. A
                ' positive amount with an empty list is reported as a missing beneficiary.
                If .TotalBeneficiaryAmount > 0.0 Then
                    ' check for applicability conditions

                    If Beneficiaries.Count = 0 Then
                        MissingBeneficiaryError(TransCode, CurrentYear, SourceObject, OwnerDetailsA.OwnerObject)
                        Exit Sub                 ' give the message to the user and skip this portion of the routine
                    End If

                    ' Insurance proceeds are not logged as an available balance; only the other
                    ' types journal it.
                    If .ObjectType <> "insurance" Then
                        .LogJournalEntry(CurrentYear, .TotalBeneficiaryAmount, "Balance available for beneficiary benefits")
                        objectRoutines.PlanResults.LogEstateEntry(CurrentYear, .TotalBeneficiaryAmount, .Title & " balance available for beneficiary benefits")
                    End If
                Else
                    Exit Sub
                End If

                ' set the owner identity for budget adjustments
                If .ObjectType = "insurance" Then OwnerName = .InsuredPerson Else OwnerName = .Owner

                '---- transfer to beneficiary --
                If Len(.CurrentBeneficialOwner) = 0 Then .CurrentBeneficialOwner = .Owner

                ' transfer funds from the beneficiary to each beneficiary in the list
                Trace(CurrentYear, SourceObject.Title & ", Total amount for beneficiaries = " & FormatDollars(.TotalBeneficiaryAmount, "###,###,###,##0"))

                ' These totals start from zero on every call. CumulativeBenefitPaid is compared
                ' with TotalBeneficiaryAmount after the loop to report any unpaid remainder.
                .MoveoutPercentageTotal = 0.0
                .MoveoutAmountTotal = 0.0
                .CumulativeBenefitPaid = 0.0
                Dim BeneficiaryObjectName As String

                For Each BeneficiaryObj In Beneficiaries.theCollection
                    ' doing any ignore now benefitObjects is easy - they return 0.0 for the desired amount
                    If BeneficiaryObj.IgnoreNow Then Continue For
                    ' check for dead people in the list.  no benefits due to them.
                    '           skip them, then check to see if all the beneficiaries have been included
                    If PersonDead(BeneficiaryObj.BeneficiaryName, CurrentYear) Then
                        If Not .BeneficiaryError Then
                            UserErrorMsg(CurrentYear, String.Concat("You have mistakenly specified a beneficiary, ", BeneficiaryObj.BeneficiaryName, ", for ", .Title, " who is not alive when beneficiaries are required. Results are in error."), SourceObject, CalculationCancelled)
                            .BeneficiaryError = True
                        End If
                        Continue For
                    End If

                    ' pay the beneficiaries their fare share or exact amount
                    BeneficiaryObjectName = BeneficiaryObj.BeneficiaryName        ' may include ";" separated sublist of beneficiaries
                    BenefitingObject = ReturnNamedObject(BeneficiaryObjectName)
                    If BenefitingObject Is Nothing Then Throw New ForecasterException("Unable to find beneficiary payment destination """ & BeneficiaryObjectName & """.")

                    'UPGRADE_WARNING: Couldn't resolve default property of object BenefitingObject. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    OwnerDetailsB = ReturnOwnerDetailObject(BenefitingObject, True)
                    If OwnerDetailsB Is Nothing Then Throw New ForecasterException("Unable to find owner of beneficiary payment destination """ & BeneficiaryObjectName & """.")

                    ' Counts only entries that resolved to a destination with an owner. Entries
                    ' skipped as IgnoreNow do not count.
                    BeneficiariesAssigned = BeneficiariesAssigned + 1

                    BeneficiaryDetailsObj = New BenefitDetails
                    With BeneficiaryDetailsObj
                        .TransCode = TransCode
                        .CurrentYear = CurrentYear
                        .SourceObject = SourceObject                ' from whom the money is being moved
                        .DestinationObject = BenefitingObject       'to
                        .GrantorDetailsObject = OwnerDetailsA        ' circumstance of the transfer
                        .RecipientDetailsObject = OwnerDetailsB
                        .DeadPersonName = OwnerName
                        .WithdrawalTaxAmount = 0.0                  ' no IRA tax (yet)
                        PayOutBeneficiary(BeneficiaryDetailsObj, BeneficiaryObj)

                    End With

                Next

                ' This also runs when every entry was skipped as IgnoreNow. For an IRA the whole
                ' amount goes back to the owner's remaining value with its tax pending; other
                ' types get no adjustment here.
                If BeneficiariesAssigned = 0 Then                     ' no taxes, etc. handled in PayOutBeneficiary.
                    If .ObjectType = "ira" Then
                        OwnerDetailsA.OwnerObject.IraValueRemaining += .TotalBeneficiaryAmount
                        'UPGRADE_WARNING: Couldn't resolve default property of object SourceObject.TotalBeneficiaryAmount. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        OwnerDetailsA.OwnerObject.IraTaxAmountPending += GetTaxAmountOnPayoutAndAdjustCostBasis(TransCode, .TotalBeneficiaryAmount, CurrentYear, SourceObject, False, True, 0D)
                    End If
                Else
                    ' The tax totals are read from the source owner's object. Each is journaled
                    ' and logged to the estate only when positive.
                    With OwnerDetailsA.OwnerObject
                        ' estate tax data
                        If SourceObject.ObjectType = "ira" Then
                            If .TotalIraBeneficiaryWithdrawalTax > 0.0 Then
                                SourceObject.LogJournalEntry(CurrentYear, .TotalIraBeneficiaryWithdrawalTax, "Income tax payment for withdrawal from IRA account")
                                objectRoutines.PlanResults.LogEstateEntry(CurrentYear, .TotalIraBeneficiaryWithdrawalTax, .Title & " account income tax payment for withdrawal from IRA account")
                            End If
                            If .TotalIraBeneficiaryEstateTax > 0.0 Then
                                SourceObject.LogJournalEntry(CurrentYear, .TotalIraBeneficiaryEstateTax, "Estate tax paid for bequests")
                                objectRoutines.PlanResults.LogEstateEntry(CurrentYear, .TotalIraBeneficiaryEstateTax, .Title & " estate tax paid for bequests")
                            End If

                        ElseIf (SourceObject.ObjectType = "account" AndAlso SourceObject.TaxNormalLongTerm) Then
                            If .xTotalCapGainBeneficiaryWithdrawalTax > 0.0 Then
                                SourceObject.LogJournalEntry(CurrentYear, .xTotalCapGainBeneficiaryWithdrawalTax, "Income tax payment for withdrawal from long term capital gain account")
                                objectRoutines.PlanResults.LogEstateEntry(CurrentYear, .xTotalCapGainBeneficiaryWithdrawalTax, .Title & " long term capital gain account withdrawal income tax paid")
                            End If
                            If .xTotalCapGainBeneficiaryEstateTax > 0.0 Then
                                SourceObject.LogJournalEntry(CurrentYear, .xTotalCapGainBeneficiaryEstateTax, "Estate tax paid for bequests")
                                objectRoutines.PlanResults.LogEstateEntry(CurrentYear, .xTotalCapGainBeneficiaryEstateTax, .Title & " estate tax paid for bequests")
                            End If
                        ElseIf (SourceObject.ObjectType = "account" AndAlso SourceObject.TaxNormalDeferred) Then
                            If .xTotalDeferredBeneficiaryWithdrawalTax > 0.0 Then
                                SourceObject.LogJournalEntry(CurrentYear, .xTotalDeferredBeneficiaryWithdrawalTax, "Income tax payment for withdrawal from tax deferred account")
                                objectRoutines.PlanResults.LogEstateEntry(CurrentYear, .xTotalDeferredBeneficiaryWithdrawalTax, .Title & " tax deferred account withdrawal income tax paid")
                            End If
                            If .xTotalDeferredBeneficiaryEstateTax > 0.0 Then
                                SourceObject.LogJournalEntry(CurrentYear, .xTotalDeferredBeneficiaryEstateTax, "Estate tax paid for bequests")
                                objectRoutines.PlanResults.LogEstateEntry(CurrentYear, .xTotalDeferredBeneficiaryEstateTax, .Title & " estate tax paid for bequests")
                            End If

                        Else
                            If SourceObject.ObjectType = "account" Then
                                If .xTotalNormalBeneficiaryEstateTax > 0.0 Then
                                    SourceObject.LogJournalEntry(CurrentYear, .xTotalNormalBeneficiaryEstateTax, "Estate tax paid for bequests")
                                    objectRoutines.PlanResults.LogEstateEntry(CurrentYear, .xTotalNormalBeneficiaryEstateTax, .Title & " estate tax paid for bequests")
                                End If
                            ElseIf SourceObject.ObjectType = "insurance" Then
                                ' no tax consequences
                            Else
                                ' Types other than ira, account and insurance land here. Only the
                                ' development environment shows a message; otherwise nothing is
                                ' logged.
                                If InDevEnv() Then MyMsgBox("CCC - Missing an objecttype test in PayOutAllBeneficiaries()", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
                            End If
                        End If
                    End With
                    ' report on any remaining balance.
                    If .TotalBeneficiaryAmount - .CumulativeBenefitPaid > 0.0 Then
                        NoMoreBeneficiaryError(.TotalBeneficiaryAmount - .CumulativeBenefitPaid, CurrentYear, SourceObject)
                    End If
                End If
            End With

        Catch tException As ForecasterException
            SourceObject.TransferError = True
            Dim msg As String = tException.Message
            msg &= vbNewLine & " Benefits were not paid. Plan results are in error."
            UserErrorMsg(CurrentYear, msg, SourceObject, CalculationCancelled)
        Catch ex As System.ApplicationException
            ExceptionManager.Publish(ex)
            ShowMsgBox(ex.Message & vbNewLine & vbNewLine & "1. PayOutAllBeneficiaries.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            CalculationCancelled = True
        Catch ex As System.Exception
            ExceptionManager.Publish(ex)
            ShowMsgBox(ex.Message & vbNewLine & vbNewLine & "2. PayOutAllBeneficiaries.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            CalculationCancelled = True
        End Try


    End Sub

#End Region


End Module
