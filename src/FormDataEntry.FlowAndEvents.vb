' Runs a multi-page data entry wizard as a state machine kept in the shared fields NextStep and
' DataEntryActionCode. Each toolbar click handler only records which button was pressed and calls
' ButtonClickErrorTrap, which runs DataEntryDialog and turns any exception into a message box.
' DataEntryForXXXXX reads NextStep to either build a page or judge the button pressed on it, then
' returns an action telling its caller to wait for input, run the next step at once, or exit.
' Text-change handlers set SomeFieldChanged and keep paired Monte Carlo variance boxes in step,
' while the grid handlers keep DataGridView2 fitted and unselected.
Option Strict On
Option Explicit On

Partial Friend Class FormDataEntry
	Inherits System.Windows.Forms.Form

#Region "Data Entry Form Variables and Enumerations"

	''' <summary>
	''' Several members are aliases with the same value as another member, so CLOSECANCELED equals
	''' CANCELLED (6) and NEXTPAGEREADY equals WAITFORBUTTON (11); code that compares these values
	''' cannot tell an alias from its base name.
	''' </summary>
	Private Enum DataEntryAction				'decides flow through the data entry event procedures.
		NOACTION = 1
		CANCELBUTTON = 2
		BACKBUTTON = 3
		MOREBUTTON = 4	'Used by Next button and Finish button.
		FINISHBUTTON = 5
		CANCELLED = 6					' "Exit Ok"
		FINISHED = 7					' "Exit Ok"
		RECURSIVE = 8					' Handle the next step recursively
		APPLYRANKS = 9
		DEFAULTRANKS = 10
		WAITFORBUTTON = 11
		CLOSECANCELED = CANCELLED
		CLOSEFORECASTER = FINISHED
		BACKUP1PAGE = RECURSIVE
		NEXTPAGEREADY = WAITFORBUTTON
		WAITFORINPUT = WAITFORBUTTON
		UNAVAILABLE = NOACTION
		MOREEDITSNEEDED = MOREBUTTON
	End Enum

	''' <summary>
	''' The tens digit is the page and the units digit the phase: 1 builds the page and 3 handles
	''' its response, so page 2 is 21 and 23. STARTDATAENTRY, PROCESSINPUT0 and PAYOUTINSTRUCTIONS
	''' all equal 11 and so mean the page 1 setup.
	''' </summary>
	Private Enum DataEntryStep					'identifies which page of data entry we want to show
		SETUPPAGE1 = 11
		STARTDATAENTRY = SETUPPAGE1
		PROCESSINPUT0 = SETUPPAGE1
		PAYOUTINSTRUCTIONS = SETUPPAGE1
		PROCESSRESPONSE1 = 13
		SETUPPAGE2 = 21
		PROCESSRESPONSE2 = 23
		SETUPPAGE3 = 31
		PROCESSRESPONSE3 = 33
		SETUPPAGE4 = 41
		PROCESSRESPONSE4 = 43
		SETUPPAGE5 = 51
		PROCESSRESPONSE5 = 53
		SETUPPAGE6 = 61
		PROCESSRESPONSE6 = 63
		SETUPPAGE7 = 71
		PROCESSRESPONSE7 = 73
		SETUPPAGE8 = 81
		PROCESSRESPONSE8 = 83
		SETUPPAGE9 = 91
		PROCESSRESPONSE9 = 93
		SETUPMONTECARLOPAGE = 111
		PROCESSMONTECARLORESPONSE = 112
		SETUPDECISIONRULESPAGE = 121
		PROCESSDECISIONRULESRESPONSE = 123
	End Enum

	''' <summary>
	''' Returns the action for the current NextStep. If NextStep, or the button code inside a
	''' response case, matches no case here, Response keeps its default of 0, which is not a named
	''' action.
	''' </summary>
	Private Function DataEntryForXXXXX() As DataEntryAction
		Dim ErrorFound, ErrorContinue As Boolean
		Dim Value As String
		Dim Response As DataEntryAction
		Dim LabelTop, NextTop, LastTop As Integer
		Dim LastNumberOfFields As Integer

		' NextStep lasts between calls: each setup case sets it to its own response step and
		' returns WAITFORBUTTON, so the next button click is handled by that response case.
		Select Case NextStep

			Case DataEntryStep.SETUPPAGE1
				DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpSummary1
				Me.Text = "Forecaster Data Entry - xxxxxxx Data"
				' Len of Nothing is 0 in Visual Basic, so a missing title also counts as an empty
				' form.
				If Len(myObject.Title) = 0 Then
					InitialEmptyForm = True
				Else
					InitialEmptyForm = False
				End If
				' The old page's controls are removed first so the new page does not draw on top
				' of the previous one.
				RemoveDataEntryControls(Me.Panel1)
				LabelTop = 20
				Value = ""
				' The prompt label starts 20 down and 30 in, with width Panel1.Width - 60 to leave
				' a 30-pixel margin on each side.
				LabelPrompt = CreateLabel(Panel1, Value, LabelTop, 30, Panel1.Width - 60, System.Drawing.ContentAlignment.TopLeft)
				LastTop = LabelPrompt.Height
				' Field controls go into Panel2, which is created from the prompt label, and are
				' laid out from 7 pixels down.
				Panel2 = CreatePanel2(Panel1, LabelPrompt)
				NextTop = 7
				' LastNumberOfFields is a local that is never assigned, so it is 0 and this keeps
				' only element 0 of DataEntryFieldDefArray before layout.
				ReDim Preserve Me.DataEntryFieldDefArray(LastNumberOfFields)
				LastTop = LayOutControls(Panel2, NextTop, Me.DataEntryFieldDefArray)
				Me.FinishToolStripButton.Enabled = True
				Me.CancelToolStripButton.Enabled = True
				' Back is disabled on page 1 because there is no earlier page to go to.
				Me.BackToolStripButton.Enabled = False
				Me.MoreToolStripButton.Enabled = True
				Me.ToolStrip1.Enabled = True
				NextStep = DataEntryStep.PROCESSRESPONSE1
				Response = DataEntryAction.WAITFORBUTTON

			' Only Cancel, More and Finish are handled here; any other code, such as BACKBUTTON,
			' leaves Response at its default.
			Case DataEntryStep.PROCESSRESPONSE1
				Select Case DataEntryActionCode
					Case DataEntryAction.CANCELBUTTON
						Response = DataEntryAction.CANCELLED
					Case DataEntryAction.MOREBUTTON, DataEntryAction.FINISHBUTTON
						' When TestDataEntered returns False, NextStep stays on this response step
						' and the form waits, so the user stays on the page to fix the input.
						ErrorContinue = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)
						If Not ErrorContinue Then
							NextStep = DataEntryStep.PROCESSRESPONSE1
							Response = DataEntryAction.WAITFORBUTTON
						Else
							' The same button code is read again so that More and Finish can share
							' the check above and then part ways.
							Select Case DataEntryActionCode
								Case DataEntryAction.FINISHBUTTON
									Response = DataEntryAction.FINISHED
								Case DataEntryAction.MOREBUTTON
									NextStep = DataEntryStep.SETUPPAGE2
									' RECURSIVE tells the caller to run the new NextStep at once
									' instead of waiting for another click.
									Response = DataEntryAction.RECURSIVE
							End Select
						End If
				End Select

			' Pages 2 to 4 build their layout the same way as page 1, but they keep the help text
			' and window title and they enable Back.
			Case DataEntryStep.SETUPPAGE2
				RemoveDataEntryControls(Me.Panel1)
				LabelTop = 20
				Value = ""
				LabelPrompt = CreateLabel(Panel1, Value, LabelTop, 30, Panel1.Width - 60, System.Drawing.ContentAlignment.TopLeft)
				LastTop = LabelPrompt.Height
				Panel2 = CreatePanel2(Panel1, LabelPrompt)
				NextTop = 7
				ReDim Preserve Me.DataEntryFieldDefArray(LastNumberOfFields)
				LastTop = LayOutControls(Panel2, NextTop, Me.DataEntryFieldDefArray)
				Me.FinishToolStripButton.Enabled = True
				Me.CancelToolStripButton.Enabled = True
				Me.BackToolStripButton.Enabled = True
				Me.MoreToolStripButton.Enabled = True
				Me.ToolStrip1.Enabled = True
				NextStep = DataEntryStep.PROCESSRESPONSE2
				Response = DataEntryAction.WAITFORBUTTON

			Case DataEntryStep.PROCESSRESPONSE2
				Select Case DataEntryActionCode
					Case DataEntryAction.CANCELBUTTON
						Response = DataEntryAction.CANCELLED
					Case DataEntryAction.BACKBUTTON
						' Back goes straight to the previous page's setup without running
						' TestDataEntered on the current page.
						NextStep = DataEntryStep.SETUPPAGE1
						Response = DataEntryAction.RECURSIVE
					Case DataEntryAction.MOREBUTTON, DataEntryAction.FINISHBUTTON
						ErrorContinue = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)
						If Not ErrorContinue Then
							NextStep = DataEntryStep.PROCESSRESPONSE2
							Response = DataEntryAction.WAITFORBUTTON
						Else
							Select Case DataEntryActionCode
								Case DataEntryAction.FINISHBUTTON
									Response = DataEntryAction.FINISHED
								Case DataEntryAction.MOREBUTTON
									NextStep = DataEntryStep.SETUPPAGE3
									Response = DataEntryAction.RECURSIVE
							End Select
						End If
				End Select

			Case DataEntryStep.SETUPPAGE3
				RemoveDataEntryControls(Me.Panel1)
				LabelTop = 20
				Value = ""
				LabelPrompt = CreateLabel(Panel1, Value, LabelTop, 30, Panel1.Width - 60, System.Drawing.ContentAlignment.TopLeft)
				LastTop = LabelPrompt.Height
				Panel2 = CreatePanel2(Panel1, LabelPrompt)
				NextTop = 7
				ReDim Preserve Me.DataEntryFieldDefArray(LastNumberOfFields)
				LastTop = LayOutControls(Panel2, NextTop, Me.DataEntryFieldDefArray)
				Me.FinishToolStripButton.Enabled = True
				Me.CancelToolStripButton.Enabled = True
				Me.BackToolStripButton.Enabled = True
				Me.MoreToolStripButton.Enabled = True
				Me.ToolStrip1.Enabled = True
				NextStep = DataEntryStep.PROCESSRESPONSE3
				Response = DataEntryAction.WAITFORBUTTON

			Case DataEntryStep.PROCESSRESPONSE3
				Select Case DataEntryActionCode
					Case DataEntryAction.CANCELBUTTON
						Response = DataEntryAction.CANCELLED
					Case DataEntryAction.BACKBUTTON
						NextStep = DataEntryStep.SETUPPAGE2
						Response = DataEntryAction.RECURSIVE
					Case DataEntryAction.MOREBUTTON, DataEntryAction.FINISHBUTTON
						ErrorContinue = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)
						If Not ErrorContinue Then
							NextStep = DataEntryStep.PROCESSRESPONSE3
							Response = DataEntryAction.WAITFORBUTTON
						Else
							Select Case DataEntryActionCode
								Case DataEntryAction.FINISHBUTTON
									Response = DataEntryAction.FINISHED
								Case DataEntryAction.MOREBUTTON
									NextStep = DataEntryStep.SETUPPAGE4
									Response = DataEntryAction.RECURSIVE
							End Select
						End If
				End Select

			Case DataEntryStep.SETUPPAGE4
				RemoveDataEntryControls(Me.Panel1)
				LabelTop = 20
				Value = ""
				LabelPrompt = CreateLabel(Panel1, Value, LabelTop, 30, Panel1.Width - 60, System.Drawing.ContentAlignment.TopLeft)
				LastTop = LabelPrompt.Height
				Panel2 = CreatePanel2(Panel1, LabelPrompt)
				NextTop = 7
				ReDim Preserve Me.DataEntryFieldDefArray(LastNumberOfFields)
				LastTop = LayOutControls(Panel2, NextTop, Me.DataEntryFieldDefArray)
				Me.FinishToolStripButton.Enabled = True
				Me.CancelToolStripButton.Enabled = True
				Me.BackToolStripButton.Enabled = True
				' Page 4 is the last page, so More is disabled and only Finish, Back or Cancel
				' remain.
				Me.MoreToolStripButton.Enabled = False
				Me.ToolStrip1.Enabled = True
				NextStep = DataEntryStep.PROCESSRESPONSE4
				Response = DataEntryAction.WAITFORBUTTON

			Case DataEntryStep.PROCESSRESPONSE4
				Select Case DataEntryActionCode
					Case DataEntryAction.CANCELBUTTON
						Response = DataEntryAction.CANCELLED
					Case DataEntryAction.BACKBUTTON
						NextStep = DataEntryStep.SETUPPAGE3
						Response = DataEntryAction.RECURSIVE
					Case DataEntryAction.MOREBUTTON, DataEntryAction.FINISHBUTTON
						ErrorContinue = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)
						If Not ErrorContinue Then
							NextStep = DataEntryStep.PROCESSRESPONSE4
							Response = DataEntryAction.WAITFORBUTTON
						Else
							Select Case DataEntryActionCode
								Case DataEntryAction.FINISHBUTTON
									Response = DataEntryAction.FINISHED
								Case DataEntryAction.MOREBUTTON
									Response = DataEntryAction.RECURSIVE
							End Select
						End If
				End Select

		End Select

		Return Response
	End Function

#End Region

	''' <summary>
	''' This second Cancel button records the same action as CancelToolStripButton but does not send
	''' the mouse-leave message first.
	''' </summary>
	Private Sub CancelToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelToolStripButton2.Click
		DataEntryActionCode = DataEntryAction.CANCELBUTTON
		ButtonClickErrorTrap()
	End Sub
	Private Sub CancelToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelToolStripButton.Click
		' Cancel, Finish, Monte Carlo and Decision Rules send a mouse-leave message to ToolStrip1
		' before acting, while Back, More and the rank buttons do not.
		SendMouseLeaveMessage(Me.ToolStrip1)
		DataEntryActionCode = DataEntryAction.CANCELBUTTON
		ButtonClickErrorTrap()
	End Sub
	Private Sub BackToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackToolStripButton.Click
		DataEntryActionCode = DataEntryAction.BACKBUTTON
		ButtonClickErrorTrap()
	End Sub
	Private Sub MoreToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MoreToolStripButton.Click
		DataEntryActionCode = DataEntryAction.MOREBUTTON
		ButtonClickErrorTrap()
	End Sub
	Private Sub FinishToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FinishToolStripButton.Click
		SendMouseLeaveMessage(Me.ToolStrip1)
		DataEntryActionCode = DataEntryAction.FINISHBUTTON
		ButtonClickErrorTrap()
	End Sub
	''' <summary>
	''' APPLYRANKS and DEFAULTRANKS are not handled by any case in DataEntryForXXXXX.
	''' </summary>
	Private Sub AssignSequenceToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AssignSequenceToolStripButton.Click
		DataEntryActionCode = DataEntryAction.APPLYRANKS
		ButtonClickErrorTrap()
	End Sub
	Private Sub DefaultSequenceToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DefaultSequenceToolStripButton.Click
		DataEntryActionCode = DataEntryAction.DEFAULTRANKS
		ButtonClickErrorTrap()
	End Sub
	Private Sub MonteCarloToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MonteCarloToolStripButton.Click
		SendMouseLeaveMessage(Me.ToolStrip1)
		' Monte Carlo and Decision Rules both record FINISHBUTTON, so the page flow treats them
		' exactly like Finish.
		DataEntryActionCode = DataEntryAction.FINISHBUTTON
		ButtonClickErrorTrap()
	End Sub
	Private Sub DecisionRulesToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DecisionRulesToolStripButton.Click
		SendMouseLeaveMessage(Me.ToolStrip1)
		DataEntryActionCode = DataEntryAction.FINISHBUTTON
		ButtonClickErrorTrap()
	End Sub


	''' <summary>
	''' Catch clauses are tried in order, so ForecasterException is handled before the broader
	''' ApplicationException and Exception branches. Only the two broader branches publish through
	''' ExceptionManager, and they add "1." or "2." to the message to show which branch caught it.
	''' </summary>
	Private Sub ButtonClickErrorTrap()
		Try
			DataEntryDialog()
		Catch ex As ForecasterException
			Dim Msg As String = ex.Message()
			If ex.InnerException IsNot Nothing Then
				' Puts the inner message first, so inner "Bad value" with outer "Save failed" is
				' shown as "Bad value", a line break, then "Save failed".
				Msg = ex.InnerException.Message() & ControlChars.CrLf & Msg
			End If
			MyMsgBox(Msg, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
		Catch ex As ApplicationException
			ExceptionManager.Publish(ex)
			MyMsgBox(ex.Message() & ControlChars.CrLf + ControlChars.CrLf & "1. ButtonClickErrorTrap", _
				MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
		Catch ex As Exception
			ExceptionManager.Publish(ex)
			MyMsgBox(ex.Message() & ControlChars.CrLf + ControlChars.CrLf & "2. ButtonClickErrorTrap", _
				MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
		End Try
	End Sub

	Private Sub McsCOLA68variance_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles McsCOLA68variance.TextChanged
		' While IgnoreChangeEvent is True, an edit neither sets SomeFieldChanged nor syncs the
		' paired box.
		If IgnoreChangeEvent Then Return
		SomeFieldChanged = True
		' The 68 handler passes the 95 box first with factor 2.0, and the 95 handler passes the
		' reverse pair with 0.5. The two factors are reciprocals, so a change in either direction
		' scales by the inverse of the other.
		SyncNumerics(McsCOLA95variance, McsCOLA68variance, 2.0D)
	End Sub

	Private Sub McsCOLA95variance_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles McsCOLA95variance.TextChanged
		If IgnoreChangeEvent Then Return
		SomeFieldChanged = True

		SyncNumerics(McsCOLA68variance, McsCOLA95variance, 0.5D)
	End Sub

	Private Sub McsCOLAmean_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles McsCOLAmean.TextChanged
		If IgnoreChangeEvent Then Return
		SomeFieldChanged = True
		' The mean passes the same box as both arguments with factor 1.0.
		SyncNumerics(McsCOLAmean, McsCOLAmean, 1.0D)
	End Sub

	Private Sub McsExpensebudget_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles McsExpensebudget.TextChanged
		' Unlike the variance and mean boxes, this handler does not check IgnoreChangeEvent, so it
		' sets SomeFieldChanged on every change.
		SomeFieldChanged = True
	End Sub

	Private Sub McsROI68variance_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles McsROI68variance.TextChanged
		If IgnoreChangeEvent Then Return
		SomeFieldChanged = True
		SyncNumerics(McsROI95variance, McsROI68variance, 2.0D)
	End Sub

	Private Sub McsROI95variance_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles McsROI95variance.TextChanged
		If IgnoreChangeEvent Then Return
		SomeFieldChanged = True
		SyncNumerics(McsROI68variance, McsROI95variance, 0.5D)
	End Sub

	Private Sub McsROImean_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles McsROImean.TextChanged
		If IgnoreChangeEvent Then Return
		SomeFieldChanged = True
		SyncNumerics(McsROImean, McsROImean, 1.0D)
	End Sub

	Private Sub McsSeed_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles McsSeed.TextChanged

		SomeFieldChanged = True
	End Sub

	Private Sub McsTrials_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles McsTrials.TextChanged
		SomeFieldChanged = True
		Dim time As String
		' An empty estimate clears the run-time label instead of showing "About " with nothing
		' after it.
		time = EstimatedSimulationRunTimeLength(Me.McsTrials.Text)
		If Len(time) > 0 Then
			McsRunTime.Text = "About " & time
		Else
			McsRunTime.Text = ""
		End If
	End Sub

	''' <summary>
	''' There is no Handles clause, so this runs only when it is attached with AddHandler.
	''' </summary>
	Private Sub WithdrawalRulesProfile_RadioButtonClicked(ByVal sender As System.Object, ByVal e As System.EventArgs)
		If IgnoreChangeEvent Then Return
		ConfigureWithdrawalParameters(False, False)
	End Sub

	Private Sub ButtonReset_Clicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonReset.Click
		' Reset differs from a radio-button click only in the second argument, which is True here.
		ConfigureWithdrawalParameters(False, True)
	End Sub

	Private Sub WithdrawalRulesProfile_CheckBoxChecked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxFreezingEnabled.CheckedChanged, CheckBoxProsperityEnabled.CheckedChanged, CheckBoxPreservationEnabled.CheckedChanged
		ConfigureWithdrawalParameterTextBoxes()
	End Sub

	Private Sub RichTextBox1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DataEntryRichTextBox.SelectionChanged
		' Setting the selection length to zero on every change keeps any text in the help box from
		' showing as highlighted.
		DataEntryRichTextBox.SelectionLength = 0
	End Sub

	Private Sub DataGridView2_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles DataGridView2.ColumnWidthChanged
		' Column resizing is skipped while the form is minimized.
		If Me.WindowState = FormWindowState.Minimized Then Return
		DisplayManager.ResizeColWidths(DataGridView2)
	End Sub
	Private Sub DataGridView2_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView2.Resize
		If Me.WindowState = FormWindowState.Minimized Then Return
		DisplayManager.ResizeColWidths(DataGridView2)
	End Sub
	Private Sub DataGridView2_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView2.SelectionChanged
		' Clearing the selection on every change means no cell in DataGridView2 ever stays
		' selected.
		DataGridView2.ClearSelection()
	End Sub
	Private Sub EditToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditToolStripButton2.Click
		' Switches back to the first tab so the entries can be edited.
		TabControl1.SelectedTab = TabPage1
	End Sub

#Region " Windows Form Designer generated code "

#End Region

End Class
