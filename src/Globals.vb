Option Explicit On 

Imports System
Imports System.Xml
Imports System.IO
Imports Forecaster3.Constants
Imports Forecaster3.Support
Imports Forecaster3.Strings
Imports Forecaster3.Variables
Imports Forecaster3.PersonClass
Imports Forecaster3.EventClass
Imports Forecaster3.AssetClass
Imports Forecaster3.AccountClass
Imports Forecaster3.ScenarioClass
Imports Forecaster3.FamilyClass
Imports Forecaster3.IncomeTaxClass
Imports Forecaster3.RothConversionClass
Imports Forecaster3.VersionClass
Imports Forecaster3.XMLClass
Imports Forecaster3.XMLITEM
Imports Forecaster3.ParmDef
Imports Forecaster3.DataDefs

''' <summary>
''' As a Module, every member has a single process-wide copy shared by all forms and routines, and
''' keeps its value until code assigns it again.
''' </summary>
Module Globals

    ' ############################################################################################################
    ' ############################################# Public Variables #############################################
    ' ############################################################################################################

#Region "Global Common Variables"

    ''' <summary>
    ''' Both documents are Nothing until assigned, so check them before use when no file is open.
    ''' </summary>
    Public XMLDocSavedVersion As XmlDocument
    Public XMLDocCurrentVersion As XmlDocument
    Public MonteCarloTrialCounter As Integer
#End Region

    Public DebugCounter As Integer
    Public SpecialTest1 As Boolean  ' used to do some investigation related to a special test being run. Can be set on both at initialization, and before subroutines are called with breakpoints set.
    Public TestMCDR2 As Boolean     ' used to do some investigation related to a special test being run. Can be set on both at initialization, and before subroutines are called with breakpoints set.
    Public xxFlag As Boolean        ' used to a boolean for break point testing
    Public NoFileLimitFlag As Boolean   ' used to bypass the limiting of the number of recently used files listed
    Public ExportGoogleDocsData As Boolean      ' used to define the export of Views Solvency and Present values
    Public DoubleClickInstructs As Boolean      ' used to display a Instruction form at startup that is controlled by the tick mark.
    Public CommandString As String = ""         ' used to pass the file to be opened at startup through a Register action
    Public SimulationActive As Boolean          ' set to true when a simulationis being processed. used to avoid calling the same simulation a second time based on lack of data changes.
    Public CalculationResultsInvalid As Boolean ' set to on to force the calcualtions to be rerun even though none of the data has changed.
    Public isShiftKeyDownAtStartUp As Boolean   ' set when the program boots. Based on override to new settings.
    Public isClickOnceApp As Boolean            ' set on boot up based on status of running program
    Public DataGridViewParmChanges As DataGridView  ' The dialog box control used for displaying the parameters entered for various scenarios
    ''' <summary>
    ''' Stored as a fraction, so 0.03D means 3 percent a year.
    ''' </summary>
    Public MaxYearlyGiftLimitIndexRate As Decimal = 0.03D   'based on Id=148 in database. Monitor for changes again 2015.
    Public SkipSaveDataTest As Boolean          ' used to make a test not do any bkup backups
    Public PhoneHomeEverySartup As Boolean      ' used to strtup a Phone Home on a regular basis, not just when new version is available
    Public CalculationError As Boolean          ' used to display error messges in the Calculations sub Each time it is run
    Public CurrentSortTarget As SortTarget      ' used to define which file field is used for the sort to display the list of files to open
    Public ErrorLogFile As String               ' Stores error messages after events that cause XML files to be mangland
    Public ErrorLogFileOpen As Boolean          ' also sets the flag whether this file has been opened yet so contents can be added but not reopened.
    Public ExceptionEventFileName As String     ' used to hold the name of the file
    Public frmSplash As FormSplash              ' holds the form, in its raw form that is disposed when no longer needed
    ''' <summary>
    ''' These year markers start at 0, so the first comparison against any real plan year always
    ''' finds them different.
    ''' </summary>
    Public LastCurrentYearPersonDeathTest As Integer
    Public DictionaryOfPersonDeathTestedThisYear As New Dictionary(Of String, Object)  ' saves a persons name if they have died. Avoids testing after death.
    Public LastYearTestedPayoutSources As Integer
    Public LastCurrentYearExpensesReduction As Integer
    Public LastCurrentYearTotalCosts As Integer
    ''' <summary>
    ''' Being module-level, these flags stay True for the rest of the process once set, unless code
    ''' clears them.
    ''' </summary>
    Public DoneOnceTaxAct2001Rescinded As Boolean = False
    Public DoneOnceTaxAct2003Rescinded As Boolean = False
    Public WaitingForBrowser As Boolean             ' used to initiate a time delay while a Browser page is loading information.
#Region "Global common version controlling variables"
    Public FirstRegFreeCOMDeploymentVersion As String   ' used to store the break point between client and Online Install RegFreeCOM packaging
    Public VersionCaption As String                     ' carries the Program name Version (nBbbb) format
    Public FullVersionCaption As String                 ' carries the Program name Version (1.2.3.4) format
    Public FileFormatChange As Boolean      'Indicates if a change in file format is taking place which uses a new Reader
    Public Version2ProgramExists As Boolean ' used to enable the ability to open a Version 2 file from within the Version 3 program
    Public OpenFileDialogInitialDirectory As String = GetSetting("forecaster", "OpenFile", "InitialDirectory", "")    ' used to define the initial directory for the Open file dialog box.

