Option Explicit On 
Option Strict On

Imports System.IO

Module Constants
	''' <summary>
	''' Numbering starts at 1, so the zero of an unset variable matches no file kind.
	''' </summary>
	Public Enum ForecasterFileType
		UNREADABLE = 1
		BINARYSTREAM = 2
		XMLPLAINTEXT = 3
		XMLENCODED = 4
       End Enum
       ''' <summary>
       ''' NOTARGET is 0, the value of an unset SortTarget. There is no member for 4.
       ''' </summary>
       Public Enum SortTarget As Integer
           NOTARGET = 0
           TREEVIEWSEQUENCE = 1
           PARAMETERCHANGEDATE = 2
           DEFAULTSHORTFALLRANK = 5
           ASSIGNEDSHORTFALLRANK = 6
           DEFAULTSHORTFALLSORTINDEX = 7
           ByTreeviewSequence = TREEVIEWSEQUENCE
           ByParamChangeEffectiveYear = PARAMETERCHANGEDATE
           AlphaName = 3
           InvestFirmRank = DEFAULTSHORTFALLRANK
           Rank = ASSIGNEDSHORTFALLRANK
           DefaultSortIndex = DEFAULTSHORTFALLSORTINDEX
       End Enum

	''' <summary>
	''' ControlChars.NewLine is carriage return plus line feed; CR below is the carriage return
	''' alone.
	''' </summary>
	Public Const NL As String = ControlChars.NewLine
	Public Const T As String = ControlChars.Tab
	Public Const CR As String = ControlChars.Cr


	''' <summary>
	''' The breaks rise by 100 from 500 to 1000, and their suffix numbers follow that order.
	''' </summary>
	Public Const PLANSAVELIMIT As Integer = 2			'number of reversions of a file kept
	Public Const PLANSERIALBREAK6 As Integer = 1000		'then asterisk
	Public Const PLANSERIALBREAK5 As Integer = 900		'then asterisk
	Public Const PLANSERIALBREAK4 As Integer = 800		'then asterisk
	Public Const PLANSERIALBREAK3 As Integer = 700		'then asterisk
	Public Const PLANSERIALBREAK2 As Integer = 600		'then asterisk
	Public Const PLANSERIALBREAK1 As Integer = 500		'then asterisk

	Public Const GRIDVIEWPRINTCHARACTERLIMIT As Integer = 40
	''' <summary>
	''' Each level indents 30 more than the one before: level n is 30 * n, so level 3 is 90.
	''' </summary>
	Public Const LEVEL0INDENT As Integer = 0		'for indented items on reports
	Public Const LEVEL1INDENT As Integer = 30		'for indented items on reports
	Public Const LEVEL2INDENT As Integer = 60		'for indented items on reports
	Public Const LEVEL3INDENT As Integer = 90		'for indented items on reports

	''' <summary>
	''' Compared as text, so it must match case exactly. It equals the .NET Boolean.TrueString,
	''' not the lowercase "true" of XML Schema.
	''' </summary>
	Public Const TRUESTRING As String = "True"         'truestring in XML document

	Public Const USERFILENAME As String = "forecasterusers.dat"
	Public Const FORECASTERHOMEPAGE As String = "http://www.planner-site.example"
	Public Const FORECASTERREGISTRATIONPAGE As String = "http://www.planner-site.example/register.html"
	Public Const PLANNERAPPLICATIONNAME As String = "Forecaster"
	Public Const APP_NAME As String = "forecaster"

	Public Const UNTITLED_FILE_NAME As String = "Untitled"
	Public Const PLANOUTLINE As String = "Plan Outline"
	Public Const ALLRESULTS As String = "Combined Yearly Results"
	Public Const ESTATERESULTS As String = "Estate Planning Results"
	Public Const MONTECARLOSIMULATION As String = "Monte Carlo Simulation"
	Public Const MAKENEWSELECTION As String = "Make new selection"
	Public Const CALCULATE As String = "Calculate The Forecast With Your Specified Numbers"
       Public Const SIMULATE As String = "Run Monte Carlo Simulation With Your Uncertain Numbers"
       Public Const WithdrawalRulesText As String = "Wthdrw Rules"

	'all printed values pre-formatted
	Public Const ERRORMESSAGEFLAG As String = "####"
	''' <summary>
	''' Composite twin of DATES; keep the two patterns identical. The month abbreviation follows
	''' the current culture.
	''' </summary>
	Public Const DATEFORMAT As String = "{0:MMM d yyyy}"
	Public Const DATES As String = "MMM d yyyy"
	''' <summary>
	''' Composite form for String.Format; DOLLARS holds the same pattern for ToString, so change
	''' both together. 1234567.6 prints "1,234,568", 0 prints "0" and -1234 prints "-1,234".
	''' </summary>
	Public Const DOLLARSFORMAT As String = "{0:###,###,###,##0}"
	Public Const DOLLARS As String = "###,###,###,##0"
	''' <summary>
	''' Same digits as DOLLARS without group separators: 1234567.6 prints "1234568".
	''' </summary>
	Public Const DOLLARSWITHOUTCOMMAS As String = "###########0"

	'dollar value=value/VALUEDIVISOR, Display as $nnn,nnn,nnn,nnn o (nnn,nnn,nn[n]nn)
       Public Const DELIMITOR As String = "******"
       ''' <summary>
       ''' Declared Short, so a new divisor must stay within -32768 to 32767. With 1000, a value of
       ''' 1234567 divides to 1234.567.
       ''' </summary>
       Public Const VALUEDIVISOR As Short = 1000 '327


       Public Const PHONEHOMENOTICESPLASH As String = _
       "NOTE: This program" & NL & _
       "sends a message to the RetirementForecaster" & NL & _
       "Web site to check for a new version at every startup." & NL & _
       "See ""Help/About...""" 
       Public Const PHONEHOMENOTICE As String = _
       "NOTE: This program sends a message to the" & NL & _
       "RetirementForecaster Web site to check" & NL & _
       "for a new version at every startup." & NL & _
       "This may cause a slight delay in the program's initialization."
       Public Const UPDATECHECKNOTE As String = _
       NL & "Use ""Help/Test For New Version..."" " & NL & "to test for an available update."

       ''' <summary>
       ''' These are strings, so compare them as text, not as numbers.
       ''' </summary>
       Public Const DATAENTRYWINDOWNORMAL As String = "1"
       Public Const DATAENTRYWINDOWMONTECARLO As String = "2"

       Public Const FORCECATCH As Long = 3333    ' When used as the first arg in the output event, return value is swallowed

       Public Enum Export
           RESULTDISPLAYMONTCARLO = 1
           RESULTDISPLAYDECISIONRULES = 2
           RESULTDISPLAYJOURNALED = 3
           COMPONENTONLY = 5
           CHILDONLY = 6
           COMPONENTWITHCHILDREN = 7
       End Enum


       ''' <summary>
       ''' PRINTSINGLENOT is 0, the value of an unset Short. A new print code needs a value not
       ''' already used here.
       ''' </summary>
       Public Const PRINTSINGLENOT As Short = 0
	Public Const PRINTOUTLINE As Short = 1
	Public Const PRINTPERSONDATA As Short = 2
	Public Const PRINTRESULTS As Short = 3
	Public Const PRINTOBJECTDATA As Short = 4
	Public Const PRINTPARAMDATA As Short = 5
	Public Const PRINTTITLEPAGE As Short = 6
	Public Const PRINTSETUP As Short = 7
	Public Const PRINTOVERALLRESULTS As Short = 8     '359
	Public Const PRINTESTATERESULTS As Short = 9      '359
	Public Const PRINTMONTECARLORESULTS As Short = 10 '359

	'03appraise XML tags
	Public Const ANNUITY_COLLECTION_ID As String = "annuities"
	Public Const ACCOUNT_COLLECTION_ID As String = "accounts"
	Public Const INSURANCE_COLLECTION_ID As String = "insurances"
	Public Const IRA_COLLECTION_ID As String = "iras"
	Public Const PENSION_COLLECTION_ID As String = "pensions"
	Public Const PERSON_COLLECTION_ID As String = "persons"
       Public Const PARAMS_COLLECTION_ID As String = "parameters"
       Public Const BENEFICIARY_COLLECTION_ID As String = "beneficiaries"
       Public Const TRANSFER_COLLECTION_ID As String = "transfers"
       Public Const DEPOSIT_COLLECTION_ID As String = "deposits"
       Public Const PAYIN_COLLECTION_ID As String = "payins"
       Public Const PAYOUT_COLLECTION_ID As String = "payouts"
       Public Const PARAMETERCHANGE_COLLECTION_ID As String = "parameterchanges"
       Public Const ASSIGNEDSOURCERANK_COLLECTION_ID As String = "assignedsourceranks"

	Public Const COLLECTION_ID As String = "collection"
	Public Const SUMMARY_ID As String = "summary"
	Public Const ASSETCOLLECTION_ID As String = "assetcollection"
	Public Const ANNUITY_ID As String = "annuity"
	Public Const ACCOUNT_ID As String = "account"
	Public Const INSURANCE_ID As String = "insurance"
	Public Const IRA_ID As String = "ira"
	Public Const PENSION_ID As String = "pension"
	Public Const PERSON_ID As String = "person"
       Public Const PARAMS_ID As String = "params"
       Public Const ALLPLANRESULTS_ID As String = "planresults"
       Public Const MONTECARLORESULTS_ID As String = "montecarloresults"
       Public Const DECISIONRULESRESULTS_ID As String = "decisionrulesresults"     '359
	Public Const MARKETSIMULATIONRESULTS_ID As String = "marketsimulationresults"
	Public Const SHORTFALLACCOUNT_ID As String = "shortfallaccount"
	Public Const PLANDESCRIPTION_ID As String = "plandescription"
	Public Const BENEFICIARY_ID As String = "beneficiary"
	Public Const TRANSFER_ID As String = "transfer"
	Public Const DEPOSIT_ID As String = "deposit"
	''' <summary>
	''' Tag values need not follow the constant names: payins are written as "cost" and payouts
	''' as "withdrawal".
	''' </summary>
	Public Const PAYIN_ID As String = "cost"
	Public Const PAYOUT_ID As String = "withdrawal"
	Public Const PARAMETERCHANGE_ID As String = "parameterchange"
	Public Const ASSIGNEDSOURCERANK_ID As String = "assignedsourcerank"

	'SHORTFALLWITHDRAWAL  required keycodes for flipcode
	Public Const IGNORE As Integer = 0

	'MAINLOOP 100
	Public Const INITIALIZECALCULATION As Integer = 1
	Public Const INITIALIZEYEARLY As Integer = 2
	Public Const FINISHYEARLY As Integer = 3
	Public Const FINISHCALCULATION As Integer = 5

	Public Const FINDAVERAGEROI As Integer = 6

	'PAYMANDATEDPAYMENT 200
	Public Const COVERMANDATEDPAYMENTS As Integer = 12

	'ADDMONEY 250
	Public Const ADDDEPOSITS As Integer = 15
	Public Const ADDINVESTMENTEARNINGS As Integer = 16
	Public Const ADDCAPITALGAINS As Integer = 17
	Public Const ADDDIVIDENDS As Integer = 18

	'ADDPAYMENTS 270
	Public Const PAYLIFEINSURANCEBENEFITS As Integer = 20
	Public Const PAYOWNERDEATHBENEFITS As Integer = 21
	Public Const PAYMONEYTRANSFERS As Integer = 22
	Public Const PAYTRANSFERSBEFOREEARNINGSCALCULATED As Integer = 24
	Public Const RECEIVEMONEYTRANSFERS As Integer = 26

	'HANDLEWITHDRAWALS 400
	Public Const GETPENSIONPAYMENTS As Integer = 41
	Public Const GETANNUITYPAYMENTS As Integer = 42
	Public Const GETFIXEDPAYOUTS As Integer = 43
	Public Const GETIRAELECTIVES As Integer = 44
	Public Const GETIRAMINIMUMS As Integer = 45
	Public Const GETIRALIMITED As Integer = 46
	Public Const GETIRAUNRESTRICTED As Integer = 47
	Public Const GETDISCRETIONARYPAYOUTS As Integer = 51
	Public Const GETTAXFREEACCOUNTPAYOUTS As Integer = 52
	Public Const GETANNUITYPAYOUTS As Integer = 53
	Public Const GETLONGTERMASSETPAYOUTS As Integer = 55
	Public Const GETRANKEDPAYOUTS As Integer = 56
	Public Const GETUNRANKEDPAYOUTS As Integer = 57

	'DISTRIBUTEWITHDRAWAL
	Public Const PAYIRADISTRIBUTIONTAX As Integer = 60
	Public Const PAYMANDATEDPAYMENTS As Integer = 62

	'PAYASSETS AND PAYLIFEINSURANCE 700s
	Public Const PAYEXCESSTOSURPLUSDEST As Integer = 64

	Public Const TESTFORREMOVALOFREALIZEDGAIN As Integer = 65

       ' Grid IDs for reports.  Are kind of grid "types", reused among different compnents.
       ' That is, one component has it's body grid ID of LEDGER and another has 
       '    it's body grid ID of LEDGER also, though the source of it's data is different.
	Public Const YEARLYGRID As Integer = 1
	Public Const JOURNALGRID As Integer = 2
	Public Const ESTATEGRID As Integer = 3
       Public Const ALLRESULTSGRID As Integer = 4
       Public Const PENSIONGRID As Integer = 5
       Public Const MONTECARLOGRID As Integer = 6
       Public Const DECISIONRULESGRID As Integer = 7  '359 grid type base

       Public Const LINECHART As Integer = 1
       Public Const AREACHART As Integer = 2
       Public Const PIECHART As Integer = 3
       Public Const HISTOGRAM As Integer = 4

       ' Owner name when using an assetcollection totals marker question.
       Public Const THIRDPARTYOWNER = "Third Party"

       ' Used in DefineWithdrawalsFlippant() display in Programming grid
       Public Const ShortfallRankingPrompt = "Needs a value assigned via parameters edit"


       Public Const FormNoticeNumber = 2
       ' arguments to NavigateToUrl - same values as the C++ and Javascript definitions
       Public Const navOpenInNewWindow As Short = &H1S ' is "_new" frame name specified?
       Public Const navNoHistory As Short = &H2S ' don't add to browser history
       Public Const navNoReadFromCache As Short = &H4S
       Public Const navNoWriteToCache As Short = &H8S

       ' Summary object "name" used to generate a warning about loading workfiles
       ' that are saved from a later model version.  Not saving the name property 
       ' in earlier versions, any existing file will contain a default name, different
       ' from "Summary".
       Public Const SUMMARYOBJECTIDSTAMP As String = "Summary"

       'PlanDescription object "name" used to generate a warning about loading workfiles
       ' that are saved from a later model version. Not saving the name property 
       ' in earlier versions, any existing file will contain a default name, different
       ' from "PlanDescription".
       Public Const PLANDESCRIPTIONIDSTAMP As String = "PlanDescription"

       ''' <summary>
       ''' These repeat the values of GETIRAMINIMUMS and GETIRALIMITED; the two sets must not be
       ''' compared with each other.
       ''' </summary>
       Public Const RUNASISBUTTON As Integer = 45
       Public Const RECALCULATEBUTTON As Integer = 46

   End Module
