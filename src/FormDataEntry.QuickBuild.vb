Imports Forecaster3.ModuleDataEntryRoutines

Partial Friend Class FormDataEntry

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the quick-build wizard one step per call. NextStep picks the work: a tens+1 value
    ''' builds page n's fields from the current plan, and a tens+3 value handles the button pressed
    ''' on that page. The return value tells the caller to wait for a button, to run again for the
    ''' new NextStep (RECURSIVE), or to stop as FINISHED or CANCELLED. If neither NextStep nor the
    ''' button matches a case, nothing is assigned and the function returns DataEntryAction's
    ''' default zero value.
    ''' </summary>
    Private Function DataEntryForQuickBuild() As DataEntryAction

        'maximum data fields prompted in one step of data entry
        Const nAs As Integer = 50

        'this routine fills in the next step's data entry fields
        'if no errors were detected in previous step's entered data
        Dim fieldIndex As Integer
        ' Vertical offset handed to the layout helpers. Each page that shows a prompt sets it to
        ' 20 for the label inside Panel1, then to 7 for the first field inside Panel2. Page 4 has
        ' no prompt and keeps 20, because its fields go straight onto Panel1.
        Dim top As Integer
        ' Prompt text for the label at the top of a page. Each page that uses it starts with a
        ' plain assignment before appending, so text from a page built earlier in the same run
        ' never carries into the next label.
        Dim promptText As String
        ' Receives TestDataEntered's result. In this function True means the entries passed and
        ' may be copied into the plan. False keeps the page up and sends the next button press
        ' back to the same processing case.
        Dim errFlag As Boolean
        Dim KeepNextStep As DataEntryStep

        Dim i As Integer
        Dim rowX As Integer, colX As Integer

        ' Each page has two numeric cases: tens+1 builds the screen and tens+3 processes the
        ' buttons.
        Select Case NextStep

            ' Page 1 asks for the payout start year, marital status and plan description.
            Case 10 + 1

                ' Each build case loads its own help resource, HelpQuickbuild1 to HelpQuickbuild9.
                ' The help pane therefore matches the page shown, whether it was reached by Next,
                ' by Back or as the first page.
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpQuickbuild1
                ' Only page 1 sets the window caption. The build cases for pages 2 to 9 leave it
                ' alone, so the caption set here stays while the user moves through them.
                Text = "Forecaster Data Entry - Quick Plan Data"
                ' Every page with a prompt keeps the same order: help text, this call, prompt
                ' label, Panel2, field definitions, LayOutControls, toolbar buttons, then
                ' NextStep. The label and panel for this page are created only after this call,
                ' which is given Panel1.
                RemoveDataEntryControls(Panel1)
                top = 20
                promptText = "Quickly Build A Plan For Your Retirement Forecast"
                ' Paragraphs are joined with a pair of vbCrLf, which leaves one blank line between
                ' them. The single vbCrLf at the end adds one more break after the last paragraph
                ' before the label is created.
                promptText = promptText & vbCrLf & vbCrLf
                promptText = promptText & "Plan your retirement spending to make sure your wealth provides for your desired life style."
                promptText = promptText & vbCrLf & vbCrLf
                promptText = promptText & _
                    "Test your expectations here. Plot your retirement cashflow. Your assumptions are used with the financial data you enter in the following pages to calculate your retirement forecast. Can you fund your desired retirement life style and not run out of money too soon, or not leave too much after you die?"
                promptText = promptText & vbCrLf & vbCrLf
                promptText = promptText & _
                    "Start here and continue with each screen to enter the neccessay information for your retirement forecast. The resulting plan will get you started with your analysis. You can always add more detail later."
                promptText = promptText & vbCrLf & vbCrLf
                promptText = promptText & _
                    "This screen asks if you are married. If you are, you will be asked for your spouse's information as well as your own."
                promptText = promptText & vbCrLf
                ' The width argument is Panel1.Width minus 60, so a Panel1 600 wide gives 540. The
                ' label is kept in LabelPrompt, whose Height is read next and which CreatePanel2
                ' takes as its second argument.
                LabelPrompt = CreateLabel(Panel1, promptText, _
                    top, 30, Panel1.Width - 60, ContentAlignment.TopLeft)

                'new top below label
                top = LabelPrompt.Height
                ' Panel2 is replaced each time a page with a prompt is built. LayOutControls below
                ' places the fields into this new Panel2 rather than into Panel1.
                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                'prepare group one of outputs
                top = 7

                ' Every page starts from a fresh array of nAs + 1 slots (0 to 50), so no field
                ' setting from the previous page carries over. The largest page, married IRAs,
                ' uses 15.
                ReDim DataEntryFieldDefArray(nAs)

                ' fieldIndex is the slot being filled. It goes up by one for every entry, spacers
                ' and section heads included, so after the last field it equals the highest used
                ' index, and ReDim Preserve trims the array to that.
                fieldIndex = 0

                'make data entry fields for data entry panel
                DataEntryFieldDefArray(fieldIndex).FieldHasFocus = True
                DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                    "Retirement Payout Start Year:"
                ' A start year of zero or less shows as an empty field instead of 0.
                If Me.myObject.Parameters.PlanPayoutStartYear > 0 Then
                    ' CStr writes plain digits with no grouping, so a stored 2030 appears in the
                    ' box as "2030".
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                        CStr(Me.myObject.Parameters.PlanPayoutStartYear)
                End If
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = 131

                fieldIndex = fieldIndex + 1
                ' A spacer is a real array slot with no label or initial value. Its FieldAsInteger
                ' is 1 here, and across the pages it is 0, 1 or 2. Whatever the value, the
                ' processing case must step over the slot, which is why slot 1 is passed over when
                ' reading back.
                DataEntryFieldDefArray(fieldIndex).FieldAsInteger = 1
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDNONE

                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                    "I Am Married:"
                ' Only True is ever written. When IsMarried is False, FieldInitialValue stays as
                ' the fresh ReDim left it, so the box starts without the True value.
                If Me.myObject.IsMarried Then
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = "True"
                End If
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPECHECK
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDCHECK

                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldAsInteger = 1
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDNONE

                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                        "Plan's Description:"
                ' The description comes from the first item of ParametersCollection, and the
                ' processing case writes it back to the same item.
                DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                    objectRoutines.ParametersCollection.Item(1).Title
                ' The description pairs the memo field type with the FIELDTEXT edit test, the same
                ' pairing the person page uses for its Description field.
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPEDESCRIPTION
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDTEXT

                'step 4
                'prepare screen
                ReDim Preserve DataEntryFieldDefArray(fieldIndex)

                ' Layout follows array order, which is also the order the processing case counts
                ' through.
                top = LayOutControls(Panel2, top, DataEntryFieldDefArray)

                ' This page has no earlier page, and Finish is offered only on the summary. Both
                ' buttons start disabled, which is why this page's processing case has no BACK
                ' branch.
                FinishToolStripButton.Enabled = False
                ' Cancel is enabled on every page of this wizard, and every processing case has a
                ' CANCEL branch that returns CANCELLED.
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = False
                ' More is enabled on pages 1 to 8. Only the summary page turns it off, and that
                ' page's processing case has no NEXT branch.
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True
                ' After building, NextStep points at this page's processing case and the caller
                ' waits for a button.
                NextStep = DataEntryStep.PROCESSRESPONSE1
                'set next step response
                DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON

            ' Processing for page 1. CANCEL returns CANCELLED without calling TestDataEntered or
            ' storing anything, so whatever was typed on this page is dropped. The same holds for
            ' CANCEL on every later page.
            Case 10 + 3
                Select Case DataEntryActionCode
                    Case DataEntryButtons.CANCEL
                        DataEntryForQuickBuild = DataEntryAction.CANCELLED
                    ' NEXT and FINISH share one test and one copy-back. The button is looked at
                    ' again only after every field has been stored, so both leave the plan in the
                    ' same state and differ only in what is returned.
                    Case DataEntryButtons.NEXT, DataEntryButtons.FINISH

                        ' TestDataEntered must return True before any value is copied into the
                        ' plan. On False the page stays up, nothing is stored, and the next button
                        ' press is handled by this same case.
                        errFlag = TestDataEntered(Me.myObject, DataEntryFieldDefArray, -1, -1)
                        If Not errFlag Then
                            ' Setting NextStep back to this page's processing step means the next
                            ' press is checked again here.
                            NextStep = DataEntryStep.PROCESSRESPONSE1
                            'set next step response
                            DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON
                        Else
                            'step 3
                            fieldIndex = 0

                            'get entered data
                            Me.myObject.Parameters.PlanPayoutStartYear = _
                                CShort(DataEntryFieldDefArray(fieldIndex).FieldAsInteger)

                            ' Processing reads fields by position, so it must follow the setup
                            ' order exactly. Spacers and text rows take slots too. Here slot 1 is
                            ' the spacer, the married box is at 2 and the description at 4.
                            fieldIndex = fieldIndex + 1
                            fieldIndex = fieldIndex + 1
                            ' The check box's FieldAsBoolean becomes IsMarried. Pages 2, 6, 7 and
                            ' 8 test this flag both when building and when processing, so the
                            ' value stored here decides how many slots those pages get the next
                            ' time they are built.
                            Me.myObject.IsMarried = _
                                DataEntryFieldDefArray(fieldIndex).FieldAsBoolean

                            fieldIndex = fieldIndex + 1
                            fieldIndex = fieldIndex + 1
                            objectRoutines.ParametersCollection.Item(1).Title = _
                                    DataEntryFieldDefArray(fieldIndex).FieldAsString

                            ' NEXT moves on by naming the next setup page and returning RECURSIVE.
                            ' FINISH stops once this page's values are stored, and later pages are
                            ' not visited.
                            Select Case DataEntryActionCode
                                Case DataEntryButtons.FINISH
                                    ' FINISH stores page 1 and stops. Whatever myObject already
                                    ' held for the later pages stays as it was.
                                    DataEntryForQuickBuild = DataEntryAction.FINISHED
                                Case DataEntryButtons.NEXT
                                    ' SETUPPAGE2 names page 2's build step, 20 + 1. The caller
                                    ' runs it next because RECURSIVE is returned rather than
                                    ' WAITFORBUTTON.
                                    NextStep = DataEntryStep.SETUPPAGE2
                                    DataEntryForQuickBuild = _
                                        DataEntryAction.RECURSIVE
                            End Select
                        End If

                End Select

            ' Page 2 asks for names, birth dates and life expectancy, with spouse fields only when
            ' married.
            Case 20 + 1
                ' Page 2 loads HelpQuickbuild2 and does not touch the window caption, so the one
                ' set on page 1 stays.
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpQuickbuild2
                RemoveDataEntryControls(Panel1)
                top = 20
                ' A married user gets one sentence plus the trailing vbCrLf added below, one line
                ' break in all. A single user gets a sentence, two vbCrLf here and then the
                ' trailing one, three line breaks in all.
                If Me.myObject.IsMarried Then
                    promptText = "Please identify the principal persons of the forecast."
                Else
                    promptText = "Please identify the principal person of the forecast."
                    ' These two breaks are added only for the single prompt. The married prompt
                    ' skips them.
                    promptText = promptText & vbCrLf
                    promptText = promptText & vbCrLf
                End If

                promptText = promptText & vbCrLf
                LabelPrompt = CreateLabel(Panel1, promptText, _
                    top, 30, Panel1.Width - 60, ContentAlignment.TopLeft)

                'new top below label
                top = LabelPrompt.Height
                ' The new Panel2 hangs off this page's own label, so its position follows the
                ' label's height. The single and married prompts differ in line breaks, so their
                ' heights can differ.
                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                'prepare group one of outputs
                top = 7

                ' The fresh ReDim clears every slot. When a single user's page is built after a
                ' married one, the spouse slots therefore keep no earlier labels or values.
                ReDim DataEntryFieldDefArray(nAs)

                fieldIndex = 0

                'make data entry fields for data entry panel
                DataEntryFieldDefArray(fieldIndex).FieldHasFocus = True
                DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                    "Your Name:"
                ' Person1.Title is shown as stored. It comes up empty after a duplicate-name
                ' rejection and after Back from page 3, because both of those paths clear it.
                DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                    Me.myObject.Person1.Title
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPETEXT
                ' Name fields carry the literal edit code 151, the same code the person page uses
                ' for its name field. The spouse's name field below uses it too.
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = 151

                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                    "Your Birth Date:"
                ' Dates on or before 1 Jan 1900 count as unset and show empty. A set date shows
                ' like "Mar 5 1950", with the month abbreviation following the current culture.
                If Me.myObject.Person1.BirthDate > #1/1/1900# Then
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                        Format(Me.myObject.Person1.BirthDate, "MMM d yyyy")
                End If
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPEDATE
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = 129

                fieldIndex = fieldIndex + 1

                DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                        "Your Age At End Of Life Expectancy:"
                If Me.myObject.Person1.LifeExpectancy >= 0 Then
                    ' Format sections are positive;negative;zero, so a stored 0 shows as 85 and 90
                    ' shows as 90. Negatives never reach this line because of the >= 0 test.
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                        Format(Me.myObject.Person1.LifeExpectancy, "###;;85")
                End If
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPENUMBER
                ' Life expectancy carries the literal code 135 here and for the spouse, the same
                ' code the person page uses.
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = 135

                ' Spouse fields exist only when IsMarried, which page 1 sets. The processing case
                ' reads them under the same test, so IsMarried must not change between building
                ' and processing this page. The same holds for pages 6, 7 and 8.
                If Me.myObject.IsMarried Then
                    'spacer
                    fieldIndex = fieldIndex + 1
                    ' This spacer's FieldAsInteger is 2, while page 1's spacers use 1. Either way
                    ' it fills slot 3, and the processing case steps over it before reading the
                    ' spouse's name.
                    DataEntryFieldDefArray(fieldIndex).FieldAsInteger = 2
                    DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESPACER
                    DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDNONE

                    fieldIndex = fieldIndex + 1
                    ' The spouse name is slot 4. The duplicate-name message in the processing case
                    ' reads FieldLabel from this slot, so the text "Spouse's Name:" is what that
                    ' message quotes.
                    DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                        "Spouse's Name:"
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                        Me.myObject.Person2.Title
                    DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPETEXT
                    DataEntryFieldDefArray(fieldIndex).FieldEditTest = 151

                    fieldIndex = fieldIndex + 1
                    DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                        "Spouse's Birth Date:"
                    ' The same 1 Jan 1900 cutoff used for Person1 applies here, so an unset spouse
                    ' birth date shows as an empty field.
                    If Me.myObject.Person2.BirthDate > #1/1/1900# Then
                        DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                            Format(Me.myObject.Person2.BirthDate, "MMM d yyyy")
                    End If
                    DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPEDATE
                    DataEntryFieldDefArray(fieldIndex).FieldEditTest = 129

                    fieldIndex = fieldIndex + 1
                    DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                            "Spouse's Age At End Of Life Expectancy:"
                    ' A stored 0 shows as 85, and a negative value leaves the field empty, the
                    ' same as for Person1 above.
                    If Me.myObject.Person2.LifeExpectancy >= 0 Then
                        DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                            Format(Me.myObject.Person2.LifeExpectancy, "###;;85")
                    End If
                    DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPENUMBER
                    DataEntryFieldDefArray(fieldIndex).FieldEditTest = 135

                End If


                ' Trims the array to fieldIndex + 1 entries, so the layout sees only the fields
                ' built for this page. Single users get a shorter array than married ones.
                ReDim Preserve DataEntryFieldDefArray(fieldIndex)
                ' The trimmed array holds 3 entries (0 to 2) when single and 7 (0 to 6) when
                ' married. LayOutControls receives only those.
                top = LayOutControls(Panel2, top, DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = False
                CancelToolStripButton.Enabled = True
                ' Back is enabled from page 2 onward. Each of those processing cases has a BACK
                ' branch that names the previous page's build step.
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True
                ' PROCESSRESPONSE2 sends the next button press to Case 20 + 3.
                NextStep = DataEntryStep.PROCESSRESPONSE2
                'set next step response
                DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON
            ' Processing for page 2. BACK and CANCEL act before TestDataEntered, so neither checks
            ' nor keeps what was typed on this page.
            Case 20 + 3
                Select Case DataEntryActionCode
                    Case DataEntryButtons.CANCEL
                        DataEntryForQuickBuild = DataEntryAction.CANCELLED
                    Case DataEntryButtons.BACK
                        ' Page 1 is rebuilt from the plan. It shows the start year, married flag
                        ' and description as they were stored the last time Next or Finish passed
                        ' there.
                        NextStep = DataEntryStep.SETUPPAGE1

                        DataEntryForQuickBuild = DataEntryAction.RECURSIVE
                    Case DataEntryButtons.NEXT, DataEntryButtons.FINISH
                        ' The array tested is the one built for page 2. It has 3 or 7 slots,
                        ' depending on IsMarried at build time.
                        errFlag = TestDataEntered(Me.myObject, DataEntryFieldDefArray, -1, -1)
                        If Not errFlag Then
                            ' No field is copied on this path, so the names, dates and life
                            ' expectancies keep the values they had before this press.
                            NextStep = DataEntryStep.PROCESSRESPONSE2
                            'set next step response
                            DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON
                        Else
                            ' Reading restarts at slot 0, which is Your Name.
                            fieldIndex = 0
                            'step 3
                            'get entered data
                            Me.myObject.Person1.Title = _
                                    DataEntryFieldDefArray(fieldIndex).FieldAsString

                            fieldIndex = fieldIndex + 1
                            ' The date is stored as FieldAsDate returns it. The build case shows
                            ' it again only when it is after 1 Jan 1900.
                            Me.myObject.Person1.BirthDate = _
                                DataEntryFieldDefArray(fieldIndex).FieldAsDate

                            fieldIndex = fieldIndex + 1
                            ' CShort raises an OverflowException for a value outside -32768 to
                            ' 32767.
                            Me.myObject.Person1.LifeExpectancy = _
                                CShort(DataEntryFieldDefArray(fieldIndex).FieldAsInteger)

                            ' This is the same test the build case used. Within this function only
                            ' page 1's processing changes IsMarried, so it cannot differ between
                            ' building page 2 and processing it.
                            If Me.myObject.IsMarried Then
                                ' Slot 3 is the spacer, so the spouse's name is at 4, birth date
                                ' at 5 and life expectancy at 6.
                                fieldIndex = fieldIndex + 1
                                fieldIndex = fieldIndex + 1
                                Me.myObject.Person2.Title = _
                                            DataEntryFieldDefArray(fieldIndex).FieldAsString

                                ' This check runs after Person1's name, birth date and life
                                ' expectancy are already stored. On a match both names are cleared
                                ' and the page keeps waiting. The spouse's birth date and life
                                ' expectancy keep their old values.
                                If Me.myObject.Person1.Title = _
                                    Me.myObject.Person2.Title Then

                                    ' The message quotes the typed spouse name and the label read
                                    ' from slot 4, in the form: name "…" for field "Spouse's
                                    ' Name:". The style combines ApplicationModal with
                                    ' Exclamation.
                                    ShowMsgBox("You mistakenly have entered the name """ & _
                                        Me.myObject.Person2.Title & """ for field """ & _
                                        DataEntryFieldDefArray(fieldIndex).FieldLabel & """, " & _
                                        "but that name is a duplicate of the other.  " & vbCrLf & _
                                        "Please change your entry.", _
                                            MsgBoxStyle.ApplicationModal + _
                                            MsgBoxStyle.Exclamation, "Forecaster", _
                                            System.Windows.Forms.MessageBoxButtons.OK)

                                    Me.myObject.Person1.Title = ""
                                    Me.myObject.Person2.Title = ""
                                    NextStep = DataEntryStep.PROCESSRESPONSE2
                                    'set next step response
                                    DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON
                                    ' Exit Select leaves the button Select. That skips the
                                    ' spouse's remaining fields and the FINISH/NEXT dispatch
                                    ' below.
                                    Exit Select
                                End If

                                fieldIndex = fieldIndex + 1
                                ' Reached only when the names differ. Slots 5 and 6 give the
                                ' spouse's birth date and life expectancy.
                                Me.myObject.Person2.BirthDate = _
                                    DataEntryFieldDefArray(fieldIndex).FieldAsDate

                                fieldIndex = fieldIndex + 1
                                ' CShort is applied as for Person1, so an out-of-range value
                                ' raises the same OverflowException.
                                Me.myObject.Person2.LifeExpectancy = _
                                    CShort(DataEntryFieldDefArray(fieldIndex).FieldAsInteger)

                            End If

                            ' For a single user this dispatch follows slot 2. For a married user
                            ' it is reached only when the two names differ.
                            Select Case DataEntryActionCode
                                Case DataEntryButtons.FINISH
                                    DataEntryForQuickBuild = DataEntryAction.FINISHED
                                Case DataEntryButtons.NEXT
                                    ' Next goes to the expense page, 30 + 1.
                                    NextStep = DataEntryStep.SETUPPAGE3
                                    DataEntryForQuickBuild = DataEntryAction.RECURSIVE
                            End Select

                        End If

                End Select

            ' Page 3 asks for yearly life style spending and fixed expenses.
            Case 30 + 1
                ' Page 3 loads HelpQuickbuild3. Like page 2, it leaves the caption set by page 1.
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpQuickbuild3


                RemoveDataEntryControls(Panel1)
                top = 20
                ' This prompt is one paragraph with no trailing vbCrLf, unlike the prompts of the
                ' other pages.
                promptText = "Enter your assumptions about your retirement expenses here. Your expense assumptions are used with the financial data you enter in the other pages to calculate your retirement forecast."

                LabelPrompt = CreateLabel(Panel1, promptText, _
                    top, 30, Panel1.Width - 60, ContentAlignment.TopLeft)

                'new top below label
                top = LabelPrompt.Height
                ' Panel2 is rebuilt under this page's label, and the seven slots below are laid
                ' out inside it.
                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                'prepare group one of outputs
                top = 7

                ReDim DataEntryFieldDefArray(nAs)

                fieldIndex = 0


                ' Slots are: spacer, text, life style amount, spacer, text, fixed amount, years.
                ' The processing case reads 2, 5 and 6.
                DataEntryFieldDefArray(fieldIndex).FieldAsInteger = 2
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDNONE

                fieldIndex = fieldIndex + 1
                ' A section head keeps its text in FieldInitialValue and gets no FieldLabel or
                ' FieldEditTest. It still fills a slot, so the processing case counts past it.
                DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                    "Enter below the net, after-tax, cash-in-hand, amount you need for your retirement life style expenses. This amount will be adjusted upwards yearly to compensate for the inflation rate you assume."
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESECTIONHEAD

                fieldIndex = fieldIndex + 1
                ' The first data field gets FieldHasFocus. Here that is slot 2, because a spacer
                ' and a section head come first. Pages 4 to 8 set it on slot 1, and pages 1 and 2
                ' on slot 0.
                DataEntryFieldDefArray(fieldIndex).FieldHasFocus = True
                DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                    "Yearly dollars needed for retirement life style:"
                ' Only a negative buying power shows empty, and zero shows as an amount. Fixed
                ' expenses and years below test > 0, so zero shows empty there.
                If Me.myObject.Parameters.PlanYearlyBuyingPower >= 0 Then
                    ' The pattern ###,###,###,##0 groups thousands and keeps at least one digit,
                    ' so 55000 gives 55,000 and 0 gives 0. A zero buying power is therefore shown
                    ' rather than blank.
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                        ModuleDataSubRoutines.FormatDollars(Me.myObject.Parameters.PlanYearlyBuyingPower, "###,###,###,##0")
                End If
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPENUMBER
                ' The life style amount carries the literal edit code 133, while the fixed amount
                ' below uses FIELDMONEY. The processing case reads both with FieldAsCurrency.
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = 133

                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldAsInteger = 2
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDNONE


                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                    "Enter below the net, after-tax, amount needed for any fixed expenses."
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESECTIONHEAD


                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                    "Yearly dollars needed for fixed expenses:"
                If Me.myObject.CostInstruction.PayinAmount > 0 Then
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                        ModuleDataSubRoutines.FormatDollars(Me.myObject.CostInstruction.PayinAmount, "###,###,###,##0")
                End If
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDMONEY

                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                    "Number of years fixed expenses are needed:"
                If Me.myObject.CostInstruction.PayinPeriodYears > 0 Then
                    ' Years are shown as plain digits, for example 10 as "10". Zero or less leaves
                    ' the box empty.
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                        CStr(Me.myObject.CostInstruction.PayinPeriodYears)
                End If
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPENUMBER
                ' The year count carries the literal edit code 7, and the processing case converts
                ' it with CShort.
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = 7

                ' Page 3 always has 7 slots, 0 to 6, because none of its rows depends on
                ' IsMarried.
                ReDim Preserve DataEntryFieldDefArray(fieldIndex)
                ' The three values the processing case reads are at fixed slots 2, 5 and 6, since
                ' this layout never changes size.
                top = LayOutControls(Panel2, top, DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = False
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True
                ' PROCESSRESPONSE3 sends the next button press to Case 30 + 3.
                NextStep = DataEntryStep.PROCESSRESPONSE3
                'set next step response
                DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON


            ' Processing for page 3. Its BACK branch is the only one in this function that changes
            ' the plan before going back.
            Case 30 + 3
                Select Case DataEntryActionCode
                    Case DataEntryButtons.CANCEL
                        DataEntryForQuickBuild = DataEntryAction.CANCELLED
                    Case DataEntryButtons.BACK
                        ' Page 2 builds its name fields from these titles. Going back from here
                        ' therefore brings page 2 up with empty names, and they must be entered
                        ' again.
                        Me.myObject.Person1.Title = ""
                        Me.myObject.Person2.Title = ""
                        NextStep = DataEntryStep.SETUPPAGE2

                        DataEntryForQuickBuild = DataEntryAction.RECURSIVE
                    Case DataEntryButtons.NEXT, DataEntryButtons.FINISH
                        ' Only slots 2, 5 and 6 are copied after the test passes. The spacers and
                        ' section heads are stepped over, not read.
                        errFlag = TestDataEntered(Me.myObject, DataEntryFieldDefArray, -1, -1)
                        If Not errFlag Then
                            ' Nothing is stored on this path, so the buying power and fixed
                            ' expense values stay as they were.
                            NextStep = DataEntryStep.PROCESSRESPONSE3
                            'set next step response
                            DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON
                        Else
                            fieldIndex = 0


                            ' Skips the spacer and text row to reach the life style amount at slot
                            ' 2.
                            fieldIndex = fieldIndex + 1
                            fieldIndex = fieldIndex + 1
                            ' FieldAsCurrency gives the buying power. The build case shows it
                            ' again whenever it is zero or more.
                            Me.myObject.Parameters.PlanYearlyBuyingPower = _
                                DataEntryFieldDefArray(fieldIndex).FieldAsCurrency

                            ' Three steps pass the spacer and text row and land on the fixed
                            ' amount at 5. The years follow at 6.
                            fieldIndex = fieldIndex + 1
                            fieldIndex = fieldIndex + 1
                            fieldIndex = fieldIndex + 1

                            Me.myObject.CostInstruction.PayinAmount = _
                                    DataEntryFieldDefArray(fieldIndex).FieldAsCurrency

                            fieldIndex = fieldIndex + 1
                            ' CShort raises OverflowException for a count above 32767, as with the
                            ' life expectancy on page 2.
                            Me.myObject.CostInstruction.PayinPeriodYears = _
                                CShort(DataEntryFieldDefArray(fieldIndex).FieldAsInteger)

                            Select Case DataEntryActionCode
                                Case DataEntryButtons.FINISH
                                    DataEntryForQuickBuild = DataEntryAction.FINISHED
                                Case DataEntryButtons.NEXT
                                    ' Next goes to the rates page, 40 + 1.
                                    NextStep = DataEntryStep.SETUPPAGE4
                                    DataEntryForQuickBuild = _
                                        DataEntryAction.RECURSIVE
                            End Select
                        End If

                End Select

            ' Page 4 asks for the earnings rate, inflation rate and effective tax rate.
            Case 40 + 1
                ' Page 4 loads HelpQuickbuild4. Unlike the other pages, it creates no prompt label
                ' and no new Panel2.
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpQuickbuild4


                RemoveDataEntryControls(Panel1)
                ' This page has no prompt label. Panel2 is set to Panel1 just below, so fields lay
                ' out directly on Panel1 from top 20.
                top = 20

                'set up data entry panel
                Panel2 = Panel1

                ' The slot array is rebuilt here in the same way as on the other pages, even
                ' though no CreatePanel2 call happens on this one.
                ReDim DataEntryFieldDefArray(nAs)

                fieldIndex = 0


                ' Slots are: text, earnings rate, spacer, text, inflation, spacer, text, tax rate.
                ' The processing case reads 1, 4 and 7.
                DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                    "Enter below the annual rate of return that is used to calculate the before-tax earnings in each of your different investment accounts."
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESECTIONHEAD

                fieldIndex = fieldIndex + 1
                ' Focus goes on slot 1, the earnings rate, because slot 0 is a section head.
                DataEntryFieldDefArray(fieldIndex).FieldHasFocus = True
                DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                    "Estimated annual earnings rate for investments:"
                ' A negative rate shows as an empty field, and zero shows as a percentage.
                If Me.myObject.Parameters.YourEstimatedROI >= 0 Then
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                        ModuleSubRoutines.FormatPercent(Me.myObject.Parameters.YourEstimatedROI)
                Else
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPEPERCENT
                ' All three rate fields use FIELDTYPEPERCENT with the literal edit code 132.
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = 132

                'step 4 spacer
                fieldIndex = fieldIndex + 1
                ' Spacers on this page use FieldAsInteger 1, as on pages 1 and 5.
                DataEntryFieldDefArray(fieldIndex).FieldAsInteger = 1
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDNONE


                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                    "Enter below the inflation rate used to adjust the amount of your yearly retirement life style expenses."
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESECTIONHEAD

                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                    "Estimated yearly rate of inflation:"
                ' A negative inflation rate shows empty and zero shows as a percentage, the same
                ' rule as for the earnings rate.
                If Me.myObject.Parameters.CostOfLivingAdjustment >= 0 Then
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                        ModuleSubRoutines.FormatPercent(Me.myObject.Parameters.CostOfLivingAdjustment)
                Else
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = 132

                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldAsInteger = 1
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDNONE


                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                    "Enter below your effective tax rate, not your marginal rate, after retirement."
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESECTIONHEAD


                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                    "Effective tax rate after retirement:"
                ' The tax rate follows the same >= 0 rule, and its Else writes an empty string.
                If Me.myObject.Parameters.YourFederalTaxRate >= 0 Then
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                        ModuleSubRoutines.FormatPercent(Me.myObject.Parameters.YourFederalTaxRate)
                Else
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = 132

                ' Page 4 always has 8 slots, 0 to 7, whatever the marital status.
                ReDim Preserve DataEntryFieldDefArray(fieldIndex)
                top = LayOutControls(Panel2, top, DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = False
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True
                ' PROCESSRESPONSE4 sends the next button press to Case 40 + 3.
                NextStep = DataEntryStep.PROCESSRESPONSE4
                'set next step response
                DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON

            ' Processing for page 4. Its BACK goes straight to page 3's build step without
            ' clearing anything, so page 3 comes back with the amounts stored there.
            Case 40 + 3
                Select Case DataEntryActionCode
                    Case DataEntryButtons.CANCEL
                        DataEntryForQuickBuild = DataEntryAction.CANCELLED
                    Case DataEntryButtons.BACK
                        NextStep = DataEntryStep.SETUPPAGE3

                        DataEntryForQuickBuild = DataEntryAction.RECURSIVE
                    Case DataEntryButtons.NEXT, DataEntryButtons.FINISH
                        errFlag = TestDataEntered(Me.myObject, DataEntryFieldDefArray, -1, -1)
                        If Not errFlag Then
                            ' Nothing is stored on this path, so all three rates keep their
                            ' earlier values.
                            NextStep = DataEntryStep.PROCESSRESPONSE4
                            'set next step response
                            DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON
                        Else
                            ' Slot 0 is a section head, so reading begins by stepping to slot 1.
                            fieldIndex = 0
                            'step 3
                            'get entered data

                            fieldIndex = fieldIndex + 1
                            ' CDec turns the Single from the field into the Decimal stored on
                            ' Parameters. A Single holds about seven significant digits, so the
                            ' stored rate is no more precise than that.
                            Me.myObject.Parameters.YourEstimatedROI = _
                                CDec(DataEntryFieldDefArray(fieldIndex).FieldAsSingle)

                            ' Passes spacer and text row to the inflation rate at slot 4. The same
                            ' three steps below reach the tax rate at 7.
                            fieldIndex = fieldIndex + 1
                            fieldIndex = fieldIndex + 1
                            fieldIndex = fieldIndex + 1

                            ' Slot 4 holds the inflation rate, converted with CDec like the
                            ' earnings rate.
                            Me.myObject.Parameters.CostOfLivingAdjustment = _
                                CDec(DataEntryFieldDefArray(fieldIndex).FieldAsSingle)

                            fieldIndex = fieldIndex + 1
                            fieldIndex = fieldIndex + 1
                            fieldIndex = fieldIndex + 1

                            ' Slot 7, the last slot on this page, holds the tax rate.
                            Me.myObject.Parameters.YourFederalTaxRate = _
                                CDec(DataEntryFieldDefArray(fieldIndex).FieldAsSingle)

                            Select Case DataEntryActionCode
                                Case DataEntryButtons.FINISH
                                    DataEntryForQuickBuild = DataEntryAction.FINISHED
                                Case DataEntryButtons.NEXT
                                    ' Next goes to the tax-normal accounts page, 50 + 1.
                                    NextStep = DataEntryStep.SETUPPAGE5
                                    DataEntryForQuickBuild = _
                                        DataEntryAction.RECURSIVE
                            End Select
                        End If

                End Select

            ' Page 5 asks for the combined tax-normal balance, yearly savings and one windfall.
            Case 50 + 1
                ' Page 5 loads HelpQuickbuild5.
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpQuickbuild5


                RemoveDataEntryControls(Panel1)
                top = 20
                promptText = "This page gets information about your tax-normal financial assets."
                promptText = promptText & vbCrLf
                LabelPrompt = CreateLabel(Panel1, promptText, _
                    top, 30, Panel1.Width - 60, ContentAlignment.TopLeft)

                'new top below label
                top = LabelPrompt.Height
                ' Panel2 is rebuilt under this page's label, and the nine slots below are laid out
                ' inside it.
                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                'prepare group one of outputs
                top = 7

                ReDim DataEntryFieldDefArray(nAs)

                fieldIndex = 0


                ' Slots are: text, current value, spacer, text, yearly savings, spacer, text,
                ' windfall amount, windfall year. The processing case reads 1, 4, 7 and 8.
                DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                    "All of your accounts and all of your spouse's accounts are combined in to one joint account for the purposes of this forecast. These are not your IRA or 401(k) accounts. This is the sum of all your tax-normal investment accounts, brokerage accounts, and money market accounts."
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESECTIONHEAD

                fieldIndex = fieldIndex + 1
                ' Focus is on slot 1, because slot 0 is section head text.
                DataEntryFieldDefArray(fieldIndex).FieldHasFocus = True
                DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                    "Current value of all tax-normal accounts:"
                ' The test is > 0, so a zero balance shows empty. The savings and windfall amounts
                ' test >= 0 and show 0.
                If Me.myObject.NormalAccount.StartingValue > 0 Then
                    ' A positive balance is formatted with the grouping pattern, so 250000 shows
                    ' as 250,000.
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                        ModuleDataSubRoutines.FormatDollars(Me.myObject.NormalAccount.StartingValue, "###,###,###,##0")
                Else
                    ' The Else writes an empty string, so a zero or negative balance shows an
                    ' empty field.
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDMONEY

                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldAsInteger = 1
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDNONE


                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                    "Enter here the savings you are adding to your tax-normal accounts until retirement. These are not your IRA or 401(k) savings. Enter the amount you are saving each year until retirement payout starts."
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESECTIONHEAD


                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                    "Yearly savings to these accounts:"
                ' Savings use >= 0, so a stored 0 comes up as 0 rather than as an empty field.
                If Me.myObject.Deposit1Instruction.DepositAmount >= 0 Then
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                        ModuleDataSubRoutines.FormatDollars(Me.myObject.Deposit1Instruction.DepositAmount, "###,###,###,##0")
                Else
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDMONEY


                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldAsInteger = 1
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDNONE

                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                    "If you sell your house, you may have money available to add to your investment accounts. Or you may have knowledge of some other windfall amount becoming available. Enter the net after-tax income amount."
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESECTIONHEAD


                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                    "Lump sum windfall:"
                ' The windfall amount uses the same >= 0 rule as the savings, so a zero windfall
                ' also shows as 0.
                If Me.myObject.Deposit2Instruction.DepositAmount >= 0 Then
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                        ModuleDataSubRoutines.FormatDollars(Me.myObject.Deposit2Instruction.DepositAmount, "###,###,###,##0")
                Else
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDMONEY

                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                    "Year windfall obtained:"
                ' A year of zero or less shows empty.
                If Me.myObject.Deposit2Instruction.DepositStartYear > 0 Then
                    ' CStr writes the year as plain digits, so 2028 shows as "2028".
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                        CStr(Me.myObject.Deposit2Instruction.DepositStartYear)
                End If
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPENUMBER
                ' The windfall year uses the named FIELDYEAR test, while page 1's start year uses
                ' the literal code 131.
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDYEAR

                ' Page 5 always has 9 slots, 0 to 8.
                ReDim Preserve DataEntryFieldDefArray(fieldIndex)
                top = LayOutControls(Panel2, top, DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = False
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True
                ' PROCESSRESPONSE5 sends the next button press to Case 50 + 3.
                NextStep = DataEntryStep.PROCESSRESPONSE5
                'set next step response
                DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON


            ' Processing for page 5. BACK rebuilds page 4 from the stored rates without keeping
            ' anything typed here.
            Case 50 + 3
                Select Case DataEntryActionCode
                    Case DataEntryButtons.CANCEL
                        DataEntryForQuickBuild = DataEntryAction.CANCELLED
                    Case DataEntryButtons.BACK
                        NextStep = DataEntryStep.SETUPPAGE4

                        DataEntryForQuickBuild = DataEntryAction.RECURSIVE
                    Case DataEntryButtons.NEXT, DataEntryButtons.FINISH
                        errFlag = TestDataEntered(Me.myObject, DataEntryFieldDefArray, -1, -1)
                        If Not errFlag Then
                            ' Nothing is stored on this path, so the balance, savings and windfall
                            ' stay as they were.
                            NextStep = DataEntryStep.PROCESSRESPONSE5
                            'set next step response
                            DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON
                        Else
                            fieldIndex = 0
                            'step 3
                            'get entered data

                            fieldIndex = fieldIndex + 1
                            ' Slot 1 gives NormalAccount's starting value.
                            Me.myObject.NormalAccount.StartingValue = _
                                DataEntryFieldDefArray(fieldIndex).FieldAsCurrency

                            ' Passes spacer and text row to the yearly savings at slot 4.
                            fieldIndex = fieldIndex + 1
                            fieldIndex = fieldIndex + 1
                            fieldIndex = fieldIndex + 1

                            Me.myObject.Deposit1Instruction.DepositAmount = _
                                    DataEntryFieldDefArray(fieldIndex).FieldAsCurrency

                            ' Three more steps reach the windfall amount at 7, and the year
                            ' follows at 8.
                            fieldIndex = fieldIndex + 1
                            fieldIndex = fieldIndex + 1
                            fieldIndex = fieldIndex + 1

                            ' Deposit2Instruction gets the windfall amount here and its year from
                            ' the next slot, so both parts of the windfall come from this one
                            ' press.
                            Me.myObject.Deposit2Instruction.DepositAmount = _
                                    DataEntryFieldDefArray(fieldIndex).FieldAsCurrency

                            fieldIndex = fieldIndex + 1
                            ' The year goes through CShort. A four-digit year fits the Short
                            ' range, and a value above 32767 raises OverflowException.
                            Me.myObject.Deposit2Instruction.DepositStartYear = _
                                CShort(DataEntryFieldDefArray(fieldIndex).FieldAsInteger)

                            Select Case DataEntryActionCode
                                Case DataEntryButtons.FINISH
                                    DataEntryForQuickBuild = DataEntryAction.FINISHED
                                Case DataEntryButtons.NEXT
                                    ' Next goes to the IRA page, 60 + 1.
                                    NextStep = DataEntryStep.SETUPPAGE6
                                    DataEntryForQuickBuild = _
                                        DataEntryAction.RECURSIVE
                            End Select
                        End If

                End Select


            ' Page 6 asks for traditional and Roth IRA balances and yearly contributions, for each
            ' person.
            Case 60 + 1 'iras
                ' Page 6 loads HelpQuickbuild6.
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpQuickbuild6


                RemoveDataEntryControls(Panel1)
                top = 20
                promptText = "This screen gets information about your IRA assets."
                promptText = promptText & vbCrLf
                LabelPrompt = CreateLabel(Panel1, promptText, _
                    top, 30, Panel1.Width - 60, ContentAlignment.TopLeft)

                'new top below label
                top = LabelPrompt.Height
                ' Panel2 is rebuilt under this page's label and receives 11 or 15 slots below.
                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                'prepare group one of outputs
                top = 7

                ReDim DataEntryFieldDefArray(nAs)

                fieldIndex = 0

                ' Each of the four groups is a text row, a You field, a Spouse field when married,
                ' and then a spacer before the next group. When married the slots run 0 to 14, and
                ' when single 0 to 10. The processing case walks this layout under the same
                ' IsMarried tests, so inserting or removing a row here means changing every step
                ' count there.
                DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                    "Current value of all traditional IRA accounts:"
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESECTIONHEAD


                fieldIndex = fieldIndex + 1
                ' Focus is on slot 1, the You balance, in both the single and married layouts.
                DataEntryFieldDefArray(fieldIndex).FieldHasFocus = True

                DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                    "You:"
                ' Only a negative balance is left empty, so zero shows as an amount. The same
                ' holds for the other IRA fields on this page.
                If Me.myObject.NormalIra1Account.StartingValue >= 0 Then
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                        ModuleDataSubRoutines.FormatDollars(Me.myObject.NormalIra1Account.StartingValue, "###,###,###,##0")
                End If

                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDMONEY

                ' Each Spouse row sits right after its group's You row, so every married group
                ' pushes all later slots down by one. The traditional contribution You row is
                ' therefore slot 5 when married and 4 when single.
                If Me.myObject.IsMarried Then
                    fieldIndex = fieldIndex + 1
                    DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                        "Spouse:"
                    If Me.myObject.NormalIra2Account.StartingValue >= 0 Then
                        DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                            ModuleDataSubRoutines.FormatDollars(Me.myObject.NormalIra2Account.StartingValue, "###,###,###,##0")
                    End If

                    DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPENUMBER
                    DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDMONEY
                End If

                fieldIndex = fieldIndex + 1
                ' Spacers on pages 6, 7 and 8 use FieldAsInteger 0.
                DataEntryFieldDefArray(fieldIndex).FieldAsInteger = 0
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDNONE

                fieldIndex = fieldIndex + 1
                ' Section heads open each of the four groups: traditional balance, traditional
                ' contribution, Roth balance and Roth contribution.
                DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                    "Yearly amount of traditional IRA contributions until retirement:"
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESECTIONHEAD

                fieldIndex = fieldIndex + 1

                DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                    "You:"
                If Me.myObject.DepositNormalIra1Instruction.DepositAmount >= 0 Then
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                        ModuleDataSubRoutines.FormatDollars(Me.myObject.DepositNormalIra1Instruction.DepositAmount, "###,###,###,##0")
                End If
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDMONEY

                ' When married, the spouse's traditional contribution is added at slot 6.
                If Me.myObject.IsMarried Then
                    fieldIndex = fieldIndex + 1
                    DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                        "Spouse:"
                    If Me.myObject.DepositNormalIra2Instruction.DepositAmount >= 0 Then
                        DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                            ModuleDataSubRoutines.FormatDollars(Me.myObject.DepositNormalIra2Instruction.DepositAmount, "###,###,###,##0")
                    End If

                    DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPENUMBER
                    DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDMONEY
                End If

                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldAsInteger = 0
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDNONE

                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                    "Current value of all Roth IRA accounts:"
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESECTIONHEAD


                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                    "You:"
                If Me.myObject.RothIra1Account.StartingValue >= 0 Then
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                        ModuleDataSubRoutines.FormatDollars(Me.myObject.RothIra1Account.StartingValue, "###,###,###,##0")
                End If
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDMONEY

                ' When married, the spouse's Roth balance is added at slot 10.
                If Me.myObject.IsMarried Then
                    fieldIndex = fieldIndex + 1
                    DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                        "Spouse:"
                    If Me.myObject.RothIra2Account.StartingValue >= 0 Then
                        DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                            ModuleDataSubRoutines.FormatDollars(Me.myObject.RothIra2Account.StartingValue, "###,###,###,##0")
                    End If
                    DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPENUMBER
                    DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDMONEY
                End If

                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldAsInteger = 0
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDNONE

                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                    "Yearly amount of Roth IRA contributions until retirement:"
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESECTIONHEAD

                fieldIndex = fieldIndex + 1

                DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                    "You:"
                If Me.myObject.DepositRothIra1Instruction.DepositAmount >= 0 Then
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                        ModuleDataSubRoutines.FormatDollars(Me.myObject.DepositRothIra1Instruction.DepositAmount, "###,###,###,##0")
                End If
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDMONEY

                ' When married, the spouse's Roth contribution is added at slot 14, the last slot.
                If Me.myObject.IsMarried Then
                    fieldIndex = fieldIndex + 1
                    DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                        "Spouse:"
                    If Me.myObject.DepositRothIra2Instruction.DepositAmount >= 0 Then
                        DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                            ModuleDataSubRoutines.FormatDollars(Me.myObject.DepositRothIra2Instruction.DepositAmount, "###,###,###,##0")
                    End If

                    DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPENUMBER
                    DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDMONEY
                End If

                ReDim Preserve DataEntryFieldDefArray(fieldIndex)
                ' LayOutControls receives 15 entries when married and 11 when single.
                top = LayOutControls(Panel2, top, DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = False
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True
                ' PROCESSRESPONSE6 sends the next button press to Case 60 + 3.
                NextStep = DataEntryStep.PROCESSRESPONSE6
                'set next step response
                DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON


            ' Processing for page 6. Its reading steps follow the layout under the same IsMarried
            ' tests as the build case.
            Case 60 + 3
                Select Case DataEntryActionCode
                    Case DataEntryButtons.CANCEL
                        DataEntryForQuickBuild = DataEntryAction.CANCELLED
                    Case DataEntryButtons.BACK
                        NextStep = DataEntryStep.SETUPPAGE5

                        DataEntryForQuickBuild = DataEntryAction.RECURSIVE
                    Case DataEntryButtons.NEXT, DataEntryButtons.FINISH
                        errFlag = TestDataEntered(Me.myObject, DataEntryFieldDefArray, -1, -1)
                        If Not errFlag Then
                            ' Nothing is stored on this path, so all eight IRA amounts keep their
                            ' earlier values.
                            NextStep = DataEntryStep.PROCESSRESPONSE6
                            'set next step response
                            DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON
                        Else
                            ' Slot 0 is the first section head, so the You traditional balance is
                            ' read at slot 1 in both layouts.
                            fieldIndex = 0
                            fieldIndex = fieldIndex + 1
                            Me.myObject.NormalIra1Account.StartingValue = _
                                DataEntryFieldDefArray(fieldIndex).FieldAsCurrency

                            If Me.myObject.IsMarried Then
                                ' The spouse's traditional balance is slot 2 and is read only when
                                ' married.
                                fieldIndex = fieldIndex + 1
                                Me.myObject.NormalIra2Account.StartingValue = _
                                        DataEntryFieldDefArray(fieldIndex).FieldAsCurrency
                            End If
                            ' Passes the spacer and text row to the traditional contribution: slot
                            ' 5 when married, 4 when single.
                            fieldIndex = fieldIndex + 1
                            fieldIndex = fieldIndex + 1
                            fieldIndex = fieldIndex + 1
                            Me.myObject.DepositNormalIra1Instruction.DepositAmount = _
                                     DataEntryFieldDefArray(fieldIndex).FieldAsCurrency

                            If Me.myObject.IsMarried Then
                                ' The spouse's traditional contribution is slot 6.
                                fieldIndex = fieldIndex + 1
                                Me.myObject.DepositNormalIra2Instruction.DepositAmount = _
                                        DataEntryFieldDefArray(fieldIndex).FieldAsCurrency
                            End If

                            ' Roth balance lands at slot 9 when married, 7 when single.
                            fieldIndex = fieldIndex + 1
                            fieldIndex = fieldIndex + 1
                            fieldIndex = fieldIndex + 1
                            Me.myObject.RothIra1Account.StartingValue = _
                                        DataEntryFieldDefArray(fieldIndex).FieldAsCurrency
                            If Me.myObject.IsMarried Then
                                ' The spouse's Roth balance is slot 10.
                                fieldIndex = fieldIndex + 1
                                Me.myObject.RothIra2Account.StartingValue = _
                                        DataEntryFieldDefArray(fieldIndex).FieldAsCurrency
                            End If

                            'spacer
                            fieldIndex = fieldIndex + 1
                            ' Roth contribution lands at slot 13 when married, 10 when single.
                            fieldIndex = fieldIndex + 1
                            fieldIndex = fieldIndex + 1
                            Me.myObject.DepositRothIra1Instruction.DepositAmount = _
                                        DataEntryFieldDefArray(fieldIndex).FieldAsCurrency
                            If Me.myObject.IsMarried Then
                                ' The spouse's Roth contribution is slot 14, the last slot of the
                                ' married layout.
                                fieldIndex = fieldIndex + 1
                                Me.myObject.DepositRothIra2Instruction.DepositAmount = _
                                        DataEntryFieldDefArray(fieldIndex).FieldAsCurrency
                            End If


                            Select Case DataEntryActionCode
                                Case DataEntryButtons.FINISH
                                    DataEntryForQuickBuild = DataEntryAction.FINISHED
                                Case DataEntryButtons.NEXT
                                    ' Next goes to the 401(k) page, 70 + 1.
                                    NextStep = DataEntryStep.SETUPPAGE7
                                    DataEntryForQuickBuild = _
                                        DataEntryAction.RECURSIVE
                            End Select
                        End If

                End Select


            ' Page 7 asks for 401(k) balances and yearly contributions, for each person.
            Case 70 + 1
                ' Page 7 loads HelpQuickbuild7.
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpQuickbuild7


                RemoveDataEntryControls(Panel1)
                top = 20
                promptText = "This screen gets information about your 401(k) plan assets."
                promptText = promptText & vbCrLf
                LabelPrompt = CreateLabel(Panel1, promptText, _
                    top, 30, Panel1.Width - 60, ContentAlignment.TopLeft)

                'new top below label
                top = LabelPrompt.Height
                ' Panel2 is rebuilt under this page's label and receives 5 or 7 slots below.
                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                'prepare group one of outputs
                top = 7

                ReDim DataEntryFieldDefArray(nAs)

                fieldIndex = 0


                ' When married the slots are text, You, Spouse, spacer, text, You, Spouse (0 to
                ' 6). When single they run 0 to 4 without the Spouse rows.
                DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                    "Current value of all 401(k) accounts:"
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESECTIONHEAD

                fieldIndex = fieldIndex + 1

                ' Focus is on slot 1, the You balance.
                DataEntryFieldDefArray(fieldIndex).FieldHasFocus = True
                DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                    "You:"
                ' A negative 401(k) balance shows empty and zero shows as an amount, as on page 6.
                If Me.myObject.a401k1Account.StartingValue >= 0 Then
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                        ModuleDataSubRoutines.FormatDollars(Me.myObject.a401k1Account.StartingValue, "###,###,###,##0")
                End If
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDMONEY

                If Me.myObject.IsMarried Then
                    fieldIndex = fieldIndex + 1
                    DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                        "Spouse:"
                    If Me.myObject.a401k2Account.StartingValue >= 0 Then
                        DataEntryFieldDefArray(fieldIndex).FieldInitialValue _
                            = ModuleDataSubRoutines.FormatDollars(Me.myObject.a401k2Account.StartingValue, "###,###,###,##0")
                    End If
                    DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPENUMBER
                    DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDMONEY
                End If

                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldAsInteger = 0
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDNONE

                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                    "Yearly amount of 401(k) contributions until retirement:"
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESECTIONHEAD

                fieldIndex = fieldIndex + 1

                DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                    "You:"
                If Me.myObject.Deposit401k1Instruction.DepositAmount >= 0 Then
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                        ModuleDataSubRoutines.FormatDollars(Me.myObject.Deposit401k1Instruction.DepositAmount, "###,###,###,##0")
                End If
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDMONEY

                If Me.myObject.IsMarried Then
                    fieldIndex = fieldIndex + 1
                    DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                        "Spouse:"
                    If Me.myObject.Deposit401k2Instruction.DepositAmount >= 0 Then
                        DataEntryFieldDefArray(fieldIndex).FieldInitialValue _
                            = ModuleDataSubRoutines.FormatDollars(Me.myObject.Deposit401k2Instruction.DepositAmount, "###,###,###,##0")
                    End If
                    DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPENUMBER
                    DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDMONEY
                End If


                ' The trimmed array has 7 entries when married and 5 when single.
                ReDim Preserve DataEntryFieldDefArray(fieldIndex)
                top = LayOutControls(Panel2, top, DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = False
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True
                ' PROCESSRESPONSE7 sends the next button press to Case 70 + 3.
                NextStep = DataEntryStep.PROCESSRESPONSE7
                'set next step response
                DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON


            ' Processing for page 7. BACK rebuilds page 6 from the stored IRA values.
            Case 70 + 3
                Select Case DataEntryActionCode
                    Case DataEntryButtons.CANCEL
                        DataEntryForQuickBuild = DataEntryAction.CANCELLED
                    Case DataEntryButtons.BACK
                        NextStep = DataEntryStep.SETUPPAGE6

                        DataEntryForQuickBuild = DataEntryAction.RECURSIVE
                    Case DataEntryButtons.NEXT, DataEntryButtons.FINISH
                        errFlag = TestDataEntered(Me.myObject, DataEntryFieldDefArray, -1, -1)
                        If Not errFlag Then
                            ' Nothing is stored on this path, so the 401(k) balances and
                            ' contributions stay as they were.
                            NextStep = DataEntryStep.PROCESSRESPONSE7
                            'set next step response
                            DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON
                        Else
                            fieldIndex = 0
                            fieldIndex = fieldIndex + 1
                            ' Slot 1 gives the You 401(k) balance.
                            Me.myObject.a401k1Account.StartingValue = _
                                DataEntryFieldDefArray(fieldIndex).FieldAsCurrency

                            If Me.myObject.IsMarried Then
                                fieldIndex = fieldIndex + 1
                                ' Slot 2 gives the spouse's balance when married.
                                Me.myObject.a401k2Account.StartingValue = _
                                    DataEntryFieldDefArray(fieldIndex).FieldAsCurrency
                            End If

                            ' Together with the step below, this passes the spacer and text row.
                            ' The You contribution lands at 5 when married, 4 when single.
                            fieldIndex = fieldIndex + 1
                            fieldIndex = fieldIndex + 1

                            fieldIndex = fieldIndex + 1
                            Me.myObject.Deposit401k1Instruction.DepositAmount = _
                                DataEntryFieldDefArray(fieldIndex).FieldAsCurrency

                            If Me.myObject.IsMarried Then
                                fieldIndex = fieldIndex + 1
                                ' Slot 6, the last married slot, gives the spouse's contribution.
                                Me.myObject.Deposit401k2Instruction.DepositAmount _
                                    = DataEntryFieldDefArray(fieldIndex).FieldAsCurrency
                            End If
                            Select Case DataEntryActionCode
                                Case DataEntryButtons.FINISH
                                    DataEntryForQuickBuild = DataEntryAction.FINISHED
                                Case DataEntryButtons.NEXT
                                    ' Next goes to the benefits page, 80 + 1.
                                    NextStep = DataEntryStep.SETUPPAGE8
                                    DataEntryForQuickBuild = _
                                        DataEntryAction.RECURSIVE
                            End Select
                        End If

                End Select


            ' Page 8 asks for yearly social security and pension benefits, for each person.
            Case 80 + 1
                ' Page 8 loads HelpQuickbuild8.
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpQuickbuild8


                RemoveDataEntryControls(Panel1)
                top = 20
                promptText = "This screen gets information about benefits paid to you after retirement."
                promptText = promptText & vbCrLf
                LabelPrompt = CreateLabel(Panel1, promptText, _
                    top, 30, Panel1.Width - 60, ContentAlignment.TopLeft)

                'new top below label
                top = LabelPrompt.Height
                ' Panel2 is rebuilt under this page's label and receives 5 or 7 slots below, in
                ' the same layout as page 7.
                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                'prepare group one of outputs
                top = 7

                ReDim DataEntryFieldDefArray(nAs)

                fieldIndex = 0


                ' Same layout as page 7. Social security is at 1 (and 2), and the pension You
                ' field is at 5 when married, 4 when single.
                DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                    "Yearly social security benefit at age 65:"
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESECTIONHEAD

                fieldIndex = fieldIndex + 1

                DataEntryFieldDefArray(fieldIndex).FieldHasFocus = True
                DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                    "You:"
                ' Only amounts above zero are shown, so a zero benefit comes up empty. The same
                ' holds for every benefit field on this page.
                If Me.myObject.PensionSS1Account.ContingentAnnuitantLifeAnnuityAmount > 0 Then
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                        ModuleDataSubRoutines.FormatDollars(Me.myObject.PensionSS1Account.ContingentAnnuitantLifeAnnuityAmount, "###,###,###,##0")
                End If
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDMONEY

                If Me.myObject.IsMarried Then
                    fieldIndex = fieldIndex + 1
                    DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                        "Spouse:"
                    If Me.myObject.PensionSS2Account.ContingentAnnuitantLifeAnnuityAmount > 0 Then
                        DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                            ModuleDataSubRoutines.FormatDollars(Me.myObject.PensionSS2Account.ContingentAnnuitantLifeAnnuityAmount, "###,###,###,##0")
                    End If
                    DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPENUMBER
                    DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDMONEY
                End If

                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldAsInteger = 0
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDNONE

                fieldIndex = fieldIndex + 1
                DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                    "Yearly pension benefit at age 65:"
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPESECTIONHEAD

                fieldIndex = fieldIndex + 1

                DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                    "You:"
                ' The pension amount uses the same > 0 rule, so a zero pension shows empty.
                If Me.myObject.Pension1Account.SingleLifeAnnuityAmount > 0 Then
                    DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                        ModuleDataSubRoutines.FormatDollars(Me.myObject.Pension1Account.SingleLifeAnnuityAmount, "###,###,###,##0")
                End If
                DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDMONEY

                If Me.myObject.IsMarried Then
                    fieldIndex = fieldIndex + 1
                    DataEntryFieldDefArray(fieldIndex).FieldLabel = _
                        "Spouse:"
                    If Me.myObject.Pension2Account.SingleLifeAnnuityAmount > 0 Then
                        DataEntryFieldDefArray(fieldIndex).FieldInitialValue = _
                            ModuleDataSubRoutines.FormatDollars(Me.myObject.Pension2Account.SingleLifeAnnuityAmount, "###,###,###,##0")
                    End If

                    DataEntryFieldDefArray(fieldIndex).FieldType = FIELDTYPENUMBER
                    DataEntryFieldDefArray(fieldIndex).FieldEditTest = FIELDMONEY
                End If


                ' The trimmed array has 7 entries when married and 5 when single, as on page 7.
                ReDim Preserve DataEntryFieldDefArray(fieldIndex)
                top = LayOutControls(Panel2, top, DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = False
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True
                ' PROCESSRESPONSE8 sends the next button press to Case 80 + 3.
                NextStep = DataEntryStep.PROCESSRESPONSE8
                'set next step response
                DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON


            ' Processing for page 8. BACK rebuilds page 7 from the stored 401(k) values.
            Case 80 + 3
                Select Case DataEntryActionCode
                    Case DataEntryButtons.CANCEL
                        DataEntryForQuickBuild = DataEntryAction.CANCELLED
                    Case DataEntryButtons.BACK
                        NextStep = DataEntryStep.SETUPPAGE7
                        DataEntryForQuickBuild = DataEntryAction.RECURSIVE
                    Case DataEntryButtons.NEXT, _
                            DataEntryButtons.FINISH
                        errFlag = TestDataEntered(Me.myObject, DataEntryFieldDefArray, -1, -1)
                        If Not errFlag Then
                            ' Nothing is stored on this path. The benefit amounts and payout
                            ' options keep the values they had before.
                            NextStep = DataEntryStep.PROCESSRESPONSE8
                            'set next step response
                            DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON
                        Else
                            fieldIndex = 0
                            fieldIndex = fieldIndex + 1

                            ' Slot 1 is the You social security amount.
                            Me.myObject.PensionSS1Account.ContingentAnnuitantLifeAnnuityAmount = _
                                DataEntryFieldDefArray(fieldIndex).FieldAsCurrency
                            ' Each social security account is left with only the contingent
                            ' annuitant payout option True. Its amount is kept in
                            ' ContingentAnnuitantLifeAnnuityAmount to match.
                            Me.myObject.PensionSS1Account.TermCertainPayoutOption = _
                                False
                            Me.myObject.PensionSS1Account.ContingentAnnuitantPayoutOption = True
                            Me.myObject.PensionSS1Account.SingleLifeAnnuityPayoutOption = _
                                False

                            If Me.myObject.IsMarried Then
                                fieldIndex = fieldIndex + 1

                                ' Slot 2 is the spouse's amount when married, and the spouse's
                                ' account is given the same payout options as the You account.
                                Me.myObject.PensionSS2Account.ContingentAnnuitantLifeAnnuityAmount = _
                                    DataEntryFieldDefArray(fieldIndex).FieldAsCurrency

                                Me.myObject.PensionSS2Account.TermCertainPayoutOption = _
                                    False
                                Me.myObject.PensionSS2Account.ContingentAnnuitantPayoutOption = True
                                Me.myObject.PensionSS2Account.SingleLifeAnnuityPayoutOption = _
                                    False

                            End If

                            ' With the spacer step below, passes the spacer and text row to the
                            ' pension You field.
                            fieldIndex = fieldIndex + 1
                            'spacer
                            fieldIndex = fieldIndex + 1

                            fieldIndex = fieldIndex + 1
                            ' The You pension amount is slot 5 when married and 4 when single.
                            Me.myObject.Pension1Account.SingleLifeAnnuityAmount = _
                                DataEntryFieldDefArray(fieldIndex).FieldAsCurrency
                            ' Each pension is left with only the single life annuity option True,
                            ' matching the amount stored in SingleLifeAnnuityAmount.
                            Me.myObject.Pension1Account.TermCertainPayoutOption = _
                                False
                            Me.myObject.Pension1Account.ContingentAnnuitantPayoutOption = False
                            Me.myObject.Pension1Account.SingleLifeAnnuityPayoutOption = _
                                True

                            If Me.myObject.IsMarried Then
                                fieldIndex = fieldIndex + 1
                                ' The spouse's pension is slot 6 when married. When single this
                                ' block is skipped, and Pension2Account keeps its stored amount
                                ' and options.
                                Me.myObject.Pension2Account.SingleLifeAnnuityAmount = _
                                    DataEntryFieldDefArray(fieldIndex).FieldAsCurrency
                                Me.myObject.Pension2Account.TermCertainPayoutOption = _
                                    False
                                Me.myObject.Pension2Account.ContingentAnnuitantPayoutOption = False
                                Me.myObject.Pension2Account.SingleLifeAnnuityPayoutOption = _
                                    True

                            End If

                            Select Case DataEntryActionCode
                                Case DataEntryButtons.FINISH
                                    DataEntryForQuickBuild = DataEntryAction.FINISHED
                                Case DataEntryButtons.NEXT
                                    ' Next goes to the summary page, 90 + 1, which lists the
                                    ' stored plan instead of reading fields.
                                    NextStep = DataEntryStep.SETUPPAGE9
                                    DataEntryForQuickBuild = _
                                        DataEntryAction.RECURSIVE
                            End Select
                        End If

                End Select


            ' Page 9 shows a read-only summary of the plan instead of entry fields.
            Case 90 + 1
                ' Page 9 loads HelpQuickbuild9.
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpQuickbuild9


                RemoveDataEntryControls(Panel1)
                top = 20
                ' The prompt directs changes to the Back button, which matches this page's
                ' toolbar: Back is enabled and More is not.
                promptText = "This screen shows a summary of the financial information you entered. To make changes, use the back button to return to the associated screen to edit your data."
                promptText = promptText & vbCrLf
                LabelPrompt = CreateLabel(Panel1, promptText, _
                    top, 30, Panel1.Width - 60, ContentAlignment.TopLeft)

                'new top below label
                top = LabelPrompt.Height
                ' The grid is created inside this Panel2 at top 7.
                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                'prepare group one of outputs
                top = 7

                ' This page does not rebuild DataEntryFieldDefArray, and its processing case never
                ' reads it.
                DataGridView2 = CreateDataGridView(Panel2, top)
                ' Handlers are attached to the grid returned by CreateDataGridView each time this
                ' page is built.
                AddHandler DataGridView2.SelectionChanged, AddressOf DataGridView2_SelectionChanged
                ' The Resize and ColumnWidthChanged handlers are attached together with
                ' SelectionChanged on each build of this page.
                AddHandler DataGridView2.Resize, AddressOf DataGridView2_Resize
                AddHandler DataGridView2.ColumnWidthChanged, AddressOf DataGridView2_ColumnWidthChanged
                With DataGridView2
                    ' Clearing the columns first leaves exactly the Item and Value columns.
                    .ColumnCount = 0
                    ' Both header texts begin with a space. ItemCol and ValueCol are the column
                    ' names.
                    .Columns.Add("ItemCol", " Item")
                    .Columns.Add("ValueCol", " Value")
                    ' Users can neither add nor delete rows, so the grid holds only the rows added
                    ' by the two populate calls below.
                    .AllowUserToAddRows = False
                    .AllowUserToDeleteRows = False
                    ' Row heights fit the cells currently displayed, leaving the header cells out
                    ' of the calculation.
                    .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders
                    .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
                    ' EditProgrammatically together with ReadOnly keeps the user from editing
                    ' cells, so the summary cannot be changed from the grid.
                    .EditMode = DataGridViewEditMode.EditProgrammatically
                    .ReadOnly = True
                    ' Row headers are hidden, so only the Item and Value columns show.
                    .RowHeadersVisible = False
                End With

                ' Column widths are recalculated only when the form is not minimized.
                If Not Me.WindowState = FormWindowState.Minimized Then
                    ' Widths are worked out here, before any rows are added by the populate calls.
                    DisplayManager.ResizeColWidths(DataGridView2)
                End If
                'populate datagrid view
                'first show parameters
                objectRoutines.ParametersCollection.Item(1).PopulateOutlineGrid( _
                    Me.DataGridView2, True)
                ' Summary rows are appended after the parameter rows added just above.
                objectRoutines.Summary.PopulateOutlineGrid(Me.DataGridView2, True)


                ' Finish is enabled only on this page, and More is disabled here.
                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                ' More is off here because Case 90 + 3 has no NEXT branch to handle it.
                MoreToolStripButton.Enabled = False
                ToolStrip1.Enabled = True
                ' PROCESSRESPONSE9 sends the next button press to Case 90 + 3.
                NextStep = DataEntryStep.PROCESSRESPONSE9
                'set next step response
                DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON


            Case 90 + 3
                ' This page has no NEXT branch. Any button other than these three leaves the
                ' return value at its default.
                Select Case DataEntryActionCode
                    ' CANCEL returns CANCELLED. This function does not undo the values that
                    ' earlier pages stored on myObject.
                    Case DataEntryButtons.CANCEL
                        DataEntryForQuickBuild = DataEntryAction.CANCELLED
                    Case DataEntryButtons.BACK
                        ' Back rebuilds page 8 from the stored benefits.
                        NextStep = DataEntryStep.SETUPPAGE8
                        DataEntryForQuickBuild = DataEntryAction.RECURSIVE
                    ' FINISH ends the wizard without calling TestDataEntered, because this page
                    ' has no entry fields. Each earlier page stored its values when Next was
                    ' pressed on it.
                    Case DataEntryButtons.FINISH
                        DataEntryForQuickBuild = _
                            DataEntryAction.FINISHED
                End Select

        End Select

    End Function

End Class
