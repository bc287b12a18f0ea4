' Loads a set of withdrawal decision-rule settings and spreads them to the shared DecisionRules
' state and to the form's controls. The settings come either from the " Uniform - Steady Payout"
' preset or from the values already held on myObject. They are always copied into DecisionRules.
' The text boxes and check boxes are refreshed only when the form is not exiting. A second routine
' then enables each pair of rule text boxes from its check box.
#Region "Imports"
Imports System.Windows.Forms
#End Region

Partial Friend Class FormDataEntry
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code"

#End Region

#Region " Declarations - DataEntryForm "

#End Region

#Region "ConfigureWithdrawalParameters"
    Private Sub ConfigureWithdrawalParameters(Optional ByVal Exiting As Boolean = False, Optional ByVal Reset As Boolean = False)

        Dim TextBoxEnableState As Boolean = False
        Dim TempWithdrawalParameters As New WithdrawalParameters

        ' Select Case True takes the first Case whose expression is True, so any call without
        ' Reset falls into the literal Case True branch.
        Select Case True
            Case Reset
                TempWithdrawalParameters = DecisionRules.GetWithdrawalParameters(" Uniform - Steady Payout")
                TextBoxEnableState = True
            Case True
                TextBoxEnableState = True
                ' Non-reset calls relabel myObject as a custom profile before its profile name is
                ' copied into DecisionRules below.
                myObject.DecisionRulesProfile = " Custom Profile"
                TempWithdrawalParameters.DecisionRulesSuccessRate = myObject.DecisionRulesSuccessRate
                TempWithdrawalParameters.DecisionRulesExceeds = myObject.DecisionRulesExceeds
                TempWithdrawalParameters.DecisionRulesCut = myObject.DecisionRulesCut
                TempWithdrawalParameters.DecisionRulesFall = myObject.DecisionRulesFall
                TempWithdrawalParameters.DecisionRulesRaise = myObject.DecisionRulesRaise
                TempWithdrawalParameters.PreservationEnabled = myObject.PreservationEnabled
                TempWithdrawalParameters.ProsperityEnabled = myObject.ProsperityEnabled
                TempWithdrawalParameters.FreezingEnabled = myObject.FreezingEnabled
            Case Else
        End Select

        ' On reset, myObject's profile name is left untouched, so whatever it already holds is
        ' copied here.
        DecisionRules.TheDecisionRulesProfile = myObject.DecisionRulesProfile
        DecisionRules.TheDecisionRulesSuccessRate = TempWithdrawalParameters.DecisionRulesSuccessRate
        DecisionRules.DecisionRulesExceeds = TempWithdrawalParameters.DecisionRulesExceeds
        DecisionRules.DecisionRulesCut = TempWithdrawalParameters.DecisionRulesCut
        DecisionRules.DecisionRulesFall = TempWithdrawalParameters.DecisionRulesFall
        DecisionRules.DecisionRulesRaise = TempWithdrawalParameters.DecisionRulesRaise
        DecisionRules.PreservationEnabled = TempWithdrawalParameters.PreservationEnabled
        DecisionRules.ProsperityEnabled = TempWithdrawalParameters.ProsperityEnabled
        DecisionRules.FreezingEnabled = TempWithdrawalParameters.FreezingEnabled

        ' When Exiting is True, DecisionRules has already been updated above and the controls are
        ' left as they are.
        Select Case Exiting
            Case True
            Case False
                DrSuccessRate.Enabled = TextBoxEnableState
                DrSuccessRate.Text = FormatPercent(TempWithdrawalParameters.DecisionRulesSuccessRate)
                ' A negative value is shown as an empty box rather than a percentage. For example,
                ' -1 gives "" while 0.05 gives FormatPercent's text for five percent.
                If TempWithdrawalParameters.DecisionRulesExceeds >= 0 Then
                    DrExceeds.Text = FormatPercent(TempWithdrawalParameters.DecisionRulesExceeds)
                Else
                    DrExceeds.Text = ""
                End If
                DrCut.Text = FormatPercent(TempWithdrawalParameters.DecisionRulesCut)
                If TempWithdrawalParameters.DecisionRulesFall >= 0 Then
                    DrFall.Text = FormatPercent(TempWithdrawalParameters.DecisionRulesFall)
                Else
                    DrFall.Text = ""
                End If

                DrRaise.Text = FormatPercent(TempWithdrawalParameters.DecisionRulesRaise)
                CheckBoxPreservationEnabled.Checked = TempWithdrawalParameters.PreservationEnabled
                CheckBoxProsperityEnabled.Checked = TempWithdrawalParameters.ProsperityEnabled
                CheckBoxFreezingEnabled.Checked = TempWithdrawalParameters.FreezingEnabled
                ' This must run after the three check boxes are set, because it reads their
                ' Checked state to decide which boxes to enable.
                ConfigureWithdrawalParameterTextBoxes()
        End Select

    End Sub
    Private Sub ConfigureWithdrawalParameterTextBoxes()

        ' Clearing all four first means a box stays disabled unless its check box below re-enables
        ' it; DrSuccessRate is not touched here.
        DrExceeds.Enabled = False
        DrCut.Enabled = False
        DrFall.Enabled = False
        DrRaise.Enabled = False

        If CheckBoxPreservationEnabled.Checked = True Then
            DrExceeds.Enabled = True
            DrCut.Enabled = True
        End If

        If CheckBoxProsperityEnabled.Checked = True Then
            DrFall.Enabled = True
            DrRaise.Enabled = True
        End If

    End Sub

#End Region

End Class
