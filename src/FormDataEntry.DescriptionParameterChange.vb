Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Friend Class FormDataEntry
    Inherits System.Windows.Forms.Form


#Region "DataEntry for Description"
    Private Function DataEntryForDescription() As DataEntryAction
        '
        Dim intControlIndex As Integer ' Use to index the next control to layout
        Dim intLastY As Integer ' Keep track of the last Y size that the layout control used
        Dim intMsgHeight As Integer ' Keep track of the message height used
        '
        Dim intFR As Integer ' Use to count Form Rows
        Dim intFF As Integer ' Use to count Form Fields
        '
        Dim intTopMargin As Integer
        Dim strMsg As String

        Dim bReturnOK As Boolean
        '==========================================================================================
        '
        '  Figure out what the next step of the data entry process is about
        '
        '==========================================================================================
        Select Case NextStep
            '
            Case DataEntryStep.SetupPage1
                ' Start on Top of Page
                DataEntryRichTextBox.Rtf = My.Resources.HelpSummary1
                '
                Me.Text = "Forecaster Data Entry - Plan Description"
                ' remove any old type of controls from prior data entry operations
                RemoveDataEntryControls(Panel1)
                '=================  MESSAGE BOX  ==========================================================================================
                intTopMargin = 20 ' Modify this value if we need space on top for something
                strMsg = "Enter a description of this Forecaster plan."
                '======================= CREATE LABEL ==================================================================================
                ' Start a label on left margin
                LabelPrompt = CreateLabel(Panel1, strMsg, intTopMargin, 30, Panel1.Width - (2 * 30), ContentAlignment.TopLeft)
                intLastY = LabelPrompt.Height
                ' Create the Form Panel2
                Panel2 = CreatePanel2(Panel1, LabelPrompt)
                '======================= END CREATE PANEL2 ==========================================================================
                intTopMargin = 7
                ' 51 slots are reserved up front; a page must define no more than that before the
                ' array is trimmed.
                ReDim DataEntryFieldDefArray(50)
                intFF = 0 ' starting field
                '
                DataEntryFieldDefArray(intFF).FieldAsInteger = 2
                ' Spacer entry with no label: it takes a slot in the array, so every following
                ' field index is shifted by one.
                DataEntryFieldDefArray(intFF).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(intFF).FieldEditTest = FIELDNONE
                intFF = intFF + 1
                DataEntryFieldDefArray(intFF).FieldHasFocus = True
                DataEntryFieldDefArray(intFF).FieldLabel = "Plan's Descriptive Text:"
                DataEntryFieldDefArray(intFF).FieldInitialValue = ParametersCollection.Item(1).Title
                DataEntryFieldDefArray(intFF).FieldType = FIELDTYPEPLANDESCRIPTION
                DataEntryFieldDefArray(intFF).FieldEditTest = 130
                '
                ReDim Preserve DataEntryFieldDefArray(intFF)
                ' By now the array is trimmed to the defined fields, so LayOutControls creates
                ' exactly one control per slot, spacers included.
                intLastY = LayOutControls(Panel2, intTopMargin, DataEntryFieldDefArray)
                '============= BUTTON TO ENABLE ====================================================================================================
                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = False
                MoreToolStripButton.Enabled = False
                ToolStrip1.Enabled = True
                NextStep = DataEntryStep.ProcessResponse1
                DataEntryForDescription = DataEntryAction.WaitForButton ' Next Action will be to wait for cancel, back or ok click
                '
            Case DataEntryStep.ProcessResponse1
                '============= Process Response to Status Screen.
                Select Case DataEntryActionCode
                    '
                    Case DataEntryAction.CANCELBUTTON ' cancel
                        ' Any action code not listed leaves the function's return value at its
                        ' default.
                        DataEntryForDescription = DataEntryAction.Cancelled
                        '========================================================================================================================
                        '
                    Case DataEntryAction.MOREBUTTON, DataEntryAction.FINISHBUTTON ' process if Finished or moving on to next screen in definition

                        bReturnOK = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)
                        '
                        If bReturnOK Then
                            ' Slot 0 is the spacer defined at setup, so the description text is
                            ' always in slot 1.
                            intFF = 0 ' set first control
                            intFF = intFF + 1
                            ' The title is written only after validation passes. Cancel leaves the
                            ' earlier title unchanged.
                            ParametersCollection.Item(1).Title = DataEntryFieldDefArray(intFF).FieldAsString
                            '
                            Select Case DataEntryActionCode
                                Case DataEntryAction.FINISHBUTTON ' finish
                                    DataEntryForDescription = DataEntryAction.Finished
                                Case DataEntryAction.MOREBUTTON ' next
                                    NextStep = DataEntryStep.SetupPage2
                                    DataEntryForDescription = DataEntryAction.Recursive
                            End Select
                        Else
                            ' On failed validation the controls are left in place, so the user's
                            ' entries stay on screen and the same step handles the next button
                            ' press.
                            NextStep = DataEntryStep.ProcessResponse1 ' need to redo data entry screen
                            DataEntryForDescription = DataEntryAction.WaitForButton ' Next Action will be to wait for cancel, back or ok click
                        End If
                        '=========================================================================================================================
                End Select
                '
        End Select

    End Function
