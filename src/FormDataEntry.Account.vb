' Runs a five-page wizard that edits an asset account held in myObject, driven by the shared
' NextStep field. Each setup step clears Panel1, writes a help text and a prompt, fills
' DataEntryFieldDefArray with field definitions, and lays them out with LayOutControls. The
' matching response step checks the entries with TestDataEntered and copies them back in the same
' index order. It then returns CANCELLED, FINISHED, WAITFORBUTTON (stay on the page) or RECURSIVE
' with NextStep set to another page's setup. Pages run 1, 2, then 3 only when long-term realized
' gains is chosen, then 4 and 5, and Back follows the same path in reverse.
Option Strict Off
Option Explicit On

Imports System.Deployment
Imports System.Deployment.Application
Imports Forecaster3.ModuleDataEntryRoutines
Imports Forecaster3.ModuleDataSubRoutines
Imports Forecaster3.ModuleDateSubroutines
Imports Forecaster3.ModuleDynamicControls
Imports Forecaster3.ModuleFinancial
Imports Forecaster3.ModuleMain
Imports Forecaster3.ModuleRothConversions
Imports Forecaster3.ModuleSubRoutines
Imports Forecaster3.ModuleTaxData
Imports Forecaster3.ModuleXMLRoutines
Imports System.Math


