' Plain holder of decision-rule settings as public mutable fields: five decimals defaulting to
' 0.99, 0.2, 0.1, 0.2 and 0.1, and three switches defaulting on.
Option Strict On
Public Class WithdrawalParameters
    ' 12/15/12    Decision rules parameters
    Public DecisionRulesSuccessRate As Decimal = 0.99D
    Public DecisionRulesExceeds As Decimal = 0.2D
    Public DecisionRulesCut As Decimal = 0.1D
    Public DecisionRulesFall As Decimal = 0.2D
    Public DecisionRulesRaise As Decimal = 0.1D

    Public PreservationEnabled As Boolean = True
    Public ProsperityEnabled As Boolean = True
    Public FreezingEnabled As Boolean = True
End Class