#End Region

    ''' <summary>
    ''' Holds Date.MinValue until it is assigned.
    ''' </summary>
    Public Expires As Date
    ''' <summary>
    ''' A value type, so assigning an element to a variable or reading it in For Each gives a copy;
    ''' change fields through PieChartData(i) to update the array.
    ''' </summary>
    Public Structure PieChartDataStructure
        ''' <summary>
        ''' Friend fields can be used only inside this assembly, even though the structure itself is
        ''' Public.
        ''' </summary>
        Friend DataPointValue As Decimal
        Friend DataPointLegend As String
        Friend DataPointColor As Drawing.Color
        Friend DataPointExcelColor As Integer
    End Structure
    ''' <summary>
    ''' One element for each of the eight slices of the estate pie chart.
    ''' </summary>
    Public PieChartData(7) As PieChartDataStructure


    Public WindowOffset As Integer = 20
    Public logPixel As Integer = GetDPI()  'DPI
    Public ScalePercentageHorizontal As Single = 1
    Public ScalePercentageVertical As Single = 1
    Public CheckboxSize1 As Size = New Size(25, 25)
    Public CheckboxSize2 As Size = New Size(25, 25)

    Public AllVariancesZero As Boolean      'if there are no data items to place into a variance output, this value is set to allow an empty active spot.

    ' ################################################ file names and paths ###########################################

    Public UserFileNamePath As String            'the directory where each user's specific data files are stored
    ''' <summary>
    ''' A Double holds integers exactly up to 2^53, so a nine-digit value such as 12345 * 10000 + 1
    ''' = 123450001 is stored without rounding.
    ''' </summary>
    Public LastGLobalIdValue As Double           'stores the five position date foloowed by a four digit increment number

    Public MruListCount As Integer = 4      ' the number of most recently used files stored in the database

    Public DataFilePath As String           ' to store the file path name of the currently open data file

    ' contains only a filename, no path, with or without the extension but only if a data file is open for work.
    Public CurrentFileName As String            ' examples of CurrentFileName contents are "MyData.xml" or no extension is attached to the name as "MyData"
    ''' <summary>
    ''' Nothing here keeps this in step with CurrentFileName; both must be set when the open file
    ''' changes.
    ''' </summary>
    Public CurrentFileNameSansExtension As String

    Public DataChangedThisTime As Boolean    ' used in Reports RunReport_Click to determine output options on ParmDefTree

    Public DataChanged As Boolean       'this is set to True when a file has been opened and then data has been altered
    Public CalculationDone As Boolean   'set to true at start of running a calculation. Set to be true automatically after opening a file to avoid cycle through calculations just to repeat a value
    Public LastRecipientIndex As Integer    'this containes the index value of the person selected in the EventDetails form grid.View
    Public CalculationCancelled As Boolean  ' Set to false at the start of a calculation. Set to True if the calculation ends early with a cancel.

    Public MonteCarloTarget As Decimal 'how much the variance must be before the LIC calculations will stop
    Public MonteCarloTime As Single     'time for one pass of the LIC calculations
    Public MonteCarloTrials As Integer   'number of cycles of the LIC calculations before just stopping

    Public Structure GraphData
        Friend CurrentYear As Integer
        Friend YearsStartingBalance As Decimal
        Friend YearsAdditions As Decimal
        Friend YearsExpenses As Decimal
        Friend YearsNetPayout As Decimal
        Friend YearsEndingBalance As Decimal
    End Structure

    ''' <summary>
    ''' DataPointLegend is a Decimal here, unlike the String legend in PieChartDataStructure, so any
    ''' legend text must be formatted from the number.
    ''' </summary>
    Public Structure HistogramData
        Friend DataPointValue As Decimal
        Friend DataPointLegend As Decimal
    End Structure

    Public AddThisYearRoi As Boolean

    Public FractionalPartOfFirstYearCalculated As Decimal

    Public GrossTaxableIncome As Decimal
    Public LabelTaxCaption As String
    Public LabelInheritanceCaption As String

    Public LastPlanYear As Integer      'This stores the last evaluated year of the simmulation, used by Income Tax and probably others.
    Public TrialTimeLength As Single     ' Sets the time of each pass through the LIC evaluation

    Public OldestSpouse As String
    Public FirstDeadSpouse As String

    Public ThisYearCola As Decimal  '20101204 new variable added for GrossUp in Income tax routines

    ' Totals for each asset class with the holding amount and yearly ROI
    Public AnnuityCount As Integer
    Public AnnuityROI As Decimal
    Public IraNormalCount As Integer
    Public IraNormalROI As Decimal
    Public IraRothCount As Integer
    Public IraRothROI As Decimal
    Public InsuranceCount As Integer
    Public InsuranceROI As Decimal
    Public AssetCount As Integer            ' total of taxable assets
    Public AssetROI As Decimal      ' total of taxable assets
    Public AssetLongTermCount As Integer    ' total of long term assets
    Public AssetLongTermROI As Decimal      ' total of long term assets
    Public AssetTaxFreeCount As Integer     ' total of tax free assets
    Public AssetTaxFreeROI As Decimal       ' total of tax free assets

    Public EnableMarketSim As Boolean
    Public EnableDecisionRules As Boolean
    Public RunningCalculation As Boolean
    Public RunningMonteCarlo As Boolean
    Public RunningMarketSim As Boolean
    Public RunningDecisionRules As Boolean

End Module
