' Stand-in for the Excel interop library (Microsoft.Office.Interop.Excel), with only the members the
' export code calls. Workbooks live in memory; nothing is saved, so making the application visible
' writes every sheet as a tab-separated file (see Application.Visible).
Namespace Microsoft.Office.Interop.Excel

    Public Enum Constants
        xlGeneral = 1
        xlSolid = 1
        xlCenter = -4108
        xlAutomatic = -4105
        xlNone = -4142
        xl3DBar = -4099
    End Enum

    Public Enum XlBordersIndex
        xlEdgeLeft = 7
        xlEdgeTop = 8
        xlEdgeBottom = 9
        xlEdgeRight = 10
        xlInsideVertical = 11
        xlInsideHorizontal = 12
    End Enum

    Public Enum XlLineStyle
        xlContinuous = 1
    End Enum

    Public Enum XlBorderWeight
        xlThin = 2
        xlMedium = -4138
        xlThick = 4
    End Enum

    Public Enum XlSheetVisibility
        xlSheetVisible = -1
        xlSheetVeryHidden = 2
    End Enum

    Public Enum XlWindowState
        xlNormal = -4143
    End Enum

    Public Enum XlChartType
        xlLine = 4
        xlPie = 5
        xlColumnClustered = 51
    End Enum

    Public Enum XlRowCol
        xlRows = 1
        xlColumns = 2
    End Enum

    Public Enum XlAxisType
        xlValue = 2
    End Enum

    Public Enum XlAxisGroup
        xlPrimary = 1
    End Enum

    Public Enum XlDisplayUnit
        xlThousands = -3
    End Enum

    Public Enum XlDataLabelsType
        xlDataLabelsShowValue = 2
        xlDataLabelsShowLabel = 4
    End Enum

    Public Enum XlReferenceStyle
        xlA1 = 1
    End Enum

    Public Class Application
        ''' <summary>
        ''' Every application made, so that tests in the same process can read the cells.
        ''' </summary>
        Public Shared ReadOnly Instances As New List(Of Application)
        Friend ActiveBook As Workbook
        Private mVisible As Boolean
        Public Property SheetsInNewWorkbook As Integer = 3
        Public Property WindowState As XlWindowState
        Public Property DisplayAlerts As Boolean = True
        Public ReadOnly Property Workbooks As Workbooks

        Public Sub New()
            Workbooks = New Workbooks(Me)
            Instances.Add(Me)
        End Sub

        ''' <summary>
        ''' Setting it True writes each sheet of each workbook as NN_name.tsv, one line per row,
        ''' followed by a line per chart, into the folder EXCEL_STANDIN_DIR names (else the temp folder).
        ''' </summary>
        Public Property Visible As Boolean
            Get
                Return mVisible
            End Get
            Set(ByVal Value As Boolean)
                mVisible = Value
                If Not Value Then Return
                Dim Folder As String = Environment.GetEnvironmentVariable("EXCEL_STANDIN_DIR")
                If String.IsNullOrEmpty(Folder) Then Folder = IO.Path.GetTempPath()
                IO.Directory.CreateDirectory(Folder)
                Dim N As Integer = 0
                For Each Book As Workbook In Workbooks.List
                    For Each Sheet As ISheet In Book.List
                        N += 1
                        IO.File.WriteAllText(IO.Path.Combine(Folder, N.ToString("00") & "_" & Sheet.Name & ".tsv"), Sheet.Dump())
                    Next
                Next
            End Set
        End Property

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return ActiveBook?.Active
            End Get
        End Property

        Public Function InchesToPoints(ByVal Inches As Double) As Double
            Return Inches * 72
        End Function
    End Class

    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Workbooks
        Private ReadOnly App As Application
        Friend ReadOnly List As New List(Of Workbook)

        Friend Sub New(ByVal App As Application)
            Me.App = App
        End Sub

        Public Function Add() As Workbook
            Dim Book As New Workbook(App)
            List.Add(Book)
            App.ActiveBook = Book
            Return Book
        End Function

        Public Function Open(ByVal Filename As String) As Workbook
            ' Excel opens the named file, but this stub always throws NotSupportedException.
            Throw New NotSupportedException("The Excel stand-in cannot read " & Filename)
        End Function

        Default Public ReadOnly Property Item(ByVal Index As Object) As Workbook
            Get
                ' Only a 1-based position works here; Excel also takes a workbook name, which CInt
                ' cannot convert, so a name throws.
                Return List(CInt(Index) - 1)
            End Get
        End Property
    End Class

    Friend Interface ISheet
        Property Name As String
        Function Dump() As String
    End Interface

    Public Class Workbook
        Friend ReadOnly App As Application
        ''' <summary>
        ''' Worksheets and chart sheets in tab order.
        ''' </summary>
        Friend ReadOnly List As New List(Of ISheet)
        Friend Active As ISheet
        Private Number As Integer
        Public ReadOnly Property Sheets As Sheets
        Public ReadOnly Property Worksheets As Sheets
        Public ReadOnly Property Charts As Sheets

        Friend Sub New(ByVal App As Application)
            Me.App = App
            Sheets = New Sheets(Me, GetType(Object))
            Worksheets = New Sheets(Me, GetType(Worksheet))
            Charts = New Sheets(Me, GetType(Chart))
            For I As Integer = 1 To App.SheetsInNewWorkbook
                List.Add(New Worksheet(Me))
            Next
            Active = List(0)
        End Sub

        Friend Function NewName(ByVal Prefix As String) As String
            Do
                Number += 1
            Loop While List.Exists(Function(S) String.Equals(S.Name, Prefix & Number, StringComparison.OrdinalIgnoreCase))
            Return Prefix & Number
        End Function

        ''' <summary>
        ''' Excel refuses a name that is empty, longer than 31 characters, holds one of : \ / ? * [ ]
        ''' or is used by another sheet, whatever its case.
        ''' </summary>
        Friend Sub CheckName(ByVal Sheet As ISheet, ByVal Name As String)
            If String.IsNullOrEmpty(Name) OrElse Name.Length > 31 OrElse Name.IndexOfAny(":\/?*[]".ToCharArray) >= 0 _
               OrElse List.Exists(Function(S) S IsNot Sheet AndAlso String.Equals(S.Name, Name, StringComparison.OrdinalIgnoreCase)) Then
                Throw New ArgumentException("Excel cannot name a sheet """ & Name & """")
            End If
        End Sub

        ''' <summary>
        ''' With neither Before nor After the sheet goes before the active sheet.
        ''' </summary>
        Friend Sub Move(ByVal Sheet As ISheet, ByVal Before As Object, ByVal After As Object)
            If Sheet Is Before OrElse Sheet Is After Then Return
            List.Remove(Sheet)
            If After Is Nothing Then
                List.Insert(List.IndexOf(If(Before, Active)), Sheet)
            Else
                List.Insert(List.IndexOf(After) + 1, Sheet)
            End If
        End Sub

        Friend Sub Activate(ByVal Sheet As ISheet)
            Active = Sheet
            App.ActiveBook = Me
        End Sub

        Friend Sub Delete(ByVal Sheet As ISheet)
            If List.Count = 1 Then Throw New InvalidOperationException("A workbook must keep one sheet")
            List.Remove(Sheet)
            If Active Is Sheet Then Active = List(0)
        End Sub
    End Class

    ''' <summary>
    ''' The sheets of a workbook of one kind: all, worksheets or charts.
    ''' </summary>
    Public Class Sheets
        Implements IEnumerable
        Private ReadOnly Book As Workbook
        Private ReadOnly Kind As Type

        Friend Sub New(ByVal Book As Workbook, ByVal Kind As Type)
            Me.Book = Book
            Me.Kind = Kind
        End Sub

        Private Function Items() As List(Of ISheet)
            Return Book.List.FindAll(Function(S) Kind.IsInstanceOfType(S))
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Items().Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Object
            Get
                ' Excel also takes a sheet name here; this stub takes only a 1-based position
                ' among sheets of its kind and throws on a name.
                Return Items()(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>
        ''' The new sheet becomes the active one.
        ''' </summary>
        Public Function Add(Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing) As Object
            Dim Sheet As ISheet
            If Kind Is GetType(Chart) Then Sheet = New Chart(Book) Else Sheet = New Worksheet(Book)
            Book.Move(Sheet, Before, After)
            Book.Activate(Sheet)
            Return Sheet
        End Function

        ''' <summary>
        ''' Runs over a copy, so sheets can be deleted in the loop.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items().GetEnumerator()
        End Function
    End Class

    Public Class Worksheet
        Implements ISheet
        Friend Const Wide As Long = 100000
        Private ReadOnly Book As Workbook
        Private mName As String
        ''' <summary>
        ''' Cell values by Row * Wide + Column; empty cells have no entry.
        ''' </summary>
        Friend ReadOnly Values As New Dictionary(Of Long, Object)
        Friend Selection As Range
        Public Property Visible As XlSheetVisibility = XlSheetVisibility.xlSheetVisible
        Public ReadOnly Property PageSetup As New PageSetup
        Public ReadOnly Property ChartObjects As New ChartObjects

        Friend Sub New(ByVal Book As Workbook)
            Me.Book = Book
            mName = Book.NewName("Sheet")
            Selection = New Range(Me, 1, 1, 1, 1)
        End Sub

        Public Property Name As String Implements ISheet.Name
            Get
                Return mName
            End Get
            Set(ByVal Value As String)
                Book.CheckName(Me, Value)
                mName = Value
            End Set
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, 1048576, 16384)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Me, 1, 1, 1048576, 16384, True)
            End Get
        End Property

        ''' <summary>
        ''' Cell1 and Cell2 are ranges or addresses such as "A1" or "A1:B2", corners in any order.
        ''' </summary>
        Public ReadOnly Property Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Range
            Get
                If Not TypeOf Cell1 Is Range Then
                    Dim Parts() As String = CStr(Cell1).Split(":"c)
                    If Parts.Length = 2 Then Cell1 = Range(Parts(0), Parts(1)) Else Cell1 = Cell(Parts(0))
                End If
                If Cell2 Is Nothing Then Return Cell1
                Dim A As Range = Cell1, B As Range = Range(Cell2)
                Return New Range(Me, Math.Min(A.R1, B.R1), Math.Min(A.C1, B.C1), Math.Max(A.R2, B.R2), Math.Max(A.C2, B.C2))
            End Get
        End Property

        Private Function Cell(ByVal Address As String) As Range
            Dim M = System.Text.RegularExpressions.Regex.Match(Address.ToUpper, "^\$?([A-Z]{1,3})\$?(\d+)$")
            If Not M.Success Then Throw New ArgumentException("Not a cell address: " & Address)
            Dim C As Integer = 0
            For Each Letter As Char In M.Groups(1).Value
                C = C * 26 + AscW(Letter) - 64
            Next
            Dim R As Integer = CInt(M.Groups(2).Value)
            Return New Range(Me, R, C, R, C)
        End Function

        Friend Function TextAt(ByVal R As Integer, ByVal C As Integer) As String
            Dim V As Object = Nothing
            Values.TryGetValue(R * Wide + C, V)
            Return If(V, "").ToString
        End Function

        Public Sub Activate()
            Book.Activate(Me)
        End Sub

        Public Sub Move(Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing)
            ' With neither Before nor After, Excel moves the sheet into a new workbook; this stub
            ' keeps it in the same book, before the active sheet.
            Book.Move(Me, Before, After)
        End Sub

        Public Sub Copy(Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing)
            ' Only cell values are copied. The copy gets the next free SheetN name, not Excel's
            ' "Name (2)", and charts are not copied. With neither Before nor After, Excel puts the
            ' copy in a new workbook, while this stub keeps it in the same book.
            Dim Sheet As New Worksheet(Book)
            For Each Pair In Values
                Sheet.Values.Add(Pair.Key, Pair.Value)
            Next
            Book.Move(Sheet, Before, After)
            Book.Activate(Sheet)
        End Sub

        Public Sub Delete()
            ' Excel asks for confirmation before deleting a sheet unless DisplayAlerts is False;
            ' this stub never reads DisplayAlerts and deletes at once.
            Book.Delete(Me)
        End Sub

        ''' <summary>
        ''' The clipboard cannot be read here, so the paste is recorded in the selected cell.
        ''' </summary>
        Public Sub Paste()
            Selection.Value = "pasted at " & Selection.Address(False, False)
        End Sub

        Friend Function Dump() As String Implements ISheet.Dump
            Dim Rows As Integer = 0, Cols As Integer = 0
            For Each Key As Long In Values.Keys
                Rows = Math.Max(Rows, CInt(Key \ Wide))
                Cols = Math.Max(Cols, CInt(Key Mod Wide))
            Next
            Dim Text As New System.Text.StringBuilder
            For R As Integer = 1 To Rows
                For C As Integer = 1 To Cols
                    Text.Append(TextAt(R, C)).Append(If(C < Cols, vbTab, vbLf))
                Next
            Next
            For Each Item As ChartObject In ChartObjects.List
                Text.Append(Item.Chart.Dump())
            Next
            Return Text.ToString
        End Function
    End Class

    Public Class Range
        Friend ReadOnly Sheet As Worksheet
        Friend ReadOnly R1, C1, R2, C2 As Integer
        Private ReadOnly IsColumns As Boolean
        ''' <summary>
        ''' Font, Interior, Borders and the formatting properties below belong to this Range object
        ''' only and are never stored with the cells. A later Range over the same cells therefore
        ''' starts blank, unlike Excel, where formatting stays on the cells.
        ''' </summary>
        Public ReadOnly Property Font As New Font
        Public ReadOnly Property Interior As New Interior
        Public ReadOnly Property Borders As New Borders
        Public Property HorizontalAlignment As Object
        Public Property VerticalAlignment As Object
        Public Property ColumnWidth As Object
        Public Property WrapText As Object
        Public Property NumberFormat As Object

        Friend Sub New(ByVal Sheet As Worksheet, ByVal R1 As Integer, ByVal C1 As Integer, ByVal R2 As Integer, ByVal C2 As Integer, Optional ByVal IsColumns As Boolean = False)
            Me.Sheet = Sheet
            Me.R1 = R1
            Me.C1 = C1
            Me.R2 = R2
            Me.C2 = C2
            Me.IsColumns = IsColumns
        End Sub

        ''' <summary>
        ''' Indexes count from this range's top-left cell. With one index it is the nth column of a
        ''' Columns range, else the nth cell row by row.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal RowIndex As Object, Optional ByVal ColumnIndex As Object = Nothing) As Range
            Get
                Dim R As Integer = CInt(RowIndex) - 1
                If IsColumns AndAlso ColumnIndex Is Nothing Then Return New Range(Sheet, R1, C1 + R, R2, C1 + R)
                Dim C As Integer
                If ColumnIndex Is Nothing Then
                    C = R Mod (C2 - C1 + 1)
                    R \= C2 - C1 + 1
                Else
                    C = CInt(ColumnIndex) - 1
                End If
                Return New Range(Sheet, R1 + R, C1 + C, R1 + R, C1 + C)
            End Get
        End Property

        ''' <summary>
        ''' Reads the top-left cell. Writing fills every cell; a leading apostrophe is dropped, as Excel
        ''' does, and an empty value empties the cells.
        ''' </summary>
        Public Property Value As Object
            Get
                ' For a range of more than one cell, Excel returns a two-dimensional array; this
                ' stub returns only the top-left value.
                Dim V As Object = Nothing
                Sheet.Values.TryGetValue(R1 * Worksheet.Wide + C1, V)
                Return V
            End Get
            Set(ByVal Value As Object)
                ' Excel turns numeric text written to Value into a number; this stub stores
                ' strings as given, apart from dropping the apostrophe.
                If TypeOf Value Is String AndAlso CStr(Value).StartsWith("'") Then Value = CStr(Value).Substring(1)
                For R As Integer = R1 To R2
                    For C As Integer = C1 To C2
                        If Value Is Nothing OrElse Value.Equals("") Then
                            Sheet.Values.Remove(R * Worksheet.Wide + C)
                        Else
                            Sheet.Values(R * Worksheet.Wide + C) = Value
                        End If
                    Next
                Next
            End Set
        End Property

        ''' <summary>
        ''' Excel evaluates a formula, and Value then gives its result; here the formula text is
        ''' stored as the cell's value and never evaluated.
        ''' </summary>
        Public Property Formula As Object
            Get
                Return Value
            End Get
            Set(ByVal Value As Object)
                Me.Value = Value
            End Set
        End Property

        ''' <summary>
        ''' Rows keep Excel's standard height in points.
        ''' </summary>
        Public ReadOnly Property RowHeight As Object
            Get
                Return 15.0
            End Get
        End Property

        Public ReadOnly Property Address(Optional ByVal RowAbsolute As Object = True, Optional ByVal ColumnAbsolute As Object = True, Optional ByVal ReferenceStyle As XlReferenceStyle = XlReferenceStyle.xlA1) As String
            Get
                Dim Text As String = CellAddress(R1, C1, RowAbsolute, ColumnAbsolute)
                If R1 = R2 AndAlso C1 = C2 Then Return Text
                Return Text & ":" & CellAddress(R2, C2, RowAbsolute, ColumnAbsolute)
            End Get
        End Property

        Private Shared Function CellAddress(ByVal R As Integer, ByVal C As Integer, ByVal RowAbsolute As Object, ByVal ColumnAbsolute As Object) As String
            Dim Letters As String = ""
            Do While C > 0
                Letters = ChrW(65 + (C - 1) Mod 26) & Letters
                C = (C - 1) \ 26
            Loop
            Return If(CBool(ColumnAbsolute), "$", "") & Letters & If(CBool(RowAbsolute), "$", "") & R
        End Function

        ''' <summary>
        ''' The block of filled cells around this range, bounded by empty rows and columns.
        ''' </summary>
        Public ReadOnly Property CurrentRegion As Range
            Get
                Dim Top As Integer = R1, Left As Integer = C1, Bottom As Integer = R2, Right As Integer = C2
                Dim Grown As Boolean
                Do
                    Grown = False
                    For Each Key As Long In Sheet.Values.Keys
                        Dim R As Integer = CInt(Key \ Worksheet.Wide), C As Integer = CInt(Key Mod Worksheet.Wide)
                        If R >= Top - 1 AndAlso R <= Bottom + 1 AndAlso C >= Left - 1 AndAlso C <= Right + 1 _
                           AndAlso (R < Top OrElse R > Bottom OrElse C < Left OrElse C > Right) Then
                            Top = Math.Min(Top, R)
                            Bottom = Math.Max(Bottom, R)
                            Left = Math.Min(Left, C)
                            Right = Math.Max(Right, C)
                            Grown = True
                        End If
                    Next
                Loop While Grown
                Return New Range(Sheet, Top, Left, Bottom, Right)
            End Get
        End Property

        Public Function [Select]() As Object
            ' Excel fails to select a range on a sheet that is not active; this stub records the
            ' selection on any sheet.
            Sheet.Selection = Me
            Return True
        End Function

        Public Function Clear() As Object
            For Each Key As Long In Sheet.Values.Keys.ToArray()
                Dim R As Integer = CInt(Key \ Worksheet.Wide), C As Integer = CInt(Key Mod Worksheet.Wide)
                If R >= R1 AndAlso R <= R2 AndAlso C >= C1 AndAlso C <= C2 Then Sheet.Values.Remove(Key)
            Next
            Return True
        End Function

        ''' <summary>
        ''' Column widths are not kept, so there is nothing to fit.
        ''' </summary>
        Public Function AutoFit() As Object
            Return True
        End Function
    End Class

    Public Class Font
        Public Property Bold As Object
        Public Property Name As Object
        Public Property Size As Object
        Public Property ColorIndex As Object
        Public Property FontStyle As Object
    End Class

    Public Class Interior
        Public Property ColorIndex As Object
        Public Property Pattern As Object
    End Class

    Public Class Border
        Public Property LineStyle As Object
        Public Property Weight As Object
        Public Property ColorIndex As Object
    End Class

    Public Class Borders
        Default Public ReadOnly Property Item(ByVal Index As XlBordersIndex) As Border
            Get
                ' Each call gives a new Border, so line style, weight and colour set through it
                ' are lost, unlike Excel, which applies them to the range's edges.
                Return New Border
            End Get
        End Property
    End Class

    Public Class PageSetup
        Public Property PrintArea As String
    End Class

    Public Class ChartObjects
        Friend ReadOnly List As New List(Of ChartObject)

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Public Function Add(ByVal Left As Double, ByVal Top As Double, ByVal Width As Double, ByVal Height As Double) As ChartObject
            ' Left, Top, Width and Height are ignored; Excel places the chart at that position and
            ' size on the sheet.
            Dim Item As New ChartObject
            List.Add(Item)
            Return Item
        End Function
    End Class

    Public Class ChartObject
        Public ReadOnly Property Chart As New Chart
    End Class

    ''' <summary>
    ''' A chart on a worksheet, or a chart sheet when it has a workbook.
    ''' </summary>
    Public Class Chart
        Implements ISheet
        Private ReadOnly Book As Workbook
        Private mName As String
        Private Source As Range
        Private mPlotBy As XlRowCol
        Public Property ChartType As XlChartType = XlChartType.xlColumnClustered
        Public Property HasTitle As Boolean
        Public Property HasLegend As Boolean
        Public ReadOnly Property ChartTitle As New ChartTitle
        Public ReadOnly Property ChartArea As New ChartArea
        Public ReadOnly Property PlotArea As New PlotArea
        Public ReadOnly Property SeriesCollection As New SeriesCollection

        Friend Sub New(Optional ByVal Book As Workbook = Nothing)
            Me.Book = Book
            If Book IsNot Nothing Then mName = Book.NewName("Chart")
        End Sub

        Public Property Name As String Implements ISheet.Name
            Get
                Return mName
            End Get
            Set(ByVal Value As String)
                If Book IsNot Nothing Then Book.CheckName(Me, Value)
                mName = Value
            End Set
        End Property

        Public Sub Delete()
            If Book IsNot Nothing Then Book.Delete(Me)
        End Sub

        ''' <summary>
        ''' Without PlotBy, series run along the longer side, as in Excel.
        ''' </summary>
        Public Sub SetSourceData(ByVal Source As Range, Optional ByVal PlotBy As Object = Nothing)
            Me.Source = Source
            If PlotBy Is Nothing Then PlotBy = If(Source.R2 - Source.R1 > Source.C2 - Source.C1, XlRowCol.xlColumns, XlRowCol.xlRows)
            Me.PlotBy = PlotBy
        End Sub

        ''' <summary>
        ''' Setting it rebuilds the series from the source range. A blank top-left cell, or text in
        ''' the first row (column), makes that row (column) labels: along PlotBy each line is a series
        ''' named by its label, and the labels across are the point categories.
        ''' </summary>
        Public Property PlotBy As XlRowCol
            Get
                Return mPlotBy
            End Get
            Set(ByVal Value As XlRowCol)
                mPlotBy = Value
                SeriesCollection.List.Clear()
                If Source Is Nothing Then Return
                Dim Sheet As Worksheet = Source.Sheet, Top As Integer = Source.R1, Left As Integer = Source.C1
                Dim IsText = Function(T As String) T <> "" AndAlso Not IsNumeric(T)
                Dim HeadRow As Boolean = Sheet.TextAt(Top, Left) = "", HeadCol As Boolean = HeadRow
                For C As Integer = Left To Source.C2
                    HeadRow = HeadRow OrElse IsText(Sheet.TextAt(Top, C))
                Next
                For R As Integer = If(HeadRow, Top + 1, Top) To Source.R2
                    HeadCol = HeadCol OrElse IsText(Sheet.TextAt(R, Left))
                Next
                Dim ByCol As Boolean = Value = XlRowCol.xlColumns
                Dim Names As Boolean = If(ByCol, HeadRow, HeadCol), Categories As Boolean = If(ByCol, HeadCol, HeadRow)
                Dim At = Function(I As Integer, J As Integer) If(ByCol, Sheet.TextAt(Top + J, Left + I), Sheet.TextAt(Top + I, Left + J))
                For I As Integer = If(Categories, 1, 0) To If(ByCol, Source.C2 - Left, Source.R2 - Top)
                    Dim Line As New Series(Me, If(Names, At(I, 0), "Series" & (SeriesCollection.List.Count + 1)))
                    For J As Integer = If(Names, 1, 0) To If(ByCol, Source.R2 - Top, Source.C2 - Left)
                        Line.Points.List.Add(New Point(If(Categories, At(0, J), CStr(If(Names, J, J + 1))), At(I, J)))
                    Next
                    SeriesCollection.List.Add(Line)
                Next
            End Set
        End Property

        Public ReadOnly Property Legend As Legend
            Get
                Return New Legend(Me)
            End Get
        End Property

        Public Function Axes(ByVal Type As XlAxisType, ByVal AxisGroup As XlAxisGroup) As Axis
            ' A new Axis is made on each call, so gridline, unit and tick label settings are
            ' discarded; Excel returns the chart's own axis, which keeps them.
            Return New Axis
        End Function

        Public Function ChartGroups(ByVal Index As Object) As ChartGroup
            ' A new ChartGroup is made on each call, so GapWidth and VaryByCategories are
            ' discarded rather than applied as in Excel.
            Return New ChartGroup
        End Function

        Public Sub ApplyDataLabels(Optional ByVal Type As XlDataLabelsType = XlDataLabelsType.xlDataLabelsShowValue, Optional ByVal LegendKey As Object = Nothing)
            For Each Line As Series In SeriesCollection.List
                For Each Item As Point In Line.Points.List
                    Item.ApplyDataLabels(Type)
                Next
            Next
        End Sub

        Public Sub ChartWizard(Optional ByVal Source As Range = Nothing, Optional ByVal Gallery As Object = Nothing, Optional ByVal PlotBy As Object = Nothing, Optional ByVal CategoryLabels As Object = Nothing, Optional ByVal SeriesLabels As Object = Nothing, Optional ByVal HasLegend As Object = Nothing, Optional ByVal Title As Object = Nothing)
            ' CategoryLabels and SeriesLabels are ignored. The PlotBy setter finds label rows and
            ' columns from blank or text cells instead, whereas Excel takes the number of label
            ' rows and columns from these arguments.
            If Source IsNot Nothing Then SetSourceData(Source, PlotBy)
            If Gallery IsNot Nothing Then ChartType = Gallery
            If HasLegend IsNot Nothing Then Me.HasLegend = HasLegend
            If Title IsNot Nothing Then
                HasTitle = True
                ChartTitle.Text = Title
            End If
        End Sub

        Friend Function Dump() As String Implements ISheet.Dump
            Return "#chart type=" & ChartType.ToString & " title=" & If(HasTitle, ChartTitle.Text, "") & " source=" & If(Source Is Nothing, "", Source.Address) &
                " series=[" & String.Join("|", SeriesCollection.List.Select(Function(S) S.Name)) & "]" & vbLf
        End Function
    End Class

    Public Class ChartTitle
        Friend Text As String
        Public Property Shadow As Boolean
        Public ReadOnly Property Font As New Font
        Public ReadOnly Property Border As New Border

        Public ReadOnly Property Characters As Characters
            Get
                Return New Characters(Me)
            End Get
        End Property
    End Class

    Public Class Characters
        Private ReadOnly Title As ChartTitle

        Friend Sub New(ByVal Title As ChartTitle)
            Me.Title = Title
        End Sub

        Public Property Text As String
            Get
                Return Title.Text
            End Get
            Set(ByVal Value As String)
                Title.Text = Value
            End Set
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return Title.Font
            End Get
        End Property
    End Class

    Public Class ChartArea
        Public ReadOnly Property Interior As New Interior
    End Class

    Public Class PlotArea
        Public ReadOnly Property Interior As New Interior
        Public ReadOnly Property Border As New Border
    End Class

    Public Class Legend
        Private ReadOnly Chart As Chart

        Friend Sub New(ByVal Chart As Chart)
            Me.Chart = Chart
        End Sub

        Public Sub Delete()
            Chart.HasLegend = False
        End Sub
    End Class

    Public Class ChartGroup
        Public Property GapWidth As Integer
        Public Property VaryByCategories As Boolean
    End Class

    Public Class Axis
        Public Property HasMajorGridlines As Boolean
        Public Property DisplayUnit As XlDisplayUnit
        Public Property HasDisplayUnitLabel As Boolean
        Public ReadOnly Property TickLabels As New TickLabels
        Public ReadOnly Property DisplayUnitLabel As New DisplayUnitLabel
    End Class

    Public Class TickLabels
        Public Property NumberFormat As Object
    End Class

    Public Class DisplayUnitLabel
        Public Property Caption As String
    End Class

    Public Class SeriesCollection
        Implements IEnumerable
        Friend ReadOnly List As New List(Of Series)

        Default Public ReadOnly Property Item(ByVal Index As Object) As Series
            Get
                Return List(CInt(Index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function
    End Class

    Public Class Series
        Private ReadOnly Chart As Chart
        Public Property Name As String
        Public ReadOnly Property Border As New Border
        Public ReadOnly Property Points As New Points

        Friend Sub New(ByVal Chart As Chart, ByVal Name As String)
            Me.Chart = Chart
            Me.Name = Name
        End Sub

        Public Sub Delete()
            Chart.SeriesCollection.List.Remove(Me)
        End Sub
    End Class

    Public Class Points
        Friend ReadOnly List As New List(Of Point)

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Point
            Get
                Return List(Index - 1)
            End Get
        End Property
    End Class

    Public Class Point
        Private ReadOnly Category As String
        Private ReadOnly Value As String
        Public Property HasDataLabel As Boolean
        Public ReadOnly Property DataLabel As New DataLabel
        Public ReadOnly Property Interior As New Interior

        Friend Sub New(ByVal Category As String, ByVal Value As String)
            Me.Category = Category
            Me.Value = Value
        End Sub

        ''' <summary>
        ''' The label shows the point's category name or its value.
        ''' </summary>
        Public Sub ApplyDataLabels(Optional ByVal Type As XlDataLabelsType = XlDataLabelsType.xlDataLabelsShowValue, Optional ByVal LegendKey As Object = Nothing, Optional ByVal AutoText As Object = Nothing)
            HasDataLabel = True
            DataLabel.Text = If(Type = XlDataLabelsType.xlDataLabelsShowLabel, Category, Value)
        End Sub
    End Class

    Public Class DataLabel
        Public Property Text As String
    End Class
End Namespace
