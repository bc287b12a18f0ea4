''' <summary>
''' Holds program-wide Stopwatch timers for stages of a yearly calculation and reports all of their
''' accumulated times in one message box. The fields are public module state, so any code can start,
''' stop or reset them, and each keeps its total across calls until it is reset. ShowElapsedTimes
''' reads each timer's Elapsed value and formats it as hours, minutes, seconds and hundredths. It
''' joins the lines into one text and shows it, but only when DoStopwatch is True, so the report
''' stays silent by default.
''' </summary>
Module ModuleStopwatches
    Public DoStopwatch As Boolean = False  '<====== CHANGE TO TURN STOPWATCH ON OR OFF
    ''' <summary>
    ''' This is a separate switch from DoStopwatch, and the report below depends only on
    ''' DoStopwatch, so setting this one alone does not make the report appear.
    ''' </summary>
    Public DoAccountsTransactionStopwatch As Boolean = False
    ''' <summary>
    ''' Each stopwatch is created once, when the module is first used, and nothing here starts it. A
    ''' timer that nothing starts keeps an Elapsed of zero and shows as 00:00:00.00. A Stopwatch
    ''' adds up time across repeated Start and Stop pairs, so each reported value is a running total
    ''' rather than the last interval.
    ''' </summary>
    Public BumpCalculationProgressBarStopwatch As New Stopwatch
    Public ThisYearColaStopwatch As New Stopwatch
    Public YearlyGiftLimitStopwatch As New Stopwatch
    Public INITIALIZEYEARLYStopwatch As New Stopwatch


    ''' <summary>
    ''' The report labels repeat these field names as literal strings, so renaming a field also
    ''' means editing its label in ShowElapsedTimes.
    ''' </summary>
    Public COVERMANDATEDPAYMENTSStopwatch As New Stopwatch
    Public AdditionsStopwatch As New Stopwatch
    Public PAYBENEFITSStopwatch As New Stopwatch

    Public PAYTRANSFERSStopwatch As New Stopwatch
    ''' <summary>
    ''' The five numbered GETPAYMENTS timers each get their own report line, in numeric order.
    ''' </summary>
    Public GETPAYMENTS1Stopwatch As New Stopwatch
    Public GETPAYMENTS2Stopwatch As New Stopwatch
    Public GETPAYMENTS3Stopwatch As New Stopwatch
    Public GETPAYMENTS4Stopwatch As New Stopwatch
    Public GETPAYMENTS5Stopwatch As New Stopwatch
    Public SurplusPayoutStopwatch As New Stopwatch

    ''' <summary>
    ''' The report shows ProgressBarStopwatch separately from BumpCalculationProgressBarStopwatch;
    ''' the two totals are read independently and are not combined.
    ''' </summary>
    Public ProgressBarStopwatch As New Stopwatch
    Public PAYMANDATEDPAYMENTSStopwatch As New Stopwatch
    Public FINISHYEARLYStopwatch As New Stopwatch

    Public MonteCarloResultsStopwatch As New Stopwatch
    Public LogPersonDeathBequestsStopwatch As New Stopwatch
    Public ClearCumulativeAmountsStopwatch As New Stopwatch
    Public CompleteYearStopwatch As New Stopwatch

    ''' <summary>
    ''' These six numbered timers are reported in order from 1 to 6. The report names every field
    ''' explicitly rather than looping over them, so adding a seventh needs a field here and a
    ''' matching block in ShowElapsedTimes.
    ''' </summary>
    Public DoAllAccountsTransaction1Stopwatch As New Stopwatch
    Public DoAllAccountsTransaction2Stopwatch As New Stopwatch
    Public DoAllAccountsTransaction3Stopwatch As New Stopwatch
    Public DoAllAccountsTransaction4Stopwatch As New Stopwatch
    Public DoAllAccountsTransaction5Stopwatch As New Stopwatch
    Public DoAllAccountsTransaction6Stopwatch As New Stopwatch

    ''' <summary>
    ''' These three timers are reported just before CompleteYearStopwatch, which comes last in the
    ''' report even though it is declared earlier.
    ''' </summary>
    Public GETPENSIONPAYMENTS1Stopwatch As New Stopwatch
    Public GETPENSIONPAYMENTS2Stopwatch As New Stopwatch
    Public GETPENSIONPAYMENTS3Stopwatch As New Stopwatch

    ''' <summary>
    ''' Builds and shows the timing report. It does not stop or reset any stopwatch, so a running
    ''' timer is read at its current value, and a later call shows larger totals.
    ''' </summary>
    Public Sub ShowElapsedTimes()
        ' When the switch is False, the whole body is skipped, so no formatting is done and no
        ' message box appears.
        If ModuleStopwatches.DoStopwatch Then
            Dim ResultTime As TimeSpan
            Dim msg As String
            ' Holds one formatted text line per timer, and the order of the Add calls below is the
            ' order of the lines in the message.
            Dim Stopwatches As New ArrayList

            ' Elapsed is read as a TimeSpan. Hours, Minutes and Seconds are its components, and
            ' Milliseconds divided by 10 gives hundredths. For 1 minute 2.340 seconds the parts
            ' are 0, 1, 2 and 34, which gives "BumpCalculationProgressBar 00:01:02.34". Unlike the
            ' labels after it, this label has no Stopwatch suffix.
            ResultTime = BumpCalculationProgressBarStopwatch.Elapsed
            ' Dividing with / gives a Double, so the "00" format rounds the hundredths to two
            ' digits instead of cutting them off. For example, 456 milliseconds becomes 45.6,
            ' which shows as 46. Each {0:00}-style slot pads a single digit with a leading zero,
            ' so 5 seconds shows as 05.
            Stopwatches.Add("BumpCalculationProgressBar " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
            ResultTime.Hours, _
            ResultTime.Minutes, _
            ResultTime.Seconds, _
            ResultTime.Milliseconds / 10))

            ResultTime = ThisYearColaStopwatch.Elapsed
            Stopwatches.Add("ThisYearColaStopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
            ResultTime.Hours, _
            ResultTime.Minutes, _
            ResultTime.Seconds, _
            ResultTime.Milliseconds / 10))

            ResultTime = YearlyGiftLimitStopwatch.Elapsed
            Stopwatches.Add("YearlyGiftLimitStopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
                ResultTime.Hours, _
                ResultTime.Minutes, _
                ResultTime.Seconds, _
                ResultTime.Milliseconds / 10))

            ResultTime = INITIALIZEYEARLYStopwatch.Elapsed
            Stopwatches.Add("INITIALIZEYEARLYStopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
            ResultTime.Hours, _
            ResultTime.Minutes, _
            ResultTime.Seconds, _
            ResultTime.Milliseconds / 10))

            ResultTime = COVERMANDATEDPAYMENTSStopwatch.Elapsed
            Stopwatches.Add("COVERMANDATEDPAYMENTSStopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
            ResultTime.Hours, _
            ResultTime.Minutes, _
            ResultTime.Seconds, _
            ResultTime.Milliseconds / 10))

            ResultTime = AdditionsStopwatch.Elapsed
            Stopwatches.Add("AdditionsStopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
            ResultTime.Hours, _
            ResultTime.Minutes, _
            ResultTime.Seconds, _
            ResultTime.Milliseconds / 10))

            ResultTime = PAYBENEFITSStopwatch.Elapsed
            Stopwatches.Add("PAYBENEFITSStopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
            ResultTime.Hours, _
            ResultTime.Minutes, _
            ResultTime.Seconds, _
            ResultTime.Milliseconds / 10))
            ' The PAYTRANSFERS line follows PAYBENEFITS directly, matching the order in which the
            ' fields are declared.
            ResultTime = PAYTRANSFERSStopwatch.Elapsed
            Stopwatches.Add("PAYTRANSFERSStopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
                ResultTime.Hours, _
                ResultTime.Minutes, _
                ResultTime.Seconds, _
                ResultTime.Milliseconds / 10))

            ResultTime = GETPAYMENTS1Stopwatch.Elapsed
            Stopwatches.Add("GETPAYMENTS1Stopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
                ResultTime.Hours, _
                ResultTime.Minutes, _
                ResultTime.Seconds, _
                ResultTime.Milliseconds / 10))

            ResultTime = GETPAYMENTS2Stopwatch.Elapsed
            Stopwatches.Add("GETPAYMENTS2Stopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
                ResultTime.Hours, _
                ResultTime.Minutes, _
                ResultTime.Seconds, _
                ResultTime.Milliseconds / 10))

            ResultTime = GETPAYMENTS3Stopwatch.Elapsed
            Stopwatches.Add("GETPAYMENTS3Stopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
                ResultTime.Hours, _
                ResultTime.Minutes, _
                ResultTime.Seconds, _
                ResultTime.Milliseconds / 10))

            ResultTime = GETPAYMENTS4Stopwatch.Elapsed
            Stopwatches.Add("GETPAYMENTS4Stopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
                ResultTime.Hours, _
                ResultTime.Minutes, _
                ResultTime.Seconds, _
                ResultTime.Milliseconds / 10))

            ResultTime = GETPAYMENTS5Stopwatch.Elapsed
            Stopwatches.Add("GETPAYMENTS5Stopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
                ResultTime.Hours, _
                ResultTime.Minutes, _
                ResultTime.Seconds, _
                ResultTime.Milliseconds / 10))

            ResultTime = SurplusPayoutStopwatch.Elapsed
            Stopwatches.Add("SurplusPayoutStopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
                ResultTime.Hours, _
                ResultTime.Minutes, _
                ResultTime.Seconds, _
                ResultTime.Milliseconds / 10))

            ResultTime = ProgressBarStopwatch.Elapsed
            Stopwatches.Add("ProgressBarStopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
            ResultTime.Hours, _
            ResultTime.Minutes, _
            ResultTime.Seconds, _
            ResultTime.Milliseconds / 10))

            ResultTime = PAYMANDATEDPAYMENTSStopwatch.Elapsed
            Stopwatches.Add("PAYMANDATEDPAYMENTSStopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
            ResultTime.Hours, _
            ResultTime.Minutes, _
            ResultTime.Seconds, _
            ResultTime.Milliseconds / 10))

            ResultTime = FINISHYEARLYStopwatch.Elapsed
            Stopwatches.Add("FINISHYEARLYStopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
                ResultTime.Hours, _
                ResultTime.Minutes, _
                ResultTime.Seconds, _
                ResultTime.Milliseconds / 10))

            ' Stage timers reported after FINISHYEARLY follow the declaration order, except that
            ' CompleteYearStopwatch is held back until the end.
            ResultTime = MonteCarloResultsStopwatch.Elapsed
            Stopwatches.Add("MonteCarloResultsStopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
                ResultTime.Hours, _
                ResultTime.Minutes, _
                ResultTime.Seconds, _
                ResultTime.Milliseconds / 10))

            ResultTime = LogPersonDeathBequestsStopwatch.Elapsed
            Stopwatches.Add("LogPersonDeathBequestsStopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
            ResultTime.Hours, _
            ResultTime.Minutes, _
            ResultTime.Seconds, _
            ResultTime.Milliseconds / 10))

            ResultTime = ClearCumulativeAmountsStopwatch.Elapsed
            Stopwatches.Add("ClearCumulativeAmountsStopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
            ResultTime.Hours, _
            ResultTime.Minutes, _
            ResultTime.Seconds, _
            ResultTime.Milliseconds / 10))


            ' The account transaction timers come after ClearCumulativeAmounts and before the
            ' pension timers, so they appear together in one run of lines.
            ResultTime = DoAllAccountsTransaction1Stopwatch.Elapsed
            Stopwatches.Add("DoAllAccountsTransaction1Stopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
            ResultTime.Hours, _
            ResultTime.Minutes, _
            ResultTime.Seconds, _
            ResultTime.Milliseconds / 10))

            ResultTime = DoAllAccountsTransaction2Stopwatch.Elapsed
            Stopwatches.Add("DoAllAccountsTransaction2Stopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
            ResultTime.Hours, _
            ResultTime.Minutes, _
            ResultTime.Seconds, _
            ResultTime.Milliseconds / 10))

            ResultTime = DoAllAccountsTransaction3Stopwatch.Elapsed
            Stopwatches.Add("DoAllAccountsTransaction3Stopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
            ResultTime.Hours, _
            ResultTime.Minutes, _
            ResultTime.Seconds, _
            ResultTime.Milliseconds / 10))

            ResultTime = DoAllAccountsTransaction4Stopwatch.Elapsed
            Stopwatches.Add("DoAllAccountsTransaction4Stopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
            ResultTime.Hours, _
            ResultTime.Minutes, _
            ResultTime.Seconds, _
            ResultTime.Milliseconds / 10))

            ResultTime = DoAllAccountsTransaction5Stopwatch.Elapsed
            Stopwatches.Add("DoAllAccountsTransaction5Stopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
            ResultTime.Hours, _
            ResultTime.Minutes, _
            ResultTime.Seconds, _
            ResultTime.Milliseconds / 10))

            ResultTime = DoAllAccountsTransaction6Stopwatch.Elapsed
            Stopwatches.Add("DoAllAccountsTransaction6Stopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
            ResultTime.Hours, _
            ResultTime.Minutes, _
            ResultTime.Seconds, _
            ResultTime.Milliseconds / 10))

            ' The pension payment timers are listed in numeric order, like the other numbered
            ' groups.
            ResultTime = GETPENSIONPAYMENTS1Stopwatch.Elapsed
            Stopwatches.Add("GETPENSIONPAYMENTS1Stopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
            ResultTime.Hours, _
            ResultTime.Minutes, _
            ResultTime.Seconds, _
            ResultTime.Milliseconds / 10))

            ResultTime = GETPENSIONPAYMENTS2Stopwatch.Elapsed
            Stopwatches.Add("GETPENSIONPAYMENTS2Stopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
            ResultTime.Hours, _
            ResultTime.Minutes, _
            ResultTime.Seconds, _
            ResultTime.Milliseconds / 10))

            ResultTime = GETPENSIONPAYMENTS3Stopwatch.Elapsed
            Stopwatches.Add("GETPENSIONPAYMENTS3Stopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
            ResultTime.Hours, _
            ResultTime.Minutes, _
            ResultTime.Seconds, _
            ResultTime.Milliseconds / 10))

            ' CompleteYearStopwatch is added last, so its line sits at the bottom of the message,
            ' after every other timer.
            ResultTime = CompleteYearStopwatch.Elapsed
            Stopwatches.Add("CompleteYearStopwatch " & String.Format("{0:00}:{1:00}:{2:00}.{3:00}", _
                ResultTime.Hours, _
                ResultTime.Minutes, _
                ResultTime.Seconds, _
                ResultTime.Milliseconds / 10))

            ' The message starts as an empty text so that the loop can append each line in turn.
            msg = ""

            ' The loop walks every collected line in insertion order. ToString is needed because
            ' ArrayList stores Object. Each line gets a carriage return and line feed, so the
            ' lines stack vertically and the message also ends with a line break after the last
            ' timer.
            For i As Integer = 0 To Stopwatches.Count - 1
                msg = msg & Stopwatches.Item(i).ToString & Chr(13) & Chr(10)
            Next
            ' The joined text is shown once, passed to MyMsgBox with an exclamation style, the
            ' caption Forecaster and a single OK button.
            MyMsgBox(msg, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End If
    End Sub
End Module
