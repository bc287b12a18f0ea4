' Collects a retirement plan's parameters through a wizard of up to five pages, all driven by one
' method called over and over. Each call reads the shared NextStep field. A setup step builds its
' page, moves NextStep to the matching process step and returns WAITFORBUTTON. A process step then
' acts on DataEntryActionCode: it cancels, finishes, stays put after a failed check, or returns
' RECURSIVE with NextStep pointing at the next or previous setup step. Page data is written
' straight into myObject. DataEntryFieldDefArray holds the field layout between a page's setup
' call and its process call.
#Region "Imports"

Imports VB = Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Math
Imports System.Xml.XPath
Imports System.Convert
Imports ChartFX.Lite
Imports Forecaster3.Globals
Imports Forecaster3.ModuleDataEntryRoutines
Imports Forecaster3.ModuleDataSubRoutines
Imports Forecaster3.FormDataEntry
Imports Forecaster3.ModuleSubRoutines
Imports Forecaster3.ModuleGUIRoutines
Imports Forecaster3.ModuleTaxData
Imports Forecaster3.ModuleSourceRankGUI
Imports Forecaster3.ModuleSourceRankRoutines
Imports Forecaster3.FormPlanResults
Imports Excel = Microsoft.Office.Interop.Excel

#End Region

Partial Friend Class FormDataEntry
    Inherits System.Windows.Forms.Form

