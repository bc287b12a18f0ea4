' Carries out one transfer instruction for the current year, moving money from a source plan item
' to a destination plan item after it checks the owners and the destination. It classifies the
' move as a tax-deferred rollover, a Roth conversion, a taxable IRA distribution or an ordinary
' payout by setting flags on TransferDetails, and those flags then pick the tax routine and the
' gift-tax handling. One of five amount modes (income only, sweep, percent, withdrawal amount or
' net delivery amount) fixes the gross amount and its tax, and
' DoXferRecipientAccountingAndReturnDetails records the recipient side. The source's
' TransferAllocatedAmount, MoveoutAmountTotal and MoveoutPercentageTotal carry over between
' instructions, so each later transfer from the same account sees a smaller available balance.
' Invalid requests raise ForecasterException, and a finished transfer ends with logging, tracing
' and the delivery through TransferAmountToDest.
#Region "Imports"
Imports System.Math
#End Region

Partial Module ModuleCalculation2

#Region "PayOutTransfer"
    ''' <summary>
    ''' TransferDetails supplies the source, the destination and both owners' details, and this
    ''' routine fills in its classification flags and amounts. TransferObject supplies the user's
    ''' options: amount mode, percent, index rate, start year and IRA tax-payment choices.
    ''' </summary>
    Private Sub PayOutTransfer(ByVal TransferDetails As TransferDetails, ByVal TransferObject As PlanItem)

        ' OkayToGo starts true and is cleared only by the IRA-destination checks, which then
        ' throw.
        Dim OkayToGo As Boolean = True
        Dim FromAccount As PlanItem
        Dim ToAccount As PlanItem
        Dim GrantorDetails As OwnerDetails
        Dim RecipientDetails As OwnerDetails
        Dim OkayToGift As Boolean
        Dim Direct As Decimal
        Dim AvailableBal As Decimal
        Dim RetMsg As String
        Dim TrnCode As Integer
        Dim PenaltyWillBeApplied As Boolean
        Dim Normal457AccountHasNoPenaltyTax As Boolean
        Dim CurrentYear As Integer
        Dim ErrMsg As String
        Dim SpecifiedAmt As Decimal
        Dim WithdrawalAmt As Decimal
        Dim AmtForTax As Decimal
        Dim TaxAmt As Decimal
        Dim ActualAmt As Decimal
        Dim GrossActualAmt As Decimal
        Dim TaxDeferredRollover As Boolean
        Dim PullNumber As Integer
        Dim DeliveryAmt As Decimal
        Dim NewAvailableBal As Decimal
        Dim XferOutputDetails As TransferDetails
        Dim TaxSourceTitle As String
        Dim TaxRatefromIRAFunds As String
        Dim XferTaxableAmt As Decimal
        Dim DestinationOwnerType As String
        Dim culprit As Boolean
        Dim angel As Boolean
        Dim WithdrawalWasAdjustedByIndexing As Boolean
        Dim DeliveryWasAdjustedByIndexing As Boolean
        Dim GiftDetails As GiftDetails
        Dim ReportExcessTaxes As Decimal
        Dim TotalExcessTaxes As Decimal
        Dim GrantorTaxAmt As Decimal
        Dim Yearx As Integer
        Dim InsertString As String

        ' TrnCode is passed unchanged to every GetTaxAmountOnPayoutAndAdjustCostBasis call below.
        TrnCode = TransferDetails.TransCode
        CurrentYear = TransferDetails.CurrentYear
        Normal457AccountHasNoPenaltyTax = False

        FromAccount = TransferDetails.SourceObject
        ToAccount = TransferDetails.DestinationObject
        GrantorDetails = TransferDetails.GrantorDetailsObject
        RecipientDetails = TransferDetails.RecipientDetailsObject
        TaxAmt = 0
        ' The default is that a payout is taxed, and only a tax-deferred rollover between the same
        ' owner's items clears this flag further down.
        PenaltyWillBeApplied = True
        RetMsg = ""
        ErrMsg = ""
        InsertString = ""

        ' When the destination is a terminating joint trust, the death of either owner blocks it.
        ' Otherwise a jointly owned destination is blocked only when both owners are dead, and a
        ' single-owner destination is blocked when its owner is dead.
        If ToAccount.ObjectType = "account" AndAlso ToAccount.JointTrustTerminating Then
            If RecipientDetails.OwnerDead OrElse RecipientDetails.JointOwnerDead Then
                culprit = True
                RetMsg = "Owner dead, joint trust terminated."
            End If
        Else
            If RecipientDetails.JointOwnerExists Then
                If (RecipientDetails.OwnerDead = True AndAlso RecipientDetails.JointOwnerDead = True) Then
                    culprit = True
                    RetMsg = "Both owners are dead."
                End If
            ElseIf RecipientDetails.OwnerDead = True Then
                culprit = True
                RetMsg = "Owner is dead."
            End If
        End If

        ' culprit is never given a value before the checks above, so it stays at its Boolean
        ' default of False unless one of them fires.
        If culprit = True Then
            Throw New ForecasterException("Unable to complete money transfer to " & ToAccount.Title & " from " & FromAccount.Title & " in " & CurrentYear & ". " & RetMsg)
        End If

        ' The same owner name on both sides means the money stays with one person, so the only
        ' question is how to classify it for tax. When the names differ, the only check here is
        ' the IRA rule in the Else branch.
        If GrantorDetails.OwnerPersonName = RecipientDetails.OwnerPersonName Then

            ' For an IRA destination the source's type and Roth status decide the classification.
            ' Moves that don't fit any allowed case clear OkayToGo and are rejected with an
            ' explanatory message.
            If ToAccount.ObjectType = "ira" Then
                If ToAccount.RothIRA OrElse ToAccount.Roth401kPlan = True Then
                    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    'DESTINATION IS ROTH-TYPE IRA
                    If FromAccount.ObjectType = "ira" Then '=========ira to roth--------
                        ' Roth to Roth is a tax-deferred rollover. Traditional to Roth is flagged
                        ' as a conversion, which is later taxed through IraDistribtionTaxDue.
                        If FromAccount.RothIRA OrElse FromAccount.Roth401kPlan = True Then  '=== roth to roth
                            '---roth to roth through rollover, okay
                            TransferDetails.TaxDeferredRollover = True
                        Else               '=== nonroth to roth
                            '--taxable ira into roth ira, conversion rollover
                            TransferDetails.RothConversionRollover = True
                        End If
                    ElseIf FromAccount.ObjectType = "account" Then     '=======acct to roth-----------
                        ' Any plain account may feed a Roth destination as a tax-deferred
                        ' rollover; its TaxNormalDeferred setting is not checked here.
                        TransferDetails.TaxDeferredRollover = True
                    Else
                        OkayToGo = False '-----------not moving from ira or account into roth ira, not okay
                    End If
                    '---now deal with a ok to go indicator for conversions
                    If OkayToGo = False Then
                        ErrMsg = "Your specified transfer from " & FromAccount.Title & " to " & ToAccount.Title & " in " & Format(CurrentYear) & " is not a valid IRA or 401(k) funding transaction."
                        ErrMsg = ErrMsg & InsertString
                        Throw New ForecasterException(ErrMsg)
                    End If
                Else
                    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    'DESTINATION IS NONROTH-TYPE IRA
                    If FromAccount.ObjectType = "ira" Then '=========ira to nonroth ira-----
                        ' A Roth source can't go into a traditional IRA, and InsertString adds the
                        ' reason to the message thrown below.
                        If FromAccount.RothIRA OrElse FromAccount.Roth401kPlan = True Then '====roth to nonroth ira
                            '--this transaction is not allowed
                            OkayToGo = False
                            InsertString = vbCrLf & "You can not rollover a Roth account to a non-Roth account."
                        Else '-----------------------------------------------------------nonroth to nonroth
                            TransferDetails.TaxDeferredRollover = True
                        End If
                    ElseIf FromAccount.ObjectType = "account" Then '=====acct to nonroth-----------
                        ' An account may feed a traditional IRA only when it is itself
                        ' tax-deferred. Otherwise the user is told to use deposit instructions.
                        If FromAccount.TaxNormalDeferred Then '============bond pv
                            TransferDetails.TaxDeferredRollover = True
                        Else '========================================================ac to nonroth
                            OkayToGo = False
                            InsertString = vbCrLf & "Fund the IRA using deposit instructions."
                        End If
                    Else
                        OkayToGo = False
                    End If
                    If OkayToGo = False Then
                        ErrMsg = "Your specified transfer from " & FromAccount.Title & " to " & ToAccount.Title & " in " & Format(CurrentYear) & " is not a valid IRA or 401(k) funding transaction."
                        ErrMsg = ErrMsg & InsertString
                        Throw New ForecasterException(ErrMsg)
                    End If
                End If
            Else  '-------------------------------------------------------------not moving into ira account
                ' Outside IRA destinations, two tax-deferred accounts make a rollover, and a
                ' traditional IRA source makes a taxable distribution. Any other pair keeps no
                ' special flag and is taxed as an ordinary payout.
                If ToAccount.ObjectType = "account" AndAlso FromAccount.ObjectType = "account" Then
                    If ToAccount.TaxNormalDeferred AndAlso FromAccount.TaxNormalDeferred Then '----rom bond pv
                        TransferDetails.TaxDeferredRollover = True
                    End If
                ElseIf FromAccount.ObjectType = "ira" AndAlso Not FromAccount.RothIRA AndAlso Not FromAccount.Roth401kPlan Then
                    '=====================moving money from a traditional ira
                    TransferDetails.IRATaxableDistribution = True
                End If
            End If
            '==================now decide tax ramifications
            If TransferDetails.TaxDeferredRollover = True Then
                ' A rollover is neither taxed nor treated as a gift. A Roth conversion keeps
                ' PenaltyWillBeApplied true, but the amount modes check the conversion flag first
                ' and use the IRA distribution tax instead.
                PenaltyWillBeApplied = False
                TransferDetails.NoGiftTax = True
            Else
                PenaltyWillBeApplied = True
            End If
        Else
            ' An IRA can only receive money from its own owner, so a transfer between different
            ' owners is refused.
            If ToAccount.ObjectType = "ira" Then
                ErrMsg = "Your specified transfer from " & FromAccount.Title & " to " & ToAccount.Title & " in " & Format(CurrentYear) & " is not valid since target IRA is not in your name."
                Throw New ForecasterException(ErrMsg)
            End If
        End If

        ' A transfer between spouses is never taxed as a gift, whatever the account types are.
        If TransferDetails.GrantorDetailsObject.OwnerIsASpouse AndAlso TransferDetails.RecipientDetailsObject.OwnerIsASpouse Then
            TransferDetails.NoGiftTax = True
        End If

        ' Only an IRA source can skip the early-withdrawal penalty, through a 457 plan or the
        ' instruction's own no-penalty option; Or evaluates both operands.
        If FromAccount.ObjectType = "ira" Then
            '------------moving funds from existing ira
            Normal457AccountHasNoPenaltyTax = FromAccount.Normal457Plan Or TransferObject.DistributionHasNoPenaltyTax
        Else
            '-----------default
            Normal457AccountHasNoPenaltyTax = False
        End If

        Trace(CurrentYear, FromAccount.Title & ", --Starting Transfer Instruction--")

        ' TransferAvailableAmount is the balance at the start of this sequence of transfers.
        ' TransferAllocatedAmount adds up what earlier instructions already took, so the
        ' difference is what is left now.
        AvailableBal = FromAccount.TransferAvailableAmount - FromAccount.TransferAllocatedAmount

        Trace(CurrentYear, FromAccount.Title & ", Current balance = " & ModuleDataSubRoutines.FormatDollars(AvailableBal, "###,###,###,##0"))

        DestinationOwnerType = ToAccount.ObjectType
        ' A person or a pension can't receive a transfer directly. An insurance destination
        ' records whether it has named beneficiaries to receive the money.
        Select Case DestinationOwnerType
            Case "person"
                ErrMsg = "You have mistakenly specified a person, " & RecipientDetails.OwnerPersonName & ", to directly receive a transfer from """ & FromAccount.Title & """ in " & Format(CurrentYear) & ". Instead, in order to correctly record the transactions of this estate, please specify an account owned by this person to be the recipient."
                Throw New ForecasterException(ErrMsg)
            Case "pension"
                ErrMsg = "You mistakenly specified a transfer from " & FromAccount.Title & " to " & ToAccount.Title & " in " & Format(CurrentYear) & ", but this destination can not receive transfers."
                Throw New ForecasterException(ErrMsg)
            Case "insurance"
                If ToAccount.Beneficiaries.Count > 0 Then
                    TransferDetails.RecipientsAreBeneficiaries = True
                Else
                    TransferDetails.RecipientsAreBeneficiaries = False
                End If
            Case Else
                'nonperson owner
        End Select

        Dim TaxSourceMiscText As String = ""
        Dim TaxSourceText As String = ""
        With TransferDetails
            'capture tax payout options
            If .RothConversionRollover = True OrElse .IRATaxableDistribution = True Then
                .IRATaxFromOtherSource = TransferObject.IRATaxFromOtherSourceOption
                .IRATaxFromIRAFunds = TransferObject.IRATaxFromIRAFundsOption
                .IRATaxFromSelectedAccount = TransferObject.IRATaxFromSelectedAccountOption
                '-------control against pay options not being selected
                If Not .IRATaxFromOtherSource AndAlso Not .IRATaxFromSelectedAccount Then .IRATaxFromIRAFunds = True
                .IRATaxSourceAccountTitle = TransferObject.IRATaxSourceTitle
                .IRASpecifiedTaxRate = TransferObject.IRATaxSpecifiedTaxRate
                ' A specified rate greater than zero overrides the owner's ordinary income tax
                ' rate. The rate and the chosen source only build TaxSourceText for the trace
                ' lines below.
                If .IRASpecifiedTaxRate > 0 Then
                    TaxSourceMiscText = FormatPercent(.IRASpecifiedTaxRate)
                Else
                    TaxSourceMiscText = FormatPercent(GetOrdinaryIncomeTaxRate(FromAccount, False, False))
                End If
                If .IRATaxFromOtherSource Then
                    TaxSourceText = " and pay " & TaxSourceMiscText & " tax amount from other external sources"
                ElseIf .IRATaxSourceAccountTitle IsNot Nothing AndAlso .IRATaxSourceAccountTitle.Length > 0 Then
                    TaxSourceText = " and pay " & TaxSourceMiscText & " tax amount from " & .IRATaxSourceAccountTitle
                ElseIf .IRATaxFromIRAFunds Then
                    TaxSourceText = " and pay " & TaxSourceMiscText & " tax amount, then deliver net amount"
                End If
            End If
        End With

        ' This first pass only writes the request to the trace. The second pass below does the
        ' work, in the same order of precedence: income only, sweep, percent, withdrawal amount,
        ' delivery amount.
        If TransferObject.TransferIncomeOnly Then
            If FromAccount.TaxNormalLongTermRealizedGains Then
                Trace(CurrentYear, FromAccount.Title & ", Request to transfer net realized gain only")
            Else
                Trace(CurrentYear, FromAccount.Title & ", Request to transfer income only")
            End If
        ElseIf TransferObject.SweepBalance Then
            Trace(CurrentYear, FromAccount.Title & ", Request to withdraw entire remaining balance of " & ModuleDataSubRoutines.FormatDollars(AvailableBal, "###,###,###,##0") & TaxSourceText)
        ElseIf TransferObject.TransferPercent > 0 Then
            Trace(CurrentYear, FromAccount.Title & ", Request to withdraw " & FormatPercent(TransferObject.TransferPercent) & TaxSourceText)
        ElseIf TransferObject.TransferWithdrawalAmount > 0 Then
            Trace(CurrentYear, FromAccount.Title & ", Request to withdraw " & FormatDollars(TransferObject.TransferWithdrawalAmount, "###,###,###,##0") & TaxSourceText)
        ElseIf TransferObject.TransferDeliveryAmount > 0 Then
            Trace(CurrentYear, FromAccount.Title & ", Request to deliver " & FormatDollars(TransferObject.TransferDeliveryAmount, "###,###,###,##0") & ", net after taxes")
        End If
        ' Income-only mode moves net realized gain when the account tracks long-term realized
        ' gains, and otherwise moves the year's income after its tax. With nothing available it
        ' writes a zero journal entry and returns without moving anything.
        If TransferObject.TransferIncomeOnly Then
            If FromAccount.TaxNormalLongTermRealizedGains Then
                If FromAccount.NetRealizedGain <= 0 Then
                    Trace(CurrentYear, FromAccount.Title & ", Attempted transfer when no net realized gain is available")
                    Call FromAccount.LogJournalEntry(CurrentYear, 0, "Attempted transfer of income when no net realized gain is available")
                    Exit Sub
                End If
                ' Zeroing NetRealizedGain keeps a later income-only instruction in the same year
                ' from moving the same gain again.
                SpecifiedAmt = FromAccount.NetRealizedGain
                FromAccount.NetRealizedGain = 0
            Else
                '----payout income, then reinvest principal amount
                If FromAccount.YearsIncome <= 0 Then
                    Trace(CurrentYear, FromAccount.Title & ", Attempted transfer when no income is available")
                    Call FromAccount.LogJournalEntry(CurrentYear, 0, "Attempted transfer of income when no income is available")
                    Exit Sub
                Else
                    ' The tax on the income is already taken off here, so TaxAmt is set to zero
                    ' below and the net amount is what gets delivered.
                    SpecifiedAmt = Round(FromAccount.YearsIncome - GetTaxAmountOnIncome(FromAccount.YearsIncome, FromAccount))
                End If
            End If
            TaxAmt = 0
            ActualAmt = SpecifiedAmt - TaxAmt
            TransferDetails.TransferResultAmount = ActualAmt
            ' A spouse who receives from a third party or an irrevocable trust pays no gift tax.
            ' Any other case takes the gift tax out of the specified amount.
            If TransferDetails.RecipientDetailsObject.OwnerIsASpouse AndAlso (TransferDetails.GrantorDetailsObject.OwnerIs3rdParty OrElse TransferDetails.GrantorDetailsObject.OwnerIsIrrevocableTrust) Then
                TransferDetails.NoGiftTax = True    '---do not compute gift tax since this is a married transaction
            Else
                TransferDetails.TakeGiftTaxFromSpecifiedAmount = True
            End If
            DoXferRecipientAccountingAndReturnDetails(CurrentYear, TransferDetails)
            With FromAccount
                .TransferAllocatedAmount = .TransferAllocatedAmount + SpecifiedAmt                '===reset balance
                .MoveoutAmountTotal = .MoveoutAmountTotal + SpecifiedAmt
            End With
        Else
            ' Sweep takes everything still available. Like the percent and withdrawal modes, it
            ' taxes conversions and IRA distributions with IraDistribtionTaxDue and other taxable
            ' payouts with GetTaxAmountOnPayoutAndAdjustCostBasis, so a rollover has zero tax.
            If TransferObject.SweepBalance Then
                '------------take remaining available in account
                SpecifiedAmt = AvailableBal
                If TransferDetails.RothConversionRollover = True OrElse TransferDetails.IRATaxableDistribution = True Then
                    TaxAmt = IraDistribtionTaxDue(SpecifiedAmt, TransferDetails)
                ElseIf PenaltyWillBeApplied Then
                    TaxAmt = GetTaxAmountOnPayoutAndAdjustCostBasis(TrnCode, SpecifiedAmt, CurrentYear, FromAccount, Normal457AccountHasNoPenaltyTax, True, 0)
                End If
                ActualAmt = SpecifiedAmt - TaxAmt
                TransferDetails.TransferResultAmount = ActualAmt
                TransferDetails.TakeGiftTaxFromSpecifiedAmount = True
                DoXferRecipientAccountingAndReturnDetails(CurrentYear, TransferDetails)
                With FromAccount
                    .TransferAllocatedAmount = .TransferAllocatedAmount + SpecifiedAmt
                End With
            ElseIf TransferObject.TransferPercent > 0 Then
                '------------percent of initial dollar balance
                With FromAccount
                    ' Percentages add up across instructions and are applied to the starting
                    ' balance, not to what remains. The check after the mode branches throws when
                    ' their total passes 100%.
                    .MoveoutPercentageTotal = .MoveoutPercentageTotal + TransferObject.TransferPercent
                    ' When the percentages reach exactly 100% and no dollar-amount transfer has
                    ' run, the last instruction sweeps the remainder so that rounding leaves
                    ' nothing behind. Example: 50% then 50% of 100,001 gives Round(50,000.5) =
                    ' 50,000 (Decimal rounds half to even), then a sweep of the remaining 50,001.
                    If .MoveoutPercentageTotal = 1 AndAlso .MoveoutAmountTotal = 0 Then
                        SpecifiedAmt = AvailableBal   '===just sweep last money in fund
                    Else
                        SpecifiedAmt = Round(.TransferAvailableAmount * TransferObject.TransferPercent)
                    End If
                End With
                If TransferDetails.RothConversionRollover = True OrElse TransferDetails.IRATaxableDistribution = True Then
                    TaxAmt = IraDistribtionTaxDue(SpecifiedAmt, TransferDetails)
                ElseIf PenaltyWillBeApplied Then
                    TaxAmt = GetTaxAmountOnPayoutAndAdjustCostBasis(TrnCode, SpecifiedAmt, CurrentYear, FromAccount, Normal457AccountHasNoPenaltyTax, True, 0)
                End If
                ActualAmt = SpecifiedAmt - TaxAmt
                TransferDetails.TransferResultAmount = ActualAmt
                TransferDetails.TakeGiftTaxFromSpecifiedAmount = True
                DoXferRecipientAccountingAndReturnDetails(CurrentYear, TransferDetails)
                With FromAccount
                    .TransferAllocatedAmount = .TransferAllocatedAmount + SpecifiedAmt
                End With
            ElseIf TransferObject.TransferWithdrawalAmount > 0 Then
                '---------Specified withdrawal amount before taxes
                If TransferObject.IndexRate > 0 Then
                    '----------compute withdrawal amount based on indexing
                    Yearx = CurrentYear - TransferObject.TransferStartYear
                    ' Yearx counts the years since the transfer start year. If the start year is
                    ' zero, Yearx equals CurrentYear and is reset to zero, so no indexing is
                    ' applied.
                    If Yearx = CurrentYear Then Yearx = 0
                    ' Example: 10,000 indexed at 3%, two years after the start year, is
                    ' Round(10,000 × 1.03²) = 10,609.
                    WithdrawalAmt = Round(TransferObject.TransferWithdrawalAmount * (1 + TransferObject.IndexRate) ^ Yearx)
                Else
                    WithdrawalAmt = TransferObject.TransferWithdrawalAmount
                End If
                ' In Monte Carlo, decision-rule and market simulations a withdrawal is capped at
                ' the available balance, because the overdraw check further down would otherwise
                ' throw.
                If RunningMonteCarlo OrElse RunningDecisionRules OrElse RunningMarketSim Then
                    '-----------do not allow account balance to go negative in a simulation
                    If WithdrawalAmt > AvailableBal Then
                        WithdrawalAmt = AvailableBal
                    End If
                End If
                SpecifiedAmt = WithdrawalAmt
                If TransferDetails.RothConversionRollover = True OrElse TransferDetails.IRATaxableDistribution = True Then
                    TaxAmt = IraDistribtionTaxDue(SpecifiedAmt, TransferDetails)
                ElseIf PenaltyWillBeApplied Then
                    TaxAmt = GetTaxAmountOnPayoutAndAdjustCostBasis(TrnCode, SpecifiedAmt, CurrentYear, FromAccount, Normal457AccountHasNoPenaltyTax, True, 0)
                End If
                ActualAmt = SpecifiedAmt - TaxAmt
                TransferDetails.TransferResultAmount = ActualAmt
                TransferDetails.TakeGiftTaxFromSpecifiedAmount = True
                DoXferRecipientAccountingAndReturnDetails(CurrentYear, TransferDetails)
                With FromAccount
                    .TransferAllocatedAmount = .TransferAllocatedAmount + SpecifiedAmt
                    .MoveoutAmountTotal = .MoveoutAmountTotal + SpecifiedAmt
                End With
            ElseIf TransferObject.TransferDeliveryAmount > 0 Then
                '---------specified delivery amount after taxes
                DeliveryAmt = TransferObject.TransferDeliveryAmount
                If PenaltyWillBeApplied Then
                    TaxAmt = GetTaxAmountOnPayoutAndAdjustCostBasis(TrnCode, DeliveryAmt, CurrentYear, FromAccount, Normal457AccountHasNoPenaltyTax, False, 0)
                End If
                ' Net delivery mode grosses up the payout so that what is left after tax equals
                ' the requested delivery. It uses the tax on the delivery amount as an effective
                ' rate Direct. Example: delivery 10,000 with tax 2,000 gives Direct 0.2 and a
                ' specified amount of 10,000 + Round(2,000 / 0.8) = 12,500, whose tax at 20%
                ' leaves 10,000.
                Direct = TaxAmt / DeliveryAmt
                SpecifiedAmt = DeliveryAmt + Round(TaxAmt / (1 - Direct))
                If RunningMonteCarlo OrElse RunningDecisionRules OrElse RunningMarketSim Then
                    '-----------do not allow account balance to go negative in a simulation
                    If SpecifiedAmt > AvailableBal Then
                        SpecifiedAmt = AvailableBal
                    End If
                End If
                ' The tax is recomputed on the grossed-up, possibly capped amount. With no
                ' penalty, TaxAmt stays zero and the delivery passes through unchanged.
                If PenaltyWillBeApplied Then
                    TaxAmt = GetTaxAmountOnPayoutAndAdjustCostBasis(TrnCode, SpecifiedAmt, CurrentYear, FromAccount, Normal457AccountHasNoPenaltyTax, False, 0)
                End If
                ActualAmt = SpecifiedAmt - TaxAmt
                TransferDetails.TransferResultAmount = ActualAmt
                ' Unlike the other modes, gift tax is not taken from the specified amount here,
                ' because the delivery figure is meant to reach the recipient in full.
                TransferDetails.TakeGiftTaxFromSpecifiedAmount = False
                DoXferRecipientAccountingAndReturnDetails(CurrentYear, TransferDetails)
                ' Gift taxes that fall on the grantor and the joint grantor in the recipient
                ' accounting are added up from GiftDetailsCollection, so that the source can be
                ' made to cover them as well.
                TotalExcessTaxes = 0
                If TransferDetails.GiftDetailsCollection IsNot Nothing Then
                    For Each GiftDetails In TransferDetails.GiftDetailsCollection
                        TotalExcessTaxes = TotalExcessTaxes + GiftDetails.GrantorTaxAmount + GiftDetails.JointGrantorTaxAmount
                    Next
                End If
                'Added to recompute transfer and net delivery when additional money is needed to cover only gift taxes paid on prior gifts
                '3.0.51
                GrantorTaxAmt = TransferObject.TransferDeliveryAmount + TotalExcessTaxes
                ' The gross-up is repeated with those gift taxes added to the delivery. Example:
                ' delivery 10,000 plus 1,000 of gift taxes is grossed up as 11,000.
                DeliveryAmt = GrantorTaxAmt
                If PenaltyWillBeApplied Then
                    TaxAmt = GetTaxAmountOnPayoutAndAdjustCostBasis(TrnCode, DeliveryAmt, CurrentYear, FromAccount, Normal457AccountHasNoPenaltyTax, False, 0)
                End If
                Direct = TaxAmt / DeliveryAmt
                SpecifiedAmt = DeliveryAmt + Round(TaxAmt / (1 - Direct))
                If RunningMonteCarlo OrElse RunningDecisionRules OrElse RunningMarketSim Then
                    '-----------do not allow account balance to go negative in a simulation
                    If SpecifiedAmt > AvailableBal Then
                        SpecifiedAmt = AvailableBal
                    End If
                End If

                ' Only this final tax computation passes True for the sixth argument, as the other
                ' amount modes do. Its SpecifiedAmt and TaxAmt are the values recorded in the
                ' source totals and the transaction log.
                If PenaltyWillBeApplied Then
                    TaxAmt = GetTaxAmountOnPayoutAndAdjustCostBasis(TrnCode, SpecifiedAmt, CurrentYear, FromAccount, Normal457AccountHasNoPenaltyTax, True, 0)
                End If
                ActualAmt = SpecifiedAmt - TaxAmt
                ' A net delivery raises both the allocated total and MoveoutAmountTotal. Any
                ' dollar amount in MoveoutAmountTotal stops a later 100% percent instruction from
                ' sweeping the remainder.
                With FromAccount
                    .TransferAllocatedAmount = .TransferAllocatedAmount + SpecifiedAmt
                    .MoveoutAmountTotal = .MoveoutAmountTotal + SpecifiedAmt
                End With
            Else
                ErrMsg = "You have mistakenly specified a transfer from " & FromAccount.Title & " in " & Format(CurrentYear) & " without an amount specified."
                Throw New ForecasterException(ErrMsg)
            End If
        End If

        ' These checks run after the recipient accounting, and each ends by throwing
        ' ForecasterException. The first catches percentages whose sum passes 100%, and the second
        ' catches any amount larger than the balance left when this instruction started.
        If FromAccount.MoveoutPercentageTotal > 1 Then
            ErrMsg = "The sum of all transfer percentages specified from " & FromAccount.Title & " in " & CurrentYear & " is " & FormatPercent(FromAccount.MoveoutPercentageTotal) & ", exceeding 100%. Transfer was not done."
            ' The longer explanation is added only when this instruction itself asks for 100% or
            ' more. In that case an earlier instruction with a 100% sweep is the likely cause, and
            ' the message points to the Sweep Balance option.
            If TransferObject.TransferPercent >= 1 Then
                ErrMsg = ErrMsg & vbCrLf & vbCrLf
                ErrMsg = ErrMsg & "This could be because your plan might be using the old logic of using 100% to sweep last remaining money after prior transfers. A change has been made to how the program handles transfers specified by percentages. "
                ErrMsg = ErrMsg & vbCrLf & vbCrLf
                ErrMsg = ErrMsg & "The old way applied the specified percentage to the remaining account balance, after any prior transfer was handled. So a final 100% always got whatever remained. "
                ErrMsg = ErrMsg & vbCrLf & vbCrLf
                ErrMsg = ErrMsg & "The new way applies the specified percentage to the beginning balance as it was at the start of the sequence of transfers. So a sequence of two transfer instructions for 50% and then 100% will generate an error, since they are asking for more than 100% in total."
                ErrMsg = ErrMsg & vbCrLf & vbCrLf
                ErrMsg = ErrMsg & "Use the new ""Sweep Balance"" transfer parameter to accomplish this objective."
                ErrMsg = ErrMsg & vbCrLf & vbCrLf
                ErrMsg = ErrMsg & "Browse on the Web to ""http://www.planning-help.example/newrule.html"" for more information."
                ErrMsg = ErrMsg & vbCrLf
                ErrMsg = ErrMsg & "####"
            End If
            Throw New ForecasterException(ErrMsg)
        ElseIf SpecifiedAmt > AvailableBal Then
            Trace(CurrentYear, FromAccount.Title & ", Attempted transfer of " & ModuleDataSubRoutines.FormatDollars(SpecifiedAmt, "###,###,###,##0") & " exceeds balance. Transfer was not done.")
            Call FromAccount.LogJournalEntry(CurrentYear, 0, "Attempted transfer of " & ModuleDataSubRoutines.FormatDollars(SpecifiedAmt, "###,###,###,##0") & " exceeds balance. Transfer was not done.")
            ErrMsg = "You have mistakenly specified more transfer amounts in " & Format(CurrentYear) & " than can be paid from " & FromAccount.Title
            ErrMsg = ErrMsg & ". Check each transfer's specified percentage or amount."
            ErrMsg = ErrMsg & " Your plan results could change if all transfers were done."
            Throw New ForecasterException(ErrMsg)
        End If

        '3.0.32
        '-------this code inserted to display taxes computed on any remainder gift
        If TransferDetails.GiftDetailsCollection IsNot Nothing Then
            ' Trace lines gathered while the gift taxes were computed are written out only now,
            ' after the amount checks have passed.
            For Each GiftDetails In TransferDetails.GiftDetailsCollection
                If GiftDetails.TraceLines.Count > 0 Then
                    For Each Traceline As String In GiftDetails.TraceLines
                        Trace(CurrentYear, Traceline)
                    Next
                End If
            Next
        End If

        '---display any IRAtax transfers that took place
        Dim TaxMsg As String
        ' The final gross amount and tax are stored on TransferDetails before
        ' LogTransferTransactions reads it.
        TransferDetails.WithdrawalAmount = SpecifiedAmt
        TransferDetails.WithdrawalTaxAmount = TaxAmt
        LogTransferTransactions(TransferDetails)
        ' A tax paid from a separately named account is traced against that account, and a Roth
        ' destination marks it as a conversion tax.
        If TransferDetails.IRATaxSourceAccountTitle IsNot Nothing AndAlso TransferDetails.IRATaxSourceAccountTitle.Length > 0 AndAlso TransferDetails.IRATaxamountPaid > 0 Then
            If ToAccount.RothIRA OrElse ToAccount.Roth401kPlan Then '-----this was a conversion - so show that
                TaxMsg = ", Tax payment for a conversion rollover into a Roth account = "
            Else
                TaxMsg = ", Tax payment for an IRA distribution = "
            End If
            Trace(CurrentYear, TransferDetails.IRATaxSourceAccountTitle & TaxMsg & ModuleDataSubRoutines.FormatDollars(TransferDetails.IRATaxamountPaid, "###,###,###,##0"))
        End If

        ' The money actually moves only here, using the delivery total that the recipient
        ' accounting computed. A failed move throws.
        If TransferAmountToDest(TransferDetails.TotalDeliveryAmount, ToAccount.Title, CurrentYear, FromAccount, False) Then
            ' Rollovers and transfers between spouses post the delivered amount, negated, into two
            ' of the year's result columns.
            If TransferDetails.TaxDeferredRollover OrElse (TransferDetails.GrantorDetailsObject.OwnerIsASpouse AndAlso TransferDetails.RecipientDetailsObject.OwnerIsASpouse) Then
                PlanResults.PostResultRecord(CurrentYear, 0, -TransferDetails.TotalDeliveryAmount, -TransferDetails.TotalDeliveryAmount, 0, 0)
            End If
        Else
            ErrMsg = "Unable to complete money transfer to " & ToAccount.Title & " from " & FromAccount.Title
            Throw New ForecasterException(ErrMsg)
        End If

    End Sub
#End Region


End Module
