' Serves as an off-screen canvas for printing charts. A caller first runs one Draw method, which
' sets which checkboxes and labels are visible and has the source form's DisplayObject render into
' ChartPrintImage. The caller then calls GetChartImage to capture the whole form as a bitmap. The
' form's Load handler sizes the checkboxes, and Load runs on the form's first Show.
Imports System.Runtime.InteropServices

Friend Class FormPrintImage

    Public Function GetChartImage() As Image
        ' Each visible control draws itself into the bitmap over the form's background, the last in
        ' z-order first. No messages are processed here: a print preview that is being painted would
        ' start printing again from inside this capture.
        Me.Show()
        Dim Bitmap As Bitmap
        Dim ScreenGraphics As Graphics
        ScreenGraphics = Me.CreateGraphics
        ' With no border, Size equals the client area, 583x144 by default.
        Bitmap = New Bitmap(Me.Size.Width, Me.Size.Height, ScreenGraphics)
        ' The form paints its background first, and the controls are then laid over it at their
        ' Bounds, which are in the same client coordinates.
        Me.DrawToBitmap(Bitmap, Me.ClientRectangle)
        ' Controls is a non-generic collection, so Cast is needed before LINQ's Reverse can be
        ' applied.
        For Each PrintControl As Control In Me.Controls.Cast(Of Control).Reverse
            If PrintControl.Visible Then PrintControl.DrawToBitmap(Bitmap, PrintControl.Bounds)
        Next

        ' Clone returns Object, which is converted implicitly to Image.
        GetChartImage = Bitmap.Clone
        Me.Hide()

        ScreenGraphics.Dispose()
    End Function

    <DllImport("GDI32.DLL", EntryPoint:="BitBlt", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Public Shared Function BitBlt(ByVal hdcDest As IntPtr, _
                                  ByVal nXDest As Integer, _
                                  ByVal nYDest As Integer, _
                                  ByVal nWidth As Integer, _
                                  ByVal nHeight As Integer, _
                                  ByVal hdcSrc As IntPtr, _
                                  ByVal nXSrc As Integer, _
                                  ByVal nYSrc As Integer, _
                                  ByVal dwRop As Integer) As Boolean
    End Function

    Private Sub FormPrintImage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' These sizes are applied only when the form loads, not on each Draw call.
        Me.CheckBoxPrintImage1.Size = CheckboxSize1
        Me.CheckBoxPrintImage2.Size = CheckboxSize1
        Me.CheckBoxPrintImage3.Size = CheckboxSize1
        Me.CheckBoxPrintImage4.Size = CheckboxSize2
    End Sub

    Public Sub DrawChartLines(ByVal SourceForm As FormDisplay)
        ' Only the line chart shows the checkboxes, each copying whether that series is enabled on
        ' the source form.
        Call Me.SwitchCheckBoxVisibility(True)
        Me.CheckBoxPrintImage1.Checked = SourceForm.CheckBoxLineBalance.Checked
        Me.CheckBoxPrintImage2.Checked = SourceForm.CheckBoxLineAdditions.Checked
        Me.CheckBoxPrintImage3.Checked = SourceForm.CheckBoxLineOtherPayouts.Checked
        Me.CheckBoxPrintImage4.Checked = SourceForm.CheckBoxLineRetireePayout.Checked
        SourceForm.DisplayObject.DrawChartOne(Me.ChartPrintImage, SourceForm)
    End Sub

    Public Sub DrawChartPie(ByVal SourceForm As FormDisplay)
        Call Me.SwitchCheckBoxVisibility(False)
        SourceForm.DisplayObject.DrawChartThree(Me.ChartPrintImage, SourceForm)
    End Sub

    Public Sub DrawMonteCarloHistogram(ByVal SourceForm As FormDisplay)
        Call Me.SwitchCheckBoxVisibility(False)
        ' The width grows by 100 on every call to the same instance, so two calls leave the chart
        ' 200 wider than before.
        Me.ChartPrintImage.Width += 100 'Draw a little wider for clearer images 
        SourceForm.DisplayObject.DrawChartOne(Me.ChartPrintImage, SourceForm)
    End Sub

    Public Sub DrawWithdrawalRulesHistogram(ByVal SourceForm As FormDisplay)
        Call Me.SwitchCheckBoxVisibility(False)
        Me.ChartPrintImage.Width += 100 'Draw a little wider for clearer images 
        SourceForm.DisplayObject.DrawChartOne(Me.ChartPrintImage, SourceForm)
    End Sub

    Public Sub DrawWithdrawalRulesYearlyExpenseFundingChart(ByVal SourceForm As FormDisplay)
        Call Me.SwitchCheckBoxVisibility(False)
        Me.ChartPrintImage.Width += 100 'Draw a little wider for clearer images 
        SourceForm.DisplayObject.DrawChartTwo(Me.ChartPrintImage, SourceForm)
    End Sub

    Public Sub DrawWithdrawalRulesYearlyPortfolioValuesChart(ByVal SourceForm As FormDisplay)
        Call Me.SwitchCheckBoxVisibility(False)
        Me.ChartPrintImage.Width += 100 'Draw a little wider for clearer images 
        SourceForm.DisplayObject.DrawChartThree(Me.ChartPrintImage, SourceForm)
    End Sub

    ''' <summary>
    ''' Hides or shows the four checkboxes together with their four labels.
    ''' </summary>
    Private Sub SwitchCheckBoxVisibility(ByVal VisibleState As Boolean)
        With Me
            .CheckBoxPrintImage1.Visible = VisibleState
            .CheckBoxPrintImage2.Visible = VisibleState
            .CheckBoxPrintImage3.Visible = VisibleState
            .CheckBoxPrintImage4.Visible = VisibleState

            .Label1.Visible = VisibleState
            .Label2.Visible = VisibleState
            .Label3.Visible = VisibleState
            .Label4.Visible = VisibleState
        End With
    End Sub

End Class