#Region "Parameters.  Set these first."

    ''' <summary>
    ''' Serves five pages: plan parameters, shortfall withdrawal sequence, surplus destination,
    ''' Monte Carlo values and withdrawal decision rules. SETUPMONTECARLOPAGE and
    ''' SETUPDECISIONRULESPAGE reuse pages 4 and 5 as single stand-alone pages with their own
    ''' response steps. Every branch returns exactly one DataEntryAction, so the caller decides what
    ''' to do next from that value and from NextStep.
    ''' </summary>
    Private Function DataEntryForParameters() As DataEntryAction
    ' These Static locals keep their values across calls on the same form. The page 5 setup stores
    ' the plan's ROI, COLA and buying power here, and the decision-rules response compares the
    ' final values against them.
    Static SavedROI As Decimal
    Static SavedCOLA As Decimal
    Static SavedBuyingPower As Decimal
    ' Makes the page 5 layout scaling run at most once. Otherwise each visit would multiply the
    ' control positions by the scale factor again.
    Static dpiDecisionRulesAdjustment As Boolean
    Dim ValidEntry As Boolean
    Dim FoundMismatch As Boolean
    Dim DecisionRulesProfileChanged As Boolean

#Region "Initialization."
    ' Page 1 setup: builds the core parameter fields from the current myObject values. Negative
    ' values are treated as unset and shown as blank boxes.
    If NextStep = DataEntryStep.SETUPPAGE1 Then
      'Set up the Help text.
      Me.DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpParameters1
      Me.Text = "Forecaster Data Entry - Plan Parameters"

      ' A payout start year of zero or less counts as a plan whose parameters were never entered.
      ' The numeric values are set to -1 (written as 0 - 1) so the field setup below leaves their
      ' boxes empty. The calculation start year is the exception and defaults to the current
      ' calendar year.
      If myObject.PlanPayoutStartYear <= 0 Then
        'First entry into the parameters.  Set default values pending and perhaps to be modified.
        myObject.PlanYearlyBuyingPower = 0 - 1
        myObject.CostOfLivingAdjustment = 0 - 1
        myObject.PlanCalculationStartYear = Year(Now)
        myObject.PlanPayoutStartYear = -1
        myObject.YourEstimatedROI = 0 - 1
        myObject.YourFederalTaxRate = 0 - 1
        InitialEmptyForm = True
      Else
        InitialEmptyForm = False
      End If

      ' Clears the controls of the previous page from Panel1 before this page's label and fields
      ' are created.
      RemoveDataEntryControls(Panel1)

      Dim TopMargin As Integer = 20
      Dim TopLine As String
      TopLine = "You must make several assumptions concerning future events for your retirement plan."
      TopLine &= " And you must indicate several parameters concerning your plan."
      TopLine &= " Enter your assumptions and parameters for the retirement plan now."
      TopLine &= " All figures are on an annual basis."
      TopLine &= vbCrLf
      ' The prompt label spans the panel width less 30 pixels on each side. Panel2 is then created
      ' below it to hold the entry fields.
      LabelPrompt = CreateLabel(Panel1, TopLine, TopMargin, 30, Panel1.Width - 60, ContentAlignment.TopLeft)
      Dim TitleBlockHeight As Integer = LabelPrompt.Height

      Panel2 = CreatePanel2(Panel1, LabelPrompt)

      TopMargin = 7
      ' The field array is oversized to 51 slots and filled from index 0. The ReDim Preserve after
      ' the last field trims it to the fields actually used, 10 here, at indices 0 through 9. The
      ' response branch reads the fields back by the same running index, so adding, removing or
      ' reordering a field here needs the same change there.
      ReDim DataEntryFieldDefArray(50)

      Dim DataEntryFieldIndex As Integer
      DataEntryFieldIndex = 0
      With DataEntryFieldDefArray(DataEntryFieldIndex)
        .FieldLabel = "Estimated Living Expenses (Excluding Taxes) " & vbCrLf & "At Start Of Calculations:"
        ' Buying power only shows a value when it is zero or more. After first entry it is -1, so
        ' the box starts empty and the user has to type a value.
        If myObject.PlanYearlyBuyingPower >= 0 Then
          .FieldInitialValue = FormatDollars(myObject.PlanYearlyBuyingPower, "###,###,###,##0")
        End If
        .FieldType = FIELDTYPENUMBER
        .FieldEditTest = 133
      End With

      DataEntryFieldIndex += 1
      With DataEntryFieldDefArray(DataEntryFieldIndex)
        .FieldLabel = "Calculation Start Year:"
        If myObject.PlanCalculationStartYear > 0 Then
          .FieldInitialValue = CStr(myObject.PlanCalculationStartYear)
        End If
        .FieldType = FIELDTYPENUMBER
        .FieldEditTest = 131
      End With

      DataEntryFieldIndex += 1
      With DataEntryFieldDefArray(DataEntryFieldIndex)
        .FieldLabel = "Retirement Payout Start Year:"
        If myObject.PlanPayoutStartYear > 0 Then
          .FieldInitialValue = CStr(myObject.PlanPayoutStartYear)
        End If
        .FieldType = FIELDTYPENUMBER
        .FieldEditTest = 131
      End With

      DataEntryFieldIndex += 1
      With DataEntryFieldDefArray(DataEntryFieldIndex)
        .FieldLabel = "Cost Of Living Adjustment Percentage:"
        If myObject.CostOfLivingAdjustment >= 0 Then
          .FieldInitialValue = FormatPercent(myObject.CostOfLivingAdjustment)
        Else
          .FieldInitialValue = ""
        End If
        .FieldType = FIELDTYPEPERCENT
        .FieldEditTest = 132
      End With

      DataEntryFieldIndex += 1
      With DataEntryFieldDefArray(DataEntryFieldIndex)
        .FieldLabel = "Earnings Rate For All Accounts:"
        If myObject.YourEstimatedROI >= 0 Then
          .FieldInitialValue = FormatPercent(myObject.YourEstimatedROI)
        Else
          .FieldInitialValue = ""
        End If
        .FieldType = FIELDTYPEPERCENT
        .FieldEditTest = 132
      End With

      DataEntryFieldIndex += 1
      With DataEntryFieldDefArray(DataEntryFieldIndex)
        .FieldLabel = "Effective Federal Tax Rate:"
        If myObject.YourFederalTaxRate >= 0 Then
          .FieldInitialValue = FormatPercent(myObject.YourFederalTaxRate)
        Else
          .FieldInitialValue = ""
        End If
        .FieldType = FIELDTYPEPERCENT
        .FieldEditTest = 132
      End With

      DataEntryFieldIndex += 1
      With DataEntryFieldDefArray(DataEntryFieldIndex)
        .FieldLabel = "Effective State Tax Rate:"
        If myObject.YourStateTaxRate >= 0 Then
          .FieldInitialValue = FormatPercent(myObject.YourStateTaxRate)
        Else
          .FieldInitialValue = ""
        End If
        .FieldType = FIELDTYPEPERCENT
        .FieldEditTest = FIELDPERCENT
      End With

      DataEntryFieldIndex += 1
      With DataEntryFieldDefArray(DataEntryFieldIndex)
        .FieldLabel = "Tax Relief Act of 2001 Rescinded in " & Format(TaxAct2001SunsetYear, "") & ":"
        ' A check field's initial value is the Boolean converted to text ("True" or "False"). The
        ' label embeds the sunset year from TaxAct2001SunsetYear.
        .FieldInitialValue = CStr(myObject.TaxAct2001RescindedAtSunsetYear)
        .FieldType = FIELDTYPECHECK
        .FieldEditTest = FIELDCHECK
      End With

      DataEntryFieldIndex += 1
      With DataEntryFieldDefArray(DataEntryFieldIndex)
        .FieldLabel = "Tax Relief Act of 2003 Rescinded in " & Format(TaxAct2003SunsetYear, "") & ":"
        .FieldInitialValue = CStr(myObject.TaxAct2003RescindedAtSunsetYear)
        .FieldType = FIELDTYPECHECK
        .FieldEditTest = FIELDCHECK
      End With

      DataEntryFieldIndex += 1
      With DataEntryFieldDefArray(DataEntryFieldIndex)
        .FieldLabel = "Parameters' Description:"
        .FieldInitialValue = myObject.Description
        .FieldType = FIELDTYPEDESCRIPTION
        .FieldEditTest = FIELDTEXT
      End With

      ' Cuts the array down to the last index used, so LayOutControls and TestDataEntered see only
      ' the defined fields.
      ReDim Preserve DataEntryFieldDefArray(DataEntryFieldIndex)

      Dim ControlVerticleJustMargin2 As Integer
      ControlVerticleJustMargin2 = LayOutControls(Panel2, TopMargin, DataEntryFieldDefArray)

      Me.FinishToolStripButton.Enabled = True
      Me.CancelToolStripButton.Enabled = True
      ' Back stays disabled because this is the first page. The page 1 response handles no
      ' BackbuttonPressed case.
      Me.BackToolStripButton.Enabled = False
      Me.MoreToolStripButton.Enabled = True
      Me.ToolStrip1.Enabled = True

      'Prepare to accept data sources and ranking.
      NextStep = DataEntryStep.PROCESSRESPONSE1
      Return DataEntryAction.WAITFORBUTTON

    ElseIf NextStep = DataEntryStep.PROCESSRESPONSE1 Then
#End Region
      ' Page 1 response. Cancel exits at once. More and Finish validate the fields and copy them
      ' into myObject, and a failed check leaves NextStep on PROCESSRESPONSE1 so the same page
      ' waits for another button.
      Select Case DataEntryActionCode
        Case CancelbuttonPressed
          'We get here if the user clicked the window close button.
          Return DataEntryAction.CANCELLED

        Case MorebuttonPressed, FinishbuttonPressed

          ' TestDataEntered checks every defined field. The two -1 arguments are passed the same
          ' way on page 3. If it fails, nothing is read from the controls and the page is
          ' redisplayed.
          If Not TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) Then
            'Prepare to accept data sources and ranking.
            NextStep = DataEntryStep.PROCESSRESPONSE1
            Return DataEntryAction.WAITFORBUTTON
          End If

          'Gather the parameter data
          myObject.ParameterDataEditChange = False

          Dim TempValue As Decimal
          Dim TempBoolean As Boolean
          Dim TempInt As Integer
          Dim FieldDefIndex As Integer
          FieldDefIndex = 0
          ' ParameterDataEditChange is cleared just above and then set only when the start years,
          ' ROI, either tax rate or a tax-act flag actually changes. Buying power, COLA and
          ' description are copied without touching it. Page 2 uses the flag to decide whether to
          ' call SourceRankChangeUpdate.
          With DataEntryFieldDefArray(FieldDefIndex)
            myObject.PlanYearlyBuyingPower = .FieldAsCurrency
          End With

          FieldDefIndex += 1
          With DataEntryFieldDefArray(FieldDefIndex)
            TempInt = .FieldAsInteger
            ' The value is compared before it is stored, so entering the same year leaves the
            ' change flag alone. CShort narrows the year to the property's 16-bit type.
            If myObject.PlanCalculationStartYear <> TempInt Then
              myObject.PlanCalculationStartYear = CShort(TempInt)
              myObject.ParameterDataEditChange = True
            End If
          End With

          FieldDefIndex += 1
          With DataEntryFieldDefArray(FieldDefIndex)
            TempInt = .FieldAsInteger
            If myObject.PlanPayoutStartYear <> TempInt Then
              myObject.PlanPayoutStartYear = CShort(TempInt)
              myObject.ParameterDataEditChange = True
            End If
          End With

          ' Rejects a payout year earlier than the calculation year. For example, a calculation
          ' start of 2030 with a payout start of 2028 shows the message and returns WAITFORBUTTON.
          ' Both years have already been written into myObject at that point. A payout year equal
          ' to the calculation year is accepted.
          If myObject.PlanCalculationStartYear > myObject.PlanPayoutStartYear Then
            ShowMsgBox("Your ""Retirement Payout Start Year"" is earlier than your ""Calculation Start Year"". Retirement payouts are not begun until the calculation start year." & vbCrLf & "Please correct this mistake.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
            NextStep = DataEntryStep.PROCESSRESPONSE1
            Return DataEntryAction.WAITFORBUTTON
          End If

          FieldDefIndex += 1
          With DataEntryFieldDefArray(FieldDefIndex)
            myObject.CostOfLivingAdjustment = .FieldAsSingle
          End With

          FieldDefIndex += 1
          With DataEntryFieldDefArray(FieldDefIndex)
            ' The percent fields come back through FieldAsSingle and are held in a Decimal. The
            ' stored Decimal is then compared with that value.
            TempValue = .FieldAsSingle
            If myObject.YourEstimatedROI <> TempValue Then
              myObject.YourEstimatedROI = TempValue
              myObject.ParameterDataEditChange = True
            End If
          End With

          FieldDefIndex += 1
          With DataEntryFieldDefArray(FieldDefIndex)
            TempValue = .FieldAsSingle
            If myObject.YourFederalTaxRate <> TempValue Then
              myObject.YourFederalTaxRate = TempValue
              myObject.ParameterDataEditChange = True
            End If
          End With

          FieldDefIndex += 1
          With DataEntryFieldDefArray(FieldDefIndex)
            TempValue = .FieldAsSingle
            If myObject.YourStateTaxRate <> TempValue Then
              myObject.YourStateTaxRate = TempValue
              myObject.ParameterDataEditChange = True
            End If
          End With

          FieldDefIndex += 1
          With DataEntryFieldDefArray(FieldDefIndex)
            TempBoolean = .FieldAsBoolean
            If myObject.TaxAct2001RescindedAtSunsetYear <> TempBoolean Then
              myObject.TaxAct2001RescindedAtSunsetYear = TempBoolean
              myObject.ParameterDataEditChange = True
            End If
          End With

          FieldDefIndex += 1
          With DataEntryFieldDefArray(FieldDefIndex)
            TempBoolean = .FieldAsBoolean
            If myObject.TaxAct2003RescindedAtSunsetYear <> TempBoolean Then
              myObject.TaxAct2003RescindedAtSunsetYear = TempBoolean
              myObject.ParameterDataEditChange = True
            End If
          End With

          FieldDefIndex += 1
          With DataEntryFieldDefArray(FieldDefIndex)
            myObject.Description = .FieldAsString
          End With

          'Do some sanity checks.
          If ParameterChangeDataError(myObject, True) Then
            'Prepare to accept data sources and ranking.
            NextStep = DataEntryStep.PROCESSRESPONSE1
            Return DataEntryAction.WAITFORBUTTON
          End If

          ' This point is reached only when ParameterChangeDataError finds nothing wrong. Finish
          ' builds the tax tables and ends the wizard. More goes on to the shortfall sequence
          ' page.
          Select Case DataEntryActionCode
            Case FinishbuttonPressed
              InitializeTaxTables(0)
              Return DataEntryAction.FINISHED

            Case MorebuttonPressed
              ' Records whether the plan already uses a specified payout sequence. Page 2 uses
              ' this to open in the advanced grid even when only one default ranking exists.
              myObject.PendingSpecifiedPayoutSequence = myObject.IsSpecifiedPayoutSequence
              ' Called with True when moving forward into page 2. The page 2 Back handler calls it
              ' with False together with BackOutSourceRankEditChanges, so ranking edits made on
              ' page 2 are undone when the user returns to page 1.
              BackupAndRestoreAssignedRankings(True)
              NextStep = DataEntryStep.SETUPPAGE2
              Return DataEntryAction.RECURSIVE

          End Select

      End Select

#Region "Shortfall withdrawal sequence entry."
    ElseIf NextStep = DataEntryStep.SETUPPAGE2 Then
      'Set up the Help text.
      Me.DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpParameters2

      ' Page 2 setup: shows how shortfalls are covered. With no eligible accounts it shows only an
      ' explanation. Otherwise it shows either the single default ranking or the full per-year
      ' grid.
      RemoveDataEntryControls(Panel1)

      Dim TopMargin As Integer = 20
      Dim TopLine As String
      TopLine = ""
      TopLine &= "When all the specified and required withdrawals do not provide"
      TopLine &= " enough funds for specified expenses, then additional funds"
      TopLine &= " will be withdrawn from eligible accounts to make up the shortfall."
      TopLine &= " The accounts will be accessed in either a default or assigned sequence as specified by you."
      TopLine &= vbCrLf & vbCrLf
      TopLine &= "Click the ""Help"" tab above for more information."
      ' An empty default dictionary means no account can take shortfall payouts. The extra blank
      ' lines push the notice down the panel. No Panel2 or grid is created in this case.
      If SourceRankDefaultDictionary.Count = 0 Then
        TopLine &= vbCrLf & vbCrLf
        TopLine &= vbCrLf & vbCrLf
        TopLine &= vbCrLf & vbCrLf
        TopLine &= vbCrLf & vbCrLf
        TopLine &= "There are no accounts eligible for shortfall payouts available in this plan."
        TopLine &= vbCrLf & vbCrLf
        TopLine &= "So there is no window displayed here to view or change account source rankings."
        LabelPrompt = CreateLabel(Panel1, TopLine, TopMargin, 30, Panel1.Width - 60, ContentAlignment.TopLeft)
        Dim TitleBlockHeight As Integer = LabelPrompt.Height
      Else
        'There are eligible source accounts to be ranked.
        If myObject.ParameterDataEditChange Then
          ' The flag is cleared before the update, so the rankings are refreshed once for each
          ' batch of page 1 changes that could affect them.
          myObject.ParameterDataEditChange = False
          SourceRankChangeUpdate()
        End If

        ' The advanced grid is used if the user asked for it, if more than one assigned or default
        ' ranking entry exists, or if a specified sequence is pending. For example, one default
        ' entry, no assignments and no pending sequence falls to the simple display below. The
        ' flag is set True here and stays True until Back is pressed on this page.
        If AdvancedDisplayOfSourceRanking OrElse SourceRankAssignedDictionary.Count > 1 OrElse SourceRankDefaultDictionary.Count > 1 OrElse myObject.PendingSpecifiedPayoutSequence Then

          'We have an Assigned Sequence to display and edit.
          AdvancedDisplayOfSourceRanking = True
          TopLine &= vbCrLf & vbCrLf
          TopLine &= "Your plan's shortfall collection sequence is selected by the radio buttons below."
          TopLine &= vbCrLf
          LabelPrompt = CreateLabel(Panel1, TopLine, TopMargin, 30, Panel1.Width - 60, ContentAlignment.TopLeft)
          Dim TitleBlockHeight As Integer = LabelPrompt.Height

          Panel2 = CreatePanel2(Panel1, LabelPrompt)

          'Since we're not using the default sequence, we are not allowed to set default to something else.
          AssignSequenceToolStripButton.Visible = False
          ToolStripSeparator1.Visible = False
          ' In the advanced view the Assign button and its separator are hidden, because rankings
          ' are edited in the grid itself.
          ShowYearlySourceRankArrayListsGrid(Panel2)
          'End of section to set up the assigned sequence.
        Else
          'We have the default sequence to display for review.
          'We have the default to assign during all years.

          TopLine &= vbCrLf & vbCrLf
          TopLine &= "You are using the default sequence shown here. There are no changes in other years."
          TopLine &= vbCrLf
          TopLine &= "Click the ""Advanced"" button to assign your own rankings."
          TopLine &= vbCrLf
          LabelPrompt = CreateLabel(Panel1, TopLine, TopMargin, 30, Panel1.Width - 60, ContentAlignment.TopLeft)
          Dim TitleBlockHeight As Integer = LabelPrompt.Height

          Panel2 = CreatePanel2(Panel1, LabelPrompt)

          AssignSequenceToolStripButton.Visible = True
          ToolStripSeparator1.Visible = True
          ' The simple view shows only the default ranking for the first year in
          ' SourceRankDefaultYearsArrayList. The Assign button is shown so the user can switch to
          ' the advanced grid.
          ShowOneSourceRankArrayListGrid(Panel2, SourceRankDefaultDictionary(CInt(SourceRankDefaultYearsArrayList(0))), True)

        End If
      End If

      Me.FinishToolStripButton.Enabled = True
      Me.CancelToolStripButton.Enabled = True
      ' Back is enabled from page 2 onward. Each later page routes Back to the setup step of the
      ' page before it.
      Me.BackToolStripButton.Enabled = True
      Me.MoreToolStripButton.Enabled = True
      Me.ToolStrip1.Enabled = True


      'Prepare to accept data sources and ranking.
      NextStep = DataEntryStep.PROCESSRESPONSE2
      Return DataEntryAction.WAITFORBUTTON

    ElseIf NextStep = DataEntryStep.PROCESSRESPONSE2 Then
#End Region
      ' Page 2 response. The count is checked again to pick between the two sets of button cases.
      ' With no eligible accounts there is no grid and no assign button, so Back only changes the
      ' step.
      If SourceRankDefaultDictionary.Count = 0 Then
        'There are no eligible accounts to be ranked.
        Select Case DataEntryActionCode
          Case CancelbuttonPressed
            'We get here if the user clicked the window close button.
            Return DataEntryAction.CANCELLED

          Case BackbuttonPressed
            NextStep = DataEntryStep.SETUPPAGE1
            Return DataEntryAction.RECURSIVE

          Case FinishbuttonPressed
            InitializeTaxTables(0)
            Return DataEntryAction.FINISHED

          Case MorebuttonPressed
            NextStep = DataEntryStep.SETUPPAGE3
            Return DataEntryAction.RECURSIVE

        End Select

      Else
        'There are eligible source accounts to be ranked.
        Select Case DataEntryActionCode

          Case CancelbuttonPressed
            'We get here if the user clicked the window close button.
            AssignSequenceToolStripButton.Visible = False
            DefaultSequenceToolStripButton.Visible = False
            Return DataEntryAction.CANCELLED

          Case BackbuttonPressed
            ' Restores the rankings and backs out grid edits. It also resets the toolbar buttons
            ' and the advanced flag, so a later visit starts again from the simple view when the
            ' data allows it.
            BackupAndRestoreAssignedRankings(False)
            BackOutSourceRankEditChanges()
            AssignSequenceToolStripButton.Visible = False
            DefaultSequenceToolStripButton.Visible = False
            ToolStripSeparator1.Visible = False
            AdvancedDisplayOfSourceRanking = False
            NextStep = DataEntryStep.SETUPPAGE1
            Return DataEntryAction.RECURSIVE

          Case AssignRankingsButtonPressed
            ' The Assign Rankings button rebuilds page 2 with the advanced flag set. On the next
            ' setup call the condition at the top of that branch therefore picks the per-year
            ' grid.
            AdvancedDisplayOfSourceRanking = True
            NextStep = DataEntryStep.SETUPPAGE2
            Return DataEntryAction.RECURSIVE

          Case FinishbuttonPressed
            AssignSequenceToolStripButton.Visible = False
            DefaultSequenceToolStripButton.Visible = False
            ToolStripSeparator1.Visible = False
            InitializeTaxTables(0)
            Return DataEntryAction.FINISHED

          Case MorebuttonPressed
            AssignSequenceToolStripButton.Visible = False
            DefaultSequenceToolStripButton.Visible = False
            ToolStripSeparator1.Visible = False
            NextStep = DataEntryStep.SETUPPAGE3
            Return DataEntryAction.RECURSIVE

        End Select
      End If


    ElseIf NextStep = DataEntryStep.SETUPPAGE3 Then
#Region "Asset surplus destination entry."

      ' Page 3 setup: a single combo box for the account that receives surplus funds. It starts on
      ' the stored destination title.
      Me.DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpParameters3

      RemoveDataEntryControls(Panel1)

      Dim TopMargin As Integer = 20
      Dim TopLine As String
      TopLine = "If you have"
      TopLine &= " accounts such as IRAs"
      TopLine &= " with required minimum distributions,"
      TopLine &= " or pension or annuity payments,"
      TopLine &= " or other external income sources,"
      TopLine &= " it is possible that the funds available for your yearly retirement expenses will be more than is required to meet"
      TopLine &= " your specified Buying Power amount. In this case, Forecaster will show that the"
      TopLine &= " surplus amount is transferred into another of your accounts, after neccessary taxes are deducted."
      TopLine &= vbCrLf & vbCrLf
      TopLine &= "Please select the account that you wish to receive this surplus."
      TopLine &= vbCrLf
      LabelPrompt = CreateLabel(Panel1, TopLine, TopMargin, 30, Panel1.Width - 60, ContentAlignment.TopLeft)
      Dim TitleBlockHeight As Integer = LabelPrompt.Height

      Panel2 = CreatePanel2(Panel1, LabelPrompt)
      TopMargin = 7
      ' The same oversize-then-trim pattern as page 1, ending with a one-element array.
      ReDim DataEntryFieldDefArray(50)

      Dim DataEntryFieldIndex As Integer
      DataEntryFieldIndex = 0
      With DataEntryFieldDefArray(DataEntryFieldIndex)
        .FieldHasFocus = True
        .FieldLabel = "Surplus Payout Destination Account:"
        .FieldInitialValue = myObject.SurplusPayoutDestinationTitle
        .FieldType = FIELDTYPECOMBO
        ' The combo's list is filled by LayOutControls according to this option, which selects a
        ' filtered subset of the plan's accounts.
        .FieldFillListOption = FILLLISTACCOUNTSNOIRASNOPENSIONS
      End With

      ReDim Preserve DataEntryFieldDefArray(DataEntryFieldIndex)

      Dim ControlVerticleJustMargin2 As Integer
      ControlVerticleJustMargin2 = LayOutControls(Panel2, TopMargin, DataEntryFieldDefArray)

      Me.FinishToolStripButton.Enabled = True
      Me.CancelToolStripButton.Enabled = True
      Me.BackToolStripButton.Enabled = True
      Me.MoreToolStripButton.Enabled = True
      Me.ToolStrip1.Enabled = True

      'Prepare to accept data sources and ranking.
      NextStep = DataEntryStep.PROCESSRESPONSE3
      Return DataEntryAction.WAITFORBUTTON

    ElseIf NextStep = DataEntryStep.PROCESSRESPONSE3 Then

#End Region
      Select Case DataEntryActionCode

        Case CancelbuttonPressed
          'We get here if the user clicked the window close button.
          Return DataEntryAction.CANCELLED

        Case BackbuttonPressed
          NextStep = DataEntryStep.SETUPPAGE2
          Return DataEntryAction.RECURSIVE

        Case MorebuttonPressed, FinishbuttonPressed
          ' The combo is checked with TestDataEntered in the same way as the page 1 fields. A
          ' failure keeps the page waiting on PROCESSRESPONSE3.
          If Not TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) Then
            'Prepare to accept data sources and ranking.
            NextStep = DataEntryStep.PROCESSRESPONSE3
            Return DataEntryAction.WAITFORBUTTON
          End If

          Dim FieldDefIndex As Integer
          FieldDefIndex = 0
          'ASSET SURPLUS DESTINATION WORK
          With DataEntryFieldDefArray(FieldDefIndex)
            ' The destination is taken from the control's current text and not from a typed
            ' accessor. Whatever title is displayed is stored as is.
            myObject.SurplusPayoutDestinationTitle = .FieldControl.text
          End With

          Select Case DataEntryActionCode
            Case FinishbuttonPressed
              InitializeTaxTables(0)
              Return DataEntryAction.FINISHED

            Case MorebuttonPressed
              NextStep = DataEntryStep.SETUPPAGE4
              Return DataEntryAction.RECURSIVE

          End Select

      End Select

#Region "Monte Carlo simulation variables."
    ElseIf NextStep = DataEntryStep.SETUPPAGE4 OrElse NextStep = DataEntryStep.SETUPMONTECARLOPAGE Then
      'Set up the Help text.
      Me.DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpParameters4

      Me.Text = "Forecaster Data Entry - Monte Carlo Simulation Parameters"

      ' Page 4 uses the fixed controls in Panel3 rather than generated fields. Panel1 is hidden,
      ' and the Back handler below reverses this swap.
      RemoveDataEntryControls(Panel1)
      Panel1.Visible = False
      Panel3.Visible = True

      ' DPI scaling of Panel3 runs only once, guarded by dpiAdjustement, which page 5 checks and
      ' sets as well. Textbox X positions are multiplied by the horizontal factor. For example, X
      ' = 200 with a factor of 1.25 becomes 250. Heights use the vertical factor.
      If Not dpiAdjustement AndAlso ScalePercentageHorizontal <> 1 Then
        Dim ctl As Object
        For Each ctl In Panel3.Controls
          If TypeOf ctl Is TextBox Then
            ctl.Location = New Point(ctl.Location.X * ScalePercentageHorizontal, ctl.Location.Y)
          End If
        Next
        McsStartingvalue.Location = New System.Drawing.Point(CInt(McsStartingvalue.Location.X * ScalePercentageHorizontal), McsStartingvalue.Location.Y)
        McsTargetValue.Location = New System.Drawing.Point(CInt(McsTargetValue.Location.X * ScalePercentageHorizontal), McsTargetValue.Location.Y)
        McsStartingvalue.Size = New System.Drawing.Size(McsStartingvalue.Size.Width, CInt(McsStartingvalue.Size.Height * ScalePercentageVertical))
        McsTargetValue.Size = New System.Drawing.Size(McsTargetValue.Size.Width, CInt(McsTargetValue.Size.Height * ScalePercentageVertical))
        McsRunTime.Location = New System.Drawing.Point(CInt(McsRunTime.Location.X * ScalePercentageHorizontal), McsRunTime.Location.Y)
        McsRunTime.Size = New System.Drawing.Size(McsRunTime.Size.Width, CInt(McsRunTime.Size.Height * ScalePercentageVertical))
        LabelUsePositiveNumber.Location = New System.Drawing.Point(CInt(LabelUsePositiveNumber.Location.X * ScalePercentageHorizontal), LabelUsePositiveNumber.Location.Y)
        LabelUsePositiveNumber.Size = New System.Drawing.Size(CInt(LabelUsePositiveNumber.Size.Width * ScalePercentageHorizontal), CInt(LabelUsePositiveNumber.Size.Height * ScalePercentageVertical))

        dpiAdjustement = True

      End If

      ' IgnoreChangeEvent stays True for the whole block of text assignments below and is cleared
      ' only at the end, so these fills are marked as not coming from the user.
      IgnoreChangeEvent = True

      Label1.Text = "The Monte Carlo Simulation Parameters"
      Label41.Text = "Plan values as determined from the calculation with averages"
      Label42.Text = "Global rates (ROI ignored for accounts with specific values)"
      Label40.Text = "Global standard deviations (ROI SD ignored for accounts with specific values)"

      ' ROI, COLA and buying power are copied in only when they are set (zero or more). Unset
      ' values leave whatever text the box already holds.
      If myObject.YourEstimatedROI >= 0 Then
        McsROImean.Text = FormatPercent(myObject.YourEstimatedROI)
      End If

      If myObject.CostOfLivingAdjustment >= 0 Then
        McsCOLAmean.Text = FormatPercent(myObject.CostOfLivingAdjustment)
      End If

      If myObject.PlanYearlyBuyingPower >= 0 Then
        McsExpensebudget.Text = FormatDollars(myObject.PlanYearlyBuyingPower, "###,###,###,##0")
      End If

      'The asset initial value display may need to change because something may change in the account parameters.
      McsStartingvalue.Text = FormatDollars(GetTotalInvestmentBalance(), "###,###,###,##0")

      McsROI68variance.Text = FormatPercent(myObject.ROIsd)
      ' Each 95 percent box shows twice the stored standard deviation. For example, an ROIsd of
      ' 0.08 gives 0.16 before formatting. Only the 68 percent value is saved later.
      McsROI95variance.Text = FormatPercent(2 * myObject.ROIsd)
      McsCOLA68variance.Text = FormatPercent(myObject.COLAsd)
      McsCOLA95variance.Text = FormatPercent(2 * myObject.COLAsd)
      ' Seed and trial count are shown only when they are not negative.
      If myObject.Seed >= 0 Then McsSeed.Text = Format(myObject.Seed)
      If myObject.Trials >= 0 Then McsTrials.Text = Format(myObject.Trials)
      Dim RunTimeLength As String
      ' TrialTimeLength is set from MonteCarloTime before the estimate is computed from the trial
      ' count text. An empty estimate leaves the run-time box blank rather than showing "About"
      ' with nothing after it.
      TrialTimeLength = MonteCarloTime : RunTimeLength = EstimatedSimulationRunTimeLength(McsTrials.Text)
      If Len(RunTimeLength) > 0 Then
        McsRunTime.Text = "About " & RunTimeLength
      Else
        McsRunTime.Text = ""
      End If

      CancelToolStripButton.Enabled = True

      ' The stand-alone Monte Carlo entry also shows the target value, with -1 meaning no target.
      ' It hides the wizard's Finish, Back and More buttons in favor of the Monte Carlo button and
      ' routes the reply to PROCESSMONTECARLORESPONSE.
      If NextStep = DataEntryStep.SETUPMONTECARLOPAGE Then
        If m_MonteCarloTarget >= 0 Then
          McsTargetValue.Text = FormatDollars(m_MonteCarloTarget, "###,###,###,##0")
        Else
          McsTargetValue.Text = ""
        End If
        McsTargetValueLabel.Visible = True
        McsTargetValue.Visible = True
        FinishToolStripButton.Visible = False
        BackToolStripButton.Visible = False
        MoreToolStripButton.Visible = False
        ToolStripSeparator1.Visible = True
        MonteCarloToolStripButton.Visible = True
        NextStep = DataEntryStep.PROCESSMONTECARLORESPONSE
      Else
        FinishToolStripButton.Enabled = True
        BackToolStripButton.Enabled = True
        MoreToolStripButton.Enabled = True
        NextStep = DataEntryStep.PROCESSRESPONSE4
      End If
      ToolStrip1.Enabled = True

      IgnoreChangeEvent = False

      ' Pages 4 and 5 make the form taller, 595 scaled by the vertical factor. The Back handlers
      ' set it back to 540 scaled.
      Me.Height = CInt(595 * ScalePercentageVertical)

      Return DataEntryAction.WAITFORBUTTON

    ElseIf NextStep = DataEntryStep.PROCESSRESPONSE4 OrElse NextStep = DataEntryStep.PROCESSMONTECARLORESPONSE Then

#End Region
      ' SomeFieldChanged is cleared on every response to page 4, whichever button was pressed.
      ModuleDataEntryRoutines.SomeFieldChanged = False

      Select Case DataEntryActionCode

        Case CancelbuttonPressed
          ' ResetDefaultControlProperties is called only on the stand-alone path, which had
          ' changed the toolbar's visible buttons.
          If NextStep = DataEntryStep.PROCESSMONTECARLORESPONSE Then
            ResetDefaultControlProperties()
          End If
          Return DataEntryAction.CANCELLED

        Case BackbuttonPressed
          Panel3.Visible = False
          Panel1.Visible = True
          Me.Text = "Forecaster Data Entry - Plan Parameters"
          NextStep = DataEntryStep.SETUPPAGE3
          ' The form height is set back to the smaller size here. Page 3 setup then rebuilds
          ' Panel1, which this handler has just made visible again.
          Me.Height = CInt(540 * ScalePercentageVertical)
          Return DataEntryAction.RECURSIVE

        Case MorebuttonPressed, FinishbuttonPressed
          ' A single-pass Do loop used as a breakable block. Each test sets ValidEntry, and the
          ' first invalid box ends the checks. The order here is the order in which errors are
          ' reported. The cross-checks of the variance pairs and the trial count run only on the
          ' stand-alone Monte Carlo path.
          Do While True
            TestPercentEntry(McsROImean, ValidEntry, False)
            If Not ValidEntry Then
              Exit Do
            End If
            TestPercentEntry(McsCOLAmean, ValidEntry, False)
            If Not ValidEntry Then
              Exit Do
            End If
            TestCurrencyString(McsExpensebudget, ValidEntry)
            If Not ValidEntry Then
              Exit Do
            End If
            TestPercentEntry(McsROI68variance, ValidEntry, False)
            If Not ValidEntry Then
              Exit Do
            End If
            TestPercentEntry(McsROI95variance, ValidEntry, False)
            If Not ValidEntry Then
              Exit Do
            End If
            TestPercentEntry(McsCOLA68variance, ValidEntry, False)
            If Not ValidEntry Then
              Exit Do
            End If
            TestPercentEntry(McsCOLA95variance, ValidEntry, False)
            If Not ValidEntry Then
              Exit Do
            End If
            TestInteger(McsSeed, ValidEntry)
            If Not ValidEntry Then
              Exit Do
            End If
            TestInteger(McsTrials, ValidEntry)
            If Not ValidEntry Then
              Exit Do
            End If

            If NextStep = DataEntryStep.PROCESSMONTECARLORESPONSE Then
              ValidEntry = TestVariances(McsROI68variance, McsROI95variance, McsCOLA68variance, McsCOLA95variance)
              If Not ValidEntry Then
                Exit Do
              End If

              TestTrialValue(McsTrials.Text, ValidEntry)
              If Not ValidEntry Then
                Exit Do
              End If
            End If
            Exit Do
          Loop

          If Not ValidEntry Then
            ' Leaves NextStep on the current response step, either PROCESSRESPONSE4 or
            ' PROCESSMONTECARLORESPONSE, so the next button press is handled by this same branch.
            NextStep = NextStep
            Return DataEntryAction.WAITFORBUTTON
          Else
            ' FoundMismatch is set when ROI, COLA or buying power as typed differ from the values
            ' the plan was last calculated with. Any target value was derived from those stored
            ' values.
            If myObject.YourEstimatedROI <> ConvertPercentString(McsROImean.Text, ValidEntry) Then FoundMismatch = True
            If myObject.CostOfLivingAdjustment <> ConvertPercentString(McsCOLAmean.Text, ValidEntry) Then FoundMismatch = True
            If myObject.PlanYearlyBuyingPower <> ConvertCurrencyString(McsExpensebudget.Text, ValidEntry, False) Then FoundMismatch = True

            If NextStep = DataEntryStep.PROCESSMONTECARLORESPONSE Then
              ' On the stand-alone path, a missing target (-1) or a changed mean triggers the
              ' prompt. Cancel abandons the run, No keeps the page open for more editing, and Yes
              ' carries on without a target.
              If m_MonteCarloTarget = -1 Or FoundMismatch Then
                'We had no target value OR one is no longer valid.
                Dim TargetText As String
                If Len(McsTargetValue.Text) > 0 Then
                  TargetText = " of " & McsTargetValue.Text
                Else
                  TargetText = ""
                End If
                Select Case ShowMsgBox("Your calculated target value" & TargetText & " is no longer valid because of your changes." & vbCrLf & "You can cancel the Monte Carlo simulation and do the calculation again, or you can continue anyway." & vbCrLf & "Do you want to contine and run the Monte Carlo simulation anyway?", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, "Forecaster", MessageBoxButtons.OK)
                  Case System.Windows.Forms.DialogResult.Cancel
                    ResetDefaultControlProperties()
                    Return DataEntryAction.CANCELLED

                  Case System.Windows.Forms.DialogResult.No
                    NextStep = NextStep
                    Return DataEntryAction.WAITFORBUTTON

                  ' Yes sets the Monte Carlo action code to 45 and clears both the displayed and
                  ' stored target, so the run goes ahead with no target value.
                  Case System.Windows.Forms.DialogResult.Yes
                    'The mean values of the plan are no longer representative of the target value.
                    m_MonteCarloActionCode = 45
                    McsTargetValue.Text = ""
                    m_MonteCarloTarget = -1
                End Select

              End If
            End If

            ' Values are written to myObject only after validation and the prompt have passed.
            ' ROIsd and COLAsd come from the 68 percent boxes. The 95 percent boxes are only
            ' checked, and only on the stand-alone path. Seed and trials use CInt, which
            ' TestInteger has already cleared.
            myObject.YourEstimatedROI = ConvertPercentString(McsROImean.Text, ValidEntry)
            myObject.CostOfLivingAdjustment = ConvertPercentString(McsCOLAmean.Text, ValidEntry)
            myObject.PlanYearlyBuyingPower = ConvertCurrencyString(McsExpensebudget.Text, ValidEntry, False)
            myObject.ROIsd = ConvertPercentString(McsROI68variance.Text, ValidEntry)
            myObject.COLAsd = ConvertPercentString(McsCOLA68variance.Text, ValidEntry)
            myObject.Seed = CInt(McsSeed.Text)
            myObject.Trials = CInt(McsTrials.Text)


            ' The stand-alone path ends without rebuilding tax tables. In the wizard, Finish
            ' rebuilds them and More moves on to the decision-rules page.
            If NextStep = DataEntryStep.PROCESSMONTECARLORESPONSE Then
              ResetDefaultControlProperties()
              Return DataEntryAction.FINISHED
            Else

              Select Case DataEntryActionCode
                Case FinishbuttonPressed
                  InitializeTaxTables(0)
                  Return DataEntryAction.FINISHED

                Case MorebuttonPressed
                  NextStep = DataEntryStep.SETUPPAGE5
                  Return DataEntryAction.RECURSIVE

              End Select
            End If
          End If

      End Select
    Else

      Select Case NextStep
        ' Page 5 setup, which is also the stand-alone decision-rules entry. Panel5 is layered over
        ' Panel3, so the Monte Carlo boxes stay visible alongside the decision-rule fields.
        Case DataEntryStep.SETUPPAGE5, DataEntryStep.SETUPDECISIONRULESPAGE
#Region "Set withdrawal decision rules parameters"
          'Set up the Help text.
          Me.DataEntryRichTextBox.Rtf = My.Resources.MyResources.helpdecisionrulesdataentry

          Me.Text = "Forecaster Data Entry - Withdrawal Decision Rules Parameters"

          RemoveDataEntryControls(Panel1)


          ' Panel1 is hidden and Panel5 is brought in front of Panel3, which is also visible, so
          ' Panel5's controls are drawn on top where the two overlap.
          Panel1.Visible = False
          Panel3.Visible = True
          Panel5.Visible = True

          Panel5.BringToFront()

          ' If page 4's scaling never ran, the shared Panel3 textboxes are scaled here, and
          ' dpiAdjustement is set so page 4 will not scale them again. The decision-rule labels
          ' and boxes are scaled just once, and Panel5 is widened to match Panel3.
          If Not dpiDecisionRulesAdjustment AndAlso ScalePercentageHorizontal <> 1 Then
            If Not dpiAdjustement Then
              Dim ctl As Object
              For Each ctl In Panel3.Controls
                If TypeOf ctl Is TextBox Then
                  ctl.Location = New Point(ctl.Location.X * ScalePercentageHorizontal, ctl.Location.Y)
                End If
              Next
              LabelUsePositiveNumber.Location = New System.Drawing.Point(CInt(LabelUsePositiveNumber.Location.X * ScalePercentageHorizontal), LabelUsePositiveNumber.Location.Y)
              LabelUsePositiveNumber.Size = New System.Drawing.Size(CInt(LabelUsePositiveNumber.Size.Width * ScalePercentageHorizontal), CInt(LabelUsePositiveNumber.Size.Height * ScalePercentageVertical))

              dpiAdjustement = True
            End If
            LabelDrFall.Location = New System.Drawing.Point(CInt(LabelDrFall.Location.X * ScalePercentageHorizontal), LabelDrFall.Location.Y)
            DrFall.Location = New System.Drawing.Point(CInt(DrFall.Location.X * ScalePercentageHorizontal), DrFall.Location.Y)

            LabelDrRaise.Location = New System.Drawing.Point(CInt(LabelDrRaise.Location.X * ScalePercentageHorizontal), LabelDrRaise.Location.Y)
            DrRaise.Location = New System.Drawing.Point(CInt(DrRaise.Location.X * ScalePercentageHorizontal), DrRaise.Location.Y)

            LabelDrExceeds.Location = New System.Drawing.Point(CInt(LabelDrExceeds.Location.X * ScalePercentageHorizontal), LabelDrExceeds.Location.Y)
            DrExceeds.Location = New System.Drawing.Point(CInt(DrExceeds.Location.X * ScalePercentageHorizontal), DrExceeds.Location.Y)

            LabelDrCut.Location = New System.Drawing.Point(CInt(LabelDrCut.Location.X * ScalePercentageHorizontal), LabelDrCut.Location.Y)
            DrCut.Location = New System.Drawing.Point(CInt(DrCut.Location.X * ScalePercentageHorizontal), DrCut.Location.Y)

            Panel5.Size = New Size(Panel3.Size.Width, Panel5.Size.Height)

            dpiDecisionRulesAdjustment = True
          End If

          IgnoreChangeEvent = True

          Label1.Text = "The Withdrawal Decision Rules Parameters"
          Label42.Text = "Global rates (ROI ignored for accounts with specific values)"
          Label40.Text = "Global standard deviations (ROI SD ignored for accounts with specific values)"

          ' Called with False, False when the page is set up and with True, False after the rule
          ' values are stored in the response branch.
          ConfigureWithdrawalParameters(False, False)

          ' Snapshots the values the current results were calculated with. The stand-alone
          ' response compares against them to decide whether those results still hold.
          SavedROI = myObject.YourEstimatedROI
          SavedCOLA = myObject.CostOfLivingAdjustment
          SavedBuyingPower = myObject.PlanYearlyBuyingPower

          If myObject.YourEstimatedROI >= 0 Then McsROImean.Text = FormatPercent(myObject.YourEstimatedROI)

          If myObject.CostOfLivingAdjustment >= 0 Then McsCOLAmean.Text = FormatPercent(myObject.CostOfLivingAdjustment)

          If myObject.PlanYearlyBuyingPower >= 0 Then McsExpensebudget.Text = FormatDollars(myObject.PlanYearlyBuyingPower, "###,###,###,##0")

          McsROI68variance.Text = FormatPercent(myObject.ROIsd)
          McsROI95variance.Text = FormatPercent(2 * myObject.ROIsd)
          McsCOLA68variance.Text = FormatPercent(myObject.COLAsd)
          McsCOLA95variance.Text = FormatPercent(2 * myObject.COLAsd)
          If myObject.Seed >= 0 Then McsSeed.Text = Format(myObject.Seed)
          If myObject.Trials >= 0 Then McsTrials.Text = Format(myObject.Trials)
          McsRunTime.Text = ""

          CancelToolStripButton.Enabled = True

          ' The stand-alone entry shows only the Decision Rules toolbar button. In the wizard,
          ' More is disabled because this is the last page.
          If NextStep = DataEntryStep.SETUPDECISIONRULESPAGE Then
            FinishToolStripButton.Visible = False
            BackToolStripButton.Visible = False
            MoreToolStripButton.Visible = False
            ToolStripSeparator1.Visible = True
            DecisionRulesToolStripButton.Visible = True

            NextStep = DataEntryStep.PROCESSDECISIONRULESRESPONSE
          Else
            FinishToolStripButton.Enabled = True
            BackToolStripButton.Enabled = True
            MoreToolStripButton.Enabled = False
            NextStep = DataEntryStep.PROCESSRESPONSE5
          End If

          ToolStrip1.Enabled = True

          IgnoreChangeEvent = False

          Me.Height = CInt(595 * ScalePercentageVertical)

          Return DataEntryAction.WAITFORBUTTON
#End Region
        Case DataEntryStep.PROCESSRESPONSE5, DataEntryStep.PROCESSDECISIONRULESRESPONSE
          ' Page 5 response. The decision rules are saved along with the same Monte Carlo values
          ' as page 4, this time with the variance and trial checks applied on both paths.
          ModuleDataEntryRoutines.SomeFieldChanged = False

          Select Case DataEntryActionCode
            Case CancelbuttonPressed
              'We get here if the user clicked the window close button.
              If NextStep = DataEntryStep.PROCESSDECISIONRULESRESPONSE Then
                ResetDefaultControlProperties()
              End If
              Return DataEntryAction.CANCELLED

            Case BackbuttonPressed
              Panel3.Visible = True
              Panel5.Visible = False
              Panel1.Visible = False
              Me.Text = "Forecaster Data Entry - Plan Parameters"
              ' Back returns to page 4 with Panel3 left visible and Panel5 hidden. Page 4 setup
              ' then sets the height back to its larger value.
              NextStep = DataEntryStep.SETUPPAGE4
              Me.Height = CInt(540 * ScalePercentageVertical)
              Return DataEntryAction.RECURSIVE

            Case MorebuttonPressed, FinishbuttonPressed
              ' The same single-pass validation pattern as page 4. The four rule boxes are checked
              ' first. DrExceeds and DrFall pass True as TestPercentEntry's third argument, and
              ' the other boxes pass False.
              Do While True
                TestPercentEntry(DrExceeds, ValidEntry, True)
                If Not ValidEntry Then
                  Exit Do
                End If
                TestPercentEntry(DrCut, ValidEntry, False)
                If Not ValidEntry Then
                  Exit Do
                End If
                TestPercentEntry(DrFall, ValidEntry, True)
                If Not ValidEntry Then
                  Exit Do
                End If
                TestPercentEntry(DrRaise, ValidEntry, False)
                If Not ValidEntry Then
                  Exit Do
                End If

                TestPercentEntry(McsROImean, ValidEntry, False)
                If Not ValidEntry Then
                  Exit Do
                End If
                TestPercentEntry(McsCOLAmean, ValidEntry, False)
                If Not ValidEntry Then
                  Exit Do
                End If
                TestCurrencyString(McsExpensebudget, ValidEntry)
                If Not ValidEntry Then
                  Exit Do
                End If

                TestPercentEntry(McsROI68variance, ValidEntry, False)
                If Not ValidEntry Then
                  Exit Do
                End If
                TestPercentEntry(McsROI95variance, ValidEntry, False)
                If Not ValidEntry Then
                  Exit Do
                End If
                TestPercentEntry(McsCOLA68variance, ValidEntry, False)
                If Not ValidEntry Then
                  Exit Do
                End If
                TestPercentEntry(McsCOLA95variance, ValidEntry, False)
                If Not ValidEntry Then
                  Exit Do
                End If

                TestInteger(McsSeed, ValidEntry)
                If Not ValidEntry Then
                  Exit Do
                End If
                TestInteger(McsTrials, ValidEntry)
                If Not ValidEntry Then
                  Exit Do
                End If

                ValidEntry = TestVariances(McsROI68variance, McsROI95variance, McsCOLA68variance, McsCOLA95variance)
                If Not ValidEntry Then
                  Exit Do
                End If

                TestTrialValue(McsTrials.Text, ValidEntry)
                If Not ValidEntry Then
                  Exit Do
                End If
                Exit Do
              Loop

              If Not ValidEntry Then
                NextStep = NextStep
                Return DataEntryAction.WAITFORBUTTON
              End If

              ' The flag is set just before the test, so the profile is marked " Custom Profile"
              ' with a leading space, and the rule values are stored on every accepted press.
              ' DrSuccessRate is converted here without being checked in the loop above.
              DecisionRulesProfileChanged = True
              If DecisionRulesProfileChanged Then
                myObject.DecisionRulesProfile = " Custom Profile"
                myObject.DecisionRulesSuccessRate = ConvertPercentString(DrSuccessRate.Text, ValidEntry)
                myObject.DecisionRulesExceeds = ConvertPercentString(DrExceeds.Text, ValidEntry)
                myObject.DecisionRulesCut = ConvertPercentString(DrCut.Text, ValidEntry)
                myObject.DecisionRulesFall = ConvertPercentString(DrFall.Text, ValidEntry)
                myObject.DecisionRulesRaise = ConvertPercentString(DrRaise.Text, ValidEntry)
                myObject.PreservationEnabled = CheckBoxPreservationEnabled.Checked
                myObject.ProsperityEnabled = CheckBoxProsperityEnabled.Checked
                myObject.FreezingEnabled = CheckBoxFreezingEnabled.Checked
              End If

              ' Runs after the rule values are already stored in myObject, and before the Monte
              ' Carlo means below are written.
              ConfigureWithdrawalParameters(True, False)

              myObject.YourEstimatedROI = ConvertPercentString(McsROImean.Text, ValidEntry)
              myObject.CostOfLivingAdjustment = ConvertPercentString(McsCOLAmean.Text, ValidEntry)
              myObject.PlanYearlyBuyingPower = ConvertCurrencyString(McsExpensebudget.Text, ValidEntry, False)
              myObject.ROIsd = ConvertPercentString(McsROI68variance.Text, ValidEntry)
              myObject.COLAsd = ConvertPercentString(McsCOLA68variance.Text, ValidEntry)
              myObject.Seed = CInt(McsSeed.Text)
              myObject.Trials = CInt(McsTrials.Text)

              If NextStep = DataEntryStep.PROCESSDECISIONRULESRESPONSE Then
                'Go to the plan results window.
                'Save the settings should the user decide to save his file.
                ResetDefaultControlProperties()
                ' Any difference between the final ROI, COLA or buying power and the snapshot
                ' taken at setup marks the existing results as invalid. For example, SavedROI 0.06
                ' against a newly entered value that converts to 0.07 sets
                ' CalculationResultsInvalid.
                If myObject.PlanYearlyBuyingPower <> SavedBuyingPower OrElse SavedROI <> myObject.YourEstimatedROI OrElse SavedCOLA <> myObject.CostOfLivingAdjustment Then
                  CalculationResultsInvalid = True
                End If
                Return DataEntryAction.FINISHED

              Else
                ' In the wizard, both Finish and More reach this point, because More is disabled
                ' on this last page. Either one rebuilds the tax tables and finishes.
                InitializeTaxTables(0)
                Return DataEntryAction.FINISHED
              End If

          End Select
      End Select
    End If

    ' Reached only when no case matched, such as an action code that the current step does not
    ' handle. The default value of DataEntryAction is returned.
    Return Nothing
  End Function

#End Region

End Class
