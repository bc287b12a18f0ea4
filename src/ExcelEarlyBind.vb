''' <summary>
''' Drives an Excel instance through its object model to export plan data, result grids and charts
''' into a workbook, either a fresh one-sheet workbook or a copy of a template file. Callers start
''' Excel with OpenExcelApplication and create the workbook with OpenExcelWorkbook before exporting.
''' Each OpenExcelWorkSheet call adds or reuses a sheet, writes a title, and resets the shared
''' cursor (mRow, mCol) and the grid and chart anchors that later writes use. WriteToCells and
''' FormatTable share the table bounds R1, C1, R2 and C2, so a table is written before it is
''' formatted. ExportResultDisplay lays out a tab-separated table, formats it by grid type and draws
''' a line, pie, column or withdrawal chart beside it, and ShowWorkBook reveals the result.
''' </summary>
Friend Class ExcelEarlyBind
    ''' <summary>
    ''' Row at which result grids start on the current sheet. OpenExcelWorkSheetRetry sets it 20
    ''' rows below the title row, so it is 22 on a plain sheet and 31 on a template sheet.
    ''' </summary>
    Dim ExcelGridRow As Integer
    ''' <summary>
    ''' First row of the data table placed beside a chart. Both chart writers set it one row below
    ''' ExcelGridRow, level with the grid's header row.
    ''' </summary>
    Dim ExcelChartRow As Integer
    Dim ExcelApp As Excel.Application = Nothing
    Dim ExcelWorkBook As Excel.Workbook = Nothing
    ''' <summary>
    ''' Sheet that cell writes target. It is Nothing between exports, and ExportObjectData opens a
    ''' new sheet when it finds it so.
    ''' </summary>
    Dim mWorkSheet As Excel.Worksheet = Nothing
    ''' <summary>
    ''' Write cursor: WriteToCells fills row mRow starting at column mCol and then moves mRow down
    ''' one. The open routines and the export routines reset it.
    ''' </summary>
    Dim mRow As Integer
    Dim mCol As Integer
    Dim mProperCasePlanName As String
    ''' <summary>
    ''' Template file name. While it is Nothing a blank workbook is built, and new sheets are added
    ''' rather than copied from the template sheet.
    ''' </summary>
    Dim mDesignerFormName As String = Nothing
    ''' <summary>
    ''' Corners of the table being built. R1 and C1 are captured at the header row, while
    ''' WriteToCells moves R2 to each row it writes and C2 to the last column it filled, so
    ''' FormatTable can span the whole table.
    ''' </summary>
    Dim R1 As Integer
    Dim C1 As Integer
    Dim R2 As Integer
    Dim C2 As Integer
    Dim FirstOutputRow As Integer = 1
    ''' <summary>
    ''' Last column of the grid being exported; ExportResultDisplay uses it as the right edge of
    ''' both the formatting and the print area.
    ''' </summary>
    Dim PrintAreaColumns As Integer
    ''' <summary>
    ''' Top of the chart in points, computed as the height of A1 times the cursor row under the
    ''' title, so the chart lands near the row where content starts.
    ''' </summary>
    Dim ChartTop As Integer
    ''' <summary>
    ''' Column where chart data is written; the chart writers overwrite the default with the column
    ''' they place their data at.
    ''' </summary>
    Dim ParkCol As Integer = 12

    Public Property DesignerFormName() As String
        Get
            Return mDesignerFormName
        End Get
        Set(ByVal Value As String)
            mDesignerFormName = Value
        End Set
    End Property
    Public Property ProperCasePlanName() As String
        Get
            Return Me.mProperCasePlanName
        End Get
        Set(ByVal Value As String)
            ' Upper-cases only the first character and keeps the rest as given, so "my plan"
            ' becomes "My plan". An empty value makes Substring throw, and Nothing throws a
            ' NullReferenceException.
            mProperCasePlanName = Value.Substring(0, 1).ToUpper & Value.Remove(0, 1)
        End Set
    End Property
    Public Property WorkSheet() As Excel.Worksheet
        Get
            Return mWorkSheet
        End Get
        Set(ByVal Value As Excel.Worksheet)
            mWorkSheet = Value
        End Set
    End Property
    Public Property Row() As Integer
        Get
            Return mRow
        End Get
        Set(ByVal Value As Integer)
            mRow = Value
        End Set
    End Property
    Public Property Col() As Integer
        Get
            Return mCol
        End Get
        Set(ByVal Value As Integer)
            mCol = Value
        End Set
    End Property

    Public Sub ShowWorkBook()
        ' Activating the first sheet before showing Excel makes it the sheet the user sees first.
        Dim xlSheet1 As Excel.Worksheet = ExcelWorkBook.Sheets(1)

        xlSheet1.Activate()
        ExcelApp.Visible = True
    End Sub
    Public Sub ParkSelection()
        Dim research As Excel.Range

        Dim xlSheet As Excel.Worksheet = ExcelWorkBook.Sheets(1)
        research = xlSheet.Cells(1, 1)
        ' A cell can only be selected on the active sheet, so Activate has to come before Select.
        xlSheet.Activate()
        research.Select()
    End Sub
    ''' <summary>
    ''' Finds a sheet name that no sheet in the workbook already uses, comparing without regard to
    ''' case. On a clash, dots become underscores first; otherwise the last character is dropped and
    ''' replaced by the next digit, or by 1 when it was not a digit. The scan then restarts over all
    ''' sheets.
    ''' </summary>
    Public Function FixDupSheetNames(ByVal WorkSheetName As String) As String
        Dim LastDigit As Char
        Dim NextDigit As Integer
        Dim FoundMatch As Boolean

        ' Any rename restarts the scan, because the new name may clash with a sheet already
        ' passed; the loop ends only after a full pass finds no match.
        Do
            FoundMatch = False
            For Each xlSheet1 As Excel.Worksheet In ExcelWorkBook.Sheets
                If String.Equals(xlSheet1.Name, WorkSheetName, StringComparison.CurrentCultureIgnoreCase) Then
                    FoundMatch = True
                    If WorkSheetName.Contains(".") Then
                        WorkSheetName = WorkSheetName.Replace(".", "_")
                    Else
                        ' Worked examples: "Tree Graph" clashes and becomes "Tree Grap1", then
                        ' "Tree Grap2" if that is taken too; "Result9" becomes "Result10", because
                        ' 9 plus 1 is written as two digits.
                        LastDigit = WorkSheetName.Chars(WorkSheetName.Length - 1)
                        WorkSheetName = WorkSheetName.Remove(WorkSheetName.Length - 1)
                        If Char.IsDigit(LastDigit) Then
                            NextDigit = CInt(Char.GetNumericValue(LastDigit)) + 1
                        Else
                            NextDigit = 1
                        End If
                        WorkSheetName &= NextDigit.ToString()
                    End If
                End If
            Next xlSheet1
        Loop While FoundMatch = True
        Return WorkSheetName
    End Function
    ''' <summary>
    ''' Must run before any other method, since every later call goes through ExcelApp.
    ''' </summary>
    Public Sub OpenExcelApplication()

        ExcelApp = New Excel.Application
        If ExcelApp Is Nothing Then
            Throw New Exception("Unable to start Microsoft Excel.")
        End If
    End Sub
    ''' <summary>
    ''' Builds the workbook that every export writes to and clears the current sheet, so the next
    ''' OpenExcelWorkSheet call starts fresh. Failures are shown in a message box instead of thrown,
    ''' which leaves ExcelWorkBook Nothing when creation failed.
    ''' </summary>
    Public Sub OpenExcelWorkbook()
        Dim xlsheet As Excel.Worksheet = Nothing

        Try
            mWorkSheet = Nothing
            ExcelWorkBook = Nothing
            If mDesignerFormName Is Nothing Then
                ' SheetsInNewWorkbook is an application-wide setting; setting it to 1 makes
                ' Workbooks.Add create exactly one sheet.
                ExcelApp.SheetsInNewWorkbook = 1
                ExcelWorkBook = ExcelApp.Workbooks.Add()
                xlsheet = ExcelWorkBook.Sheets(1)
                ' The name "Sheet1" marks the blank starting sheet. OpenExcelWorkSheetRetry reuses
                ' it for the first export while it is still the only sheet, instead of adding
                ' another.
                xlsheet.Name = "Sheet1"
                mWorkSheet = xlsheet
            Else
                OpenDesignerWorkbook(mDesignerFormName)
            End If

            ' Outside the development environment, Excel stays hidden during exports until
            ' ShowWorkBook is called.
            If ModuleSubRoutines.InDevEnv Then
                ExcelApp.Visible = True
            End If
            ExcelApp.WindowState = -4143  '(xlNormal)
        Catch fex As ForecasterException
            Dim msg1 As String
            msg1 = fex.Message
            MyMsgBox(msg1, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch fex2 As ApplicationException
            ExceptionManager.Publish(fex2)
            MyMsgBox("The open Excel request failed", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            If ModuleSubRoutines.InDevEnv Then
                MyMsgBox("The open Excel request failed:" & ControlChars.NewLine & ex.ToString, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            Else
                MyMsgBox("The open Excel request failed", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Opens a sheet in two tries. The first try runs with Retry set, so a failure returns Nothing
    ''' quietly and keeps the half-prepared sheet. The name is then mapped and made unique with
    ''' FixDupSheetNames, and the second try reuses that kept sheet and reports any failure.
    ''' Assigning a name that another sheet already uses makes Excel throw, which sends the first
    ''' try down this path.
    ''' </summary>
    Public Function OpenExcelWorkSheet(ByVal WorkSheetName As String) As Excel.Worksheet
        Dim xlSheet1 As Excel.Worksheet

        xlSheet1 = OpenExcelWorkSheetRetry(WorkSheetName, True)
        If xlSheet1 Is Nothing Then
            ' The name is mapped here as well as inside the retry, so that FixDupSheetNames checks
            ' the name that will actually be assigned.
            If WorkSheetName = "Plan Outline" Then WorkSheetName = "Plan Summary Table"
            WorkSheetName = FixDupSheetNames(WorkSheetName)
            xlSheet1 = OpenExcelWorkSheetRetry(WorkSheetName, False)
        End If
        Return xlSheet1
    End Function
    ''' <summary>
    ''' Prepares a sheet for export, taking the first available of: a sheet kept from a failed try,
    ''' a copy of the template sheet, the lone blank "Sheet1", or a newly added sheet. It names the
    ''' sheet, moves it to the end and writes the proper-cased plan name as a bold 14-point title.
    ''' It then sets mRow, mCol, ExcelGridRow and ChartTop for the writes that follow.
    ''' </summary>
    Public Function OpenExcelWorkSheetRetry(ByVal WorkSheetName As String, Optional ByVal Retry As Boolean = False) As Excel.Worksheet
        ' Static locals keep their values between calls. They hold the sheet prepared by a failed
        ' first try and the title row chosen when that sheet was made; the second try reuses that
        ' row because it does not pick one itself.
        Static ExRetryWorkSheet As Excel.Worksheet
        Static ExRetryRow As Integer

        Dim xlSheet1 As Excel.Worksheet = ExcelWorkBook.Sheets(1)

        Try
            ' If choosing the sheet fails, Nothing is what gets kept, and the second try then
            ' prepares a sheet from scratch.
            mWorkSheet = Nothing
            ' A sheet kept from a failed first try is taken instead of preparing another, so the
            ' retry adds no extra sheet.
            If ExRetryWorkSheet IsNot Nothing Then
                mWorkSheet = ExRetryWorkSheet
                ExRetryWorkSheet = Nothing
            Else
                If mDesignerFormName IsNot Nothing Then
                    mWorkSheet = OpenDesignerWorkSheet(WorkSheetName, "Sheet1")
                    ' Template sheets put the title at row 11, plain sheets at row 2.
                    ExRetryRow = 11
                Else
                    ' The blank sheet from OpenExcelWorkbook is reused only for the first export;
                    ' once it has been renamed or more sheets exist, a new sheet is added.
                    If ExcelWorkBook.Worksheets.Count = 1 AndAlso xlSheet1.Name = "Sheet1" Then
                        mWorkSheet = xlSheet1
                        ExRetryRow = 2
                    Else
                        mWorkSheet = ExcelWorkBook.Worksheets.Add()
                        ExRetryRow = 2
                    End If
                End If
            End If

            ' An empty name falls back to "UnNamed" plus the sheet count, for example "UnNamed3"
            ' in a workbook with three sheets.
            If WorkSheetName Is Nothing OrElse Len(WorkSheetName) = 0 Then
                WorkSheetName = "UnNamed" & CStr(ExcelWorkBook.Worksheets.Count)
            ElseIf WorkSheetName = "Plan Outline" Then
                WorkSheetName = "Plan Summary Table"
            End If
            mWorkSheet.Name = WorkSheetName
            mWorkSheet.Activate()
            ' Moving each sheet after the last one keeps the sheets in the order they were
            ' exported.
            mWorkSheet.Move(After:=ExcelWorkBook.Sheets(ExcelWorkBook.Sheets.Count))
            ' Grids start 20 rows below the title: row 22 on a plain sheet, row 31 on a template
            ' sheet.
            ExcelGridRow = ExRetryRow + 20

            mRow = ExRetryRow
            mCol = 1
            With CType(mWorkSheet.Cells(mRow, 1), Excel.Range)
                .Formula = mProperCasePlanName
                .Font.Bold = True
                .Font.Name = "Arial"
                .Font.Size = 14
            End With
            ' Leaves a blank row under the title and indents by one column, so on a plain sheet
            ' the cursor ends at row 4, column 2.
            mRow += 2
            mCol += 1
            ' Approximates the chart's top in points as A1's height times the cursor row; with a
            ' 15-point A1 and mRow 4, ChartTop is 60.
            ChartTop = CInt(CType(mWorkSheet.Cells(1, 1), Excel.Range).RowHeight) * mRow

            OpenExcelWorkSheetRetry = mWorkSheet
            Exit Function
        Catch ex As Exception
            If Retry Then
                ExRetryWorkSheet = mWorkSheet
                Return Nothing
            Else
                ExceptionManager.Publish(ex)
                If ModuleSubRoutines.InDevEnv Then
                    MyMsgBox("The open Excel worksheet " & Chr(34) & WorkSheetName & Chr(34) & " failed:" & ControlChars.NewLine & ex.ToString, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
                Else
                    MyMsgBox("The open Excel worksheet " & Chr(34) & WorkSheetName & Chr(34) & " failed", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
                End If
            End If
        End Try
        Return mWorkSheet
    End Function
    ''' <summary>
    ''' Copies the template from a "designer" folder to a temporary .xls file and opens that copy,
    ''' so edits go to the copy. The folder sits under the start-up path, or under its parent when
    ''' the start-up path ends in "\bin".
    ''' </summary>
    Public Sub OpenDesignerWorkbook(ByVal DesignerFile As String)
        Dim source As String
        Dim tempfile As String
        Dim destination As String
        Dim designerPath As String

        Try
            designerPath = Application.StartupPath
            If designerPath.EndsWith("\bin") Then
                designerPath = designerPath.Substring(0, designerPath.Length - 4)
            End If
            source = designerPath & "\designer\" & DesignerFile
            ' GetTempFileName creates an empty .tmp file. The copy goes to the same path with
            ' ".tmp" replaced by ".xls", and Copy overwrites any file already at that path.
            tempfile = System.IO.Path.GetTempFileName()
            destination = tempfile.Replace(".tmp", ".xls")
            System.IO.File.Copy(source, destination, True)
            ExcelApp.Workbooks.Open(destination)

            ' Takes the first workbook in Excel's collection as the one just opened, which holds
            ' while this Excel instance has no other workbook open.
            ExcelWorkBook = ExcelApp.Workbooks(1)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            If ModuleSubRoutines.InDevEnv Then
                MyMsgBox("The open of Excel workbook " & Chr(34) & DesignerFile & Chr(34) & " failed:" & ControlChars.NewLine & ex.ToString, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            Else
                MyMsgBox("The open of Excel workbook " & Chr(34) & DesignerFile & Chr(34) & " failed", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Copies the sheet named DesignerSheetName to the end of the workbook and returns the copy;
    ''' because Excel places the copy after the last sheet, it sits at the last index. Returns
    ''' Nothing when no sheet has that name.
    ''' </summary>
    Public Function OpenDesignerWorkSheet(ByVal WorkSheetName As String, ByVal DesignerSheetName As String) As Excel.Worksheet
        Dim xlSheet1 As Excel.Worksheet = Nothing

        For Each xlSheet As Excel.Worksheet In ExcelWorkBook.Worksheets
            If xlSheet.Name = DesignerSheetName Then
                xlSheet.Copy(After:=ExcelWorkBook.Sheets(ExcelWorkBook.Sheets.Count))
                xlSheet1 = ExcelWorkBook.Sheets(ExcelWorkBook.Sheets.Count)
                Exit For
            End If
        Next xlSheet
        Return xlSheet1
    End Function
    ''' <summary>
    ''' The very-hidden setting cannot be undone from the Excel user interface; only code can show
    ''' the sheet again.
    ''' </summary>
    Public Sub HideDesignerWorkSheet(Optional ByVal DesignerSheetName As String = "Sheet1")
        For Each xlSheet As Excel.Worksheet In ExcelWorkBook.Worksheets
            If xlSheet.Name = DesignerSheetName Then
                xlSheet.Visible = Excel.XlSheetVisibility.xlSheetVeryHidden
                Exit For
            End If
        Next xlSheet
    End Sub
    ''' <summary>
    ''' Dropping the reference makes the next ExportObjectData call open a new sheet.
    ''' </summary>
    Public Sub CloseExcelWorksheet()
        mWorkSheet = Nothing
    End Sub
    ''' <summary>
    ''' Writes one plan item as a two-column Item/Value table under a bold heading, first opening a
    ''' sheet titled SheetTitle when none is current. The header row fixes R1 and C1. R2 and C2 hold
    ''' whatever WriteToCells last set, since only WriteToCells assigns them in this class, so
    ''' FormatTable runs after the item has filled the sheet. Each table column is 25 wide.
    ''' </summary>
    Public Sub ExportObjectData(ByVal SelectionIndex As Integer, ByVal ForecasterObject As PlanItem, ByVal SheetTitle As String, ByVal DataHeading As String)
        Dim TextFontSize As Integer
        Dim SaveCol As Integer
        Dim GridFormat() As Integer = New Integer() {25, 25}

        With Me
            If mWorkSheet Is Nothing Then
                OpenExcelWorkSheet(SheetTitle)
            End If

            ' Instruction items use a 10-point heading and sit directly under the previous table;
            ' other items get a 12-point heading after a blank row.
            If objectRoutines.IsInstructionObject(ForecasterObject) Then
                TextFontSize = 10
            Else
                TextFontSize = 12
                .mRow += 1
            End If
            SaveCol = .mCol
            With CType(.mWorkSheet.Cells(.mRow, .mCol), Excel.Range)
                .Value = DataHeading
                .HorizontalAlignment = Excel.Constants.xlGeneral
                .Font.Bold = True
                .Font.Name = "Arial"
                .Font.Size = TextFontSize
            End With

            .mRow += 1
            .R1 = .mRow
            .C1 = .mCol
            .WriteToCells(Token1:="  Item  ", Token2:="  Value  ")

            ForecasterObject.PopulateExcelWorkSheet()
            FormatTable(ForecasterObject, .R1, .C1, .R2, .C2, GridFormat)

            ' When SelectionIndex is 7, ExportManager adds the instruction data after the table
            ' has been formatted.
            If SelectionIndex = 7 Then
                ExportManager.PopulateWorkSheetFromInstructions(ForecasterObject)
            End If

            ' Restoring the column makes the next table start at the same indent.
            .mCol = SaveCol
        End With
    End Sub
    ''' <summary>
    ''' Pastes the bitmap into a new "Tree Graph" sheet through the clipboard, two rows below the
    ''' title and one column right of the cursor (column 3 after a fresh open). It then drops the
    ''' sheet so later exports open their own. The clipboard ends up holding the bitmap.
    ''' </summary>
    Public Sub PasteTreeGraph(ByRef TreeBitmap As Bitmap)
        Me.WorkSheet = Me.OpenExcelWorkSheet("Tree Graph")
        Me.Row += 2
        CType(Me.WorkSheet.Cells(Me.Row, Me.Col + 1), Excel.Range).Select()
        Clipboard.SetDataObject(TreeBitmap)
        Me.WorkSheet.Paste()
        Me.CloseExcelWorksheet()

    End Sub
    ''' <summary>
    ''' Formats the block from R1,C1 to R2,C2 as a grid: column widths and alignment, a filled,
    ''' bold, wrapped header row, a different fill for the body rows, and thin borders. Instruction
    ''' items get one header fill and a body fill that changes when IgnoreNow is set; other items
    ''' get a separate pair of fills.
    ''' </summary>
    Public Sub FormatTable(ByVal ForecasterObject As PlanItem, ByVal R1 As Integer, ByVal C1 As Integer, ByVal R2 As Integer, ByVal C2 As Integer, Optional ByVal ColWidth() As Integer = Nothing)

        Dim NumberFontC As Integer
        Dim TextFontC As Integer
        Dim myColumn As Integer
        Dim TableRange As Excel.Range
        Dim BorderRange As Excel.Range
        Dim ExcelBorder As Excel.Border
        Dim idx As Integer

        If objectRoutines.IsInstructionObject(ForecasterObject) Then
            If ForecasterObject.IgnoreNow Then
                NumberFontC = 48
                TextFontC = 40
            Else
                NumberFontC = 48
                TextFontC = 15
            End If
        Else
            NumberFontC = 53
            TextFontC = 36
        End If

        ' ColWidth is indexed from the table's first column. A value above 1000 means a width of
        ' the value minus 1000 with general alignment, so 1011 gives width 11 with general
        ' alignment while 11 gives width 11 centered. A missing array, or an index past its end,
        ' gives width 30 centered.
        For myColumn = C1 To C2
            idx = myColumn - C1
            With Me.mWorkSheet.Range(Me.mWorkSheet.Cells(R1, myColumn), Me.mWorkSheet.Cells(R2, myColumn))
                If ColWidth Is Nothing Then
                    .ColumnWidth = 30
                    .HorizontalAlignment = Excel.Constants.xlCenter
                ElseIf idx < ColWidth.Length Then
                    If ColWidth(idx) > 1000 Then
                        .ColumnWidth = ColWidth(idx) - 1000
                        .HorizontalAlignment = Excel.Constants.xlGeneral
                    Else
                        .ColumnWidth = ColWidth(idx)
                        .HorizontalAlignment = Excel.Constants.xlCenter
                    End If
                Else
                    .ColumnWidth = 30
                    .HorizontalAlignment = Excel.Constants.xlCenter
                End If
                .VerticalAlignment = Excel.Constants.xlCenter
            End With
        Next myColumn

        With Me

            ' Only row R1 gets the header fill and the bold 10-point wrapped font, so the first
            ' row written must be the header.
            TableRange = .mWorkSheet.Range(.mWorkSheet.Cells(R1, C1), .mWorkSheet.Cells(R1, C2))
            With TableRange
                .HorizontalAlignment = Excel.Constants.xlCenter
                .Interior.ColorIndex = NumberFontC
                .Interior.Pattern = Excel.Constants.xlSolid
                .Font.ColorIndex = 2
                .Font.Bold = True
                .Font.Size = 10
                .WrapText = True
            End With

            ' Body rows start one row below the header.
            BorderRange = .mWorkSheet.Range(.mWorkSheet.Cells(R1 + 1, C1), .mWorkSheet.Cells(R2, C2))
            With BorderRange
                .Interior.ColorIndex = TextFontC
                .Interior.Pattern = Excel.Constants.xlSolid
                .WrapText = True
            End With

            ' Borders go on the outer edges and on every inside line of the whole block, so each
            ' cell ends up boxed.
            BorderRange = .mWorkSheet.Range(.mWorkSheet.Cells(R1, C1), .mWorkSheet.Cells(R2, C2))
            With BorderRange
                ExcelBorder = .Borders(Excel.XlBordersIndex.xlEdgeLeft)
                With ExcelBorder
                    .LineStyle = Excel.XlLineStyle.xlContinuous
                    .Weight = Excel.XlBorderWeight.xlThin
                    .ColorIndex = Excel.Constants.xlAutomatic
                End With
                ExcelBorder = .Borders(Excel.XlBordersIndex.xlEdgeRight)
                With ExcelBorder
                    .LineStyle = Excel.XlLineStyle.xlContinuous
                    .Weight = Excel.XlBorderWeight.xlThin
                    .ColorIndex = Excel.Constants.xlAutomatic
                End With
                ExcelBorder = .Borders(Excel.XlBordersIndex.xlEdgeTop)
                With ExcelBorder
                    .LineStyle = Excel.XlLineStyle.xlContinuous
                    .Weight = Excel.XlBorderWeight.xlThin
                    .ColorIndex = Excel.Constants.xlAutomatic
                End With
                ExcelBorder = .Borders(Excel.XlBordersIndex.xlEdgeBottom)
                With ExcelBorder
                    .LineStyle = Excel.XlLineStyle.xlContinuous
                    .Weight = Excel.XlBorderWeight.xlThin
                    .ColorIndex = Excel.Constants.xlAutomatic
                End With
                ExcelBorder = .Borders(Excel.XlBordersIndex.xlInsideHorizontal)
                With ExcelBorder
                    .LineStyle = Excel.XlLineStyle.xlContinuous
                    .Weight = Excel.XlBorderWeight.xlThin
                    .ColorIndex = Excel.Constants.xlAutomatic
                End With
                ExcelBorder = .Borders(Excel.XlBordersIndex.xlInsideVertical)
                With ExcelBorder
                    .LineStyle = Excel.XlLineStyle.xlContinuous
                    .Weight = Excel.XlBorderWeight.xlThin
                    .ColorIndex = Excel.Constants.xlAutomatic
                End With
            End With

        End With
    End Sub
    ''' <summary>
    ''' Writes up to thirteen values across row mRow, with token N going to column mCol+N-1, then
    ''' moves mRow down one. A token left Nothing leaves its cell untouched, but later tokens keep
    ''' their fixed columns. R2 becomes the row written and C2 the column of the last non-Nothing
    ''' token, so with mCol 2 and two tokens C2 is 3; if every token is Nothing, C2 keeps its
    ''' earlier value.
    ''' </summary>
    Public Sub WriteToCells(Optional ByVal Token1 As String = Nothing, Optional ByVal Token2 As String = Nothing, Optional ByVal Token3 As String = Nothing, Optional ByVal Token4 As String = Nothing, Optional ByVal Token5 As String = Nothing, Optional ByVal Token6 As String = Nothing, Optional ByVal Token7 As String = Nothing, Optional ByVal Token8 As String = Nothing, Optional ByVal Token9 As String = Nothing, Optional ByVal Token10 As String = Nothing, Optional ByVal Token11 As String = Nothing, Optional ByVal Token12 As String = Nothing, Optional ByVal Token13 As String = Nothing)
        With Me
            .R2 = .mRow

            If Token1 IsNot Nothing Then
                CType(.mWorkSheet.Cells(.mRow, .mCol + 0), Excel.Range).Value = FormatToken(Token1)
                .C2 = .mCol + 0
            End If
            If Token2 IsNot Nothing Then
                CType(.mWorkSheet.Cells(.mRow, .mCol + 1), Excel.Range).Value = FormatToken(Token2)
                .C2 = .mCol + 1
            End If
            If Token3 IsNot Nothing Then
                CType(.mWorkSheet.Cells(.mRow, .mCol + 2), Excel.Range).Value = FormatToken(Token3)
                .C2 = .mCol + 2
            End If
            If Token4 IsNot Nothing Then
                CType(.mWorkSheet.Cells(.mRow, .mCol + 3), Excel.Range).Value = FormatToken(Token4)
                .C2 = .mCol + 3
            End If
            If Token5 IsNot Nothing Then
                CType(.mWorkSheet.Cells(.mRow, .mCol + 4), Excel.Range).Value = FormatToken(Token5)
                .C2 = .mCol + 4
            End If
            If Token6 IsNot Nothing Then
                CType(.mWorkSheet.Cells(.mRow, .mCol + 5), Excel.Range).Value = FormatToken(Token6)
                .C2 = .mCol + 5
            End If
            If Token7 IsNot Nothing Then
                CType(.mWorkSheet.Cells(.mRow, .mCol + 6), Excel.Range).Value = FormatToken(Token7)
                .C2 = .mCol + 6
            End If
            If Token8 IsNot Nothing Then
                CType(.mWorkSheet.Cells(.mRow, .mCol + 7), Excel.Range).Value = FormatToken(Token8)
                .C2 = .mCol + 7
            End If
            If Token9 IsNot Nothing Then
                CType(.mWorkSheet.Cells(.mRow, .mCol + 8), Excel.Range).Value = FormatToken(Token9)
                .C2 = .mCol + 8
            End If
            If Token10 IsNot Nothing Then
                CType(.mWorkSheet.Cells(.mRow, .mCol + 9), Excel.Range).Value = FormatToken(Token10)
                .C2 = .mCol + 9
            End If
            If Token11 IsNot Nothing Then
                CType(.mWorkSheet.Cells(.mRow, .mCol + 10), Excel.Range).Value = FormatToken(Token11)
                .C2 = .mCol + 10
            End If
            If Token12 IsNot Nothing Then
                CType(.mWorkSheet.Cells(.mRow, .mCol + 11), Excel.Range).Value = FormatToken(Token12)
                .C2 = .mCol + 11
            End If
            If Token13 IsNot Nothing Then
                CType(.mWorkSheet.Cells(.mRow, .mCol + 12), Excel.Range).Value = FormatToken(Token13)
                .C2 = .mCol + 12
            End If

            .mRow += 1
            ' DoEvents lets the window repaint between rows during long exports.
            Application.DoEvents()
        End With
    End Sub

    ''' <summary>
    ''' Prepares text for a cell. The exact text "True" gets a leading apostrophe so Excel stores it
    ''' as text rather than as a logical value. Each CR-LF pair becomes a space so the value stays
    ''' on one line, while a lone line feed is kept.
    ''' </summary>
    Public Function FormatToken(ByVal Token As String) As String
        If Token = "True" Then
            Return "'True"
        Else
            Token = Token.Replace(ControlChars.NewLine, " ")
            Return Token
        End If
    End Function
    ''' <summary>
    ''' Exports an item's results grid to SheetTitle1 and, for Selection 2 or 3, its journal grid to
    ''' a second sheet. Each OpenExcelWorkSheet call resets ExcelGridRow and the cursor, so the rows
    ''' below are taken from the sheet just opened.
    ''' </summary>
    Public Sub ExportSelectedResultsDisplay(ByVal Selection As Integer, ByVal ForecasterObject As PlanItem, ByVal GridTitle1 As String, ByVal GridTitle2 As String, ByVal SheetTitle1 As String, ByVal SheetTitle2 As String)
        With Me
            OpenExcelWorkSheet(SheetTitle1)

            .PrintAreaColumns = 0
            ' The grid title goes at ExcelGridRow (22 on a plain sheet, 31 on a template sheet),
            ' which leaves the rows above it for the chart.
            .mRow = ExcelGridRow
            .mCol = 1
            With CType(.mWorkSheet.Cells(.mRow, .mCol), Excel.Range)
                .Value = GridTitle1
                .HorizontalAlignment = Excel.Constants.xlGeneral
                .Font.Bold = True
                .Font.Name = "Arial"
                .Font.Size = 12
            End With
            .mRow += 1

            ExportResultsGrid(ForecasterObject, .mWorkSheet)

            If Selection = 2 Then
                ' Selection 2 always uses this sheet title, whatever SheetTitle2 was passed.
                SheetTitle2 = "Withdrawal Rules Accounting"
                OpenExcelWorkSheet(SheetTitle2)
                .PrintAreaColumns = 0
                ' Twice ExcelGridRow less 9 gives row 35 on a plain sheet and row 53 on a template
                ' sheet.
                .mRow = ExcelGridRow * 2 - 9
                .mCol = 1
                With CType(.mWorkSheet.Cells(.mRow, .mCol), Excel.Range)
                    .Value = GridTitle2
                    .HorizontalAlignment = Excel.Constants.xlGeneral
                    .Font.Bold = True
                    .Font.Name = "Arial"
                    .Font.Size = 12
                End With
                .mRow += 1

                ExportJournalGrid(ForecasterObject, .mWorkSheet)

            End If

            If Selection = 3 Then
                OpenExcelWorkSheet(SheetTitle2)
                .PrintAreaColumns = 0
                ' Plan results start their journal at the grid row. Other items start two rows
                ' below the cursor left by the open, which is row 6 on a plain sheet.
                If ForecasterObject.ObjectType = "planresults" Then
                    .mRow = ExcelGridRow
                Else
                    .mRow += 2
                End If
                .mCol = 1
                With CType(.mWorkSheet.Cells(.mRow, .mCol), Excel.Range)
                    .Value = GridTitle2
                    .HorizontalAlignment = Excel.Constants.xlGeneral
                    .Font.Bold = True
                    .Font.Name = "Arial"
                    .Font.Size = 12
                End With
                .mRow += 1

                ExportJournalGrid(ForecasterObject, .mWorkSheet)

            End If
            .mCol = 1
        End With
    End Sub
    ''' <summary>
    ''' Writes a four-column table (a year column and three percentile series) from the row below
    ''' TableFirstRow at column TableFirstCol. It then draws a line chart from that table, placed
    ''' LineChartTop points down and 6 by 2.5 inches in size. Row 0 of ArrayOfSeriesData is replaced
    ''' by fixed titles. Every later row is split on tabs and its first four fields are written.
    ''' Each call adds a new chart object.
    ''' </summary>
    Public Sub ExportWithdrawalRuleDisplays(ByVal ArrayOfSeriesData() As String, ByVal WS As Excel.Worksheet, ByVal ChartTitle As String, ByVal LineChartTop As Integer, ByVal TableFirstRow As Integer, ByVal TableFirstCol As Integer)
        Dim Title As String()
        Dim InString As String
        Dim SeriesData As String()
        Dim ColumnCount As Integer
        Dim DataArraySubscript As Integer
        Dim NumCols As Integer
        Dim MaxCol As Integer
        Dim xlChartObject As Excel.ChartObject = Nothing
        Dim xlChart As Excel.Chart
        Dim ProbTableCol As Integer
        Dim Series As Excel.Series
        Dim SeriesArray2 As String() = {"90th Percentile", "Median Value", "10th Percentile"}
        Dim SeriesName As String
        Dim ci As Integer
        Dim JuxtTo As Integer
        Dim DataRow As Integer

        Try
            With WS
                ProbTableCol = 190
                JuxtTo = LineChartTop + ProbTableCol
                If xlChartObject Is Nothing Then
                    '                                                                    left                       top
                    xlChartObject = CType(.ChartObjects(), Excel.ChartObjects).Add(ExcelApp.InchesToPoints(0), LineChartTop, ExcelApp.InchesToPoints(6), ExcelApp.InchesToPoints(2.5))
                End If
                xlChart = xlChartObject.Chart

                InString = vbTab
                DataArraySubscript = 5
                ExcelChartRow = TableFirstRow + 1
                JuxtTo = ExcelChartRow
                NumCols = TableFirstCol
                ParkCol = NumCols
                MaxCol = 4
                ReDim Title(MaxCol)
                Title(0) = "Year"
                Title(1) = SeriesArray2(0)
                Title(2) = SeriesArray2(1)
                Title(3) = SeriesArray2(2)

                DataRow = 0
                Do
                    If DataRow > 0 Then
                        ' A row with fewer than four tab-separated fields raises an index error,
                        ' which the handlers below report.
                        SeriesData = Split(ArrayOfSeriesData(DataRow), InString)
                        Title(0) = SeriesData(0)
                        Title(1) = SeriesData(1)
                        Title(2) = SeriesData(2)
                        Title(3) = SeriesData(3)
                    End If
                    For ColumnCount = NumCols To NumCols + MaxCol - 1
                        CType(.Cells(JuxtTo, ColumnCount), Excel.Range).Value = Title(ColumnCount - NumCols)
                        ' Only the header row is styled. Clearing its first cell leaves the
                        ' top-left corner empty, which lets Excel read the first row as series
                        ' names and the first column as category labels. The year column is 7 wide
                        ' and the value columns are 12 wide.
                        If JuxtTo = ExcelChartRow Then
                            If ColumnCount = NumCols Then CType(.Cells(JuxtTo, ColumnCount), Excel.Range).Clear()
                            CType(.Cells(JuxtTo, ColumnCount), Excel.Range).HorizontalAlignment = Excel.Constants.xlCenter
                            If ColumnCount = NumCols Then
                                CType(.Columns(ColumnCount), Excel.Range).ColumnWidth = 7
                            ElseIf ColumnCount > NumCols Then
                                CType(.Columns(ColumnCount), Excel.Range).ColumnWidth = 12
                            End If
                        End If
                    Next
                    ' Runs through UBound inclusive: for an array with upper bound 30, rows
                    ' ExcelChartRow through ExcelChartRow+30 are written.
                    If DataRow = UBound(ArrayOfSeriesData) Then Exit Do
                    JuxtTo += 1
                    DataRow += 1
                    Application.DoEvents()
                Loop

                .Range("A1").Select()
                ' ci counts the data rows below the header, which equals the array's upper bound.
                ci = JuxtTo - ExcelChartRow

                xlChart.SetSourceData(Source:=.Range(.Cells(ExcelChartRow, NumCols), .Cells(JuxtTo, NumCols + MaxCol - 1)))
                With xlChart
                    .ChartType = Excel.XlChartType.xlLine
                    .PlotBy = Excel.XlRowCol.xlColumns

                    .ChartArea.Interior.ColorIndex = 24
                    .PlotArea.Interior.ColorIndex = 2
                    .PlotArea.Border.ColorIndex = 2
                    .PlotArea.Border.Weight = Excel.XlBorderWeight.xlThin
                    .PlotArea.Border.LineStyle = Excel.Constants.xlNone

                    ' Series are matched to colors by the header titles their names come from.
                    For Each Series In CType(.SeriesCollection, Excel.SeriesCollection)
                        SeriesName = Series.Name
                        Select Case SeriesName
                            Case SeriesArray2(0)
                                Series.Border.ColorIndex = 4
                                Series.Border.Weight = Excel.XlBorderWeight.xlMedium
                            Case SeriesArray2(1)
                                Series.Border.ColorIndex = 5
                                Series.Border.Weight = Excel.XlBorderWeight.xlThick
                            Case SeriesArray2(2)
                                Series.Border.ColorIndex = 3
                                Series.Border.Weight = Excel.XlBorderWeight.xlMedium
                        End Select
                        Application.DoEvents()
                    Next
                    .HasTitle = True
                    .HasLegend = False

                    .ChartTitle.Characters().Text = ChartTitle
                    .ChartTitle.Characters().Font.Size = 12

                    With CType(.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary), Excel.Axis)
                        ' The value axis switches to thousands when there are nine or more data
                        ' rows; the size of the values plays no part.
                        If ci >= 9 Then
                            .DisplayUnit = Excel.XlDisplayUnit.xlThousands
                            .HasDisplayUnitLabel = True
                            With .DisplayUnitLabel
                                .Caption = "Thousands"
                            End With
                        End If
                        .HasMajorGridlines = False
                        .TickLabels.NumberFormat = "###,###,###,##0"
                    End With
                End With

                .Range("A1").Select()
            End With
        Catch fex As ForecasterException
            Dim msg1 As String
            msg1 = fex.Message
            MyMsgBox(msg1, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch fex2 As ApplicationException
            ExceptionManager.Publish(fex2)
            MyMsgBox("Excel Operation Failed" & ControlChars.NewLine & "WorkSheet=" & WS.Name, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            If ModuleSubRoutines.InDevEnv Then
                MyMsgBox("Excel Operation Failed" & ControlChars.NewLine & "WorkSheet=" & WS.Name & ControlChars.NewLine & ex.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            Else
                MyMsgBox("Excel Operation Failed" & ControlChars.NewLine & "WorkSheet=" & WS.Name, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Writes ArrayOfRows as a table at the cursor, formats it by GridType and sets the print area.
    ''' Except for GridType 2, it then adds a chart fed by a second table built to the right. Row 0
    ''' of ArrayOfRows is the header, and every row is split on tabs. GridType 3 gives a pie chart
    ''' of the global pie data, 6 a column chart of estate value against probability, 7 two
    ''' withdrawal line charts, and 1, 4 and 5 a line chart of balance, additions and payouts by
    ''' year.
    ''' </summary>
    Public Sub ExportResultDisplay(ByVal WS As Excel.Worksheet, ByVal ForecasterObject As PlanItem, ByVal ArrayOfRows() As String, ByVal GridType As Integer, ByVal GridColumns As Integer, ByVal LabelLines As Integer)
        Dim InString As String

        Dim DataString() As String, DataSeriesString() As String
        Dim ColumnWidth() As Integer
        Dim NumCols As Integer
        Dim MaxCol As Integer
        Dim SeriesTitleColumn As String()
        Dim SeriesArray As String()

        Dim xlsheet As Excel.Worksheet = WS
        Dim xlChart As Excel.Chart
        Dim chart1 As Excel.ChartObject = Nothing
        Dim ColWidthScenario2 As Integer()
        Dim ColWidthScenario3 As Integer()
        Dim ColWidthScenario4 As Integer()
        Dim ColWidthScenario5 As Integer()
        Dim ColWidthScenario6 As Integer()
        Dim ColWidthScenario7 As Integer()
        Dim Seriesi As Integer
        Dim ci As Integer
        Dim SeriesName As String
        Dim JuxtFrom As Integer
        Dim JuxtTo As Integer
        Dim NumSeries As Integer
        Dim ScaleAddtnl As Integer
        Dim SkipCol As Integer
        Dim FinalArrayRow As Integer
        Dim SelectedInsArray() As Integer
        Dim LineChartTop As Integer
        Dim LineChartLeft As Integer
        Dim series As Excel.Series
        Dim ArrayCol As Integer
        Dim TableCol As Integer
        Dim TableRow As Integer
        Dim ColumnCount As Integer
        Dim chartIdx As Integer

        Try
            InString = vbTab
            ScaleAddtnl = 5
            ' With the cursor at column 1, SkipCol is 0 and MaxCol equals GridColumns, so an
            ' 8-column grid fills columns 1 through 8.
            SkipCol = mCol - 1
            MaxCol = SkipCol + GridColumns
            PrintAreaColumns = MaxCol
            FinalArrayRow = mRow
            JuxtFrom = FinalArrayRow

            TableRow = 0
            Do
                DataString = Split(ArrayOfRows(TableRow), InString)
                TableCol = 0
                ' Fields past the last grid column are dropped, and short rows leave their
                ' trailing cells blank.
                For ArrayCol = mCol To MaxCol
                    If TableCol <= UBound(DataString) Then
                        With CType(WS.Cells(FinalArrayRow, ArrayCol), Excel.Range)
                            .Value = DataString(TableCol)
                            ' Grid types 2 and 3 indent their third column with two spaces.
                            If (GridType = 3 Or GridType = 2) And TableCol + 1 = 3 Then
                                .Value = "  " & .Value.ToString
                            End If
                        End With
                    End If
                    TableCol += 1
                Next ArrayCol
                If TableRow = UBound(ArrayOfRows) Then Exit Do
                FinalArrayRow += 1
                TableRow += 1
                Application.DoEvents()
            Loop

            ' The width arrays follow FormatTable's encoding: 1075 means width 75 with general
            ' alignment, and plain numbers are centered widths. Columns past an array's end get
            ' width 30.
            ColumnWidth = New Integer() {7, 1011, 1011, 1011, 1011, 1011, 1011, 1011}
            ColWidthScenario5 = New Integer() {7, 1011, 1011, 1011}
            ColWidthScenario2 = New Integer() {7, 1010, 1075}
            ColWidthScenario4 = New Integer() {7, 11, 11, 11, 11, 11, 11, 11}
            ColWidthScenario3 = New Integer() {7, 14, 1064}
            ColWidthScenario6 = New Integer() {14, 14, 10, 24, 14}
            ColWidthScenario7 = New Integer() {1062, 13}
            Select Case GridType
                Case 1
                    FormatTable(ForecasterObject, JuxtFrom, SkipCol + 1, FinalArrayRow, PrintAreaColumns, ColumnWidth)
                Case 5
                    FormatTable(ForecasterObject, JuxtFrom, SkipCol + 1, FinalArrayRow, PrintAreaColumns, ColWidthScenario5)
                Case 2
                    FormatTable(ForecasterObject, JuxtFrom, SkipCol + 1, FinalArrayRow, PrintAreaColumns, ColWidthScenario2)
                Case 4
                    FormatTable(ForecasterObject, JuxtFrom, SkipCol + 1, FinalArrayRow, PrintAreaColumns, ColWidthScenario4)
                Case 3
                    FormatTable(ForecasterObject, JuxtFrom, SkipCol + 1, FinalArrayRow, PrintAreaColumns, ColWidthScenario3)
                Case 6
                    FormatTable(ForecasterObject, JuxtFrom, SkipCol + 1, FinalArrayRow, PrintAreaColumns, ColWidthScenario6)
                Case 7
                    FormatTable(ForecasterObject, JuxtFrom, SkipCol + 1, FinalArrayRow, PrintAreaColumns, ColWidthScenario7)
            End Select
            ' The print area runs from A1 to the table's last row and last column, so it also
            ' covers the title above the grid.
            xlsheet.PageSetup.PrintArea = xlsheet.Range(xlsheet.Cells(1, 1), xlsheet.Cells(FinalArrayRow, PrintAreaColumns)).Address(, , Excel.XlReferenceStyle.xlA1)

            ' GridType 2 ends here with a table only.
            If GridType = 2 Then
                Exit Sub
            End If

            ' Draws two charts 190 points apart vertically, each with its own data table. With
            ' MaxCol 2, the first table starts at column 7 and the second at column 16, nine
            ' columns further right.
            If GridType = 7 Then
                Dim xString As String
                xString = "Yearly Net Living Expense Funding In Current Dollars"
                LineChartTop = ChartTop
                LineChartLeft = MaxCol + ScaleAddtnl
                ExportWithdrawalRuleDisplays(DisplayManager.WithdrawalRulesArray2, WS, xString, LineChartTop, ExcelGridRow + 1, LineChartLeft)
                xString = "Yearly Portfolio Values In Current Dollars"
                LineChartTop = ChartTop + 190
                LineChartLeft += 4 + ScaleAddtnl
                ExportWithdrawalRuleDisplays(DisplayManager.WithdrawalRulesArray3, WS, xString, LineChartTop, ExcelGridRow + 1, LineChartLeft)
                Exit Sub
            End If

            ' A chart object is created only when the sheet has none yet. Pie and line charts are
            ' 2.5 inches tall, the column chart 3 inches.
            If CType(xlsheet.ChartObjects(), Excel.ChartObjects).Count = 0 Then
                Select Case GridType
                    Case 6
                        chart1 = CType(xlsheet.ChartObjects(), Excel.ChartObjects).Add(ExcelApp.InchesToPoints(0), ChartTop, ExcelApp.InchesToPoints(6), ExcelApp.InchesToPoints(3))
                    Case Else
                        chart1 = CType(xlsheet.ChartObjects(), Excel.ChartObjects).Add(ExcelApp.InchesToPoints(0), ChartTop, ExcelApp.InchesToPoints(6), ExcelApp.InchesToPoints(2.5))
                End Select
            End If
            xlChart = chart1.Chart

            ' Chart data starts level with the grid's header and five columns to the right of the
            ' grid, for example at column 13 for an 8-column grid.
            ExcelChartRow = ExcelGridRow + 1
            JuxtTo = ExcelChartRow
            NumCols = MaxCol + ScaleAddtnl
            ParkCol = NumCols

            ' Only points with a positive value are charted. The arrays are sized one past the
            ' count because ReDim takes an upper bound.
            If GridType = 3 Then
                NumSeries = 0
                For chartIdx = 0 To Globals.PieChartData.GetUpperBound(0)
                    If Globals.PieChartData(chartIdx).DataPointValue > 0 Then NumSeries += 1
                Next chartIdx
                ReDim SeriesArray(NumSeries)
                ReDim SeriesTitleColumn(NumSeries)
                ReDim SelectedInsArray(NumSeries)
                Seriesi = 0

                For chartIdx = 0 To Globals.PieChartData.GetUpperBound(0)
                    If Globals.PieChartData(chartIdx).DataPointValue > 0 Then
                        ' The label is the formatted value followed by the legend, such as
                        ' "$12,500" then two spaces and the legend text. It becomes the slice's
                        ' category name, which ColorPieSlices matches to pick each slice's color.
                        SeriesArray(Seriesi) = "$" & Format(Globals.PieChartData(chartIdx).DataPointValue, "###,###,###,##0") & "  " & Globals.PieChartData(chartIdx).DataPointLegend
                        SeriesTitleColumn(Seriesi) = Format(Globals.PieChartData(chartIdx).DataPointValue, "###,###,###,##0")
                        SelectedInsArray(Seriesi) = Globals.PieChartData(chartIdx).DataPointExcelColor
                        Seriesi += 1
                    End If
                Next

                ' When nothing is positive, a notice is written in column 2 instead of drawing a
                ' chart.
                If Seriesi < 1 Then
                    CType(xlsheet.Cells(JuxtTo / 2, 2), Excel.Range).Value = "No Valid Numbers To Graph"
                    CType(xlsheet.Cells(JuxtTo / 2, 2), Excel.Range).Font.FontStyle = "Bold"
                Else
                    CType(xlsheet.Cells(JuxtTo - 1, NumCols), Excel.Range).Value = "Chart Data Range"
                    For TableRow = 0 To Seriesi - 1
                        CType(xlsheet.Cells(JuxtTo, NumCols + TableRow), Excel.Range).Value = SeriesArray(TableRow)
                        CType(xlsheet.Cells(JuxtTo + 1, NumCols + TableRow), Excel.Range).Value = SeriesTitleColumn(TableRow)
                        CType(xlsheet.Columns(NumCols + TableRow), Excel.Range).ColumnWidth = 20
                    Next
                    ' Two rows, labels above values, plotted by rows so that each label names one
                    ' slice.
                    xlChart.SetSourceData(Source:=xlsheet.Range(xlsheet.Cells(JuxtTo, NumCols), xlsheet.Cells(JuxtTo + 1, NumCols + Seriesi - 1)))
                    With xlChart
                        .ChartType = Excel.XlChartType.xlPie
                        .ChartArea.Interior.ColorIndex = 24
                        .PlotArea.Interior.ColorIndex = 24
                        .PlotArea.Border.ColorIndex = 2
                        .PlotArea.Border.Weight = Excel.XlBorderWeight.xlThin
                        .PlotArea.Border.LineStyle = Excel.Constants.xlNone
                        .PlotBy = Excel.XlRowCol.xlRows
                        .HasTitle = True
                        .HasLegend = True
                        .ChartTitle.Characters().Text = "Estate Planning Results"
                        .ChartTitle.Characters().Font.Size = 12
                        .ApplyDataLabels(Excel.XlDataLabelsType.xlDataLabelsShowValue, True)
                    End With
                    ' ColorPieSlices receives exactly one name and one color per charted slice, in
                    ' the same order as the slices.
                    Dim ValuesArray2() As String = New String(Seriesi - 1) {}
                    Dim SelectedInsArray2() As Integer = New Integer(Seriesi - 1) {}
                    For chartIdx = 0 To Seriesi - 1
                        ValuesArray2(chartIdx) = SeriesArray(chartIdx)
                        SelectedInsArray2(chartIdx) = SelectedInsArray(chartIdx)
                    Next
                    ColorPieSlices(xlChart, ValuesArray2, SelectedInsArray2)
                End If
            ElseIf GridType = 6 Then
                ' The header has only "Percent Probability" in its second cell, so the top-left
                ' corner stays empty. Each later row takes field 4 as the probability and, as the
                ' estate value, the text of field 3 before its first space.
                NumSeries = 2
                ReDim SeriesArray(NumSeries)
                SeriesArray(0) = "Final Estate Value"
                SeriesArray(1) = "Percent Probability"
                TableRow = 0
                Do
                    If TableRow = 0 Then
                        CType(xlsheet.Cells(JuxtTo, NumCols + NumSeries - 1), Excel.Range).Value = SeriesArray(1)
                    Else
                        DataString = Split(ArrayOfRows(TableRow), InString)

                        SeriesArray(1) = DataString(4)
                        DataSeriesString = Split(DataString(3), " ")
                        SeriesArray(0) = DataSeriesString(0)
                        For ColumnCount = NumCols To NumCols + NumSeries - 1
                            CType(xlsheet.Cells(JuxtTo, ColumnCount), Excel.Range).Value = SeriesArray(ColumnCount - NumCols)
                        Next
                    End If
                    If TableRow = UBound(ArrayOfRows) Then Exit Do
                    JuxtTo += 1
                    TableRow += 1
                    Application.DoEvents()
                Loop

                xlChart.SetSourceData(Source:=xlsheet.Range(xlsheet.Cells(ExcelChartRow, NumCols), xlsheet.Cells(JuxtTo, NumCols + 1)))
                With xlChart
                    .ChartType = Excel.XlChartType.xlColumnClustered
                    .HasTitle = True
                    If GridType = 6 Then
                        .ChartTitle.Characters().Text = "Percent Probability Of Estate Value - " & Format(objectRoutines.MonteCarloResults.ResultsCount) & " Trials"
                    ElseIf GridType = 7 Then
                        .ChartTitle.Characters().Text = "Withdrawal Decision Rules Monte Carlo Results"
                    End If
                    .ChartTitle.Characters().Font.Size = 12
                    .ChartTitle.Characters().Font.FontStyle = "Bold"
                    .HasLegend = True
                    ' Turning the legend on and then deleting it leaves the single-series chart
                    ' without a legend.
                    .Legend.Delete()
                    .ChartArea.Interior.ColorIndex = 24
                    .PlotArea.Interior.ColorIndex = 2
                End With
            Else
                NumSeries = 5
                ReDim SeriesArray(NumSeries)
                SeriesArray(0) = "Year"
                SeriesArray(1) = "Balance"
                SeriesArray(2) = "Additions"
                SeriesArray(3) = "Other Payouts"
                SeriesArray(4) = "Retiree Payout"

                TableRow = 0
                Do
                    If TableRow > 0 Then
                        DataString = Split(ArrayOfRows(TableRow), InString)

                        ' Year supplies the categories and four columns supply value series. Type
                        ' 4 takes balance from field 5, with additions, other payouts and retiree
                        ' payout from fields 2, 3 and 4. Type 1 sums fields 2 and 3 into additions
                        ' and fields 4 and 5 into other payouts, with balance in field 7 and
                        ' retiree payout in field 6. Type 5 has no balance and writes 0. For type
                        ' 1, fields 2 and 3 of 1200 and 300 give additions of 1500. A non-numeric
                        ' summed field makes CLng throw, which the handlers below report.
                        Select Case GridType
                            Case 4
                                SeriesArray(0) = DataString(0)
                                SeriesArray(1) = DataString(5)
                                SeriesArray(2) = DataString(2)
                                SeriesArray(3) = DataString(3)
                                SeriesArray(4) = DataString(4)
                            Case 1
                                SeriesArray(0) = DataString(0)
                                SeriesArray(1) = DataString(7)
                                ' Format with an empty format string renders the sum as a general
                                ' number string.
                                SeriesArray(2) = Format(CLng(DataString(2)) + CLng(DataString(3)), "")
                                SeriesArray(3) = Format(CLng(DataString(4)) + CLng(DataString(5)), "")
                                SeriesArray(4) = DataString(6)
                            Case 5
                                SeriesArray(0) = DataString(0)
                                SeriesArray(1) = "0"
                                SeriesArray(2) = DataString(1)
                                SeriesArray(3) = Format(CLng(DataString(2)), "")
                                SeriesArray(4) = DataString(3)
                            Case 2
                            Case 3
                            Case 6
                        End Select
                    End If
                    For ColumnCount = NumCols To NumCols + NumSeries - 1
                        CType(xlsheet.Cells(JuxtTo, ColumnCount), Excel.Range).Value = SeriesArray(ColumnCount - NumCols)
                        If JuxtTo = ExcelChartRow Then
                            If ColumnCount = NumCols Then CType(xlsheet.Cells(JuxtTo, ColumnCount), Excel.Range).Clear()
                            CType(xlsheet.Cells(JuxtTo, ColumnCount), Excel.Range).HorizontalAlignment = Excel.Constants.xlCenter
                            If ColumnCount = NumCols Then
                                CType(xlsheet.Columns(ColumnCount), Excel.Range).ColumnWidth = 7
                            ElseIf ColumnCount > NumCols Then
                                CType(xlsheet.Columns(ColumnCount), Excel.Range).ColumnWidth = 12
                            End If
                        End If
                    Next
                    If TableRow = UBound(ArrayOfRows) Then Exit Do
                    JuxtTo += 1
                    TableRow += 1
                    Application.DoEvents()
                Loop

                xlsheet.Range("A1").Select()
                ' ci is the number of data rows; nine or more rows switch the value axis to
                ' thousands.
                ci = JuxtTo - ExcelChartRow
                xlChart.SetSourceData(Source:=xlsheet.Range(xlsheet.Cells(ExcelChartRow, NumCols), xlsheet.Cells(JuxtTo, NumCols + NumSeries - 1)))
                With xlChart
                    .ChartType = Excel.XlChartType.xlLine
                    .PlotBy = Excel.XlRowCol.xlColumns

                    .ChartArea.Interior.ColorIndex = 24
                    .PlotArea.Interior.ColorIndex = 2
                    .PlotArea.Border.ColorIndex = 2
                    .PlotArea.Border.Weight = Excel.XlBorderWeight.xlThin
                    .PlotArea.Border.LineStyle = Excel.Constants.xlNone

                    For Each series In CType(.SeriesCollection, Excel.SeriesCollection)
                        SeriesName = series.Name
                        Select Case SeriesName
                            Case "Balance"
                                series.Border.ColorIndex = 5
                                series.Border.Weight = Excel.XlBorderWeight.xlThick
                            Case "Additions"
                                series.Border.ColorIndex = 4
                                series.Border.Weight = Excel.XlBorderWeight.xlMedium
                            Case "Other Payouts"
                                series.Border.ColorIndex = 3
                                series.Border.Weight = Excel.XlBorderWeight.xlMedium
                            Case "Retiree Payout"
                                series.Border.ColorIndex = 44
                                series.Border.Weight = Excel.XlBorderWeight.xlMedium
                        End Select
                        Application.DoEvents()
                    Next
                    .HasTitle = True
                    .HasLegend = True

                    .ChartTitle.Characters().Text = ForecasterObject.Title
                    .ChartTitle.Characters().Font.Size = 12
                    With CType(.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary), Excel.Axis)
                        If ci >= 9 Then
                            .DisplayUnit = Excel.XlDisplayUnit.xlThousands
                            .HasDisplayUnitLabel = True
                            With .DisplayUnitLabel
                                .Caption = "Thousands"
                            End With
                        End If
                        .HasMajorGridlines = False
                        .TickLabels.NumberFormat = "###,###,###,##0"
                    End With
                    ' The item's display form decides which lines remain. Given the table order,
                    ' series 1 to 4 are Balance, Additions, Other Payouts and Retiree Payout.
                    ' Deleting from the highest index down means each delete leaves the lower
                    ' indexes unchanged.
                    Dim df As FormDisplay = DisplayManager.FindObjectsForm(ForecasterObject)

                    If Not df.CheckBoxLineRetireePayout.Checked Then CType(.SeriesCollection(4), Excel.Series).Delete()
                    If Not df.CheckBoxLineOtherPayouts.Checked Then CType(.SeriesCollection(3), Excel.Series).Delete()
                    If Not df.CheckBoxLineAdditions.Checked Then CType(.SeriesCollection(2), Excel.Series).Delete()
                    If Not df.CheckBoxLineBalance.Checked Then CType(.SeriesCollection(1), Excel.Series).Delete()

                End With

                ' When ExportGoogleDocsData is set, a flat six-column copy of the data is written
                ' further right, with the item's title and type repeated on every row. Payouts
                ' combine both payout kinds: fields 3 and 4 for type 4, fields 4 and 5 for type 1,
                ' and field 2 for type 5.
                If Globals.ExportGoogleDocsData Then
                    JuxtTo = ExcelChartRow
                    ' After the loop, ColumnCount is one past the chart table's last column, so
                    ' with NumCols 13 the copy starts at column 23.
                    NumCols = ColumnCount + ScaleAddtnl
                    NumSeries = 6
                    ReDim SeriesArray(NumSeries)
                    SeriesArray(0) = "Asset Name"
                    SeriesArray(1) = "Year"
                    SeriesArray(2) = "Payouts"
                    SeriesArray(3) = "Additions"
                    SeriesArray(4) = "Balance"
                    SeriesArray(5) = "Asset Type"

                    TableRow = 0
                    Do
                        If TableRow > 0 Then
                            DataString = Split(ArrayOfRows(TableRow), InString)

                            Select Case GridType
                                Case 4
                                    SeriesArray(1) = DataString(0)
                                    SeriesArray(4) = DataString(5)
                                    SeriesArray(3) = DataString(2)
                                    SeriesArray(2) = Format(CLng(DataString(3)) + CLng(DataString(4)), "")
                                    SeriesArray(0) = ForecasterObject.Title
                                    SeriesArray(5) = ForecasterObject.ObjectType
                                Case 1
                                    SeriesArray(1) = DataString(0)
                                    SeriesArray(4) = DataString(7)
                                    SeriesArray(3) = Format(CLng(DataString(2)) + CLng(DataString(3)), "")
                                    SeriesArray(2) = Format(CLng(DataString(4)) + CLng(DataString(5)), "")
                                    SeriesArray(0) = ForecasterObject.Title
                                    SeriesArray(5) = ForecasterObject.ObjectType
                                Case 5
                                    SeriesArray(1) = DataString(0)
                                    SeriesArray(4) = "0"
                                    SeriesArray(3) = DataString(1)
                                    SeriesArray(2) = Format(CLng(DataString(2)), "")
                                    SeriesArray(0) = ForecasterObject.Title
                                    SeriesArray(5) = ForecasterObject.ObjectType
                                Case 2
                                Case 3
                                Case 6
                            End Select
                        End If
                        For ColumnCount = NumCols To NumCols + NumSeries - 1
                            ' The same header styling clears the "Asset Name" heading, leaving
                            ' this table's corner blank as well.
                            CType(xlsheet.Cells(JuxtTo, ColumnCount), Excel.Range).Value = SeriesArray(ColumnCount - NumCols)
                            If JuxtTo = ExcelChartRow Then
                                If ColumnCount = NumCols Then CType(xlsheet.Cells(JuxtTo, ColumnCount), Excel.Range).Clear()
                                CType(xlsheet.Cells(JuxtTo, ColumnCount), Excel.Range).HorizontalAlignment = Excel.Constants.xlCenter
                                If ColumnCount = NumCols Then
                                    CType(xlsheet.Columns(ColumnCount), Excel.Range).ColumnWidth = 7
                                ElseIf ColumnCount > NumCols Then
                                    CType(xlsheet.Columns(ColumnCount), Excel.Range).ColumnWidth = 12
                                End If
                            End If
                        Next
                        If TableRow = UBound(ArrayOfRows) Then Exit Do
                        JuxtTo += 1
                        TableRow += 1
                        Application.DoEvents()
                    Loop
                End If

            End If

            xlsheet.Range("A2").Select()

            xlsheet = Nothing
        Catch fex As ForecasterException
            Dim msg1 As String
            msg1 = fex.Message
            MyMsgBox(msg1, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch fex2 As ApplicationException
            ExceptionManager.Publish(fex2)
            MyMsgBox("Excel Operation Failed" & ControlChars.NewLine & "WorkSheet=" & WS.Name, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            If ModuleSubRoutines.InDevEnv Then
                MyMsgBox("Excel Operation Failed" & ControlChars.NewLine & "WorkSheet=" & WS.Name & ControlChars.NewLine & ex.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            Else
                MyMsgBox("Excel Operation Failed" & ControlChars.NewLine & "WorkSheet=" & WS.Name, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Colors each slice by its category name. For each point it saves the current label text, then
    ''' switches the label to show the category so the name can be read. It looks that name up in
    ''' myPointName and sets the slice's fill to the color at the same index. Finally it puts the
    ''' saved label text back. A name that matches nothing leaves that slice's color unchanged.
    ''' </summary>
    Private Sub ColorPieSlices(ByVal myChart As Excel.Chart, ByVal myPointName() As String, ByVal myColorIndex() As Integer)
        Dim intI As Integer
        Dim intIndex As Integer
        Dim xlseries As Excel.Series
        Dim xlseriescollection As Excel.SeriesCollection
        Dim xlpoints As Excel.Points
        Dim strPointName As String
        Dim strPointLabel As String

        'Set reference to the series collection.
        xlseriescollection = myChart.SeriesCollection

        'Set a reference to the first series.
        xlseries = myChart.SeriesCollection(1)

        'Select the points collection.
        xlpoints = xlseries.Points

        'Count the number of points in the series.
        intIndex = xlpoints.Count

        'Check if number of points exceeds the number of points to
        'color.
        If intIndex > UBound(myPointName) - LBound(myPointName) + 1 Or _
            intIndex > UBound(myColorIndex) - LBound(myColorIndex) + 1 Then
            'There are more data points than points to color,
            'so exit from this sub.
            Exit Sub
        End If

        With myChart
            'Loop through all the points.
            For intI = 1 To intIndex
                ' A point without a label gets an empty string, so after the name lookup its label
                ' text is set to empty.
                If xlpoints.Item(intI).HasDataLabel Then
                    strPointLabel = xlpoints.Item(intI).DataLabel.Text
                Else
                    strPointLabel = ""
                End If
                xlpoints.Item(intI).ApplyDataLabels(Excel.XlDataLabelsType.xlDataLabelsShowLabel, , True)
                strPointName = xlpoints.Item(intI).DataLabel.Text
                'Compare the point name to the names in the chart
                'data labels.

                For intValueMatch = 0 To intIndex - 1
                    If strPointName = myPointName(intValueMatch) Then
                        xlpoints.Item(intI).Interior.ColorIndex = myColorIndex(intValueMatch)
                        Exit For
                    End If
                    Application.DoEvents()
                Next intValueMatch
                xlpoints.Item(intI).DataLabel.Text = strPointLabel
            Next intI
        End With
    End Sub
    ''' <summary>
    ''' Resets the workbook to the active worksheet by deleting every other worksheet and every
    ''' chart sheet. Alerts are turned off so Excel does not ask to confirm each deletion, and the
    ''' Finally block turns them back on even when a delete fails.
    ''' </summary>
    Public Sub ResetWorkbook()
        Try
            With Me
                ExcelApp.DisplayAlerts = False
                For Each xlSheet As Excel.Worksheet In ExcelWorkBook.Worksheets
                    If xlSheet Is ExcelApp.ActiveSheet() Then
                    Else
                        xlSheet.Delete()
                    End If
                Next xlSheet

                For Each xlChart As Excel.Chart In ExcelWorkBook.Charts
                    xlChart.Delete()
                Next xlChart
            End With
        Finally
            ExcelApp.DisplayAlerts = True
        End Try
    End Sub
    ''' <summary>
    ''' Writes bold headings in A1 and B1, autofits column 1, and gives column 2 a two-decimal
    ''' format before autofitting it. When no sheet is passed, the current sheet is used.
    ''' </summary>
    Public Sub SetupWorksheet(Optional ByVal xlSheet As Excel.Worksheet = Nothing)
        If xlSheet Is Nothing Then
            xlSheet = mWorkSheet
        End If

        Dim Cell As Excel.Range

        Cell = xlSheet.Cells(1, 1)
        Cell.Formula = "AvgQty"
        Cell.Font.Bold = True

        Cell = xlSheet.Cells(1, 2)
        Cell.Formula = "CategoryName"
        Cell.Font.Bold = True

        Cell = xlSheet.Columns(1)
        Cell.AutoFit()

        Cell = xlSheet.Columns(2)
        Cell.NumberFormat = "0.00"
        Cell.AutoFit()
    End Sub
    ''' <summary>
    ''' Builds a 3-D bar chart from the contiguous block around A1 of the given or current sheet,
    ''' with the first row and column supplying labels and the sheet name as title. When no chart is
    ''' passed, a new chart sheet is added. The chart is named after the sheet plus " Chart", and
    ''' that name must fit Excel's 31-character limit for sheet names.
    ''' </summary>
    Public Sub CreateChart(Optional ByVal xlSheet As Excel.Worksheet = Nothing, Optional ByVal xlChart As Excel.Chart = Nothing)
        Dim xlWorkBook As Excel.Workbook = Nothing
        Dim R1 As Excel.Range
        Dim xlChartGroup As Excel.ChartGroup
        Dim xlChartTitle As Excel.ChartTitle

        If xlSheet Is Nothing Then
            xlSheet = mWorkSheet
        End If

        If xlChart Is Nothing Then
            ' Omitting Before and passing the sheet as After places the new chart sheet directly
            ' after that sheet.
            xlChart = ExcelWorkBook.Charts.Add(, xlSheet)
        End If

        R1 = xlSheet.Cells(1, 1)
        xlChart.ChartWizard(Source:=R1.CurrentRegion, Gallery:=Excel.Constants.xl3DBar, PlotBy:=Excel.XlRowCol.xlColumns, _
            CategoryLabels:=1, SeriesLabels:=1, _
            HasLegend:=False, _
            Title:=xlSheet.Name)

        xlChart.Name = xlSheet.Name & " Chart"

        ' A gap width of 20 narrows the space between bars, and VaryByCategories gives each bar
        ' its own color.
        xlChartGroup = xlChart.ChartGroups(1)
        xlChartGroup.GapWidth = 20
        xlChartGroup.VaryByCategories = True

        xlChartTitle = xlChart.ChartTitle
        xlChartTitle.Font.Size = 16
        xlChartTitle.Shadow = True
        xlChartTitle.Border.LineStyle = Excel.Constants.xlSolid
    End Sub
    ''' <summary>
    ''' Picks the grid type and column count for an item's journal. Annuity, account, insurance, ira
    ''' and pension items get a 3-column type 2 table with no chart. Plan results get a 3-column
    ''' type 3 table with the pie chart, and Monte Carlo results a 5-column type 6 table with the
    ''' column chart. Decision-rule results get a 2-column type 7 table with the withdrawal charts.
    ''' Summary, person and params items export nothing.
    ''' </summary>
    Private Sub ExportJournalGrid(ByVal ForecasterObject As PlanItem, ByRef ExcelWorkSheet As Excel.Worksheet)
        Select Case ForecasterObject.ObjectType
            Case "summary"
            Case "annuity", "account", "insurance", "ira", "pension"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.TransactionRecords, 2, 3, 1)
            Case "person"
                Return
            Case "params"
                Return
            Case "planresults"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.TransactionRecords, 3, 3, 1)
            Case "montecarloresults"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.JournalArray, 6, 5, 1)
            Case "decisionrulesresults"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.TransactionRecords, 7, 2, 1)
        End Select
    End Sub
    ''' <summary>
    ''' Picks the results grid. Annuity, account, insurance and ira items use an 8-column type 1
    ''' grid of year-end records, and pension items a 4-column type 5 grid. Plan results use a
    ''' 6-column type 4 grid of calculation results. Monte Carlo and decision-rule results both use
    ''' the 5-column type 6 grid of the journal array. Summary, person and params items export
    ''' nothing.
    ''' </summary>
    Private Sub ExportResultsGrid(ByVal ForecasterObject As PlanItem, ByRef ExcelWorkSheet As Excel.Worksheet)
        With ForecasterObject
            Select Case .ObjectType
                Case "summary"
                    Return

                Case "annuity", "account", "insurance", "ira"
                    ExportResultDisplay(ExcelWorkSheet, ForecasterObject, .YearEndRecords, 1, 8, 1)
                Case "pension"
                    ExportResultDisplay(ExcelWorkSheet, ForecasterObject, .YearEndRecords, 5, 4, 1)
                Case "person"
                    Return

                Case "params"
                    Return

                Case "planresults"
                    ExportResultDisplay(ExcelWorkSheet, ForecasterObject, .CalculationResults, 4, 6, 1)

                Case "montecarloresults"
                    ExportResultDisplay(ExcelWorkSheet, ForecasterObject, .JournalArray, 6, 5, 1)
                Case "decisionrulesresults"
                    ExportResultDisplay(ExcelWorkSheet, ForecasterObject, .JournalArray, 6, 5, 1)

            End Select
        End With
    End Sub

End Class
