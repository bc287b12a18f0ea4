' Works out and records the tax side of transfers between plan items. IraDistribtionTaxDue
' computes the tax on an IRA payout or Roth conversion, pays it from a chosen tax account where
' one is set, and passes any unpaid rest to CollectShortFallTaxPayment, which draws on ranked
' sources in turn. DoXferRecipientAccountingAndReturnDetails splits a transfer's result amount
' into per-recipient gifts and has FigureGiftTax fill in each one. LogTransferTransactions later
' reads those gifts back from the same TransferDetails object to post the source account's tax and
' transfer totals and write journal and trace lines, so the gift collection needs to be in place
' before the transfer is logged.
Option Strict Off
Option Explicit On

Partial Module ModuleCalculation2

    ''' <summary>
    ''' Returns the part of the computed distribution tax still unpaid after the selected tax
    ''' account and any shortfall sources have paid what they can. It returns zero when the tax is
    ''' marked as coming from another source, and the full computed tax when neither tax-source flag
    ''' is set. Along the way it adds to the tax account's YearsTaxPayments, journals the payment
    ''' and records it in TransferDetails.IRATaxamountPaid.
    ''' </summary>
    Private Function IraDistribtionTaxDue(ByVal Amount As Decimal, ByVal TransferDetails As TransferDetails) As Decimal
        Dim FixedPercent As Decimal

        Dim TransCode, CurrentYear As Integer
        Dim SourceObject As PlanItem
        Dim DestinationObject As PlanItem
        Dim CurrentTaxPaymentTarget As Decimal
        Dim PlanToBrokeTaxAccount As Decimal
        Dim IraTaxSourceAccount As PlanItem
        Dim CodeString As String
        Dim ShortFallTax As Decimal

        TransCode = TransferDetails.TransCode
        CurrentYear = TransferDetails.CurrentYear
        SourceObject = TransferDetails.SourceObject
        DestinationObject = TransferDetails.DestinationObject
        FixedPercent = TransferDetails.IRASpecifiedTaxRate
        CurrentTaxPaymentTarget = 0
        ' The Roth flag is true when the destination is a Roth IRA or Roth 401k, so conversions
        ' and plain distributions go through one tax computation; FixedPercent comes from
        ' IRASpecifiedTaxRate.
        CurrentTaxPaymentTarget = GetTaxAmountOnPayoutAndAdjustCostBasis(TransCode, Amount, CurrentYear, SourceObject, DestinationObject.RothIRA OrElse DestinationObject.Roth401kPlan, True, FixedPercent)
        'Now,reduce the target amount by the amount that has already been paid this year
        'and transferred from the plan accounts tax payment acount.
        If TransferDetails.IRATaxFromSelectedAccount Then
            ' The tax account is looked up by title on each call, and a title that matches nothing
            ' stops the calculation with a ForecasterException instead of skipping the tax.
            IraTaxSourceAccount = ReturnNamedObject(TransferDetails.IRATaxSourceAccountTitle)
            If IraTaxSourceAccount Is Nothing Then Throw New ForecasterException("Can't find " & TransferDetails.IRATaxSourceAccountTitle & ", IRA distribution tax not deducted.")
            ' Cash the tax account holds right now: the year's starting balance plus income and
            ' receipts, less the taxes, transfers and net payouts already booked this year. The
            ' same formula gives the new balance traced in LogTransferTransactions.
            PlanToBrokeTaxAccount = IraTaxSourceAccount.YearsStartingBalance + IraTaxSourceAccount.YearsIncome + IraTaxSourceAccount.YearsReceipts _
            - IraTaxSourceAccount.YearsTaxPayments - IraTaxSourceAccount.YearsTransfers - IraTaxSourceAccount.YearsNetPayout
            If DestinationObject.RothIRA OrElse DestinationObject.Roth401kPlan Then
                CodeString = "for a conversion rollover into a Roth account"
            Else
                CodeString = "for an IRA distribution"
            End If

            ' Three cases: the account covers the whole tax, covers part of it, or holds nothing
            ' (zero or negative), in which case no payment is logged, IRATaxamountPaid is left as
            ' it was and the full target goes to the shortfall step. For example, a 5,000 target
            ' against 3,000 available logs a 3,000 partial payment and leaves 2,000.
            If CurrentTaxPaymentTarget <= PlanToBrokeTaxAccount Then
                'Log IRA distribution tax payment
                IraTaxSourceAccount.YearsTaxPayments = IraTaxSourceAccount.YearsTaxPayments + CurrentTaxPaymentTarget
                IraTaxSourceAccount.LogJournalEntry(CurrentYear, CurrentTaxPaymentTarget, "Tax payment " & CodeString)
                TransferDetails.IRATaxamountPaid = CurrentTaxPaymentTarget
                CurrentTaxPaymentTarget = 0
            ElseIf PlanToBrokeTaxAccount > 0 Then
                'Log partial tax payment that will use up the IRA Distribution tax account
                IraTaxSourceAccount.YearsTaxPayments = IraTaxSourceAccount.YearsTaxPayments + PlanToBrokeTaxAccount
                IraTaxSourceAccount.LogJournalEntry(CurrentYear, PlanToBrokeTaxAccount, "Partial tax payment " & CodeString)
                TransferDetails.IRATaxamountPaid = PlanToBrokeTaxAccount
                CurrentTaxPaymentTarget = CurrentTaxPaymentTarget - PlanToBrokeTaxAccount
            End If
            'At this point the remaining tax payment needed is going to create a shortfall.
            'Now get the remaining tax payment by pulling from other sources if possible
            If CurrentTaxPaymentTarget > 0 Then
                Trace(CurrentYear, SourceObject.Title & ", " & IraTaxSourceAccount.Title & " is broke, tax due from shortfall sources = " & FormatDollars(CurrentTaxPaymentTarget))
                ' ShortFallTax has to start at zero because it is passed ByRef as the running
                ' balance that CollectShortFallTaxPayment compares against the target.
                ShortFallTax = 0
                CollectShortFallTaxPayment(CurrentYear, ShortFallTax, CurrentTaxPaymentTarget)
                ' Continuing the example, if the shortfall sources raise 1,500 of the 2,000 still
                ' due, 500 is returned as unpaid.
                CurrentTaxPaymentTarget = CurrentTaxPaymentTarget - ShortFallTax
            End If
        ElseIf TransferDetails.IRATaxFromOtherSource Then
            ' The tax is settled outside this routine, so nothing is returned as due.
            CurrentTaxPaymentTarget = 0
        End If
        Return CurrentTaxPaymentTarget
    End Function
    '
    'This routine collects cash from one or more sources until the tax payment target is met.
    'The order is determined by the source rank array list.
    '
    Public Sub CollectShortFallTaxPayment(ByVal CurrentYear As Integer, ByRef CurrentTaxPaymentBalance As Decimal, ByRef CurrentTaxPaymentTarget As Decimal)

        Dim PlanItem As PlanItem
        Dim SourceRankList As ArrayList
        Dim SourceAsset As SourceRank

        Dim p As Integer
        Dim WithdrawalOrder As Integer = 60

        SourceRankList = GetSourceRankArrayList(CurrentYear)
        ' With no ranked sources for the year it returns at once, leaving the balance untouched,
        ' so the caller sees nothing collected.
        If SourceRankList Is Nothing Then Return

        For p = 0 To SourceRankList.Count - 1
            SourceAsset = CType(SourceRankList.Item(p), SourceRank)
            PlanItem = CType(SourceAsset.Asset, PlanItem)
            DoOneAccountTransaction(PlanItem, WithdrawalOrder, CurrentYear, CurrentTaxPaymentBalance, CurrentTaxPaymentTarget, 0.0, False)
            ' The loop stops at the first source after which the collected balance reaches the
            ' target; if the list runs out first, the caller receives only a partial amount.
            If CurrentTaxPaymentTarget <= CurrentTaxPaymentBalance Then
                Return
            End If
        Next

    End Sub

    ''' <summary>
    ''' Posts a finished transfer to the source account and writes its narrative from amounts
    ''' earlier steps left in TransferDetails: WithdrawalAmount, WithdrawalTaxAmount and the
    ''' per-gift delivered and tax amounts. It also stores the total delivered in
    ''' TransferDetails.TotalDeliveryAmount.
    ''' </summary>
    Private Sub LogTransferTransactions(ByVal TransferDetails As TransferDetails)
        Dim CurrentYear As Integer
        Dim TransferFromAcountName As String

        Dim SourceObject As PlanItem
        Dim DestinationObject As PlanItem

        Dim GrantorTransferDescriptionForJournal As String
        Dim GrantorTaxDescriptionForJournal As String = ""
        Dim ThisGift As GiftDetails
        Dim GrantorGiftTaxExclusionAmount As Decimal
        Dim GrantorDeliveredAmount As Decimal
        Dim GrantorTaxAmount As Decimal
        Dim GrantorAmountPlusTax As Decimal
        Dim Grantor As PlanItem
        Dim GrantorUsedTotalLimit As Boolean
        Dim JointGrantorUsedTotalLimit As Boolean
        Dim JointGrantorGiftTaxExclusionAmount As Decimal
        Dim JointGrantorDeliveredAmount As Decimal
        Dim JointGrantorTaxAmount As Decimal
        Dim JointGrantorAmountPlusTax As Decimal
        Dim JointGrantor As PlanItem
        Dim GiftTaxRate As Decimal
        Dim JointGrantorGiftTaxExclusionDescription As String
        Dim GrantorGiftTaxExclusionDescription As String
        Dim DestinationObjectDescription As String
        Dim DestinationObjectTitle As String
        Dim WithdrawnFor As String
        Dim WithdrawNoTaxOrTaxPaidElsewhere As String
        Dim GisFtDeliveredDescription As String = ""
        Dim TransferDeliveredAmount As Decimal
        Dim TotalGiftTax As Decimal
        Dim WithdrawTaxDescriptionJournal As String
        Dim WithdrawalAmount As Decimal
        Dim WithdrawalTaxAmount As Decimal

        CurrentYear = TransferDetails.CurrentYear
        SourceObject = TransferDetails.SourceObject
        DestinationObject = TransferDetails.DestinationObject
        Grantor = TransferDetails.GrantorDetailsObject.OwnerObject
        JointGrantor = TransferDetails.GrantorDetailsObject.JointOwnerObject
        TransferFromAcountName = TransferDetails.SourceObject.Title
        DestinationObjectTitle = DestinationObject.Title

        WithdrawalAmount = TransferDetails.WithdrawalAmount
        WithdrawalTaxAmount = TransferDetails.WithdrawalTaxAmount
        DestinationObjectDescription = ""
        GisFtDeliveredDescription = ""
        GrantorTransferDescriptionForJournal = ""
        WithdrawNoTaxOrTaxPaidElsewhere = ""
        GrantorTaxDescriptionForJournal = ""
        WithdrawnFor = ""
        WithdrawTaxDescriptionJournal = "Tax paid for withdrawal"


        GiftTaxRate = GetGiftTaxRate(TransferDetails.CurrentYear)
        GrantorUsedTotalLimit = False
        JointGrantorUsedTotalLimit = False

        ' Money leaving an IRA for a non-IRA item is added to the source's
        ' YearsElectiveMoneyAmount; IRA-to-IRA moves are not counted.
        If SourceObject.ObjectType = "ira" AndAlso Not DestinationObject.ObjectType = "ira" Then
            SourceObject.YearsElectiveMoneyAmount = SourceObject.YearsElectiveMoneyAmount + WithdrawalAmount
        End If

        ' With NoGiftTax the delivered amount is the withdrawal less its tax; otherwise it is the
        ' sum of both grantors' delivered amounts over all gifts, with their gift taxes summed
        ' alongside. For example, gifts delivering 10,000 and 6,000 with 800 gift tax give 16,000
        ' delivered and 800 tax. A Nothing collection leaves both totals at zero.
        If TransferDetails.NoGiftTax Then
            'Only RMD withdrawal can have no gift return
            TotalGiftTax = 0.0
            TransferDeliveredAmount = WithdrawalAmount - WithdrawalTaxAmount
        ElseIf Not TransferDetails.GiftDetailsCollection Is Nothing Then
            For Each ThisGift In TransferDetails.GiftDetailsCollection
                TotalGiftTax = TotalGiftTax + ThisGift.GrantorTaxAmount + ThisGift.JointGrantorTaxAmount
                TransferDeliveredAmount = TransferDeliveredAmount + ThisGift.GrantorDeliveredAmount + ThisGift.JointGrantorDeliveredAmount
            Next
        End If
        TransferDetails.TotalDeliveryAmount = TransferDeliveredAmount
        ' Withdrawal tax and gift tax are both charged to the source, while only the delivered
        ' amount counts as a transfer, so the traced balance drops by delivered plus taxes.
        SourceObject.YearsTaxPayments = SourceObject.YearsTaxPayments + WithdrawalTaxAmount + TotalGiftTax
        SourceObject.YearsTransfers = SourceObject.YearsTransfers + TransferDeliveredAmount
        'Prepare text descriptions
        'Determine the amounts transferred or paid for tax.
        If WithdrawalTaxAmount + TotalGiftTax = 0.0 Then
            If TransferDetails.RothConversionRollover Then
                GrantorTransferDescriptionForJournal = "Rollover Roth conversion from "
                WithdrawNoTaxOrTaxPaidElsewhere = ", taxes paid elsewhere"
            ElseIf TransferDetails.TaxDeferredRollover Then
                GrantorTransferDescriptionForJournal = "Transfer from "
                WithdrawNoTaxOrTaxPaidElsewhere = ", no taxes"
            Else
                GrantorTransferDescriptionForJournal = "Transfer from "
                WithdrawNoTaxOrTaxPaidElsewhere = ", no taxes"
            End If
        Else
            If TransferDetails.RothConversionRollover Then
                GrantorTransferDescriptionForJournal = "Rollover Roth conversion from "
            Else
                GrantorTransferDescriptionForJournal = "Net transfer from "
            End If
            WithdrawNoTaxOrTaxPaidElsewhere = ", taxes shown below"
        End If
        Trace(CurrentYear, SourceObject.Title & ", " & GrantorTransferDescriptionForJournal & TransferFromAcountName & ", transferred " & FormatDollars(TransferDeliveredAmount) & " to " & DestinationObjectTitle & WithdrawNoTaxOrTaxPaidElsewhere)
        If WithdrawalTaxAmount > 0.0 AndAlso TotalGiftTax > 0.0 Then
            'both withdrawal tax and gift tax
            GrantorTaxDescriptionForJournal = "; withdrawal tax: " & Format(WithdrawalTaxAmount, "###,###,###,##0")
            GrantorTaxDescriptionForJournal = GrantorTaxDescriptionForJournal & ", gift tax: " & Format(TotalGiftTax, "###,###,###,##0")
        ElseIf WithdrawalTaxAmount > 0.0 Then
            'withdrawal tax only
            GrantorTaxDescriptionForJournal = " for withdrawal tax"
        ElseIf TotalGiftTax > 0.0 Then
            'gift tax only
            GrantorTaxDescriptionForJournal = " for gift tax"
        End If

        If WithdrawalTaxAmount + TotalGiftTax > 0.0 Then
            'withdrawal + gift tax is > 0 - so log the tax paid by the plan allowing for withdrawal and gift tax.
            Trace(CurrentYear, SourceObject.Title & ", Tax amount " & FormatDollars(WithdrawalTaxAmount + TotalGiftTax) & " paid by " & TransferFromAcountName & GrantorTaxDescriptionForJournal)
        End If
        ' The capital gains branch changes the tax entry's wording rather than the no-tax suffix;
        ' it runs only when withdrawal tax is positive, which takes the path below that never uses
        ' the suffix.
        If TransferDetails.RothConversionRollover Then
            WithdrawnFor = "Withdrawn for Roth conversion rollover to "
            WithdrawNoTaxOrTaxPaidElsewhere = ", tax paid elsewhere"
        ElseIf TransferDetails.TaxDeferredRollover Then
            WithdrawnFor = "Withdrawn for transfer to "
            WithdrawNoTaxOrTaxPaidElsewhere = ", no withdrawal tax"
        ElseIf SourceObject.ObjectType = "account" AndAlso SourceObject.TaxNormalLongTermRealizedGains AndAlso WithdrawalTaxAmount > 0 Then
            WithdrawnFor = "Withdrawn for transfer to "
            WithdrawTaxDescriptionJournal = "Capital gain tax paid on withdrawal"
        Else
            WithdrawnFor = "Withdrawn for transfer to "
            WithdrawNoTaxOrTaxPaidElsewhere = ", no withdrawal tax"
        End If
        ' With withdrawal tax, the gross withdrawal and its tax are journaled as two entries;
        ' without it, one entry carries the no-tax suffix, and a zero withdrawal writes nothing.
        If WithdrawalTaxAmount > 0.0 Then
            SourceObject.LogJournalEntry(CurrentYear, WithdrawalAmount, WithdrawnFor & DestinationObject.Title)
            Trace(CurrentYear, SourceObject.Title & ", " & WithdrawnFor & DestinationObject.Title & " " & FormatDollars(WithdrawalAmount))
            SourceObject.LogJournalEntry(CurrentYear, WithdrawalTaxAmount, WithdrawTaxDescriptionJournal)
            Trace(CurrentYear, SourceObject.Title & ", " & WithdrawTaxDescriptionJournal & " " & FormatDollars(WithdrawalTaxAmount))
        ElseIf WithdrawalAmount > 0.0 Then
            'No withdrawal tax
            SourceObject.LogJournalEntry(CurrentYear, WithdrawalAmount, WithdrawnFor & DestinationObject.Title & WithdrawNoTaxOrTaxPaidElsewhere)
            Trace(CurrentYear, SourceObject.Title & ", " & WithdrawnFor & DestinationObject.Title & " " & FormatDollars(WithdrawalAmount) & WithdrawNoTaxOrTaxPaidElsewhere)
        End If

        ' Running totals are traced only when earlier transfers or taxes this year already sit on
        ' the account, that is when the year's total exceeds this transfer's own amount.
        If SourceObject.YearsTransfers > TransferDeliveredAmount Then
            Trace(CurrentYear, SourceObject.Title & ", Transfers running total = " & FormatDollars(SourceObject.YearsTransfers))
        End If
        If SourceObject.YearsTaxPayments > WithdrawalTaxAmount + TotalGiftTax Then
            Trace(CurrentYear, SourceObject.Title & ", Taxes running total = " & FormatDollars(SourceObject.YearsTaxPayments))
        End If
        'Log the source account balance after the transfer
        Trace(CurrentYear, SourceObject.Title & ", New balance = " & FormatDollars(SourceObject.YearsStartingBalance + SourceObject.YearsIncome + SourceObject.YearsReceipts _
            - SourceObject.YearsTaxPayments - SourceObject.YearsTransfers - SourceObject.YearsNetPayout))

        ' The per-gift journal entries below need built gifts, so NoGiftTax transfers and a
        ' Nothing collection end here.
        If TransferDetails.NoGiftTax Then
            'no gift tax, when coming from RMD
            Exit Sub
        End If

        If TransferDetails.GiftDetailsCollection Is Nothing Then
            Exit Sub
        End If

        For Each ThisGift In TransferDetails.GiftDetailsCollection
            GrantorDeliveredAmount = ThisGift.GrantorDeliveredAmount
            JointGrantorDeliveredAmount = ThisGift.JointGrantorDeliveredAmount
            GrantorTaxAmount = ThisGift.GrantorTaxAmount
            JointGrantorTaxAmount = ThisGift.JointGrantorTaxAmount
            GrantorAmountPlusTax = GrantorDeliveredAmount + GrantorTaxAmount
            JointGrantorAmountPlusTax = JointGrantorDeliveredAmount + JointGrantorTaxAmount
            GrantorGiftTaxExclusionAmount = ThisGift.GrantorGiftTaxExclusionAmount
            JointGrantorGiftTaxExclusionAmount = ThisGift.JointGrantorGiftTaxExclusionAmount
            GrantorUsedTotalLimit = CBool(ThisGift.GrantorLifeTimeExclusionUsed)
            JointGrantorUsedTotalLimit = CBool(ThisGift.JointGrantorLifeTimeExclusionUsed)
            ' The giftee name is added in parentheses only when it differs from the destination
            ' title, as with a beneficiary of an insurance item.
            If DestinationObjectTitle = ThisGift.GifteeName Then
                DestinationObjectDescription = DestinationObjectTitle
            Else
                DestinationObjectDescription = DestinationObjectTitle & " (" & ThisGift.GifteeName & ")"
            End If
            If GrantorTaxAmount + JointGrantorTaxAmount = 0.0 Then
                GisFtDeliveredDescription = ", no gift tax"
            Else
                GisFtDeliveredDescription = ", gift tax shown below"
            End If
            ' One entry holds the net amount both grantors delivered to this giftee; any gift tax
            ' follows as separate entries.
            SourceObject.LogJournalEntry(CurrentYear, GrantorDeliveredAmount + JointGrantorDeliveredAmount, "Net transfer to " & DestinationObjectDescription & GisFtDeliveredDescription)
            ' The wording names the lifetime exclusion or the yearly per-recipient exclusion
            ' according to the gift's flag, showing the exclusion amount stored on the gift.
            If GrantorUsedTotalLimit Then
                GrantorGiftTaxExclusionDescription = "sheltered by " & Format(GrantorGiftTaxExclusionAmount, "###,###,###,##0") & " remaining lifetime exclusion amount"
            Else
                GrantorGiftTaxExclusionDescription = "sheltered by " & Format(GrantorGiftTaxExclusionAmount, "###,###,###,##0") & " remaining yearly exclusion amount to recipient"
            End If
            If JointGrantorUsedTotalLimit Then
                JointGrantorGiftTaxExclusionDescription = "sheltered by " & Format(JointGrantorGiftTaxExclusionAmount, "###,###,###,##0") & " remaining lifetime exclusion amount"
            Else
                JointGrantorGiftTaxExclusionDescription = "sheltered by " & Format(JointGrantorGiftTaxExclusionAmount, "###,###,###,##0") & " remaining yearly exclusion amount to recipient"
            End If
            If TransferDetails.NoGiftTax Then
                'Only RMD withdrawal can have no gift tax
            ElseIf GrantorTaxAmount + JointGrantorTaxAmount = 0.0 Then
                ' When neither grantor owes tax, each living grantor gets a zero-amount note
                ' naming the sheltering exclusion; a dead grantor, or a missing joint grantor,
                ' gets none.
                If Not Grantor.Dead Then
                    SourceObject.LogJournalEntry(CurrentYear, 0.0, "No gift tax due from " & Grantor.Title & ", " & GrantorGiftTaxExclusionDescription)
                End If
                If JointGrantor IsNot Nothing AndAlso Not JointGrantor.Dead Then
                    SourceObject.LogJournalEntry(CurrentYear, 0.0, "No gift tax due from " & JointGrantor.Title & ", " & JointGrantorGiftTaxExclusionDescription)
                End If
            ElseIf GrantorTaxAmount > 0.0 AndAlso JointGrantorTaxAmount > 0.0 Then
                'both gift tax
                SourceObject.LogJournalEntry(CurrentYear, GrantorTaxAmount, "Gift tax paid by " & Grantor.Title)
                SourceObject.LogJournalEntry(CurrentYear, JointGrantorTaxAmount, "Gift tax paid by " & JointGrantor.Title)
            ElseIf GrantorTaxAmount > 0.0 Then
                '   GRANTOR TAX IS > 0.0
                SourceObject.LogJournalEntry(CurrentYear, GrantorTaxAmount, "Gift tax paid by " & Grantor.Title)
                ' When only one grantor pays, the other gets the zero-amount no-tax note, again
                ' only while alive.
                If JointGrantor IsNot Nothing AndAlso Not JointGrantor.Dead Then
                    SourceObject.LogJournalEntry(CurrentYear, 0.0, "No gift tax due from " & JointGrantor.Title & ", " & JointGrantorGiftTaxExclusionDescription)
                End If
            ElseIf JointGrantorTaxAmount > 0.0 Then
                '   JOINT GRANTOR TAX IS > 0.0
                If Not Grantor.Dead Then
                    SourceObject.LogJournalEntry(CurrentYear, 0.0, "No gift tax due from " & Grantor.Title & ", " & GrantorGiftTaxExclusionDescription)
                End If
                SourceObject.LogJournalEntry(CurrentYear, JointGrantorTaxAmount, "Gift tax paid by " & JointGrantor.Title)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds the gifts a transfer makes and has FigureGiftTax compute each one's tax. The
    ''' collection is attached to TransferDetails first, so a NoGiftTax transfer still leaves an
    ''' empty collection rather than Nothing for later steps.
    ''' </summary>
    Private Sub DoXferRecipientAccountingAndReturnDetails(ByVal CurrentYear As Integer, ByVal TransferDetails As TransferDetails)
        Dim ThisGift As GiftDetails
        Dim GiftDetailsCollection As New Collection
        Dim DestinationObj As PlanItem = TransferDetails.DestinationObject
        Dim TempResult As Decimal
        Dim ThisBeneficiary As PlanItem
        Dim BeneficiaryCollection As PlanItem
        Dim BenefitAmount As Decimal
        Dim ThisBeneficiaryAmt As Decimal
        Dim AllocatedBenefitAmt As Decimal = 0

        'assign the array list
        TransferDetails.GiftDetailsCollection = GiftDetailsCollection

        'RMD can have no gift tax
        If TransferDetails.NoGiftTax Then Exit Sub

        ' Insurance paid for beneficiaries splits the transfer by each beneficiary's claim on
        ' BenefitAmount; everything else follows the recipient's ownership.
        If TransferDetails.DestinationObject.ObjectType = "insurance" AndAlso TransferDetails.RecipientsAreBeneficiaries Then
            'figure a gift for each of the beneficiaries for the amount they're colleted for
            BenefitAmount = TransferDetails.DestinationObject.BenefitAmount
            BeneficiaryCollection = TransferDetails.DestinationObject.Beneficiaries
            For Each ThisBeneficiary In BeneficiaryCollection.theCollection
                ' A Nothing entry ends the scan, so beneficiaries after it get no gift.
                If ThisBeneficiary Is Nothing Then Exit For
                ' A dead beneficiary is reported once per destination, guarded by
                ' BeneficiaryError, yet its gift is still figured.
                If Calculation.PersonDead(ThisBeneficiary.BeneficiaryName, TransferDetails.CurrentYear) Then
                    If Not DestinationObj.BeneficiaryError Then
                        UserErrorMsg(CurrentYear, "You have mistakenly specified a beneficiary, " + ThisBeneficiary.BeneficiaryName + ", for " + DestinationObj.Title + " who is not alive when beneficiaries are required. Results are in error.", DestinationObj, Globals.CalculationCancelled)
                        DestinationObj.BeneficiaryError = True
                    End If
                End If
                ' The claim is the percent of the benefit rounded to whole dollars, else the fixed
                ' amount, else the whole benefit; 0.4 of 250,000 gives 100,000.
                If ThisBeneficiary.BeneficiaryPercent > 0 Then
                    ThisBeneficiaryAmt = System.Math.Round(ThisBeneficiary.BeneficiaryPercent * BenefitAmount, 0)
                ElseIf ThisBeneficiary.BeneficiaryAmount > 0 Then
                    ThisBeneficiaryAmt = ThisBeneficiary.BeneficiaryAmount
                Else
                    ThisBeneficiaryAmt = BenefitAmount
                End If
                ' A beneficiary with no claim gets no gift and does not advance
                ' AllocatedBenefitAmt.
                If ThisBeneficiaryAmt > 0 Then
                    ThisGift = New GiftDetails()
                    GiftDetailsCollection.Add(ThisGift, Nothing, Nothing, Nothing)
                    ThisGift.GifteeName = ThisBeneficiary.BeneficiaryName
                    ThisGift.InsurancePremiumGift = True
                    ' Each beneficiary's gift is their share of the benefit applied to the
                    ' transfer amount. For example, a benefit of 100,000 with BeneficiaryPercent
                    ' 0.25 gives a share of 25,000, so a 4,000 transfer yields a 1,000 gift. Each
                    ' gift is rounded on the running total, so the gifts add up to the transfer.
                    ThisGift.GifteeResultAmount = System.Math.Round(TransferDetails.TransferResultAmount * ((AllocatedBenefitAmt + ThisBeneficiaryAmt) / BenefitAmount), 0) _
                        - System.Math.Round(TransferDetails.TransferResultAmount * (AllocatedBenefitAmt / BenefitAmount), 0)
                    AllocatedBenefitAmt = AllocatedBenefitAmt + ThisBeneficiaryAmt
                End If
            Next
        Else
            'figure the net receipt result for each titled owner
            If TransferDetails.RecipientDetailsObject.OwnerIs3rdParty OrElse TransferDetails.RecipientDetailsObject.OwnerIsIrrevocableTrust Then
                ' A third-party or irrevocable-trust owner receives the whole result as one gift
                ' named after the destination item itself.
                ThisGift = New GiftDetails()
                GiftDetailsCollection.Add(ThisGift)
                ThisGift.GifteeName = TransferDetails.DestinationObject.Title
                ThisGift.GifteeResultAmount = TransferDetails.TransferResultAmount
            ElseIf TransferDetails.RecipientDetailsObject.JointOwnerExists Then
                'split the amount between owners if recipient is 2 jointly
                ThisGift = New GiftDetails()
                GiftDetailsCollection.Add(ThisGift)
                ThisGift.GifteeName = TransferDetails.RecipientDetailsObject.OwnerPersonName
                ' The first owner's half is rounded to whole dollars and the second gets the
                ' remainder, so the two always sum to the result. Math.Round sends halves to the
                ' even number, so 1,001 splits as 500 and 501.
                TempResult = CDec(System.Math.Round(0.5 * CDbl(TransferDetails.TransferResultAmount), 0))
                ThisGift.GifteeResultAmount = TempResult
                ThisGift = New GiftDetails()
                GiftDetailsCollection.Add(ThisGift)
                ThisGift.GifteeName = TransferDetails.RecipientDetailsObject.JointOwnerPersonName
                ThisGift.GifteeResultAmount = TransferDetails.TransferResultAmount - TempResult
            Else
                ThisGift = New GiftDetails()
                GiftDetailsCollection.Add(ThisGift)
                ThisGift.GifteeName = TransferDetails.RecipientDetailsObject.OwnerPersonName
                ThisGift.GifteeResultAmount = TransferDetails.TransferResultAmount
            End If
        End If

        If GiftDetailsCollection.Count > 0 Then
            Dim TotalDistribution As Decimal = 0
            'Figure the gift tax for each gift
            For Each ThisGift In GiftDetailsCollection
                TotalDistribution = TotalDistribution + ThisGift.GifteeResultAmount
                FigureGiftTax(TransferDetails, ThisGift)
            Next
            ' Over-allocation throws once per destination: BeneficiaryError is set before
            ' throwing, so later calls skip it, and a flag already set for a dead beneficiary
            ' suppresses it as well.
            If TotalDistribution > TransferDetails.TransferResultAmount Then
                If Not TransferDetails.DestinationObject.BeneficiaryError Then
                    TransferDetails.DestinationObject.BeneficiaryError = True
                    Throw New ForecasterException("The allocation of benefits to the specified beneficiaries for " + TransferDetails.DestinationObject.Title + " do not add up tp 100%. Plan calculation is in error.")
                End If
            End If
        End If

    End Sub

End Module
