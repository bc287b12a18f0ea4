Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Collections.Generic

Partial Friend Module ModuleCalculation2

#Region "Account Transactions"
    'A central handle processes most transactions in order to speed up the software.
    'Central handle for all account transactions, also when a transfer in comes with a cash flow.

    'Monte Carlo assumptions will be handled.
    'Unless the assumption value in the file is a 0 or a null we will pick up a new number on a
    '10% chance of being wrong about the existing assumption.

    Friend Function DoOneAccountTransaction(ByRef myObject As PlanItem, ByVal TransCode As Integer, _
                                            ByVal CurrentYear As Integer, _
                                            ByRef CurrentPayOutBalance As Decimal, ByRef CurrentPayOutTarget As Decimal, _
                                            Optional ByVal TransferInAmount As Decimal = 0, Optional ByVal SwitchToReturnWithAmount As Boolean = False) As Decimal

        ' Any ObjectType not matched below leaves the Select without a Return, and every Catch
        ' path also falls out, so the function then returns 0. A 0 result therefore does not by
        ' itself mean failure; check CalculationCancelled.
        Try

            'Call the transaction type needed.

            'This transaction handler knows everything about the transaction; add in any
            'special treatments for tools and analysis.

            'Transcodes 3,4 can now call this function for Additional deposits to the worker program.  The values are fed in from the Assumptions and
            'Global variables will not be used.

            'With the advent of Monte Carlo and stochastic parameters.  Items which are not fully defined in the file,
            'Those blank or zero, will be created at run time.  If the item is defined in the file then memory and file
            'will not contain the new calculated value.  Simulations will vary after the first.

            'Transcode Sections
            'Set Account Code Here or Add new routine to add new transaction type
            'to reset the runtime parameters for the worker. Input from screen or
            'create a random number.  This creates the automatic changing of
            'parameters in a simulation run.
            'List of current Transactions
            '1. Monthly Deposit
            '2. Monthly Cashflow
            '3. deposit for Tools
            '4. Deposit for Analysis
            '5. Special Payroll deposit - function to make deposits into
            'the payroll from an outside source for Retirement or 
            'Catch Up Health deductables.  Analysis will use this.
            '6. Expense which will reduce the balance
            '7. Yrly Expenses in Annuities (Scheduled Payment) by Year
            '8. Ira Transactions Form
            '9. Annuity Conversions - used for the Tools
            '10. Tax functionality
            '11 Cashflow yearly sums
            '12 Monthly Drawdown with Tax Consequence - used in Cashflow
            '13 Change Ira to current Account
            'used for Traditional to regular account type conversions
            '14
            'Special use for Health Savings Accts -- to handle withdrawls or additions to Health Assets
            'Currently will handle only for cash payout, the only modeling we decided to allow it.
            'Will pay drs and insurance but no tax will be computed.
            'Traditional IRAs will be taxed as normal.
            'Health savings accts will be allowed to receive -- Transcode 1 & 19 = 3,

            'Rollover Transactions - To achieve this we add transcode plus 100 to
            'create a temp rollover account.
            '100. Deposit
            '101 ScheduleExpenses


            Select Case myObject.ObjectType
                ' Every branch passes CurrentPayOutBalance and CurrentPayOutTarget on ByRef, so
                ' changes made by the type handler reach the caller's variables.
                Case "annuity"
                    '3. deposit for Tools
                    '4. Deposit for Analysis
                    '5. Special Payroll deposit
                    Return AnnuityAcctCalc(myObject, TransCode, CurrentYear, _
                                            CurrentPayOutBalance, CurrentPayOutTarget, _
                                            TransferInAmount, SwitchToReturnWithAmount)

                Case "account"
                    Return AssetAcctCalc(myObject, TransCode, CurrentYear, _
                                            CurrentPayOutBalance, CurrentPayOutTarget, _
                                            TransferInAmount, SwitchToReturnWithAmount)

                Case "insurance"
                    Return InsuranceAcctCalc(myObject, TransCode, CurrentYear, _
                        CurrentPayOutBalance, CurrentPayOutTarget, _
                        TransferInAmount, SwitchToReturnWithAmount)

                Case "ira"
                    'Transaction will be monthly.
                    '12. Monthly Drawdown with Tax Consequence - used in Cashflow
                    '13 Change Ira to current Account
                    Return IraAcctCalc(myObject, TransCode, CurrentYear, _
                        CurrentPayOutBalance, CurrentPayOutTarget, _
                        TransferInAmount, SwitchToReturnWithAmount)

                Case "pension"
                    Return PensionAcctCalc(myObject, TransCode, CurrentYear, _
                        CurrentPayOutBalance, CurrentPayOutTarget, _
                        TransferInAmount, SwitchToReturnWithAmount)

            End Select

        Catch myException As ForecasterException

            Dim errorString As String = myException.Message
            ' Puts the inner message first and the outer message after it on a new line.
            If myException.InnerException IsNot Nothing Then errorString = myException.InnerException.Message + vbCrLf + errorString
            ShowMsgBox(errorString, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)

            ' Known forecaster errors are shown but not published, unlike the two general catches
            ' below. Setting the flag is what stops the running calculation, since the return
            ' value gives no sign of the error.
            CalculationCancelled = True

        Catch aex As ApplicationException
            ' The more specific catches must stay above the general Exception catch, or they would
            ' never be reached.
            ExceptionManager.Publish(aex)
            ' The "1." and "2." tags in these messages show which catch handled the error.
            ShowMsgBox(aex.Message + vbCrLf + vbCrLf + "1. DoOneAccountTransaction.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            CalculationCancelled = True
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            ShowMsgBox(ex.Message + vbCrLf + vbCrLf + "2. DoOneAccountTransaction.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            CalculationCancelled = True
        End Try

    End Function

#End Region

End Module
