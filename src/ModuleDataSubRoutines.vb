' Validates and queries the plan's persons and assets, which live in shared collections: Persons,
' Annuities, Accounts, Insurances, IRAs, Pensions and ParametersCollection. TestUserData is the
' pre-calculation entry point. It runs the duplicate-name, missing-name, joint-designation and
' payout-source tests in that order; each test reports a problem by throwing ForecasterException,
' and TestUserData turns the first one into a message box and a False result. Other helpers work
' out life-span facts from birth year plus life expectancy, and TestSpousesOfPlan sets each
' principal's Dead flag, which ClearAllPersonsDeath resets. Name checks compare lowercased titles
' inside a semicolon-delimited string searched with InStr.
Imports Forecaster3.Globals
Imports Forecaster3.ModuleSubRoutines

Module ModuleDataSubRoutines
    ''' <summary>
    ''' Formats a decimal for display; the default pattern groups thousands and shows no decimals,
    ''' so 1234567.89 becomes "1,234,568" and 0 becomes "0" because of the trailing 0 placeholder.
    ''' </summary>
    Friend Function FormatDollars( _
      ByVal DollarValue As Decimal, _
      Optional ByVal FormatString As String = "###,###,###,##0") As String
        Return Format(DollarValue, FormatString)
    End Function
    ''' <summary>
    ''' Resets per-run death state: the two insurance payout totals, and each person's Dead flag and
    ''' pending IRA values. TestSpousesOfPlan only ever sets Dead to True, so this is what makes
    ''' persons alive again.
    ''' </summary>
    Public Sub ClearAllPersonsDeath()

        ' Outside the development environment, a runtime error skips to the next statement instead
        ' of stopping the routine.
        If Not InDevEnv() Then On Error Resume Next
        ' These totals are cleared before the empty-collection check, so they reset even when the
        ' plan has no persons.
        TotalAfterTaxInsurancePayouts = 0D
        TotalInsurancePayoutTaxes = 0D

        With Persons
            If .Count = 0 Then Exit Sub
            For Each oPerson As PlanItem In .theCollection
                With oPerson
                    .Dead = False
                    .IraValueRemaining = 0D
                    .IraTaxAmountPending = 0D
                End With
            Next
        End With

    End Sub
    ''' <summary>
    ''' Counts persons flagged as a source of payout funds whose Dead flag is False. The result
    ''' depends on Dead having been updated for the year in question, for example by
    ''' TestSpousesOfPlan.
    ''' </summary>
    Public Function CountSourcesOfPayoutFunds() As Integer
        If Not InDevEnv() Then On Error Resume Next
        Dim LivingSources As Integer = 0
        Dim TotalSources As Integer = 0

        With Persons
            ' Exit Function returns the default Integer, so an empty Persons collection gives 0.
            If .Count = 0 Then Exit Function
            For Each oPerson As PlanItem In .theCollection
                With oPerson
                    If .IsASourceOfPayoutFunds Then
                        TotalSources += 1
                        If Not .Dead Then LivingSources += 1
                    End If
                End With
            Next
        End With
        Return LivingSources
    End Function
    ''' <summary>
    ''' Returns the last year in which any principal is alive, taken as birth year plus life
    ''' expectancy and maximised over the principals. Non-principal persons do not extend the plan.
    ''' </summary>
    Public Function FindPlanEndYear() As Integer
        ' The start year comes from the first entry in ParametersCollection, so that entry must
        ' exist before this is called.
        Dim PlanStartYear As Integer = ParametersCollection.Item(1).PlanCalculationStartYear
        With Persons
            Dim MaxEndYear As Integer = 0
            Dim SpouseYearOfDeath As Integer = 0
            For Each APerson As PlanItem In .theCollection
                If APerson.IsASpouse Then
                    ' Example: a principal born in year B with life expectancy 85 gets death year
                    ' B+85. TestSpousesOfPlan still counts this principal as alive in that year,
                    ' because age then equals life expectancy.
                    SpouseYearOfDeath = Year(APerson.BirthDate) + APerson.LifeExpectancy
                    ' A principal who is already dead at the plan start cancels the whole
                    ' calculation. The routine returns the start year so callers get a usable
                    ' year, and callers are expected to check CalculationCancelled.
                    If SpouseYearOfDeath <= PlanStartYear Then
                        Dim strmsg As String = "Principal " & APerson.Title & " is dead before the plan calculation starts."
                        strmsg &= vbCrLf & " Plan results were not calculated."
                        ShowMsgBox(strmsg, MsgBoxStyle.Exclamation, _
                                   "Forecaster", MessageBoxButtons.OK)
                        CalculationCancelled = True
                        Return PlanStartYear
                    End If
                    If MaxEndYear < SpouseYearOfDeath Then MaxEndYear = SpouseYearOfDeath
                End If
            Next
            ' With no principals the loop never raises MaxEndYear, so the result is 0.
            Return MaxEndYear
        End With
    End Function
    ''' <summary>
    ''' Returns the most years of life left among the principals at StartYear. Example: born in year
    ''' S-60 with life expectancy 85 gives 85 - 60 = 25. The result is 0 if there are no principals
    ''' or if every principal's remaining time is zero or negative.
    ''' </summary>
    Public Function FindLongestLifePeriod(ByVal StartYear As Integer) As Integer
        Dim LifeTime As Integer = 0
        With Persons
            For Each APerson As PlanItem In .theCollection
                If APerson.IsASpouse Then
                    Dim YrsPassed As Integer = StartYear - Year(APerson.BirthDate)
                    Dim LifeLeft As Integer = APerson.LifeExpectancy - YrsPassed
                    If LifeTime < LifeLeft Then LifeTime = LifeLeft
                End If
            Next
            Return LifeTime
        End With
    End Function
    ''' <summary>
    ''' Returns the Title of the oldest principal still alive in TheYear, or "" if none qualifies.
    ''' When ages tie, the first one met in the collection wins.
    ''' </summary>
    Public Function FindOldestSpouse(ByVal TheYear As Integer) As String
        Dim OldestAge As Integer
        Dim OldestPerson As String = ""
        With Persons
            For Each APerson As PlanItem In .theCollection
                With APerson
                    If .IsASpouse Then
                        Dim AgeNow As Integer = TheYear - Year(.BirthDate)
                        ' The test is strict, so a principal whose age equals life expectancy is
                        ' already excluded. That differs from TestSpousesOfPlan, which still
                        ' counts such a principal as alive.
                        If AgeNow < .LifeExpectancy Then
                            If OldestAge < AgeNow Then
                                OldestAge = AgeNow
                                OldestPerson = .Title
                            End If
                        End If
                    End If
                End With
            Next
        End With
        Return OldestPerson
    End Function
    ''' <summary>
    ''' Returns the Title of the principal with the fewest years left (life expectancy minus age in
    ''' TheYear), or "" if there are no principals. Principals already past their life expectancy
    ''' have negative time left and are not filtered out. When values tie, the first one met wins.
    ''' </summary>
    Public Function FindFirstToDieSpouse(ByVal TheYear As Integer) As String
        ' The starting value is larger than any realistic remaining lifespan, so the first
        ' principal always replaces it.
        Dim LeastTimeLeft As Integer = 999
        Dim LeftPerson As String = ""
        With Persons
            For Each APerson As PlanItem In .theCollection
                With APerson
                    If .IsASpouse Then
                        Dim AgeNow As Integer = TheYear - Year(.BirthDate)
                        Dim TimeLeft As Integer = .LifeExpectancy - AgeNow
                        If LeastTimeLeft > TimeLeft Then
                            LeastTimeLeft = TimeLeft
                            LeftPerson = .Title
                        End If
                    End If
                End With
            Next

        End With
        Return LeftPerson
    End Function
    ''' <summary>
    ''' Counts persons marked as principals (IsASpouse); an empty collection exits early with 0.
    ''' </summary>
    Public Function CountPrincipals() As Integer
        If Not InDevEnv() Then On Error Resume Next
        Dim TotalPersons As Integer = 0
        With Persons
            If .Count = 0 Then Exit Function
            For Each oPerson As PlanItem In .theCollection
                If oPerson.IsASpouse Then TotalPersons += 1
            Next
        End With
        Return TotalPersons
    End Function
    ''' <summary>
    ''' Sums the positive starting values of Accounts and IRAs only; annuities, insurances and
    ''' pensions are not included. Outside the development environment, errors are swallowed and
    ''' whatever has been summed so far is returned.
    ''' </summary>
    Public Function GetTotalInvestmentBalance() As Decimal
        If Not InDevEnv() Then On Error Resume Next
        Dim TotalBalance As Decimal
        TotalBalance = 0D
        Dim Coll1 As PlanItem = Accounts
        CheckObjectsForBalance(Coll1, TotalBalance)
        Coll1 = IRAs
        CheckObjectsForBalance(Coll1, TotalBalance)
        Coll1 = Nothing
        ' Clears any error left pending by Resume Next so it does not leak to the caller's Err
        ' state.
        If Err.Number <> 0 Then Err.Clear()
        Return TotalBalance
    End Function
    ''' <summary>
    ''' Balance is ByRef and accumulates across calls, so the caller must zero it before the first
    ''' call.
    ''' </summary>
    Private Sub CheckObjectsForBalance( _
       ByVal Coll As PlanItem, _
       ByRef Balance As Decimal)
        'Adds the starting value of each PlanItem in Collection to the balance
        If Coll Is Nothing Then Exit Sub
        With Coll
            For Each AnAsset As PlanItem In .theCollection
                ' Zero and negative starting values are skipped rather than subtracted.
                If AnAsset.StartingValue > 0 Then Balance += AnAsset.StartingValue
            Next
        End With
        Coll = Nothing
    End Sub
    ''' <summary>
    ''' Returns True only when all validations pass. Only ForecasterException is caught; any other
    ''' exception type propagates to the caller.
    ''' </summary>
    Public Function TestUserData() As Boolean
        Try
            ' A missing or empty parameters collection is rejected first, because later code such
            ' as TestForMissingNames reads ParametersCollection entries.
            If ParametersCollection Is Nothing OrElse ParametersCollection.Count = 0 Then
                Throw New ForecasterException("You have not entered any parameters for your forecast.")
            End If
            ' Each test throws on its first problem, so the user sees one category of error per
            ' run, in this order.
            TestForDupName()
            TestForMissingNames()
            TestJointDesignations()
            TestPayoutSources()
            Return True
        Catch ex As ForecasterException
            Dim strmsg As String = ex.Message
            strmsg &= vbCrLf & vbCrLf & "Terminating the calculation now. No calculations were performed."
            ShowMsgBox(strmsg, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
            Return False
        End Try
    End Function
    '''<summary>Returns the number of principals in the plan who are alive in CurrentYear.
    ''' Returns 0 if no persons are in the plan.
    ''' Principals who are past their life expectancy in CurrentYear are marked as dead.</summary>
    Friend Function TestSpousesOfPlan(ByVal CurrentYear As Integer, Optional ByVal TreatAsAliveInYearOfDeath As Boolean = False) As Integer
        ' Outside the development environment, a runtime error skips to the next statement instead
        ' of stopping the routine.
        If Not InDevEnv() Then On Error Resume Next
        Dim TotalSpouses As Integer = 0
        With Persons
            If .Count = 0 Then Exit Function
            For Each oPerson As PlanItem In .theCollection
                With oPerson
                    If .IsASpouse Then
                        ' Age is computed from birth year only. With life expectancy 85, a
                        ' principal is alive up to the year of age 85 and is marked Dead from the
                        ' year of age 86.
                        If CurrentYear - Year(.BirthDate) <= .LifeExpectancy Then
                            TotalSpouses += 1
                        Else  'if past death year, set as not alive.
                            ' The flag is only ever set here, never cleared; ClearAllPersonsDeath
                            ' resets it.
                            .Dead = True
                        End If
                    End If
                End With
            Next
        End With
        Return TotalSpouses
    End Function
    ''' <summary>
    ''' Checks plan-wide rules on principals and payout sources and returns how many sources are not
    ''' Dead. A positive CurrentYear first refreshes the Dead flags for that year; the default of
    ''' -1, as used by TestUserData, skips that step.
    ''' </summary>
    Friend Function TestPayoutSources(Optional ByVal CurrentYear As Integer = -1) As Integer
        If Not InDevEnv() Then On Error Resume Next
        If CurrentYear > 0 Then
            TestSpousesOfPlan(CurrentYear)
        End If
        Dim TotalSpouses As Integer = 0
        Dim TotalSources As Integer = 0
        Dim TotalAliveSources As Integer
        With Persons
            If Persons Is Nothing OrElse .Count = 0 Then
                TotalSpouses = 0
            Else
                For Each oPerson As PlanItem In .theCollection
                    With oPerson
                        If .IsASpouse Then TotalSpouses += 1
                        ' Payout sources are counted whether or not they are principals; the rule
                        ' at the end compares the two totals.
                        If .IsASourceOfPayoutFunds Then
                            TotalSources += 1
                            If Not .Dead Then
                                TotalAliveSources += 1
                            End If
                        End If
                    End With
                Next
            End If
        End With
        ' Turns off Resume Next so the ForecasterExceptions thrown below reach the caller instead
        ' of being skipped.
        On Error GoTo 0
        ' Comparing an Integer with Nothing compares it with 0.
        If TotalSpouses = Nothing Then
            Throw New ForecasterException( _
               "There are no persons defined as ""Principal"" in your plan. " & _
               "There must be at least one specified for proper tax calculations. " & _
               "Please check this even if you are single, a widow, or a widower.")
        ElseIf TotalSpouses > 2 Then
            Throw New ForecasterException( _
               "There are " & Format(TotalSpouses, "") & " persons defined as ""Principal"" in your plan. " & _
               "More than two is not allowed." _
               )
        End If
        If TotalSources = Nothing Then
            Throw New ForecasterException( _
               "There are no persons defined as ""Source Of Expense Funds"" in your plan. " & _
               "There must be at least one to contribute to your specified expenses." _
               )
        ElseIf TotalSources > 2 Then
            Throw New ForecasterException( _
               "There are " & Format(TotalSources, "") & _
               " persons defined as ""Source Of Expense Funds"" in your plan. More than two is not allowed." _
               )
        End If
        ' Example: one principal and two sources fails here, while two principals and one source
        ' passes.
        If TotalSources > TotalSpouses Then
            Throw New ForecasterException( _
               "There are more persons defined as ""Source Of Expense Funds"" than are defined as ""Principal"" in your plan. " & _
               "Only principals can contribute to your specified expenses (but both do not have to)." _
               )
        End If
        ' TotalAliveSources is never assigned before the loop, so it starts at the Integer default
        ' of 0.
        Return TotalAliveSources
    End Function
    ''' <summary>
    ''' Throws if any title is repeated across persons and all five asset collections, if there are
    ''' no persons, or if there are no assets at all.
    ''' </summary>
    Private Sub TestForDupName()
        ' The leading delimiter lets the first name be found by a search of the form ";name;".
        Dim NameList As String = ";"
        With Persons
            Dim PersonCount As Integer
            TestForDupNameInCollection(Persons, PersonCount, NameList)
            ' An unset or empty Persons collection leaves the count at 0.
            If PersonCount = Nothing Then
                Throw New ForecasterException( _
                   "You have not defined any persons for your forecast.")
            End If
            ' The count restarts so the five asset collections are tallied separately from
            ' persons; NameList keeps growing, so an asset cannot reuse a person's name either.
            PersonCount = 0
            TestForDupNameInCollection(Annuities, PersonCount, NameList)
            TestForDupNameInCollection(Accounts, PersonCount, NameList)
            TestForDupNameInCollection(Insurances, PersonCount, NameList)
            TestForDupNameInCollection(IRAs, PersonCount, NameList)
            TestForDupNameInCollection(Pensions, PersonCount, NameList)
            If (PersonCount = Nothing) Then
                Throw New ForecasterException( _
                   "You have not defined any assets for your forecast.")
            End If
        End With
    End Sub
    ''' <summary>
    ''' Adds each item's lowercased Title to NameList, throwing on a repeat, and increments
    ''' ObjectCount for each item. A collection of type "person" must also contain at least one
    ''' principal.
    ''' </summary>
    Private Sub TestForDupNameInCollection( _
       ByVal Coll1 As PlanItem, _
       ByRef ObjectCount As Integer, _
       ByRef NameList As String)
        If Coll1 Is Nothing Then
            Exit Sub
        Else
            With Coll1
                Dim SpouseCount As Integer
                Dim TestName As String
                Dim Descriptor As String
                For Each APerson As PlanItem In .theCollection
                    ObjectCount += 1
                    TestName = APerson.Title
                    ' Matching is case-insensitive. Example: with NameList ";john;", the title
                    ' "John" is searched as ";john;" and found, so it is rejected as a duplicate.
                    If InStr(NameList, ";" & LCase(TestName) & ";") > 0 Then
                        If APerson.ObjectType = "person" Then
                            Descriptor = "name for this person"
                        Else
                            Descriptor = "title for this asset"
                        End If
                        Throw New ForecasterException( _
                          TestName & " is a duplicate of the " _
                          & "name of another person or title of another asset. Please choose a different " _
                          & Descriptor & ".")
                    End If
                    NameList &= LCase(TestName) & ";"
                    If APerson.ObjectType = "person" Then
                        If APerson.IsASpouse Then SpouseCount += 1
                    End If
                Next
                ' This runs after the loop, so it applies to the whole person collection, and only
                ' when the collection reports itself as holding persons.
                If (.CollectionType = "person") _
                  AndAlso (SpouseCount = Nothing) Then
                    Throw New ForecasterException( _
                      "You have not identified any person in your plan as a principal. " & _
                      "Please add a principal to your plan.")
                End If
            End With
        End If

    End Sub
    ''' <summary>
    ''' Builds a list of every known person and asset title, then checks every name-valued field
    ''' that refers to an owner, insured person, beneficiary, transfer destination or surplus
    ''' destination. All unknown names are gathered into one ForecasterException.
    ''' </summary>
    Private Sub TestForMissingNames()
        Dim Coll1 As PlanItem
        Dim TestName As String = ""
        Dim StrErrList As String
        ' The list starts with ";;", so a blank field is searched as ";;" and always found; this
        ' means empty references are not reported as missing.
        Dim JoinStr As String = ";;"
        'Populate NameList array with the actual names of the objects
        Coll1 = objectRoutines.Persons
        AppendNames(Coll1, JoinStr)
        Coll1 = Annuities
        AppendNames(Coll1, JoinStr)
        Coll1 = Accounts
        AppendNames(Coll1, JoinStr)
        Coll1 = Insurances
        AppendNames(Coll1, JoinStr)
        Coll1 = IRAs
        AppendNames(Coll1, JoinStr)
        Coll1 = Pensions
        AppendNames(Coll1, JoinStr)
        ' "third party" is accepted as a valid name even though no plan object carries that title.
        JoinStr &= LCase("Third Party") & ";"
        With Persons
            'Call CheckNames for each object type to inspect fields 
            'containing owners, payouts, and beneficiaries of every asset 
            'or source of payout funds.
            'CheckNames appends TestName each time a name is found
            'that appears to not correspond to a proper object name.
            Coll1 = objectRoutines.Persons
            CheckNames(Coll1, JoinStr, TestName)
            Coll1 = Annuities
            CheckNames(Coll1, JoinStr, TestName)
            Coll1 = Accounts
            CheckNames(Coll1, JoinStr, TestName)
            Coll1 = Insurances
            CheckNames(Coll1, JoinStr, TestName)
            Coll1 = IRAs
            CheckNames(Coll1, JoinStr, TestName)
            Coll1 = Pensions
            CheckNames(Coll1, JoinStr, TestName)
            ' Test for surplus payout table's title.
            'If not a real title, report it to the user.
            If objectRoutines.ParametersCollection.Count <> 0 Then
                ' The surplus payout destination must match a plan title, "third party", or be
                ' blank.
                StrErrList = objectRoutines.ParametersCollection.Item(1).SurplusPayoutDestinationTitle
                If InStr(JoinStr, ";" & LCase(StrErrList) & ";") = Nothing Then
                    TestName &= vbCrLf & """" & StrErrList & """" & _
                             ", which you specified as the Surplus Payout Destination Title in" & _
                             " the Parameters data entry window."
                End If
            End If
            ' Inform user of incorrectly entered non-names.
            If Len(TestName) > 0 Then
                Dim StrError As String
                ' Each entry starts with vbCrLf; skipping the first two characters removes the
                ' first one. If another vbCrLf remains, more than one name is missing and the
                ' plural heading is used.
                If InStr(Mid(TestName, 3), vbCrLf) = Nothing Then
                    StrError = "The following name of a person, or title of an asset, is missing:"
                Else
                    StrError = "The following names of persons, or titles of assets, are missing:"
                End If
                TestName = StrError & TestName
                Throw New ForecasterException(TestName)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Appends each item's lowercased Title followed by ";" to NameList; it does nothing for a
    ''' Nothing collection.
    ''' </summary>
    Private Sub AppendNames( _
       ByVal Coll1 As PlanItem, _
       ByRef NameList As String)
        'Appends names of each PlanItem in Collection to delimited list of names
        If Coll1 Is Nothing Then Exit Sub
        With Coll1
            Dim TestName As String
            For Each APerson As PlanItem In .theCollection
                TestName = APerson.Title
                'This array matches names of persons and asset titles with
                'names entered by same in the appropriate data entry rows.
                NameList &= LCase(TestName) & ";"
            Next
        End With
    End Sub
    ''' <summary>
    ''' NameList is passed ByRef but is only read here.
    ''' </summary>
    Private Sub CheckNames( _
       ByVal Coll1 As PlanItem, _
       ByRef NameList As String, _
       ByRef ErrorList As String)
        ' CheckNames for each object type inspects fields containing 
        'names of persons and titles of owners, payouts, and beneficiaries
        'of every asset or source of payout funds defined within.
        'Compares to name found in NameList.
        'and appends name not found to error list
        If Coll1 Is Nothing Then Exit Sub
        Dim ObjectType As String = ""
        With Coll1
            Dim FirstName As String
            Dim ParentObj As String
            For Each Parent As PlanItem In .theCollection
                With Parent
                    ' Each asset type names its people in different fields: annuities and accounts
                    ' use initial and joint owners, insurance uses owner plus insured persons, and
                    ' IRAs and pensions use a single owner.
                    Select Case .ObjectType
                        Case "annuity"
                            ObjectType = "annuity"
                            FirstName = .InitialOwner
                            If InStr(NameList, ";" & LCase(FirstName) & ";") = Nothing Then
                                ErrorList &= _
                                  vbCrLf & """" & FirstName & """" & _
                                  ", owner of annuity """ & .Title & """"
                            End If
                            FirstName = .InitialJointOwner
                            If InStr(NameList, ";" & LCase(FirstName) & ";") = Nothing Then
                                ErrorList &= _
                                  vbCrLf & """" & FirstName & """" & _
                                  ", joint owner of annuity """ & .Title & """"
                            End If
                        Case "account"
                            ' Accounts are labelled "asset" in messages, and that label also feeds
                            ' ParentObj below.
                            ObjectType = "asset"
                            FirstName = .InitialOwner
                            If InStr(NameList, ";" & LCase(FirstName) & ";") = Nothing Then
                                ErrorList &= _
                                  vbCrLf & """" & FirstName & """" & _
                                  ", owner of asset """ & .Title & """"
                            End If
                            FirstName = .InitialJointOwner
                            If InStr(NameList, ";" & LCase(FirstName) & ";") = Nothing Then
                                ErrorList &= _
                                  vbCrLf & """" & FirstName & """" & _
                                  ", joint owner of asset """ & .Title & """"
                            End If
                        Case "insurance"
                            ObjectType = "insurance"
                            FirstName = .Owner
                            If InStr(NameList, ";" & LCase(FirstName) & ";") = Nothing Then
                                ErrorList &= _
                                  vbCrLf & """" & FirstName & """" & _
                                  ", owner of insurance """ & .Title & """"
                            End If
                            FirstName = .InsuredPerson
                            If InStr(NameList, ";" & LCase(FirstName) & ";") = Nothing Then
                                ErrorList &= _
                                  vbCrLf & """" & FirstName & """" & _
                                  ", insured person of insurance """ & .Title & """"
                            End If
                            FirstName = .JointInsuredPerson
                            If InStr(NameList, ";" & LCase(FirstName) & ";") = Nothing Then
                                ErrorList &= _
                                  vbCrLf & """" & FirstName & """" & _
                                  ", joint insured person of insurance """ & .Title & """"
                            End If
                        Case "ira"
                            ObjectType = "IRA or other plan"
                            FirstName = .Owner
                            If InStr(NameList, ";" & LCase(FirstName) & ";") = Nothing Then
                                ErrorList &= _
                                  vbCrLf & """" & FirstName & """" & _
                                  ", owner of IRA or other plan """ & .Title & """"
                            End If
                        Case "pension"
                            ObjectType = "pension or other income"
                            FirstName = .Owner
                            If InStr(NameList, ";" & LCase(FirstName) & ";") = Nothing Then
                                ErrorList &= _
                                  vbCrLf & """" & FirstName & """" & _
                                  ", owner of pension or other income """ & Parent.Title & """"
                            End If
                    End Select
                    ' Example: an IRA titled "Roth" gives ParentObj = IRA or other plan "Roth",
                    ' which later messages about beneficiaries and transfers reuse.
                    ParentObj = ObjectType & " """ & .Title & """"
                    Select Case .ObjectType
                        ' Only the five asset types have their beneficiaries and transfers
                        ' checked; persons and any other type pass through.
                        Case "annuity", "account", "insurance", "ira", "pension"
                            CheckBeneficiaries(.Beneficiaries, NameList, ErrorList, ParentObj)
                            CheckTransfers(.Transfers, NameList, ErrorList, ParentObj)
                        Case Else
                    End Select
                End With
            Next
        End With
    End Sub
    ''' <summary>
    ''' Reports each beneficiary whose BeneficiaryName is not in NameList, naming the parent asset
    ''' in the message.
    ''' </summary>
    Private Sub CheckBeneficiaries( _
            ByVal Coll2 As PlanItem, _
            ByVal NameList As String, _
            ByRef ErrorList As String, _
            ByVal Parent As String)
        If Coll2 Is Nothing Then Exit Sub
        With Coll2
            Dim FirstName As String
            For Each Beneficiary As PlanItem In .theCollection
                FirstName = Beneficiary.BeneficiaryName
                If InStr(NameList, ";" & LCase(FirstName) & ";") = Nothing Then
                    ErrorList &= _
                      vbCrLf & """" & FirstName & """" & _
                      ", beneficiary of " & Parent
                End If
            Next

        End With
    End Sub
    ''' <summary>
    ''' Reports each transfer whose DestinationTitle is not a known title, so a transfer cannot
    ''' target a non-existent asset or person.
    ''' </summary>
    Private Sub CheckTransfers( _
            ByVal Coll2 As PlanItem, _
            ByVal NameList As String, _
            ByRef ErrorList As String, _
            ByVal Parent As String)

        If Coll2 Is Nothing Then Exit Sub
        With Coll2
            Dim FirstName As String
            For Each Transfer As PlanItem In .theCollection
                FirstName = Transfer.DestinationTitle
                If InStr(NameList, ";" & LCase(FirstName) & ";") = Nothing Then
                    ErrorList &= _
                      vbCrLf & """" & FirstName & """" & _
                      ", destination of transfer from " & Parent
                End If
            Next

        End With
    End Sub
    ''' <summary>
    ''' Annuities and accounts are checked for joint owners; insurances are checked for joint
    ''' insured persons on second-to-die policies.
    ''' </summary>
    Private Sub TestJointDesignations()
        Dim Coll1 As PlanItem
        Coll1 = objectRoutines.Annuities
        TestJointOwners(Coll1)
        Coll1 = objectRoutines.Accounts
        TestJointOwners(Coll1)
        Coll1 = Insurances
        TestJointInsuredPersons(Coll1)
    End Sub
    ''' <summary>
    ''' Applies joint-ownership rules through JointDesinationError, which always throws. Both owners
    ''' must be persons; two principals must agree on being a payout source; and a principal may not
    ''' share with a non-principal. Two non-principal persons are allowed.
    ''' </summary>
    Private Sub TestJointOwners(ByVal Coll1 As PlanItem)
        'Tests for joint ownership by two persons or two principals, or two
        'non-principals by points to persons collection using owner titles
        If Coll1 Is Nothing Then Exit Sub
        With Coll1
            Dim Owner1 As PlanItem
            Dim Owner2 As PlanItem
            For Each An_Account As PlanItem In .theCollection
                Dim AccountName As String = An_Account.Title
                Dim OwnerTitle1 As String = An_Account.InitialOwner
                Dim OwnerTitle2 As String = An_Account.InitialJointOwner
                ' Items with only one owner, or none, are not checked.
                If Len(OwnerTitle1) > 0 And Len(OwnerTitle2) > 0 Then
                    Owner1 = objectRoutines.ReturnNamedObject(OwnerTitle1)
                    Owner2 = objectRoutines.ReturnNamedObject(OwnerTitle2)
                    ' Titles that match no object are skipped here; TestForMissingNames has
                    ' already reported them.
                    If Owner1 IsNot Nothing AndAlso Owner2 IsNot Nothing Then
                        If (Owner1.ObjectType <> "person") Or (Owner2.ObjectType <> "person") Then
                            JointDesinationError(AccountName, OwnerTitle1, OwnerTitle2)
                        End If
                        ' Uses non-short-circuit And and Or, so both owner flags are always
                        ' evaluated.
                        If Owner1.IsASpouse And Owner2.IsASpouse Then
                            'Both principals - make sure both are, or both are not, sources of payout funds
                            If (Owner1.IsASourceOfPayoutFunds _
                              And Not Owner2.IsASourceOfPayoutFunds) _
                              Or (Not Owner1.IsASourceOfPayoutFunds _
                              And Owner2.IsASourceOfPayoutFunds) _
                                Then
                                JointDesinationError _
                            (AccountName, OwnerTitle1, OwnerTitle2, An_Account, "a source of payout funds")
                            End If
                        ElseIf Owner1.IsASpouse Or Owner2.IsASpouse Then
                            'One principal, one non-principal
                            JointDesinationError(AccountName, OwnerTitle1, OwnerTitle2, An_Account)
                        End If
                    End If
                    Owner1 = Nothing
                    Owner2 = Nothing
                End If
            Next
        End With
    End Sub
    ''' <summary>
    ''' Only second-to-die policies are checked. Both insured persons must be given, and both must
    ''' be principals or both non-principals.
    ''' </summary>
    Private Sub TestJointInsuredPersons(ByVal Coll1 As PlanItem)

        'Tests for valid joint ownership of a second-to-die insurance policy by points to persons collection using owner titles
        If Coll1 Is Nothing Then Exit Sub
        With Coll1
            Dim Owner1 As PlanItem
            Dim Owner2 As PlanItem
            For Each Insurance As PlanItem In .theCollection
                If Insurance.SecondToDiePolicy Then
                    Dim InsuranceName As String = Insurance.Title
                    Dim OwnerTitle1 As String = Insurance.InsuredPerson
                    Dim OwnerTitle2 As String = Insurance.JointInsuredPerson
                    ' Three outcomes: both names present leads to the principal-status check, only
                    ' the first present is an error, and any other combination, including the
                    ' first being blank, is an error.
                    If Len(OwnerTitle1) > 0 And Len(OwnerTitle2) > 0 Then
                        Owner1 = objectRoutines.ReturnNamedObject(OwnerTitle1)
                        Owner2 = objectRoutines.ReturnNamedObject(OwnerTitle2)
                        If Owner1 IsNot Nothing AndAlso Owner2 IsNot Nothing Then
                            'Test for improper joint ownership
                            If (Owner1.IsASpouse And Not Owner2.IsASpouse) _
                              Or (Not Owner1.IsASpouse And Owner2.IsASpouse) _
                            Then
                                JointDesinationError _
                                 (InsuranceName, OwnerTitle1, OwnerTitle2, Insurance)
                            End If
                        End If
                        Owner1 = Nothing
                        Owner2 = Nothing
                    ElseIf Len(OwnerTitle1) > 0 And Len(OwnerTitle2) = Nothing Then
                        Dim strmsg As String = _
                           "You have mistakenly forgotten to specify a joint insured person " & _
                           "for Insurance """ & InsuranceName & """."
                        Throw New ForecasterException(strmsg)
                    Else
                        ' This branch is also reached when only the joint insured person is filled
                        ' in.
                        Dim strmsg As String = _
                          "You have mistakenly forgotten to specify insured persons " & _
                          "for Insurance """ & InsuranceName & """."
                        Throw New ForecasterException(strmsg)
                    End If
                End If
            Next
        End With

    End Sub
    ''' <summary>
    ''' Always ends by throwing ForecasterException. Without CurrentObject the message says both
    ''' owners must be persons; with it, the message names the object's type, and Item2 states what
    ''' both must share.
    ''' </summary>
    Private Sub JointDesinationError( _
       ByVal Name1 As String, _
       ByVal Name2 As String, _
       ByVal Name3 As String, _
       Optional ByVal CurrentObject As PlanItem = Nothing, _
       Optional ByVal Item2 As String = "principals (spouses)")
        Dim ErrBody1 As String = ""
        Dim ErrBody2 As String = ""
        ' The no-object form is used only by TestJointOwners, when an owner is not a person.
        If CurrentObject Is Nothing Then
            ErrBody1 = "You have mistakenly specified """ & Name2 & """" _
                & " and " & """" & Name3 & """" _
                & " as joint owners of " & """" & Name1 & """" _
                & ". Joint owners must both be persons. Please change this ownership specification."
        Else
            Select Case CurrentObject.ObjectType
                Case "annuity"
                    ErrBody2 = "owners"
                    ErrBody1 = """" & Name2 & """" _
                    & " and " & """" & Name3 & """" _
                    & ", joint owners" _
                    & " of annuity " & """" & Name1 & """"
                Case "account"
                    ErrBody2 = "owners"
                    ErrBody1 = """" & Name2 & """" _
                    & " and " & """" & Name3 & """" _
                    & ", joint owners" _
                    & " of account " & """" & Name1 & """"
                Case "insurance"
                    ErrBody2 = "insured persons"
                    ErrBody1 = """" & Name2 & """" _
                    & " and " & """" & Name3 & """" _
                    & ", joint insured persons" _
                    & " of insurance " & """" & Name1 & """"
            End Select
            ' Example result: "A" and "B", joint owners of account "Savings", are not both
            ' principals (spouses). To get the correct calculations, both owners must be
            ' principals (spouses).
            ErrBody1 = ErrBody1 _
                & ", are not both " & Item2 _
                & ". To get the correct calculations, both " & ErrBody2 & " must be " & Item2 & _
                ". Please change this specification."
        End If
        ' Thrown outside the caller's loop, so validation stops at the first joint-designation
        ' problem.
        Throw New ForecasterException(ErrBody1)

    End Sub
    ''' <summary>
    ''' A per-item check that shows a message box and returns False instead of throwing, so callers
    ''' can react without an exception handler.
    ''' </summary>
    Public Function TestSecondToDieInsurance(ByVal CallerObject As PlanItem) As Boolean
        Dim ErrMsg As String
        With CallerObject
            If .SecondToDiePolicy Then
                ' The Nothing test comes first, with OrElse, so Len is never applied to a missing
                ' value.
                If .JointInsuredPerson Is Nothing _
                    OrElse Len(.JointInsuredPerson) = Nothing Then
                    ErrMsg = "You have mistakenly forgotten to specify a joint insured person " _
                        & "for insurance """ & .Title & """. " & _
                        "A ""Second-To-Die Policy"" needs a joint insured person."
                    ShowMsgBox(ErrMsg, _
                    MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                    Return False
                End If
            End If
        End With
        Return True
    End Function
    ''' <summary>
    ''' Returns True only if a payout-source person has exactly this Title; a blank name returns the
    ''' default False.
    ''' </summary>
    Public Function TestForPersonIsSourceOfPayoutFunds(ByVal PersonName As String) As Boolean
        Dim BlnFound As Boolean = False
        If Len(PersonName) = 0 Then Exit Function
        With Persons
            For Each APerson As PlanItem In .theCollection
                If APerson.IsASourceOfPayoutFunds Then
                    ' Compares with = and no LCase, unlike the lowercase matching used in
                    ' validation.
                    If APerson.Title = PersonName Then
                        BlnFound = True
                        Exit For
                    End If
                End If
            Next

        End With
        Return BlnFound
    End Function
    ''' <summary>
    ''' Resolves a title to its object and defers to the object overload; a blank title returns
    ''' False.
    ''' </summary>
    Public Function TestForAssetIsSourceOfPayoutFunds _
      (ByVal AssetName As String) As Boolean
        If Len(AssetName) = 0 Then Exit Function
        Dim TestObject As PlanItem = objectRoutines.ReturnNamedObject(AssetName)
        Return TestForAssetIsSourceOfPayoutFunds(TestObject)
    End Function
    ''' <summary>
    ''' Follows Owner links until it reaches a person, then reports that person's payout-source
    ''' flag. Example: an IRA owned by "Ann" resolves to Ann, and returns True if Ann is a source.
    ''' An unresolved owner ends the walk with False.
    ''' </summary>
    Public Function TestForAssetIsSourceOfPayoutFunds _
      (ByVal TestObject As PlanItem) As Boolean
        Do While TestObject IsNot Nothing _
          AndAlso TestObject.ObjectType <> "person"
            TestObject = objectRoutines.ReturnNamedObject(TestObject.Owner)
        Loop
        If TestObject IsNot Nothing Then
            If TestObject.IsASourceOfPayoutFunds Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Rebuilds the tax tables for the plan start year and the parameter-change dictionaries,
    ''' merges them into Parameters, and then re-establishes the shortfall ranking.
    ''' </summary>
    Public Sub SourceRankChangeUpdate()
        InitializeTaxTables(Parameters.PlanCalculationStartYear)
        BuildAllParamChangeDictionaries()
        MergeParamChangeDictionaries(Parameters)
        EstablishShortFallRanking()
    End Sub
    ''' <summary>
    ''' SourceObject is late-bound, so at run time it must expose CreateGraphics and Font, as a
    ''' Windows Forms control does. The result is the text's measured width and height in that font.
    ''' </summary>
    Public Function GetTextMetricsSizeF(ByVal SourceObject As Object, ByVal SourceText As String) As SizeF
        ' Using disposes the Graphics object even though the return happens inside the block.
        Using g As Graphics = CType(SourceObject.CreateGraphics, Graphics)
            Return g.MeasureString(SourceText, _
                                                  SourceObject.Font)
        End Using
    End Function

End Module