#End Region

#Region "DataEntry for ParameterChange asset"
    Private Function DataEntryForParameterChange() As DataEntryAction
        '
        Dim intControlIndex As Integer ' Use to index the next control to layout
        Dim intLastY As Integer ' Keep track of the last Y size that the layout control used
        Dim intMsgHeight As Integer ' Keep track of the message height used
        '
        Dim intFR As Integer ' Use to count Form Rows
        Dim intFF As Integer ' Use to count Form Fields
        '
        Dim intTopMargin As Integer
        Dim strHeader As String
        Dim strMsg As String
        Dim sParmName As String
        Dim iParmRow As Integer
        '
        Dim bIsAssetParmChange As Boolean = False ' specfies if the parameterchange statement is linked to a particular asset
        Dim bAllowAccountType As Boolean = False ' Allows account wide ParameterChange statements to be defined

        '
        Select Case myObject.Parent.Parent.ObjectType
            ' Only these asset types make the change apply to one asset. Any other parent type
            ' makes it plan-wide.
            Case "annuity", "account", "insurance", "ira"

                bIsAssetParmChange = True
        End Select
        ' Recomputed on every call from the parent's type, so the setup call and the later
        ' response call agree on whether the earnings and capital gains fields exist. Their
        ' read-back below relies on that. The string match is case sensitive, and Parent.Parent
        ' must not be Nothing, because it is read before any step runs.
        If myObject.Parent.Parent.ObjectType = "params" OrElse bIsAssetParmChange Then bAllowAccountType = True

        Dim bReturnOK As Boolean
        '==========================================================================================
        '
        '  Figure out what the next step of the data entry process is about
        '
        '==========================================================================================
        Select Case NextStep
            '
            Case DataEntryStep.SetupPage1
                ' Start on Top of Page
                DataEntryRichTextBox.Rtf = My.Resources.HelpParameterChanges01
                '
                Me.Text = "Forecaster Data Entry - ParameterChange Data"
                '
                If myObject.ParmChangeEffectiveYear < 0 Then
                    ' A negative effective year marks a change that has never been saved.
                    InitialEmptyForm = True ' allow diable entries if set (not visible at begining)
                Else
                    InitialEmptyForm = False
                End If
                ' remove any old type of controls from prior data entry operations
                RemoveDataEntryControls(Panel1)
                ' The fixed 620-pixel form height is multiplied by ScalePercentageVertical before
                ' it is applied.
                Me.Height = CInt(620 * ScalePercentageVertical)
                Panel1.Height += 130
                ' '=================  MESSAGE BOX  ==========================================================================================
                intTopMargin = 20 ' Modify this value if we need space on top for something
                sParmName = myObject.Parent.Parent.Title ' special variable
                strMsg = "A parameter change instruction allows you to specify a new value for certain parameters used"
                strMsg = strMsg & " in the calculation of your plan. This lets you vary parameters such as income tax in specific"
                strMsg = strMsg & " years to match your estimates for the future."
                strMsg = strMsg & " These changes are active from the specified date onward, unless"
                strMsg = strMsg & " overridden by a subsequent instruction."
                '
                If bIsAssetParmChange Then
                    strMsg = strMsg & vbCrLf & vbCrLf
                    strMsg = strMsg & "The parameters entered on this page are"
                    strMsg = strMsg & " only applied to the asset: " & sParmName & "."
                Else
                    strMsg = strMsg & vbCrLf & vbCrLf
                    strMsg = strMsg & "The parameters entered on this page are"
                    strMsg = strMsg & " applied GLOBALLY to ALL assets."
                End If
                '
                strMsg = strMsg & vbCrLf & vbCrLf
                strMsg = strMsg & "Enter data for the parameter changes for """ & sParmName & """ plan."
                strMsg = strMsg & " All the parameter changes are optional. Enter data only for the parameters you desire to change."
                '======================= CREATE LABEL ==================================================================================
                ' Start a label on left margin 
                LabelPrompt = CreateLabel(Panel1, strMsg, intTopMargin, 30, Panel1.Width - (2 * 30), ContentAlignment.TopLeft)
                intLastY = LabelPrompt.Height
                '======================= CREATE PANEL2 ==========================================================================
                ' Create the Form Panel2
                Panel2 = CreatePanel2(Panel1, LabelPrompt)
                '======================= END CREATE PANEL2 ==========================================================================
                intTopMargin = 7
                ReDim DataEntryFieldDefArray(50)
                intFF = 0 ' starting field 
                '======================= DEFINE FIELDS =================================================================================================
                DataEntryFieldDefArray(intFF).FieldHasFocus = True
                DataEntryFieldDefArray(intFF).FieldLabel = "Start Year For Parameter Change:"
                ' A year of 0 or less leaves the box empty instead of showing the stored number.
                If myObject.ParmChangeEffectiveYear > 0 Then DataEntryFieldDefArray(intFF).FieldInitialValue = CStr(myObject.ParmChangeEffectiveYear)
                DataEntryFieldDefArray(intFF).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(intFF).FieldEditTest = FIELDPARMCHANGESTARTYEAR
                ' Earnings rate is only offered for asset-level changes or for the plan's own
                ' parameters. Otherwise no slot is created and the value is forced to the -1 "not
                ' set" marker.
                If bAllowAccountType Then
                    intFF = intFF + 1
                    If bIsAssetParmChange Then
                        DataEntryFieldDefArray(intFF).FieldLabel = "Earnings Rate For This Account:"
                    Else
                        DataEntryFieldDefArray(intFF).FieldLabel = "Earnings Rate For All Accounts:"
                    End If

                    If myObject.ParmChangeEarningsRate >= 0 Then DataEntryFieldDefArray(intFF).FieldInitialValue = FormatPercent(myObject.ParmChangeEarningsRate) Else DataEntryFieldDefArray(intFF).FieldInitialValue = "" ' disable value
                    DataEntryFieldDefArray(intFF).FieldType = FIELDTYPEPERCENT ' allow empty box
                    DataEntryFieldDefArray(intFF).FieldEditTest = FIELDPERCENT

                Else
                    ' -1 is the "not set" marker for every rate. Values of zero or more are shown
                    ' and stored as real settings.
                    myObject.ParmChangeEarningsRate = -1 ' disable value
                End If
                intFF = intFF + 1
                DataEntryFieldDefArray(intFF).FieldLabel = "Effective Federal Tax Rate:"
                If myObject.ParmChangeFederalIncomeTax >= 0 Then DataEntryFieldDefArray(intFF).FieldInitialValue = FormatPercent(myObject.ParmChangeFederalIncomeTax) Else DataEntryFieldDefArray(intFF).FieldInitialValue = "" ' disable value
                DataEntryFieldDefArray(intFF).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(intFF).FieldEditTest = FIELDPERCENT
                '
                intFF = intFF + 1
                DataEntryFieldDefArray(intFF).FieldLabel = "Effective State Tax Rate:"
                If myObject.ParmChangeStateIncomeTax >= 0 Then DataEntryFieldDefArray(intFF).FieldInitialValue = FormatPercent(myObject.ParmChangeStateIncomeTax) Else DataEntryFieldDefArray(intFF).FieldInitialValue = "" ' disable value
                DataEntryFieldDefArray(intFF).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(intFF).FieldEditTest = FIELDPERCENT
                '
                If bAllowAccountType Then ' allow detail specified
                    intFF = intFF + 1
                    DataEntryFieldDefArray(intFF).FieldLabel = "Capital Gains Tax Rate:"
                    If myObject.ParmChangeCapitalGainsTax >= 0 Then DataEntryFieldDefArray(intFF).FieldInitialValue = FormatPercent(myObject.ParmChangeCapitalGainsTax) Else DataEntryFieldDefArray(intFF).FieldInitialValue = "" ' disable value
                    DataEntryFieldDefArray(intFF).FieldType = FIELDTYPEPERCENT
                    DataEntryFieldDefArray(intFF).FieldEditTest = FIELDPERCENT
                Else
                    ' Keeps capital gains tax disabled when its field is not shown, so an earlier
                    ' value cannot stay active unseen.
                    myObject.ParmChangeCapitalGainsTax = -1 ' same that the disable value. 
                End If
                'Here, we always create this control... so that the control index count is well done.
                intFF = intFF + 1
                ' Created on every path, so the Description and Disabled slots have a fixed
                ' position relative to the fields above them.
                DataEntryFieldDefArray(intFF).FieldAsInteger = 1
                DataEntryFieldDefArray(intFF).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(intFF).FieldEditTest = FIELDNONE
                '
                intFF = intFF + 1
                DataEntryFieldDefArray(intFF).FieldLabel = "Description:"
                DataEntryFieldDefArray(intFF).FieldInitialValue = myObject.Description
                DataEntryFieldDefArray(intFF).FieldType = FIELDTYPEDESCRIPTION
                DataEntryFieldDefArray(intFF).FieldEditTest = FIELDTEXT
                '
                intFF = intFF + 1
                DataEntryFieldDefArray(intFF).FieldLabel = "Disabled:"
                DataEntryFieldDefArray(intFF).FieldInitialValue = CStr(myObject.IgnoreNow)
                DataEntryFieldDefArray(intFF).FieldType = FIELDTYPECHECK
                DataEntryFieldDefArray(intFF).FieldEditTest = FIELDCHECK
                ReDim Preserve DataEntryFieldDefArray(intFF)

                ' The array was trimmed just above to the last defined slot, so its length is the
                ' field count for this asset type.
                intLastY = LayOutControls(Panel2, intTopMargin, DataEntryFieldDefArray)
                '============= BUTTON TO ENABLE ====================================================================================================
                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = False
                ' Only plan-wide changes reach page 2. For every other parent the page 2 values
                ' are reset to -1 here, because nothing could show or edit them.
                If myObject.Parent.Parent.ObjectType = "params" Then
                    MoreToolStripButton.Enabled = True
                Else
                    MoreToolStripButton.Enabled = False
                    myObject.ParmChangeInflationRate = -1
                    myObject.ParmChangeLivingExpenseSpecified = -1
                    myObject.ParmChangeLivingExpenseChangeFactor = -1
                    myObject.ParmChangeIndividualYearlyGiftTaxExclusion = -1
                End If

                ToolStrip1.Enabled = True
                NextStep = DataEntryStep.ProcessResponse1
                DataEntryForParameterChange = DataEntryAction.WaitForButton ' Next Action will be to wait for cancel, back or ok click
                '
            Case DataEntryStep.ProcessResponse1
                '============= Process Response to Status Screen.
                Select Case DataEntryActionCode
                    '
                    Case DataEntryAction.CANCELBUTTON ' cancel
                        DataEntryForParameterChange = DataEntryAction.Cancelled
                        '========================================================================================================================
                        '
                    Case DataEntryAction.MOREBUTTON, DataEntryAction.FINISHBUTTON ' process if Finished or moving on to next screen in definition

                        bReturnOK = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)
                        '
                        If bReturnOK = False Then

                            NextStep = DataEntryStep.ProcessResponse1 ' need to redo data entry screen
                            DataEntryForParameterChange = DataEntryAction.WaitForButton ' Next Action will be to wait for cancel, back or ok click
                        Else
                            intFF = 0 ' set first control
                            ' Page values are copied into myObject before moving on. This is why
                            ' Back from page 2 rebuilds page 1 from myObject and still shows these
                            ' entries.
                            myObject.ParmChangeEffectiveYear = DataEntryFieldDefArray(intFF).FieldAsInteger
                            If bAllowAccountType Then ' account type //
                                intFF = intFF + 1
                                myObject.ParmChangeEarningsRate = DataEntryFieldDefArray(intFF).FieldAsSingle
                            End If
                            intFF = intFF + 1
                            myObject.ParmChangeFederalIncomeTax = DataEntryFieldDefArray(intFF).FieldAsSingle
                            intFF = intFF + 1
                            myObject.ParmChangeStateIncomeTax = DataEntryFieldDefArray(intFF).FieldAsSingle
                            If bAllowAccountType Then ' asset type
                                intFF = intFF + 1
                                myObject.ParmChangeCapitalGainsTax = DataEntryFieldDefArray(intFF).FieldAsSingle
                            End If
                            ' Slot 5 (or 3 without the earnings and capital gains fields) is the
                            ' spacer that is always added after the tax rates, so it is skipped
                            ' here. The read-back order must match the layout order in SetupPage1
                            ' exactly, or values land in the wrong properties.
                            intFF = intFF + 1
                            intFF = intFF + 1
                            myObject.Description = DataEntryFieldDefArray(intFF).FieldAsString
                            '
                            intFF = intFF + 1
                            myObject.IgnoreNow = DataEntryFieldDefArray(intFF).FieldAsBoolean
                            '
                            ' Check for any obvious Data Errors before continuing
                            '  -- errors reported should be impossible from the dataentry screen...
                            '  -- this is just a sanity check if the data structures are changed down the road.
                            '
                            Select Case DataEntryActionCode
                                Case DataEntryAction.FINISHBUTTON ' finish
                                    ' A True result keeps the page open for correction. Only False
                                    ' finishes. The values read above are already written to
                                    ' myObject in both cases.
                                    bReturnOK = ParameterChangeDataError(myObject, False)
                                    If bReturnOK Then
                                        NextStep = DataEntryStep.ProcessResponse1
                                        DataEntryForParameterChange = DataEntryAction.WaitForButton ' Next Action will be to wait for cancel, back or ok click
                                    Else
                                        DataEntryForParameterChange = DataEntryAction.Finished
                                    End If
                                    '
                                Case DataEntryAction.MOREBUTTON ' next
                                    ' Next is only reachable when the More button was enabled,
                                    ' which happens only for plan-wide changes.
                                    NextStep = DataEntryStep.SetupPage2
                                    DataEntryForParameterChange = DataEntryAction.Recursive
                                    '
                            End Select

                        End If
                        '=========================================================================================================================
                End Select ' DataEntryActionCode
                '
            Case DataEntryStep.SetupPage2
                ' Page 1's controls must be removed first, or the page 2 fields would be laid out
                ' on top of them.
                RemoveDataEntryControls(Panel1)
                '=================  MESSAGE BOX  ==========================================================================================
                intTopMargin = 20 ' Modify this value if we need space on top for something
                strMsg = ""
                strMsg = strMsg & "The parameters entered on this page are"
                strMsg = strMsg & " GLOBALLY used during the calculation of the plan results."
                strMsg = strMsg & vbCrLf & vbCrLf
                strMsg = strMsg & " All the parameter changes are optional. Enter data only for the parameters you desire to change."
                strMsg = strMsg & vbCrLf & vbCrLf
                '======================= CREATE LABEL ==================================================================================
                ' Start a label on left margin
                LabelPrompt = CreateLabel(Panel1, strMsg, intTopMargin, 30, Panel1.Width - (2 * 30), ContentAlignment.TopLeft)
                intLastY = LabelPrompt.Height
                ' Create the Form Panel2
                Panel2 = CreatePanel2(Panel1, LabelPrompt)
                '======================= END CREATE PANEL2 ==========================================================================
                intTopMargin = 7
                ReDim DataEntryFieldDefArray(50)
                intFF = 0 ' starting field 
                '======================= DEFINE FIELDS =================================================================================================
                DataEntryFieldDefArray(intFF).FieldLabel = "Cost Of Living Adjustment Percentage:" & vbCrLf & "     (Inflation Rate)"
                If myObject.ParmChangeInflationRate >= 0 Then DataEntryFieldDefArray(intFF).FieldInitialValue = FormatPercent(myObject.ParmChangeInflationRate) Else DataEntryFieldDefArray(intFF).FieldInitialValue = "" ' disable value
                DataEntryFieldDefArray(intFF).FieldType = FIELDTYPEPERCENT ' allow empty string (percent disabled)
                DataEntryFieldDefArray(intFF).FieldEditTest = FIELDPERCENT
                '
                'Here, we always create this control... so that the control index count is well done.
                intFF = intFF + 1
                DataEntryFieldDefArray(intFF).FieldAsInteger = 1
                DataEntryFieldDefArray(intFF).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(intFF).FieldEditTest = FIELDNONE
                '
                intFF = intFF + 1
                DataEntryFieldDefArray(intFF).FieldLabel = "Change Living Expenses By This Amount:" & vbCrLf _
                                                            & "(Use A Change Value, Like +/- 10,000)"
                ' Negative amounts are valid here, so only exactly -1 counts as "not set". A
                ' positive amount gets an explicit "+" (5000 shows as "+5,000"). A stored 0
                ' matches neither branch, so the box stays empty.
                If myObject.ParmChangeLivingExpenseSpecified <> -1 Then
                    If myObject.ParmChangeLivingExpenseSpecified > 0 Then
                        DataEntryFieldDefArray(intFF).FieldInitialValue = "+" & FormatDollars(myObject.ParmChangeLivingExpenseSpecified, "###,###,###,##0")
                    ElseIf myObject.ParmChangeLivingExpenseSpecified < 0 Then
                        DataEntryFieldDefArray(intFF).FieldInitialValue = FormatDollars(myObject.ParmChangeLivingExpenseSpecified, "###,###,###,##0")
                    End If
                Else
                    DataEntryFieldDefArray(intFF).FieldInitialValue = "" ' disable value
                End If
                DataEntryFieldDefArray(intFF).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(intFF).FieldEditTest = FIELDMONEYPLUSMINUS ' allow negative value for this one.
                '
                intFF = intFF + 1
                DataEntryFieldDefArray(intFF).FieldLabel = "Change Living Expenses By This Factor:" & vbCrLf _
                                                            & "(Use A Percentage, Like -10% Or +5%)"
                ' The factor is stored as a multiplier and shown as a change from 1. For example,
                ' 1.10 shows as 10% and 0.90 shows as "-" followed by 10%. Any negative multiplier
                ' counts as "not set".
                If myObject.ParmChangeLivingExpenseChangeFactor >= 0 Then
                    If myObject.ParmChangeLivingExpenseChangeFactor >= 1 Then
                        DataEntryFieldDefArray(intFF).FieldInitialValue = FormatPercent(myObject.ParmChangeLivingExpenseChangeFactor - 1)
                    Else
                        DataEntryFieldDefArray(intFF).FieldInitialValue = "-" & FormatPercent(1 - myObject.ParmChangeLivingExpenseChangeFactor)
                    End If
                Else
                    DataEntryFieldDefArray(intFF).FieldInitialValue = "" ' disable value
                End If
                DataEntryFieldDefArray(intFF).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(intFF).FieldEditTest = FIELDPERCENTPLUSMINUS ' allow positive or negative percentages
                '
                'Here, we always create this control... so that the control index count is well done.
                intFF = intFF + 1
                DataEntryFieldDefArray(intFF).FieldAsInteger = 1
                DataEntryFieldDefArray(intFF).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(intFF).FieldEditTest = FIELDNONE
                '
                intFF = intFF + 1
                DataEntryFieldDefArray(intFF).FieldLabel = "Individual Yearly Gift Tax Exclusion:"
                If myObject.ParmChangeIndividualYearlyGiftTaxExclusion >= 0 Then DataEntryFieldDefArray(intFF).FieldInitialValue = FormatDollars(myObject.ParmChangeIndividualYearlyGiftTaxExclusion, "###,###,###,##0") Else DataEntryFieldDefArray(intFF).FieldInitialValue = "" ' disable value
                DataEntryFieldDefArray(intFF).FieldType = FIELDTYPENUMBER ' allow empty string (dollars disabled)
                DataEntryFieldDefArray(intFF).FieldEditTest = FIELDPARMCHANGEMONEY
                '
                ReDim Preserve DataEntryFieldDefArray(intFF)

                ' Control order follows the array order, and the spacers in slots 1 and 4 are what
                ' the read-back below skips.
                intLastY = LayOutControls(Panel2, intTopMargin, DataEntryFieldDefArray)
                '============= BUTTON TO ENABLE ====================================================================================================
                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = False
                ToolStrip1.Enabled = True
                NextStep = DataEntryStep.ProcessResponse2
                DataEntryForParameterChange = DataEntryAction.WaitForButton ' Next Action will be to wait for cancel, back or ok click
                '
            Case DataEntryStep.ProcessResponse2
                '============= Process Response to Status Screen.
                Select Case DataEntryActionCode
                    '
                    Case DataEntryAction.CANCELBUTTON ' cancel
                        DataEntryForParameterChange = DataEntryAction.Cancelled
                        '========================================================================================================================
                        '
                    Case DataEntryAction.BACKBUTTON ' back
                        ' Page 1 is rebuilt from myObject. Page 2's values are not read here, so
                        ' unsaved edits on page 2 are dropped.
                        NextStep = DataEntryStep.SetupPage1
                        DataEntryForParameterChange = DataEntryAction.Recursive
                        '========================================================================================================================
                        '
                    Case DataEntryAction.MOREBUTTON, DataEntryAction.FINISHBUTTON ' process if Finished or moving on to next screen in definition

                        bReturnOK = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)
                        '
                        If bReturnOK = False Then
                            ' As on page 1, a failed check keeps the page and its entries, and
                            ' waits for the next button.
                            NextStep = DataEntryStep.ProcessResponse2 ' need to redo data entry screen
                            DataEntryForParameterChange = DataEntryAction.WaitForButton ' Next Action will be to wait for cancel, back or ok click
                        Else
                            intFF = 0 ' set first control
                            myObject.ParmChangeInflationRate = DataEntryFieldDefArray(intFF).FieldAsSingle
                            '
                            intFF = intFF + 1
                            intFF = intFF + 1
                            myObject.ParmChangeLivingExpenseSpecified = DataEntryFieldDefArray(intFF).FieldAsCurrency
                            '
                            intFF = intFF + 1
                            myObject.ParmChangeLivingExpenseChangeFactor = DataEntryFieldDefArray(intFF).FieldAsSingle
                            '
                            intFF = intFF + 1
                            intFF = intFF + 1
                            myObject.ParmChangeIndividualYearlyGiftTaxExclusion = DataEntryFieldDefArray(intFF).FieldAsCurrency

                            '
                            ' Check for any obvious Data Errors before continuing
                            '  -- errors reported should be impossible from the dataentry screen...
                            '  -- this is just a sanity check if the data structures are changed down the road.
                            '
                            Select Case DataEntryActionCode
                                Case DataEntryAction.FINISHBUTTON ' finish
                                    ' Same rule as on page 1: True keeps page 2 open, False
                                    ' finishes.
                                    bReturnOK = ParameterChangeDataError(myObject, False)
                                    If bReturnOK Then
                                        NextStep = DataEntryStep.ProcessResponse2
                                        DataEntryForParameterChange = DataEntryAction.WaitForButton ' Next Action will be to wait for cancel, back or ok click
                                    Else
                                        DataEntryForParameterChange = DataEntryAction.Finished
                                    End If

                                Case DataEntryAction.MOREBUTTON ' next
                                    NextStep = DataEntryStep.SetupPage3
                                    DataEntryForParameterChange = DataEntryAction.Recursive
                                    '
                            End Select
                        End If
                        '=========================================================================================================================
                End Select ' DataEntryActionCode


        End Select

    End Function
#End Region

End Class
