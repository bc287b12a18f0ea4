' Loads a PlanItem's fields from an open archive file, where ObjectType chooses which kind of
' record is read and each kind has its own fixed sequence of values. ReadVB6Properties reads a
' three-part version header for each kind it loads and folds it into one number with
' ReadVB6Archive.ObjectsAreSpecification. It then pulls values in order through
' ReadVB6Archive.GetProperty, stopping early when the version shows that later values are absent.
' The annuity, account, insurance, ira and pension kinds end every path with
' ReadVB6Archive.ReadAccountInstructions on the same file number and this object, so their
' instructions follow the properties in the stream. The result is True when a record was read and
' False for kinds that are skipped or not listed.
Option Strict Off
Option Explicit On

Partial Friend Class PlanItem
    Implements IComparable
    ''' <summary>
    ''' Filled only by beneficiary, transfer, deposit, cost and withdrawal records, as the last of
    ''' their common values before any optional description.
    ''' </summary>
    Public ParentTitle As String
    ''' <summary>
    ''' Read only for transfer, deposit, cost and withdrawal records of version 15 or higher; older
    ''' records leave it unchanged.
    ''' </summary>
    Public ShowDescription As Boolean
    ''' <summary>
    ''' Annuity and account records copy Owner and JointOwner from the initial values right after
    ''' reading them, while insurance, ira and pension records read Owner directly.
    ''' </summary>
    Public Owner As String
    Public JointOwner As String
    ''' <summary>
    ''' InitialOwner and InitialJointOwner are read only by annuity and account records.
    ''' </summary>
    Public InitialOwner As String
    Public InitialJointOwner As String
    Public StartingValue As Decimal
    ''' <summary>
    ''' Read last before the account instructions, and only when the annuity, account or ira version
    ''' is 10 or higher; insurance and pension records never set it here.
    ''' </summary>
    Public ShortfallPayoutRank As Short
    ''' <summary>
    ''' These Decimal rates are stored as Single values, pass through the ROIsdX buffer and CDec,
    ''' and so carry only Single precision.
    ''' </summary>
    Public SpecificROIForThisAccount As Decimal
    ''' <summary>
    ''' Read only when the annuity, account, insurance or ira version is 8 or higher; pension
    ''' records never set it.
    ''' </summary>
    Public SpecificSDForThisAccountROI As Decimal
    Public SpecificFedTaxRateForThisAccount As Decimal
    Public SingleLifeAnnuityAmount As Decimal
    Public TermCertainPeriod As Short
    Public TermCertainAmount As Decimal
    Public ContingentAnnuitantLifeAnnuityAmount As Decimal
    ''' <summary>
    ''' Set by annuity and pension records, both through the Single buffer.
    ''' </summary>
    Public ContingentBeneficiaryPercentage As Decimal
    Public StartingContributionValue As Decimal
    Public AnnuityCommencementYear As Short
    Public NormalAnnuity As Boolean
    Public VariableAnnuity As Boolean
    Public SingleLifeAnnuityPolicy As Boolean
    Public TermCertainAnnuityPolicy As Boolean
    Public ContingentAnnuitantPolicy As Boolean
    ''' <summary>
    ''' Set equal to CostBasis when an account record of version 9 or higher supplies CostBasis.
    ''' </summary>
    Public AdjustedCostBasis As Decimal
    Public CostBasis As Decimal
    Public TotalBalanceIsSpentYearly As Boolean
    Public JointTrustTerminating As Boolean
    Public IrrevocableTrust As Boolean
    Public WithdrawalsForPlanPayoutAreUnrestricted As Boolean
    Public WithdrawalsForPlanPayoutAsSpecified As Boolean
    Public WithdrawalsForPlanPayoutNotAllowed As Boolean
    Public TaxNormal As Boolean
    Public TaxNormalDeferred As Boolean
    Public TaxExemptFed As Boolean
    Public TaxExemptState As Boolean
    ''' <summary>
    ''' Set only by account records in this file; MidTermCapitalGainPercentage also needs an account
    ''' version of 3 or higher.
    ''' </summary>
    Private LongTermCapitalGainPercentage As Decimal
    Private MidTermCapitalGainPercentage As Decimal
    Public InsuredPerson As String
    Public JointInsuredPerson As String
    Public BenefitAmount As Decimal
    Public StraightLifePolicy As Boolean
    Public SecondToDiePolicy As Boolean
    Public VariablePolicy As Boolean
    Public SpecificStartPayoutYear As Short
    ''' <summary>
    ''' Read only for ira records of version 2 or higher; the three IRATax options and
    ''' IRATaxSourceTitle that follow need version 5 or higher.
    ''' </summary>
    Public RothIRA As Boolean
    Public IRATaxFromOtherSourceOption As Boolean
    Public IRATaxFromIRAFundsOption As Boolean
    Public IRATaxFromSelectedAccountOption As Boolean
    Public IRATaxSourceTitle As String
    Public SingleLifeExpectancyPayoutOption As Boolean
    Public JointLifeExpectancyWithSpouseOption As Boolean
    Public JointLifeExpectancyWithBrotherOption As Boolean
    Public JointLifeExpectancyWithChildOption As Boolean
    Public RecalculationLifeExpectancyCalculation As Boolean
    Public TermCertainLifeExpectancyCalculation As Boolean
    Public PensionStartYear As Short
    ''' <summary>
    ''' IndexRate and IndexContinues are read only for pension records of version 11 or higher, and
    ''' OtherIncome needs version 13 or higher.
    ''' </summary>
    Public IndexRate As Decimal
    Public IndexContinues As Boolean
    Public SingleLifeAnnuityPayoutOption As Boolean
    Public TermCertainPayoutOption As Boolean
    Public ContingentAnnuitantPayoutOption As Boolean
    Public SocialSecurityBenefit As Boolean
    Public OtherIncome As Boolean
    Public BirthDate As Date
    Public LifeExpectancy As Short
    Public IsASpouse As Boolean
    Public IsASourceOfPayoutFunds As Boolean
    ''' <summary>
    ''' Read only for person records of version 14 or higher, through the Single buffer.
    ''' </summary>
    Public ExpensesReductionRate As Decimal
    Public PrincipalCount As Short
    ''' <summary>
    ''' Filled only by params records, through the Title, Year and rate reads in that branch.
    ''' </summary>
    Public PlanYearlyBuyingPower As Decimal
    Public PlanCalculationStartYear As Short
    Public CostOfLivingAdjustment As Decimal
    Public YourEstimatedROI As Decimal
    Public YourFederalTaxRate As Decimal
    Public YourStateTaxRate As Decimal
    Public YourStateOfResidence As String
    Public SurplusPayoutDestinationTitle As String
    ''' <summary>
    ''' TaxAct2001RescindedAtSunsetYear needs params version 6 or higher, and
    ''' TaxAct2003RescindedAtSunsetYear needs version 12 or higher.
    ''' </summary>
    Public TaxAct2001RescindedAtSunsetYear As Boolean
    Public TaxAct2003RescindedAtSunsetYear As Boolean
    ''' <summary>
    ''' ROIsd, COLAsd, Seed and Trials are read only for params version 7 or higher.
    ''' </summary>
    Public ROIsd As Decimal
    Public COLAsd As Decimal
    ''' <summary>
    ''' Seed and Trials are Integer here but are stored as 16-bit values, read into seedX and
    ''' trialsX and widened on assignment, so their loaded values lie within -32768 to 32767.
    ''' </summary>
    Public Seed As Integer
    Public Trials As Integer
    ''' <summary>
    ''' Read only for params version 10 or higher.
    ''' </summary>
    Public IsSpecifiedPayoutSequence As Boolean
    ''' <summary>
    ''' Read by beneficiary and transfer records at the same position after the name or destination.
    ''' Because the reads are positional, it must be consumed to keep later values aligned.
    ''' </summary>
    Public ObsoleteSpousal As Boolean
    ''' <summary>
    ''' Shared by beneficiary and transfer records, and read right after the flag in both.
    ''' </summary>
    Public AllocationPriority As Short
    ''' <summary>
    ''' fileNumber must be an open file positioned at this record's version header. Reads are
    ''' positional, so reordering, adding or dropping any GetProperty call shifts every later value.
    ''' The function reads nothing and returns False for summary, planresults and montecarloresults,
    ''' and for any ObjectType not matched.
    ''' </summary>
    Public Function ReadVB6Properties(ByVal fileNumber As Integer) As Boolean
        ' Each kind has its own version variable; accountVer is reused by account, insurance, ira
        ' and pension, and cashflowVer by transfer, deposit, cost and withdrawal.
        Dim annuityVer As Short
        Dim accountVer As Short
        Dim personVer As Short
        Dim paramsVer As Short
        ' 16-bit buffers that match the stored width of the seed and the trial count.
        Dim seedX As Short
        Dim trialsX As Short
        Dim beneficiaryVer As Short
        Dim cashflowVer As Short
        ' Scratch Single reused for every single-precision value. Each read overwrites it, so the
        ' value must be converted with CDec before the next read into it.
        Dim ROIsdX As Single
        ' Header parts; each branch that reads a record starts with these three Short values in
        ' major, minor, revision order.
        Dim majorVersion As Short
        Dim minorVersion As Short
        Dim revision As Short

        ' ObjectType selects the record layout; a value matching no Case falls through and the
        ' function returns False.
        Select Case ObjectType
            'File is a summary
            Case "summary"
                ' Returns the default False without reading from the stream.
                Exit Function

                'File is an annuity
            Case "annuity"
                ReadVB6Archive.GetProperty(fileNumber, majorVersion)
                ReadVB6Archive.GetProperty(fileNumber, minorVersion)
                ReadVB6Archive.GetProperty(fileNumber, revision)
                ' ObjectsAreSpecification folds the three header parts into the single number that
                ' the version thresholds below test.
                annuityVer = ReadVB6Archive.ObjectsAreSpecification(majorVersion, minorVersion, revision)
                ReadVB6Archive.GetProperty(fileNumber, Title)
                ReadVB6Archive.GetProperty(fileNumber, InitialOwner)
                ' Owner starts as a copy of the stored initial owner.
                Owner = InitialOwner
                ReadVB6Archive.GetProperty(fileNumber, InitialJointOwner)
                JointOwner = InitialJointOwner
                ReadVB6Archive.GetProperty(fileNumber, StartingValue)
                ReadVB6Archive.GetProperty(fileNumber, StartingContributionValue)
                ReadVB6Archive.GetProperty(fileNumber, AnnuityCommencementYear)
                ReadVB6Archive.GetProperty(fileNumber, NormalAnnuity)
                ReadVB6Archive.GetProperty(fileNumber, VariableAnnuity)
                ReadVB6Archive.GetProperty(fileNumber, SingleLifeAnnuityPolicy)
                ReadVB6Archive.GetProperty(fileNumber, SingleLifeAnnuityAmount)
                ReadVB6Archive.GetProperty(fileNumber, TermCertainAnnuityPolicy)
                ReadVB6Archive.GetProperty(fileNumber, TermCertainPeriod)
                ReadVB6Archive.GetProperty(fileNumber, TermCertainAmount)
                ReadVB6Archive.GetProperty(fileNumber, ContingentAnnuitantPolicy)
                ReadVB6Archive.GetProperty(fileNumber, ContingentAnnuitantLifeAnnuityAmount)
                ' The three Single values arrive as contingent beneficiary percentage, account ROI
                ' and federal tax rate, and each is converted before ROIsdX is overwritten.
                ReadVB6Archive.GetProperty(fileNumber, ROIsdX)
                ContingentBeneficiaryPercentage = CDec(ROIsdX)
                ReadVB6Archive.GetProperty(fileNumber, ROIsdX)
                SpecificROIForThisAccount = CDec(ROIsdX)
                ReadVB6Archive.GetProperty(fileNumber, ROIsdX)
                SpecificFedTaxRateForThisAccount = CDec(ROIsdX)
                ' Version 7 and older stop here, so SpecificSDForThisAccountROI and
                ' ShortfallPayoutRank keep whatever values they already had; the account
                ' instructions are still read next.
                If annuityVer <= 7 Then
                    ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                    ReadVB6Properties = True
                    Exit Function
                End If

                ReadVB6Archive.GetProperty(fileNumber, ROIsdX)
                SpecificSDForThisAccountROI = CDec(ROIsdX)

                ' Example: annuityVer 8 reads the standard deviation above and then exits here
                ' without ShortfallPayoutRank; only version 10 and above reach the next read.
                If annuityVer <= 9 Then
                    ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                    ReadVB6Properties = True
                    Exit Function
                End If
                ReadVB6Archive.GetProperty(fileNumber, ShortfallPayoutRank)

                ' Each of the three annuity exits ends with ReadAccountInstructions, because in
                ' the stream the instructions follow the last property present for that version.
                ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                ReadVB6Properties = True
                Exit Function

            Case "account"
                ReadVB6Archive.GetProperty(fileNumber, majorVersion)
                ReadVB6Archive.GetProperty(fileNumber, minorVersion)
                ReadVB6Archive.GetProperty(fileNumber, revision)
                accountVer = ReadVB6Archive.ObjectsAreSpecification(majorVersion, minorVersion, revision)
                ReadVB6Archive.GetProperty(fileNumber, Title)
                ReadVB6Archive.GetProperty(fileNumber, InitialOwner)
                Owner = InitialOwner
                ReadVB6Archive.GetProperty(fileNumber, InitialJointOwner)
                JointOwner = InitialJointOwner
                ReadVB6Archive.GetProperty(fileNumber, StartingValue)
                ' The flags are read in this fixed order, and TaxExemptState comes before
                ' TaxExemptFed in the stream, the reverse of the field declarations.
                ReadVB6Archive.GetProperty(fileNumber, TotalBalanceIsSpentYearly)
                ReadVB6Archive.GetProperty(fileNumber, JointTrustTerminating)
                ReadVB6Archive.GetProperty(fileNumber, IrrevocableTrust)
                ReadVB6Archive.GetProperty(fileNumber, WithdrawalsForPlanPayoutAreUnrestricted)
                ReadVB6Archive.GetProperty(fileNumber, WithdrawalsForPlanPayoutAsSpecified)
                ReadVB6Archive.GetProperty(fileNumber, WithdrawalsForPlanPayoutNotAllowed)
                ReadVB6Archive.GetProperty(fileNumber, TaxNormal)
                ReadVB6Archive.GetProperty(fileNumber, TaxNormalDeferred)
                ReadVB6Archive.GetProperty(fileNumber, TaxExemptState)
                ReadVB6Archive.GetProperty(fileNumber, TaxExemptFed)
                ReadVB6Archive.GetProperty(fileNumber, ROIsdX)
                LongTermCapitalGainPercentage = CDec(ROIsdX)
                ReadVB6Archive.GetProperty(fileNumber, ROIsdX)
                SpecificROIForThisAccount = CDec(ROIsdX)
                ReadVB6Archive.GetProperty(fileNumber, ROIsdX)
                SpecificFedTaxRateForThisAccount = CDec(ROIsdX)
                ' Accounts of version 2 or lower have no mid-term percentage, standard deviation,
                ' realized gains, cost basis or shortfall rank.
                If accountVer <= 2 Then
                    ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                    ReadVB6Properties = True
                    Exit Function
                End If

                ReadVB6Archive.GetProperty(fileNumber, ROIsdX)
                MidTermCapitalGainPercentage = CDec(ROIsdX)
                ' Versions 3 to 7 stop after the mid-term percentage.
                If accountVer <= 7 Then
                    ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                    ReadVB6Properties = True
                    Exit Function
                End If

                ReadVB6Archive.GetProperty(fileNumber, ROIsdX)
                SpecificSDForThisAccountROI = CDec(ROIsdX)

                ' Version 8 stops after the standard deviation.
                If accountVer <= 8 Then
                    ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                    ReadVB6Properties = True
                    Exit Function
                End If
                ' TaxNormalLongTermRealizedGains and CostBasis appear from version 9 on, and
                ' AdjustedCostBasis starts equal to the stored basis.
                ReadVB6Archive.GetProperty(fileNumber, TaxNormalLongTermRealizedGains)
                ReadVB6Archive.GetProperty(fileNumber, CostBasis)
                AdjustedCostBasis = CostBasis

                If accountVer <= 9 Then
                    ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                    ReadVB6Properties = True
                    Exit Function
                End If

                ' The shortfall rank appears only from account version 10.
                ReadVB6Archive.GetProperty(fileNumber, ShortfallPayoutRank)
                ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)

                ReadVB6Properties = True
                Exit Function
            Case "insurance"
                ReadVB6Archive.GetProperty(fileNumber, majorVersion)
                ReadVB6Archive.GetProperty(fileNumber, minorVersion)
                ReadVB6Archive.GetProperty(fileNumber, revision)
                ' Insurance records reuse accountVer for their version.
                accountVer = ReadVB6Archive.ObjectsAreSpecification(majorVersion, minorVersion, revision)
                ReadVB6Archive.GetProperty(fileNumber, Title)
                ' Insurance reads Owner directly and leaves InitialOwner, JointOwner and
                ' InitialJointOwner as they were.
                ReadVB6Archive.GetProperty(fileNumber, Owner)
                ReadVB6Archive.GetProperty(fileNumber, InsuredPerson)
                ReadVB6Archive.GetProperty(fileNumber, JointInsuredPerson)
                ReadVB6Archive.GetProperty(fileNumber, BenefitAmount)
                ReadVB6Archive.GetProperty(fileNumber, StraightLifePolicy)
                ReadVB6Archive.GetProperty(fileNumber, SecondToDiePolicy)
                ReadVB6Archive.GetProperty(fileNumber, VariablePolicy)
                ' Here StartingValue follows the benefit amount and policy flags instead of coming
                ' straight after the owner as in annuity and account records.
                ReadVB6Archive.GetProperty(fileNumber, StartingValue)
                ReadVB6Archive.GetProperty(fileNumber, ROIsdX)
                SpecificROIForThisAccount = CDec(ROIsdX)
                ReadVB6Archive.GetProperty(fileNumber, ROIsdX)
                SpecificFedTaxRateForThisAccount = CDec(ROIsdX)

                ' Insurance of version 7 or lower has no standard deviation, and no insurance
                ' version reads ShortfallPayoutRank.
                If accountVer <= 7 Then
                    ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                    ReadVB6Properties = True
                    Exit Function
                End If

                ReadVB6Archive.GetProperty(fileNumber, ROIsdX)
                SpecificSDForThisAccountROI = CDec(ROIsdX)

                ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)

                ReadVB6Properties = True
                Exit Function

            Case "ira"
                ReadVB6Archive.GetProperty(fileNumber, majorVersion)
                ReadVB6Archive.GetProperty(fileNumber, minorVersion)
                ReadVB6Archive.GetProperty(fileNumber, revision)
                accountVer = ReadVB6Archive.ObjectsAreSpecification(majorVersion, minorVersion, revision)
                ReadVB6Archive.GetProperty(fileNumber, Title)
                ' ira reads Owner directly and has no joint owner.
                ReadVB6Archive.GetProperty(fileNumber, Owner)
                ReadVB6Archive.GetProperty(fileNumber, StartingValue)
                ReadVB6Archive.GetProperty(fileNumber, SpecificStartPayoutYear)
                ReadVB6Archive.GetProperty(fileNumber, SingleLifeExpectancyPayoutOption)
                ReadVB6Archive.GetProperty(fileNumber, JointLifeExpectancyWithSpouseOption)
                ReadVB6Archive.GetProperty(fileNumber, JointLifeExpectancyWithBrotherOption)
                ReadVB6Archive.GetProperty(fileNumber, JointLifeExpectancyWithChildOption)
                ReadVB6Archive.GetProperty(fileNumber, TermCertainLifeExpectancyCalculation)
                ReadVB6Archive.GetProperty(fileNumber, RecalculationLifeExpectancyCalculation)
                ReadVB6Archive.GetProperty(fileNumber, ROIsdX)
                SpecificROIForThisAccount = CDec(ROIsdX)
                ReadVB6Archive.GetProperty(fileNumber, ROIsdX)
                SpecificFedTaxRateForThisAccount = CDec(ROIsdX)
                ' Example: ira version 3 reads RothIRA and then leaves at the version 4 check, so
                ' the IRA tax-source options and title are not set.
                If accountVer <= 1 Then
                    ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                    ReadVB6Properties = True
                    Exit Function
                End If

                ReadVB6Archive.GetProperty(fileNumber, RothIRA)
                If accountVer <= 4 Then
                    ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                    ReadVB6Properties = True
                    Exit Function
                End If

                ReadVB6Archive.GetProperty(fileNumber, IRATaxFromOtherSourceOption)
                ReadVB6Archive.GetProperty(fileNumber, IRATaxFromIRAFundsOption)
                ReadVB6Archive.GetProperty(fileNumber, IRATaxFromSelectedAccountOption)
                ReadVB6Archive.GetProperty(fileNumber, IRATaxSourceTitle)
                ' Versions 5 to 7 stop after the tax-source title.
                If accountVer <= 7 Then
                    ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                    ReadVB6Properties = True
                    Exit Function
                End If

                ReadVB6Archive.GetProperty(fileNumber, ROIsdX)
                SpecificSDForThisAccountROI = CDec(ROIsdX)
                ' Versions 8 and 9 stop after the standard deviation.
                If accountVer <= 9 Then
                    ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                    ReadVB6Properties = True
                    Exit Function
                End If

                ReadVB6Archive.GetProperty(fileNumber, ShortfallPayoutRank)
                ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)

                ReadVB6Properties = True
                Exit Function
            Case "pension"
                ReadVB6Archive.GetProperty(fileNumber, majorVersion)
                ReadVB6Archive.GetProperty(fileNumber, minorVersion)
                ReadVB6Archive.GetProperty(fileNumber, revision)
                accountVer = ReadVB6Archive.ObjectsAreSpecification(majorVersion, minorVersion, revision)
                ReadVB6Archive.GetProperty(fileNumber, Title)
                ReadVB6Archive.GetProperty(fileNumber, Owner)
                ReadVB6Archive.GetProperty(fileNumber, PensionStartYear)
                ReadVB6Archive.GetProperty(fileNumber, SingleLifeAnnuityPayoutOption)
                ReadVB6Archive.GetProperty(fileNumber, SingleLifeAnnuityAmount)
                ReadVB6Archive.GetProperty(fileNumber, TermCertainPayoutOption)
                ReadVB6Archive.GetProperty(fileNumber, TermCertainPeriod)
                ReadVB6Archive.GetProperty(fileNumber, TermCertainAmount)
                ReadVB6Archive.GetProperty(fileNumber, ContingentAnnuitantPayoutOption)
                ReadVB6Archive.GetProperty(fileNumber, ContingentAnnuitantLifeAnnuityAmount)
                ' ContingentBeneficiaryPercentage comes through the Single buffer, before
                ' SocialSecurityBenefit, which is a Boolean read directly.
                ReadVB6Archive.GetProperty(fileNumber, ROIsdX)
                ContingentBeneficiaryPercentage = CDec(ROIsdX)
                ReadVB6Archive.GetProperty(fileNumber, SocialSecurityBenefit)
                ReadVB6Archive.GetProperty(fileNumber, ROIsdX)
                SpecificFedTaxRateForThisAccount = CDec(ROIsdX)
                ' Pension records read no account ROI or standard deviation; version 10 and older
                ' end with the federal tax rate.
                If accountVer <= 10 Then
                    ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                    ReadVB6Properties = True
                    Exit Function
                End If


                ReadVB6Archive.GetProperty(fileNumber, ROIsdX)
                IndexRate = CDec(ROIsdX)
                ReadVB6Archive.GetProperty(fileNumber, IndexContinues)
                ' Versions 11 and 12 stop after the index values.
                If accountVer <= 12 Then
                    ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                    ReadVB6Properties = True
                    Exit Function
                End If

                ' OtherIncome appears only from pension version 13.
                ReadVB6Archive.GetProperty(fileNumber, OtherIncome)
                ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)

                ReadVB6Properties = True
                Exit Function
            Case "person"
                ReadVB6Archive.GetProperty(fileNumber, majorVersion)
                ReadVB6Archive.GetProperty(fileNumber, minorVersion)
                ReadVB6Archive.GetProperty(fileNumber, revision)
                personVer = ReadVB6Archive.ObjectsAreSpecification(majorVersion, minorVersion, revision)
                ReadVB6Archive.GetProperty(fileNumber, Title)
                ReadVB6Archive.GetProperty(fileNumber, BirthDate)
                ReadVB6Archive.GetProperty(fileNumber, LifeExpectancy)
                ReadVB6Archive.GetProperty(fileNumber, IsASpouse)
                ReadVB6Archive.GetProperty(fileNumber, IsASourceOfPayoutFunds)
                ' Person records read Description at every version, whereas cash-flow records need
                ' version 15 for it.
                ReadVB6Archive.GetProperty(fileNumber, Description)
                ReadVB6Archive.GetProperty(fileNumber, PrincipalCount)
                ' Person records never call ReadAccountInstructions; version 13 and older end
                ' after PrincipalCount.
                If personVer <= 13 Then
                    ReadVB6Properties = True
                    Exit Function
                End If
                ReadVB6Archive.GetProperty(fileNumber, ROIsdX)
                ExpensesReductionRate = CDec(ROIsdX)
                ReadVB6Properties = True
                Exit Function

            Case "params"
                ReadVB6Archive.GetProperty(fileNumber, majorVersion)
                ReadVB6Archive.GetProperty(fileNumber, minorVersion)
                ReadVB6Archive.GetProperty(fileNumber, revision)
                paramsVer = ReadVB6Archive.ObjectsAreSpecification(majorVersion, minorVersion, revision)
                ReadVB6Archive.GetProperty(fileNumber, Title)
                ' The second read overwrites the first, so Title ends holding the second stored
                ' string and the first read only advances the stream.
                ReadVB6Archive.GetProperty(fileNumber, Title)
                ReadVB6Archive.GetProperty(fileNumber, PlanYearlyBuyingPower)
                ReadVB6Archive.GetProperty(fileNumber, PlanCalculationStartYear)
                ReadVB6Archive.GetProperty(fileNumber, PlanPayoutStartYear)
                ' The four rates come through the Single buffer in cost-of-living, ROI, federal
                ' and state order.
                ReadVB6Archive.GetProperty(fileNumber, ROIsdX)
                CostOfLivingAdjustment = CDec(ROIsdX)
                ReadVB6Archive.GetProperty(fileNumber, ROIsdX)
                YourEstimatedROI = CDec(ROIsdX)
                ReadVB6Archive.GetProperty(fileNumber, ROIsdX)
                YourFederalTaxRate = CDec(ROIsdX)
                ReadVB6Archive.GetProperty(fileNumber, ROIsdX)
                YourStateTaxRate = CDec(ROIsdX)
                ReadVB6Archive.GetProperty(fileNumber, YourStateOfResidence)
                ReadVB6Archive.GetProperty(fileNumber, SurplusPayoutDestinationTitle)
                ' Params version 5 and older end after SurplusPayoutDestinationTitle, and params
                ' records never call ReadAccountInstructions.
                If paramsVer <= 5 Then
                    ReadVB6Properties = True
                    Exit Function
                End If


                ReadVB6Archive.GetProperty(fileNumber, TaxAct2001RescindedAtSunsetYear)
                If paramsVer <= 6 Then
                    ReadVB6Properties = True
                    Exit Function
                End If

                ReadVB6Archive.GetProperty(fileNumber, ROIsdX)
                ROIsd = CDec(ROIsdX)
                ReadVB6Archive.GetProperty(fileNumber, ROIsdX)
                COLAsd = CDec(ROIsdX)
                ' Each 16-bit value is read into its own buffer and widened into the Integer
                ' field.
                ReadVB6Archive.GetProperty(fileNumber, seedX)
                Seed = seedX
                ReadVB6Archive.GetProperty(fileNumber, trialsX)
                Trials = trialsX
                ' Versions 7 to 9 stop after the trial count.
                If paramsVer <= 9 Then
                    ReadVB6Properties = True
                    Exit Function
                End If

                ReadVB6Archive.GetProperty(fileNumber, IsSpecifiedPayoutSequence)
                ' Versions 10 and 11 stop after IsSpecifiedPayoutSequence.
                If paramsVer <= 11 Then
                    ReadVB6Properties = True
                    Exit Function
                End If

                ReadVB6Archive.GetProperty(fileNumber, TaxAct2003RescindedAtSunsetYear)

                ReadVB6Properties = True
                Exit Function

            ' Result records return False without reading.
            Case "planresults", "montecarloresults"
                Exit Function
            Case "beneficiary"
                ReadVB6Archive.GetProperty(fileNumber, majorVersion)
                ReadVB6Archive.GetProperty(fileNumber, minorVersion)
                ReadVB6Archive.GetProperty(fileNumber, revision)
                beneficiaryVer = ReadVB6Archive.ObjectsAreSpecification(majorVersion, minorVersion, revision)
                ' Beneficiary records are read the same way at every version and never call
                ' ReadAccountInstructions.
                ReadVB6Archive.GetProperty(fileNumber, BeneficiaryName)
                ReadVB6Archive.GetProperty(fileNumber, ObsoleteSpousal)
                ReadVB6Archive.GetProperty(fileNumber, AllocationPriority)
                ReadVB6Archive.GetProperty(fileNumber, ROIsdX)
                ' The beneficiary percentage is stored as a Single and so keeps only Single
                ' precision after CDec.
                BeneficiaryPercent = CDec(ROIsdX)
                ReadVB6Archive.GetProperty(fileNumber, BeneficiaryAmount)
                ReadVB6Archive.GetProperty(fileNumber, ParentTitle)
                ReadVB6Properties = True
                Exit Function

            Case "transfer"
                ReadVB6Archive.GetProperty(fileNumber, majorVersion)
                ReadVB6Archive.GetProperty(fileNumber, minorVersion)
                ReadVB6Archive.GetProperty(fileNumber, revision)
                cashflowVer = ReadVB6Archive.ObjectsAreSpecification(majorVersion, minorVersion, revision)
                ReadVB6Archive.GetProperty(fileNumber, DestinationTitle)
                ReadVB6Archive.GetProperty(fileNumber, ObsoleteSpousal)
                ReadVB6Archive.GetProperty(fileNumber, TransferIncomeOnly)
                ReadVB6Archive.GetProperty(fileNumber, AllocationPriority)
                ReadVB6Archive.GetProperty(fileNumber, ROIsdX)
                ' The transfer percentage is also stored as a Single; the withdrawal amount, start
                ' year and period that follow are read directly.
                TransferPercent = CDec(ROIsdX)
                ReadVB6Archive.GetProperty(fileNumber, TransferWithdrawalAmount)
                ReadVB6Archive.GetProperty(fileNumber, TransferStartYear)
                ReadVB6Archive.GetProperty(fileNumber, TransferPeriodYears)
                ReadVB6Archive.GetProperty(fileNumber, ParentTitle)
                ' Cash-flow records test with < 15, so version 14 stops here while version 15 also
                ' reads Description and ShowDescription.
                If cashflowVer < 15 Then
                    ReadVB6Properties = True
                    Exit Function
                End If
                ReadVB6Archive.GetProperty(fileNumber, Description)
                ReadVB6Archive.GetProperty(fileNumber, ShowDescription)
                ReadVB6Properties = True
                Exit Function

            ' Deposit records have no destination, flag or priority, so their layout starts
            ' directly with the amount.
            Case "deposit"
                ReadVB6Archive.GetProperty(fileNumber, majorVersion)
                ReadVB6Archive.GetProperty(fileNumber, minorVersion)
                ReadVB6Archive.GetProperty(fileNumber, revision)
                cashflowVer = ReadVB6Archive.ObjectsAreSpecification(majorVersion, minorVersion, revision)
                ReadVB6Archive.GetProperty(fileNumber, DepositAmount)
                ReadVB6Archive.GetProperty(fileNumber, DepositStartYear)
                ReadVB6Archive.GetProperty(fileNumber, DepositPeriodYears)
                ReadVB6Archive.GetProperty(fileNumber, ParentTitle)
                ' Same version 15 gate as the other cash-flow records.
                If cashflowVer < 15 Then
                    ReadVB6Properties = True
                    Exit Function
                End If
                ReadVB6Archive.GetProperty(fileNumber, Description)
                ReadVB6Archive.GetProperty(fileNumber, ShowDescription)
                ReadVB6Properties = True
                Exit Function


            ' Cost records store the pay-in amount, start year and period in that order, then the
            ' parent title.
            Case "cost"
                ReadVB6Archive.GetProperty(fileNumber, majorVersion)
                ReadVB6Archive.GetProperty(fileNumber, minorVersion)
                ReadVB6Archive.GetProperty(fileNumber, revision)
                cashflowVer = ReadVB6Archive.ObjectsAreSpecification(majorVersion, minorVersion, revision)
                ReadVB6Archive.GetProperty(fileNumber, PayinAmount)
                ReadVB6Archive.GetProperty(fileNumber, PayinStartYear)
                ReadVB6Archive.GetProperty(fileNumber, PayinPeriodYears)
                ReadVB6Archive.GetProperty(fileNumber, ParentTitle)
                ' Same version 15 gate as the other cash-flow records.
                If cashflowVer < 15 Then
                    ReadVB6Properties = True
                    Exit Function
                End If
                ReadVB6Archive.GetProperty(fileNumber, Description)
                ReadVB6Archive.GetProperty(fileNumber, ShowDescription)
                ReadVB6Properties = True
                Exit Function
            ' Withdrawal records place PayoutIncomeOnly between the amount and the start year.
            Case "withdrawal"
                ReadVB6Archive.GetProperty(fileNumber, majorVersion)
                ReadVB6Archive.GetProperty(fileNumber, minorVersion)
                ReadVB6Archive.GetProperty(fileNumber, revision)
                cashflowVer = ReadVB6Archive.ObjectsAreSpecification(majorVersion, minorVersion, revision)
                ReadVB6Archive.GetProperty(fileNumber, PayoutAmount)
                ReadVB6Archive.GetProperty(fileNumber, PayoutIncomeOnly)
                ReadVB6Archive.GetProperty(fileNumber, PayoutStartYear)
                ReadVB6Archive.GetProperty(fileNumber, PayoutPeriodYears)
                ReadVB6Archive.GetProperty(fileNumber, ParentTitle)
                ' Same version 15 gate as the other cash-flow records.
                If cashflowVer < 15 Then
                    ReadVB6Properties = True
                    Exit Function
                End If
                ReadVB6Archive.GetProperty(fileNumber, Description)
                ReadVB6Archive.GetProperty(fileNumber, ShowDescription)
                ReadVB6Properties = True
                Exit Function
        End Select

    End Function
End Class
