Option Explicit On
Imports VB = Microsoft.VisualBasic
Module ModuleSourceRankRoutines
	Public Function DoAssignedSourceRankConversion(ByVal TheCalculationStartYear As Integer) As Boolean
		'Create an assigned source rank transaction for every existing account which has a default rank.
		Dim ThisSourceObject As PlanItem
		Dim ThisAccountObject As PlanItem
		Dim TempPlanItemObject As PlanItem
		
		For Each ThisSourceObject In Assets.theCollection
			
			For Each ThisAccountObject In ThisSourceObject.theCollection
				' Ineligible accounts lose their rank; eligible accounts with rank 0 get no
				' assigned item.
				If IsEligibleAccountForTransCode(ThisAccountObject) = True Then
					If ThisAccountObject.ShortfallPayoutRank > 0 Then
						'Convert the Default rank to an assigned rank which applies to the entire calculation period
						TempPlanItemObject = New PlanItem("assignedsourcerank", False)
						TempPlanItemObject.AssignedSourceRankYear = TheCalculationStartYear
						TempPlanItemObject.AssignedSourceRank = ThisAccountObject.ShortfallPayoutRank
						ThisAccountObject.SourceRanks.theCollection.Add(TempPlanItemObject)
					End If
				Else
					ThisAccountObject.ShortfallPayoutRank = 0 'force no assigned rank for ineligible account
				End If
			Next 'account in selected source
			
		Next ThisSourceObject
		
		Return True
	End Function
	
	Public Sub UpdateAccountObjectsAfterSourceRankEdit()
		Dim ThisAccountArrayList As ArrayList
		Dim ThisSourceRankObject As SourceRank
		Dim ThisKey As KeyValuePair(Of Integer, ArrayList)
		Dim ThisAccountTitle As String
		Dim ThisAccountObject As PlanItem
		
		'Erase the existing assigned source ranks
		For Each ThisSourceObject As PlanItem In Assets.theCollection
			For Each ThisAccountObject In ThisSourceObject.theCollection
				If Not ThisAccountObject.SourceRanks Is Nothing Then
					' All assigned items are dropped and rebuilt from
					' SourceRankAssignedDictionary, so an account absent from it ends with no
					' assigned ranks.
					ThisAccountObject.SourceRanks.theCollection.Clear()
				End If
			Next
		Next ThisSourceObject
		
		'Recreate the assigned source ranks arcording to the KeyValuePair objects in the dictionary
		For Each ThisKey In SourceRankAssignedDictionary
			ThisAccountArrayList = ThisKey.Value
			For Each ThisSourceRankObject In ThisAccountArrayList
				ThisAccountTitle = ThisSourceRankObject.AssetTitle
				ThisAccountObject = ReturnNamedObject(ThisAccountTitle)
				If Not ThisAccountObject Is Nothing Then
					' Pending edits become the assigned rank here; BackOutSourceRankEditChanges
					' instead resets the pending and displayed ranks to the assigned one.
					ThisSourceRankObject.AssignedRank = ThisSourceRankObject.PendingRank
					Dim TempPlanItemObject As New PlanItem("assignedsourcerank", False)
					TempPlanItemObject.AssignedSourceRankYear = ThisSourceRankObject.Year
					TempPlanItemObject.AssignedSourceRank = System.Convert.ToInt32(ThisSourceRankObject.AssignedRank)
					ThisAccountObject.SourceRanks.theCollection.Add(TempPlanItemObject)
				End If
			Next
		Next
		ParametersCollection.Item(1).IsSpecifiedPayoutSequence = ParametersCollection.Item(1).PendingSpecifiedPayoutSequence
	End Sub
	
	Public Sub BackOutSourceRankEditChanges()
		
		For Each ThisKey As KeyValuePair(Of Integer, ArrayList) In SourceRankAssignedDictionary
			Dim ThisList As ArrayList = ThisKey.Value
			For Each ThisRankItem As SourceRank In ThisList
				' Undoes unsaved edits by restoring the pending and displayed ranks from the
				' assigned rank; the assigned rank itself is left as is.
				ThisRankItem.PendingRank = ThisRankItem.AssignedRank
				ThisRankItem.Rank = ThisRankItem.AssignedRank
			Next
		Next
		ParametersCollection.Item(1).PendingSpecifiedPayoutSequence = ParametersCollection.Item(1).IsSpecifiedPayoutSequence
	End Sub
	
	Public Sub EstablishShortFallRanking()
		
		' Trans codes and rank levels must be set before the dictionaries are built. Accounts with
		' code 0 are left out, and ShortFallAccountRankLevel feeds the sort index.
		PrepShortFallPayoutAccounts(True)
		
		'Create an Assigned SourceRank object for each source/acount combination for each time period
		'For the first calculation period, the title sequence is specified on the dialog and converted to an ArrayList of SourceRank objects.
		'For each period after the first, the existing participants in the calculation period's payout sequence which remain in the run-time asset base
		'are accumulated first in the array list.  The participants which are not int he payout sequence are accumulated in their default rank array list and then
		'added to the end of the existing asset title array list.
		
		'Create an Assigned SourceRank object for wach source/account combination for the first calculation period
		CreateAccountAssignedSourceRankDictionaries()
		
		' Must run after the per-account assigned dictionaries exist, because it reads
		' AssignedSourceRankDictionary for each year.
		CreateSourceRankDictionaries()
	End Sub
	
	Private Sub CreateSourceRankDictionaries()
		Dim FirstIndexForCurrentRank As Integer
		Dim FirstIndexForLastRank As Integer
		Dim LastDefaultRankDeltaYear As Integer
		
		FirstIndexForCurrentRank = Parameters.PlanCalculationStartYear
		' Years run inclusive from the start year to the start year plus the longest life period.
		FirstIndexForLastRank = Parameters.PlanCalculationStartYear + FindLongestLifePeriod(Parameters.PlanCalculationStartYear)
		
		' Cleared first so Add cannot meet keys from an earlier run.
		SourceRankDefaultDictionary.Clear()
		SourceRankAssignedDictionary.Clear()
		
		Dim ThisKeyNumber As Integer
		Dim ThisYearsDefaultRankArrayList As ArrayList
		Dim ThisYearsAssignedRankArrayList As ArrayList
		Dim ThisSourceRankObject As SourceRank
		Dim TempSourceRankObject As SourceRank
		Dim ThisSourceObject As PlanItem
		Dim ThisAccountObject As PlanItem
		Dim TempsecondaryMultiplier As Decimal
		Dim ThisEarningsRate As Decimal
		Dim TempTaxRate As Decimal
		Dim TempDefaultAccountRank As Decimal
		Dim ThisParamYearDataObject As ParmChange
		Dim ThisSourceRankKeyNumber As Integer
		Dim AssetsShouldBeRanked As Boolean
		Dim ThisYearsAnnuityCommencementYear As Integer
		
		For ThisKeyNumber = FirstIndexForCurrentRank To FirstIndexForLastRank
			If ThisKeyNumber = FirstIndexForCurrentRank Then
				AssetsShouldBeRanked = True
			Else
				AssetsShouldBeRanked = False
			End If
			
			ThisYearsDefaultRankArrayList = New ArrayList
			ThisYearsAssignedRankArrayList = New ArrayList
			Dim AnEventHasOccurred As Boolean = False '= set to true if either the first year, or a rank defining event uccurred
			Dim AnAssignedRankEventHasOccurred As Boolean = False
			For Each ThisSourceObject In Assets.theCollection
				With ThisSourceObject
					For Each ThisAccountObject In ThisSourceObject.theCollection
						With ThisAccountObject
							If .SourceRanks Is Nothing Then GoTo TryNextAccount
							'Construct the Default Source Rank
							'Use an calculated earnings rate adjusted for the tax status of the specific account, plus any rank offset amount for this account
							'as the Default rank
							If .ShortFallTransCode = 0 Then GoTo TryNextAccount
							Dim TheAccountTitle As String = .Title
							ThisParamYearDataObject = GetThisYearsParamData(ThisKeyNumber, ThisAccountObject)
							
							ThisEarningsRate = ThisParamYearDataObject.EarningsRate
							If .ShortFallTransCode = 55 Then
								' Code 55 accounts are taxed at the long-term capital gains rate,
								' codes 52 and 47 are untaxed, and all others use the plan tax
								' rate.
								TempTaxRate = GetLongTermCapitalGainsTax(ThisParamYearDataObject)
							ElseIf .ShortFallTransCode = 52 Then
								TempTaxRate = 0 'tax-free portion of roth rmd into taxable account
							ElseIf .ShortFallTransCode = 47 Then
								TempTaxRate = 0
							Else
								TempTaxRate = GetPlanTaxRate(ThisParamYearDataObject)
							End If
							' After-tax earnings, rounded to three places, order accounts within
							' an owner band. For example, a 0.06 earnings rate taxed at 0.25 gives
							' 0.045, so rank level 3000 becomes sort index 3000.045. Bands are at
							' least 500 apart, so this only reorders accounts in the same band
							' while it stays under 500.
							TempsecondaryMultiplier = Math.Round((ThisEarningsRate * (1 - TempTaxRate)), 3)
							.ShortFallDefaultSortIndex = .ShortFallAccountRankLevel + TempsecondaryMultiplier
							If ThisKeyNumber = FirstIndexForCurrentRank Then
								' In the start year each account's carried rank is reset to -1, so
								' nothing from an earlier run carries in. A start-year entry below
								' replaces it.
								.LastAssignedSourceRankObject = New SourceRank(ThisKeyNumber, ThisAccountObject, .Title, 0, -1)
								AnEventHasOccurred = True
								AnAssignedRankEventHasOccurred = True
							End If
							If Not .LastShortFallDefaultSortIndex = .ShortFallDefaultSortIndex Then
								.LastShortFallDefaultSortIndex = .ShortFallDefaultSortIndex
								AnEventHasOccurred = True
							End If
							If .AssignedSourceRankDictionary.ContainsKey(ThisKeyNumber) = True Then
								.LastAssignedSourceRankObject = .AssignedSourceRankDictionary.Item(ThisKeyNumber)
								AnAssignedRankEventHasOccurred = True
							End If
							' In years with no assigned entry, the account carries its last
							' assigned rank forward; -1 means none has been assigned yet.
							TempSourceRankObject = New SourceRank(ThisKeyNumber, ThisAccountObject, .Title, 0, CType(.LastAssignedSourceRankObject.AssignedRank, Integer))
							
							TempSourceRankObject.DefaultSortIndex = .ShortFallDefaultSortIndex
							' The same SourceRank object goes into both lists, so the assigned
							' renumbering below also changes the objects held in the default list
							' and in SourceRankDefaultDictionary.
							ThisYearsDefaultRankArrayList.Add(TempSourceRankObject)
							ThisYearsAssignedRankArrayList.Add(TempSourceRankObject)
							
						End With 'account
