Imports System.Math

Module ModuleNormalDistribution
	Private RandomObject As Random	'Made this a module variable seeing that we can only intitalise it once

	Function GetRandomizedROI(ByVal AcctObject As PlanItem) As Decimal

		' A negative specific spread or ROI means the plan-wide Parameters.ROIsd is used. The mean
		' is always ROIForThisAccount.
		With AcctObject

			'Select Case ROI randomeness method.
			If .SpecificSDForThisAccountROI < 0 OrElse .SpecificROIForThisAccount < 0 Then
				GetRandomizedROI = CDec(Normal_Distribution(CDbl(.ROIForThisAccount), CDbl(Parameters.ROIsd)))
			Else
				GetRandomizedROI = CDec(Normal_Distribution(CDbl(.ROIForThisAccount), CDbl(.SpecificSDForThisAccountROI)))
			End If

		End With

	End Function

	Sub SeedRandomNumbers()
		'Reminder:	If the Seed parameter is omitted, the value returned by the Timer function is used as the new seed value.
		Randomize()
	End Sub

	''' <summary>
	''' Calling Rnd with a negative argument just before Randomize resets the Rnd sequence, so the
	''' same Number repeats the same draws. RandomObject is seeded with CInt of the absolute value.
	''' </summary>
	Sub SeedRandomNumbers(ByVal Number As Single)

		If Number < 0 Then
			Microsoft.VisualBasic.Rnd(Number)
			Microsoft.VisualBasic.Randomize(CDbl(Number))
			RandomObjectSeed(CInt(-Number))
		Else
			Microsoft.VisualBasic.Rnd(-Number)
			Microsoft.VisualBasic.Randomize(CDbl(Number))
			RandomObjectSeed(CInt(Number))
		End If
	End Sub

	Function Normal_Distribution(ByVal MeanX As Double, ByVal SdX As Double, Optional ByVal leftLimit As Double = Int32.MaxValue, Optional ByVal RightLimit As Double = Int32.MaxValue) As Double

		' A zero mean, or a spread of zero or less, returns at once and draws nothing. A limit of
		' Int32.MaxValue means no limit; otherwise draws repeat until they fall inside the limits.
		If MeanX = 0 Then
			Normal_Distribution = 0
			Exit Function
		End If

		If SdX <= 0 Then
			Normal_Distribution = MeanX
			Exit Function
		End If

		Dim tmp As Double

		Do
			tmp = ((gauss() * SdX) + MeanX)
		Loop Until If(RightLimit < Int32.MaxValue, RightLimit >= tmp, True) AndAlso _
		If(leftLimit < Int32.MaxValue, leftLimit <= tmp, True)

		Normal_Distribution = tmp
	End Function

	''' <summary>
	''' Points outside the unit circle are redrawn, and each accepted pair gives one standard normal
	''' value. Draws come from Rnd, not RandomObject.
	''' </summary>
	Function gauss() As Double

		Dim x1 As Double, x2 As Double
		Dim w As Double

StartRandom:
		x1 = (2.0F * Microsoft.VisualBasic.Rnd() - 1.0F)
		x2 = (2.0F * Microsoft.VisualBasic.Rnd() - 1.0F)
		w = Pow(x1, 2) + Pow(x2, 2)

		If (w >= 1.0) Then GoTo StartRandom

		w = Sqrt(((-2.0# * Log(w)) / w))

		gauss = x2 * w
		Return gauss
	End Function

	''' <summary>
	''' Both ends are included: Low 1 and High 6 give 1 to 6, since Rnd stays below 1.
	''' </summary>
	Function Rand(ByVal Low As Integer, ByVal High As Integer) As Integer

		'When seed is less than zero, 
		'the same number is returned. 
		'When seed is greater than zero, 
		'or when seed is omitted, the next 
		'random number in the sequence is returned. 
		'When seed equals zero, Rnd 
		'returns the most recently generated number.

		'Use 1000 as the seed to restart the same number 
		'every time and get a static string of #'s. 
		'Seed as a -1 and then Randomize((float) -1) with 
		'the one below produce random numbers. although 
		'most times same first # is generated - pick another

		Return CInt(Math.Floor((High - Low + 1) * Microsoft.VisualBasic.Rnd()) + Low)

	End Function

	Sub RandomObjectSeed(ByVal Seed As Integer)
		'Creates private object.
		RandomObject = New Random(Seed)
	End Sub
	Public Function RandomNumber() As Double
		' Create new Random object if necessary.
		If RandomObject Is Nothing Then
			RandomObject = New Random()
		End If

		' Get new random double.
		Return RandomObject.NextDouble()
	End Function

End Module
