' Stand-in for the ChartFX Lite chart control (SoftwareFX.ChartFX.Lite): the members the program calls,
' keeping the data it is given and painting it plainly with GDI+.
Namespace SoftwareFX.ChartFX.Lite

    Public Enum Gallery
        Lines
        Bar
        Pie
        StackArea
        Scatter
    End Enum

    Public Enum MarkerShape
        None
    End Enum

    <Flags>
    Public Enum ChartGrid
        Horz = 1
        Vert = 2
    End Enum

    Public Enum AxisFormat
        Currency = 1
    End Enum

    Public Enum ClearDataFlag
        Values = 1
    End Enum

    Public Enum COD
        Values = 1
    End Enum

    Public Enum BorderType
        Raised
        Line
    End Enum

    Public Class DefaultBorder
        ''' <summary>
        ''' Type and Color are discarded here, so no border is drawn, unlike ChartFX, which draws
        ''' the chosen border.
        ''' </summary>
        Public Sub New(Type As BorderType, Color As Color)
        End Sub
    End Class

    Public Class TitleText
        Public Property Text As String = ""
    End Class

    Public Class SeriesStyle
        Public Property Color As Color
    End Class

    Public Class LabelFormat
        Public Property Format As AxisFormat
        Public Property Decimals As Integer
    End Class

    Public Class Axis
        Private ReadOnly Owner As Chart
        Private AutoMin As Double
        Private AutoMax As Double = 1
        Private FixedMin As Double?
        Private FixedMax As Double?

        Public Property ForceZero As Boolean
        Public ReadOnly Property Title As New TitleText
        Public ReadOnly Property LabelsFormat As New LabelFormat

        Friend Sub New(Owner As Chart)
            Me.Owner = Owner
        End Sub

        Public Property Min As Double
            Get
                Return If(FixedMin.HasValue, FixedMin.Value, AutoMin)
            End Get
            Set(value As Double)
                FixedMin = value
            End Set
        End Property

        Public Property Max As Double
            Get
                Return If(FixedMax.HasValue, FixedMax.Value, AutoMax)
            End Get
            Set(value As Double)
                FixedMax = value
            End Set
        End Property

        Public Sub ResetScale()
            FixedMin = Nothing
            FixedMax = Nothing
        End Sub

        Public Sub AdjustScale()
            Owner.Rescale()
        End Sub

        Friend Sub Fit(Low As Double, High As Double)
            If Low > High Then Low = 0 : High = 1
            If ForceZero Then Low = Math.Min(Low, 0) : High = Math.Max(High, 0)
            If High = Low Then High = Low + 1
            Dim StepSize As Double = Chart.NiceStep(High - Low, 5)
            AutoMin = Math.Floor(Low / StepSize) * StepSize
            AutoMax = Math.Ceiling(High / StepSize) * StepSize
        End Sub

        Friend Function Label(Value As Double) As String
            Return Value.ToString(If(LabelsFormat.Format = AxisFormat.Currency, "C", "N") & LabelsFormat.Decimals)
        End Function
    End Class

    Public Class Chart
        Inherits Control

        Private Shared ReadOnly Palette() As Color = {Color.DodgerBlue, Color.LimeGreen, Color.Red, Color.Gold, Color.DarkOrchid, Color.DarkOrange, Color.Teal, Color.SaddleBrown, Color.HotPink, Color.SlateGray}
        Private Data(,) As Double
        Private Legends() As String
        Private ReadOnly SeriesList As New List(Of SeriesStyle)
        Private ReadOnly TitleList() As TitleText = {New TitleText}

        ''' <summary>
        ''' Border and BorderObject are kept but never read by painting, so the stub draws no frame
        ''' whatever they hold.
        ''' </summary>
        Public Property Border As Boolean
        Public Property BorderObject As DefaultBorder
        Public Property Gallery As Gallery
        Public Property LineWidth As Integer = 1
        ''' <summary>
        ''' Painting never reads this, so no markers are drawn whatever the value, where the real
        ''' control draws point markers unless they are set to None.
        ''' </summary>
        Public Property MarkerShape As MarkerShape
        Public Property SerLegBox As Boolean
        ''' <summary>
        ''' Only pie charts draw a legend box in this stub, and SerLegBox is never read, so no
        ''' series legend appears; the real control shows both legends on any gallery.
        ''' </summary>
        Public Property LegendBox As Boolean
        Public Property Grid As ChartGrid
        Public ReadOnly Property AxisX As Axis
        Public ReadOnly Property AxisY As Axis

        Public Sub New()
            AxisX = New Axis(Me)
            AxisY = New Axis(Me)
            BackColor = Color.White
            DoubleBuffered = True
            ResizeRedraw = True
            OpenData(COD.Values, 1, 0)
        End Sub

        Public Property NSeries As Integer
            Get
                Return Data.GetLength(0)
            End Get
            Set(value As Integer)
                OpenData(COD.Values, value, Legends.Length)
            End Set
        End Property

        Public ReadOnly Property Titles(index As Integer) As TitleText
            Get
                Return TitleList(index)
            End Get
        End Property

        Public ReadOnly Property Series(index As Integer) As SeriesStyle
            Get
                Return SeriesList(index)
            End Get
        End Property

        Public Property Legend(point As Integer) As String
            Get
                Return Legends(point)
            End Get
            Set(value As String)
                Grow(point)
                Legends(point) = value
            End Set
        End Property

        Public Property Value(series As Integer, point As Integer) As Double
            Get
                Return Data(series, point)
            End Get
            Set(value As Double)
                Grow(point)
                Data(series, point) = value
            End Set
        End Property

        Public Sub ClearData(Flag As ClearDataFlag)
            OpenData(COD.Values, Data.GetLength(0), 0)
        End Sub

        Public Sub OpenData(Flag As COD, nSeries As Integer, nPoints As Integer)
            ReDim Data(nSeries - 1, -1)
            ReDim Legends(-1)
            Grow(nPoints - 1)
            Do While SeriesList.Count < nSeries
                SeriesList.Add(New SeriesStyle With {.Color = Palette(SeriesList.Count Mod Palette.Length)})
            Loop
        End Sub

        Public Sub CloseData(Flag As COD)
            RecalcScale()
        End Sub

        Public Sub RecalcScale()
            Rescale()
            Invalidate()
        End Sub

        ' Points written past the opened count widen the data; unwritten values stay NaN and are not drawn.
        Private Sub Grow(Point As Integer)
            Dim Count As Integer = Legends.Length
            If Point < Count Then Return
            ReDim Preserve Data(Data.GetUpperBound(0), Point)
            ReDim Preserve Legends(Point)
            For s As Integer = 0 To Data.GetUpperBound(0)
                For p As Integer = Count To Point
                    Data(s, p) = Double.NaN
                Next
            Next
        End Sub

        Friend Sub Rescale()
            Dim Low As Double = Double.MaxValue
            Dim High As Double = Double.MinValue
            For p As Integer = 0 To Legends.Length - 1
                Dim Sum As Double = 0
                For s As Integer = 0 To Data.GetUpperBound(0)
                    Dim v As Double = Data(s, p)
                    If Double.IsNaN(v) Then Continue For
                    If Gallery = Gallery.StackArea Then Sum += v : v = Sum
                    Low = Math.Min(Low, v)
                    High = Math.Max(High, v)
                Next
            Next
            AxisY.Fit(Low, High)
        End Sub

        Friend Shared Function NiceStep(Range As Double, Count As Integer) As Double
            Dim Raw As Double = Range / Count
            Dim Magnitude As Double = 10 ^ Math.Floor(Math.Log10(Raw))
            Dim Fraction As Double = Raw / Magnitude
            Return Magnitude * If(Fraction <= 1, 1, If(Fraction <= 2, 2, If(Fraction <= 5, 5, 10)))
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g As Graphics = e.Graphics
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            Dim Area As Rectangle = ClientRectangle
            Area.Inflate(-6, -6)
            Using Centred As New StringFormat With {.Alignment = StringAlignment.Center}, Ink As New SolidBrush(ForeColor)
                If TitleList(0).Text <> "" Then
                    Using TitleFont As New Font(Font, FontStyle.Bold)
                        Dim Height As Integer = CInt(g.MeasureString(TitleList(0).Text, TitleFont, Area.Width).Height) + 4
                        g.DrawString(TitleList(0).Text, TitleFont, Ink, Area, Centred)
                        Area.Y += Height
                        Area.Height -= Height
                    End Using
                End If
                If Area.Width <= 0 OrElse Area.Height <= 0 Then Return
                If Gallery = Gallery.Pie Then PaintPie(g, Area, Ink) Else PaintXY(g, Area, Ink, Centred)
            End Using
        End Sub

        Private Sub PaintPie(g As Graphics, Area As Rectangle, Ink As Brush)
            Dim Total As Double = 0
            For p As Integer = 0 To Legends.Length - 1
                If Data(0, p) > 0 Then Total += Data(0, p)
            Next
            If LegendBox AndAlso Legends.Length > 0 Then
                Dim Swatch As Integer = Font.Height
                Dim Width As Integer = 0
                For Each Text As String In Legends
                    Width = Math.Max(Width, CInt(g.MeasureString(Text, Font).Width))
                Next
                Width += Swatch + 12
                Dim Box As New Rectangle(Area.Right - Width, Area.Y, Width, Legends.Length * (Swatch + 2) + 6)
                g.DrawRectangle(Pens.Gray, Box)
                For p As Integer = 0 To Legends.Length - 1
                    Dim y As Integer = Box.Y + 4 + p * (Swatch + 2)
                    Using Fill As New SolidBrush(Palette(p Mod Palette.Length))
                        g.FillRectangle(Fill, Box.X + 4, y + 2, Swatch - 4, Swatch - 4)
                    End Using
                    g.DrawString(Legends(p), Font, Ink, Box.X + Swatch + 4, y)
                Next
                Area.Width -= Width + 8
            End If
            Dim Diameter As Integer = Math.Min(Area.Width, Area.Height)
            If Total <= 0 OrElse Diameter <= 0 Then Return
            Dim Circle As New Rectangle(Area.X + (Area.Width - Diameter) \ 2, Area.Y + (Area.Height - Diameter) \ 2, Diameter, Diameter)
            Dim Angle As Single = -90
            For p As Integer = 0 To Legends.Length - 1
                If Data(0, p) > 0 Then
                    Dim Sweep As Single = CSng(Data(0, p) / Total * 360)
                    Using Fill As New SolidBrush(Palette(p Mod Palette.Length))
                        g.FillPie(Fill, Circle, Angle, Sweep)
                    End Using
                    g.DrawPie(Pens.White, Circle, Angle, Sweep)
                    Angle += Sweep
                End If
            Next
        End Sub

        Private Sub PaintXY(g As Graphics, Area As Rectangle, Ink As Brush, Centred As StringFormat)
            Dim Points As Integer = Legends.Length
            Dim LineHeight As Integer = Font.Height
            Dim Low As Double = AxisY.Min
            Dim High As Double = AxisY.Max
            If High <= Low Then High = Low + 1
            Dim Plot As Rectangle = Area
            Plot.Y += LineHeight \ 2
            Plot.Height -= LineHeight \ 2 + LineHeight + 4
            Plot.Width -= 8
            If AxisX.Title.Text <> "" Then
                g.DrawString(AxisX.Title.Text, Font, Ink, New RectangleF(Area.X, Area.Bottom - LineHeight, Area.Width, LineHeight), Centred)
                Plot.Height -= LineHeight + 2
            End If
            Dim YTitle As String = AxisY.Title.Text.Replace(vbCr, "")
            If YTitle <> "" Then
                Dim Size As SizeF = g.MeasureString(YTitle, Font)
                g.TranslateTransform(Area.X, Plot.Y + Plot.Height \ 2)
                g.RotateTransform(-90)
                g.DrawString(YTitle, Font, Ink, 0, 0, Centred)
                g.ResetTransform()
                Plot.X += CInt(Size.Height) + 4
                Plot.Width -= CInt(Size.Height) + 4
            End If
            If Plot.Height <= 0 Then Return
            Dim StepSize As Double = Math.Max(NiceStep(High - Low, Math.Max(2, Plot.Height * 2 \ (LineHeight * 3))), 10 ^ -AxisY.LabelsFormat.Decimals)
            Dim Ticks As New List(Of Double)
            Dim LabelWidth As Integer = 0
            For t As Double = Math.Ceiling(Low / StepSize) * StepSize To High + StepSize / 1000 Step StepSize
                Ticks.Add(t)
                LabelWidth = Math.Max(LabelWidth, CInt(g.MeasureString(AxisY.Label(t), Font).Width))
            Next
            Plot.X += LabelWidth + 4
            Plot.Width -= LabelWidth + 4
            If Plot.Width <= 0 Then Return
            Dim Slot As Single = CSng(Plot.Width / Math.Max(Points, 1))
            Dim XOf = Function(p As Integer) CSng(Plot.X + (p + 0.5) * Slot)
            Dim YOf = Function(v As Double) CSng(Plot.Bottom - (v - Low) / (High - Low) * Plot.Height)
            For Each t As Double In Ticks
                Dim y As Single = YOf(t)
                If (Grid And ChartGrid.Horz) <> 0 Then g.DrawLine(Pens.LightGray, Plot.X, y, Plot.Right, y)
                g.DrawString(AxisY.Label(t), Font, Ink, Plot.X - 2 - g.MeasureString(AxisY.Label(t), Font).Width, y - LineHeight \ 2)
            Next
            Dim Widest As Single = 1
            For Each Text As String In Legends
                Widest = Math.Max(Widest, g.MeasureString(Text, Font).Width + 6)
            Next
            Dim Every As Integer = CInt(Math.Max(1, Math.Ceiling(Widest / Slot)))
            For p As Integer = 0 To Points - 1 Step Every
                If (Grid And ChartGrid.Vert) <> 0 Then g.DrawLine(Pens.LightGray, XOf(p), Plot.Y, XOf(p), Plot.Bottom)
                g.DrawString(Legends(p), Font, Ink, XOf(p), Plot.Bottom + 2, Centred)
            Next
            g.DrawRectangle(Pens.Gray, Plot)
            g.SetClip(Plot)
            Dim Base As Single = YOf(Math.Min(Math.Max(0, Low), High))
            Dim Stack(Points - 1) As Double
            For s As Integer = 0 To Data.GetUpperBound(0)
                Dim Colour As Color = SeriesList(s).Color
                Using Fill As New SolidBrush(Colour), Line As New Pen(Colour, LineWidth)
                    Dim Run As New List(Of PointF)
                    For p As Integer = 0 To Points - 1
                        Dim v As Double = Data(s, p)
                        Select Case Gallery
                            Case Gallery.Bar
                                If Not Double.IsNaN(v) Then
                                    Dim Width As Single = Slot * 0.8F / (Data.GetUpperBound(0) + 1)
                                    Dim Top As Single = Math.Min(YOf(v), Base)
                                    g.FillRectangle(Fill, XOf(p) - Slot * 0.4F + s * Width, Top, Width, Math.Abs(Base - YOf(v)))
                                End If
                            Case Gallery.Scatter
                                If Not Double.IsNaN(v) Then g.FillEllipse(Fill, XOf(p) - LineWidth - 2, YOf(v) - LineWidth - 2, 2 * LineWidth + 4, 2 * LineWidth + 4)
                            Case Gallery.StackArea
                                If Not Double.IsNaN(v) Then Stack(p) += v
                                Run.Add(New PointF(XOf(p), YOf(Stack(p))))
                            Case Else
                                If Double.IsNaN(v) Then
                                    If Run.Count > 1 Then g.DrawLines(Line, Run.ToArray())
                                    Run.Clear()
                                Else
                                    Run.Add(New PointF(XOf(p), YOf(v)))
                                End If
                        End Select
                    Next
                    If Gallery = Gallery.StackArea AndAlso Run.Count > 1 Then
                        For p As Integer = Points - 1 To 0 Step -1
                            Dim v As Double = Data(s, p)
                            Run.Add(New PointF(XOf(p), YOf(Stack(p) - If(Double.IsNaN(v), 0, v))))
                        Next
                        g.FillPolygon(Fill, Run.ToArray())
                    ElseIf Gallery = Gallery.Lines AndAlso Run.Count > 1 Then
                        g.DrawLines(Line, Run.ToArray())
                    End If
                End Using
            Next
            g.ResetClip()
        End Sub
    End Class

End Namespace
