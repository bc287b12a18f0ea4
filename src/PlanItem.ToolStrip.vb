' Fills this plan item's button captions, tooltips and images for its ObjectType, then hands the
' item and a ToolStrip to objectRoutines.SetupToolStripButtons. ConfigureToolStrip sets the public
' slot fields first, so the setup call receives an item that already carries them. For some owner
' cases and for pensions, it then disables items by position on the strip after that call. Plan
' results, Monte Carlo results and any unlisted ObjectType leave the strip untouched.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Friend Class PlanItem
	Implements System.IComparable
	
	'*****************************************************************************
	''Plan Item Property Collection
	'*****************************************************************************

    Public ToolStripButtonCount As Integer

    ''' <summary>
    ''' Slot 1 and slot 2 each hold a tooltip, a caption and an image; ToolStripButtonCount says how
    ''' many slots the current case filled.
    ''' </summary>
    Public ToolTipText1 As String
    Public ToolStripButtonText1 As String
    Public ToolStripButtonImage1 As System.Drawing.Image

    Public ToolTipText2 As String
    Public ToolStripButtonText2 As String
    Public ToolStripButtonImage2 As System.Drawing.Image

    ''' <summary>
    ''' Matching on ObjectType is by exact string, so a type not listed below falls through with no
    ''' change to the strip.
    ''' </summary>
    Public Sub ConfigureToolStrip(ByRef myToolStrip As System.Windows.Forms.ToolStrip)

        Select Case Me.ObjectType

            Case "summary"

                ' A plan counted as virgin gets two start-up buttons; otherwise one edit button.
                If objectRoutines.IsVirginPlan Then
                    ToolStripButtonCount = 2

                    ToolTipText1 = "Quickly Build An Initial Forecaster Plan"
                    ToolStripButtonText1 = "Quick Start A Plan"
                    ToolStripButtonImage1 = My.Resources.EasyQuickForecast36

                    ToolTipText2 = "Specify The Detailed Forecaster Plan"
                    ToolStripButtonText2 = "Specify Plan Details"
                    ToolStripButtonImage2 = My.Resources.SpecifyParameters36


                Else
                    ' Slot 2 fields are not cleared here, so they keep any earlier values while
                    ' the count says 1.
                    ToolStripButtonCount = 1
                    ToolTipText1 = "Edit The Plan's Description"
                    ToolStripButtonText1 = "Edit Plan's Description"
                    ToolStripButtonImage1 = My.Resources.EditParameters36
                End If

                Call objectRoutines.SetupToolStripButtons(Me, myToolStrip)

            Case "annuity"
                Call objectRoutines.SetupToolStripButtons(Me, myToolStrip)

            Case "account"

                Call objectRoutines.SetupToolStripButtons(Me, myToolStrip)
                ' The owner is inspected only when ThirdPartyOwnerError returns False; otherwise
                ' the buttons stay as the setup call left them.
                If Not objectRoutines.ThirdPartyOwnerError(Me) Then 'let's find out
                    Dim myOwner As OwnerDetails
                    myOwner = objectRoutines.ReturnOwnerDetailObject(Me, True)
                    ' VB Or evaluates all three flags; any one being true disables the item, so a
                    ' spouse owner that is also an irrevocable trust still loses it.
                    If (Not myOwner.OwnerIsASpouse) Or myOwner.OwnerIsIrrevocableTrust Or myOwner.OwnerIs3rdParty Then 'Then don't show the whatif button
                        With myToolStrip
                            ' Index 5 is positional and must exist after the setup call, or the
                            ' collection indexer throws ArgumentOutOfRangeException.
                            .Items.Item(5).Enabled = False
                        End With
                    End If
                End If

            Case "insurance"
                Call objectRoutines.SetupToolStripButtons(Me, myToolStrip)
                ' Unlike the account case, insurance reads owner details without the
                ' ThirdPartyOwnerError check first.
                Dim myOwner As OwnerDetails
                myOwner = objectRoutines.ReturnOwnerDetailObject(Me, True)
                If (Not myOwner.OwnerIsASpouse) Or myOwner.OwnerIsIrrevocableTrust Or myOwner.OwnerIs3rdParty Then 'Then don't show whatif, increase, shift and decrease buttons
                    With myToolStrip
                        ' Items 2 through 5 are disabled together under the same owner rule as
                        ' accounts.
                        .Items.Item(2).Enabled = False
                        .Items.Item(3).Enabled = False
                        .Items.Item(4).Enabled = False
                        .Items.Item(5).Enabled = False
                    End With
                End If

            Case "ira"

                Call objectRoutines.SetupToolStripButtons(Me, myToolStrip)
                With myToolStrip
                    ' IRA items always lose index 5, with no owner check.
                    .Items.Item(5).Enabled = False
                End With

            Case "pension"
                Call objectRoutines.SetupToolStripButtons(Me, myToolStrip)
                With myToolStrip
                    ' Pension items always lose indexes 2 through 5.
                    .Items.Item(2).Enabled = False
                    .Items.Item(3).Enabled = False
                    .Items.Item(4).Enabled = False
                    .Items.Item(5).Enabled = False
                End With

            Case "person"

                Call objectRoutines.SetupToolStripButtons(Me, myToolStrip)

            Case "params"

                Call objectRoutines.SetupToolStripButtons(Me, myToolStrip)

            Case "planresults"

                'Special Case - We don't want to see toolstrip populations for this object type

            Case "montecarloresults"

                'Special Case - We don't want to see toolstrip populations for this object type

            Case "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange" '13 oct 2006

                Call objectRoutines.SetupToolStripButtons(Me, myToolStrip)

            Case "collection"

                Select Case Me.CollectionType

                    Case "params"
                        ' An empty params collection gets "Enter" wording, a non-empty one gets
                        ' "Edit" wording; ToolStripButtonCount is not set in this branch.
                        If myCollection.Count = 0 Then
                            ToolTipText1 = "Enter Your Retirement Parameters"
                            ToolStripButtonText1 = "Enter Parameters"
                            ToolStripButtonImage1 = My.Resources.SpecifyParameters36
                        Else
                            ToolTipText1 = "Edit Your Global Retirement Plan Parameters"
                            ToolStripButtonText1 = "Edit Global Plan Parameters"
                            ToolStripButtonImage1 = My.Resources.EditParameters36
                        End If

                End Select

                ' The setup call runs for every collection type, including those with no nested
                ' case.
                Call objectRoutines.SetupToolStripButtons(Me, myToolStrip)

        End Select

    End Sub

End Class