TryNextAccount: 
					Next 'account
				End With 'source
			Next 'source
			
			'Sort the KeyNumber array list by key number
			ModuleSourceRankGUI.RankSortTarget = Constants.SortTarget.DEFAULTSHORTFALLSORTINDEX
			ThisYearsDefaultRankArrayList.Sort()
			ModuleSourceRankGUI.RankSortTarget = Constants.SortTarget.NOTARGET
			
			For ThisRankCount As Integer = 0 To ThisYearsDefaultRankArrayList.Count - 1
				ThisSourceRankObject = CType(ThisYearsDefaultRankArrayList.Item(ThisRankCount), SourceRank)
				With ThisSourceRankObject
					.DefaultRank = ThisRankCount + 1
					' An account with no assigned rank takes its default rank. This must happen
					' before the assigned sort below, which orders by AssignedRank.
					If .AssignedRank = -1 Then
						.AssignedRank = .DefaultRank
						.PendingRank = .AssignedRank
						.Rank = .AssignedRank
					End If
					' Only the start year's default ranks are written back to ShortfallPayoutRank.
					If AssetsShouldBeRanked = True Then
						.Asset.ShortfallPayoutRank = .DefaultRank
					End If
				End With
			Next
			
			'Sort the assigned rank array list by key number
			If AnAssignedRankEventHasOccurred = True Then
				' Sort reads its comparison key from ModuleSourceRankGUI.RankSortTarget, so the
				' key is set before each Sort and reset to NOTARGET afterwards.
				ModuleSourceRankGUI.RankSortTarget = Constants.SortTarget.ASSIGNEDSHORTFALLRANK
				ThisYearsAssignedRankArrayList.Sort()
				ModuleSourceRankGUI.RankSortTarget = Constants.SortTarget.NOTARGET
				For ThisSourceRankKeyNumber = 0 To ThisYearsAssignedRankArrayList.Count - 1
					ThisSourceRankObject = CType(ThisYearsAssignedRankArrayList.Item(ThisSourceRankKeyNumber), SourceRank)
					With ThisSourceRankObject
						' Assigned ranks are renumbered 1 to n in sorted order, so gaps and ties
						' collapse; 1, 4, 4 becomes 1, 2, 3. The tied pair keeps whatever order
						' ArrayList.Sort, which is not stable, produces.
						.AssignedRank = ThisSourceRankKeyNumber + 1
						.PendingRank = ThisSourceRankKeyNumber + 1
						.Rank = ThisSourceRankKeyNumber + 1
					End With
				Next
				' A year is keyed only when an assigned event occurred: the start year, or a year
				' in which some account has its own assigned rank.
				SourceRankAssignedDictionary.Add(ThisKeyNumber, ThisYearsAssignedRankArrayList)
			End If
			
			If AnEventHasOccurred = True Then
				'Test to see if this csource rank arrayLIst is furferent from the last one.
				'If so, add it to the dictionary
				Dim DoAddToDictionary As Boolean = False
				' After the start year, a default list is stored only when its title order differs
				' from the last stored list. A sort-index change that keeps the same order adds no
				' year.
				If ThisKeyNumber = FirstIndexForCurrentRank Then
					DoAddToDictionary = True
				ElseIf TestNewDefaultRankDelta(LastDefaultRankDeltaYear, ThisYearsDefaultRankArrayList) = True Then
					DoAddToDictionary = True
				End If
				If DoAddToDictionary = True Then
					SourceRankDefaultDictionary.Add(ThisKeyNumber, ThisYearsDefaultRankArrayList)
					LastDefaultRankDeltaYear = ThisKeyNumber
				End If
			End If
		Next ThisKeyNumber
		
		' GetSourceRankArrayList walks these years in ascending order, so they are copied into a
		' list and sorted.
		SourceRankDefaultKeyColl = SourceRankDefaultDictionary.Keys
		SourceRankDefaultYearsArrayList = New ArrayList
		For Each ThisKey As Integer In SourceRankDefaultKeyColl
			SourceRankDefaultYearsArrayList.Add(ThisKey)
		Next
		SourceRankDefaultYearsArrayList.Sort()
		
		' The years list must exist before pruning, which walks it. It is rebuilt afterwards so
		' removed years drop out.
		BuildSourceRankAssignedArrayList()
		
		'Check the assigned rank dictionary for redund parameter years, i.e. a compared
		'later year is identical to the preceding year.  If so, remove the later year
		'from the dictionary
		If PruneSourceRankAssignedDictionary() = True Then
			BuildSourceRankAssignedArrayList()
		End If
		
	End Sub
	
	Private Function PruneSourceRankAssignedDictionary() As Boolean
		'This sub looks for duplicates in the dictionary caorresponding to
		'parameter changes which have no effect on the starting year for
		'a parameter change.  If it finds such a change, the dictionary
		'entry is removed.
		
		Dim ThisAccountArrayList As ArrayList
		Dim PreviousAccountArrayList As ArrayList = Nothing
		Dim ThisRankYear As Integer
		Dim PreviousRankObject As SourceRank
		Dim ThisRankObject As SourceRank
		Dim ThisKeyNumber As Integer
		
		' Walks the sorted years list rather than the dictionary, so removing entries inside the
		' loop does not disturb the iteration.
		For ThisKeyNumber = 0 To SourceRankAssignedYearsArrayList.Count - 1
			ThisRankYear = CInt(SourceRankAssignedYearsArrayList.Item(ThisKeyNumber))
			ThisAccountArrayList = SourceRankAssignedDictionary.Item(ThisRankYear)
			' Test for redundant year
			If ThisKeyNumber > 0 Then
				For ListItemNumber As Integer = 0 To ThisAccountArrayList.Count - 1
					PreviousRankObject = CType(PreviousAccountArrayList.Item(ListItemNumber), SourceRank)
					ThisRankObject = CType(ThisAccountArrayList.Item(ListItemNumber), SourceRank)
					If PreviousRankObject.AssetTitle <> ThisRankObject.AssetTitle Then
						' Zero flags a differing title order; only a year whose titles match the
						' previous list position by position is removed.
						ThisRankYear = 0
						Exit For
					End If
				Next
				If ThisRankYear > 0 Then
					' Returns True only if an entry was removed; otherwise the result stays False.
					PruneSourceRankAssignedDictionary = True
					SourceRankAssignedDictionary.Remove(ThisRankYear)
				End If
			End If
			' The previous list advances even past a removed year. A removed list has the same
			' title order, so later comparisons are unaffected.
			PreviousAccountArrayList = ThisAccountArrayList
		Next ThisKeyNumber
	End Function
	
	Public Sub BuildSourceRankAssignedArrayList()
        SourceRankAssignedKeyColl = SourceRankAssignedDictionary.Keys
		SourceRankAssignedYearsArrayList = New ArrayList
		Dim TempKeyNumber As Integer
		For Each TempKeyNumber In SourceRankAssignedKeyColl
			SourceRankAssignedYearsArrayList.Add(TempKeyNumber)
		Next
		SourceRankAssignedYearsArrayList.Sort()
	End Sub
	
	Private Sub CreateAccountAssignedSourceRankDictionaries()
		'This sub takes the asset's source rank collections and creates sorted dictionaries
		'for the source rank values which are assigned to each account within the
		'calculation timeframe.
		' This dictionary replaces any existing sort ranks collection for each account object
		
		Dim AssignedRankYear As Integer
		Dim ThisSourceRankObject As SourceRank
		Dim ThisSourceRankPlanItem As PlanItem
		
		For Each ThisSourceObject As PlanItem In Assets.theCollection
			With ThisSourceObject
				For Each ThisAccountObject As PlanItem In .theCollection
					With ThisAccountObject
						If .SourceRanks Is Nothing Then GoTo GetNextAccount
						MergeParamChangeDictionaries(ThisAccountObject)
						.AssignedSourceRankDictionary.Clear()
						For Each ThisSourceRankPlanItem In .SourceRanks.theCollection
							AssignedRankYear = ThisSourceRankPlanItem.AssignedSourceRankYear
							ThisSourceRankObject = New SourceRank(AssignedRankYear, ThisAccountObject, .Title, 0, ThisSourceRankPlanItem.AssignedSourceRank)
							.AssignedSourceRankDictionary.Add(AssignedRankYear, ThisSourceRankObject)
						Next ThisSourceRankPlanItem
					End With
