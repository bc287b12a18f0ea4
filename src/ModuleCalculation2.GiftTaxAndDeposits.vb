Option Strict Off
Option Explicit On

Imports System.Math

Partial Module ModuleCalculation2

#Region "Transfer an amount using the gift tax transfer method."
    ''' <summary>
    ''' Splits a gift between the grantor and a living joint-owner person, then applies the
    ''' per-recipient yearly exclusion and then the lifetime exclusion to each share. It writes the
    ''' tax and net delivered amounts into GiftDetails and appends explanation lines. The cumulative
    ''' gift, tax and premium totals on both owners are updated as a side effect, so calling this
    ''' twice for one gift counts it twice.
    ''' </summary>
    Private Sub FigureGiftTax(ByVal TransferDetails As Forecaster3.TransferDetails, ByVal GiftDetails As Forecaster3.GiftDetails)

        'KEY VARIABLES
        '   GiftDetails.GrantorDeliveredAmount () As Decimal - net amount actually delivered to gift grantor taxable estate
        '   GiftDetails.GrantorTaxAmount () As Decimal - amount of gift tax paid by grantor or grantor joints
        '   GiftDetails.JointGrantorDeliveredAmount () as Decimal - net amount actually delivered to gift grantor joint's taxable estate
        '   GiftDetails.JointGrantorTaxAmount () As Decimal - amount of gift tax paid by grantor joint
        '   GiftDetails.LifeTimeExclusionUsed () As Decimal - amount of life time gift exclusion used by grantor or grantor joints

        Dim CurrentYear As Integer = TransferDetails.CurrentYear

        Dim SourceObject As PlanItem = TransferDetails.SourceObject
        Dim DestinationObject As PlanItem = TransferDetails.DestinationObject

        Dim GrantorObject As PlanItem = TransferDetails.GrantorDetailsObject.OwnerObject 'the giftor
        Dim GrantorJointObject As PlanItem = TransferDetails.GrantorDetailsObject.JointOwnerObject 'the giftor's joint (gift recipient)

        'INPUTS
        Dim GrantorAmount As Decimal = GiftDetails.GifteeResultAmount 'the net amount after any death taxes yet to be taken from gift
        ' the INSTRUCTIONS to GIFT TAXES taken from a DESIGNATED AMOUNT REQUIRES the reverse calculation
        ' from the NET AMOUNT DELIVERED to the GIFTEE, we must calculate what the GROSS amount BEFORE TAXES was
        ' as we come here from a transfer not a will which uses the gifts from available spendable, ie. what did the available
        ' spendable grant to the will account BEFORE it paid any death taxes taken OUT of that spendable amount.
        Dim GiftTaxRate As Decimal = GetGiftTaxRate(TransferDetails.CurrentYear)
        'VARIABLES
        Dim DepositGrantor As Boolean = False
        Dim DepositJointGrantor As Boolean = False
        Dim JointGrantorGift As Decimal = 0D
        Dim GiftTaxAmount As Decimal = 0D
        Dim JointGiftTaxAmount As Decimal = 0D
        Dim GrantorTaxableGift As Decimal = 0D
        Dim JointGrantorTaxableGift As Decimal = 0D
        Dim JointGrantorDeductionAmount As Decimal = 0D
        Dim DeductionAmountUsed As Decimal = 0D
        Dim GrantorTaxableGiftAmount As Boolean = False
        Dim JointGrantorTaxableGiftAmount As Boolean = False
        Dim GrantorLifeTimeExclusionUsed As Boolean = False
        Dim JointGrantorLifeTimeExclusionUsed As Boolean = False
        Dim GrantorName As String = ""
        Dim JointGrantorName As String = ""
        Dim GifteeName As String = ""

        'SEE IF WE NEED TO ACTUALLY DO A TRANSFER OR IS THIS JUST A TAX COMPUTATION ONLY ROUTINE CALL NEEDING JUST THE TAX
        If TransferDetails.TaxDeferredRollover OrElse TransferDetails.NoGiftTax Then

            'JUST FIGURE OUT THE TAX AMOUNT AND SET THE AMOUNT DELIVERED TO THE GRANTOR TO THE GROSS AMOUNT
            GiftDetails.GrantorDeliveredAmount = GrantorAmount
            GiftDetails.GrantorTaxAmount = 0D

        Else 'HERE WE NEED THE TAX AMOUNTS AND TAXABLE GIFT AMOUNTS FOR THE INPUT GROSS GRANTOR'S SHARE OF THE GIFT CASH OR ASSETS

            GifteeName = DestinationObject.Title

            'NOW TEST THE JOINT OWNERSHIP STATUS OF THE GIFTOR AND USE THE PERSON'S JOINT OWNERSHIP STATUS TO BE THE "GRANTOR", not the account.
            Dim FoundPerson As PlanItem = ReturnNamedObject(GiftDetails.GifteeName)

            ' The split happens only when the joint owner is a living person. Otherwise the
            ' grantor carries the whole amount, and JointGrantorGift stays zero, so no joint trace
            ' lines are written.
            If Not GrantorJointObject Is Nothing AndAlso GrantorJointObject.ObjectType = "person" AndAlso Not GrantorJointObject.Dead Then

                Dim GrantorJointDead As Boolean = GrantorObject.Dead

                'TEST IF THE GRANTOR IS DEAD, THEN THE JOINT OWNER GIVES THE WHOLE GIFT
                If GrantorJointDead Then

                    'LOAD THE DEFAULT GROSS AMOUNT FOR THE GRANTOR JOINT OWNER
                    JointGrantorGift = GrantorAmount

                Else 'HERE WE NEED TO APPORTION THE GIFT ACCORDING TO THE JOINT OWNER'S PERCENTAGE TO GET THE GIFT SHARE OF THIS JOINT OWNER

                    ' The joint owner's share is always half, rounded to whole dollars with
                    ' Math.Round's default to-even rule. The grantor keeps the rest, so 1,001
                    ' splits as 500 to the joint owner and 501 to the grantor.
                    JointGrantorGift = Round(GrantorAmount / 2D, 0)

                End If

                'THE GRANTOR KEEPS THE REMAINING SHARE OF THE GIFT
                GrantorAmount = GrantorAmount - JointGrantorGift

                ' in all cases like a designated gift amount this Gifts GrantorAmount amount can be reduced by the amount paid for taxes on it by the Gift's Grantor.
                ' so lets first figure if there is any tax and if so lets reduce the gift amount that the gift giftee will receive.

                'we must reduce this gift's designated amount, as modeled, by the amount of gift tax paid on it by the gift grantor.

                'GRANTOR GIFT TAX COMPUTATION.

                'NEED TO DETERMINE IF WE HAVE AVAILABLE GIFT EXEMPTION LEFT

                'FIRST, TEST FOR ANY GIFT EXCLUSION APPLIES AND THE GIFT AMOUNT IS SUBJECT TO GIFT TAX.
                'ADD NEW GIFT TAX AMOUNT TO CUMULATIVE GIFT TAX FOR FUTURE TAXABLE GIFT COMPARISON

                JointGrantorDeductionAmount = YearlyGiftLimit - GrantorJointObject.GetTheCumulativeYearlyGiftBequests(FoundPerson.RecipientIndex)

                'ADD THIS GIFT BEQUEST AMOUNT TO THE CUMULATIVE FOR THIS RECIPIENT FOR FUTURE REFERENCE
                GrantorJointObject.AddToCumulativeYearlyGiftBequests(FoundPerson.RecipientIndex, JointGrantorGift)

                ' The remaining yearly exclusion was read before this gift was added to the
                ' recipient's cumulative, so it reflects earlier gifts only. It is floored at zero
                ' so that an exclusion already overused cannot raise the taxable amount.
                If JointGrantorDeductionAmount < 0 Then JointGrantorDeductionAmount = 0D

                ' This holds the yearly figure unless the lifetime test below overwrites it. The
                ' trace messages report whichever figure was applied last.
                GiftDetails.JointGrantorGiftTaxExclusionAmount = JointGrantorDeductionAmount

                If JointGrantorGift <= JointGrantorDeductionAmount Then 'there is no JointTaxableGift amount and no tax on it

                    DepositJointGrantor = True
                    JointGrantorTaxableGiftAmount = False

                Else 'TEST LIFETIME EXCLUSION

                    JointGrantorTaxableGiftAmount = True

                    ' When NotTaxAct2001 is set, the lifetime test is skipped and the taxable
                    ' amount is the gift minus only the remaining yearly exclusion.
                    If Not NotTaxAct2001 Then

                        ' Here the remaining lifetime exclusion replaces the remaining yearly
                        ' exclusion rather than adding to it. For example, a gift of 20,000 with
                        ' 15,000 yearly and 5,000 lifetime remaining is taxed on 20,000 - 5,000 =
                        ' 15,000.
                        JointGrantorDeductionAmount = LifeTimeGiftExclusion - GrantorJointObject.GetTheCumulative2001TaxActGifts

                        ' The whole gift, not just the part over the yearly exclusion, is added to
                        ' the lifetime cumulative. It is added after the remaining amount was read
                        ' and before the comparison, whether or not the gift ends up covered.
                        GrantorJointObject.AddToCumulative2001TaxActGifts(JointGrantorGift)

                        If JointGrantorDeductionAmount < 0 Then JointGrantorDeductionAmount = 0D

                        GiftDetails.JointGrantorGiftTaxExclusionAmount = JointGrantorDeductionAmount

                        If JointGrantorGift <= JointGrantorDeductionAmount Then 'there is no JointTaxableGift amount and no tax on it

                            ' -1 flags that the lifetime exclusion fully covered the joint owner's
                            ' share.
                            GiftDetails.JointGrantorLifeTimeExclusionUsed = -1D
                            DepositJointGrantor = True
                            JointGrantorLifeTimeExclusionUsed = False

                        Else

                            JointGrantorLifeTimeExclusionUsed = True

                        End If

                    End If

                End If

                ' DepositJointGrantor is set only when one of the exclusions covers the share in
                ' full, so no tax is due.
                If DepositJointGrantor Then

                    JointGrantorTaxableGift = 0D

                Else

                    'TEST IF THE GIFT AMOUNT IS CALCULATED ON THE DESIGNATED AMOUNT DELIVERED OR IF THE DESIGNATED AMOUNT ALREADY HAS TAKEN THE TAX OUT.
                    If Not TransferDetails.TakeGiftTaxFromSpecifiedAmount Then
                        ' we need to add that tax and add that tax amount to the cumulative of gifts amout for the recipient so the exclusion amount is reduced by this tax share amount for this reciepient
                        ' thus the JointGrantorGift Is the amount plus the tax amount
                        Dim JointGrantorGiftFound As Decimal = Round((JointGrantorGift - (JointGrantorDeductionAmount * GiftTaxRate)) / (1D - GiftTaxRate), 0)
                        ' so add this to the recipients cumulative gift listing
                        GrantorJointObject.AddToCumulativeYearlyGiftBequests(FoundPerson.RecipientIndex, JointGrantorGiftFound - JointGrantorGift)
                        ' Gross-up so the recipient still nets the designated share after tax:
                        ' gross = (net - exclusion * rate) / (1 - rate), because gross - rate *
                        ' (gross - exclusion) = net. For example, net 10,000, exclusion 4,000 and
                        ' rate 0.4 give (10,000 - 1,600) / 0.6 = 14,000 gross, tax 0.4 * 10,000 =
                        ' 4,000, and 10,000 delivered. The extra 4,000 goes into the yearly
                        ' cumulative for this recipient, so later gifts see the tax as already
                        ' given. The rate must be below 1, or the Decimal division fails.
                        JointGrantorGift = JointGrantorGiftFound
                    End If

                    JointGrantorTaxableGift = JointGrantorGift - JointGrantorDeductionAmount

                End If

                ' Tax is rounded to whole dollars, to even on a half.
                JointGiftTaxAmount = Round(JointGrantorTaxableGift * GiftTaxRate, 0)

                GrantorJointObject.CumulativeGiftTaxPaid += JointGiftTaxAmount

                'HANDLE INSURANCE PREMIUM GIFTS OPTION
                If GiftDetails.InsurancePremiumGift Then
                    ' Premium gifts record the grossed-up amount, not the net delivered.
                    GrantorJointObject.AddToCumulativeYearlyPremiumPaymentGifts(FoundPerson.RecipientIndex, JointGrantorGift)
                    GrantorJointObject.CumulativeInsurancePremiumPaymentGiftTaxPaid += JointGiftTaxAmount
                End If

                JointGrantorName = SourceObject.Title

                GiftDetails.JointGrantorTaxAmount = JointGiftTaxAmount

                ' With the gross-up, the net equals the designated share up to rounding. Without
                ' it, the net is the share less the tax.
                GiftDetails.JointGrantorDeliveredAmount = JointGrantorGift - JointGiftTaxAmount

            Else

                JointGrantorName = "account of " & GrantorObject.Title

            End If

            ' When the grantor is dead, the grantor's share gets no exclusion, tax or trace lines
            ' here. If the joint owner is alive, that share is already zero because the joint
            ' owner took the whole gift.
            If Not GrantorObject.Dead Then

                DeductionAmountUsed = YearlyGiftLimit - GrantorObject.GetTheCumulativeYearlyGiftBequests(FoundPerson.RecipientIndex)

                'ADD THIS GIFT BEQUEST AMOUNT TO THE CUMULATIVE FOR THIS RECIPIENT FOR FUTURE REFERENCE
                GrantorObject.AddToCumulativeYearlyGiftBequests(FoundPerson.RecipientIndex, GrantorAmount)

                If DeductionAmountUsed < 0 Then DeductionAmountUsed = 0D

                GiftDetails.GrantorGiftTaxExclusionAmount = DeductionAmountUsed

                ' The grantor's share follows the same yearly-then-lifetime rules as the joint
                ' owner's share above, against the grantor's own cumulatives.
                If GrantorAmount <= DeductionAmountUsed Then 'there is no GrantorTaxableGift amount and no tax on it

                    DepositGrantor = True
                    GrantorTaxableGiftAmount = False

                Else 'TEST LIFETIME EXCLUSION

                    GrantorTaxableGiftAmount = True

                    If Not NotTaxAct2001 Then

                        DeductionAmountUsed = LifeTimeGiftExclusion - GrantorObject.GetTheCumulative2001TaxActGifts

                        GrantorObject.AddToCumulative2001TaxActGifts(GrantorAmount)

                        If DeductionAmountUsed < 0 Then DeductionAmountUsed = 0D

                        GiftDetails.GrantorGiftTaxExclusionAmount = DeductionAmountUsed

                        If GrantorAmount <= DeductionAmountUsed Then 'there is no GrantorTaxableGift amount and no tax on it

                            ' -1 flags that the lifetime exclusion fully covered the grantor's
                            ' share.
                            GiftDetails.GrantorLifeTimeExclusionUsed = -1D
                            DepositGrantor = True
                            GrantorLifeTimeExclusionUsed = False

                        Else

                            GrantorLifeTimeExclusionUsed = True

                        End If

                    End If

                End If

                If DepositGrantor Then

                    GrantorTaxableGift = 0D

                Else

                    'TEST IF THE GIFT AMOUNT IS CALCULATED ON THE DESIGNATED AMOUNT DELIVERED OR IF THE DESIGNATED AMOUNT ALREADY HAS TAKEN THE TAX OUT.
                    If Not TransferDetails.TakeGiftTaxFromSpecifiedAmount Then
                        ' we need to add that tax and add that tax amount to the cumulative of gifts amout for the recipient so the exclusion amount is reduced by this tax share amount for this reciepient
                        Dim GrantorGiftFound As Decimal = Round((GrantorAmount - (DeductionAmountUsed * GiftTaxRate)) / (1D - GiftTaxRate), 0)
                        ' so add this to the recipients cumulative gift listing
                        GrantorObject.AddToCumulativeYearlyGiftBequests(FoundPerson.RecipientIndex, GrantorGiftFound - GrantorAmount)
                        GrantorAmount = GrantorGiftFound
                    End If

                    ' When TakeGiftTaxFromSpecifiedAmount is set, the amount is not grossed up, so
                    ' the tax comes out of the recipient's share.
                    GrantorTaxableGift = GrantorAmount - DeductionAmountUsed

                End If

                ' AMOUNT="GIFT RECIPIENT SHARE AMOUNT"
                ' WE DO NOT DIVIDE THE TAX BETWEEN THE CAPITAL BENEFICIARIES, AS EACH CAPITAL BENEFICIARY OF A TRUST GETS THEIR
                ' PERCENTAGE OF THE DISTRIBUTION, NET OF ANY WITHHELD TAX.  THIS IS NOT THE CASE THOUGH FOR DIRECT GIFT OF THE
                ' CASH, THE TAX IS PAID OUT OF THE GIFT GRANTOR'S ESTATE AND NOT OUT OF THE GIFT AMOUNT AS WHEN A TRUST MAKES
                ' A DISTRIBUTION

                GiftTaxAmount = Round(GrantorTaxableGift * GiftTaxRate, 0)

                GrantorObject.CumulativeGiftTaxPaid += GiftTaxAmount

                'HANDLE INSURANCE PREMIUM GIFTS OPTION
                If GiftDetails.InsurancePremiumGift Then
                    GrantorObject.AddToCumulativeYearlyPremiumPaymentGifts(FoundPerson.RecipientIndex, GrantorAmount)
                    GrantorObject.CumulativeInsurancePremiumPaymentGiftTaxPaid += GiftTaxAmount
                End If

                JointGrantorName = SourceObject.Title

                GiftDetails.GrantorTaxAmount = GiftTaxAmount
                GiftDetails.GrantorDeliveredAmount = GrantorAmount - GiftTaxAmount

                GiftDetailsTrace(GiftDetails, CurrentYear, SourceObject.Title & ", Gift from " & GrantorObject.Title & " to " & DestinationObject.Title & " (" & GiftDetails.GifteeName & ")")

                GiftDetailsTrace(GiftDetails, CurrentYear, SourceObject.Title & ", Gift's share of gross amount obtained from account = " & FormatDollars(GrantorAmount, "###,###,###,##0"))

                If GiftTaxAmount > 0D Then

                    ' A positive tax with the lifetime flag clear means either the yearly
                    ' exclusion was exceeded or NotTaxAct2001 skipped the lifetime test.
                    If GrantorLifeTimeExclusionUsed Then
                        GiftDetailsTrace(GiftDetails, CurrentYear, SourceObject.Title & ", Gift amount exceeded remaining life time exclusion of " & FormatDollars(GiftDetails.GrantorGiftTaxExclusionAmount, "###,###,###,##0"))
                    Else
                        GiftDetailsTrace(GiftDetails, CurrentYear, SourceObject.Title & ", Gift amount exceeded yearly threshold for total gifts to this recipient of " & FormatDollars(GiftDetails.GrantorGiftTaxExclusionAmount, "###,###,###,##0"))
                    End If
                    GiftDetailsTrace(GiftDetails, CurrentYear, SourceObject.Title & ", Gift amount over exclusion and taxable = " & FormatDollars(GrantorTaxableGift, "###,###,###,##0"))
                    GiftDetailsTrace(GiftDetails, CurrentYear, SourceObject.Title & ", Gift tax rate is " & ModuleSubRoutines.FormatPercent(GiftTaxRate))
                    GiftDetailsTrace(GiftDetails, CurrentYear, SourceObject.Title & ", Gift tax paid by " & GrantorObject.Title & " = " & FormatDollars(GiftTaxAmount, "###,###,###,##0"))
                    GiftDetailsTrace(GiftDetails, CurrentYear, SourceObject.Title & ", Gift net amount delivered = " & FormatDollars(GiftDetails.GrantorDeliveredAmount, "###,###,###,##0"))

                Else

                    ' A taxable share with no tax means the lifetime exclusion absorbed the part
                    ' over the yearly exclusion.
                    If GrantorTaxableGiftAmount Then
                        GiftDetailsTrace(GiftDetails, CurrentYear, SourceObject.Title & ", Gift amount sheltered by remaining life time exclusion of " & FormatDollars(GiftDetails.GrantorGiftTaxExclusionAmount, "###,###,###,##0"))
                    Else
                        GiftDetailsTrace(GiftDetails, CurrentYear, SourceObject.Title & ", Gift amount sheltered by remaining yearly threshold for total gifts to this recipient of " & FormatDollars(GiftDetails.GrantorGiftTaxExclusionAmount, "###,###,###,##0"))
                    End If
                    GiftDetailsTrace(GiftDetails, CurrentYear, SourceObject.Title & ", No gift tax paid by " & GrantorObject.Title)

                End If

            End If

            ' Joint lines are written after the grantor's, so the trace lists the grantor first.
            If JointGrantorGift > 0D Then

                GiftDetailsTrace(GiftDetails, CurrentYear, SourceObject.Title & ", Gift from " & GrantorJointObject.Title & " to " & DestinationObject.Title & " (" & GiftDetails.GifteeName & ")")

                GiftDetailsTrace(GiftDetails, CurrentYear, SourceObject.Title & ", Gift's share of gross amount obtained from account = " & FormatDollars(JointGrantorGift, "###,###,###,##0"))

                If JointGiftTaxAmount > 0D Then

                    If JointGrantorLifeTimeExclusionUsed Then
                        GiftDetailsTrace(GiftDetails, CurrentYear, SourceObject.Title & ", Gift gross amount exceeded remaining life time exclusion of " & FormatDollars(GiftDetails.JointGrantorGiftTaxExclusionAmount, "###,###,###,##0"))
                    Else
                        GiftDetailsTrace(GiftDetails, CurrentYear, SourceObject.Title & ", Gift gross amount exceeded yearly threshold for total gifts to this recipient of " & FormatDollars(GiftDetails.JointGrantorGiftTaxExclusionAmount, "###,###,###,##0"))
                    End If
                    GiftDetailsTrace(GiftDetails, CurrentYear, SourceObject.Title & ", Gift amount over exclusion and taxable = " & FormatDollars(JointGrantorTaxableGift, "###,###,###,##0"))
                    GiftDetailsTrace(GiftDetails, CurrentYear, SourceObject.Title & ", Gift tax rate is " & ModuleSubRoutines.FormatPercent(GiftTaxRate))
                    GiftDetailsTrace(GiftDetails, CurrentYear, SourceObject.Title & ", Gift tax paid by " & GrantorJointObject.Title & " = " & FormatDollars(JointGiftTaxAmount, "###,###,###,##0"))
                    GiftDetailsTrace(GiftDetails, CurrentYear, SourceObject.Title & ", Gift net amount delivered = " & FormatDollars(GiftDetails.JointGrantorDeliveredAmount, "###,###,###,##0"))

                Else

                    If JointGrantorTaxableGiftAmount Then
                        GiftDetailsTrace(GiftDetails, CurrentYear, SourceObject.Title & ", Gift amount sheltered by remaining life time exclusion of " & FormatDollars(GiftDetails.JointGrantorGiftTaxExclusionAmount, "###,###,###,##0"))
                    Else
                        GiftDetailsTrace(GiftDetails, CurrentYear, SourceObject.Title & ", Gift amount sheltered by remaining yearly threshold for total gifts to this recipient of " & FormatDollars(GiftDetails.JointGrantorGiftTaxExclusionAmount, "###,###,###,##0"))
                    End If
                    GiftDetailsTrace(GiftDetails, CurrentYear, SourceObject.Title & ", No gift tax paid by " & GrantorJointObject.Title)

                End If

            End If

        End If 'NOT PREVIOUSLY DEVELOPED GIFT TAX AMOUNT TRANSFER TAX CALCULATION

    End Sub

    Private Sub GiftDetailsTrace(ByRef GiftDetails As GiftDetails, ByVal CurrentYear As Integer, ByVal TraceLine As String)

        ' Lines are kept in call order, and CurrentYear is not recorded with them.
        GiftDetails.TraceLines.Add(TraceLine)

    End Sub
#End Region

#Region "Collect deposits."
    ''' <summary>
    ''' Adds up this year's applicable deposits to CallerObject, raising its receipts and any cost
    ''' basis or trust basis, and returns the total. It returns 0 when the owner is not alive, when
    ''' there are no deposits, or after any exception.
    ''' </summary>
    Private Function CollectDeposits(ByVal TransCode As Integer, ByVal CurrentYear As Integer, ByVal CallerObject As PlanItem) As Decimal

        Dim thisItem As PlanItem
        Dim DepositCollection As PlanCollection
        Dim DepositAmount As Decimal
        Dim ReturnDepositAmount As Decimal
        Dim DepositYear As Integer
        Dim ShowRunningTotal As Boolean

        Try
            'handle pension which can not make deposits
            If Not Calculation.OwnerAlive(CurrentYear, CallerObject) Then Exit Function
            'GET THE DEPOSIT COLLECTION FROM THE CURRENT PLANITEM
            DepositCollection = CallerObject.Deposits

            'TEST IF WE HAVE ANY
            If DepositCollection Is Nothing Then Exit Function
            'ANALYZE EACH
            For Each thisItem In DepositCollection.theCollection
                With thisItem
                    If .IgnoreNow Then
                        'forget this one
                    Else
                        'TEST IF DEPOSIT APPLIES TO THIS YEAR
                        If Not (.DepositStartYear > CurrentYear OrElse (CurrentYear >= (.DepositStartYear + .DepositPeriodYears) AndAlso .DepositPeriodYears <> 0)) Then
                            'handle pension which is not supposed to be able to accept more deposits
                            Select Case CallerObject.ObjectType
                                ' Reached only when the deposit window covers CurrentYear: from
                                ' DepositStartYear through DepositStartYear + DepositPeriodYears -
                                ' 1, or open-ended when the period is 0. A start year Y with
                                ' period 3 covers Y, Y+1 and Y+2.
                                Case "pension"
                                    'NOT GOOD
                                    Throw New ForecasterException("You mistakenly specified a deposit to " & CallerObject.Title & ", but this pension can not accept deposits.")
                                Case "annuity"
                                    If CallerObject.VariableAnnuity Then
                                        ' A variable annuity accepts deposits until its
                                        ' commencement year. A commencement year of 0 means it has
                                        ' not been annuitized.
                                        If CallerObject.AnnuityCommencementYear <> 0 AndAlso CallerObject.AnnuityCommencementYear <= CurrentYear Then
                                            Throw New ForecasterException("The variable annuity " & CallerObject.Title & " was annuitized in " & Format(CallerObject.AnnuityCommencementYear) & " and started its distribution phase. You have mistakenly specified a deposit to this annuity in " & Format(CurrentYear) & ".")
                                        End If
                                    Else
                                        'single premium immediate annuity
                                        Throw New ForecasterException("You mistakenly specified a deposit to " & CallerObject.Title & ", but this annuity can not accept deposits.")
                                    End If
                            End Select

                            ' This balance is taken before the deposit is added to YearsReceipts.
                            Trace(CurrentYear, CallerObject.Title & ", Current balance = " & FormatDollars(CallerObject.YearsStartingBalance + CallerObject.YearsIncome + _
                              CallerObject.YearsReceipts - CallerObject.YearsTaxPayments - CallerObject.YearsTransfers - _
                              CallerObject.YearsNetPayout, "###,###,###,##0"))

                            'ADJUST FOR INDEXING
                            If .IndexRate > 0 Then
                                ' Indexing compounds once per year since the start. For example,
                                ' 1,000 at 0.03, two years in, gives 1,000 * 1.03^2 = 1,060.9,
                                ' rounded to 1,061. The math runs in Double and is converted back
                                ' to Decimal.
                                DepositYear = CurrentYear - .DepositStartYear
                                ' A start year of 0 would make the exponent the whole calendar
                                ' year, so it is treated as no indexing.
                                If DepositYear = CurrentYear Then DepositYear = 0
                                DepositAmount = CDec(Math.Round(Convert.ToDouble(.DepositAmount) * Math.Pow(Convert.ToDouble(1D + .IndexRate), DepositYear), 0))
                            Else
                                ' A zero or negative IndexRate leaves the amount unindexed.
                                DepositAmount = .DepositAmount
                            End If

                            'INCREMENT RECEIPTS
                            CallerObject.YearsReceipts += DepositAmount

                            'LET THE USER SEE THE RECEIPTS RUNNING TOTAL
                            ShowRunningTotal = CallerObject.YearsReceipts > DepositAmount

                            'TEST FOR SPECIAL IRA DEPOSIT
                            If CallerObject.ObjectType = "ira" AndAlso .DepositAddsToCostBasis Then

                                ' True raises the IRA's cost basis by this after-tax amount,
                                ' whereas the pre-tax path below passes False.
                                CallerObject.LogJournalEntry(CurrentYear, DepositAmount, "Received after-tax contribution.")
                                'trace the IRA or trust after tax deposit
                                Trace(CurrentYear, CallerObject.Title & ", Received after-tax contribution = " & FormatDollars(DepositAmount, "###,###,###,##0"))

                                ' YearsReceipts exceeds this deposit only when earlier receipts
                                ' were booked this year, so the running total is shown only when
                                ' it differs from the deposit.
                                If ShowRunningTotal Then
                                    Trace(CurrentYear, CallerObject.Title & ", Receipts running total = " & FormatDollars(CallerObject.YearsReceipts, "###,###,###,##0"))
                                End If

                                Trace(CurrentYear, CallerObject.Title & ", New balance = " & FormatDollars(CallerObject.YearsStartingBalance + CallerObject.YearsIncome + _
                                  CallerObject.YearsReceipts - CallerObject.YearsTaxPayments - CallerObject.YearsTransfers - _
                                  CallerObject.YearsNetPayout, "###,###,###,##0"))

                                'INCREMENT THE IRA'S CONTRIBUTION VALUE
                                Calculation.SetCurrentIraCostBasisAndBalanceAmounts(CurrentYear, DepositAmount, CallerObject, True)

                            ElseIf CallerObject.ObjectType = "ira" Then
                                'PRE TAX CONTRIBUTION OR ROLLOVER

                                CallerObject.LogJournalEntry(CurrentYear, DepositAmount, "Received pre-tax contribution.")

                                'trace the irapension pre-tax deposit
                                Trace(CurrentYear, CallerObject.Title & ", Received pre-tax contribution = " & FormatDollars(DepositAmount, "###,###,###,##0"))

                                If ShowRunningTotal Then
                                    Trace(CurrentYear, CallerObject.Title & ", Receipts running total = " & FormatDollars(CallerObject.YearsReceipts, "###,###,###,##0"))
                                End If

                                Trace(CurrentYear, CallerObject.Title & ", New balance = " & FormatDollars(CallerObject.YearsStartingBalance + CallerObject.YearsIncome + _
                                  CallerObject.YearsReceipts - CallerObject.YearsTaxPayments - CallerObject.YearsTransfers - _
                                  CallerObject.YearsNetPayout, "###,###,###,##0"))

                                'THERE IS NO CHANGE IN THE IRA COSTBASIS GOING FORWARD BUT WE DECREMENT THE CURRENTIRA BALANCE WITH THE DEPOSIT
                                Calculation.SetCurrentIraCostBasisAndBalanceAmounts(CurrentYear, DepositAmount, CallerObject, False)

                            Else

                                'REGULAR YEARLY DEPOSIT
                                CallerObject.LogJournalEntry(CurrentYear, DepositAmount, "Deposit received.")
                                'trace the  deposit
                                Trace(CurrentYear, CallerObject.Title & ", Received deposit = " & FormatDollars(DepositAmount, "###,###,###,##0"))

                                If ShowRunningTotal Then
                                    Trace(CurrentYear, CallerObject.Title & ", Receipts running total = " & FormatDollars(CallerObject.YearsReceipts, "###,###,###,##0"))
                                End If

                                Trace(CurrentYear, CallerObject.Title & ", New balance = " & FormatDollars(CallerObject.YearsStartingBalance + CallerObject.YearsIncome + _
                                  CallerObject.YearsReceipts - CallerObject.YearsTaxPayments - CallerObject.YearsTransfers - _
                                  CallerObject.YearsNetPayout, "###,###,###,##0"))

                            End If

                            'INCREMENT CUMULATIVE CONTRIBUTION VALUE
                            If CallerObject.ObjectType = "annuity" AndAlso CallerObject.VariableAnnuity Then
                                ' Only variable annuities track contributions; other annuities
                                ' have already thrown above.
                                CallerObject.CumulativeContributionValue += DepositAmount
                                Trace(CurrentYear, CallerObject.Title & ", Cumulative contribution value increase = " & FormatDollars(DepositAmount, "###,###,###,##0"))
                                Trace(CurrentYear, CallerObject.Title & ", New cumulative contribution value = " & FormatDollars(CallerObject.CumulativeContributionValue, "###,###,###,##0"))
                            End If

                            'INCREMENT AdjustedCostBasis AND OverAllIrrevocableTrustBasis ONLY FOR AN ACCOUNT
                            If CallerObject.ObjectType = "account" Then

                                'TEST IF ACCOUNT IS SUBJECT TO SALE OF PROPERTY, THUS HAS A BASIS FOR HOLDING THE PROPERTY
                                If CallerObject.TaxNormalLongTermRealizedGains Then

                                    'ADD THE DEPOSIT AMOUNT TO FIGURE THE NEW ADJUSTED COST BASIS FOR THIS ACCOUNT's PROPERTY
                                    CallerObject.AdjustedCostBasis += DepositAmount

                                    'TRACE THE CHANGE
                                    Trace(CurrentYear, CallerObject.Title & ", Adjusted cost basis increase = " & FormatDollars(DepositAmount, "###,###,###,##0"))
                                    ' AdjustedCostBasis grows only for accounts taxed on long-term
                                    ' realized gains.
                                    Trace(CurrentYear, CallerObject.Title & ", New cost basis = " & FormatDollars(CallerObject.AdjustedCostBasis, "###,###,###,##0"))

                                End If

                                'IF THIS IS AN IRREVOCABLE TRUST IT HAS A "BASIS" SIMILAR TO AN IRA'S COST BASIS OF UNTAXED CONTRIBUTIONS FOR THE DEATH TAX AND GRANTOR TRUST TAX STEPPED-UP BASIS COMPUTATION PROCESS.

                                If CallerObject.IrrevocableTrust Then

                                    'THE PRE-TAX DEPOSITS OF THE SETTLOR INCREMENT THE TRUST BASIS
                                    Calculation.OverAllIrrevocableTrustBasis += DepositAmount
                                    ' OverAllIrrevocableTrustBasis is held on Calculation rather
                                    ' than on CallerObject, so deposits to every irrevocable trust
                                    ' account add to the same total.
                                    Trace(CurrentYear, CallerObject.Title & ", Received " & FormatDollars(DepositAmount, "###,###,###,##0") & " resulting in new OverAllIrrevocableTrustBasis = " & FormatDollars(Calculation.OverAllIrrevocableTrustBasis, "###,###,###,##0"))

                                End If

                            End If

                            'ADD UP THE DEPOSITS AMOUNT
                            ReturnDepositAmount += DepositAmount

                        End If
                    End If
                End With
            Next
            DepositCollection = Nothing
            'return all deposit adjusted amount
            CollectDeposits = ReturnDepositAmount

        Catch ForecasterEx As ForecasterException

            ' show user and shut down the plan year
            CallerObject.DepositError = True
            ' The throw stops the loop partway. Deposits already added to YearsReceipts and the
            ' bases stay, while the function returns 0.
            Dim msg As String = ForecasterEx.Message
            msg &= ControlChars.CrLf & "Deposit was not made."
            msg &= ControlChars.CrLf & "Plan results are in error."
            UserErrorMsg(CurrentYear, msg, CallerObject, Globals.CalculationCancelled)
        Catch exApp As ApplicationException
            ' Catch clauses are tried in order, so the specific ones must stay above Catch ex As
            ' Exception.
            ExceptionManager.Publish(exApp)
            ShowMsgBox(exApp.Message & ControlChars.CrLf & ControlChars.CrLf & "1. CollectDeposits.", vbCritical, "Forecaster", MessageBoxButtons.OK)
            Globals.CalculationCancelled = True
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            ShowMsgBox(ex.Message & ControlChars.CrLf & ControlChars.CrLf & "2. CollectDeposits.", vbCritical, "Forecaster", MessageBoxButtons.OK)
            Globals.CalculationCancelled = True
        End Try

    End Function
#End Region

End Module
