' Pays a dead owner's plan item balance out to its named beneficiaries, and reports balances that
' nobody could receive. Each PayOutBeneficiary call handles one beneficiary of a source item. It
' checks the recipient, picks a gross amount from a sweep, a percentage or a fixed amount, and
' decides whether estate tax applies. It then computes withdrawal tax for IRAs, adds to the
' grantor's beneficiary totals, writes journal, estate and trace entries, and moves the net amount
' with TransferAmountToDest. Calls for one source share CumulativeBenefitPaid,
' MoveoutPercentageTotal and MoveoutAmountTotal on that item, so they must run in sequence against
' the same TotalBeneficiaryAmount. The Figure functions value variable annuities and insurance
' from the year's running totals, and the two error routines use BeneficiaryError so each reports
' at most once per item.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Module ModuleCalculation2

    Private s As Decimal

    ' get beneficiary amounts and pay out balances to beneficiaries
    ' The user can specify a percentage or a fixed amount per year.
    Private Sub PayOutBeneficiary(ByVal BenefitDetails As BenefitDetails, ByVal BeneficiaryObject As PlanItem)
        '------------------------------------------------------------------------------------
        ' SUBROUTINE:       PayOutBeneficiary
        '
        ' DESCRIPTION:      Get the end of year balances of plan and pay the
        '                   designated beneficiary the proper "amount & percentage".
        '------------------------------------------------------------------------------------
        Dim TransCode As Integer = BenefitDetails.TransCode
        ' Unpacks the transfer context. WithdrawalTax and EstateTax start at zero and change only
        ' in the IRA branch or through GetEstateTax, so every net figure below is CalcAmt minus
        ' both.
        Dim CurrentYear As Integer = BenefitDetails.CurrentYear
        Dim SourceObject As PlanItem = BenefitDetails.SourceObject
        Dim DestinationObject As PlanItem = BenefitDetails.DestinationObject
        Dim GrantorDetailsObject As OwnerDetails = BenefitDetails.GrantorDetailsObject
        Dim RecipientDetailsObject As OwnerDetails = BenefitDetails.RecipientDetailsObject
        Dim WithdrawalTax As Decimal = 0
        Dim EstateTax As Decimal = 0
        ' Within this sub the local s hides the module-level field of the same name. It gathers
        ' error text, and a non-empty s after the amount checks is what causes the throw.
        Dim s As String = ""

        With SourceObject
            'Check owner first
            If (RecipientDetailsObject.JointOwnerExists = True AndAlso RecipientDetailsObject.OwnerDead = True AndAlso RecipientDetailsObject.JointOwnerDead = True) OrElse _
               (RecipientDetailsObject.JointOwnerExists = False AndAlso RecipientDetailsObject.OwnerDead = True) Then
                ' Reached when the recipient's owner is dead and, if there is a joint owner, that
                ' owner is dead as well. A person destination is named directly, and an account
                ' destination is named with its owners. The exception ends the call before any
                ' shared total changes.
                s = "You have mistakenly specified "
                If (DestinationObject.ObjectType = "person") Then
                    s = s & RecipientDetailsObject.OwnerTitle & ", who has died, "
                Else
                    s = s & DestinationObject.Title & ", owned by "
                    If (RecipientDetailsObject.JointOwnerExists = True) Then
                        s = s & RecipientDetailsObject.OwnerTitle & " and " & RecipientDetailsObject.JointOwnerTitle & ", who have both died, "
                    Else
                        s = s & RecipientDetailsObject.OwnerTitle & ", who has died, "
                    End If
                End If

                s = s & "as a beneficiary to receive a death benefit payment from " & .Title & ", so no benefit payments can be done."
                Throw New ForecasterException(s)
            End If

            ' Beneficiaries are limited by being 100% cumulative.
            Dim BalanceLeft As Decimal = .TotalBeneficiaryAmount - .CumulativeBenefitPaid

            ' Prevent users from naming themselves or their own accounts
            ' as a beneficiary.
            If (RecipientDetailsObject.OwnerObject.ObjectType = "person") Then
                ' Refuses the payout when the person who died is the sole owner of the recipient.
                ' When a joint owner exists, this check is skipped.
                If (BenefitDetails.DeadPersonName = RecipientDetailsObject.OwnerPersonName) AndAlso (RecipientDetailsObject.JointOwnerExists = False) Then
                    Throw New ForecasterException("You have mistakenly specified yourself, " & BenefitDetails.DeadPersonName & ", as a beneficiary of """ & _
                                 SourceObject.Title & """.")
                End If
                ' A spouse named directly as the destination is refused; the message asks for an
                ' account owned by that spouse instead.
                If RecipientDetailsObject.OwnerIsASpouse = True AndAlso RecipientDetailsObject.OwnerTitle = DestinationObject.Title Then
                    Throw New ForecasterException("You have specified a principal, " & RecipientDetailsObject.OwnerPersonName & ", as a direct beneficiary of """ & .Title & _
                        """. Instead, in order to allow the program to correctly handle the assets of this plan, please specify an account owned by this principal as the beneficiary.")
                End If
            End If

            ' CalcAmt is the gross payout. Sweep takes everything left, a percentage applies to
            ' the whole TotalBeneficiaryAmount rather than to what remains, and a fixed amount is
            ' used as given. If none is set, CalcAmt keeps its default of zero and the sub exits
            ' below.
            Dim CalcAmt As Decimal
            If BeneficiaryObject.SweepBalance = True Then
                CalcAmt = BalanceLeft
            ElseIf BeneficiaryObject.BeneficiaryPercent > 0 Then
                ' MoveoutPercentageTotal grows across calls for this source, so comparing it with
                ' 1 catches both the last percentage beneficiary and an over-allocation.
                .MoveoutPercentageTotal += BeneficiaryObject.BeneficiaryPercent
                ' Example: a pool of 100,001 with two 50% beneficiaries. In the first call the
                ' total is 0.5 and Math.Round(50,000.5, 0) gives 50,000 under round-half-to-even.
                ' In the second call the total is exactly 1 and no fixed amount was taken, so
                ' CalcAmt is BalanceLeft, 100,001 − 50,000 = 50,001. If a fixed amount came
                ' earlier, the last percentage is rounded instead.
                If .MoveoutPercentageTotal = 1 AndAlso .MoveoutAmountTotal = 0 Then
                    CalcAmt = BalanceLeft              ' allow for last move out to make up rounding errors
                Else
                    CalcAmt = Math.Round(.TotalBeneficiaryAmount * BeneficiaryObject.BeneficiaryPercent, 0)
                End If
            ElseIf BeneficiaryObject.BeneficiaryAmount > 0 Then
                ' Fixed amounts are counted in MoveoutAmountTotal, so a later final percentage is
                ' rounded and does not absorb the remainder.
                CalcAmt = BeneficiaryObject.BeneficiaryAmount
                .MoveoutAmountTotal += CalcAmt
            End If

            ' sanity test: don't try to move out a zero amount.
            If CalcAmt = 0 Then Exit Sub

            ' allow for the movements of out of the group and the group's beneficiaries.
            .CumulativeBenefitPaid += CalcAmt

            ' An over-allocation of percentages only builds the message here. The throw comes at
            ' the s.Length test, after this call has already added to CumulativeBenefitPaid.
            If (.MoveoutPercentageTotal > 1) Then s = "The sum of all beneficiary benefit percentages specified from " & SourceObject.Title & " in " & CurrentYear & " is " & FormatPercent(.MoveoutPercentageTotal) & ", exceeding 100%. Beneficiary benefit was not paid."

            ' BalanceLeft was taken before this call's addition, so this compares the payout with
            ' what remained. Example: with a pool of 100,000 and 70,000 already paid, a fixed
            ' 40,000 exceeds the 30,000 left. That logs a journal note and replaces any percentage
            ' message.
            If (CalcAmt > BalanceLeft) Then
                SourceObject.LogJournalEntry(CurrentYear, 0, "Balance depleted before all beneficiaries were paid.")

                s = "You have mistakenly specified more beneficiary benefit amounts than can be paid from " & SourceObject.Title
                s = s & ". Check each beneficary's allocation percentage or amount."
                s = s & " Your plan results could change if all beneficiaries were paid."
            End If
            '
            If s.Length > 0 Then
                ' When the failing beneficiary asks for 100% or more, the message gains an
                ' explanation. Percentages now apply to the starting pool, and Sweep Balance takes
                ' the remainder, so 50% followed by 100% totals 150% and fails.
                If (BeneficiaryObject.BeneficiaryPercent >= 1) Then
                    s = s & vbNewLine & vbNewLine
                    s = s & "This could be because your plan might be using the old logic of using 100% to sweep last remaining money after prior beneficiary benefits. A change has been made to how the program handles beneficiary benefits specified by percentages. "
                    s = s & vbNewLine & vbNewLine
                    s = s & "The old way applied the specified percentage to the remaining account balance, after any prior beneficiary benefit was handled. So a final 100% always got whatever remained. "
                    s = s & vbNewLine & vbNewLine
                    s = s & "The new way applies the specified percentage to the beginning balance as it was at the start of the sequence of beneficiary benefits. So a sequence of two beneficiary benefit instructions for 50% and then 100% will generate an error, since they are asking for more than 100% in total."
                    s = s & vbNewLine & vbNewLine
                    s = s & "Use the new beneficiary parameter ""Sweep Balance"" to get any remaining balance."
                    s = s & vbNewLine & vbNewLine
                    s = s & "Browse on the Web to ""http://www.planning-tools.example/newrule.html"" for more information."
                    s = s & vbNewLine
                    s = s & "####"
                End If
                Throw New ForecasterException(s)
            End If

            ' A payout counts as spousal only when both the grantor's and the recipient's owners
            ' are spouses. That leaves it out of the insurance and per-owner beneficiary totals
            ' below.
            Dim IsSpousalPayout As Boolean = False
            If (GrantorDetailsObject.OwnerIsASpouse = True) AndAlso (RecipientDetailsObject.OwnerIsASpouse = True) Then IsSpousalPayout = True
            ' True here means the payout escapes estate tax. Insurance escapes unless it goes from
            ' a spouse grantor to a non-spouse recipient. Other items escape when grantor and
            ' recipient share an owner name or the payout is spousal. Irrevocable trusts, third
            ' parties and every other case are taxed.
            Dim IsInsuranceBenefitPaid As Boolean
            If .ObjectType = "insurance" AndAlso GrantorDetailsObject.OwnerIsASpouse AndAlso Not RecipientDetailsObject.OwnerIsASpouse Then
                IsInsuranceBenefitPaid = False
            ElseIf .ObjectType = "insurance" Then
                IsInsuranceBenefitPaid = True
            ElseIf GrantorDetailsObject.OwnerPersonName = RecipientDetailsObject.OwnerPersonName Then
                IsInsuranceBenefitPaid = True
            ElseIf IsSpousalPayout = True Then
                IsInsuranceBenefitPaid = True
            ElseIf RecipientDetailsObject.OwnerIsIrrevocableTrust = True Then
                IsInsuranceBenefitPaid = False
            ElseIf (RecipientDetailsObject.OwnerIs3rdParty = True) Then
                IsInsuranceBenefitPaid = False
            Else
                IsInsuranceBenefitPaid = False
            End If

            If IsInsuranceBenefitPaid = True Then
                EstateTax = 0
            Else
                'computations of tentative taxes is done within GetEstateTax.
                EstateTax = GetEstateTax(CurrentYear, CalcAmt)

                ' Reachable only in the taxed branch. A positive estate tax on insurance going
                ' from a spouse to a non-spouse produces a user message that suggests third-party
                ' ownership.
                If (EstateTax > 0) AndAlso (.ObjectType = "insurance") AndAlso (GrantorDetailsObject.OwnerIsASpouse = True) AndAlso (RecipientDetailsObject.OwnerIsASpouse = False) Then
                    s = "You have specified the life insurance """ & SourceObject.Title
                    s = s & """ as not held outside the estate, missing possible tax free benefits."
                    s = s & " If you change the owner of this insurance to ""Third Party"","
                    s = s & " estate taxes may change since the life insurance is held outside the estate."
                    s = s & vbCrLf & "Consult your estate planning advisor about life insurance trusts."
                    UserErrorMsg(CurrentYear, s, SourceObject, Globals.CalculationCancelled)
                End If
            End If

            ' For insurance, WithdrawalTax is still zero, since only the IRA branch sets it, so
            ' the net is CalcAmt minus estate tax. Spousal insurance payouts stay out of the
            ' plan-wide insurance totals.
            If .ObjectType = "insurance" Then
                If IsSpousalPayout = False Then
                    'don't add at all if spousal payout
                    Calculation.TotalAfterTaxInsurancePayouts += CalcAmt - WithdrawalTax - EstateTax
                    Calculation.TotalInsurancePayoutTaxes += EstateTax
                End If
                ' A taxed payout logs its net and its tax as separate journal and estate entries.
                ' An untaxed payout logs one net entry, worded for either a spousal or an ordinary
                ' beneficiary.
                If EstateTax > 0 Then
                    .LogJournalEntry(CurrentYear, CalcAmt - WithdrawalTax - EstateTax, "After-tax insurance benefit paid to " & BeneficiaryObject.BeneficiaryName)
                    .LogJournalEntry(CurrentYear, EstateTax, "Estate tax paid")

                    objectRoutines.PlanResults.LogEstateEntry(CurrentYear, CalcAmt - WithdrawalTax - EstateTax, .Title & " after tax benefit paid to " & _
                                               BeneficiaryObject.BeneficiaryName)
                    objectRoutines.PlanResults.LogEstateEntry(CurrentYear, EstateTax, .Title & " estate tax paid")
                Else
                    If IsSpousalPayout = True Then
                        .LogJournalEntry(CurrentYear, CalcAmt - WithdrawalTax - EstateTax, "Insurance spousal benefit paid to " & _
                                                BeneficiaryObject.BeneficiaryName & ", no estate tax")
                        objectRoutines.PlanResults.LogEstateEntry(CurrentYear, CalcAmt - WithdrawalTax - EstateTax, .Title & " insurance spousal benefit paid to " & _
                                                   BeneficiaryObject.BeneficiaryName & ", spousal benefit not recorded in estate results")
                    Else
                        .LogJournalEntry(CurrentYear, CalcAmt - WithdrawalTax - EstateTax, "Insurance benefit paid to " & _
                                               BeneficiaryObject.BeneficiaryName & ", no estate tax")
                        objectRoutines.PlanResults.LogEstateEntry(CurrentYear, CalcAmt - WithdrawalTax - EstateTax, .Title & " benefit paid to " & BeneficiaryObject.BeneficiaryName & ", no estate tax")
                    End If
                End If
            Else
                ' Non-insurance items add to the grantor owner's beneficiary totals by tax
                ' character, and spousal payouts are skipped. The tests run in order, so an
                ' account marked long-term is never also counted as deferred.
                If .ObjectType = "ira" Then
                    If IsSpousalPayout = False Then
                        GrantorDetailsObject.OwnerObject.xTotalIraBeneficiaryAvailableAmount += CalcAmt
                        ' Only this branch computes withdrawal tax, and it does so before the
                        ' owner totals so they include it. Example: a 50,000 IRA payout taxed
                        ' 10,000 with no estate tax adds 40,000 to
                        ' TotalIraBeneficiaryNetDistribution.
                        WithdrawalTax = GetTaxAmountOnPayoutAndAdjustCostBasis(TransCode, CalcAmt, CurrentYear, SourceObject, False, True, 0D)
                        GrantorDetailsObject.OwnerObject.TotalIraBeneficiaryWithdrawalTax += WithdrawalTax
                        GrantorDetailsObject.OwnerObject.TotalIraBeneficiaryEstateTax += EstateTax
                        GrantorDetailsObject.OwnerObject.TotalIraBeneficiaryNetDistribution += CalcAmt - WithdrawalTax - EstateTax
                    Else
                        'Don't do anything for spousal iras until the 1 dies rule is reached
                    End If
                ElseIf .ObjectType = "account" AndAlso .TaxNormalLongTerm = True Then
                    If IsSpousalPayout = False Then
                        GrantorDetailsObject.OwnerObject.xTotalCapGainBeneficiaryAvailableAmount += CalcAmt
                        GrantorDetailsObject.OwnerObject.xTotalCapGainBeneficiaryWithdrawalTax += WithdrawalTax
                        GrantorDetailsObject.OwnerObject.xTotalCapGainBeneficiaryEstateTax += EstateTax
                        GrantorDetailsObject.OwnerObject.xTotalCapGainBeneficiaryNetDistribution += CalcAmt - WithdrawalTax - EstateTax
                    Else
                        'Don't do anything for spousal lt accounts until the 1 dies rule is reached
                    End If
                ElseIf .ObjectType = "account" AndAlso .TaxNormalDeferred = True Then
                    If IsSpousalPayout = False Then
                        GrantorDetailsObject.OwnerObject.xTotalDeferredBeneficiaryAvailableAmount += CalcAmt
                        GrantorDetailsObject.OwnerObject.xTotalDeferredBeneficiaryWithdrawalTax += WithdrawalTax
                        GrantorDetailsObject.OwnerObject.xTotalDeferredBeneficiaryEstateTax += EstateTax
                        GrantorDetailsObject.OwnerObject.xTotalDeferredBeneficiaryNetDistribution += CalcAmt - WithdrawalTax - EstateTax
                    Else
                        'Don't do anything for spousal deferred accounts until the 1 dies rule is reached
                    End If
                ' Any other account lands here, and this category keeps no withdrawal-tax total.
                ElseIf .ObjectType = "account" Then
                    If IsSpousalPayout = False Then
                        GrantorDetailsObject.OwnerObject.xTotalNormalBeneficiaryAvailableAmount += CalcAmt
                        GrantorDetailsObject.OwnerObject.xTotalNormalBeneficiaryEstateTax += EstateTax
                        GrantorDetailsObject.OwnerObject.xTotalNormalBeneficiaryNetDistribution += CalcAmt - WithdrawalTax - EstateTax
                    Else
                        'Don't do anything for spousal normal accounts until the 1 dies rule is reached
                    End If
                Else
                    ' An unrecognised object type raises a message only in the development
                    ' environment. Otherwise nothing is accumulated and processing goes on.
                    If InDevEnv() = True Then
                        MyMsgBox("AAA - Missing an objecttype test in PayOutBeneficiary()", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
                    End If
                End If

                ' this is after tax money from financial accounts.
                If (EstateTax > 0 Or WithdrawalTax > 0) Then
                    ' Logging for financial items follows the insurance branch, except that a
                    ' withdrawal tax alone also selects the after-tax wording.
                    .LogJournalEntry(CurrentYear, CalcAmt - WithdrawalTax - EstateTax, "After-tax beneficiary benefit paid to " & BeneficiaryObject.BeneficiaryName)
                    objectRoutines.PlanResults.LogEstateEntry(CurrentYear, CalcAmt - WithdrawalTax - EstateTax, .Title & " benefit paid to " & BeneficiaryObject.BeneficiaryName)
                Else
                    If IsSpousalPayout = True Then
                        .LogJournalEntry(CurrentYear, CalcAmt - WithdrawalTax - EstateTax, "Spousal beneficiary benefit paid to " & BeneficiaryObject.BeneficiaryName & ", no estate tax")
                        objectRoutines.PlanResults.LogEstateEntry(CurrentYear, CalcAmt - WithdrawalTax - EstateTax, .Title & " spousal benefit paid to " & BeneficiaryObject.BeneficiaryName & ", no estate tax")
                    Else
                        .LogJournalEntry(CurrentYear, CalcAmt - WithdrawalTax - EstateTax, "Beneficiary benefit paid to " & BeneficiaryObject.BeneficiaryName & ", no estate tax")
                        objectRoutines.PlanResults.LogEstateEntry(CurrentYear, CalcAmt - WithdrawalTax - EstateTax, .Title & " benefit paid to " & BeneficiaryObject.BeneficiaryName & ", no estate tax")
                    End If
                End If
            End If

            ' The trace records each tax and the net payout in whole dollars, with a spousal label
            ' where it applies.
            If WithdrawalTax > 0 Then
                Trace(CurrentYear, SourceObject.Title & ", Income tax paid for withdrawal = " & FormatDollars(WithdrawalTax, "###,###,###,##0"))
            End If
            If EstateTax > 0 Then
                Trace(CurrentYear, SourceObject.Title & ", Estate tax paid for payout = " & FormatDollars(EstateTax, "###,###,###,##0"))
            End If
            If IsSpousalPayout = True Then
                Trace(CurrentYear, SourceObject.Title & ", Net spousal beneficiary payout = " & FormatDollars(CalcAmt - WithdrawalTax - EstateTax, "###,###,###,##0"))
            Else
                Trace(CurrentYear, SourceObject.Title & ", Net beneficiary payout = " & FormatDollars(CalcAmt - WithdrawalTax - EstateTax, "###,###,###,##0"))
            End If

            ' Insurance payouts leave the source's YearsTransfers and YearsTaxPayments unchanged.
            ' Other items add the net and the taxes there, the same fields the balance formulas in
            ' the Figure functions subtract.
            If .ObjectType = "insurance" Then
            Else
                ' apply to cumulative totals
                .YearsTransfers += CalcAmt - WithdrawalTax - EstateTax
                .YearsTaxPayments = .YearsTaxPayments + WithdrawalTax + EstateTax

                ' log in plan results
                ' HACK: financial objects such as account to loan transfers
                ' appear in the general ledger and the asset balance sheet as
                ' resources and uses of funds. It should not appear in the source or uses
                ' section of the cash flow statement if the books remain balanced.
                If (DestinationObject.ObjectType <> "person") And (IsSpousalPayout = True) Then
                    ' Posted only for spousal payouts to a non-person destination, with the gross
                    ' amount negated in two positions. And does not short-circuit, so both
                    ' conditions are evaluated.
                    objectRoutines.PlanResults.PostResultRecord(CurrentYear, 0, -CalcAmt, -CalcAmt, 0, 0)
                End If
            End If

            ' this is the beginning of the movement from a financial object to another.
            If TransferAmountToDest(CalcAmt - WithdrawalTax - EstateTax, BeneficiaryObject.BeneficiaryName, CurrentYear, SourceObject, True) = False Then
                ' The net amount is what the beneficiary receives. A False result from
                ' TransferAmountToDest throws, after all the totals and logs above have already
                ' been updated.
                s = "Unable to transfer beneficiary benefit paid to " & BeneficiaryObject.BeneficiaryName & " from " & .Title
                Throw New ForecasterException(s)
            End If

        End With

    End Sub            ' PayOutBeneficiary

    ''' <summary>
    ''' Returns a variable annuity's running balance for the year, and 0 for any other annuity.
    ''' Example: start 10,000, income 500, receipts 0, taxes 100, transfers 0 and net payout 400
    ''' give 10,000.
    ''' </summary>
    Private Function FigureAnnuityBenefitAmount(ByVal CallerObject As PlanItem) As Decimal
        '------------------------------------------------------------------------------------------
        ' FUNCTION:         FigureAnnuityBenefitAmount
        '
        ' DESCRIPTION:      Compute the running balance of an annuity as a life insurance policy beneficiary
        '
        ' PARAMETERS:       (ObjectItem) CALLEROBJECT IS AN ANNUITY OBJECT
        '------------------------------------------------------------------------------------------
        Dim AnswerAmount As Decimal = 0

        With CallerObject
            If .VariableAnnuity = True Then
                ' receive the value of the annuity account balance 
                AnswerAmount = .YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout
            End If
        End With

        Return AnswerAmount

    End Function            ' FigureAnnuityBenefitAmount

    ''' <summary>
    ''' Always adds the fixed BenefitAmount, and adds the running balance, using the annuity
    ''' formula, only for a variable policy. Example: a non-variable policy with BenefitAmount
    ''' 250,000 returns 250,000; a variable one with a running balance of 20,000 returns 270,000.
    ''' </summary>
    Private Function FigureInsuranceBenefitAmount(ByVal CallerObject As PlanItem) As Decimal
        '------------------------------------------------------------------------------------------
        ' FUNCTION:         FigureInsuranceBenefitAmount
        '
        ' DESCRIPTION:      Compute the running balance of a variable life insurance policy
        '           as a life insurance policy beneficiary
        '
        ' PARAMETERS:       (ObjectItem) CALLEROBJECT IS AN INSURANCE OBJECT
        '------------------------------------------------------------------------------------------
        Dim AnswerAmount As Decimal
        AnswerAmount = 0.0#

        With CallerObject
            If .VariablePolicy = True Then
                ' receive the value of the policy account balance and received benefits.
                AnswerAmount = .YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout
            End If
            'DISTRIBUTION OF TAX FREE BENEFIT.
            AnswerAmount += .BenefitAmount


        End With

        Return AnswerAmount

    End Function            ' FigureInsuranceBenefitAmount

    '--------------------------------------------------------------------------------------------------------------
    ' REPORT: Post Death Beneficiary Section
    '--------------------------------------------------------------------------------------------------------------

    Private Sub MissingBeneficiaryError(ByVal TransCode As Integer, ByVal CurrentYear As Integer, ByVal CallerObject As PlanItem, ByVal OwnerObject As PlanItem)
        ' deal with case of no one left to pay a beneficiary distribution to.
        Dim s = ""
        ' Handles a source item whose payout had nobody to receive it. BeneficiaryError makes the
        ' body run only once per item. TaxAmount and TransferAmount stay 0 unless the item is an
        ' IRA.
        Dim BenefitAmount, TaxAmount, TransferAmount As Decimal

        With CallerObject
            If .BeneficiaryError = False Then
                .BeneficiaryError = True

                ' Insurance and other items get differently worded messages, built only when
                ' TotalBeneficiaryAmount is positive. An empty s later suppresses the user
                ' message.
                If .ObjectType = "insurance" Then
                    ' amounts may have been trying to be moved out of an insurance policy that
                    ' could not be paid to anyone. check for tax free benefits in insurance
                    ' policies. treat accounts as taxable.
                    BenefitAmount = .TotalBeneficiaryAmount
                    If BenefitAmount > 0 Then
                        .LogJournalEntry(CurrentYear, BenefitAmount, " benefit available, no beneficiaries")
                        s = .Title & " has a benefit of " & Format(BenefitAmount, "###,###,###,##0") & " after the death of the owner, but no beneficiaries were specified."
                        s = s & " Please name a beneficiary for this policy."
                    End If
                Else
                    If .TotalBeneficiaryAmount > 0 Then
                        .LogJournalEntry(CurrentYear, .TotalBeneficiaryAmount, "Balance remaining, no beneficiaries")
                        s = .Title & " has a balance of " & Format(.TotalBeneficiaryAmount, "###,###,###,##0") & " after the death of the owner, but no beneficiaries were specified."
                        s = s & " Please name a beneficiary for this account."
                    End If
                End If

                If .ObjectType = "ira" Then
                    ' amounts may have been trying to be moved out of an account that
                    ' could not be paid to anyone. subtract taxes and accumulate what's left
                    ' to put into results. post a shortage error to alert the user 
                    ' of what happened and why.
                    TransferAmount = .TotalBeneficiaryAmount
                    ' An IRA balance is taxed as a withdrawal. The gross amount and the tax are
                    ' added to the owner's IraValueRemaining and IraTaxAmountPending.
                    TaxAmount = GetTaxAmountOnPayoutAndAdjustCostBasis(TransCode, .TotalBeneficiaryAmount, CurrentYear, CallerObject, False, True, 0D)
                    OwnerObject.IraValueRemaining += TransferAmount
                    OwnerObject.IraTaxAmountPending += TaxAmount
                End If

                ' only Traditional IRA balances move to the third party trust or custodian
                Dim isira = TestSpousesOfPlan(CurrentYear, False)
                ' When TestSpousesOfPlan returns 0 and the item is an IRA, the tax is logged and
                ' deducted from TotalBeneficiaryAmount, so 100,000 with 25,000 tax leaves 75,000,
                ' and no user message is shown. A positive return with a built message warns the
                ' user, and a zero return for a non-IRA reports nothing.
                If isira = 0 AndAlso .ObjectType = "ira" Then
                    .LogJournalEntry(CurrentYear, TaxAmount, "Tax payment due for withdrawal from IRA account")
                    .TotalBeneficiaryAmount = .TotalBeneficiaryAmount - TaxAmount
                    .LogJournalEntry(CurrentYear, TransferAmount - TaxAmount, "Balance remaining after taxes, no beneficiaries")
                Else
                    ' Show a message of the most appropriate level.
                    If (isira > 0) AndAlso (Len(s) > 0) Then
                        s = s & " Your plan results could change if these funds were paid out for investing in an active account."
                        UserErrorMsg(CurrentYear, s, CallerObject, Globals.CalculationCancelled)
                    End If
                End If

            End If
        End With

    End Sub

    ''' <summary>
    ''' Reports LeftOver, whatever its sign, once every beneficiary has been paid. Like
    ''' MissingBeneficiaryError it sets BeneficiaryError first, so a repeated call for the same item
    ''' does nothing. The amount is logged in the item's journal and shown as whole dollars in the
    ''' message.
    ''' </summary>
    Private Sub NoMoreBeneficiaryError(ByVal LeftOver As Decimal, ByVal CurrentYear As Integer, ByVal CallerObject As PlanItem)
        Dim s As String

        With CallerObject
            If .BeneficiaryError = False Then
                .BeneficiaryError = True

                .LogJournalEntry(CurrentYear, LeftOver, "Balance remaining after beneficiaries were paid.")

                s = .Title & " has a balance of " & Format(LeftOver, "###,###,###,##0")
                s = s & " remaining after beneficiaries were paid."
                s = s & " Check each beneficary's allocation percentage or amount."
                s = s & " Your plan results can change if these funds are completely paid out."
                s = s & " Plan results are in error."
                UserErrorMsg(CurrentYear, s, CallerObject, Globals.CalculationCancelled)
            End If
        End With

    End Sub

End Module
