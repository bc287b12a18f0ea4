Option Strict Off
Option Explicit On

Partial Friend Class FormDataEntry
    Inherits System.Windows.Forms.Form

#Region "PERSON"
    ''' <summary>
    ''' This runs once per wizard step. NextStep selects the step. The initial display builds the
    ''' page and returns WAITFORBUTTON, and the button response either loops on the same step or
    ''' returns CANCELLED or FINISHED.
    ''' </summary>
    Private Function DataEntryForPerson() As DataEntryAction
        Dim kx, JustTheNames, ButtonRows As Integer
        Dim MsgText As String
        Dim DataEntryOK As Boolean
        Select Case NextStep
            Case DataEntryStep.PROCESSINPUT0 'initial display
                Me.Text = "Forecaster Data Entry - Person Data"
                ' An empty name marks a new person. Dates and other defaults are then left blank
                ' instead of showing stored values.
                If Len(myObject.Title) = 0 Then
                    InitialEmptyForm = True
                    'Value unknown - so flag it as empty so defaults are blank
                    myObject.PrincipalCount = CountPrincipals()
                    ' For the first or second person on a new entry, the principal and source
                    ' boxes start checked. Later people default to unchecked.
                    If myObject.PrincipalCount < 2 Then
                        myObject.IsASpouse = True
                        myObject.IsASourceOfPayoutFunds = True
                    End If
                Else
                    InitialEmptyForm = False
                End If
                ' Cleared on every initial display, so returning to this page starts without owner
                ' details.
                myObject.OwnerDetailsObject = Nothing 'allows cycling with returns
                'first step
                RemoveDataEntryControls(Panel1)
                JustTheNames = 20 'allow room for the change dates button
                If myObject.PrincipalCount = 0 Then
                    MsgText = "Please identify a principal person of the forecast."
                    MsgText = MsgText & vbNewLine & vbNewLine
                    MsgText = MsgText & "A principal person is one whose accounts can be used as sources of yearly living expenses, and whose estate will be passed on to a spouse or other heirs."
                    DataEntryRichTextBox.Rtf = My.Resources.HelpPersons1
                ElseIf myObject.PrincipalCount = 1 Then
                    MsgText = "If there is a spouse, please identify the second principal person of the forecast. If there is no spouse, you may identify an heir or a beneficiary."
                    MsgText = MsgText & vbNewLine & vbNewLine
                    MsgText = MsgText & "A second principal person is one whose accounts also can be used as sources of yearly living expenses, and whose estate can be passed on to the other principal without estate taxes."
                    DataEntryRichTextBox.Rtf = My.Resources.HelpPersons1
                Else
                    MsgText = "Please identify another person involved in the forecast."
                    MsgText = MsgText & vbNewLine & vbNewLine
                    MsgText = MsgText & "You may identify an heir or a beneficiary."
                    DataEntryRichTextBox.Rtf = My.Resources.HelpPersons2
                End If
                MsgText = MsgText & vbNewLine
                LabelPrompt = CreateLabel(Panel1, MsgText, JustTheNames, 30, Panel1.Width - 60, ContentAlignment.TopLeft)
                kx = LabelPrompt.Height
                JustTheNames = JustTheNames + kx + 7
                'set anchor points for data entry controls
                Panel2 = CreatePanel2(Panel1, LabelPrompt)
                JustTheNames = 7
                ' Fifty slots are more than this page needs. At most nine entries (0 to 8) are
                ' filled before the array is trimmed to i.
                ReDim DataEntryFieldDefArray(50) 'make room for inputs
                Dim i As Integer
                i = 0 'always starts counting again for each page
                'set the start-up parameters for controls needed
                DataEntryFieldDefArray(i).FieldHasFocus = True
                With DataEntryFieldDefArray(i) 'Person's title
                    .FieldLabel = "Person's Name:"
                    .FieldInitialValue = myObject.Title
                    .FieldType = FIELDTYPETEXT 'string
                    .FieldEditTest = 151 'not empty, not too big, not a duplicate
                End With
                i = i + 1
                With DataEntryFieldDefArray(i) 'Birth Date
                    .FieldLabel = "Birth Date:"
                    If InitialEmptyForm = False Then
                        .FieldInitialValue = Format(myObject.BirthDate, "MMM d yyyy")
                    End If
                    .FieldType = FIELDTYPEDATE 'date
                    .FieldEditTest = 129 'date tests, create age from this
                End With
                i = i + 1
                With DataEntryFieldDefArray(i) 'Life Expectancy
                    .FieldLabel = "Age At End Of Life Expectancy:"
                    If myObject.LifeExpectancy >= 0 Then
                        ' The three-section format shows a positive age as is and zero as 85. For
                        ' example, 92 gives "92" and 0 gives "85". Negative values skip this and
                        ' leave the field blank.
                        .FieldInitialValue = Format(myObject.LifeExpectancy, "###;;85")
                    End If
                    .FieldType = FIELDTYPENUMBER 'integer
                    .FieldEditTest = 135 'integer range tests
                End With
                ' The principal, source, disabled and reduction questions are only asked while
                ' fewer than two principals exist.
                If myObject.PrincipalCount < 2 Then
                    'Convert principal status values to boolean values
                    i = i + 1
                    With DataEntryFieldDefArray(i) 'Is a spouse
                        .FieldLabel = "This Person Is A Principal:"
                        If myObject.IsASpouse = True Then
                            .FieldInitialValue = "True"
                        End If
                        .FieldType = FIELDTYPECHECK 'boolean
                        .FieldEditTest = FIELDCHECK 'checked or blank is acceptable
                    End With
                    i = i + 1
                    With DataEntryFieldDefArray(i) 'Is a source of funds
                        .FieldLabel = "Is A Source Of Expense Funds:"
                        If myObject.IsASourceOfPayoutFunds = True Then
                            .FieldInitialValue = "True"
                        End If
                        .FieldType = FIELDTYPECHECK 'boolean
                        .FieldEditTest = FIELDCHECK 'checked or blank is acceptable
                    End With
                    i = i + 1
                    With DataEntryFieldDefArray(i) 'Is disabled
                        .FieldLabel = "Is Totally And Permanently Disabled:"
                        If myObject.IsDisabled = True Then
                            .FieldInitialValue = "True"
                        End If
                        .FieldType = FIELDTYPECHECK 'boolean
                        .FieldEditTest = FIELDCHECK 'checked or blank is acceptable
                    End With
                    i = i + 1
                    With DataEntryFieldDefArray(i) 'Is a reduction percentage rate
                        .FieldLabel = "At Death, Reduce Total Retirement Expenses By This Percentage:"
                        ' A negative rate means no value has been set, so the field is shown empty
                        ' instead of as a percentage.
                        If myObject.ExpensesReductionRate >= 0D Then
                            .FieldInitialValue = ModuleSubRoutines.FormatPercent(myObject.ExpensesReductionRate) 'as a 2-place percentage
                        Else
                            .FieldInitialValue = ""
                        End If
                        .FieldType = FIELDTYPEPERCENT 'percent
                        .FieldEditTest = FIELDPERCENT 'percent is included
                    End With
                End If
                i = i + 1
                'Here is a place to put a picture of the person value (not yet functional)
                With DataEntryFieldDefArray(i) 'Picture
                    .FieldAsInteger = 1 'means the face
                    .FieldType = 9 'picture
                    .FieldEditTest = FIELDNONE 'no edit test
                End With
                i = i + 1 'Next is description of the person
                With DataEntryFieldDefArray(i)
                    .FieldLabel = "Description:"
                    .FieldInitialValue = myObject.Description
                    .FieldType = FIELDTYPEDESCRIPTION 'memo
                    .FieldEditTest = FIELDTEXT 'description not too big
                End With
                'Clear Preallocated Memory Not Needed
                ReDim Preserve DataEntryFieldDefArray(i)
                'now lay out the controls and in the process set up an array of handles to them
                ButtonRows = LayOutControls(Panel2, JustTheNames, DataEntryFieldDefArray)
                'enable these
                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = False
                MoreToolStripButton.Enabled = False
                ToolStrip1.Enabled = True
                NextStep = DataEntryStep.PROCESSRESPONSE1
                DataEntryForPerson = DataEntryAction.WAITFORBUTTON
            Case DataEntryStep.PROCESSRESPONSE1 'response to first step finish, cancel, more, back
                ' Only cancel (2) and finish (5) are handled here. Back and More are disabled on
                ' this page.
                Select Case DataEntryActionCode
                    Case DataEntryAction.CANCELBUTTON 'cancel button
                        DataEntryForPerson = DataEntryAction.CANCELLED
                    Case DataEntryAction.FINISHBUTTON 'finish button
                        DataEntryOK = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)
                        ' A failed test leaves the object untouched and keeps the same step, so
                        ' the user can correct the fields and press Finish again.
                        If DataEntryOK = False Then
                            'cycle back for more inputs
                            NextStep = DataEntryStep.PROCESSRESPONSE1
                            DataEntryForPerson = DataEntryAction.WAITFORBUTTON
                        Else
                            ' set object references with the input data
                            Dim i As Integer
                            i = 0 'always starts counting again for each page
                            myObject.Title = DataEntryFieldDefArray(i).FieldAsString
                            i = i + 1
                            myObject.BirthDate = DataEntryFieldDefArray(i).FieldAsDate
                            i = i + 1
                            myObject.LifeExpectancy = DataEntryFieldDefArray(i).FieldAsInteger
                            ' Must test the same condition as the layout block so the indexes line
                            ' up. PrincipalCount is only recomputed when the form opens with an
                            ' empty name, so it keeps the value the page was laid out with.
                            If myObject.PrincipalCount < 2 Then
                                'convert disabled, source and spouse codes to booleans by copying
                                i = i + 1
                                myObject.IsASpouse = DataEntryFieldDefArray(i).FieldAsBoolean
                                i = i + 1
                                myObject.IsASourceOfPayoutFunds = DataEntryFieldDefArray(i).FieldAsBoolean
                                i = i + 1
                                myObject.IsDisabled = DataEntryFieldDefArray(i).FieldAsBoolean
                                i = i + 1
                                myObject.ExpensesReductionRate = DataEntryFieldDefArray(i).FieldAsSingle
                            End If
                            ' Skips the picture entry at this index. The read-back order must
                            ' match the layout order: name, birth date, life expectancy, then four
                            ' principal fields only while PrincipalCount < 2, then picture and
                            ' description.
                            i = i + 1 'skip the name icon for now
                            i = i + 1
                            myObject.Description = DataEntryFieldDefArray(i).FieldAsString
                            ' These checks run after the inputs have already been copied onto
                            ' myObject. A rejected entry stays on the object while the page waits
                            ' for another Finish. When PrincipalCount is 2 or more, the flags were
                            ' not asked, so the stored values are tested.
                            If myObject.IsASourceOfPayoutFunds And Not myObject.IsASpouse Then
                                ShowMsgBox("You mistakenly have specified a person as a source of expense funds who is not a principal. Only principals can be sources of funds for your plan.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                                NextStep = DataEntryStep.PROCESSRESPONSE1
                                DataEntryForPerson = DataEntryAction.WAITFORBUTTON
                            ElseIf myObject.ExpensesReductionRate > 0D And Not myObject.IsASpouse Then
                                ShowMsgBox("You mistakenly have specified a reduction of expense funds at the death of a person who is not a principal. Only principals extract expenses from your plan.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                                NextStep = DataEntryStep.PROCESSRESPONSE1
                                DataEntryForPerson = DataEntryAction.WAITFORBUTTON
                            Else
                                DataEntryForPerson = DataEntryAction.FINISHED
                            End If
                        End If
                End Select
        End Select
    End Function

#End Region

#Region "Designer Code"
#End Region

End Class