GetNextAccount: 
				Next ThisAccountObject
			End With 'ThisSourceObject
		Next ThisSourceObject
		
	End Sub
	
	Private Function TestNewDefaultRankDelta(ByVal LastDefaultRankDeltaYear As Integer, ByVal NewSourceRankDefaultArrayList As ArrayList) As Boolean
		Dim LastDefaultSourceRankArrayList As ArrayList
		Dim ListItemNumber As Integer
		Dim ThisSourceRank As SourceRank
		Dim ThatSourceRank As SourceRank
		
		' Titles are compared position by position; only a different order counts as a change.
		LastDefaultSourceRankArrayList = SourceRankDefaultDictionary.Item(LastDefaultRankDeltaYear)
		For ListItemNumber = 0 To NewSourceRankDefaultArrayList.Count - 1
			ThisSourceRank = CType(LastDefaultSourceRankArrayList.Item(ListItemNumber), SourceRank)
			ThatSourceRank = CType(NewSourceRankDefaultArrayList.Item(ListItemNumber), SourceRank)
			If ThisSourceRank.AssetTitle <> ThatSourceRank.AssetTitle Then
				Return True
			End If
		Next
		Return False
	End Function
	
	Public Function GetShortfallPayouts(ByVal CurrentYear As Integer, ByRef CurrentPayOutBalance As Decimal, ByRef CurrentPayOutTarget As Decimal, Optional ByVal SwitchToReturnWithAmount As Boolean = False) As Decimal
		'Go thru the prescribed sequence till pay out balance reaches pay out target
		'Do withdrawals, following pre-established shortfall algorithms until balance matches target.
		'7/14/2009 but ONLY if target < balance at beginning???
		
		Dim TotalWithdrawalAmounts As Decimal
		Dim ReturnedWithdrawalAmount As Decimal
		Dim ThisSourceRankArrayList As ArrayList = Nothing
		Dim ThisAccountSourceRank As SourceRank
		Dim ThisTransCode As Integer
		Dim ThisAccountObject As PlanItem
		Dim ThisSourceRankCount As Integer
		
		TotalWithdrawalAmounts = 0
		' Withdrawals run only when the target exceeds the balance; otherwise the function returns
		' 0.
		If CurrentPayOutTarget <= CurrentPayOutBalance Then
		Else
			' we'll come here whenever target > balance
			ModuleTraceFile.Trace(CurrentYear, "Shortfall makeup requirement = " & ModuleDataSubRoutines.FormatDollars(CurrentPayOutTarget - CurrentPayOutBalance, "###,###,###,##0"))
			
			'Create the current source rank arraylist
			ThisSourceRankArrayList = GetSourceRankArrayList(CurrentYear)
			If ThisSourceRankArrayList Is Nothing Then GoTo EndPrepShortFallPayoutAccounts
			'Construction of the ranked shortfall account collection is made before this function is called...
			For ThisSourceRankCount = 0 To ThisSourceRankArrayList.Count - 1
				ThisAccountSourceRank = CType(ThisSourceRankArrayList.Item(ThisSourceRankCount), SourceRank)
				ThisAccountObject = CType(ThisAccountSourceRank.Asset, PlanItem)
				
				'If the asset's tracdCode = 0, don't try to make a withdrawal
				
				ThisTransCode = ThisAccountObject.ShortFallTransCode
				If ThisTransCode <> 0 Then
					TotalWithdrawalAmounts = TotalWithdrawalAmounts + DoOneAccountTransaction(ThisAccountObject, ThisTransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget, 0, SwitchToReturnWithAmount)
					
				End If
				'Test for reach balance >= target.  If this is true withdrawals should stop
				If CurrentPayOutTarget <= CurrentPayOutBalance Then
					' Drawing stops at the first account after which the balance meets the target;
					' lower-ranked accounts are not touched.
					Exit For
				End If
			Next 'sorted shortfall account
