Module ModuleSubRoutines
    Private Const LOGPIXELSX = 88

    Public Declare Function GetDC Lib "user32" (ByVal hwnd As Integer) As Integer

    Public Declare Function ReleaseDC Lib "user32" (ByVal hwnd As Integer, _
    ByVal hDC As Integer) As Integer

    Public Declare Function GetDesktopWindow Lib "user32" () As Integer

    Public Declare Function GetDeviceCaps Lib "gdi32" (ByVal hdc As Integer, _
     ByVal nIndex As Integer) As Integer

    ''' <summary>
    ''' Value must hold at least one character. Only the first is upper-cased and the rest is kept
    ''' as it is.
    ''' </summary>
    Public Function InitCap(ByVal Value As String) As String
        Return Value.Substring(0, 1).ToUpper & Value.Remove(0, 1)

    End Function

    ''' <summary>
    ''' folderID must name an Environment.SpecialFolder member exactly or give its numeric value,
    ''' else Enum.Parse throws.
    ''' </summary>
    Public Function GetSpecialFolder(ByVal folderID As String) As String
        Dim sf As Environment.SpecialFolder
        sf = CType([Enum].Parse(GetType(Environment.SpecialFolder), folderID),  _
            Environment.SpecialFolder)
        GetSpecialFolder = Environment.GetFolderPath(sf)
    End Function

    ''' <summary>
    ''' Parts are compared as integers, so 1.10.0 is greater than 1.9.0 and gives 3. Both strings
    ''' must have the same number of parts, three or four. Otherwise, or when a part is not numeric,
    ''' the result is 0.
    ''' </summary>
    Public Function CompareVersions(ByVal Version1 As String, ByVal Version2 As String) As Integer
        'returns 1 if Version1 < Version2
        '2 if Version1 = Version2
        '3 if Version1 > Version 2

        Try
            Dim VersionData1() As String = Split(Version1, ".")
            Dim VersionData2() As String = Split(Version2, ".")

            If VersionData1.Length <> VersionData2.Length Then Throw New ForecasterException("")
            If VersionData1.Length < 3 OrElse VersionData1.Length > 4 Then Throw New ForecasterException("")

            If Convert.ToInt32(VersionData1(0)) < Convert.ToInt32(VersionData2(0)) Then Return 1
            If Convert.ToInt32(VersionData1(0)) > Convert.ToInt32(VersionData2(0)) Then Return 3
            If Convert.ToInt32(VersionData1(1)) < Convert.ToInt32(VersionData2(1)) Then Return 1
            If Convert.ToInt32(VersionData1(1)) > Convert.ToInt32(VersionData2(1)) Then Return 3
            If Convert.ToInt32(VersionData1(2)) < Convert.ToInt32(VersionData2(2)) Then Return 1
            If Convert.ToInt32(VersionData1(2)) > Convert.ToInt32(VersionData2(2)) Then Return 3
            If VersionData1.Length = 3 Then Return 2
            If Convert.ToInt32(VersionData1(3)) < Convert.ToInt32(VersionData2(3)) Then Return 1
            If Convert.ToInt32(VersionData1(3)) > Convert.ToInt32(VersionData2(3)) Then Return 3
            Return 2

        Catch
            Debug.Print("Format error in CompareVersions: " & Version1 & " <> " & Version2)
            Return 0
        End Try

    End Function

    Function GLobalIdString() As String

        'generate a unique id number based on the datetime of the current date.
        'the goal is a unique identity string to identify a client by. Especially an incorrect client identity: 
        'maybe accidentally get two of the same Client ID assigned in the same database. Or reset an ID 
        'value after an unexpected shutdown, when the ID value didn't properly 'set'.

        'ensure a unique identifier, based on the date to the fractional millisecond
        Dim ticks As Double = Date.Now.ToOADate
        ' ToOADate counts days, so a collision pushes the value a whole day past the last one.
        ' LastGLobalIdValue is module state, so values are strictly increasing within the process.
        If LastGLobalIdValue >= ticks Then
            ticks = LastGLobalIdValue + 1
        End If
        LastGLobalIdValue = ticks

        ' The Double is converted to a String on return, in the current culture's format.
        GLobalIdString = LastGLobalIdValue

    End Function

    Function GetDPI() As Integer
        ' Horizontal pixels per logical inch of the screen.
        Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
            GetDPI = CInt(g.DpiX)
        End Using

    End Function

    ''' <summary>
    ''' Returns "" when TrialTimeLength is 0 or the text is empty. Returns "?" when the text is not
    ''' numeric or the total in milliseconds overflows an Integer. Example: TrialTimeLength 60 and
    ''' 5000 trials give (60 + 40) × 5000 = 500000 ms, shown as "8 minutes".
    ''' </summary>
    Public Function EstimatedSimulationRunTimeLength(ByVal McsTrialsText As String) As String
        'MCS runtime Length calculation

        EstimatedSimulationRunTimeLength = ""

        On Error GoTo ErrorHandler

        If TrialTimeLength = 0 Then
            EstimatedSimulationRunTimeLength = ""
            Exit Function
        End If

        If Len(McsTrialsText) = 0 Then
            EstimatedSimulationRunTimeLength = ""
            Exit Function
        End If

        Dim Hrs As String
        Dim Mns As String
        Dim McsTrials As Integer
        Dim HrsLength As Integer
        Dim MnsLength As Integer
        Dim SecsLength As Integer
        Dim Hrs2, Mns2, Secs2 As Integer
        Dim TotalTrialTimeLength As Integer

        McsTrials = McsTrialsText
        HrsLength = 3600000
        MnsLength = 60000
        SecsLength = 1000

        'add another 40 milliseconds to each trial's time estimate, to account for gui related processes
        TrialTimeLength += 40.0!

        'total number of milliseconds
        TotalTrialTimeLength = CInt(TrialTimeLength) * McsTrials

        'get hours
        Hrs2 = Int(TotalTrialTimeLength / HrsLength)
        Mns2 = Int((TotalTrialTimeLength Mod HrsLength) / MnsLength)

        If Hrs2 > 1 Then
            Hrs = " hours "
        Else
            Hrs = " hour "
        End If

        If Mns2 > 1 Then
            Mns = " minutes"
        Else
            Mns = " minute"
        End If

        ' Hours and minutes are joined, as in "1 hour 5 minutes". Only a value of exactly 1 takes
        ' the singular.
        If Hrs2 > 0 Then
            EstimatedSimulationRunTimeLength = EstimatedSimulationRunTimeLength & Format(Hrs2, "") & Hrs
        End If

        If Mns2 > 0 Then
            EstimatedSimulationRunTimeLength = EstimatedSimulationRunTimeLength & Format(Mns2, "") & Mns
        End If

        ' Seconds are shown only when the total is under one minute. Totals that round to one
        ' second or less read "1 second".
        If Hrs2 = 0 And Mns2 = 0 Then
            'get seconds value
            Secs2 = Int(TotalTrialTimeLength Mod MnsLength) / SecsLength
            If Secs2 > 1 Then
                EstimatedSimulationRunTimeLength = Format(Secs2, "") & " seconds"
            Else
                EstimatedSimulationRunTimeLength = "1 second"
            End If
        End If

        Exit Function

