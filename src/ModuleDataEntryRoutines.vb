''' <summary>
''' Builds data-entry forms at run time from arrays of DataEntryFieldDefType and validates what the
''' user typed back into them. LayOutControls walks the array from top to bottom and creates a
''' caption label plus a combo box, check box, radio button or text box for each entry. It stores
''' each input control in the entry's FieldControl and returns the next free top position.
''' TestDataEntered later reads those controls back, applies the required and range rule named by
''' each edit test, writes converted values into the FieldAs* members and stops with a message at
''' the first bad field. The parsers ConvertCurrencyString, ScrubNumber and ConvertPercentString
''' signal blanks and failures through sentinel return values that callers branch on. SyncNumerics
''' reformats percent boxes while the user types, steered by the shared flags SomeFieldChanged and
''' IgnoreChangeEvent, and ParameterChangeDataError cross-checks parameter-change items against
''' living expenses and against each other.
''' </summary>
Module ModuleDataEntryRoutines
    ''' <summary>
    ''' Read by SyncNumerics: only while this is True does it write into the target box, leave a
    ''' lone "." being typed untouched, or return quietly from a blank box.
    ''' </summary>
    Friend SomeFieldChanged As Boolean
    ''' <summary>
    ''' SyncNumerics sets this True only for the moment it assigns Text to a box and resets it right
    ''' after, so handlers triggered by that assignment can tell the change came from code.
    ''' </summary>
    Friend IgnoreChangeEvent As Boolean

    ''' <summary>
    ''' Horizontal offset of the input column: input controls start at 10 + 250 = 260 pixels.
    ''' Captions sit in the strip from x = 15, which is 250 - LABELPADDING - LABELGAP = 240 pixels
    ''' wide.
    ''' </summary>
    Public CONTROLPADDING As Integer = 250

    ''' <summary>
    ''' Empties a panel of all its child controls and disposes each one, so the same panel can be
    ''' laid out again.
    ''' </summary>
    Public Sub RemoveDataEntryControls(ByVal Panel As Panel)

        With Panel
            ' Remove existing controls:
            Do While .Controls.Count > 0
                ' Index 0 is taken every pass because each Remove shifts the remaining controls
                ' down; the loop ends when Count reaches zero.
                Dim removedControl As Control = .Controls(0)
                .Controls.Remove(removedControl)
                ' Removing a control from the collection does not dispose it, so it is disposed
                ' here explicitly.
                removedControl.Dispose()
            Loop
            ' Repaints the panel after it has been emptied.
            .Refresh()
        End With
    End Sub
    ''' <summary>
    ''' Creates one row of controls for each FieldDefArray entry, starting at NextTop, and returns
    ''' the top position just below the last row. Each input control is stored in the entry's
    ''' FieldControl so that TestDataEntered can read it back later. The array is passed by
    ''' reference value, so the caller sees the FieldControl and FieldFillListException changes made
    ''' here. Tab order follows array order, and section heads and spacers take no tab stop.
    ''' </summary>
    Friend Function LayOutControls(ByVal ContainerObject As Panel, ByVal NextTop As Integer, ByVal FieldDefArray() As DataEntryFieldDefType) As Integer

        ' Starts at 0 and grows by one for each input control, so tab order equals array order.
        Dim UseTabIndex As Integer
        ' Never assigned, so it keeps its default of 0 and the loop covers the whole array.
        Dim StartOfControlSet As Integer
        ' Every case sets where the next row begins; that value is copied into NextTop at the end
        ' of each pass.
        Dim followingTop As Integer
        ' Holds the edit test with the required flag removed; LayOutControls uses it only to
        ' choose text box widths.
        Dim x As Integer
        Dim tempString As String
        Dim i As Integer, ctlHeight As Integer
        Dim newControl As Label, caption As String
        Dim MultiLine As Boolean = False
        Dim isDescriptionOrPlan As Boolean = False

        Dim NewComboControl As ComboBox
        Dim NewCheckControl As CheckBox
        Dim NewOptionControl As RadioButton
        Dim NewTextboxControl As TextBox

        Dim NewBlankControl As Label

        For i = StartOfControlSet To UBound(FieldDefArray)
            ' A required entry carries FIELDREQUIRED (128) added to its edit test, so 135 means a
            ' required FIELDAGE (7), and subtracting 128 gives 7 back. A value of exactly 128 is
            ' not above the flag and is kept unchanged.
            Dim needsExplicitTest As Boolean = (FieldDefArray(i).FieldEditTest > FIELDREQUIRED)
            If (needsExplicitTest) Then
                x = FieldDefArray(i).FieldEditTest - FIELDREQUIRED
            Else : x = FieldDefArray(i).FieldEditTest
            End If

            caption = FieldDefArray(i).FieldLabel
            ctlHeight = 0

            Select Case FieldDefArray(i).FieldType
                Case FIELDTYPESPACER
                    ' A spacer leaves FieldAsInteger blank lines of 12 pixels plus the usual
                    ' 7-pixel gap; for example, FieldAsInteger = 2 advances by 31 pixels.
                    followingTop = NextTop + (FieldDefArray(i).FieldAsInteger * 12) + 7
                Case FIELDTYPESECTIONHEAD
                    ' A section heading takes its text from FieldInitialValue, not from
                    ' FieldLabel.
                    tempString = FieldDefArray(i).FieldInitialValue
                    ' The heading spans from x = 30 to 30 pixels short of the container's right
                    ' edge, and its height is measured for wrapping by CreateLabel.
                    newControl = CreateLabel(ContainerObject, tempString, NextTop, 30, ContainerObject.Width - 60, ContentAlignment.TopLeft)
                    ctlHeight = newControl.Height
                    followingTop = NextTop + ctlHeight + 7
                Case FIELDTYPECOMBO
                    NewComboControl = New ComboBox()
                    ' Stored first so that TestDataEntered can later read the combo's Text through
                    ' the entry.
                    FieldDefArray(i).FieldControl = NewComboControl
                    NewComboControl.Anchor = AnchorStyles.Top Or AnchorStyles.Left
                    NewComboControl.Location = New Point(10 + CONTROLPADDING, NextTop)
                    ' The combo is as wide as a plain text box plus the width of the scroll-bar
                    ' arrow.
                    NewComboControl.Width = CHARWIDTH + SystemInformation.VerticalScrollBarWidth
                    NewComboControl.TabIndex = UseTabIndex
                    UseTabIndex += 1
                    ' FillListWithNames takes its flags in this order: accounts, insurances,
                    ' annuities, IRAs, pensions, persons, Third Party, then asset classes.
                    ' FILLLISTALL lists every kind of item except Third Party.
                    If FieldDefArray(i).FieldFillListOption = FILLLISTALL Then
                        FillListWithNames(NewComboControl,
                        True, True, True, True, True, True, False)
                    ElseIf FieldDefArray(i).FieldFillListOption = FILLLISTALLOWNER Then
                        ' The owner list holds Third Party, persons and accounts.
                        FillListWithNames(NewComboControl,
                        True, False, False, False, False, True, True)
                    ElseIf FieldDefArray(i).FieldFillListOption = FILLLISTALLFORINSURANCE Then
                        ' Produces the same list as the owner option.
                        FillListWithNames(NewComboControl,
                        True, False, False, False, False, True, True)
                    ElseIf FieldDefArray(i).FieldFillListOption = FILLLISTACCOUNTS Then
                        ' Lists accounts, insurances and annuities, preceded by Third Party.
                        FillListWithNames(NewComboControl,
                        True, True, True, False, False, False, True)
                    ElseIf FieldDefArray(i).FieldFillListOption = FILLLISTACCOUNTSDESTINATIONS Then
                        ' Lists accounts, IRAs, annuities and insurances, with no persons and no
                        ' Third Party.
                        FillListWithNames(NewComboControl,
                        True, True, True, True, False, False, False)
                    ElseIf FieldDefArray(i).FieldFillListOption = FILLLISTACCOUNTSNOIRAS Then
                        ' Same as the destinations list, except that pensions take the place of
                        ' IRAs.
                        FillListWithNames(NewComboControl,
                        True, True, True, False, True, False, False)
                    ElseIf FieldDefArray(i).FieldFillListOption = FILLLISTACCOUNTSNOIRASNOPENSIONS Then
                        ' Lists only accounts, annuities and insurances.
                        FillListWithNames(NewComboControl,
                        True, True, True, False, False, False, False)
                    ElseIf FieldDefArray(i).FieldFillListOption = FILLLISTPERSONS Then
                        ' Lists persons only.
                        FillListWithNames(NewComboControl,
                        False, False, False, False, False, True, False)
                    ElseIf FieldDefArray(i).FieldFillListOption = FILLLISTASSETCLASSES Then
                        ' Only the last flag is set, so the list holds just the asset class names
                        ' from MarketSimulation.
                        FillListWithNames(NewComboControl,
                        False, False, False, False, False, False, False, True)
                    End If
                    ' Every item equal to FieldFillListException is removed, and the member is
                    ' then cleared, so a later layout from the same array keeps that name in the
                    ' list.
                    If Len(FieldDefArray(i).FieldFillListException) > 0 Then
                        TrimListOfExcludedName(NewComboControl, FieldDefArray(i).FieldFillListException)
                        FieldDefArray(i).FieldFillListException = ""
                    End If

                    If NewComboControl.Items.Count > 0 Then
                        ' Scans the list for an item exactly equal to the initial value.
                        Dim ComboHasLifeExpectancyDefault As Boolean = False
                        For iItem As Integer = 0 To NewComboControl.Items.Count - 1
                            If (NewComboControl.Items.Item(iItem) = FieldDefArray(i).FieldInitialValue) Then
                                ComboHasLifeExpectancyDefault = True
                            End If
                        Next
                        ' There are three outcomes. An initial value found in the list is shown. A
                        ' non-empty value not in the list shows "Make new selection", which
                        ' TestDataEntered treats as no entry. An empty value leaves the box blank.
                        If ComboHasLifeExpectancyDefault Then
                            NewComboControl.Text = FieldDefArray(i).FieldInitialValue
                        ElseIf (Len(FieldDefArray(i).FieldInitialValue) > 0) Then
                            NewComboControl.Text = "Make new selection" ' to signify a newly considered calculation
                        Else
                            NewComboControl.Text = ""
                        End If
                    Else
                        NewComboControl.Text = ""
                    End If
                    NewComboControl.Visible = True
                    ContainerObject.Controls.Add(NewComboControl)
                    ' The caption label is right-aligned in the strip from x = 15 to x = 255,
                    ' beside the combo.
                    newControl = CreateLabel(ContainerObject, caption, NextTop, 15, CONTROLPADDING - LABELPADDING - LABELGAP, ContentAlignment.TopRight)
                    ctlHeight = newControl.Height
                    ' The row height is the taller of the possibly wrapped label and the combo,
                    ' plus a 7-pixel gap. For example, a 26-pixel label beside a 21-pixel combo
                    ' puts the next row 33 pixels lower.
                    If ctlHeight > NewComboControl.Height Then
                        followingTop = NextTop + ctlHeight + 7
                    Else
                        followingTop = NextTop + NewComboControl.Height + 7
                    End If
                    If FieldDefArray(i).FieldHasFocus Then
                        NewComboControl.Focus()
                    End If
                    ' Clears any text selection left over from assigning Text.
                    NewComboControl.SelectionStart = 0
                    NewComboControl.SelectionLength = 0
                Case FIELDTYPECHECK
                    ' A check box draws its own caption, so no separate label is created for it.
                    NewCheckControl = New CheckBox()
                    FieldDefArray(i).FieldControl = NewCheckControl
                    NewCheckControl.AutoSize = True
                    NewCheckControl.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
                    ' VB compares an empty string as equal to Nothing, so an empty initial value
                    ' leaves the box unchecked. Any other text is converted implicitly to Boolean
                    ' and so must read like "True" or "False".
                    If FieldDefArray(i).FieldInitialValue = Nothing Then
                        NewCheckControl.Checked = False
                    Else : NewCheckControl.Checked = FieldDefArray(i).FieldInitialValue
                    End If
                    NewCheckControl.Text = caption
                    NewCheckControl.Anchor = AnchorStyles.Top Or AnchorStyles.Left
                    NewCheckControl.TabIndex = UseTabIndex
                    UseTabIndex += 1
                    NewCheckControl.Visible = True
                    ContainerObject.Controls.Add(NewCheckControl)
                    ' The row height comes from the check box alone.
                    followingTop = NextTop + NewCheckControl.Height + 7
                    ' With the check mark on the right, the control's right edge is placed at 10 +
                    ' 250 + 15 = 275 minus its auto-sized width. The mark lines up at the input
                    ' column and the caption runs left into the label strip.
                    NewCheckControl.Location = New Point(10 + CONTROLPADDING + CHECKWIDTH - NewCheckControl.Width, NextTop)
                    If FieldDefArray(i).FieldHasFocus Then
                        NewCheckControl.Focus()
                    End If
                Case FIELDTYPEOPTION
                    ' Built the same way as the check box, with the caption drawn by the radio
                    ' button itself.
                    NewOptionControl = New RadioButton()
                    FieldDefArray(i).FieldControl = NewOptionControl
                    NewOptionControl.AutoSize = True
                    NewOptionControl.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
                    If FieldDefArray(i).FieldInitialValue = Nothing Then
                        NewOptionControl.Checked = False
                    Else : NewOptionControl.Checked = FieldDefArray(i).FieldInitialValue
                    End If
                    NewOptionControl.Text = caption
                    NewOptionControl.Anchor = AnchorStyles.Top Or AnchorStyles.Left
                    NewOptionControl.TabIndex = UseTabIndex
                    UseTabIndex += 1
                    NewOptionControl.Visible = True
                    ContainerObject.Controls.Add(NewOptionControl)
                    followingTop = NextTop + NewOptionControl.Height + 7
                    NewOptionControl.Location = New Point(10 + CONTROLPADDING + CHECKWIDTH - NewOptionControl.Width, NextTop)
                    If FieldDefArray(i).FieldHasFocus Then
                        NewOptionControl.Focus()
                    End If
                Case Else ' everything else is a text box
                    ' These flags are declared outside the loop, so they are reset for each text
                    ' box.
                    MultiLine = False
                    isDescriptionOrPlan = False
                    NewTextboxControl = New TextBox()
                    ' The default position is in the input column; the plan description overrides
                    ' it below.
                    NewTextboxControl.Location = New Point(10 + CONTROLPADDING, NextTop)
                    Dim wid As Integer
                    Select Case FieldDefArray(i).FieldType
                        Case FIELDTYPETEXT
                            ' State codes get the narrow 35-pixel width; other plain text uses 140
                            ' pixels.
                            If x = FIELDSTATECODE Then
                                wid = AGEWIDTH
                            Else : wid = CHARWIDTH
                            End If
                        Case FIELDTYPEDESCRIPTION
                            MultiLine = True
                            wid = CHARWIDTH + SystemInformation.VerticalScrollBarWidth
                            ' increase height of text box:
                            Dim newHeight As Single = NewTextboxControl.Height
                            ' A description box is 2.5 times the default height and scrolls
                            ' vertically.
                            NewTextboxControl.Height = newHeight * 2.5
                            NewTextboxControl.ScrollBars = ScrollBars.Vertical
                        Case FIELDTYPEPLANDESCRIPTION
                            MultiLine = True
                            ' The plan description runs wide from x = 30, is 440 pixels minus the
                            ' scroll-bar width, is five times the default height and gets no
                            ' caption label.
                            wid = 440 - SystemInformation.VerticalScrollBarWidth
                            NewTextboxControl.Location = New Point(30, NextTop) ' to override setting made above
                            NewTextboxControl.Height = NewTextboxControl.Height * 5
                            NewTextboxControl.ScrollBars = ScrollBars.Vertical
                            isDescriptionOrPlan = True
                        Case FIELDTYPEDATE, FIELDTYPENUMBER
                            ' Ages, ranks and priorities get the narrow 35-pixel box; other
                            ' numbers and dates get 80 pixels.
                            If ((x = FIELDAGE) Or (x = FIELDRANK)) Then
                                wid = AGEWIDTH
                            ElseIf (x = FIELDPRIORITY) Then
                                wid = AGEWIDTH
                            Else
                                wid = NUMBERWIDTH
                            End If
                        Case FIELDTYPEPERCENT
                            ' Percent boxes are 55 pixels wide.
                            wid = PERCENTWIDTH
                    End Select
                    FieldDefArray(i).FieldControl = NewTextboxControl
                    ' The initial text is shown as is; it is parsed only later, by
                    ' TestDataEntered.
                    NewTextboxControl.Text = FieldDefArray(i).FieldInitialValue
                    NewTextboxControl.Anchor = AnchorStyles.Top Or AnchorStyles.Left
                    NewTextboxControl.TabIndex = UseTabIndex
                    UseTabIndex += 1
                    NewTextboxControl.Visible = True
                    NewTextboxControl.Multiline = MultiLine
                    ContainerObject.Controls.Add(NewTextboxControl)
                    ' The width is applied after the box has been added to the container.
                    NewTextboxControl.Width = wid
                    ' The plan description has no caption, so only its own height sets the next
                    ' row.
                    If isDescriptionOrPlan Then
                        followingTop = NextTop + NewTextboxControl.Height + 7
                    Else
                        newControl = CreateLabel(ContainerObject, caption, NextTop, 15, CONTROLPADDING - LABELPADDING - LABELGAP, ContentAlignment.TopRight)
                        ctlHeight = newControl.Height

                        If ctlHeight > NewTextboxControl.Height Then
                            followingTop = NextTop + ctlHeight + 7
                        Else
                            followingTop = NextTop + NewTextboxControl.Height + 7
                        End If
                    End If
                    ' Focus combined with a zero-length selection puts the caret at the start
                    ' instead of selecting the initial text.
                    If FieldDefArray(i).FieldHasFocus Then
                        NewTextboxControl.Focus()
                        NewTextboxControl.SelectionStart = 0
                        NewTextboxControl.SelectionLength = 0
                    End If
            End Select
            ' Moves to the next row's top for the following entry.
            NextTop = followingTop
        Next i

        ' When the rows overflow and the panel shows a vertical scroll bar, a border is drawn and
        ' an empty label ELEMENTSPACING (7) pixels tall is added below the last row. This leaves a
        ' gap when scrolled to the bottom.
        If ContainerObject.VerticalScroll.Visible Then
            ContainerObject.BorderStyle = BorderStyle.FixedSingle
            NewBlankControl = New Label
            NewBlankControl.Height = ELEMENTSPACING
            NewBlankControl.Location = New Point(10 + CONTROLPADDING, NextTop)
            NewBlankControl.Text = ""
            ContainerObject.Controls.Add(NewBlankControl)
        End If
        ' The returned top lets callers place more content below the rows.
        Return NextTop
    End Function
    ''' <summary>
    ''' Validates each FieldDefArray entry by its edit test, reading text or check state from the
    ''' controls LayOutControls stored. Accepted values go into FieldAsString, FieldAsInteger,
    ''' FieldAsDate, FieldAsSingle, FieldAsDecimal, FieldAsCurrency or FieldAsBoolean. At the first
    ''' failure it shows a message and returns False, with i still pointing at the failing entry for
    ''' the message labels. The two optional indexes point at check-box entries in the same array,
    ''' the irrevocable-trust box (read for accounts) and the withdraw-income-only box (read for
    ''' withdrawals); -1 means none.
    ''' </summary>
    Friend Function TestDataEntered(ByVal myObject As PlanItem, ByVal FieldDefArray() As DataEntryFieldDefType, Optional ByVal theIrrevocableTrustIndex As Integer = -1, Optional ByVal theWithdrawIncomeOnlyIndex As Integer = -1) As Boolean

        Dim result As Boolean
        Dim choiceText As String
        Dim s As String
        Dim helpText As String = ""
        ' Catches errors raised before any case-specific trap is set. Each later On Error GoTo
        ' replaces this one and stays active for the following fields as well.
        On Error GoTo trapErrors

        Dim Title As String
        Dim i As Integer
        Dim HasOwner As Boolean
        Dim CheckIndex As Integer, colon As Integer
        Dim WithdrawalIncomeOnly As Boolean
        Dim needsExplicitTest As Boolean
        Dim CurrencyValue As Decimal
        Dim theValue As Decimal
        Dim thisEditTestValue As Integer
        Dim IntValue As Integer
        ' Used to detect a leading "+" in plus/minus money fields.
        Dim theFirstCharacter As String

        For i = 0 To UBound(FieldDefArray)
            ' These field types carry no text to test, so choiceText is empty for them.
            If ((FieldDefArray(i).FieldType = FIELDTYPEOPTION) _
            Or (FieldDefArray(i).FieldType = FIELDTYPECHECK) _
            Or (FieldDefArray(i).FieldType = FIELDTYPESPACER) _
            Or (FieldDefArray(i).FieldType = FIELDTYPESECTIONHEAD)) Then
                choiceText = ""
            ElseIf (FieldDefArray(i).FieldType = FIELDTYPECOMBO) Then
                ' FieldControl is declared As Object, so .text here and .Checked below are
                ' late-bound calls on whatever control was stored.
                choiceText = FieldDefArray(i).FieldControl.text
                ' The placeholder that LayOutControls shows for an initial value missing from the
                ' list is blanked in the box and counted as no entry.
                If choiceText = "Make new selection" Then
                    FieldDefArray(i).FieldControl.text = ""
                    choiceText = ""
                End If
            Else
                choiceText = FieldDefArray(i).FieldControl.text ' the input
            End If
            ' Decodes the required flag as in LayOutControls: above 128 means required, and the
            ' rest is the edit test.
            If (FieldDefArray(i).FieldEditTest > FIELDREQUIRED) Then
                needsExplicitTest = True
                thisEditTestValue = FieldDefArray(i).FieldEditTest - FIELDREQUIRED
            Else
                needsExplicitTest = False
                thisEditTestValue = FieldDefArray(i).FieldEditTest
            End If
            ' Only required fields with empty text arrive here; each case names the missing item
            ' in s and jumps to a message label. Edit tests not listed here, such as FIELDCHECK,
            ' fall through with nothing stored.
            If ((needsExplicitTest = True) And (Len(choiceText) = 0)) Then ' missing entry
                Select Case thisEditTestValue
                    Case FIELDTITLE ' 23
                        s = "title"
                        GoTo omittedEntry
                    Case FIELDPERIOD ' 11
                        s = "period"
                        GoTo omittedEntry
                    Case FIELDTEXT ' 2
                        s = "text"
                        GoTo omittedEntry
                    Case FIELDINSURED ' 15
                        GoTo missingInsured
                    Case FIELD2NDINSURED ' 16
                        GoTo missingJointInsured
                    Case FIELDOWNER ' 8
                        ' A blank owner always fails. HasOwner only decides whether the message
                        ' adds the Third Party hint, and it is set when the irrevocable-trust box
                        ' is checked on an account.
                        HasOwner = False
                        If (theIrrevocableTrustIndex <> -1) Then
                            ' irrevocable trust index value was passed in to this routine
                            CheckIndex = theIrrevocableTrustIndex
                            If (myObject.ObjectType = "account") Then ' don't test for other objects
                                If (FieldDefArray(CheckIndex).FieldControl.Checked) Then
                                    HasOwner = True
                                End If
                            End If
                        End If
                        GoTo missingOwner
                    Case FIELDYEAR, FIELDSTARTYEAR, FIELDPARMCHANGESTARTYEAR ' 3, 18, 22
                        s = "year"
                        GoTo omittedEntry
                    Case FIELDDATE ' 1
                        s = "date"
                        GoTo omittedEntry
                    Case FIELDPERCENT ' 4
                        s = "percentage"
                        GoTo omittedEntry
                    Case FIELDMONEY ' 5
                        ' A blank required amount is accepted only for a withdrawal whose
                        ' income-only box is checked; in that case nothing is stored and the loop
                        ' moves on.
                        WithdrawalIncomeOnly = False
                        If (theWithdrawIncomeOnlyIndex <> -1) Then
                            ' "withdraw income only" checkbox index value was passed in to this routine
                            CheckIndex = theWithdrawIncomeOnlyIndex
                            If (myObject.ObjectType = "withdrawal") Then
                                If (FieldDefArray(CheckIndex).FieldControl.Checked) Then
                                    WithdrawalIncomeOnly = True
                                End If
                            End If
                        End If
                        If (Not WithdrawalIncomeOnly) Then ' $ amount was not entered
                            ' For these object types the message asks only for the amount; for
                            ' other types it offers the income-only check box as an alternative.
                            If (myObject.ObjectType = "params") _
                            OrElse (myObject.ObjectType = "summary") _
                            OrElse (myObject.ObjectType = "insurance") _
                            OrElse (myObject.ObjectType = "annuity") Then
                                s = "amount"
                            Else : s = "checkmark for ""Withdraw Income Only"", or the amount"
                            End If
                            GoTo omittedEntry
                        End If
                    Case FIELDPRIORITY ' 6
                        s = "priority"
                        GoTo omittedEntry
                    Case FIELDAGE ' 7
                        s = "age"
                        GoTo omittedEntry
                    Case FIELDRANK ' 17
                        s = "sequence number"
                        GoTo omittedEntry
                    Case FIELDSTATECODE ' 12
                        s = "state code"
                        GoTo omittedEntry
                    Case FIELDDESTINATION ' 13
                        s = "destination"
                        GoTo omittedEntry
                    Case FIELDBENEFICIARY ' 14
                        s = "beneficiary"
                        GoTo omittedEntry
                End Select
            Else ' entry was made; or optional entry; test it for reasonable data
                ' Reached for any field with text and for optional fields even when blank; several
                ' cases below turn a blank optional field into a sentinel.
                Select Case thisEditTestValue
                    ' The text is stored before the uniqueness test, and TitleIsUnique decides
                    ' whether it clashes with another object's name.
                    Case FIELDTITLE ' titles must be unique names of all objects
                        FieldDefArray(i).FieldAsString = choiceText
                        If (Not TitleIsUnique(myObject, choiceText)) Then
                            GoTo duplicateName
                        End If
                    ' Text-like edit tests are copied unchanged, with no format check.
                    Case FIELDDESTINATION, FIELDBENEFICIARY
                        FieldDefArray(i).FieldAsString = choiceText
                    Case FIELDTEXT, FIELDSTATECODE, FIELDASSETCLASS
                        FieldDefArray(i).FieldAsString = choiceText
                    Case FIELDOWNER, FIELDINSURED, FIELD2NDINSURED
                        FieldDefArray(i).FieldAsString = choiceText
                    Case FIELDYEAR, FIELDSTARTYEAR, FIELDPARMCHANGESTARTYEAR ' int
                        ' A blank optional year leaves FieldAsInteger untouched, except for a
                        ' parameter-change start year, which becomes -1.
                        If (Len(choiceText) > 0) Then
                            On Error GoTo trapBadIntegerEntry
                            IntValue = CInt(choiceText)
                            ' A minus sign on a start year or parameter-change start year acts as
                            ' a skip flag: "-2030" stores 2030 and sets myObject.IgnoreNow.
                            If ((thisEditTestValue = FIELDSTARTYEAR) _
                            AndAlso (IntValue < 0)) _
                            OrElse ((thisEditTestValue = FIELDPARMCHANGESTARTYEAR) _
                            AndAlso (IntValue < 0)) Then ' flag for "skip"
                                IntValue = Math.Abs(IntValue)
                                myObject.IgnoreNow = True
                            End If
                            FieldDefArray(i).FieldAsInteger = IntValue
                            ' Accepted years run from 1951 to 2399; 1950 and 2400 themselves are
                            ' rejected.
                            If (1950 < FieldDefArray(i).FieldAsInteger _
                            And FieldDefArray(i).FieldAsInteger < 2400) Then
                                'OK
                            Else : GoTo theMissedValue
                            End If
                        Else : If thisEditTestValue = FIELDPARMCHANGESTARTYEAR Then
                                ' -1 marks a parameter-change start year left blank;
                                ' ParameterChangeDataError reports a negative effective year as
                                ' missing.
                                FieldDefArray(i).FieldAsInteger = -1
                            End If
                        End If
                    Case FIELDDATE 'date
                        If (Len(choiceText) > 0) Then
                            On Error GoTo trapBadDate
                            ' Text that CDate cannot read jumps to trapBadDate.
                            FieldDefArray(i).FieldAsDate = CDate(choiceText)
                            ' Dates before 1 January 1800 are reported as unreasonable.
                            If FieldDefArray(i).FieldAsDate < #1/1/1800# Then
                                GoTo badDateValue
                            End If
                        End If
                    Case FIELDPERCENT ' 4 - 0% is OK, error or negative value is not
                        On Error GoTo trapMissedPercentEntry
                        ' A blank entry returns -1 with result True, so an optional blank percent
                        ' is stored as -1. "5%" and "5" both store 0.05, while "0.5" without a
                        ' sign fails.
                        theValue = _
                            ConvertPercentString( _
                            choiceText, _
                            result)
                        If (Not result) Then
                            GoTo trapMissedPercentEntry
                        End If
                        FieldDefArray(i).FieldAsSingle = theValue
                        FieldDefArray(i).FieldAsDecimal = theValue
                    Case FIELDPERCENTPLUSMINUS ' 20
                        On Error GoTo trapMissedPercentEntry
                        Dim isNegativeValue As Boolean
                        isNegativeValue = False
                        ' The leading minus is stripped here and kept as a flag, because
                        ' ConvertPercentString rejects negative values.
                        choiceText = choiceText.Trim
                        If (choiceText.StartsWith("-")) Then ' is always negative, or decrease
                            isNegativeValue = True
                            choiceText = choiceText.Substring(1)
                        End If
                        theValue = _
                        ConvertPercentString( _
                        choiceText, _
                        result)
                        If (Not result) Then
                            GoTo trapMissedPercentEntry
                        End If
                        ' A decrease of more than 100% is refused; "-150%" gives 1.5 here.
                        If (theValue > 1.0) AndAlso isNegativeValue Then
                            GoTo trapTooLargePercentDecrease
                        End If
                        ' A blank entry, or a bare "-", keeps -1. Anything else is stored as a
                        ' multiplier: "5%" becomes 1.05 and "-5%" becomes 0.95.
                        If (theValue = -1) Then
                            ' OK - same as blank
                        Else
                            If (isNegativeValue) Then
                                theValue = 1 - theValue
                            Else
                                theValue = 1 + theValue
                            End If
                        End If
                        FieldDefArray(i).FieldAsSingle = theValue
                        FieldDefArray(i).FieldAsDecimal = theValue
                    Case FIELDMONEY ' 5
                        ' Typing an amount while the income-only box is checked on a withdrawal is
                        ' reported as a conflict.
                        If (theWithdrawIncomeOnlyIndex <> -1) Then
                            ' "withdraw income only" checkbox index value was passed in to this routine
                            CheckIndex = theWithdrawIncomeOnlyIndex
                            If (myObject.ObjectType = "withdrawal") Then
                                If (FieldDefArray(CheckIndex).FieldControl.Checked _
                                AndAlso (choiceText.Length > 0)) Then
                                    helpText = "You mistakenly have specified both the """ _
                                    & FieldDefArray(i).FieldLabel _
                                    & """ field and the """ _
                                    & FieldDefArray(CheckIndex).FieldLabel _
                                    & """ field."
                                    GoTo conflictingEntries
                                End If
                            End If
                        End If
                        On Error GoTo trapBadNumberEntry
                        ' A return of 0 with result False means the text could not be read. A
                        ' return of -1 means the value is out of range (negative, under 0.5, or
                        ' 1,000,000,000 or more) and is reported as unreasonable.
                        CurrencyValue = ConvertCurrencyString( _
                        choiceText, _
                        result)
                        If (Not result) Then
                            If CurrencyValue = 0 Then
                                GoTo trapBadNumberEntry
                            ElseIf CurrencyValue < 0 Then
                                GoTo theMissedValue ' a negative entry value field validation
                            End If
                        End If
                        ' The value is already whole, because ConvertCurrencyString rounds it.
                        FieldDefArray(i).FieldAsCurrency = Math.Round(CurrencyValue, 0)
                    Case FIELDMONEYPLUSMINUS ' 21
                        ' A blank entry becomes -1, meaning no change.
                        If (Len(choiceText) = 0) Then
                            ' a blank money field becomes -1
                            FieldDefArray(i).FieldAsCurrency = -1
                        Else
                            On Error GoTo trapBadNumberEntry
                            ' A leading "+" is removed because ScrubNumber's strict mode rejects
                            ' it, which would turn "+500" into an unreadable entry.
                            theFirstCharacter = Mid(choiceText, 1, 1)
                            If (theFirstCharacter = "+") Then
                                choiceText = Mid(choiceText, 2, Len(choiceText) - 1)
                            End If
                            CurrencyValue = ConvertCurrencyString( _
                            choiceText, _
                            result, _
                            AllowNegative:=True)
                            ' On failure, 0 means unreadable text, while -1 (out of the
                            ' ±1,000,000,000 range, or a positive value under 0.5) falls in the
                            ' -100..0 band and is reported as unreasonable.
                            If (Not result) Then
                                If CurrencyValue = 0 Then
                                    GoTo trapBadNumberEntry
                                ElseIf (CurrencyValue > -100) AndAlso (CurrencyValue < 0) Then
                                    GoTo theMissedValue
                                End If
                            End If
                            CurrencyValue = Math.Round(CurrencyValue, 0)
                            ' After rounding, negatives between -100 and 0 are refused: "-50" is
                            ' too small, while "-100" is accepted.
                            If (CurrencyValue > -100) AndAlso (CurrencyValue < 0) Then
                                GoTo tooSmallNegative
                            End If
                            ' Zero is stored as -1, the same as blank, so "0" also means no
                            ' change.
                            If (CurrencyValue = 0) Then
                                CurrencyValue = -1
                            End If
                            FieldDefArray(i).FieldAsCurrency = CurrencyValue
                        End If
                    Case FIELDPARMCHANGEMONEY ' 19
                        ' Same blank-to-minus-one rule; otherwise only non-negative amounts are
                        ' accepted.
                        If (Len(choiceText) = 0) Then
                            ' a blank money field becomes -1
                            FieldDefArray(i).FieldAsCurrency = -1
                        Else
                            On Error GoTo trapBadNumberEntry
                            CurrencyValue = _
                            ConvertCurrencyString(choiceText, result)
                            If (Not result) Then
                                If CurrencyValue = 0 Then
                                    GoTo trapBadNumberEntry
                                ElseIf CurrencyValue < 0 Then
                                    GoTo theMissedValue ' a negative entry value field validation
                                End If
                            End If
                            FieldDefArray(i).FieldAsCurrency = Math.Round(CurrencyValue, 0)
                        End If
                    Case FIELDPRIORITY ' 6 - not a required entry but if there, must be between 1 and IMAGELEFTMARGIN
                        If (Len(choiceText) > 0) Then
                            On Error GoTo trapBadIntegerEntry
                            FieldDefArray(i).FieldAsInteger = CInt(choiceText)
                            ' An optional priority must lie in 1..IMAGELEFTMARGIN, that is 1 to
                            ' 100.
                            If (0 < FieldDefArray(i).FieldAsInteger _
                            And FieldDefArray(i).FieldAsInteger <= IMAGELEFTMARGIN) Then
                                'OK
                            Else : GoTo theMissedValue
                            End If
                        End If
                    Case FIELDAGE, FIELDRANK ' 7, 17
                        If (Len(choiceText) > 0) Then
                            On Error GoTo trapBadIntegerEntry
                            FieldDefArray(i).FieldAsInteger = CInt(choiceText)
                            ' Ages and ranks must lie in 1..199.
                            If (0 < FieldDefArray(i).FieldAsInteger _
                            And FieldDefArray(i).FieldAsInteger < 200) Then
                                'OK
                            Else : GoTo theMissedValue
                            End If
                        End If
                    Case FIELDPERIOD
                        If (Len(choiceText) > 0) Then
                            On Error GoTo trapBadIntegerEntry
                            ' Periods follow the same 1..199 range as ages.
                            FieldDefArray(i).FieldAsInteger = CInt(choiceText)
                            If (0 < FieldDefArray(i).FieldAsInteger _
                            And FieldDefArray(i).FieldAsInteger < 200) Then
                                'OK
                            Else : GoTo theMissedValue
                            End If
                        End If
                    ' Check and option fields take their state straight from the control, so
                    ' FieldControl must be a CheckBox or RadioButton for these.
                    Case FIELDCHECK ' 10
                        FieldDefArray(i).FieldAsBoolean = FieldDefArray(i).FieldControl.Checked
                    Case FIELDOPTION ' 9
                        FieldDefArray(i).FieldAsBoolean = FieldDefArray(i).FieldControl.Checked
                End Select
            End If
        Next i

        ' Success:
        TestDataEntered = True
        Exit Function
        ' Failure
duplicateName:
        ' The message quotes the rejected name and the field's full label.
        ShowMsgBox("You mistakenly have entered the name """ _
        & choiceText _
        & """ for field """ _
        & FieldDefArray(i).FieldLabel _
        & """, but that name is a duplicate of another.  " _
        & vbNewLine _
        & "Please change your entry.",
               vbExclamation + vbOKOnly,
               "Forecaster", MessageBoxButtons.OK)
        TestDataEntered = False
        Exit Function
' Shared by range failures in years, priorities, ages, periods, ranks and money amounts.
theMissedValue:
        ShowMsgBox("You mistakenly have entered an unreasonable data value in the  """ _
        & FieldDefArray(i).FieldLabel _
        & """ field." _
        & vbNewLine _
        & "Please change your entry.",
               vbExclamation + vbOKOnly,
               "Forecaster", MessageBoxButtons.OK)
        TestDataEntered = False
        Exit Function
' Reached only from plus/minus money fields whose rounded value lies between -100 and 0.
tooSmallNegative:
        ShowMsgBox("You mistakenly have entered a too small negative dollar" _
        & vbNewLine _
        & "value (between 0 and -100) in the  """ _
        & FieldDefArray(i).FieldLabel _
        & """ field." _
        & vbNewLine _
        & "Please change your entry.",
               vbExclamation + vbOKOnly,
               "Forecaster", MessageBoxButtons.OK)
        TestDataEntered = False
        Exit Function
' s, set by the missing-entry cases above, names what was left out.
omittedEntry:
        helpText = "You mistakenly have omitted the " _
        & s _
        & " in the """ _
        & FieldDefArray(i).FieldLabel _
         & """ field." _
         & vbNewLine _
         & "Please enter this neccessary data."
        ' A required percent field gets an extra note that 0 is an acceptable entry.
        If thisEditTestValue = FIELDPERCENT Then
            helpText = helpText & " A zero is allowed, if that is your intent."
        End If
        ShowMsgBox(helpText,
               vbExclamation + vbOKOnly,
               "Forecaster", MessageBoxButtons.OK)
        TestDataEntered = False
        Exit Function
' Catches runtime errors raised while the initial handler is still the active one.
trapErrors:
        ShowMsgBox("You mistakenly have entered an incorrect data value " _
        & "in the """ _
        & FieldDefArray(i).FieldLabel _
        & """ field." _
        & vbNewLine _
        & "Please change your entry to the correct format.",
               vbExclamation + vbOKOnly,
               "Forecaster", MessageBoxButtons.OK)
        TestDataEntered = False
        Exit Function
' helpText already names both conflicting fields' labels.
conflictingEntries:
        ShowMsgBox(helpText & " Please change your entries.",
               vbExclamation + vbOKOnly,
               "Forecaster", MessageBoxButtons.OK)
        TestDataEntered = False
        Exit Function
' The insured, joint-insured and owner messages jump to showTheMsgBox, skipping the "For the field
' labeled" prefix that isError adds.
missingInsured:
        helpText = "You did not specify the insured person. " _
        & "This policy needs an insured person for death benefits" _
        & " to be paid."
        GoTo showTheMsgBox
missingJointInsured:
        helpText = "You did not specify the joint insured person. " _
        & "A ""Second-To-Die Policy"" needs a joint insured person."
        GoTo showTheMsgBox
missingOwner:
        helpText = "You did not specify an owner. " _
        & "This account needs an owner for tax determinations."
        If (HasOwner) Then
            helpText = helpText _
            & vbNewLine _
            & "(Use ""Third Party"" if owned outside your estate.)"
        End If
        GoTo showTheMsgBox
' TestCultureInfo.WrongDateFormatErrorMsg reports the bad date, so this path skips showTheMsgBox
' and just returns False.
trapBadDate:
        TestCultureInfo.WrongDateFormatErrorMsg(FieldDefArray(i).FieldLabel, choiceText, myObject.Title)
        GoTo exitWithFailure
' Like the traps below, this appends to helpText and then lets isError prefix the field name.
badDateValue:
        helpText = helpText _
        & """" _
                & FieldDefArray(i).FieldControl.text _
                & """ is not a reasonable date value."
        GoTo isError

' Reached both from conversion errors and from ConvertCurrencyString returning 0 with result
' False.
trapBadNumberEntry:
        helpText = helpText _
        & """" _
        & FieldDefArray(i).FieldControl.text _
        & """ is not correctly formatted for a money value. " _
        & "It must be a number between 1 and 1,000,000,000."
        GoTo isError

' Reached when CInt cannot read a year, priority, age, rank or period.
trapBadIntegerEntry:
        helpText = helpText _
        & """" _
        & FieldDefArray(i).FieldControl.text _
        & """ is not a valid number."
        GoTo isError

' BadPercentEntryErrorMsgText supplies the explanation that follows the quoted entry.
trapMissedPercentEntry:
        helpText = helpText _
        & """" _
        & FieldDefArray(i).FieldControl.text _
                & """ " _
        & BadPercentEntryErrorMsgText()
        GoTo isError ' to finish message and exit
' Unlike the other traps, this replaces helpText instead of appending to it, then falls into
' isError.
trapTooLargePercentDecrease:
        helpText = " the percentage factor of """ _
        & FieldDefArray(i).FieldControl.text _
                & """ " _
                & " exceeds -100%. Please reduce."
' Uses the label text before the first colon, so "Start Year:" becomes "Start Year"; a label
' without a colon is used whole.
isError:
        colon = InStr(FieldDefArray(i).FieldLabel, ":")
        If (colon > 0) Then
            Title = Microsoft.VisualBasic.Left(FieldDefArray(i).FieldLabel, colon - 1)
        Else
            Title = FieldDefArray(i).FieldLabel
        End If
        helpText = "For the field labeled " _
        & """" _
                & Title _
                & """" _
                & ", " _
        & helpText
' Every failure path except trapBadDate ends by showing helpText here.
showTheMsgBox:
        ShowMsgBox(helpText,
               vbExclamation + vbOKOnly,
               "Forecaster", MessageBoxButtons.OK)
' All failure paths converge here to return False.
exitWithFailure:
        TestDataEntered = False
        Exit Function
        Resume
    End Function
    ''' <summary>
    ''' Sets Success True for a whole number of 40 or more. For a smaller number, or text CInt
    ''' cannot read, it asks whether to continue and sets Success from the answer. Success is
    ''' written but never read.
    ''' </summary>
    Friend Sub TestTrialValue(ByVal Number As String, ByRef Success As Boolean)
        On Error GoTo trapBadNumber
        Dim value As Integer
        ' CInt rounds, so "39.6" becomes 40 and is accepted.
        value = CInt(Number)
        If (value < 40) Then
            ' do nothing
        Else
            Success = True
            Exit Sub
        End If
        ' fall thru after an error:
trapBadNumber:
        ' A blank entry is shown as "-blank-"; Number is ByVal, so the caller's string is
        ' unchanged.
        If (Number = "" Or Number = Nothing) Then
            Number = "-blank-"
        End If
        If ShowMsgBox( _
        """" & Number & """" _
        & " is not a large enough trial value for a valid simulation." _
        & vbNewLine _
       & "Continue anyway?", vbYesNo + vbQuestion, "Forecaster", MessageBoxButtons.OK) = MsgBoxResult.Yes Then
            Success = True
        Else
            Success = False
        End If
    End Sub

    ''' <summary>
    ''' Adds up the converted values of four percent boxes. A positive total, or
    ''' TestAllForSpecificSDForAccountROI returning True, sets AllVariancesZero False and returns
    ''' True. Otherwise it sets AllVariancesZero True and returns the user's answer to whether to
    ''' continue.
    ''' </summary>
    Friend Function TestVariances(ByVal Source1 As TextBox, ByVal Source2 As TextBox, ByVal Source3 As TextBox, ByVal Source4 As TextBox) As Boolean

        Dim myResult As Boolean
        Dim number As Decimal
        number = 0
        number = number + ConvertPercentString(Source1.Text, myResult)
        number = number + ConvertPercentString(Source2.Text, myResult)
        number = number + ConvertPercentString(Source3.Text, myResult)
        number = number + ConvertPercentString(Source4.Text, myResult)

        ' OrElse means TestAllForSpecificSDForAccountROI runs only when the total is not positive.
        If number > 0 OrElse TestAllForSpecificSDForAccountROI() Then
            AllVariancesZero = False
            myResult = True ' do not re-edit
        Else
            ' all variances are 0%
            AllVariancesZero = True
            ' ask if sure
            If (ShowMsgBox("Your ROI variations and COLA variations are all 0%." _
            & vbNewLine _
            & "This will not produce a valid simulation." _
            & vbNewLine _
            & "Continue anyway?",
            vbYesNo + vbQuestion, "Forecaster", MessageBoxButtons.OK) = MsgBoxResult.Yes) Then
                myResult = True ' re-edit ok
            Else
                myResult = False
            End If
        End If
        TestVariances = myResult

    End Function
    ''' <summary>
    ''' Returns the box's text normalised through CInt and Format, for example "0012" becomes "12"
    ''' and "12.7" becomes "13", with Success True. On failure it shows a message and returns the
    ''' original text with Success False.
    ''' </summary>
    Friend Function TestInteger( _
    ByVal Source As TextBox, _
    ByRef Success As Boolean) _
    As String
        ' returns the number cast as an integer, if true
        Dim IntegerValue As Integer = 0

        On Error GoTo trapBadNumber
        Dim stringIn As String = Source.Text
        IntegerValue = CInt(stringIn)
        Dim myReturnString As String = Format(IntegerValue)
        Success = True
        TestInteger = myReturnString
        Exit Function
trapBadNumber:
        Dim s As String
        ' The box's Tag, when set, names the field in the message.
        If Len(Source.Tag) > 0 Then s = " in the field for """ & Source.Tag & """"
        ' Blank text compares equal to Nothing in VB, so an empty box is shown as "-blank-".
        If stringIn = Nothing Then stringIn = "-blank-"
        ShowMsgBox( _
        """" _
        & stringIn _
        & """" _
        & s _
        & " is not a valid number. Please enter a new number.", vbExclamation, "Forecaster", MessageBoxButtons.OK)
        ' fall thru after an error:
        myReturnString = stringIn
        Success = False
        TestInteger = myReturnString
    End Function
    ''' <summary>
    ''' Only checks and reports; the converted amount is discarded, and Success carries the result
    ''' back.
    ''' </summary>
    Friend Sub TestCurrencyString( _
    ByVal Source As TextBox, _
    ByRef Success As Boolean)

        Dim s As String = ""
        ConvertCurrencyString(Source.Text, Success)
        If (Not Success) Then
            If Len(Source.Tag) > 0 Then s = " in the field for """ & Source.Tag & """"
            ShowMsgBox("You mistakenly have entered a money value, """ _
            & Source.Text _
            & """" _
            & s _
            & ", that is not correctly formatted for a money value. " _
            & "It must be a number between 1 and 1,000,000,000. Please enter a new number.",
            vbExclamation,
            "Forecaster", MessageBoxButtons.OK)
        End If
    End Sub
    ''' <summary>
    ''' Keeps only the success flag from ConvertPercentString and discards the value.
    ''' </summary>
    Friend Sub TestPercentString( _
    ByVal Source As String, _
    ByRef Success As Boolean)
        ConvertPercentString(Source, Success)
    End Sub
    ''' <summary>
    ''' With AllowBlank, an empty box passes without parsing. Otherwise SyncNumerics validates the
    ''' box and reformats it in place, using the same box as both source and target.
    ''' </summary>
    Friend Sub TestPercentEntry( _
    ByVal Source As TextBox, _
    ByRef Success As Boolean, _
    Optional ByVal AllowBlank As Boolean = False)

        If (AllowBlank And Source.Text.Length = 0) Then
            Success = True
        Else
            Success = SyncNumerics(Source, Source)
        End If
    End Sub
    ''' <summary>
    ''' Parses Source as a percent. On success it writes FormatPercent(value × Factor) into Target
    ''' when SomeFieldChanged is True, reformats Source and restores the caret. It returns True for
    ''' valid text or text left alone mid-typing, and False after showing an error or for a blank
    ''' box while typing. Factor scales only what goes into Target; Source is always shown unscaled.
    ''' </summary>
    Friend Function SyncNumerics( _
    ByRef Target As TextBox, _
ByVal Source As TextBox, _
    Optional ByVal Factor As Decimal = 1) _
 As Boolean

        Dim OK As Boolean
        Dim theValidText As String = ""
        Dim SelectLength As Long
        ' The caret is saved because rewriting Text resets it, and it is put back on every exit
        ' that changes the box.
        Dim SelectPosition As Long = Source.SelectionStart
        SelectLength = Source.SelectionLength
        ' A lone "." or ".%" with the caret just after the point is left as is while typing, so
        ' the user can go on to ".5".
        Dim sourceFieldHaspecialText As Boolean = (SelectPosition = 1) And (Source.Text = "." Or Source.Text = ".%") And SomeFieldChanged
        If sourceFieldHaspecialText Then
            SyncNumerics = True
            Exit Function
        End If
        ' Text such as "5.10" while typing returns early, so reformatting does not drop the zero
        ' just typed.
        If JustTypedTrailingZeroInFractionPart(SelectPosition, Source.Text) Then
            SyncNumerics = True
            Exit Function
        End If
        Dim theDecimalValue As Decimal = ConvertPercentString(Source.Text, OK)
        ' On the typing path the function exits here without a message, so its result is the
        ' default False.
        If (theDecimalValue = -1) Then
            ' this only occurs for a blank percentage field
            If SomeFieldChanged Then
                Source.SelectionStart = 1
                Exit Function
            End If
            OK = False
        End If
        ' While typing, the target shows "?" until the entry becomes valid.
        If OK = False Then ' syntax error
            If SomeFieldChanged Then
                IgnoreChangeEvent = True
                Target.Text = "?"
                IgnoreChangeEvent = False
            End If

            If Len(Source.Tag) > 0 Then
                theValidText = " in the field for """ & Source.Tag & """"
            End If
            Dim s As String
            ' A blank box gets its own wording instead of quoting empty text.
            If theDecimalValue = -1 Then
                s = "You mistakenly have entered a blank value"
            Else : s = "You mistakenly have entered a percent value, """ _
                & Source.Text _
                & """"
            End If
            s = s & theValidText _
            & ", that " _
            & BadPercentEntryErrorMsgText() _
            & " Please enter a new number."
            ShowMsgBox(s,
            vbExclamation, "Forecaster", MessageBoxButtons.OK)
            ' The caret goes back where the user left it.
            Source.SelectionStart = SelectPosition

            SyncNumerics = False
        Else ' no error
            If SomeFieldChanged Then
                ' Target is written only when its text would actually change, avoiding a needless
                ' change event.
                Dim ReturnText As String = ModuleSubRoutines.FormatPercent(theDecimalValue * Factor)
                If (Not Target.Text = ReturnText) Then
                    IgnoreChangeEvent = True
                    Target.Text = ReturnText
                    IgnoreChangeEvent = False
                End If
            End If
            ' Mid with the 1-based SelectPosition reads the character just left of the caret; when
            ' that is ".", Source is not rewritten, so "5." survives mid-entry.
            If (SelectPosition > 0) Then
                If (Not (Mid(Source.Text, SelectPosition, 1) = ".")) Then Source.Text = ModuleSubRoutines.FormatPercent(theDecimalValue)
            Else
                Source.Text = ModuleSubRoutines.FormatPercent(theDecimalValue)
            End If
            Source.SelectionStart = SelectPosition
            SyncNumerics = True
        End If

    End Function
    ''' <summary>
    ''' Returns True when the text has a decimal point at or before the caret, at least one digit
    ''' after the point, and the fraction part, ignoring a trailing "%", ends in 0. For example,
    ''' "5.10%" gives True, while "5.1%" and "5.%" give False.
    ''' </summary>
    Private Function JustTypedTrailingZeroInFractionPart(ByVal SelectPosition As Long, ByVal DataText As String) As Boolean
        Dim TheString As String = DataText
        Dim NewPosition As Integer = InStr(DataText, "%")
        ' Blank text, or text starting with "%", never counts.
        If NewPosition = 1 Or Microsoft.VisualBasic.Len(Microsoft.VisualBasic.Trim(DataText)) = 0 Then Return False
        ' InStr is 1-based and returns 0 when there is no point.
        Dim pointPosition As Integer = InStr(DataText, ".")
        ' the cursor must be past the decimal point
        If Not ((pointPosition <> 0) AndAlso SelectPosition >= pointPosition) Then Return False
        ' the "." must not be last nor immediately before the ending "%" sign
        If Not (pointPosition <> NewPosition AndAlso pointPosition <> DataText.Length) Then Return False
        ' 1) remove percent sign
        If NewPosition > 0 Then TheString = Microsoft.VisualBasic.Left(TheString, NewPosition - 1)
        ' Text ending in the point, as in "5." after the "%" is removed, has no fraction to check.
        If pointPosition = TheString.Length Then Return False
        ' 2) remove whole number (integer part)
        TheString = Microsoft.VisualBasic.Right(TheString, TheString.Length - pointPosition)
        ' TheString now holds only the digits after the point, for example "10" from "5.10".
        If Not TheString.EndsWith("0") Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Reads a money value through ScrubNumber in strict base-10 mode and rounds it to a whole
    ''' number. Readable text within range returns the rounded value with Success True. Unreadable
    ''' text returns 0 and out-of-range values return -1, both with Success False. Callers use the 0
    ''' versus -1 difference to choose their message. The range is 0 up to, but not including,
    ''' 1,000,000,000, or from -1,000,000,000 when AllowNegative is True.
    ''' </summary>
    Friend Function ConvertCurrencyString( _
    ByVal DataText As String, _
    ByRef Success As Boolean, _
    Optional ByVal AllowNegative As Boolean = False) _
    As Decimal

        Dim AbsoluteLowestCurrencyValue As Double
        Dim AbsoluteHighestCurrencyValue As Double = 1000000000
        On Error GoTo trapErrors
        If (AllowNegative) Then
            AbsoluteLowestCurrencyValue = -AbsoluteHighestCurrencyValue
        Else : AbsoluteLowestCurrencyValue = 0
        End If
        ' Currency symbols and separators are dropped, so "$1,234.56" becomes 1234.56.
        Dim Value As Double = ScrubNumber(DataText, 10, True)
        ' "0" and "$0" are accepted as a zero entry
        Dim returnCode As Boolean
        ' ScrubNumber returns 0 for text it rejects, so a zero from non-empty text other than "0"
        ' or "$0" counts as unreadable; "0.00" is therefore rejected. Empty text passes as 0 with
        ' Success True.
        returnCode = (Value = 0 And Len(DataText) > 0 And DataText <> "0" And DataText <> "$0")
        If (Not returnCode) Then
            ' Math.Round on a Double rounds halves to even, so 2.5 becomes 2 and 3.5 becomes 4.
            Dim rounded As Double = Math.Round(Value) ' round to a whole number
            ' A positive amount that rounds to zero, such as "0.4", is refused with -1.
            Dim negativeZero As Boolean = 0 < Value And rounded = 0
            ' Out-of-range values return -1 with Success False, and 1,000,000,000 itself is out of
            ' range.
            If ((AbsoluteLowestCurrencyValue > Value Or Value >= AbsoluteHighestCurrencyValue) Or negativeZero) Then
                ConvertCurrencyString = -1
                GoTo trapError
            End If
            ConvertCurrencyString = rounded
            Success = True
            Exit Function
        End If
' Also reached by any runtime error in the steps above; it returns 0 and falls through to set
' Success False.
trapErrors:
        ConvertCurrencyString = 0
trapError:
        Success = False
    End Function

    ''' <summary>
    ''' Keeps digits, one leading minus (a "(" counts as one), one point (a "^" counts as one), and
    ''' a minus as the last character, then converts the kept text with CDbl. In strict mode any
    ''' other character except "%", "$" and "," makes the result 0; otherwise such characters are
    ''' skipped. For example, "$1,234.50" gives 1234.5, while "1.2.3" and "12 kg" give 0 in strict
    ''' mode.
    ''' </summary>
    Friend Function ScrubNumber( _
    ByVal NumText As String, _
    Optional ByVal ScrubRadix As Double = 10, _
    Optional ByVal ScrubStrict As Boolean = True) _
    As Double

        Dim RadixFlag As Integer
        Dim NumFix As String = ""
        Dim TestChar As String
        Dim NumLen, FirstDigit, NegSignPos, FracPos, TestPos As Integer
        Dim Radix As Double
        Dim IsStrict As Boolean
        Dim IntPart, Scrubbed As Double
        Dim NumStarted As Integer = 0

        FirstDigit = 0
        FracPos = 0
        NegSignPos = 0

        NumText = Trim(NumText)
        NumLen = Len(NumText)
        Radix = ScrubRadix
        IsStrict = ScrubStrict

        ' RadixFlag is set to -1 for any base other than 10 and triggers the fraction rescaling at
        ' the end.
        If Not (Radix = 10) Then RadixFlag = -1
        For TestPos = 1 To NumLen
            TestChar = Mid(NumText, TestPos, 1)
            If TestChar = "(" Then TestChar = "-"
            If TestChar = "^" Then TestChar = "."
            ' NumStarted makes a "-" acceptable only before any other kept character, and FracPos
            ' allows just one point.
            If (TestChar >= "0" And TestChar <= "9") _
            Or (TestChar = "-" And NumStarted = 0) _
            Or (TestChar = "." And FracPos = 0) _
            Or (TestChar = "-" And TestPos = NumLen And NegSignPos = 0) Then
                NumFix = NumFix & TestChar
                If TestChar >= "0" And TestChar <= "9" Then FirstDigit = -1
                If TestChar = "." Then FracPos = -1
                If TestChar = "-" Then NegSignPos = -1
                NumStarted = -1
            ElseIf IsStrict _
            And Not TestChar = "%" _
            And Not TestChar = "$" _
            And Not TestChar = "," Then
                NumFix = "0"
                Exit For
            End If

        Next TestPos

        ' Text with no digit at all, such as "$" or "-", becomes 0.
        If (NumFix = "" Or FirstDigit = 0) Then NumFix = "0"
        Scrubbed = CDbl(NumFix)

        ' For other bases the fraction is divided by the base scaled below 1: with base 16, Radix
        ' becomes 0.16, and "3.08" gives 3 + 0.08 / 0.16 = 3.5. Bases of 100 or more are used
        ' unscaled.
        If (RadixFlag = -1 And Not Scrubbed = 0) Then
            If Radix < 10 Then Radix = Radix / 10
            If Radix > 10 And Radix < 100 Then Radix = Radix / 100
            IntPart = Fix(Scrubbed)
            Scrubbed = Scrubbed - IntPart
            Scrubbed = Scrubbed / Radix
            Scrubbed = Scrubbed + IntPart
        End If
        Return Scrubbed
    End Function

    ''' <summary>
    ''' Returns a percent as a fraction with Success True: "5%" and "5" both give 0.05, "0" gives 0,
    ''' and blank text or text starting with "%" gives -1. A plain number below 1 such as "0.5", any
    ''' negative value, or text CDec cannot read sets Success False, and the return value is then 0
    ''' because it was never assigned.
    ''' </summary>
    Friend Function ConvertPercentString( _
    ByVal DataText As String, _
    ByRef Success As Boolean) _
    As Decimal
        ' Decimal value is nice for money calculations
        ' A blank field returns -1
        Try
            ' Only the first "%" matters; everything from it onward is ignored.
            Dim PercentPosition As Integer = InStr(DataText, "%")
            ' allow percent string with or without a percent sign
            Dim PercentString As String
            Dim PercentValue As Decimal
            ' return value with a percent string is, e.g, .055 for comparing, or .0644 for formatting
            If (PercentPosition = 1 _
             Or Len(Trim(DataText)) = 0) Then
                PercentValue = -1
            Else
                If (PercentPosition > 1) Then
                    ' With a sign, fractions below 1 are allowed: "0.5%" gives 0.005 and "5.5%"
                    ' gives 0.055.
                    PercentString = Microsoft.VisualBasic.Left(DataText, PercentPosition - 1)
                    PercentValue = CDec(PercentString) / 100
                Else
                    If DataText = "0" Then
                        PercentValue = 0
                    Else
                        PercentValue = CDec(DataText)
                        ' Without a sign, a value between 0 and 1 is rejected, because "0" is
                        ' already handled above.
                        If PercentValue < 1 Then
                            ' throw an error and skip the code for "success"
                            Err.Raise(vbObjectError + 3333)
                        End If
                        PercentValue = PercentValue / 100
                    End If
                End If
                ' Negative values are refused in both forms, through the raised error and the
                ' Catch block.
                If PercentValue < 0 Then
                    ' throw an error and skip the code for "success"
                    Err.Raise(vbObjectError + 3333)
                End If
            End If
            ConvertPercentString = PercentValue
            Success = True
        Catch
            Success = False
        End Try
    End Function
    ''' <summary>
    ''' Clears the combo and refills it in a fixed order: Third Party, persons, accounts, IRAs,
    ''' annuities, pensions, insurances, then asset classes. This order differs from the order of
    ''' the parameters. Each kind is added only when its flag is True.
    ''' </summary>
    Public Sub FillListWithNames( _
    ByVal List1 As ComboBox, _
    ByVal IncludeAccounts As Boolean, _
    ByVal IncludeInsurances As Boolean, _
    ByVal IncludeAnnuities As Boolean, _
    ByVal IncludeIRAs As Boolean, _
    ByVal IncludePensions As Boolean, _
    ByVal IncludePersons As Boolean, _
    ByVal IncludeThirdParty As Boolean, _
    Optional ByVal ListAssetClasses As Boolean = False)

        Dim theCollection As PlanItem
        If Not InDevEnv() Then
            ' Outside the development environment, a failing step is skipped rather than stopping
            ' the fill, and Err is cleared at the end.
            On Error Resume Next
        End If
        List1.Items.Clear()
        If IncludeThirdParty Then List1.Items.Add("Third Party")
        If (IncludePersons = True) Then
            theCollection = Persons
            CheckObjectsForListAdditions(List1, theCollection)
        End If

        If (IncludeAccounts = True) Then
            theCollection = Accounts
            CheckObjectsForListAdditions(List1, theCollection)
        End If

        If (IncludeIRAs = True) Then
            theCollection = IRAs
            CheckObjectsForListAdditions(List1, theCollection)
        End If

        If (IncludeAnnuities = True) Then
            theCollection = Annuities
            CheckObjectsForListAdditions(List1, theCollection)
        End If

        If (IncludePensions = True) Then
            theCollection = Pensions
            CheckObjectsForListAdditions(List1, theCollection)
        End If

        If (IncludeInsurances = True) Then
            theCollection = Insurances
            CheckObjectsForListAdditions(List1, theCollection)
        End If

        If ListAssetClasses Then
            Dim i As Integer
            ' Asset class names are appended after any item names.
            For i = 0 To MarketSimulation.AssetClassNames.GetUpperBound(0)
                List1.Items.Add(MarketSimulation.AssetClassNames(i))
            Next
        End If
        ' Clears any error left from a skipped step so it does not reach the caller's Err.
        If Err.Number Then Err.Clear()
    End Sub
    ''' <summary>
    ''' Adds the Title of each item in Coll.theCollection to the combo and skips items whose title
    ''' is empty.
    ''' </summary>
    Private Sub CheckObjectsForListAdditions(ByVal List1 As ComboBox, ByVal Coll As PlanItem)

        For Each theObject As PlanItem In Coll.theCollection
            Dim objectName As String = theObject.Title

            If Len(objectName) > 0 Then ' omit some objects
                List1.Items.Add(objectName)
            End If
        Next

        ' Only clears the local parameter; the caller's reference is unaffected.
        Coll = Nothing

    End Sub
    ''' <summary>
    ''' Removes every item equal to ExcludedName from the combo.
    ''' </summary>
    Public Sub TrimListOfExcludedName(ByVal Combo1 As ComboBox, ByVal ExcludedName As String)
        Dim i As Integer
        ' trim items with specified text
        For i = Combo1.Items.Count - 1 To 0 Step -1 ' as objects are deleted, no entries are skipped
            ' Indexes run downward, so removing an item never shifts one that is still to be
            ' checked.
            If (Combo1.Items(i) = ExcludedName) Then
                ' ExcludedName text match is found
                Combo1.Items.Remove(Combo1.Items(i))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Checks a parameter-change item, or the global parameters, for inconsistent living-expense
    ''' changes. It shows a message at the first problem and returns True; with no problem it
    ''' returns False. The changes use -1 for "no amount" and skip items flagged IgnoreNow.
    ''' </summary>
    Public Function ParameterChangeDataError(ByVal myObject As PlanItem, Optional ByVal GlobalParametersChanged As Boolean = False) As Boolean

        Dim isAnError As Boolean
        Dim theYear As Integer
        Dim tempText As String
        Dim sumOfLivingExpenseChanges As Decimal = 0
        Dim tempList As New ArrayList
        Dim tempObject As PlanItem
        Dim listObject As PlanItem
        Dim i As Integer
        ' In global mode, myObject's own PlanYearlyBuyingPower is tested against each active
        ' change alone and against their running sum. For example, 40,000 with changes of -30,000
        ' and -15,000 passes each alone but fails when the total reaches -45,000.
        If (GlobalParametersChanged) Then
            If (myObject.ParmChanges.Count > 0) Then
                For Each tempObject In myObject.ParmChanges.theCollection
                    ' Items with no amount (-1) and items marked IgnoreNow take no part in the
                    ' sum.
                    If ((Not (tempObject.ParmChangeLivingExpenseSpecified = -1)) _
                    AndAlso (Not tempObject.IgnoreNow)) Then
                        ' Is relevant
                        If ((myObject.PlanYearlyBuyingPower + tempObject.ParmChangeLivingExpenseSpecified) < 0) Then
                            ' specified living expenses are a negative number; report error (break)
                            tempText = "There is a parameter change instruction with a " & vbNewLine _
                            & """Change Living Expenses By This Amount"" which" & vbNewLine _
                            & "is larger than this new living expenses amount." & vbNewLine _
                            & "Please enter a bigger value, or cancel."
                            ShowMsgBox(tempText, vbExclamation + vbOKOnly, "Forecaster", MessageBoxButtons.OK)
                            isAnError = True
                            GoTo Escape
                        End If
                        ' The running sum is checked after each addition, so the message appears
                        ' at the first change that takes the total below zero.
                        sumOfLivingExpenseChanges += tempObject.ParmChangeLivingExpenseSpecified
                        ' test for negative
                        If ((myObject.PlanYearlyBuyingPower + sumOfLivingExpenseChanges) < 0) Then
                            ' specified cumulative living expenses are a negative number; report error (break)
                            tempText = "There are two or more parameter change instructions with " & vbNewLine _
                            & """Change Living Expenses By This Amount"" values" & vbNewLine _
                            & "adding up to more than this new living expenses amount." & vbNewLine _
                            & "Please enter a bigger value, or cancel."
                            ShowMsgBox(tempText, vbExclamation + vbOKOnly, "Forecaster", MessageBoxButtons.OK)
                            isAnError = True
                            GoTo Escape
                        End If
                    End If
                Next
            End If
            isAnError = False
        Else
            ' -1 from TestDataEntered, for a blank parameter-change start year, lands here as a
            ' missing year.
            If (myObject.ParmChangeEffectiveYear < 0) Then
                ' Default value in ComboBox
                tempText = "You forgot to enter the effective year of the parameter change." & vbNewLine _
                & "Please enter a year, or cancel."
                ShowMsgBox(tempText, vbExclamation + vbOKOnly, "Forecaster", MessageBoxButtons.OK)
                isAnError = True
            ElseIf (myObject.ParmChangeEffectiveYear < Parameters.PlanCalculationStartYear) Then
                ' For example, with a plan start year of 2025, a change effective in 2024 is
                ' refused.
                tempText = "The start year for parameter change can not be earlier than the plan's calculation start year of " _
                & Parameters.PlanCalculationStartYear.ToString
                ShowMsgBox(tempText, vbExclamation + vbOKOnly, "Forecaster", MessageBoxButtons.OK)
                isAnError = True
            ElseIf (myObject.ParmChangeEarningsRate < 0 _
            AndAlso myObject.ParmChangeFederalIncomeTax < 0 _
            AndAlso myObject.ParmChangeStateIncomeTax < 0 _
            AndAlso myObject.ParmChangeCapitalGainsTax < 0 _
            AndAlso myObject.ParmChangeInflationRate < 0 _
            AndAlso myObject.ParmChangeLifeTimeGiftTaxExclusion < 0 _
            AndAlso myObject.ParmChangeIndividualYearlyGiftTaxExclusion < 0 _
            AndAlso myObject.ParmChangeLivingExpenseSpecified = -1 _
            AndAlso myObject.ParmChangeLivingExpenseChangeFactor = -1 _
            AndAlso Not myObject.ParmChangeReset) Then
                ' Reached when every rate, tax, exclusion and living-expense entry is unset
                ' (negative, or -1) and no reset is requested, so there is nothing to change.
                tempText = "You must enter a value for at least one item." _
                                    & vbNewLine _
                                    & "Please enter a value, or cancel."
                ShowMsgBox(tempText, vbExclamation + vbOKOnly, "Forecaster", MessageBoxButtons.OK)
                isAnError = True
            Else
                ' test if specified amount of new living expenses is greater than 0:
                If (myObject.ParmChangeLivingExpenseSpecified = -1) OrElse myObject.IgnoreNow Then ' -1 is the flag for "no value entered"
                    ' OK - no change to living expenses is being requested
                ElseIf ((ParametersCollection.Item(1).PlanYearlyBuyingPower + myObject.ParmChangeLivingExpenseSpecified) < 0) Then
                    ' specified living expenses are a negative number; report error (break)
                    tempText = "You have a value for the field " & vbNewLine & """Change Living Expenses By This Amount"" which" & vbNewLine _
                    & "is larger than the beginning living expenses amount." & vbNewLine _
                    & "Please enter a smaller value, or cancel."
                    ' Here the single amount is compared with the buying power of
                    ' ParametersCollection.Item(1).
                    ShowMsgBox(tempText, vbExclamation + vbOKOnly, "Forecaster", MessageBoxButtons.OK)
                    isAnError = True
                    GoTo Escape
                Else
                    ' Sums the active amounts of all sibling changes under myObject.Parent.Parent
                    ' and checks the running total against that object's buying power after each
                    ' addition.
                    For Each listObject In myObject.Parent.Parent.ParmChanges.theCollection
                        If ((Not (listObject.ParmChangeLivingExpenseSpecified = -1)) _
                        AndAlso (Not listObject.IgnoreNow)) Then
                            sumOfLivingExpenseChanges += listObject.ParmChangeLivingExpenseSpecified
                            ' test for negative
                            If ((myObject.Parent.Parent.PlanYearlyBuyingPower + sumOfLivingExpenseChanges) < 0) Then
                                ' specified cumulative living expenses are a negative number; report error (break)
                                tempText = "There are two or more parameter change instructions with " & vbNewLine _
                                & """Change Living Expenses By This Amount"" values" & vbNewLine _
                                & "adding up to more than the beginning living expenses amount." & vbNewLine _
                                & "Please enter a smaller value, or cancel."
                                ShowMsgBox(tempText, vbExclamation + vbOKOnly, "Forecaster", MessageBoxButtons.OK)
                                isAnError = True
                                GoTo Escape
                            End If
                        End If
                    Next
                End If
                ' An amount other than -1 together with a factor of 0 or more counts as both ways
                ' of changing living expenses being filled in.
                If (myObject.ParmChangeLivingExpenseSpecified <> -1) AndAlso (myObject.ParmChangeLivingExpenseChangeFactor >= 0) Then
                    ' Error: both "change living expenses by" have entries
                    tempText = "You entered a value for both " & vbNewLine _
                    & """Change Living Expenses By This Amount"" and" & vbNewLine _
                    & """Change Living Expenses By This Factor""." & vbNewLine & vbNewLine _
                    & "Please enter only one value, or cancel."
                    ShowMsgBox(tempText, vbExclamation + vbOKOnly, "Forecaster", MessageBoxButtons.OK)
                    isAnError = True
                Else
                    ' add to the tempList
                    For Each tempObject In myObject.Parent.Parent.ParmChanges.theCollection
                        ' Copies the siblings into an ArrayList so they can be sorted without
                        ' reordering the collection itself.
                        tempList.Add(tempObject)
                    Next
                    ' then sort it by effective date:
                    CurrentSortTarget = SortTarget.PARAMETERCHANGEDATE
                    ' CurrentSortTarget is shared state set to PARAMETERCHANGEDATE only around
                    ' this Sort and reset right after.
                    tempList.Sort()
                    CurrentSortTarget = SortTarget.NOTARGET
                    'test for the living expense instructions whether the change amount and the multiplication factor
                    'are both used for the same year - if they are, error.
                    For i = 0 To tempList.Count - 1
                        ' theYear starts at 0 and holds the year of the last change in date order
                        ' that had a positive factor or a positive amount. For example, a 2030
                        ' factor of 1.1 followed by a 2030 amount of 5,000 finds theYear already
                        ' equal to 2030 and reports the clash.
                        tempObject = CType(tempList(i), PlanItem)
                        ' Only factors above 0 count here, so an entry left at -1 is ignored.
                        If (tempObject.ParmChangeLivingExpenseChangeFactor > 0) Then
                            ' Factor is a multiplicative change
                            If (theYear = tempObject.ParmChangeEffectiveYear) Then
                                ' same year
                                tempText = "There is more than one Parameter Change instruction to change living expenses in " _
                                & theYear.ToString _
                                & ". Please revise so that there is only one for any year."
                                ShowMsgBox(tempText, vbExclamation + vbOKOnly, "Forecaster", MessageBoxButtons.OK)
                                isAnError = True
                                GoTo Escape
                            End If
                            theYear = tempObject.ParmChangeEffectiveYear
                        End If
                        ' Only positive amounts take part in the same-year test; decreases are not
                        ' compared.
                        If (tempObject.ParmChangeLivingExpenseSpecified > 0) Then
                            ' Amount is an incremental change
                            If (theYear = tempObject.ParmChangeEffectiveYear) Then
                                ' same year test
                                tempText = "There is more than one Parameter Change instruction to change living expenses in " _
                                & theYear.ToString _
                                & ". Please revise so that there is only one for any year."
                                ShowMsgBox(tempText, vbExclamation + vbOKOnly, "Forecaster", MessageBoxButtons.OK)
                                isAnError = True
                                GoTo Escape
                            End If
                            theYear = tempObject.ParmChangeEffectiveYear
                        End If
                    Next
                End If
            End If
        End If
' Every early exit jumps here, carrying isAnError = True.
Escape:
        Return isAnError
    End Function
    ''' <summary>
    ''' Adds a grid as wide as the container that fills it from NextTop to the bottom edge; for
    ''' example, a 400-pixel panel with NextTop = 120 gets a 280-pixel grid.
    ''' </summary>
    Public Function CreateDataGridView(ByVal ContainerObject As Panel, ByVal NextTop As Integer) As DataGridView

        Dim myGrid As New DataGridView
        With myGrid
            .Anchor = AnchorStyles.Top Or AnchorStyles.Left
            .Left = 0
            .Top = NextTop
            .Width = ContainerObject.Width
            .Height = ContainerObject.Height - .Top
        End With
        ContainerObject.Controls.Add(myGrid)
        CreateDataGridView = myGrid
    End Function
    ''' <summary>
    ''' Adds an auto-scrolling panel just below PriorObject that fills the rest of the container.
    ''' PriorObject is late-bound, so it needs top and height members. For example, a prior object
    ''' at top 20 and height 100 in a 500-pixel container gives a panel at 120 with height 380.
    ''' </summary>
    Public Function CreatePanel2(ByVal ContainerObject As Panel, ByVal PriorObject As Object) As Panel

        Dim myPanel As New Panel

        With myPanel
            .Anchor = AnchorStyles.Top Or AnchorStyles.Left
            .Left = 0
            .Top = PriorObject.top + PriorObject.height ' This is the panel's top per its parents controls collection, not its local top !!!
            .Width = ContainerObject.Width
            .Height = ContainerObject.Height - .Top
            ' The new panel scrolls on its own when the rows laid into it run past its height.
            .AutoScroll = True
        End With

        ContainerObject.Controls.Add(myPanel)
        CreatePanel2 = myPanel
    End Function
    ''' <summary>
    ''' Adds a fixed-width label whose height fits its caption wrapped at LabelWidth, copying the
    ''' container's font and back colour. The label is already in the container when returned, and
    ''' LayOutControls uses its Height to space rows.
    ''' </summary>
    Public Function CreateLabel(ByVal ContainerObject As Panel, _
                                ByVal Caption As String, _
                                ByVal LabelTop As Integer, _
                                ByVal LabelLeft As Integer, _
                                ByVal LabelWidth As Integer, _
                                ByVal Align As ContentAlignment) _
                            As Label
        ' adds a label object to a container
        Dim newControl As New Label
        ' The container's font is passed to the measurement because the label uses that same font.
        Dim messuredSZ As SizeF = MeasureStringSizeF(Caption, ContainerObject.Font, LabelWidth)
        With newControl
            .Font = ContainerObject.Font
            .BackColor = ContainerObject.BackColor

            .Anchor = AnchorStyles.Top Or AnchorStyles.Left
            .Location = New Point(LabelLeft, LabelTop)
            ' The measured height, a Single, is converted to Integer for the label size.
            .Size = New System.Drawing.Size(LabelWidth, messuredSZ.Height)
            .Text = Caption
            .TextAlign = Align
            .Visible = True
        End With
        ContainerObject.Controls.Add(newControl)
        Return newControl
    End Function
    ''' <summary>
    ''' Estimates the size of text wrapped to desWidth pixels. The width returned is always
    ''' desWidth; the height is the estimated line count times the height of the first character.
    ''' text must hold at least one character and desWidth must be positive, because both
    ''' Substring(0, 1) and the Bitmap depend on them.
    ''' </summary>
    Public Function MeasureStringSizeF(ByVal text As String, ByVal font As Font, ByVal desWidth As Integer) As SizeF
        Dim rawText As String = text
        Dim oneLine As String = ""
        Dim rowCount As Integer = 1
        Dim spacePosition As Integer = 0
        Dim lineCount As Integer = 0
        Dim lineWidth As Integer = 0

        ' The bitmap exists only to supply a Graphics object for measuring.
        Dim bitmap As Bitmap = New Bitmap((2 * desWidth), desWidth)
        Dim canvas As Graphics = Graphics.FromImage(bitmap)
        Dim sizeSF As SizeF = canvas.MeasureString(text, font)
        ' Text that fits on one line counts as one line; explicit line breaks are added
        ' afterwards.
        If (sizeSF.Width > desWidth) Then
            Do While rawText.Length > 0
                If (rowCount > rawText.Length) Then
                    ' the remaining text makes one more line
                    lineCount += 1
                    Exit Do ' no need to look for " " in non-existing text
                End If
                ' The prefix grows one character per pass until it is wider than desWidth.
                oneLine = rawText.Substring(0, rowCount)
                sizeSF = canvas.MeasureString(oneLine, font)
                lineWidth = sizeSF.Width
                If (lineWidth > desWidth) Then
                    'yes, too long
                    spacePosition = oneLine.LastIndexOf(" ") ' find the rightmost space
                    ' The line breaks after the last space in the prefix and the rest starts after
                    ' that space; a space at index 0 is not used as a break.
                    If (spacePosition > 0) Then
                        rawText = rawText.Substring(spacePosition + 1, rawText.Length - (spacePosition + 1))
                        lineCount += 1
                        rowCount = 0 ' below, set to 1 to begin parsing the next line
                    Else ' no space was found
                        ' With no usable space, the whole measured prefix, including the character
                        ' that overflowed, is cut off as one line.
                        rawText = rawText.Substring(rowCount, rawText.Length - rowCount)
                        lineCount += 1
                        rowCount = 0 ' below, set to 1 to begin parsing the next line
                    End If
                End If
                rowCount += 1
            Loop
        Else
            lineCount = 1
        End If

        ' count the line breaks:
        For spacePosition = 0 To text.Length - 2
            ' Each CR-LF pair adds a line: "Name:" followed by vbNewLine and "(optional)", fitting
            ' in one width, counts 1 + 1 = 2 lines.
            If vbNewLine = text.Substring(spacePosition, 2) Then lineCount += 1
        Next
        sizeSF = canvas.MeasureString(text.Substring(0, 1), font) ' does not adjust for descender of "y" or "g", etc
        ' Line height is the measured height of one character, multiplied by the line count.
        Dim newSizeSF As New Drawing.SizeF(desWidth, lineCount * sizeSF.Height)
        canvas.Dispose()
        bitmap.Dispose()
        Return newSizeSF
    End Function
#Region "Used for Nothing"
    ''' <summary>
    ''' Measures the pixel width of text with MeasureCharacterRanges inside a 1000 × 1000 layout
    ''' rectangle and returns the right edge of its bounds plus 1, converted to Integer.
    ''' </summary>
    Public Function MeasureDisplayStringWidth( _
    ByVal text As String, ByVal font As Font) As Integer ' use SizeF Function

        Dim bmpHeight As Integer = FORMWIDTH
        Dim bmpWidth As Integer = IMAGELEFTMARGIN
        ' bmpHeight is passed as the bitmap's width, so the bitmap is 500 wide and 100 tall.
        Dim bmp As New Bitmap(bmpHeight, bmpWidth)
        Dim gr As Graphics = Graphics.FromImage(bmp)

        Dim stringFormat As New StringFormat
        Dim charRange() As CharacterRange
        Dim rect1 As New RectangleF(0, 0, 1000, 1000)
        Dim regions() As Region
        charRange = { _
            New CharacterRange(0, text.Length)}
        stringFormat.SetMeasurableCharacterRanges(charRange)
        regions = gr.MeasureCharacterRanges(text, font, rect1, stringFormat)
        rect1 = regions(0).GetBounds(gr)
        gr.Dispose()
        bmp.Dispose()

        Return rect1.Right + 1
    End Function
#End Region

#Region "Declarations"

    Public Const CAPTIONPREFIX As String = "Forecaster Data Entry"
    Public Const FORMWIDTH As Integer = 500
    ''' <summary>
    ''' Base form height; the variants below add fixed amounts, for example FORMHEIGHTXFER = 540 +
    ''' 130 = 670.
    ''' </summary>
    Public Const FORMHEIGHT As Integer = 540
    Public Const FORMHEIGHTWITHDRAW As Integer = FORMHEIGHT + 30
    Public Const FORMHEIGHTXFER As Integer = FORMHEIGHT + 130
    Public Const FORMHEIGHTIRA As Integer = FORMHEIGHT + 80
    Public Const FORMHEIGHTBIG As Integer = FORMHEIGHT + 55
    Public Const TOPMARGIN As Integer = 20
    Public Const LEFTMARGIN As Integer = 10
    Public Const INTROPADDING As Integer = 20
    Public Const LABELPADDING As Integer = 5
    Public Const LABELGAP As Integer = 5
    Public Const CHECKWIDTH As Integer = 15
    Public Const ELEMENTSPACING As Integer = 7
    Public Const BLANKLINEHEIGHT As Integer = 12
    Public Const DATAENTRYFIELDDEFARRAYSIZE As Integer = 50
    ''' <summary>
    ''' These widths are chosen by LayOutControls: 140 for text and combos, 80 for numbers and
    ''' dates, 55 for percents, and 35 for ages, ranks, priorities and state codes.
    ''' </summary>
    Public Const CHARWIDTH As Integer = 140
    Public Const NUMBERWIDTH As Integer = 80
    Public Const PERCENTWIDTH As Integer = 55
    Public Const AGEWIDTH As Integer = 35
    ''' <summary>
    ''' Also serves as the upper limit of a valid priority in TestDataEntered.
    ''' </summary>
    Public Const IMAGELEFTMARGIN As Integer = 100
    Public Const DATAENTRYELEMENTSPACING As Integer = 20

    ''' <summary>
    ''' FILLLIST codes are read from FieldFillListOption by LayOutControls to pick which names
    ''' FillListWithNames loads into a combo.
    ''' </summary>
    Public Const FILLLISTPERSONS As Integer = 1
    Public Const FILLLISTACCOUNTS As Integer = 2
    Public Const FILLLISTACCOUNTSDESTINATIONS As Integer = 3
    Public Const FILLLISTACCOUNTSNOIRAS As Integer = 4
    Public Const FILLLISTACCOUNTSNOIRASNOPENSIONS As Integer = 5
    Public Const FILLLISTALL As Integer = 6
    Public Const FILLLISTALLOWNER As Integer = 7

    Public Const FILLLISTALLFORINSURANCE As Integer = 8
    Public Const FILLLISTASSETCLASSES As Integer = 9

    ''' <summary>
    ''' FIELDTYPE codes choose the kind of control LayOutControls creates; codes without a case of
    ''' their own get a text box.
    ''' </summary>
    Public Const FIELDTYPETEXT As Integer = 1
    Public Const FIELDTYPECOMBO As Integer = 2
    Public Const FIELDTYPECHECK As Integer = 3
    Public Const FIELDTYPEOPTION As Integer = 4
    Public Const FIELDTYPEDATE As Integer = 5
    Public Const FIELDTYPEYEAR As Integer = 6
    Public Const FIELDTYPEPERCENT As Integer = 7
    Public Const FIELDTYPENUMBER As Integer = 8
    Public Const FIELDTYPESPACER As Integer = 9
    Public Const FIELDTYPESECTIONHEAD As Integer = 10
    Public Const FIELDTYPEDESCRIPTION As Integer = 11
    Public Const FIELDTYPEPLANDESCRIPTION As Integer = 12

    ''' <summary>
    ''' FIELD codes are edit tests that choose the rule TestDataEntered applies.
    ''' </summary>
    Public Const FIELDNONE As Integer = 0
    ''' <summary>
    ''' A flag added to an edit test to make the field required, for example FIELDREQUIRED +
    ''' FIELDMONEY = 133.
    ''' </summary>
    Public Const FIELDREQUIRED As Integer = 128
    Public Const FIELDDATE As Integer = 1
    Public Const FIELDTEXT As Integer = 2
    Public Const FIELDYEAR As Integer = 3
    Public Const FIELDPERCENT As Integer = 4
    Public Const FIELDMONEY As Integer = 5
    Public Const FIELDPRIORITY As Integer = 6
    Public Const FIELDAGE As Integer = 7
    Public Const FIELDOWNER As Integer = 8
    Public Const FIELDOPTION As Integer = 9
    Public Const FIELDCHECK As Integer = 10
    Public Const FIELDPERIOD As Integer = 11
    Public Const FIELDSTATECODE As Integer = 12
    Public Const FIELDDESTINATION As Integer = 13
    Public Const FIELDBENEFICIARY As Integer = 14
    Public Const FIELDINSURED As Integer = 15
    Public Const FIELD2NDINSURED As Integer = 16
    Public Const FIELDRANK As Integer = 17
    Public Const FIELDSTARTYEAR As Integer = 18
    Public Const FIELDPARMCHANGEMONEY As Integer = 19
    Public Const FIELDPERCENTPLUSMINUS As Integer = 20
    Public Const FIELDMONEYPLUSMINUS As Integer = 21
    Public Const FIELDPARMCHANGESTARTYEAR As Integer = 22 ' Parameter Change Factors have a different start year

    Public Const FIELDTITLE As Integer = 23
    Public Const FIELDASSETCLASS As Integer = 24

#End Region

    ''' <summary>
    ''' One form row's definition and its validated results, shared by LayOutControls,
    ''' TestDataEntered and the form code that reads the FieldAs* members afterwards.
    ''' </summary>
    Friend Structure DataEntryFieldDefType
        ' Properties set in LayoutControls - read in test - set on exiting form
        Friend FieldHasFocus As Boolean
        ''' <summary>
        ''' Shown as the caption and quoted in error messages, where only the text before the first
        ''' colon is used.
        ''' </summary>
        Friend FieldLabel As String
        ''' <summary>
        ''' Gives the text box text, the combo's preselected item, a check state as "True" or
        ''' "False", or a section heading's text.
        ''' </summary>
        Friend FieldInitialValue As String
        ''' <summary>
        ''' One of the FIELDTYPE codes.
        ''' </summary>
        Friend FieldType As Integer
        ''' <summary>
        ''' A FIELD edit-test code, plus FIELDREQUIRED when the entry must not be blank.
        ''' </summary>
        Friend FieldEditTest As Integer
        ''' <summary>
        ''' Declared As Object, so .text and .Checked are resolved at run time against the stored
        ''' control.
        ''' </summary>
        Friend FieldControl As Object
        Friend FieldFillListOption As Integer
        ''' <summary>
        ''' Cleared by LayOutControls after the name has been removed from the list.
        ''' </summary>
        Friend FieldFillListException As String
        ' Properties set in Test routine
        Friend FieldAsCurrency As Decimal
        Friend FieldAsDate As Date
        ''' <summary>
        ''' Also read by LayOutControls as the number of 12-pixel blank lines in a spacer.
        ''' </summary>
        Friend FieldAsInteger As Integer
        Friend FieldAsDouble As Double
        ''' <summary>
        ''' Percent fields store the same value here and in FieldAsDecimal.
        ''' </summary>
        Friend FieldAsSingle As Single
        Friend FieldAsString As String
        Friend FieldAsBoolean As Boolean

        Friend FieldAsDecimal As Decimal

    End Structure
End Module