EndPrepShortFallPayoutAccounts: 
			GetShortfallPayouts = TotalWithdrawalAmounts
		End If
	End Function
	
	Public Function GetSourceRankArrayList(ByVal CurrentYear As Integer) As ArrayList
		Dim ThisKeyNumber As Integer
        
		Dim ThisAccountRankArrayList As ArrayList = Nothing
		Dim SearchKeyNumber As Integer
		
		' A user-specified sequence draws from the assigned dictionary; otherwise the default
		' dictionary is used. An empty dictionary returns Nothing.
		If ParametersCollection.Item(1).IsSpecifiedPayoutSequence = True Then
			If SourceRankAssignedDictionary.Count = 0 Then
				GetSourceRankArrayList = Nothing : Exit Function
			Else
				' Picks the latest key year not after CurrentYear, or the first key year if
				' CurrentYear comes before it. Keys 10, 15 and 21 give 15 for year 17, 10 for year
				' 8 and 21 for year 30.
				ThisKeyNumber = CType(SourceRankAssignedYearsArrayList.Item(0), Integer)
				For SearchKeyNumber = 0 To SourceRankAssignedYearsArrayList.Count - 1
					If CurrentYear < SourceRankAssignedYearsArrayList.Item(SearchKeyNumber) Then
						ThisAccountRankArrayList = SourceRankAssignedDictionary.Item(ThisKeyNumber)
						Exit For
					End If
					ThisKeyNumber = CType(SourceRankAssignedYearsArrayList.Item(SearchKeyNumber), Integer)
				Next
				ThisAccountRankArrayList = SourceRankAssignedDictionary.Item(ThisKeyNumber)
			End If
		Else
			If SourceRankDefaultDictionary.Count = 0 Then
				GetSourceRankArrayList = Nothing : Exit Function
			Else
				ThisKeyNumber = CType(SourceRankDefaultYearsArrayList.Item(0), Integer)
				For SearchKeyNumber = 0 To SourceRankDefaultYearsArrayList.Count - 1
					If CurrentYear < SourceRankDefaultYearsArrayList.Item(SearchKeyNumber) Then
						ThisAccountRankArrayList = SourceRankDefaultDictionary.Item(ThisKeyNumber)
						Exit For
					End If
					ThisKeyNumber = CType(SourceRankDefaultYearsArrayList.Item(SearchKeyNumber), Integer)
				Next
				ThisAccountRankArrayList = SourceRankDefaultDictionary.Item(ThisKeyNumber)
			End If
		End If
		
		Return ThisAccountRankArrayList
	End Function
	
	Private Function PrepShortFallPayoutAccounts(Optional ByVal DefaultRanking As Boolean = True) As Boolean
		PrepShortFallPayoutAccounts = False 'was true
		InitializeShortFallTransCode(Accounts)
		InitializeShortFallTransCode(Annuities)
		InitializeShortFallTransCode(IRAs)
		
        ' FirstDeadSpouse must be set before the prep calls below, which band each account by
        ' comparing its owners with it.
        FirstDeadSpouse = FindFirstToDieSpouse(ParametersCollection.Item(1).PlanCalculationStartYear)
		
		Dim TransCode As Integer
        
		' Each pass overwrites the trans code of every account its filter accepts, so the order
		' matters. An account with long-term gains that is also tax exempt passes both 55 and 52
		' and ends with 52.
		TransCode = 51
		PrepSpecifiedAccounts(TransCode)
		TransCode = 53
		PrepSpecifiedAccounts(TransCode)
		TransCode = 46
		PrepSpecifiedAccounts(TransCode)
		TransCode = 55
		PrepSpecifiedAccounts(TransCode)
		TransCode = 52
		PrepSpecifiedAccounts(TransCode)
		TransCode = 47
		PrepSpecifiedAccounts(TransCode)
		
	End Function
	
	Private Sub InitializeShortFallTransCode(ByRef coll As PlanItem)
		If Not coll Is Nothing Then
			For Each ThisAccountObject As PlanItem In coll.theCollection
				With ThisAccountObject
					' Resetting to 0 first means an account that no filter accepts stays out of
					' the ranking and payouts.
					.ShortFallTransCode = 0
					.AccountIsSourceOfPayoutFunds = TestForAssetIsSourceOfPayoutFunds(ThisAccountObject)
				End With
			Next
		End If
	End Sub
	
	Private Sub PrepSpecifiedAccounts(ByVal TransCode As Integer)
		Dim AccountRankLevel As Decimal
		Dim ThisColl As PlanItem
		
		' Account rank level is always 0 here, so an account's rank level equals its owner band.
		AccountRankLevel = 0
		' ThisColl is a copy because DoTopLevelCollForOldest1st clears its ByRef argument; passing
		' Accounts directly would set Accounts to Nothing.
		ThisColl = Accounts
		DoTopLevelCollForOldest1st(ThisColl, TransCode, AccountRankLevel)
		ThisColl = Annuities
		DoTopLevelCollForOldest1st(ThisColl, TransCode, AccountRankLevel)
		ThisColl = IRAs
		DoTopLevelCollForOldest1st(ThisColl, TransCode, AccountRankLevel)
		ThisColl = Nothing
	End Sub
	
	Private Sub DoTopLevelCollForOldest1st(ByRef coll As PlanItem, ByVal TransCode As Integer, ByVal AccountRankLevel As Decimal)
		Dim OwnerRankLevel As Decimal
		
		If Not coll Is Nothing Then
			For Each ThisAccountObject As PlanItem In coll.theCollection
				With ThisAccountObject
					If .AccountIsSourceOfPayoutFunds Then
						' Ownership bands: the first-to-die spouse's sole accounts get 1000 to
						' 8000, joint accounts involving that spouse 1000 to 3500, and the
						' survivor's sole accounts 3000 to 9000. A joint account where neither
						' owner is the first to die stays at 0.
						OwnerRankLevel = 0
						If .Owner = FirstDeadSpouse AndAlso .JointOwner = "" Then
							If .ObjectType = "ira" Then
								OwnerRankLevel = 4000
								If .RothIRA OrElse .Roth401kPlan Then OwnerRankLevel = 8000
							ElseIf .ObjectType = "account" AndAlso .TaxNormalLongTermRealizedGains Then
								OwnerRankLevel = 3500
							ElseIf .ObjectType = "annuity" AndAlso .VariableAnnuity AndAlso .AnnuityCommencementYear <= 0 Then
								OwnerRankLevel = 4000
							Else
								OwnerRankLevel = 1000
							End If
						ElseIf (.Owner = FirstDeadSpouse OrElse .JointOwner = FirstDeadSpouse) AndAlso .JointOwner <> "" Then
							If .ObjectType = "account" AndAlso .TaxNormalLongTermRealizedGains Then
								OwnerRankLevel = 3500
							ElseIf .ObjectType = "account" AndAlso .SpecificROIForThisAccount < Parameters.YourEstimatedROI Then
								OwnerRankLevel = 1000
							Else
								OwnerRankLevel = 2000
							End If
						ElseIf .Owner <> FirstDeadSpouse AndAlso .JointOwner = "" Then
							If .ObjectType = "ira" Then
								OwnerRankLevel = 6000
								If .RothIRA OrElse .Roth401kPlan Then OwnerRankLevel = 9000
							ElseIf .ObjectType = "account" AndAlso .TaxNormalLongTermRealizedGains Then
								OwnerRankLevel = 3500
							ElseIf .ObjectType = "annuity" AndAlso .VariableAnnuity AndAlso .AnnuityCommencementYear <= 0 Then
								OwnerRankLevel = 6000
							Else
								OwnerRankLevel = 3000
							End If
						End If
						DoOneAccount(ThisAccountObject, TransCode, AccountRankLevel, OwnerRankLevel)
					End If
				End With
			Next
			' coll is ByRef, so this clears the caller's variable.
			coll = Nothing
		End If
	End Sub
	
	Private Sub DoOneAccount(ByRef theAccountObject As PlanItem, ByVal TransCode As Integer, ByVal AccountRankLevel As Decimal, ByVal OwnerRankLevel As Decimal)
		With theAccountObject
			Select Case TransCode
				Case 51
					' Any failed test exits before the assignment, leaving the code and rank level
					' from an earlier pass or the initial 0.
					If .ObjectType <> "account" Then Exit Sub
					If .TaxNormalLongTermRealizedGains Then Exit Sub
					If .TaxExemptFed Then Exit Sub
					If .TaxExemptState Then Exit Sub
					If Not .WithdrawalsForPlanPayoutAreUnrestricted Then Exit Sub
					If .IrrevocableTrust Then Exit Sub
				Case 55
					If .ObjectType <> "account" Then Exit Sub
					If Not .TaxNormalLongTermRealizedGains Then Exit Sub
					If Not .WithdrawalsForPlanPayoutAreUnrestricted Then Exit Sub
					If .IrrevocableTrust Then Exit Sub
				Case 52
					If .ObjectType <> "account" Then Exit Sub
					If Not .TaxExemptFed And Not .TaxExemptState Then Exit Sub
					If Not .WithdrawalsForPlanPayoutAreUnrestricted Then Exit Sub
					If .IrrevocableTrust Then Exit Sub
				Case 46
					If .ObjectType <> "ira" Then Exit Sub
					If .RothIRA OrElse .Roth401kPlan Then Exit Sub
				Case 47
					If .ObjectType <> "ira" Then Exit Sub
					If Not .RothIRA AndAlso Not .Roth401kPlan Then Exit Sub
				Case 53
					If .ObjectType <> "annuity" Then Exit Sub
					If Not (.VariableAnnuity AndAlso .AnnuityCommencementYear = 0) Then Exit Sub
				Case Else
					MyMsgBox("Unhandled TransCode " & CStr(TransCode) & " in CollectShortfallPayoutAccounts", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
			End Select
			.ShortFallTransCode = TransCode
			.ShortFallAccountRankLevel = AccountRankLevel + OwnerRankLevel
		End With
	End Sub
	
	Public Function IsEligibleAccountForTransCode(ByRef AccountObject As PlanItem) As Boolean
		Dim TheAccountTitle As String
		
		With AccountObject
			' Only "account" objects are tested; IRAs, annuities and any other type are always
			' eligible.
			If .ObjectType = "account" Then
				TheAccountTitle = .Title
				If Not .WithdrawalsForPlanPayoutAreUnrestricted Then Return False
				If .IrrevocableTrust Then Return False
			End If
		End With
		Return True
	End Function
	
End Module
