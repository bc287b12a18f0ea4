' Lets a PlanItem act as a keyed collection of child PlanItems, and finishes a quick-start plan
' built from a fixed set of accounts and instructions. AddNewItem creates or adopts a child, links
' it to this item as its parent, gives it a string key from a running counter and stores it in
' myCollection. The other collection members read or remove children by that key or by 1-based
' position. The per-recipient gift totals live in two Decimal arrays, which the Dimension methods
' must size before the add, get or clear methods index them. FinishQuickPlan runs after the
' quick-start fields are filled: it names the accounts and sets their owners, drops unfunded ones
' through DecideObjectExistance and RemoveQuickBuildObject, and then links the remaining accounts
' with rollover and beneficiary instructions.
Partial Friend Class PlanItem
	Implements IComparable

	'Fields for all family members

	'Fields for summary, asset collections, liability collections, family collections
	Public Key As String
	''' <summary>
	''' Running key counter that only grows, even across Remove and Clear, so no key is issued
	''' twice.
	''' </summary>
	Private KeyValue As Integer

	'Fields for all asset items

	'Fields for all asset items (for quick start)

	'For affected Asset items

	Private MyCumulativeYearlyGiftBequests() As Decimal
	''' <summary>
	''' Both arrays are indexed by recipient and sized only by the Dimension methods, whose ReDim
	''' has no Preserve, so resizing resets every total to zero.
	''' </summary>
	Private MyCumulativeYearlyPremiumPaymentGifts() As Decimal
	''' <summary>
	''' One running total, not per recipient; it is public, so it can also be written without
	''' AddToCumulative2001TaxActGifts.
	''' </summary>
	Public TotalCumulative2001TaxActGifts As Decimal

	''' <summary>
	''' Person1 owns the first-numbered accounts; Person2 and the "2" accounts are used only when
	''' IsMarried, and Person2 is removed otherwise.
	''' </summary>
	Public Person1 As PlanItem

	Public Person2 As PlanItem

	'Fields for quick start
	Public CostAccount As PlanItem
	''' <summary>
	''' The cost account and instruction survive FinishQuickPlan only when PayinAmount is positive.
	''' </summary>
	Public CostInstruction As PlanItem

	''' <summary>
	''' Deposit1Instruction is treated as a yearly series and Deposit2Instruction as a one-off
	''' deposit into NormalAccount.
	''' </summary>
	Public NormalAccount As PlanItem
	Public Deposit1Instruction As PlanItem
	Public Deposit2Instruction As PlanItem


	''' <summary>
	''' Suffix 1 belongs to Person1 and suffix 2 to Person2, here and in the fields below.
	''' </summary>
	Public NormalIra1Account As PlanItem
	Public DepositNormalIra1Instruction As PlanItem
	Public NormalIra2Account As PlanItem
	Public DepositNormalIra2Instruction As PlanItem


	Public RothIra1Account As PlanItem
	Public DepositRothIra1Instruction As PlanItem
	Public RothIra2Account As PlanItem
	Public DepositRothIra2Instruction As PlanItem

	Public a401k1Account As PlanItem
	Public Deposit401k1Instruction As PlanItem
	''' <summary>
	''' Transfer instructions are not quick-start inputs; FinishQuickPlan creates them for any
	''' 401(k) still present.
	''' </summary>
	Public Transfer401k1Instruction As PlanItem
	Public a401k2Account As PlanItem
	Public Deposit401k2Instruction As PlanItem
	Public Transfer401k2Instruction As PlanItem

	Public PensionSS1Account As PlanItem
	Public PensionSS2Account As PlanItem

	Public Pension1Account As PlanItem
	Public Pension2Account As PlanItem

	''' <summary>
	''' Filled by FinishQuickPlan only for the spouse expected to die first.
	''' </summary>
	Public BeneficiaryNormalIra1Instruction As PlanItem
	Public BeneficiaryNormalIra2Instruction As PlanItem
	Public BeneficiaryRothIra1Instruction As PlanItem
	Public BeneficiaryRothIra2Instruction As PlanItem

	''' <summary>
	''' Behaviour depends on CollectionType; myObject is ByRef, so an item created here is also
	''' written back into the caller's variable.
	''' </summary>
	Public Function AddNewItem(Optional ByRef myObject As PlanItem = Nothing) As PlanItem
		Select Case CollectionType
			Case "params"
				' A params collection holds one object at most; any failure, including the refusal
				' below, surfaces as a ForecasterException carrying the error text after a
				' carriage return.
				Try
					If myCollection.Count = 0 Then
						If myObject Is Nothing Then myObject = New PlanItem("params", False)
						myObject.HasParent = True
						myObject.Parent = Me
						KeyValue += 1
						myObject.Key = CStr(KeyValue)
						myCollection.Add(myObject, CStr(KeyValue))
						Return myObject
					End If

					If myObject Is Nothing Then
						Return DirectCast(myCollection(1), PlanItem)
					Else
						Throw New ForecasterException("Forecaster program tried to create a 2nd parameter object in " & ModName)
					End If
				Catch
					Throw New ForecasterException("Error was generated in " & ModName & Chr(13) & Err.Description)
				End Try

			' Asset collections create nothing themselves, so myObject must be supplied; such
			' items get no MyID or TreeviewSequence.
			Case "assetcollection"
				myObject.HasParent = True
				myObject.Parent = Summary
				KeyValue += 1
				myObject.Key = CStr(KeyValue)
				myObject.Parent = Me
				myCollection.Add(myObject, CStr(KeyValue))
				Return myObject

			Case Else
				Try
					Select Case CollectionType
						' When no object is passed, a new one is created whose type string equals
						' this collection's type.
						Case "account"
							If myObject Is Nothing Then myObject = New PlanItem("account", False)
						Case "annuity"
							If myObject Is Nothing Then myObject = New PlanItem("annuity", False)
						Case "insurance"
							If myObject Is Nothing Then myObject = New PlanItem("insurance", False)
						Case "ira"
							If myObject Is Nothing Then myObject = New PlanItem("ira", False)
						Case "pension"
							If myObject Is Nothing Then myObject = New PlanItem("pension", False)
						Case "person"
							If myObject Is Nothing Then myObject = New PlanItem("person", False)
						Case "beneficiary"
							If myObject Is Nothing Then myObject = New PlanItem("beneficiary", False)
						Case "transfer"
							If myObject Is Nothing Then myObject = New PlanItem("transfer", False)
						Case "deposit"
							If myObject Is Nothing Then myObject = New PlanItem("deposit", False)
						Case "cost"
							If myObject Is Nothing Then myObject = New PlanItem("cost", False)
						Case "withdrawal"
							If myObject Is Nothing Then myObject = New PlanItem("withdrawal", False)
						Case "parameterchange"
							If myObject Is Nothing Then myObject = New PlanItem("parameterchange", False)
						Case "assignedsourcerank"
							If myObject Is Nothing Then myObject = New PlanItem("assignedsourcerank", False)
					End Select
					myObject.HasParent = True
					myObject.Parent = Me
					myObject.ParentTitle = Title
					' mLastId is decremented before use, so successive children get descending IDs
					' one apart.
					mLastId -= 1
					myObject.MyID = mLastId

					KeyValue += 1
					myObject.Key = CStr(KeyValue)
					' Sequence steps by 10 per child, e.g. 10, 20, 30 from a start of 0.
					TreeviewSequence += 10
					myObject.TreeviewSequence = TreeviewSequence
					myCollection.Add(myObject, CStr(KeyValue))
					Select Case CollectionType
						' For instruction collections, the owning item's stamp is appended to this
						' collection's stamp once; with stamps "A" and "B" the first add gives
						' "AB", and later adds find "B" and change nothing.
						Case "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange"
							If 0 = InStr(myObject.Parent.ObjectIDStamp, myObject.Parent.Parent.ObjectIDStamp) Then
								myObject.Parent.ObjectIDStamp = myObject.Parent.ObjectIDStamp & myObject.Parent.Parent.ObjectIDStamp
							End If
					End Select

					Return myObject
				Catch ex As Exception
					Throw New ForecasterException("Error was generated in " & ModName & Chr(13) & ex.Message)
				End Try
		End Select
	End Function

	''' <summary>
	''' KeyValue and TreeviewSequence are not reset, so later items continue the old numbering.
	''' </summary>
	Public Sub Clear()
		myCollection.Clear()
	End Sub

	''' <summary>
	''' Returns the live collection, so additions made through it skip AddNewItem's keying and
	''' parenting.
	''' </summary>
	Public ReadOnly Property theCollection() As Microsoft.VisualBasic.Collection
		Get
			Return myCollection
		End Get
	End Property

	Public ReadOnly Property Count() As Integer
		Get
			Return myCollection.Count
		End Get
	End Property

	''' <summary>
	''' Looks up the key string assigned by AddNewItem; a missing key raises an error from
	''' Collection.
	''' </summary>
	Default Public ReadOnly Property Item(ByVal Key As String) As PlanItem
		Get
			Return DirectCast(myCollection.Item(Key), PlanItem)
		End Get
	End Property

	''' <summary>
	''' Index is a 1-based position, not a key: with keys "1", "2", "3", removing "2" makes Item(2)
	''' return key "3".
	''' </summary>
	Default Public ReadOnly Property Item(ByVal Index As Integer) As PlanItem
		Get
			Return DirectCast(myCollection.Item(Index), PlanItem)
		End Get
	End Property

	Public Sub Remove(ByVal Key As String)
		myCollection.Remove(Key)
	End Sub

	Public Sub Remove(ByVal Index As Integer)
		myCollection.Remove(Index)
	End Sub

	''' <summary>
	''' RecipientIndex must lie from 0 to the UpperBound given to the matching Dimension method.
	''' </summary>
	Public Sub ClearTheCumulativeYearlyPremiumPaymentGifts(ByVal RecipientIndex As Integer)
		MyCumulativeYearlyPremiumPaymentGifts(RecipientIndex) = 0
	End Sub

	Public Sub ClearTheCumulativeYearlyGiftBequests(ByVal RecipientIndex As Integer)
		MyCumulativeYearlyGiftBequests(RecipientIndex) = 0
	End Sub

	Public Function GetTheCumulativeYearlyPremiumPaymentGifts(ByVal RecipientIndex As Integer) As Decimal
		Return MyCumulativeYearlyPremiumPaymentGifts(RecipientIndex)
	End Function

	Public Function GetTheCumulativeYearlyGiftBequests(ByVal RecipientIndex As Integer) As Decimal
		Return MyCumulativeYearlyGiftBequests(RecipientIndex)
	End Function

	Public Function GetTheCumulative2001TaxActGifts() As Decimal
		Return TotalCumulative2001TaxActGifts
	End Function

	Public Sub AddToCumulativeYearlyPremiumPaymentGifts(ByVal RecipientIndex As Integer, ByVal Amount As Decimal)
		MyCumulativeYearlyPremiumPaymentGifts(RecipientIndex) += Amount
	End Sub

	Public Sub AddToCumulative2001TaxActGifts(ByVal Amount As Decimal)
		TotalCumulative2001TaxActGifts += Amount
	End Sub

	Public Sub AddToCumulativeYearlyGiftBequests(ByVal RecipientIndex As Integer, ByVal Amount As Decimal)
		MyCumulativeYearlyGiftBequests(RecipientIndex) += Amount
	End Sub

	''' <summary>
	''' UpperBound is inclusive: 3 gives four slots, 0 to 3.
	''' </summary>
	Public Sub DimensionCumulativeYearlyPremiumPaymentGifts(ByVal UpperBound As Integer)
		ReDim MyCumulativeYearlyPremiumPaymentGifts(UpperBound)
	End Sub

	Public Sub DimensionCumulativeYearlyGiftBequests(ByVal UpperBound As Integer)
		ReDim MyCumulativeYearlyGiftBequests(UpperBound)
	End Sub

	''' <summary>
	''' Order matters: owners and titles are set while every quick-start object still exists,
	''' removals then set fields to Nothing, and the later steps test those fields with Is Nothing.
	''' </summary>
	Public Sub FinishQuickPlan()
		' A default title is built only when the user left it empty.
		If Parameters.Title.Length = 0 Then
			Parameters.Title = "Quick Start Forecaster Plan For " & Person1.Title
			If IsMarried Then Parameters.Title &= " And " & Person2.Title
		End If

		NormalAccount.InitialOwner = Person1.Title
		CostAccount.InitialOwner = Person1.Title

		NormalAccount.Owner = Person1.Title
		CostAccount.Owner = Person1.Title

		NormalIra1Account.Owner = Person1.Title
		RothIra1Account.Owner = Person1.Title
		a401k1Account.Owner = Person1.Title
		PensionSS1Account.Owner = Person1.Title
		Pension1Account.Owner = Person1.Title

		NormalIra1Account.Title = Person1.Title & " IRA"
		RothIra1Account.Title = Person1.Title & " Roth IRA"
		a401k1Account.Title = Person1.Title & " 401(k)"
		PensionSS1Account.Title = Person1.Title & " Social Security"
		Pension1Account.Title = Person1.Title & " Pension"

		If IsMarried Then
			NormalAccount.InitialJointOwner = Person2.Title
			CostAccount.InitialJointOwner = Person2.Title

			NormalAccount.JointOwner = Person2.Title
			CostAccount.JointOwner = Person2.Title

			NormalIra2Account.Owner = Person2.Title
			RothIra2Account.Owner = Person2.Title
			a401k2Account.Owner = Person2.Title
			PensionSS2Account.Owner = Person2.Title
			Pension2Account.Owner = Person2.Title

			NormalIra2Account.Title = Person2.Title & " IRA"
			RothIra2Account.Title = Person2.Title & " Roth IRA"
			a401k2Account.Title = Person2.Title & " 401(k)"
			PensionSS2Account.Title = Person2.Title & " Social Security"
			Pension2Account.Title = Person2.Title & " Pension"
		End If

		' Each income account is kept only with a positive amount, and then starts at the owner's
		' birth year plus 65, e.g. born 1960 gives 2025.
		If PensionSS1Account.ContingentAnnuitantLifeAnnuityAmount <= 0 Then
			RemoveQuickBuildObject(PensionSS1Account)
		Else
			PensionSS1Account.PensionStartYear = CShort((Person1.BirthDate.Year + 65))
		End If

		If PensionSS2Account.ContingentAnnuitantLifeAnnuityAmount <= 0 Then
			RemoveQuickBuildObject(PensionSS2Account)
		Else
			PensionSS2Account.PensionStartYear = CShort((Person2.BirthDate.Year + 65))
		End If

		If Pension1Account.SingleLifeAnnuityAmount <= 0 Then
			RemoveQuickBuildObject(Pension1Account)
		Else
			Pension1Account.PensionStartYear = CShort((Person1.BirthDate.Year + 65))
		End If

		If Pension2Account.SingleLifeAnnuityAmount <= 0 Then
			RemoveQuickBuildObject(Pension2Account)
		Else
			Pension2Account.PensionStartYear = CShort((Person2.BirthDate.Year + 65))
		End If

		' The cost instruction and its account are removed together; if kept, payments start at
		' the plan payout start year.
		If CostInstruction.PayinAmount <= 0 Then
			RemoveQuickBuildObject(CostInstruction)
			RemoveQuickBuildObject(CostAccount)
		Else
			CostInstruction.PayinStartYear = Parameters.PlanPayoutStartYear
		End If

		' Spouse accounts pass True so that they are dropped for a single person; NormalAccount is
		' the only call given both a series and a one-off deposit.
		DecideObjectExistance(NormalAccount, Deposit1Instruction, , Deposit2Instruction)
		DecideObjectExistance(NormalIra1Account, DepositNormalIra1Instruction)
		DecideObjectExistance(NormalIra2Account, DepositNormalIra2Instruction, True)
		DecideObjectExistance(RothIra1Account, DepositRothIra1Instruction)
		DecideObjectExistance(RothIra2Account, DepositRothIra2Instruction, True)
		DecideObjectExistance(a401k1Account, Deposit401k1Instruction)
		DecideObjectExistance(a401k2Account, Deposit401k2Instruction, True)

		' A NormalAccount must exist, because the surplus destination and the Roth beneficiaries
		' use its title, so one is recreated if it was removed.
		If NormalAccount Is Nothing Then
			NormalAccount = Accounts.AddNewItem
			NormalAccount.Title = "Tax-Normal Asset Account"
			NormalAccount.WithdrawalsForPlanPayoutAreUnrestricted = True
			NormalAccount.Description = "This account receives surplus funds from IRA distributions, pensions, and other income."

			NormalAccount.InitialOwner = Person1.Title
			NormalAccount.Owner = Person1.Title

			If IsMarried Then
				NormalAccount.InitialJointOwner = Person2.Title
				NormalAccount.JointOwner = Person2.Title
			End If
		End If

		Parameters.SurplusPayoutDestinationTitle = NormalAccount.Title

		' The whole 401(k) (TransferPercent 1) rolls over during one year, starting at the owner's
		' 65th birth year, into the owner's IRA, which is created if it was removed.
		If Not a401k1Account Is Nothing Then
			If NormalIra1Account Is Nothing Then
				NormalIra1Account = IRAs.AddNewItem
				NormalIra1Account.Title = "Your IRA"
				NormalIra1Account.Owner = Person1.Title
				NormalIra1Account.Description = "Created to receive 401(k) rollover"
			End If

			Transfer401k1Instruction = a401k1Account.Transfers.AddNewItem
			Transfer401k1Instruction.DestinationTitle = NormalIra1Account.Title
			Transfer401k1Instruction.TransferPercent = 1
			Transfer401k1Instruction.TransferStartYear = CShort((Person1.BirthDate.Year + 65))
			Transfer401k1Instruction.TransferPeriodYears = 1
			Transfer401k1Instruction.Description = "Direct rollover to your IRA"
		End If

		If IsMarried Then
			If Not a401k2Account Is Nothing Then
				If NormalIra2Account Is Nothing Then
					NormalIra2Account = IRAs.AddNewItem
					NormalIra2Account.Title = "Spouse IRA"
					NormalIra2Account.Owner = Person2.Title
					NormalIra2Account.Description = "Created to receive 401(k) rollover"
				End If

				Transfer401k2Instruction = a401k2Account.Transfers.AddNewItem
				Transfer401k2Instruction.DestinationTitle = NormalIra2Account.Title
				Transfer401k2Instruction.TransferPercent = 1
				Transfer401k2Instruction.TransferStartYear = CShort((Person2.BirthDate.Year + 65))
				Transfer401k2Instruction.TransferPeriodYears = 1
				Transfer401k2Instruction.Description = "Direct rollover to spouse IRA"
			End If
		End If

		' Only the spouse whose birth year plus life expectancy comes first gets beneficiary
		' links; with equal values neither does. Example: 1950+85=2035 versus 1955+88=2043 takes
		' the Person1 branch.
		If IsMarried Then
			If Year(Person1.BirthDate) + Person1.LifeExpectancy < Year(Person2.BirthDate) + Person2.LifeExpectancy Then
				If Not NormalIra1Account Is Nothing Then
					If NormalIra2Account Is Nothing Then
						NormalIra2Account = IRAs.AddNewItem
						NormalIra2Account.Title = Person2.Title & " IRA"
						NormalIra2Account.Owner = Person2.Title
						NormalIra2Account.Description = "Created to receive beneficiary rollover from " & Person1.Title & "'s IRA"
					End If

					' The normal IRA passes entirely to the survivor's IRA, while the Roth IRA
					' below passes to NormalAccount.
					BeneficiaryNormalIra1Instruction = NormalIra1Account.Beneficiaries.AddNewItem
					BeneficiaryNormalIra1Instruction.BeneficiaryName = NormalIra2Account.Title
					BeneficiaryNormalIra1Instruction.BeneficiaryPercent = 1
					BeneficiaryNormalIra1Instruction.Description = "Establishes " & NormalIra2Account.Title & " as IRA beneficiary"
				End If

				If Not RothIra1Account Is Nothing Then
					BeneficiaryRothIra1Instruction = RothIra1Account.Beneficiaries.AddNewItem
					BeneficiaryRothIra1Instruction.BeneficiaryName = NormalAccount.Title
					BeneficiaryRothIra1Instruction.BeneficiaryPercent = 1
					BeneficiaryRothIra1Instruction.Description = "Establishes " & NormalAccount.Title & " as Roth IRA beneficiary"
				End If
			ElseIf Year(Person1.BirthDate) + Person1.LifeExpectancy > Year(Person2.BirthDate) + Person2.LifeExpectancy Then
				If Not NormalIra2Account Is Nothing Then
					If NormalIra1Account Is Nothing Then
						NormalIra1Account = IRAs.AddNewItem
						NormalIra1Account.Title = Person1.Title & " IRA"
						NormalIra1Account.Owner = Person1.Title
						NormalIra1Account.Description = "Created to receive beneficiary rollover from " & Person2.Title & "'s IRA"
					End If

					BeneficiaryNormalIra2Instruction = NormalIra2Account.Beneficiaries.AddNewItem
					BeneficiaryNormalIra2Instruction.BeneficiaryName = NormalIra1Account.Title
					BeneficiaryNormalIra2Instruction.BeneficiaryPercent = 1
					BeneficiaryNormalIra2Instruction.Description = "Establishes " & NormalIra1Account.Title & " as IRA beneficiary"
				End If

				If Not RothIra2Account Is Nothing Then
					BeneficiaryRothIra2Instruction = RothIra2Account.Beneficiaries.AddNewItem
					BeneficiaryRothIra2Instruction.BeneficiaryName = NormalAccount.Title
					BeneficiaryRothIra2Instruction.BeneficiaryPercent = 1
					BeneficiaryRothIra2Instruction.Description = "Establishes " & NormalAccount.Title & " as Roth IRA beneficiary"
				End If

			End If
		Else
			' Person2 is removed last, after every step that reads Person2.Title under IsMarried.
			RemoveQuickBuildObject(Person2)
		End If
	End Sub

	''' <summary>
	''' Arguments are ByRef, so a removed account or instruction becomes Nothing in the caller's
	''' field; SavingAmount sums only the positive deposits.
	''' </summary>
	Private Sub DecideObjectExistance(ByRef Account As PlanItem, ByRef DepositSeriesInstruction As PlanItem, Optional ByVal SpouseAccount As Boolean = False, Optional ByRef DepositOnceInstruction As PlanItem = Nothing)
		Dim SavingAmount As Decimal

		If Not DepositSeriesInstruction Is Nothing Then
			If DepositSeriesInstruction.DepositAmount <= 0 Then
				RemoveQuickBuildObject(DepositSeriesInstruction)
			Else
				SavingAmount += DepositSeriesInstruction.DepositAmount
				' Series deposits start this year; IRA deposits run until the owner's 65th birth
				' year, e.g. born 1970 in 2024 gives 1970+65-2024 = 11 years, and others run until
				' PlanPayoutStartYear.
				DepositSeriesInstruction.DepositStartYear = CShort(Year(Now))
				If Account.ObjectType = "ira" And Not SpouseAccount Then
					DepositSeriesInstruction.DepositPeriodYears = CShort((Person1.BirthDate.Year + 65 - Year(Now)))
				ElseIf Account.ObjectType = "ira" And SpouseAccount Then
					DepositSeriesInstruction.DepositPeriodYears = CShort((Person2.BirthDate.Year + 65 - Year(Now)))
				Else
					DepositSeriesInstruction.DepositPeriodYears = CShort((Parameters.PlanPayoutStartYear - Year(Now)))
				End If
			End If
		End If

		If Not DepositOnceInstruction Is Nothing Then
			If DepositOnceInstruction.DepositAmount <= 0 Then
				RemoveQuickBuildObject(DepositOnceInstruction)
			Else
				SavingAmount += DepositOnceInstruction.DepositAmount
				' A one-off deposit with no start year defaults to three years after payout
				' starts, e.g. 2030 gives 2033.
				If DepositOnceInstruction.DepositStartYear <= 0 Then
					DepositOnceInstruction.DepositStartYear = CShort((Parameters.PlanPayoutStartYear + 3))
				End If
			End If
		End If

		' A spouse account is dropped for a single person; any other account is kept only with a
		' positive starting value or positive deposits.
		If SpouseAccount And Not IsMarried Then
			RemoveQuickBuildObject(Account)
		ElseIf Not (Account.StartingValue > 0 Or SavingAmount > 0) Then
			RemoveQuickBuildObject(Account)
		End If
	End Sub

	''' <summary>
	''' RemoveThisObject takes the item out of the plan, and clearing the ByRef reference lets the
	''' Is Nothing checks in FinishQuickPlan see the removal.
	''' </summary>
	Private Sub RemoveQuickBuildObject(ByRef ThisObject As PlanItem)
		RemoveThisObject(ThisObject)
		ThisObject = Nothing
	End Sub

End Class
