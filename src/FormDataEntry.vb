Imports Forecaster3.ModuleDataEntryRoutines
Imports excel = Microsoft.Office.Interop.Excel

''' <summary>
''' This class integrates all GUI handling for data entry
''' Originally, each form was standalone although in many cases they would reside with a host (tab) form (where 2 levels were defined)
''' Commencing with the Beneficiary(s) form, we followed the "wizard" approach where a typical form has a title, guidelines, Back, Next, and Cancel and possibly "More". Gone are OK, merge, separate forms.
''' The FormDataEntry incorporates: 
'''    Label1,Panel4 (where panel4 has a Rich text form to show TitleText (big label) 
'''    panel1, Panel5 Datagrid2/Textbox controls (hiding DataGrid2 in favor of a normal textbox)
'''          Toolstrip1 (Back, More, Cancel, Finish)
'''    TabPage2: Panel2: Datagrid1, Label7, Toolstrip2
'''    Panel3: Monte Carlo parameters using ToolStripMC
'''     
''' A typical form (FormChoice, FormBeneQuestions)
'''   - Setup one prompt string in each "row" to populate DataEntryFieldDefArray().* prompt strings in constructor
'''   - Load
'''   - SetupSelection: Query each row, populating Cell.checkstate where yes (NOTE: set checkstate here post setting value.
'''   - Privately push attributes into global variables
'''   - As appropriate, dominoes (CheckedStateChanged): 
'''           even to setting each row read-only to prevent user changes)  
''' </summary>
Partial Class FormDataEntry
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents MonteCarloToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents CancelToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents EditToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents DataEntryRichTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents TextBox12 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox13 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox14 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox15 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox16 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox17 As System.Windows.Forms.TextBox
    Friend WithEvents DrExceeds As System.Windows.Forms.TextBox
    Friend WithEvents DrSuccessRate As System.Windows.Forms.TextBox
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents Label51 As System.Windows.Forms.Label
    Friend WithEvents Label52 As System.Windows.Forms.Label
    Friend WithEvents Label53 As System.Windows.Forms.Label
    Friend WithEvents LabelDrExceeds As System.Windows.Forms.Label
    Friend WithEvents Label58 As System.Windows.Forms.Label
    Friend WithEvents DrRaise As System.Windows.Forms.TextBox
    Friend WithEvents LabelDrRaise As System.Windows.Forms.Label
    Friend WithEvents DrFall As System.Windows.Forms.TextBox
    Friend WithEvents LabelDrFall As System.Windows.Forms.Label
    Friend WithEvents DrCut As System.Windows.Forms.TextBox
    Friend WithEvents LabelDrCut As System.Windows.Forms.Label
    Friend WithEvents CheckBoxFreezingEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxProsperityEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxPreservationEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents ButtonReset As System.Windows.Forms.Button
    Friend WithEvents Label55 As System.Windows.Forms.Label
    Friend WithEvents Label56 As System.Windows.Forms.Label
    Friend WithEvents DecisionRulesToolStripButton As System.Windows.Forms.ToolStripButton

    'The behavior of all data entry windows is determined by the NextStep variable.
    'At load time and whenever they return control to FormTravelStart -- if they are not closing (NoAction)
    '- the inheriting form_load procedure sets the self variable NextStep. 
    'Form load (which handles BACK operations) then calls FormDataFieldSetup which (based on NextStep) assigns the 
    '  prompt string from the appropriate LookupTable to each DataEntryFieldDef.Label.

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' This initializer runs once per instance, right after MyBase.New() and before
    ''' InitializeComponent, so the value is already set while the designer code builds the
    ''' controls.
    ''' </summary>
    Public xxlogPixel As Integer = GetDPI()   'This needs to be global
    Dim dpiAdjustement As Boolean = False

    ''' <summary>
    ''' This attribute lets the debugger step over this designer code when only user code is shown.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        ' MyBase.New() must stay the first statement. The field initializers in this class run
        ' straight after it, and only then does InitializeComponent run.
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components is Nothing when the designer created no container. AndAlso skips the call in
        ' that case. When disposing is False, the call runs from the finalizer and must not touch
        ' other managed objects, so it is skipped too.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base class is called on both paths, so the form and its child controls are released
        ' even when components is Nothing.
        MyBase.Dispose(disposing)
    End Sub

    Private ClosingByToolBarButton As Boolean   'True while a Toolbar button processes form close
    Private MonteCarloSpecial As Boolean        'Routes to FormChoice once MC has completed. We set this true before calling FCH to do MC, and false at completion.
    Private DecisionRulesSpecial As Boolean        'Routes to FormChoice once changes (if any)  have bee applied to the decision rules.
    Private AdvancedDisplayOfSourceRanking As Boolean
    ''' <summary>
    ''' This stays Nothing until a plan item is assigned, so members must not be read from it before
    ''' that.
    ''' </summary>
    Private myObject As PlanItem
    Private NextStep As DataEntryStep
    ''' <summary>
    ''' Starts at 0 until a value is assigned.
    ''' </summary>
    Private DataEntryActionCode As Integer

    ''' <summary>
    ''' Starts False until code sets it.
    ''' </summary>
    Private InitialEmptyForm As Boolean

    ''' <summary>
    ''' Both indexes start at 0 until code assigns them, and 0 is also the first valid position. An
    ''' unset index therefore cannot be told apart from one pointing at the first row.
    ''' </summary>
    Private IrrevocableTrustIndex As Integer
    Private WithdrawIncomeOnlyIndex As Integer

#End Region

    ''' <summary>
    ''' In a class, Dim declares a Private field. Both flags start False until code sets them.
    ''' </summary>
    Dim TransferIncomeOnlyAllowed As Boolean
    Dim ShowTaxNormalDeferred As Boolean
    ''' <summary>
    ''' Private without WithEvents, so no Handles clause can attach to these two. Any event wiring
    ''' for them needs AddHandler.
    ''' </summary>
    Private LabelPrompt As System.Windows.Forms.Label
    Private Panel2 As System.Windows.Forms.Panel
    ''' <summary>
    ''' Declared without bounds, so the array is Nothing until it is ReDim'd or assigned. Any loop
    ''' over it must come after the fields have been set up.
    ''' </summary>
    Private DataEntryFieldDefArray() As DataEntryFieldDefType

    ''' <summary>
    ''' These three are Public, so any code holding this form instance can read or overwrite them at
    ''' any time.
    ''' </summary>
    Public m_MonteCarloActionCode As Integer
    Public m_MonteCarloTarget As Decimal
    Public m_MonteCarloTrialTime As Single

End Class
