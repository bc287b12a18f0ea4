Partial Friend Class FormDataEntry
	Inherits System.Windows.Forms.Form

	' Button codes: the values the toolbar handlers put in DataEntryActionCode.
	Private Enum DataEntryButtons
		''' <summary>
		''' Each button set in this file, enums and constants alike, uses the same numbers: 2
		''' cancel, 3 back, 4 next or more, 5 finish. A code stored in DataEntryActionCode compares
		''' equal across all these sets, but DataEntryButtonName has no member for 3.
		''' </summary>
		CANCEL = 2
		BACK = 3
		[NEXT] = 4
		FINISH = 5
	End Enum
	Private Enum ButtonCodes
		CANCELCODE = 2
		BACKCODE = 3
		SAVEANDNEXTCODE = 4
		SAVECODE = 5
	End Enum
	Private Enum ToolStripButtonCodes
		CANCEL = 2
		BACK = 3
		[NEXT] = 4
		''' <summary>
		''' MORE shares the value 4 with NEXT, so converting 4 back to a name with ToString may give
		''' either one.
		''' </summary>
		MORE = 4
		FINISH = 5
	End Enum
	Private Enum DataEntryButtonName
		Cancelled = 2
		Proceed = 4
		Finish = 5
	End Enum
	Private Enum ToolStripItemClicked
		CancelToolStripButton = 2
		BackToolStripButton = 3
		MoreToolStripButton = 4
		FinishToolStripButton = 5
	End Enum
	''' <summary>
	''' Plain Integer copies of the button codes above, so they compare with DataEntryActionCode
	''' without a cast.
	''' </summary>
	Private Const CancelbuttonPressed As Integer = 2
	Private Const BackbuttonPressed As Integer = 3
	Private Const MorebuttonPressed As Integer = 4
	Private Const FinishbuttonPressed As Integer = 5
	Private Const AssignRankingsButtonPressed As Integer = 9
	Private Const CANCELPRESSED As Integer = 2
	Private Const BACKPRESSED As Integer = 3
	Private Const MOREPRESSED As Integer = 4
	Private Const ACCEPTPRESSED As Integer = 5

	' Field types: the FIELDTYPE* values of ModuleDataEntryRoutines.
	Private Enum FieldTypes
		FIELDTYPETEXTBOX = 1
		FIELDTYPECOMBOBOX = 2
		FIELDTYPERADIOBUTTON = 4
		FIELDTYPETEXTBOXPERCENT = 7
		FIELDTYPETEXTBOXCURRENCY = 8
		''' <summary>
		''' The same numbers mean different kinds in other enums here. For example, 9 is
		''' FIELDTYPECORNER here, LINE in ControlArray and LineBreakType in DataEntryType, so values
		''' must not be mixed between enums.
		''' </summary>
		FIELDTYPECORNER = 9
		FIELDTYPEINSTRUCTION = 10
		FIELDTYPETEXTBOXMULTI = 11
	End Enum
	Private Enum VariableType
		GROUP_BENEFICIARYNAME = 2
		GROUP_BOOLEAN = 3
		GROUP_PERCENT = 7
		GROUP_DOLLARS_8 = 8
		''' <summary>
		''' GROUP_YEAR_8 and GROUP_DOLLARS_8 share 8, so the value alone cannot tell a year group
		''' from a dollar group.
		''' </summary>
		GROUP_YEAR_8 = 8
		GROUP_PADDING = 9
		GROUP_LONG_TEXT = 11
	End Enum
	Private Enum ControlArray
		CHECKBOXINPUT = 3
		PERCENTINPUT = 7
		STRINGINPUT = 8
		LINE = 9
		MULTILINEINPUT = 11
	End Enum
	Private Enum DataEntryTypeEnumerated
		dentry_Text = 1
		dentry_Combo = 2
		dentry_ChkBox = 3
		dentry_OptionButton = 4
		dentry_PercentText = 7
		dentry_NumericText = 8
		dentry_Notused = 9
		dentry_RichTextbox = 11
	End Enum
	Private Enum DataEntryFieldType
		TEXTBOX = 1
		COMBOBOX = 2
		RADIOBUTTON = 4
		PERCENTTEXTBOX = 7
		CURRENCYTEXTBOX = 8
		STATICTEXTBOX = 9
		MULTILINETEXTBOX = 11
	End Enum
	Private Enum DataEntryType
		StringType = 1
		ListOfOwnersType = 2
		CheckBoxType = 3
		BooleanType = 4
		RatePercentType = 7
		IntegerType = 8
		LineBreakType = 9
		MultilineStringType = 11
	End Enum

	' Edit tests: the FIELD* codes of ModuleDataEntryRoutines, plus FIELDREQUIRED (128) when required.
	Private Enum EditMask
		ANY_VALUE = 0
		DESCRIPTION = 2
		YEAR = 3
		PERCENT_POSITIVE = 4
		CURRENCY_POSITIVE = 5
		CHECK_BOX = 10
		PERIOD_YEARS = 11
		''' <summary>
		''' 133 is CURRENCY_POSITIVE (5) plus the required flag 128, so blank input fails this test
		''' where plain 5 would allow it.
		''' </summary>
		CURRENCY_POSITIVE_NOT_BLANK = 133
		NAME_NOT_BLANK_OR_MY_PARENT = 142
	End Enum
	Private Const TestIsNoEditTest As Integer = 0
	Private Const TestIsAnyString As Integer = 2
	Private Const TestIsPercent As Integer = 4
	Private Const TestIsDollarAmount As Integer = 5
	Private Const TestIsInteger As Integer = 7
	Private Const TestIsBool As Integer = 10
	''' <summary>
	''' 18 is below 128, so the required flag is not set in this test.
	''' </summary>
	Private Const TestIsStartYear As Integer = 18
	Private Enum DataEntryEditTestEnumerated
		etest_junk = 0
		etest_Description_Annuities = 2
		etest_Year = 3
		etest_Percentage_Not_Required = 4
		etest_joint_owner_annuity = 8
		etest_AnnuityPolicyType = 9
		etest_Retirement = 10
		''' <summary>
		''' 131 is the year test 3 plus 128, so the year is required.
		''' </summary>
		etest_annuity_commencement_year = 131
		etest_ContingentBeneficiaryPercentage = 132
		etest_SingleLifeAnnuityAmount = 133
		''' <summary>
		''' Shares 133 with etest_SingleLifeAnnuityAmount, so both names select the same test.
		''' </summary>
		etest_InstantAmount = 133
		etest_owner_class_annuity = 136
		etest_TermCertainPeriod = 139
		etest_Title = 151
	End Enum
	Private Enum DataEntryEditTest
		NULLEDIT = 0
		ANYTEXT_TEST_EDIT = 2
		FEDTAXRATE_TEST_EDIT = 4
		CURRENCY_TEST_EDIT = 5
		RADIOBUTTON_TEST_EDIT = 9
		DEFINED_TESTOWNERNAME = 136
		NOTBLANK_TEST_EDIT = 151
	End Enum
	Private Enum EditTestType
		TestNotBool = 0
		TestDescr = 2
		TestPositiveInteger = 3
		TestRate = 4
		TestPositiveCurrency = 5
		TestBoolean = 9
		TestCheckBox = 10
		''' <summary>
		''' 132 is the percent test 4 with the required flag 128 added.
		''' </summary>
		TestPercentage = 132
		TestOwner = 136
		TestTermCertainPeriod = 139
		TestTitle = 151
	End Enum
	Private Enum EditTests
		NONE = 0
		ALLOWBLANK = 2
		PERCENT = 4
		CURRENCY = 5
		OWNER = 8
		ALLOWFALSE = 9
		NOTDUPLICATE = 23
		''' <summary>
		''' NOTEMPTY is the required flag by itself, so it can be added to any other test code.
		''' </summary>
		NOTEMPTY = 128
	End Enum

	' Fill lists: the FILLLIST* values of ModuleDataEntryRoutines.
	Private Enum FillListOptions
		INCLUDEPERSONS = 7
	End Enum
	Private Enum FillListOption
		BENEFICIARY = 6
	End Enum
	Private Enum DataEntryFillListOption
		fill_names_without_thirdparty = 1
		''' <summary>
		''' Equal to fill_names_without_thirdparty, so both names pick the same list.
		''' </summary>
		OWNERNAMELIST = 1
	End Enum

	Private Const DataEntryLeft As Integer = 30

	' Clears the toolbar's hover highlight before a modal box takes the mouse.
	Private Sub SendMouseLeaveMessage(ByVal ctl As Control)
		' OnMouseLeave is protected, so it is reached by reflection with the NonPublic flag.
		' Invoke dispatches virtually, so a control's own override runs. A Nothing ctl throws
		' instead of doing nothing.
		GetType(Control).GetMethod("OnMouseLeave", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(ctl, New Object() {EventArgs.Empty})
	End Sub

End Class