ErrorHandler:
        EstimatedSimulationRunTimeLength = "?"
        Exit Function

    End Function

    Public Function GetPensionAndIncomeValues(ByVal CurrentYear As Integer, ByVal AcctObject As PlanItem, Optional ByVal ForTheRecord As Boolean = False) As PensionIncome
        'returns the yearly annuity pension or other income (tag sale, residuals, etc) 
        'after considering start year, final year, inflation, cola, etc

        Const TRACKONLY As Boolean = True

        Dim Results As PensionIncome = New PensionIncome

        With AcctObject

            .CurrentBeneficialOwner = ""
            Dim IsSpouseBeneficiary As Boolean
            Dim YesterdayBeneObject As PlanItem = Nothing
            Dim IndexPayments As Boolean = True
            Dim YearsToIncrease As Integer

            ' Before PensionStartYear no payment is set and Success is still True.
            ' AcctObject.CurrentBeneficialOwner has already been cleared.
            If CurrentYear >= .PensionStartYear Then

                'if the owner/annuitant is dead, is there a living beneficiary or a living spouse?
                If Not OwnerAlive(CurrentYear, AcctObject) Then

                    Dim PensionIncomeReduction As Integer
                    PensionIncomeReduction = 0

                    ' The beneficiary is looked up only when the owner is dead. A dead beneficiary
                    ' is dropped here, so every branch below reads Nothing as no living
                    ' beneficiary, while IsSpouseBeneficiary keeps its value.
                    YesterdayBeneObject = ReturnBeneficiaryObject(CurrentYear, AcctObject, True)
                    If Not YesterdayBeneObject Is Nothing Then
                        'is the beneficiary the spouse?
                        IsSpouseBeneficiary = IsBeneficiaryTheSpouse(YesterdayBeneObject)
                        If PersonDead(YesterdayBeneObject.BeneficiaryName, CurrentYear) Then
                            'spouse beneficiary is dead.
                            YesterdayBeneObject = Nothing
                        End If
                    End If
                End If

                If .SingleLifeAnnuityPayoutOption Then
                    'payment will be based on life of owner only, and the value of the owner's life, regardless of who is the beneficiary
                    'if a contingent beneficiary and a contingency percentage is entered, 
                    'PV = (Payment * survivor %) * (1+CPI)^.PensionYear * Present value of life expectancy(ownerapr, Iage of person O1 at pension start date, ajusted by
                    'owner's CPI apr from pension start date to todays date)
                    'PV = (Payment) * (1+CPI)^.PensionYear * Present value of life expectancy(ownerapr)

                    If OwnerAlive(CurrentYear, AcctObject) Then

                        ' Single-life payments stop at the owner's death whoever the beneficiary
                        ' is, leaving CurrentPayment unset.
                        Results.CurrentPayment = .SingleLifeAnnuityAmount
                        .CurrentBeneficialOwner = .Owner
                    End If
                Else
                    ' Term certain pays through PensionStartYear + TermCertainPeriod inclusive,
                    ' while other income stops one year earlier. With start S and period 10, term
                    ' certain still pays in S+10 but other income does not.
                    If .TermCertainPayoutOption AndAlso CurrentYear <= .PensionStartYear + .TermCertainPeriod Then

                        'payout is certain, individual is dead, has a contingent beneficiary and a contingency %, then PV = Payment * survivor %
                        'Figure out who's hands the money goes into
                        'NOW ADJUST for PENS.NumBen to be able to allow already receiving beneficiaries to continue to receive,
                        'while allowing newly added on beneficiaries to start up in their appropriate year

                        Results.CurrentPayment = .TermCertainAmount
                        If Not OwnerAlive(CurrentYear, AcctObject) Then

                            If Not YesterdayBeneObject Is Nothing Then
                                .CurrentBeneficialOwner = YesterdayBeneObject.BeneficiaryName
                            Else
                                'no living beneficiary
                                Results.CurrentPayment = 0
                                ' In LastPlanYear a dead spouse beneficiary gives a zero payment
                                ' with no message.
                                If Not (LastPlanYear = CurrentYear AndAlso IsSpouseBeneficiary) Then

                                    ' Without ForTheRecord this returns before Success is set and
                                    ' before CurrentBeneficialOwner is copied into Results. With
                                    ' it, processing goes on with a zero payment unless
                                    ' MissingBeneficiaryMsg cancelled the calculation.
                                    If ForTheRecord Then
                                        MissingBeneficiaryMsg(AcctObject, CurrentYear)
                                        If CalculationCancelled Then Return Results
                                    Else
                                        'just return the zero value in this case
                                        Return Results
                                    End If
                                End If
                            End If

                        Else
                            'no change in results and no error message
                            .CurrentBeneficialOwner = .Owner
                        End If

                    ElseIf .OtherIncome AndAlso CurrentYear < .PensionStartYear + .TermCertainPeriod Then
                        'residuals for TagSale, etc, to be determined
                        'They stop when the owner dies

                        If OwnerAlive(CurrentYear, AcctObject) Then
                            'other income
                            Results.CurrentPayment = .TermCertainAmount
                            .CurrentBeneficialOwner = .Owner
                        End If
                    Else
                        'contingent annuitant option
                        If .ContingentAnnuitantPayoutOption Then
                            Results.CurrentPayment = .ContingentAnnuitantLifeAnnuityAmount

                            If Not OwnerAlive(CurrentYear, AcctObject) Then
                                'if owner is not alive, index is stopped
                                Results.CurrentPayment = Math.Round(Results.CurrentPayment * .ContingentBeneficiaryPercentage, 0)

                                'IndexPayments When .IndexContinues is true if the pension continues to be
                                'indexed after the withdrawal of any principal balance in the account

                                If Not .IndexContinues Then
                                    IndexPayments = False

                                    If .EffectiveIndexRate > 0 Then
                                        'set the index rate for the SPIA here, separately from the running balance rate..

                                        YearsToIncrease = (.OwnerDeathYear - .PensionStartYear) - 1
                                        ' YearsToIncrease equals OwnerDeathYear - 1 only when
                                        ' PensionStartYear is 0, and then no increase is applied.
                                        ' With start S, death S+10 and a 2% rate, the survivor
                                        ' amount grows by 1.02^9, the growth up to the year before
                                        ' death. IndexPayments = False then keeps it from rising
                                        ' further.
                                        If YearsToIncrease = .OwnerDeathYear - 1 Then YearsToIncrease = 0
                                        Results.CurrentPayment = CDec(Math.Round(CDec(Results.CurrentPayment) * ((1 + CDec(.EffectiveIndexRate)) ^ YearsToIncrease), 0))
                                    End If
                                End If

                                If Results.CurrentPayment > 0 Then
                                    If .SocialSecurityBenefit Then
                                        'if beneficiary object has not previously been set then
                                        'see if there is a living spouse available
                                        'else there is something wrong. no beneficiary ia available,
                                        'get out

                                        If YesterdayBeneObject Is Nothing Then
                                            ' For a Social Security benefit, a missing beneficiary
                                            ' falls back to a living spouse, whose Title rather
                                            ' than BeneficiaryName becomes the beneficial owner. A
                                            ' non-spouse beneficiary receives nothing.
                                            YesterdayBeneObject = ReturnLiveSpouseObject(CurrentYear, AcctObject.Owner)
                                            If YesterdayBeneObject Is Nothing Then
                                                Results.CurrentPayment = 0
                                            Else
                                                .CurrentBeneficialOwner = YesterdayBeneObject.Title
                                            End If
                                        ElseIf IsSpouseBeneficiary Then
                                            .CurrentBeneficialOwner = YesterdayBeneObject.BeneficiaryName
                                        Else
                                            Results.CurrentPayment = 0
                                            If ForTheRecord Then WrongBeneficiaryMsg(AcctObject, CurrentYear, True)
                                        End If

                                    Else
                                        If Not YesterdayBeneObject Is Nothing Then
                                            .CurrentBeneficialOwner = YesterdayBeneObject.BeneficiaryName
                                        Else
                                            Results.CurrentPayment = 0
                                            If Not (CurrentYear = LastPlanYear AndAlso IsSpouseBeneficiary) Then
                                                If ForTheRecord Then MissingBeneficiaryMsg(AcctObject, CurrentYear)
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                .CurrentBeneficialOwner = .Owner
                            End If
                        End If
                    End If
                End If

                YesterdayBeneObject = Nothing

                If Results.CurrentPayment > 0 Then
                    If IndexPayments AndAlso .EffectiveIndexRate > 0 AndAlso CurrentYear > .PensionStartYear Then

                        'set the index rate for the SPIA here, separately from the running balance rate..

                        YearsToIncrease = CurrentYear - .PensionStartYear
                        ' YearsToIncrease equals CurrentYear only when PensionStartYear is 0, and
                        ' then no increase is applied. Example: start S, year S+5, rate 3% and
                        ' payment 10000 give 10000 × 1.03^5 = 11592.74, rounded to 11593.
                        If YearsToIncrease = CurrentYear Then YearsToIncrease = 0
                        Results.CurrentPayment = CDec(Math.Round(CDec(Results.CurrentPayment) * ((1 + CDec(.EffectiveIndexRate)) ^ YearsToIncrease), 0))
                    End If

                    ' Tax is taken on the indexed payment. When the payment is 0 no tax call is
                    ' made, and TaxPayment and NetPayment keep their defaults.
                    Results.TaxPayment = GetTaxAmountOnPayoutAndAdjustCostBasis(41, Results.CurrentPayment, CurrentYear, AcctObject, False, TRACKONLY, 0D)
                    Results.NetPayment = Results.CurrentPayment - Results.TaxPayment
                End If

                Results.CurrentBeneficialOwner = .CurrentBeneficialOwner
            End If   'pensionstartyear

        End With   'AcctObject

        Results.Success = True
        Return Results

    End Function

    Public Function GetPlanCOLA(Optional ByVal CurrentYear As Integer = 0) As Decimal
        'scan plan defaults for a COLA for this year

        Try

            GetPlanCOLA = 0

            'first see if inflation is an annual default in the
            If CurrentYear > 0 Then
                With ThePlanDefaultDictionary
                    If Not ThePlanDefaultDictionary Is Nothing AndAlso .Count > 0 Then
                        ' A negative InflationRate means the year has no override, and the general
                        ' COLA from ParametersCollection.Item(1) is used. A rate of 0 is kept. On
                        ' an exception the message is shown and 0 is returned.
                        If .ContainsKey(CurrentYear) AndAlso .Item(CurrentYear).InflationRate >= 0 Then
                            GetPlanCOLA = .Item(CurrentYear).InflationRate
                            Return GetPlanCOLA
                        End If
                    End If
                End With
            End If

            With ParametersCollection.Item(1)
                GetPlanCOLA = .CostOfLivingAdjustment
                Return GetPlanCOLA
            End With

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbNewLine & vbNewLine & "1. GetPlanCOLA", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)

        End Try

    End Function

    Public Function GetPlanYearlyBuyingPower(ByVal CurrentYear As Integer) As Decimal

        Try

            Dim ThePlanDefaults As Dictionary(Of Integer, ParmChange) = ThePlanDefaultDictionary
            GetPlanYearlyBuyingPower = 0

            With ThePlanDefaults
                If Not ThePlanDefaultDictionary Is Nothing AndAlso .Count > 0 Then
                    ' Unlike GetPlanCOLA there is no fallback: a missing year or a negative value
                    ' returns 0.
                    If .ContainsKey(CurrentYear) AndAlso .Item(CurrentYear).LivingExpenseAdjusted >= 0 Then
                        GetPlanYearlyBuyingPower = .Item(CurrentYear).LivingExpenseAdjusted
                        Exit Function
                    End If
                End If
            End With

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbNewLine & vbNewLine & "1. GetPlanYearlyBuyingPower", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)

        End Try

    End Function

    Public Function GetDefaultPlanTaxRate(Optional ByVal CurrentYear As Integer = 0) As Decimal
        'scan plan defaults for the tax rate for this year

        Try

            GetDefaultPlanTaxRate = 0

            'first see if the tax rate is an annual default in the plan
            If CurrentYear > 0 Then
                With ThePlanDefaultDictionary
                    If Not ThePlanDefaultDictionary Is Nothing AndAlso .Count > 0 Then
                        ' A year entry wins even if both its rates are negative, giving 0 instead
                        ' of the general parameters.
                        If .ContainsKey(CurrentYear) Then
                            GetDefaultPlanTaxRate = GetPlanTaxRate(.Item(CurrentYear))
                            Return GetDefaultPlanTaxRate
                        End If
                    End If
                End With
            End If

            With ParametersCollection.Item(1)
                If .YourFederalTaxRate >= 0 Then GetDefaultPlanTaxRate += .YourFederalTaxRate
                If .YourStateTaxRate >= 0 Then GetDefaultPlanTaxRate += .YourStateTaxRate
                Return GetDefaultPlanTaxRate
            End With

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbNewLine & vbNewLine & "1. GetDefaultPlanTaxRate", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)

        End Try

    End Function

    Public Function GetPlanTaxRate(ByRef ParmChangeObject As ParmChange) As Decimal
        'scan plan defaults for the tax rate for this year

        Try
            With ParmChangeObject
                GetPlanTaxRate = 0

                ' Negative rates are skipped and the rest summed: federal 0.22 with state 0.05
                ' gives 0.27.
                If .FederalIncomeTax >= 0 Then GetPlanTaxRate += .FederalIncomeTax
                If .StateIncomeTax >= 0 Then GetPlanTaxRate += .StateIncomeTax

                Return GetPlanTaxRate
            End With

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbNewLine & vbNewLine & "1. GetPlanTaxRate", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)

        End Try

    End Function

    Public Function GetIRAPenaltyTax(ByVal CurrentYear As Integer, ByVal AcctObject As PlanItem) As Decimal
        'early withdrawal penalty (10%) for an ira whose owner is younger than 60 in the current year

        If AcctObject.ObjectType <> "ira" Then Return 0

        Dim OwnerDetails As OwnerDetails = ReturnOwnerDetailObject(AcctObject, True)

        With OwnerDetails
            ' Age is counted by calendar year only, so the penalty stops in the year the owner
            ' turns 60 whatever the birth month. Only an ObjectType of exactly "ira" is
            ' considered.
            If CurrentYear - Year(.OwnerBirthDate) >= 60 Then Return 0
        End With

        Return 0.1D
    End Function

    Public Sub UserErrorMsg(ByVal CurrentYear As Integer, ByVal Msg As String, ByRef CallerObject As PlanItem, ByRef CalculationCancelled As Boolean)

        Try

            ' During Monte Carlo, market simulation or decision-rule runs the error is neither
            ' journaled nor flagged in CalculationError.
            If RunningMonteCarlo OrElse RunningMarketSim OrElse RunningDecisionRules Then
                Exit Sub
            End If
            Dim answer As Boolean

            Dim Title As String
            Dim msgstring As String

            ' The journal gets a one-line copy with "####" removed, while ErrorLog receives the
            ' original Msg.
            msgstring = Msg.Replace("####", "")
            msgstring = Replace(msgstring, vbNewLine, vbLf)
            msgstring = Replace(msgstring, vbLf, " ")

            CallerObject.LogJournalEntry(0, 0, msgstring)

            CalculationError = True

            If CallerObject.HasInstructions Then
                Title = CallerObject.Title
            Else
                ' Without instructions the title comes from the grandparent item, so Parent.Parent
                ' must be set.
                Title = CallerObject.Parent.Parent.Title & " " & CallerObject.ObjectType
            End If

            answer = CallerObject.ErrorLog(CurrentYear, Title, Msg, False)

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            ModuleMsgBox.MyMsgBox(ex.Message & vbNewLine & vbNewLine & "1. UserErrorMsg.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End Try

    End Sub

    Public Function ShowMsgBox _
              (ByVal Msg As String, ByVal theIcon As Integer, ByVal PLANNERAPPLICATIONNAME As String, _
              Optional ByVal Buttons As MessageBoxButtons = MessageBoxButtons.OK) As Integer

        Dim Counter As Integer
        Dim Counter1 As Integer
        Dim WordCount As Integer
        Dim WordsCharacterCountLimit As Integer = 65
        Dim Pieces() As String
        Dim Words() As String
        Dim Response As Integer
        Dim NewMsg As String = ""
        Dim AnswerString As MsgBoxResult

        WordCount = 0 'initial WORD line length

        Msg = Replace(Msg, vbNewLine, vbLf)
        Pieces = Split(Msg, vbLf)

        For CounterX As Integer = 0 To Pieces.GetUpperBound(0)
            If CounterX > 0 Then
                NewMsg &= vbNewLine
            End If
            WordCount = 0 'initial word length
            Words = Split(Pieces(CounterX), " ")
            For Counter1 = 0 To Words.GetUpperBound(0)
                ' Only word lengths count toward the 65-character limit, not the spaces between
                ' words, so a line can run longer. Empty words from repeated spaces are dropped,
                ' and every word is followed by a space. Existing line breaks are kept and restart
                ' the count.
                If Words(Counter1).Length > 0 Then
                    'get word total to see if it just exceeds the count of characters allowed in a line in the combined NewMsg.
                    'if so add CRLF
                    If WordCount + Words(Counter1).Length > WordsCharacterCountLimit Then
                        WordCount = 0
                        NewMsg &= vbNewLine
                    End If
                    WordCount += Words(Counter1).Length
                    NewMsg = NewMsg & Words(Counter1) & " "
                End If
            Next Counter1
        Next CounterX

        AnswerString = MyMsgBox(NewMsg, theIcon, PLANNERAPPLICATIONNAME, Buttons)

        ' Lets pending window messages run after the box closes.
        Application.DoEvents()
        Return CType(AnswerString, Integer)

    End Function

    Public Function FormatPercent(ByVal myPercent As Decimal) As String
        'convert a percent multiplier (0.10) to a percent integer (10) so the Int function doesn't return a
        'zero for what seems like a non-zero decimal value
        Dim HundredTimesMyPercent As Decimal = myPercent * 100

        ' A multiplier of -1 (-100%) marks a missing value and shows as blank.
        If HundredTimesMyPercent = -100 Then
            'missing value
            FormatPercent = ""
        ElseIf HundredTimesMyPercent = 0 Then
            FormatPercent = "0%"
        ElseIf Math.Abs(Int(HundredTimesMyPercent) - HundredTimesMyPercent) < 0.0001 Then
            FormatPercent = Format(myPercent, "###%")
        Else
            FormatPercent = Format(myPercent, "##0.##%")
        End If
        If FormatPercent = ".%" Then FormatPercent = ""
        If FormatPercent = "%" Then FormatPercent = ""
    End Function

    Public Function BadPercentEntryErrorMsgText() As String

        BadPercentEntryErrorMsgText = "is not a correct percentage entry." & vbNewLine & vbNewLine & _
            "It may be a number from 1 to 100, such as 16 as shorthand for a 16% value." & vbNewLine & vbNewLine & _
            "But any percentage value, such as 0.28%, or 105%, may be entered " & _
            "in the full percent form, such as ""0.28%""."

    End Function

    ''' <summary>
    ''' Assigns and returns the value, so an assignment can sit inside an expression.
    ''' </summary>
    Public Function MyLet(ByRef Target As Boolean, ByVal Source As Boolean) As Boolean
        Target = Source
        Return Source
    End Function

    Public Function InDevEnv() As Boolean
        Return System.Diagnostics.Debugger.IsAttached
    End Function

    Public Sub CenterForm(ByVal x As Form)
        ' Only the location changes, worked out from the width and height of the screen holding
        ' the form.
        x.SetBounds( _
            (Screen.GetBounds(x).Width / 2) - (x.Width / 2), _
            (Screen.GetBounds(x).Height / 2) - (x.Height / 2), _
            x.Width, x.Height, _
            BoundsSpecified.Location)
    End Sub

    Public Sub TestIndexing()

        Dim myCollection As Collection = New Collection
        Dim myComboBox1 As ComboBox = New ComboBox
        Dim myComboBox2 As ComboBox = New ComboBox
        Dim myComboBox3 As ComboBox = New ComboBox

        Dim myListBox1 As ListBox = New ListBox
        Dim myListBox2 As ListBox = New ListBox
        Dim myListBox3 As ListBox = New ListBox

        Dim CounterX As Integer
        Dim maxX As Integer
        Dim CounterY As Integer
        Dim maxY As Integer

        Dim myArray() As String = New String() {"abc", "def", "ghi"}

        Dim myobject As Object

        Dim myItemsCount As Integer

        maxY = myArray.Length
        For CounterY = 0 To 2
            'now populate the ui item
            myComboBox1.Items.Add(myArray(CounterY))
            myComboBox2.Items.Add(myArray(CounterY))
            myComboBox3.Items.Add(myArray(CounterY))

            myListBox1.Items.Add(myArray(CounterY))
            myListBox2.Items.Add(myArray(CounterY))
            myListBox3.Items.Add(myArray(CounterY))
        Next CounterY

        myCollection.Add(myComboBox1)
        myCollection.Add(myComboBox2)
        myCollection.Add(myComboBox3)

        myCollection.Add(myListBox1)
        myCollection.Add(myListBox2)
        myCollection.Add(myListBox3)

        myItemsCount = myCollection.Count

        'iterate through the collection from the first item to the last and print the items of each control
        For CounterX = 1 To myCollection.Count
            ' Collection is 1-based while Items is 0-based, and Items is reached through late
            ' binding on Object.
            myobject = myCollection.Item(CounterX)

            Dim myCEndNUM As Integer = myobject.Items.Count
            For CInner As Integer = 0 To myobject.Items.Count - 1
                Debug.Print(myobject.Items.Item(CInner))
            Next
            Debug.Print("----")
        Next CounterX

    End Sub
End Module
