' Runs a multi-page data-entry dialog that edits one PlanItem. The caller hands over the item and
' two mode flags through InitializeDataEntryDialog before showing the form. Load sizes the form,
' picks the first step from those flags and calls DataEntryDialog. DataEntryDialog sends the item
' to the routine for its ObjectType and acts on the returned action: close with Cancel or OK, run
' again, or wait for the next toolbar click. NextStep carries the current step between calls, and
' ClosingByToolBarButton tells FormClosing whether DialogResult has already been chosen.
Option Explicit On
Imports Microsoft.VisualBasic
Imports System
Imports System.Math
Imports System.Windows.Forms
Imports System.Drawing.Printing
Partial Friend Class FormDataEntry
    Inherits System.Windows.Forms.Form

    Private WithEvents DataGridView2 As System.Windows.Forms.DataGridView

    ''' <summary>
    ''' Must be called before the form is shown, because Load reads both flags and DataEntryDialog
    ''' reads myObject.
    ''' </summary>
    Public Sub InitializeDataEntryDialog(ByVal theDataEntryObject As PlanItem, Optional ByVal isMonteCarloSpecial As Boolean = False, Optional ByVal isDecisionRulesSpecial As Boolean = False)
        myObject = theDataEntryObject
        MonteCarloSpecial = isMonteCarloSpecial
        DecisionRulesSpecial = isDecisionRulesSpecial
    End Sub

    Public ReadOnly Property MonteCarloActionCode() As Integer
        Get
            MonteCarloActionCode = m_MonteCarloActionCode
        End Get
    End Property

    Public Property MonteCarloTarget() As Decimal
        Get
            MonteCarloTarget = m_MonteCarloTarget
        End Get
        Set(ByVal value As Decimal)
            m_MonteCarloTarget = value
        End Set
    End Property

    Public WriteOnly Property MonteCarloTrialTime() As Single
        Set(ByVal value As Single)
            m_MonteCarloTrialTime = value
        End Set
    End Property

    ''' <summary>
    ''' DataEntryDialog sets ClosingByToolBarButton just before it assigns DialogResult, so a close
    ''' it starts keeps its OK or Cancel result.
    ''' </summary>
    Private Sub FormDataEntry_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If ClosingByToolBarButton Then ' dont need to do anything, since all cancel buttons produce their desired result
        Else ' handles Alt-F4 or system menu close.
            DialogResult = DialogResult.Cancel
        End If
    End Sub

    Private Sub FormDataEntry_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' Escape goes through the same handler as the Cancel toolbar button, so both give the same
        ' result.
        If e.KeyCode = Keys.Escape Then CancelToolStripButton_Click(sender, e) : Exit Sub
    End Sub

    Private Sub FormDataEntry_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            dpiAdjustement = False
            ' Sizes are scaled by the global factors; at a horizontal factor of 1.5, the width
            ' becomes 750 and CONTROLPADDING becomes 375.
            Me.Width = 500 * Globals.ScalePercentageHorizontal : Me.Height = 540 * Globals.ScalePercentageVertical
            CONTROLPADDING = 250.0 * Globals.ScalePercentageHorizontal

            ' The form must be shown with an owner; if Owner is Nothing, this throws and the
            ' general Catch reports it.
            Me.Icon = Me.Owner.Icon

            RemoveDataEntryControls(Panel1)
            ' The form is shown first, and DoEvents lets pending window messages run before the
            ' first page is built.
            Me.Visible = True
            Application.DoEvents()


            ' The Monte Carlo flag is tested first, so it wins if both flags are set.
            If MonteCarloSpecial Then
                NextStep = DataEntryStep.SETUPMONTECARLOPAGE
            ElseIf DecisionRulesSpecial Then
                NextStep = DataEntryStep.SETUPDECISIONRULESPAGE
            Else
                NextStep = DataEntryStep.SETUPPAGE1
            End If
            DataEntryDialog()
        Catch ex As ForecasterException
            Dim outString As String = ex.Message
            If Not (ex.InnerException Is Nothing) Then outString = ex.InnerException.Message & vbCrLf & outString
            MyMsgBox(outString, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch ex As ApplicationException
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "1. FormDataEntry_Load", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "2. FormDataEntry_Load", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    Private Sub ResetDefaultControlProperties()
        Panel1.Visible = True
        Panel3.Visible = False
        FinishToolStripButton.Visible = True
        CancelToolStripButton.Visible = True
        BackToolStripButton.Visible = True
        MoreToolStripButton.Visible = True
        ToolStripSeparator1.Visible = False
        MonteCarloToolStripButton.Visible = False
    End Sub

    Private Sub DataEntryDialog()
        Dim needsDefaultReset As Integer
        ' Response-processing steps keep the controls as the page left them; every other step
        ' first restores the default panels and toolbar buttons.
        If NextStep = DataEntryStep.PROCESSRESPONSE4 OrElse NextStep = DataEntryStep.PROCESSRESPONSE5 OrElse NextStep = DataEntryStep.PROCESSMONTECARLORESPONSE OrElse NextStep = DataEntryStep.PROCESSDECISIONRULESRESPONSE Then
            needsDefaultReset = 0
        Else
            needsDefaultReset = 1
        End If
        ' needsDefaultReset is an Integer used as a condition, so any nonzero value runs the
        ' reset.
        If needsDefaultReset Then ResetDefaultControlProperties()
        Dim dataEntryAction As DataEntryAction
        Dim outString As String
        ' The toolbar stays disabled while a page routine runs; only NEXTPAGEREADY or an unknown
        ' action enables it again.
        ToolStrip1.Enabled = False

        Select Case myObject.ObjectType
            Case "summary" : dataEntryAction = DataEntryForQuickBuild()
            Case "params" : dataEntryAction = DataEntryForParameters()
            Case "person" : dataEntryAction = DataEntryForPerson()
            Case "annuity" : dataEntryAction = DataEntryForAnnuity()
            Case "account" : dataEntryAction = DataEntryForAccount()
            Case "insurance" : dataEntryAction = DataEntryForInsurance()
            Case "ira" : dataEntryAction = DataEntryForIra()
            Case "pension" : dataEntryAction = DataEntryForPension()
            Case "beneficiary" : dataEntryAction = DataEntryForBeneficiary()
            Case "deposit" : dataEntryAction = DataEntryForDeposit()
            Case "cost" : dataEntryAction = DataEntryForPayin()
            Case "withdrawal" : dataEntryAction = DataEntryForPayout()
            Case "transfer" : dataEntryAction = DataEntryForTransfer()
            Case "parameterchange" : dataEntryAction = DataEntryForParameterChange()
            Case "plandescription" : dataEntryAction = DataEntryForDescription()
        End Select
        Select Case dataEntryAction
            Case DataEntryAction.CLOSECANCELED
                ClosingByToolBarButton = True
                DialogResult = Windows.Forms.DialogResult.Cancel
            Case DataEntryAction.CLOSEFORECASTER
                ' A quick-build summary is finished before it is checked, so the check sees the
                ' completed plan.
                If myObject.ObjectType = "summary" Then myObject.FinishQuickPlan()
                outString = TestForInvalidInstructions(myObject)
                ' If errors are found, the dialog restarts at page 1 through a recursive call, and
                ' it stays open until the check passes or the user cancels.
                If outString.Length > 0 Then
                    MyMsgBox(outString, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
                    NextStep = DataEntryStep.SETUPPAGE1
                    DataEntryDialog()
                Else
                    ClosingByToolBarButton = True
                    DialogResult = Windows.Forms.DialogResult.OK
                End If
            Case DataEntryAction.BACKUP1PAGE
                ' Runs again with whatever NextStep now holds, which lets a page step back.
                DataEntryDialog()
            Case DataEntryAction.NEXTPAGEREADY
                ToolStrip1.Enabled = True
            Case Else
                MyMsgBox("Bad data action code '" & dataEntryAction & "' in ExitDataEntry routine", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                ToolStrip1.Enabled = True
        End Select
    End Sub
End Class