Partial Friend Class FormDataEntry
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs one step of the account wizard, chosen by NextStep, and returns what the caller should
    ''' do next. Setup steps always return WAITFORBUTTON after setting NextStep to their response
    ''' step. Response steps read DataEntryActionCode, the button the user pressed, and either stay
    ''' on the page, move to another setup step, or end the wizard.
    ''' </summary>
    Private Function DataEntryForAccount() As DataEntryAction

        ' Holds the result for every branch; each handled button path assigns it before the single
        ' Return at the end.
        Dim NextAction As DataEntryAction

        Dim TopOfWorkingArea As Integer
        Dim BottomOfWorkingArea As Integer
        Dim LeftOfWorkingArea As Integer

        Dim startLength As Integer
        Dim title As String
        Dim okay As Boolean
        Dim nextFieldIndex As Integer
        Dim myString As String
        Dim tempValue As Decimal
        Dim tempValue2 As Decimal
        Dim SDField As Integer

        ' Working copies of the four page-3 allocation percentages that keep only positive
        ' entries, so unset values stored as -1 count as zero in the sum check.
        Dim localDividendPercentage As Decimal
        Dim localLongTermPercentage As Decimal
        Dim localTaxFreePercentage As Decimal
        Dim localTaxNormalPercentage As Decimal

        Dim AsOfYear As Integer

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim m As Integer
        Dim n As Integer
        Dim p As Integer
        Dim q As Integer

        ' Each page has a SETUPPAGEn case that builds controls and a PROCESSRESPONSEn case that
        ' handles the button pressed while that page is shown, so the two must agree on field
        ' order.
        Select Case NextStep
            ' Page 1 gathers title, owners, starting value, trust type and description.
            Case DataEntryStep.SETUPPAGE1 'Page 1 layout


                'Set up screens
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpAccounts1

                Text = "Forecaster Data Entry - Account Data"

                ' The deferred-tax choice on page 2 is hidden for new accounts and shown only when
                ' the loaded account already has TaxNormalDeferred set, so it is recomputed each
                ' time page 1 is built.
                ShowTaxNormalDeferred = False ' we suppress this field unless already specified 

                ' An empty title marks a brand-new account; InitialEmptyForm later decides whether
                ' withdrawal defaults are filled in on save.
                If Len(myObject.Title) = 0 Then
                    InitialEmptyForm = True
                Else
                    InitialEmptyForm = False
                    If myObject.TaxNormalDeferred Then
                        ShowTaxNormalDeferred = True
                    End If
                End If
                'Remove old controls
                RemoveDataEntryControls(Panel1)

                'Set up overall prompt and draw it
                startLength = 20
                ' The prompt is built by appending sentences, with vbCrLf pairs giving blank lines
                ' between paragraphs.
                myString = ""
                myString = myString & " An asset account is any account that is not an annuity, an insurance, an IRA, or a pension."
                myString = myString & " It can be a brokerage account, real estate, municipal bonds, mutual funds, or any other asset that you can liquidate, bequeath, transfer, or spend."
                myString = myString & vbCrLf & vbCrLf
                myString = myString & " It also can be a joint trust or an irrevocable trust set up to minimize estate taxes."
                myString = myString & vbCrLf
                ' The label spans the panel width less 60 pixels and starts 30 pixels down;
                ' CreatePanel2 then places the field panel relative to it.
                LabelPrompt = CreateLabel(Panel1, myString, startLength, 30, Panel1.Width - 60, ContentAlignment.TopLeft)
                TopOfWorkingArea = LabelPrompt.Height

                'Dynamically create DataEntryFieldDefArray

                'Set up panels for data entry controls
                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                'Layout and fill in DataEntryFieldDefArray
                startLength = 7
                ' Sized to 51 slots so fields can be added by index without counting first; a
                ' ReDim Preserve after the last field trims it to exactly the fields used.
                ReDim DataEntryFieldDefArray(50)
                nextFieldIndex = 0
                ' Gives the first field, the title, the initial keyboard focus.
                DataEntryFieldDefArray(nextFieldIndex).FieldHasFocus = True
                DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Asset Account's Title:"
                DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = myObject.Title
                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPETEXTBOX
                ' Two edit tests are combined by adding their enum values, so the title must be
                ' non-empty and must not duplicate another title.
                DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.NOTEMPTY + EditTests.NOTDUPLICATE
                nextFieldIndex = nextFieldIndex + 1

                DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Owner:"
                DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = myObject.InitialOwner
                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPECOMBOBOX
                ' Both owner boxes are filled from the list of persons; only the first owner
                ' carries NOTEMPTY, so the joint owner may stay blank.
                DataEntryFieldDefArray(nextFieldIndex).FieldFillListOption = FillListOptions.INCLUDEPERSONS
                DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.NOTEMPTY + EditTests.OWNER
                nextFieldIndex = nextFieldIndex + 1

                DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Joint Owner:"
                DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = myObject.InitialJointOwner
                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPECOMBOBOX
                DataEntryFieldDefArray(nextFieldIndex).FieldFillListOption = FillListOptions.INCLUDEPERSONS
                DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.OWNER
                nextFieldIndex = nextFieldIndex + 1

                DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Starting Value:"
                ' A zero or negative starting value leaves the box blank rather than showing 0.
                If myObject.StartingValue > 0 Then
                    DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = FormatDollars(myObject.StartingValue, "###,###,###,##0")
                End If
                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPETEXTBOXCURRENCY
                DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.CURRENCY
                nextFieldIndex = nextFieldIndex + 1

                ' Corner entries take an index slot but no input (EditTests.NONE); the response
                ' step must skip them by bumping the index.
                DataEntryFieldDefArray(nextFieldIndex).FieldAsInteger = 1
                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPECORNER
                DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.NONE
                nextFieldIndex = nextFieldIndex + 1

                DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Normal Account Or Trust (The Default):"
                ' The default radio button is on when neither trust flag is set; e.g.
                ' JointTrustTerminating False and IrrevocableTrust False gives Not (False Or
                ' False) = True.
                DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = Not (myObject.JointTrustTerminating Or myObject.IrrevocableTrust)
                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPERADIOBUTTON
                DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.ALLOWFALSE
                nextFieldIndex = nextFieldIndex + 1

                DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Joint Trust (Terminates At Death Of One Owner):"
                DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = myObject.JointTrustTerminating
                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPERADIOBUTTON
                DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.ALLOWFALSE
                nextFieldIndex = nextFieldIndex + 1

                ' Remembers where the irrevocable-trust button sits so the response step can hand
                ' that index to TestDataEntered.
                IrrevocableTrustIndex = nextFieldIndex
                DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Irrevocable Trust (Third Party Owner Ok):"
                DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = myObject.IrrevocableTrust
                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPERADIOBUTTON
                DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.ALLOWFALSE
                nextFieldIndex = nextFieldIndex + 1

                DataEntryFieldDefArray(nextFieldIndex).FieldAsInteger = 1
                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPECORNER
                DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.NONE
                nextFieldIndex = nextFieldIndex + 1

                DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Description:"
                DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = myObject.Description
                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPETEXTBOXMULTI
                ' The description is the only page-1 field allowed to be blank.
                DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.ALLOWBLANK
                ' Trims the array so its last element is the description; the upper bound now
                ' equals nextFieldIndex.
                ReDim Preserve DataEntryFieldDefArray(nextFieldIndex)

                ' LayOutControls creates the controls from the definitions and returns the lowest
                ' point used.
                BottomOfWorkingArea = LayOutControls(Panel2, startLength, DataEntryFieldDefArray)

                'Enable/Disable stuff
                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                ' Back is disabled because page 1 is the first page; Finish and More are both
                ' offered.
                BackToolStripButton.Enabled = False
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True

                ' The next call, after a button is pressed, handles this page's response.
                NextStep = DataEntryStep.PROCESSRESPONSE1

                NextAction = DataEntryAction.WAITFORBUTTON

            ' Handles the buttons pressed on page 1; Back is disabled there, so it has no case
            ' here.
            Case DataEntryStep.PROCESSRESPONSE1 'Process Response
                Select Case DataEntryActionCode
                    Case ButtonCodes.CANCELCODE 'exit
                        NextAction = DataEntryAction.CANCELLED
                    Case ButtonCodes.SAVECODE, ButtonCodes.SAVEANDNEXTCODE
                        'Test overall data entered
                        okay = TestDataEntered(myObject, DataEntryFieldDefArray, IrrevocableTrustIndex, -1)


                        ' Failed checks keep NextStep on this response step so the same page stays
                        ' up for correction.
                        If okay = False Then
                            NextStep = DataEntryStep.PROCESSRESPONSE1
                            NextAction = DataEntryAction.WAITFORBUTTON
                        Else
                            ' Values are read back in exactly the order they were laid out, so
                            ' adding or removing a field in the setup step needs the same change
                            ' here.
                            nextFieldIndex = 0

                            myObject.Title = DataEntryFieldDefArray(nextFieldIndex).FieldAsString
                            nextFieldIndex = nextFieldIndex + 1

                            myObject.InitialOwner = DataEntryFieldDefArray(nextFieldIndex).FieldAsString
                            ' The current owner and joint owner start equal to the initial ones
                            ' each time page 1 is saved.
                            myObject.Owner = myObject.InitialOwner
                            nextFieldIndex = nextFieldIndex + 1

                            myObject.InitialJointOwner = DataEntryFieldDefArray(nextFieldIndex).FieldAsString
                            myObject.JointOwner = myObject.InitialJointOwner
                            nextFieldIndex = nextFieldIndex + 1

                            ' The starting value is read as a currency amount.
                            myObject.StartingValue = DataEntryFieldDefArray(nextFieldIndex).FieldAsCurrency
                            nextFieldIndex = nextFieldIndex + 1

                            '(corner)
                            nextFieldIndex = nextFieldIndex + 1

                            '(normal account or trust)
                            nextFieldIndex = nextFieldIndex + 1

                            ' The default radio button itself is not stored; it is implied when
                            ' both trust flags come back False.
                            myObject.JointTrustTerminating = DataEntryFieldDefArray(nextFieldIndex).FieldAsBoolean
                            nextFieldIndex = nextFieldIndex + 1
                            myObject.IrrevocableTrust = DataEntryFieldDefArray(nextFieldIndex).FieldAsBoolean
                            nextFieldIndex = nextFieldIndex + 1

                            '(corner)
                            nextFieldIndex = nextFieldIndex + 1

                            myObject.Description = DataEntryFieldDefArray(nextFieldIndex).FieldAsString


                            ' Only applies when a joint owner is given; e.g. Owner "Third Party"
                            ' with no joint owner passes, but Owner "Third Party" with joint owner
                            ' "Ann" is rejected.
                            If (Len(myObject.InitialJointOwner) > 0) AndAlso (myObject.InitialOwner = "Third Party" OrElse myObject.InitialJointOwner = "Third Party") Then
                                ShowMsgBox("Joint owners must be persons, not a third party.", vbExclamation, "Forecaster", MessageBoxButtons.OK)
                                NextStep = DataEntryStep.PROCESSRESPONSE1
                                NextAction = DataEntryAction.WAITFORBUTTON
                                ' Exit Select leaves the inner Select on DataEntryActionCode, so
                                ' the WAITFORBUTTON set just above is what gets returned.
                                Exit Select
                            End If

                            ' A terminating joint trust is refused without a joint owner, since it
                            ' ends on the death of one of two owners.
                            If myObject.JointTrustTerminating AndAlso Len(myObject.InitialJointOwner) = 0 Then
                                ShowMsgBox("You did not specify a joint owner. A joint trust needs a joint owner.", vbExclamation, "Forecaster", MessageBoxButtons.OK)
                                NextStep = DataEntryStep.PROCESSRESPONSE1
                                NextAction = DataEntryAction.WAITFORBUTTON
                                Exit Select
                            End If

                            ' For new accounts, irrevocable trusts default to withdrawals only as
                            ' specified and all others to unrestricted withdrawals. This runs on
                            ' every save of page 1 for a new form and sets both flags whatever
                            ' they held before; NotAllowed and TotalBalanceIsSpentYearly are not
                            ' touched.
                            If InitialEmptyForm Then
                                If myObject.IrrevocableTrust Then
                                    myObject.WithdrawalsForPlanPayoutAsSpecified = True
                                    myObject.WithdrawalsForPlanPayoutAreUnrestricted = False
                                Else
                                    myObject.WithdrawalsForPlanPayoutAsSpecified = False
                                    myObject.WithdrawalsForPlanPayoutAreUnrestricted = True
                                End If
                            End If

                            ' Save ends the wizard with the page-1 data; Save-and-next moves on to
                            ' the tax-treatment page.
                            Select Case DataEntryActionCode
                                Case ButtonCodes.SAVECODE 'save and return
                                    NextAction = DataEntryAction.FINISHED
                                Case ButtonCodes.SAVEANDNEXTCODE
                                    NextStep = DataEntryStep.SETUPPAGE2
                                    NextAction = DataEntryAction.RECURSIVE
                            End Select
                        End If
                End Select

                'XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX


            Case DataEntryStep.SETUPPAGE2 'Page 2 Layout


                'Set up screens
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpAccounts2

                'Remove old controls
                RemoveDataEntryControls(Panel1)

                'Set up overall prompt and draw it
                startLength = 20
                ' The prompt names the account by the title saved on page 1.
                myString = "Enter more information about asset account """ & myObject.Title & """."
                myString = myString & vbCrLf & vbCrLf
                myString = myString & "Please indicate below the tax treatment of this account."
                myString = myString & vbCrLf
                LabelPrompt = CreateLabel(Panel1, myString, startLength, 30, Panel1.Width - 60, ContentAlignment.TopLeft)
                TopOfWorkingArea = LabelPrompt.Height

                'Dynamically create DataEntryFieldDefArray

                'Set up panels for data entry controls
                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                'Layout and fill in DataEntryFieldDefArray
                startLength = 7
                ' Page 2 is a single radio group of tax treatments; the array is again sized
                ' generously and trimmed after the last field.
                ReDim DataEntryFieldDefArray(50)
                nextFieldIndex = 0

                DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Tax Normal - Short-Term Gains (default):"
                DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = myObject.TaxNormal
                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPERADIOBUTTON
                DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.ALLOWFALSE
                nextFieldIndex = nextFieldIndex + 1
                ' p records the long-term-gain button's index, used after layout to attach the
                ' radio button event handler.
                p = nextFieldIndex

                DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Tax Normal - Long-Term Capital Gain:"
                DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = myObject.TaxNormalLongTermRealizedGains
                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPERADIOBUTTON
                DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.ALLOWFALSE
                nextFieldIndex = nextFieldIndex + 1

                ' When the deferred option is hidden it takes no slot, so every later field shifts
                ' down by one index.
                If ShowTaxNormalDeferred Then
                    DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Tax Normal - Deferred Taxes:"
                    DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = myObject.TaxNormalDeferred
                    DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPERADIOBUTTON
                    DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.ALLOWFALSE
                    nextFieldIndex = nextFieldIndex + 1
                End If

                DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Tax Exempt Federal:"
                DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = myObject.TaxExemptFed
                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPERADIOBUTTON
                DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.ALLOWFALSE
                nextFieldIndex = nextFieldIndex + 1

                DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Tax Exempt State:"
                DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = myObject.TaxExemptState
                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPERADIOBUTTON
                DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.ALLOWFALSE
                nextFieldIndex = nextFieldIndex + 1

                DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Tax Exempt Federal And State:"
                ' When both exempt flags are set, the combined button is selected and the separate
                ' federal and state buttons (one and two slots back) are cleared. For example,
                ' TaxExemptFed True and TaxExemptState True shows only "Federal And State" as
                ' chosen.
                If myObject.TaxExemptFed And myObject.TaxExemptState Then
                    DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = "True"
                    DataEntryFieldDefArray(nextFieldIndex - 1).FieldInitialValue = "False"
                    DataEntryFieldDefArray(nextFieldIndex - 2).FieldInitialValue = "False"
                End If

                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPERADIOBUTTON
                DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.ALLOWFALSE
                ' The combined button is the last field on this page.
                ReDim Preserve DataEntryFieldDefArray(nextFieldIndex)

                BottomOfWorkingArea = LayOutControls(Panel2, startLength, DataEntryFieldDefArray)

                'Makes certain radio buttons clear the finish toolstrip button
                ActivateRadioButtonEventHandler(DataEntryFieldDefArray(p).FieldControl, FinishToolStripButton)

                'Enable/Disable stuff
                CancelToolStripButton.Enabled = True
                ' Finish is not set on this page, so it keeps whatever state it had; the handler
                ' attached to the long-term button works on it.
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True

                ' Handled next by the page-2 response step.
                NextStep = DataEntryStep.PROCESSRESPONSE2

                NextAction = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE2 'Process Response
                ' Removes the handler attached during page-2 setup before any button is handled,
                ' so it does not outlive this page whichever way the user leaves.
                DeactivateRadioButtonEventHandler()
                Select Case DataEntryActionCode
                    Case ButtonCodes.CANCELCODE 'exit
                        NextAction = DataEntryAction.CANCELLED
                    ' Back rebuilds page 1 from myObject, which already holds the page-1 values
                    ' saved earlier.
                    Case ButtonCodes.BACKCODE
                        NextStep = DataEntryStep.SETUPPAGE1
                        NextAction = DataEntryAction.RECURSIVE
                    Case ButtonCodes.SAVECODE, ButtonCodes.SAVEANDNEXTCODE
                        'Test overall data entered
                        okay = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)

                        If Not okay Then
                            NextStep = DataEntryStep.PROCESSRESPONSE2
                            NextAction = DataEntryAction.WAITFORBUTTON
                        Else
                            ' Field order matches setup: short-term, long-term, optional deferred,
                            ' federal, state, combined.
                            nextFieldIndex = 0

                            myObject.TaxNormal = DataEntryFieldDefArray(nextFieldIndex).FieldAsBoolean
                            nextFieldIndex = nextFieldIndex + 1

                            myObject.TaxNormalLongTermRealizedGains = DataEntryFieldDefArray(nextFieldIndex).FieldAsBoolean
                            nextFieldIndex = nextFieldIndex + 1

                            ' Uses the same ShowTaxNormalDeferred flag as setup, so the indices
                            ' line up only if the flag has not changed between the two steps.
                            If ShowTaxNormalDeferred Then
                                myObject.TaxNormalDeferred = DataEntryFieldDefArray(nextFieldIndex).FieldAsBoolean
                                nextFieldIndex = nextFieldIndex + 1
                            End If

                            myObject.TaxExemptFed = DataEntryFieldDefArray(nextFieldIndex).FieldAsBoolean
                            nextFieldIndex = nextFieldIndex + 1

                            myObject.TaxExemptState = DataEntryFieldDefArray(nextFieldIndex).FieldAsBoolean
                            nextFieldIndex = nextFieldIndex + 1

                            ' The combined button sets both exempt flags; e.g. choosing "Federal
                            ' And State" reads federal False and state False, then sets both True
                            ' here.
                            If DataEntryFieldDefArray(nextFieldIndex).FieldAsBoolean = True Then
                                myObject.TaxExemptFed = True
                                myObject.TaxExemptState = True
                            End If

                            ' Long-term gains need the realized-gain split on page 3, so Finish is
                            ' turned into Save-and-next by overwriting the shared
                            ' DataEntryActionCode, and the wizard moves on instead of ending.
                            If myObject.TaxNormalLongTermRealizedGains AndAlso DataEntryActionCode = ButtonCodes.SAVECODE Then
                                ShowMsgBox("Can't finish until the next screen is completed.", vbExclamation, "Forecaster", MessageBoxButtons.OK)
                                DataEntryActionCode = ButtonCodes.SAVEANDNEXTCODE
                            End If

                            ' This applies the same defaults as page 1, but only while no
                            ' withdrawal mode is set, so a choice made on page 4 survives Back to
                            ' this page.
                            If InitialEmptyForm AndAlso Not (myObject.WithdrawalsForPlanPayoutAsSpecified OrElse myObject.WithdrawalsForPlanPayoutAreUnrestricted OrElse myObject.WithdrawalsForPlanPayoutNotAllowed OrElse myObject.TotalBalanceIsSpentYearly) Then
                                ' Same defaults as page 1: irrevocable trusts get withdrawals only
                                ' as specified, all others unrestricted.
                                If myObject.IrrevocableTrust Then
                                    myObject.WithdrawalsForPlanPayoutAsSpecified = True
                                    myObject.WithdrawalsForPlanPayoutAreUnrestricted = False
                                Else
                                    myObject.WithdrawalsForPlanPayoutAsSpecified = False
                                    myObject.WithdrawalsForPlanPayoutAreUnrestricted = True
                                End If
                            End If


                            ' Save-and-next skips page 3 unless long-term realized gains was
                            ' chosen; both routes reach page 4.
                            Select Case DataEntryActionCode
                                Case ButtonCodes.SAVECODE 'finish
                                    NextAction = DataEntryAction.FINISHED
                                Case ButtonCodes.SAVEANDNEXTCODE
                                    If myObject.TaxNormalLongTermRealizedGains Then
                                        NextStep = DataEntryStep.SETUPPAGE3
                                    Else
                                        NextStep = DataEntryStep.SETUPPAGE4
                                    End If
                                    NextAction = DataEntryAction.RECURSIVE
                            End Select

                        End If
                End Select

                'XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX


            Case DataEntryStep.SETUPPAGE3 'Page 3 Layout


                'Set up screens
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.helpaccountscustom

                'Remove old controls
                RemoveDataEntryControls(Panel1)

                'Set up overall prompt and draw it
                startLength = 20
                ' Page 3 asks what share of the yearly gain is realized and how that realized part
                ' splits into four tax categories.
                myString = "Enter realized gain information about long-term asset account """ & myObject.Title & """."
                myString = myString & vbCrLf & vbCrLf
                myString = myString & "Please indicate below what part of the yearly investment gain is a distributed realized gain. "
                myString = myString & "and what part of the realized gain is qualified dividend income, long-term gain income, and tax-free income. "
                myString = myString & "Any remaining part is considered ordinary income . "
                myString = myString & "The appropriate taxes are charged to each part. "
                myString = myString & vbCrLf & vbCrLf
                myString = myString & "The resulting after-tax income can be kept in the account with an increase in the adjusted cost basis, "
                myString = myString & "or it can be removed through the use of withdrawal instructions or transfer instructions."
                myString = myString & vbCrLf
                LabelPrompt = CreateLabel(Panel1, myString, startLength, 30, Panel1.Width - 60, ContentAlignment.TopLeft)
                TopOfWorkingArea = LabelPrompt.Height

                'Dynamically create DataEntryFieldDefArray

                'Set up panels for data entry controls
                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                'Layout and fill in DataEntryFieldDefArray
                startLength = 7
                ' Layout order is realized percentage, corner, instruction text, then the four
                ' allocation percentages.
                ReDim DataEntryFieldDefArray(50)
                nextFieldIndex = 0

                DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Percentage Of Gain That Is Realized Gain:"
                ' A stored value of -1 means not given and is shown as a blank box; any other
                ' value is shown formatted as a percentage.
                If myObject.RealizedGainPercentage = -1 Then
                    DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = ""
                Else
                    DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = FormatPercent(myObject.RealizedGainPercentage)
                End If
                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPETEXTBOXPERCENT
                DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.PERCENT
                nextFieldIndex = nextFieldIndex + 1

                ' Corner and instruction rows hold an index each but no data, so the response step
                ' skips two slots after the first percentage.
                DataEntryFieldDefArray(nextFieldIndex).FieldAsInteger = 1
                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPECORNER
                DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.NONE
                nextFieldIndex = nextFieldIndex + 1

                ' An instruction row uses FieldInitialValue as its displayed text and has no label
                ' or edit test.
                DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = "Enter below the percentages of the realized gain that are to be allocated" & vbCrLf & "to qualified dividends, long-term gain, tax-free gain, and ordinary income."
                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPEINSTRUCTION
                nextFieldIndex = nextFieldIndex + 1

                DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Percentage That Is A Qualified Dividend:"
                If myObject.RealizedGainDividendPercentage = -1 Then
                    DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = ""
                Else
                    DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = FormatPercent(myObject.RealizedGainDividendPercentage)
                End If
                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPETEXTBOXPERCENT
                DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.PERCENT
                nextFieldIndex = nextFieldIndex + 1

                DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Percentage That Is A Long-Term Gain:"
                If myObject.RealizedGainLongTermPercentage = -1 Then
                    DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = ""
                Else
                    DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = FormatPercent(myObject.RealizedGainLongTermPercentage)
                End If
                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPETEXTBOXPERCENT
                DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.PERCENT
                nextFieldIndex = nextFieldIndex + 1

                DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Percentage That Is A Tax-Free Gain:"
                If myObject.RealizedGainTaxFreePercentage = -1 Then
                    DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = ""
                Else
                    DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = FormatPercent(myObject.RealizedGainTaxFreePercentage)
                End If
                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPETEXTBOXPERCENT
                DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.PERCENT
                nextFieldIndex = nextFieldIndex + 1

                DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Percentage That Is Ordinary Income:"
                If myObject.RealizedGainTaxNormalPercentage = -1 Then
                    DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = ""
                Else
                    DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = FormatPercent(myObject.RealizedGainTaxNormalPercentage)
                End If
                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPETEXTBOXPERCENT
                DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.PERCENT
                ' The ordinary-income percentage is the last field on page 3.
                ReDim Preserve DataEntryFieldDefArray(nextFieldIndex)

                BottomOfWorkingArea = LayOutControls(Panel2, startLength, DataEntryFieldDefArray)

                'Enable/Disable stuff
                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True

                ' Handled next by the page-3 response step.
                NextStep = DataEntryStep.PROCESSRESPONSE3

                NextAction = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE3 'Process Response
                ' title collects an error message here; it stays empty when the allocation checks
                ' pass.
                title = ""
                Select Case DataEntryActionCode
                    Case ButtonCodes.CANCELCODE 'exit
                        NextAction = DataEntryAction.CANCELLED
                    Case ButtonCodes.BACKCODE
                        ' Back returns to page 2, the only way page 3 is reached.
                        NextStep = DataEntryStep.SETUPPAGE2
                        NextAction = DataEntryAction.RECURSIVE
                    Case ButtonCodes.SAVECODE, ButtonCodes.SAVEANDNEXTCODE
                        'Test overall data entered
                        okay = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)

                        If Not okay Then
                            NextStep = DataEntryStep.PROCESSRESPONSE3
                            NextAction = DataEntryAction.WAITFORBUTTON
                        Else
                            ' The four allocations sit at slots 3 through 6, after the realized
                            ' percentage, the corner and the instruction row.
                            nextFieldIndex = 0

                            ' Values are stored into myObject before the allocation checks, so a
                            ' rejected entry still leaves the new values on the object while the
                            ' page stays open.
                            myObject.RealizedGainPercentage = DataEntryFieldDefArray(nextFieldIndex).FieldAsSingle
                            nextFieldIndex = nextFieldIndex + 1

                            'corner
                            nextFieldIndex = nextFieldIndex + 1

                            'line
                            nextFieldIndex = nextFieldIndex + 1

                            myObject.RealizedGainDividendPercentage = DataEntryFieldDefArray(nextFieldIndex).FieldAsSingle
                            nextFieldIndex = nextFieldIndex + 1

                            myObject.RealizedGainLongTermPercentage = DataEntryFieldDefArray(nextFieldIndex).FieldAsSingle
                            nextFieldIndex = nextFieldIndex + 1

                            myObject.RealizedGainTaxFreePercentage = DataEntryFieldDefArray(nextFieldIndex).FieldAsSingle
                            nextFieldIndex = nextFieldIndex + 1

                            myObject.RealizedGainTaxNormalPercentage = DataEntryFieldDefArray(nextFieldIndex).FieldAsSingle

                            'Test specifics
                            localDividendPercentage = 0
                            ' Each local stays zero unless its stored percentage is positive.
                            localLongTermPercentage = 0
                            localTaxFreePercentage = 0
                            localTaxNormalPercentage = 0

                            If myObject.RealizedGainDividendPercentage > 0 Then
                                localDividendPercentage = myObject.RealizedGainDividendPercentage
                            End If

                            If myObject.RealizedGainLongTermPercentage > 0 Then
                                localLongTermPercentage = myObject.RealizedGainLongTermPercentage
                            End If

                            If myObject.RealizedGainTaxFreePercentage > 0 Then
                                localTaxFreePercentage = myObject.RealizedGainTaxFreePercentage
                            End If

                            If myObject.RealizedGainTaxNormalPercentage > 0 Then
                                localTaxNormalPercentage = myObject.RealizedGainTaxNormalPercentage
                            End If

                            ' Allocations without a realized gain are refused; e.g. realized blank
                            ' or 0 with dividend 0.3 gives this message.
                            If (myObject.RealizedGainPercentage <= 0) AndAlso ((((localDividendPercentage > 0) OrElse (localLongTermPercentage > 0)) OrElse (localTaxFreePercentage > 0)) OrElse (localTaxNormalPercentage > 0)) Then
                                title = "You have mistakenly specified allocations of the realized gain, but without specifying any realized gain. Please change your specification."
                            End If

                            ' With a positive realized gain, the positive parts must sum to
                            ' exactly 1 (100%); e.g. dividend 0.4 plus long-term 0.6 passes, while
                            ' 0.4 plus 0.5 fails.
                            If (myObject.RealizedGainPercentage > 0) AndAlso (1 <> (localDividendPercentage + localLongTermPercentage + localTaxFreePercentage + localTaxNormalPercentage)) Then
                                title = "You have mistakenly specified allocations of the realized gain which do not add up to 100%. Please change your specification."
                            End If

                            ' Any message keeps the user on page 3; Exit Select leaves the inner
                            ' Select so WAITFORBUTTON is returned.
                            If title.Length > 0 Then
                                ShowMsgBox(title, vbExclamation, "Forecaster", MessageBoxButtons.OK)
                                NextStep = DataEntryStep.PROCESSRESPONSE3
                                NextAction = DataEntryAction.WAITFORBUTTON
                                Exit Select
                            End If

                            ' Finish ends the wizard; Save-and-next goes on to the withdrawal
                            ' page.
                            Select Case DataEntryActionCode
                                Case ButtonCodes.SAVECODE 'finish
                                    NextAction = DataEntryAction.FINISHED
                                Case ButtonCodes.SAVEANDNEXTCODE
                                    NextStep = DataEntryStep.SETUPPAGE4
                                    NextAction = DataEntryAction.RECURSIVE
                            End Select

                        End If
                End Select

                'XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX


            Case DataEntryStep.SETUPPAGE4 'Page 4 Layout


                'Set up screens
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpAccounts3

                'Remove old controls
                RemoveDataEntryControls(Panel1)

                'Set up overall prompt and draw it
                startLength = 20
                ' Page 4 sets how withdrawals for living expenses may be taken from the account.
                myString = "Enter more information about asset account """ & myObject.Title & """."
                myString = myString & vbCrLf & vbCrLf
                myString = myString & "Please indicate below any special instructions for withdrawals for living expenses from this account."
                myString = myString & vbCrLf
                LabelPrompt = CreateLabel(Panel1, myString, startLength, 30, Panel1.Width - 60, ContentAlignment.TopLeft)
                TopOfWorkingArea = LabelPrompt.Height

                'Dynamically create DataEntryFieldDefArray

                'Set up panels for data entry controls
                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                'Layout and fill in DataEntryFieldDefArray
                startLength = 7
                ' Page 4 is one radio group of three or four withdrawal modes, read back in the
                ' same order.
                ReDim DataEntryFieldDefArray(50)
                nextFieldIndex = 0

                DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Withdrawals Are Unrestricted (default):"
                ' Initial states come from the flags, which pages 1 and 2 may already have set to
                ' the new-account defaults.
                DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = myObject.WithdrawalsForPlanPayoutAreUnrestricted
                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPERADIOBUTTON
                DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.ALLOWFALSE
                nextFieldIndex = nextFieldIndex + 1

                DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Withdrawals Only As Specified:"
                DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = myObject.WithdrawalsForPlanPayoutAsSpecified
                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPERADIOBUTTON
                DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.ALLOWFALSE
                nextFieldIndex = nextFieldIndex + 1

                DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Withdrawals Are Not Allowed:"
                DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = myObject.WithdrawalsForPlanPayoutNotAllowed
                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPERADIOBUTTON
                DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.ALLOWFALSE


                ' The yearly spend-down option is not offered for long-term accounts, and the flag
                ' is cleared here during setup, before any button is pressed.
                If myObject.TaxNormalLongTermRealizedGains Then
                    myObject.TotalBalanceIsSpentYearly = False
                Else
                    ' The index is advanced only when the fourth button is added, so the ReDim
                    ' below ends on the last button actually present.
                    nextFieldIndex = nextFieldIndex + 1
                    DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Total Balance Is Used Up Yearly:"
                    DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = myObject.TotalBalanceIsSpentYearly
                    DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPERADIOBUTTON
                    DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.ALLOWFALSE
                End If

                ' Trims the array to three or four buttons depending on the long-term choice.
                ReDim Preserve DataEntryFieldDefArray(nextFieldIndex)

                BottomOfWorkingArea = LayOutControls(Panel2, startLength, DataEntryFieldDefArray)

                'Enable/Disable stuff
                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True

                ' Handled next by the page-4 response step.
                NextStep = DataEntryStep.PROCESSRESPONSE4

                NextAction = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE4 'Process Response
                Select Case DataEntryActionCode
                    Case ButtonCodes.CANCELCODE 'exit
                        NextAction = DataEntryAction.CANCELLED
                    Case ButtonCodes.BACKCODE
                        ' Back retraces the forward path: page 3 for long-term accounts, otherwise
                        ' page 2.
                        If myObject.TaxNormalLongTermRealizedGains Then
                            NextStep = DataEntryStep.SETUPPAGE3
                        Else
                            NextStep = DataEntryStep.SETUPPAGE2
                        End If
                        NextAction = DataEntryAction.RECURSIVE
                    Case ButtonCodes.SAVECODE, ButtonCodes.SAVEANDNEXTCODE
                        'Test overall data entered
                        okay = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)

                        If Not okay Then
                            NextStep = DataEntryStep.PROCESSRESPONSE4
                            NextAction = DataEntryAction.WAITFORBUTTON
                        Else
                            ' The first three buttons are always at slots 0, 1 and 2.
                            nextFieldIndex = 0

                            myObject.WithdrawalsForPlanPayoutAreUnrestricted = DataEntryFieldDefArray(nextFieldIndex).FieldAsBoolean
                            nextFieldIndex = nextFieldIndex + 1

                            myObject.WithdrawalsForPlanPayoutAsSpecified = DataEntryFieldDefArray(nextFieldIndex).FieldAsBoolean
                            nextFieldIndex = nextFieldIndex + 1

                            myObject.WithdrawalsForPlanPayoutNotAllowed = DataEntryFieldDefArray(nextFieldIndex).FieldAsBoolean

                            ' Reads the fourth button only when setup added it, using the same
                            ' long-term test so the index stays in step.
                            If Not myObject.TaxNormalLongTermRealizedGains Then
                                nextFieldIndex = nextFieldIndex + 1
                                myObject.TotalBalanceIsSpentYearly = DataEntryFieldDefArray(nextFieldIndex).FieldAsBoolean
                            End If

                            ' Save-and-next goes on to the last page, page 5.
                            Select Case DataEntryActionCode
                                Case ButtonCodes.SAVECODE 'finish
                                    NextAction = DataEntryAction.FINISHED
                                Case ButtonCodes.SAVEANDNEXTCODE
                                    NextStep = DataEntryStep.SETUPPAGE5
                                    NextAction = DataEntryAction.RECURSIVE
                            End Select

                        End If
                End Select

                'XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX


            Case DataEntryStep.SETUPPAGE5 'Page 5 Layout


                'Set up screens
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpAccounts4


                'Remove old controls
                RemoveDataEntryControls(Panel1)

                'Set up overall prompt and draw it
                startLength = 20
                ' Page 5 asks for account-specific rates; the long-term paragraphs and fields
                ' appear only when long-term realized gains was chosen.
                myString = ""
                If myObject.TaxNormalLongTermRealizedGains Then
                    myString = myString & "The cost basis may be different than the starting value. Enter the correct amount."
                    myString = myString & vbCrLf & vbCrLf
                End If
                myString = myString & "If the earnings rate in this asset account is different than the global earnings rate, indicate this specific rate below."
                myString = myString & " If the standard deviation of this earnings rate is different than the global value, indicate this specific value below."
                myString = myString & vbCrLf & vbCrLf
                myString = myString & "If the ordinary income tax rates for this asset account are different than the global tax rates, indicate the specific rate below."
                If myObject.TaxNormalLongTermRealizedGains Then
                    myString = myString & vbCrLf & vbCrLf
                    ' The prompt quotes the current calendar year and the threshold and high/low
                    ' long-term capital gains rates held in ThresholdFedTax,
                    ' HighLongTermCapitalGainsTax and LowLongTermCapitalGainsTax.
                    myString = myString & "According to the tax rates for this year (" & Now.Year.ToString & "), "
                    myString = myString & "if your effective ordinary income tax rate for your investment accounts is over " & FormatPercent(ThresholdFedTax) & ", " & _
                    "then the federal long-term capital gains tax rate is " & FormatPercent(HighLongTermCapitalGainsTax) & ", " & _
                    "else it is " & FormatPercent(LowLongTermCapitalGainsTax) & "."
                    myString = myString & " If the federal long-term capital gains tax rate for this asset account is different than this, indicate the specific rate below."
                    myString = myString & " {Remember that state long-term capital gain tax rates are assumed to be the same as state ordinary income rates and are additional.)"
                End If
                myString = myString & vbCrLf
                LabelPrompt = CreateLabel(Panel1, myString, startLength, 30, Panel1.Width - 60, ContentAlignment.TopLeft)
                TopOfWorkingArea = LabelPrompt.Height

                'Dynamically create DataEntryFieldDefArray

                'Set up panels for data entry controls
                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                'Layout and fill in DataEntryFieldDefArray
                startLength = 7
                ReDim DataEntryFieldDefArray(50)
                nextFieldIndex = 0

                ' Focus goes to slot 0, which is the cost basis for long-term accounts and the
                ' earnings rate otherwise.
                DataEntryFieldDefArray(nextFieldIndex).FieldHasFocus = True
                ' The cost basis occupies slot 0 only for long-term accounts, shifting every later
                ' field up by one.
                If myObject.TaxNormalLongTermRealizedGains Then
                    DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Cost Basis For This Asset:"
                    If myObject.CostBasis > 0 Then
                        ' A zero or negative cost basis is shown as a blank box.
                        DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = FormatDollars(myObject.CostBasis, "###,###,###,##0")
                    End If
                    DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPETEXTBOXCURRENCY
                    DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.CURRENCY
                    nextFieldIndex = nextFieldIndex + 1
                End If

                DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Specific Earnings Percentage Rate:"
                ' -1 marks an unset rate and shows as blank, the same convention as page 3.
                If myObject.SpecificROIForThisAccount = -1 Then
                    DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = ""
                Else
                    DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = FormatPercent(myObject.SpecificROIForThisAccount)
                End If
                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPETEXTBOXPERCENT
                DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.PERCENT
                nextFieldIndex = nextFieldIndex + 1

                DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Specific Earnings Standard Deviation:"
                ' The standard deviation is also shown blank whenever the specific earnings rate
                ' is unset, even if a deviation is stored.
                If (myObject.SpecificROIForThisAccount = -1) Or (myObject.SpecificSDForThisAccountROI = -1) Then
                    DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = ""
                Else
                    DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = FormatPercent(myObject.SpecificSDForThisAccountROI)
                End If
                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPETEXTBOXPERCENT
                DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.PERCENT
                nextFieldIndex = nextFieldIndex + 1

                DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Specific Federal Income Tax Rate:"
                If myObject.SpecificFedTaxRateForThisAccount = -1 Then
                    DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = ""
                Else
                    DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = FormatPercent(myObject.SpecificFedTaxRateForThisAccount)
                End If
                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPETEXTBOXPERCENT
                DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.PERCENT
                nextFieldIndex = nextFieldIndex + 1

                DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Specific State Income Tax Rate:"
                If myObject.SpecificStateTaxRateForThisAccount = -1 Then
                    DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = ""
                Else
                    DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = FormatPercent(myObject.SpecificStateTaxRateForThisAccount)
                End If
                DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPETEXTBOXPERCENT
                DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.PERCENT

                ' The long-term capital gains rate is added as the last field only for long-term
                ' accounts.
                If myObject.TaxNormalLongTermRealizedGains Then
                    nextFieldIndex = nextFieldIndex + 1
                    DataEntryFieldDefArray(nextFieldIndex).FieldLabel = "Specific Fed Long-Term Capital Gain Tax Rate:"
                    If myObject.SpecificLongTermTaxRateForThisAccount = -1 Then
                        DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = ""
                    Else
                        DataEntryFieldDefArray(nextFieldIndex).FieldInitialValue = FormatPercent(myObject.SpecificLongTermTaxRateForThisAccount)
                    End If
                    DataEntryFieldDefArray(nextFieldIndex).FieldType = FieldTypes.FIELDTYPETEXTBOXPERCENT
                    DataEntryFieldDefArray(nextFieldIndex).FieldEditTest = EditTests.PERCENT
                End If

                ' Trims the array to four or six fields depending on the long-term choice.
                ReDim Preserve DataEntryFieldDefArray(nextFieldIndex)

                BottomOfWorkingArea = LayOutControls(Panel2, startLength, DataEntryFieldDefArray)

                'Enable/Disable stuff
                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                ' More is disabled because this is the last page; Finish is the only way forward.
                MoreToolStripButton.Enabled = False
                ToolStrip1.Enabled = True

                ' Handled next by the page-5 response step.
                NextStep = DataEntryStep.PROCESSRESPONSE5

                NextAction = DataEntryAction.WAITFORBUTTON

            ' Handles the buttons pressed on page 5, including both save buttons, which end the
            ' wizard after checks.
            Case DataEntryStep.PROCESSRESPONSE5 'Process Response
                Select Case DataEntryActionCode
                    Case ButtonCodes.CANCELCODE 'exit
                        NextAction = DataEntryAction.CANCELLED
                    Case ButtonCodes.BACKCODE
                        ' Back goes to page 4, which every forward path passes through.
                        NextStep = DataEntryStep.SETUPPAGE4
                        NextAction = DataEntryAction.RECURSIVE
                    Case ButtonCodes.SAVECODE, ButtonCodes.SAVEANDNEXTCODE
                        'Test overall data entered
                        okay = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)

                        If Not okay Then
                            NextStep = DataEntryStep.PROCESSRESPONSE5
                            NextAction = DataEntryAction.WAITFORBUTTON
                        Else
                            nextFieldIndex = 0

                            ' Reads the cost basis only when setup placed it at slot 0.
                            If myObject.TaxNormalLongTermRealizedGains Then
                                myObject.CostBasis = DataEntryFieldDefArray(nextFieldIndex).FieldAsCurrency
                                ' Each save of page 5 resets the adjusted cost basis to the
                                ' entered cost basis.
                                myObject.AdjustedCostBasis = myObject.CostBasis
                                nextFieldIndex = nextFieldIndex + 1

                                ' A cost basis above the starting value needs confirmation; e.g.
                                ' basis 12,000 against starting value 10,000 asks, while a basis
                                ' of 0 never does.
                                If myObject.CostBasis > 0 AndAlso myObject.CostBasis > myObject.StartingValue Then
                                    ' Answering No leaves the user on page 5; Yes falls through
                                    ' and the rest of the page is saved.
                                    If vbNo = ShowMsgBox("You have specified a cost basis greater than the starting value." & vbCrLf & "Is this correct?", vbExclamation, "Forecaster", MessageBoxButtons.YesNo) Then
                                        NextStep = DataEntryStep.PROCESSRESPONSE5
                                        NextAction = DataEntryAction.WAITFORBUTTON
                                        Exit Select
                                    End If
                                End If
                            End If

                            ' The earnings rate and its deviation sit in adjacent slots, so both
                            ' are read before anything is stored.
                            tempValue = DataEntryFieldDefArray(nextFieldIndex).FieldAsSingle
                            tempValue2 = DataEntryFieldDefArray(nextFieldIndex + 1).FieldAsSingle
                            ' A negative value counts as not given; e.g. rate blank and deviation
                            ' 0.12 is refused, while rate 0.06 and deviation blank is accepted.
                            If (tempValue2 >= 0) And (tempValue < 0) Then
                                ShowMsgBox("You mistakenly have specified a standard deviation without a corresponding specific earnings rate.", vbExclamation, "Forecaster", MessageBoxButtons.OK)
                                NextStep = DataEntryStep.PROCESSRESPONSE5
                                NextAction = DataEntryAction.WAITFORBUTTON
                                Exit Select
                            End If

                            ' The rates are stored only after the deviation check passes, unlike
                            ' the cost basis, which is stored before its confirmation prompt.
                            myObject.SpecificROIForThisAccount = DataEntryFieldDefArray(nextFieldIndex).FieldAsSingle
                            nextFieldIndex = nextFieldIndex + 1

                            myObject.SpecificSDForThisAccountROI = DataEntryFieldDefArray(nextFieldIndex).FieldAsSingle
                            nextFieldIndex = nextFieldIndex + 1

                            myObject.SpecificFedTaxRateForThisAccount = DataEntryFieldDefArray(nextFieldIndex).FieldAsSingle
                            nextFieldIndex = nextFieldIndex + 1

                            ' The state rate is the last field unless the long-term rate follows
                            ' it.
                            myObject.SpecificStateTaxRateForThisAccount = DataEntryFieldDefArray(nextFieldIndex).FieldAsSingle

                            ' Reads the long-term rate only when setup added that field, using the
                            ' same test so the index matches.
                            If myObject.TaxNormalLongTermRealizedGains Then
                                nextFieldIndex = nextFieldIndex + 1
                                myObject.SpecificLongTermTaxRateForThisAccount = DataEntryFieldDefArray(nextFieldIndex).FieldAsSingle
                            End If

                            ' On this last page, Save and Save-and-next both end the wizard.
                            NextAction = DataEntryAction.FINISHED
                        End If
                End Select

                'XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX

        End Select

        ' Branches that assign nothing fall through to here with NextAction's default value.
        Return NextAction

    End Function


End Class
