''' <summary>
''' Writes plan results into an Excel workbook through COM. It keeps the current sheet and a
''' write position (mRow, mCol) that every export call reads and moves, so calls must run one at
''' a time and in order.
''' </summary>
Friend Class ExcelLateBind
    Dim ExcelGridRow As Integer
    Dim ExcelChartRow As Integer
    ''' <summary>
    ''' These are held as Object, so their members are resolved at run time.
    ''' </summary>
    Dim ExcelApp As Object = Nothing
    Dim ExcelWorkBook As Object = Nothing
    Dim mWorkSheet As Object = Nothing
    Dim mRow As Integer
    Dim mCol As Integer
    Dim mProperCasePlanName As String
    Dim mDesignerFormName As String = Nothing
    Dim R1 As Integer
    Dim C1 As Integer
    Dim R2 As Integer
    Dim C2 As Integer
    Dim FirstOutputRow As Integer = 1
    Dim PrintAreaColumns As Integer
    Dim ChartTop As Integer 'the row at which the print area of the results ends
    ''' <summary>
    ''' This is reset to the first column of each chart data table written.
    ''' </summary>
    Dim ParkCol As Integer = 12
    Private mRetryWorkSheet As Object
    Private mFirstRow As Integer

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
            Return mProperCasePlanName
        End Get
        Set(ByVal Value As String)
            ' Only the first character is upper-cased and the rest is kept, e.g. "smith plan"
            ' becomes "Smith plan". A Nothing or empty value throws.
            mProperCasePlanName = Value.Substring(0, 1).ToUpper & Value.Remove(0, 1)
        End Set
    End Property

    Public Property WorkSheet() As Object
        Get
            Return mWorkSheet
        End Get

        Set(ByVal Value As Object)
            mWorkSheet = Value
        End Set
    End Property

    Public Property Row() As Integer
        Get
            Return Me.mRow
        End Get

        Set(ByVal Value As Integer)
            mRow = Value
        End Set
    End Property

    Public Property Col() As Integer
        Get
            Return Me.mCol
        End Get

        Set(ByVal Value As Integer)
            mCol = Value
        End Set
    End Property

    ''' <summary>
    ''' Outside the development environment Excel stays hidden until this runs. The first sheet
    ''' is activated so it is the one shown.
    ''' </summary>
    Public Sub ShowWorkBook()
        ExcelWorkBook.Sheets(1).activate()
        ExcelApp.Visible = True
    End Sub

    Public Sub ParkSelection()
        'this subroutine finds a cell which can serve as the currenly selected cell after a print
        'without this function, Excel tends to turn the printing cancel off
        ExcelWorkBook.Sheets(1).Activate()
        ExcelWorkBook.Sheets(1).Cells(1, 1).Select()
    End Sub

    ''' <summary>
    ''' Returns a name that no sheet in the workbook has. A name with dots first gets them
    ''' replaced by underscores. Otherwise the last character is replaced by a counter, so
    ''' "Summary" becomes "Summar1", "Plan2" becomes "Plan3" and "Plan9" becomes "Plan10".
    ''' </summary>
    Public Function FixDupSheetNames(ByVal WorkSheetName As String) As String
        Dim ExcelWS As Object
        Dim BoolChanged As Boolean
        Dim Suffix As Char
        Dim Counter As Integer
        Do
            BoolChanged = False
            For Each ExcelWS In ExcelWorkBook.Sheets
                ' Any change forces another full scan, because the new name may match a sheet
                ' that was already passed.
                If String.Equals(CStr(ExcelWS.name), WorkSheetName, StringComparison.CurrentCultureIgnoreCase) Then
                    BoolChanged = True
                    If WorkSheetName.Contains(".") Then
                        WorkSheetName = WorkSheetName.Replace(".", "_")
                    Else
                        'add/increment a suffix
                        Suffix = WorkSheetName.Chars(WorkSheetName.Length - 1)
                        WorkSheetName = WorkSheetName.Remove(WorkSheetName.Length - 1)
                        If Char.IsDigit(Suffix) Then
                            Counter = Convert.ToInt32(Char.GetNumericValue(Suffix))
                            Counter += 1
                        Else
                            Counter = 1
                        End If
                        WorkSheetName += Counter.ToString
                    End If
                End If
            Next
        Loop While BoolChanged
        Return WorkSheetName
    End Function

    Public Sub OpenExcelApplication()
        ' This must run before OpenExcelWorkbook and the other members, all of which use
        ' ExcelApp.
        ExcelApp = New Excel.ApplicationClass()
        If ExcelApp Is Nothing Then
            Throw New Exception("Unable to start Microsoft Excel.")
        End If
    End Sub

    Public Sub OpenExcelWorkbook()
        Dim xlSheet As Object = Nothing
        Dim strMsg As String
        Dim ex As ApplicationException
        Dim e As Exception
        Try
            mWorkSheet = Nothing
            ExcelWorkBook = Nothing
            'determine what type of workbook is being opened and how
            'if neither is the case the application is simply opened and no workbook is set up for use 
            'by this process (other routines then will create the workbook as needed)
            If mDesignerFormName Is Nothing Then
                'create a workbook to put the results onto
                ExcelApp.SheetsInNewWorkbook = 1
                ExcelWorkBook = ExcelApp.Workbooks.Add()
                'rename the first sheet in the workbook
                xlSheet = ExcelWorkBook.Sheets(1)
                ' Keeping the default name "Sheet1" is what lets OpenExcelWorkSheetRetry reuse
                ' this sheet for the first export instead of adding a second one.
                xlSheet.name = "Sheet1"
                mWorkSheet = xlSheet
            Else
                'copy the Excel results template workbook with the name designated by mDesignerFileName and display it
                OpenDesignerWorkbook(mDesignerFormName)
            End If
            ' Outside the development environment Excel stays hidden until ShowWorkBook runs.
            If InDevEnv() Then
                ExcelApp.visible = True
            End If
            ExcelApp.WindowState = Excel.XlWindowState.xlNormal

        Catch ex1 As ForecasterException
            ' Every error here ends in a message box and none reaches the caller.
            ' ForecasterException messages are shown as they are.
            strMsg = ex1.Message
            MyMsgBox(strMsg, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch ex
            ExceptionManager.Publish(ex)
            strMsg = "The open Excel request failed"
            MyMsgBox(strMsg, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch e
            ExceptionManager.Publish(e)
            If InDevEnv() Then
                strMsg = "The open Excel request failed:" & vbNewLine & e.ToString
                MyMsgBox(strMsg, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            Else
                strMsg = "The open Excel request failed"
                MyMsgBox(strMsg, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            End If
        End Try
    End Sub

    Public Function OpenExcelWorkSheet(ByVal WorkSheetName As String) As Object
        'opens a worksheet within the current Excel WorkBook 
        'if there is no current workbook, one is created
        'as a general rule if a designer file defines the sheets it is prosessed here
        'other sheets are created and formated herein using the tempate sheet to obtain formatting
        'if the selected sheet already exists it is simply returned, i.e. it is not cleared or deleted before use

        'this function tries to open the sheet requested except if the workbook already contains a sheet with this name
        ' if this happens this functions calls a supporting function that always succeeds in opening a sheet
        Dim Results As Object = OpenExcelWorkSheetRetry(WorkSheetName, True)
        ' The first attempt runs with Retry on, so any failure, not only a duplicate name,
        ' returns Nothing and leaves the sheet it had chosen in mRetryWorkSheet. The second
        ' attempt reuses that sheet under the new name instead of adding another, and it
        ' reports its own failures in a message box.
        If Results Is Nothing Then
            'duplicate sheet names exist, rename the sheet and try again
            If WorkSheetName = "Plan Outline" Then
                WorkSheetName = "Plan Summary Table"
            End If
            WorkSheetName = FixDupSheetNames(WorkSheetName)
            Results = OpenExcelWorkSheetRetry(WorkSheetName, False)
        End If
        Return Results
    End Function

    Public Function OpenExcelWorkSheetRetry(ByVal WorkSheetName As String, Optional ByVal Retry As Boolean = False) As Object
        'reentrant procedure used to open Excel worksheets but don't try too hard if another sheet has the exact same name
        'reentrant succeds unless another sheet has the exact same name or error
        Dim Cell As Excel.Range
        Dim strMsg As String
        Dim e As Exception
        'Note:  several private members obtain the currently active worksheet for use by all the sheet population functions
        '       this function is used to set or obtain this worksheet
        '       several arguments are passed to this function to determine exactly how the worksheet is set or obtained
        Try
            mWorkSheet = Nothing
            ' This is set only by a failed first attempt, and clearing it here makes it good
            ' for exactly one retry.
            If Not mRetryWorkSheet Is Nothing Then
                'if a previous call to this function failed because a sheet of the same name existed 
                'the action is restarted with mRetryWorkSheet holding the last active worksheet
                mWorkSheet = mRetryWorkSheet
                mRetryWorkSheet = Nothing
            Else
                If Not mDesignerFormName Is Nothing Then
                    'use an already created sheet function if mDesignerFileName specifies a file (DesignerFileName)
                    'NOTE:  the already created worksheet defined by the designer file is named ("Sheet1")
                    mWorkSheet = OpenDesignerWorkSheet(WorkSheetName, "Sheet1")
                    ' Designer copies start writing at row 11 and plain sheets at row 2.
                    ' Everything else on the sheet is placed relative to mFirstRow.
                    mFirstRow = 11

                Else
                    ' Only a workbook made by OpenExcelWorkbook starts with a single sheet
                    ' named "Sheet1". That sheet is reused once; it then carries the new name,
                    ' so later calls add sheets.
                    If (ExcelWorkBook.Worksheets.Count = 1 AndAlso ExcelWorkBook.Sheets(1).Name = "Sheet1") Then
                        'just one sheet exists in this workbook
                        'if the sheet still holds it's default name simply name this sheet
                        'only the first sheet can hold the default name
                        mWorkSheet = ExcelWorkBook.Sheets(1)
                        'set the relative row at which this sheet starts to write data
                        mFirstRow = 2
                    Else
                        'otherwise create a new worksheet to populate
                        mWorkSheet = ExcelWorkBook.Worksheets.Add()
                        mFirstRow = 2
                    End If
                End If
            End If
            ' A missing or empty name becomes "UnNamed" plus the sheet count, e.g. "UnNamed3"
            ' in a three-sheet workbook.
            If WorkSheetName Is Nothing OrElse Len(WorkSheetName) = 0 Then
                WorkSheetName = "UnNamed" & ExcelWorkBook.Worksheets.Count
            Else
                If WorkSheetName = "Plan Outline" Then
                    WorkSheetName = "Plan Summary Table"
                End If
            End If
            ' Excel rejects a sheet name already used in the workbook, so this is the step
            ' that sends a duplicate into the retry path.
            mWorkSheet.Name = WorkSheetName
            mWorkSheet.Activate()
            ' Moving the sheet to the end keeps the sheets in the order they were opened.
            mWorkSheet.Move(After:=ExcelWorkBook.Sheets(ExcelWorkBook.Sheets.Count))
            ' The results grid starts 20 rows below the first row, at row 22 on a plain sheet
            ' or 31 on a designer copy. This leaves room for the chart placed at ChartTop.
            ExcelGridRow = mFirstRow + 20
            mRow = mFirstRow
            mCol = 1
            With mWorkSheet
                Cell = .Cells(mRow, 1)
                Cell.Formula = ProperCasePlanName
                Cell.Font.Bold = True
                Cell.Font.Name = "Arial"
                Cell.Font.Size = 14
                Cell = Nothing
                ' The title sits on mFirstRow. Writing resumes two rows down and one column
                ' in.
                mRow = mRow + 2
                mCol += 1
                ' ChartTop is in points, not rows: the height of row 1 times the next write
                ' row, e.g. 15 points × row 4 = 60 points. It assumes every row above has the
                ' same height as row 1.
                ChartTop = .Cells(1, 1).RowHeight * mRow
                Return mWorkSheet
            End With
        Catch e
            If Retry Then
                ' This holds Nothing if the failure came before a sheet was chosen. The next
                ' call then picks or adds a sheet afresh.
                mRetryWorkSheet = mWorkSheet 'mRetryWorkSheet is set to the last active worksheet - otherwise it would not be set
                Return Nothing 'this will cause a reentrant call to this function to try again with mRetryWorkSheet set
            Else
                ExceptionManager.Publish(e)
                If InDevEnv() Then
                    strMsg = "The open Excel worksheet """ & WorkSheetName & """ failed:" & vbNewLine & e.ToString
                    MyMsgBox(strMsg, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
                Else
                    strMsg = "The open Excel worksheet """ & WorkSheetName & """ failed"
                    MyMsgBox(strMsg, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
                End If
            End If
        End Try
        Return mWorkSheet
    End Function

    Public Sub OpenDesignerWorkbook(ByVal DesignerFile As String)
        'copy the Excel results template workbook with the name designated by DesignerFileName and display it
        Dim cwd As String
        Dim LongPath As String
        Dim LocalPath As String
        Dim destFile As String
        Dim strMsg As String
        Dim e As Exception
        Try
            cwd = Application.StartupPath
            ' When the program runs from a "bin" folder, the designer folder is looked for one
            ' level up.
            If cwd.EndsWith("\bin") Then cwd = cwd.Substring(0, cwd.Length - 4)
            LongPath = cwd & "\designer\" & DesignerFile
            LocalPath = System.IO.Path.GetTempFileName
            ' GetTempFileName creates an empty .tmp file, and the template is copied beside it
            ' under the same name ending in .xls. Any file already there is overwritten. Excel
            ' opens only this copy, never the file in the designer folder.
            destFile = LocalPath.Replace(".tmp", ".xls")
            System.IO.File.Copy(LongPath, destFile, True)
            ExcelApp.Workbooks.Open(destFile)
            ' Workbooks(1) is the copy just opened only if this Excel instance had no other
            ' workbook open.
            ExcelWorkBook = ExcelApp.Workbooks(1)
        Catch e
            ' Failures are shown in a message box and not rethrown, so ExcelWorkBook can stay
            ' Nothing for later calls.
            ExceptionManager.Publish(e)
            If InDevEnv() Then
                strMsg = "The open of Excel workbook """ & DesignerFile & """ failed:" & vbNewLine & e.ToString
                MyMsgBox(strMsg, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            Else
                strMsg = "The open of Excel workbook """ & DesignerFile & """ failed"
                MyMsgBox(strMsg, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when no sheet is named DesignerSheetName. The caller then fails on the
    ''' name assignment and takes its retry or error path.
    ''' </summary>
    Public Function OpenDesignerWorkSheet(ByVal WorkSheetName As String, ByVal DesignerSheetName As String) As Object
        'opens a worksheet from a designer template named DesignerFileName 
        'The designer template file is assumed to be loaded into the current workbook as Workbook(1)
        'this tempplate file is normally hidden
        'To open a worksheet from the designer template, the  sheet named "DesignerSheetName" is copied to a sheet named WorkSheetName
        'if a sheet named WorkSheetName already exists a new, unique name should be supplied
        Dim xlSheet As Object
        Dim sheet As Object
        For Each sheet In ExcelWorkBook.Worksheets
            If sheet.name = DesignerSheetName Then
                'find and copy the preformatted sheet from the designer workbook
                sheet.Copy(After:=ExcelWorkBook.Sheets(ExcelWorkBook.Sheets.Count))
                xlSheet = ExcelWorkBook.Sheets(ExcelWorkBook.Sheets.Count)
                Return xlSheet
            End If
        Next
    End Function

    Public Sub HideDesignerWorkSheet(Optional ByVal DesignerSheetName As String = "Sheet1")
        'find and hide the worksheet DesignerSheetName in the current designer file (workbook(1))
        Dim sheet As Object
        For Each sheet In ExcelWorkBook.Worksheets
            If sheet.name = DesignerSheetName Then
                ' A very hidden sheet cannot be unhidden from Excel's own menus. It is still
                ' found by the loops here and can still be copied by OpenDesignerWorkSheet.
                sheet.Visible = Excel.XlSheetVisibility.xlSheetVeryHidden
                Exit For
            End If
        Next
    End Sub

    Public Sub CloseExcelWorksheet()
        mWorkSheet = Nothing
    End Sub

    ''' <summary>
    ''' Writes a heading and an Item/Value table for ForecasterObject at the current row and
    ''' column, then restores mCol. A sheet is opened first if none is current.
    ''' </summary>
    Public Sub ExportObjectData(ByVal SelectionIndex As Integer, ByVal ForecasterObject As PlanItem, ByVal SheetTitle As String, ByVal DataHeading As String)
        Dim ColWidth() As Integer = {25, 25}
        Dim TextSize As Integer
        Dim CurrentCol As Integer
        Dim Cell As Excel.Range

        If mWorkSheet Is Nothing Then
            OpenExcelWorkSheet(SheetTitle)
        End If
        ' Instruction objects get a 10-point heading with no blank row above it. Other objects
        ' get a 12-point heading after one blank row.
        If objectRoutines.IsInstructionObject(ForecasterObject) Then
            TextSize = 10
        Else
            TextSize = 12
            mRow += 1
        End If
        CurrentCol = mCol

        'Write graphics caption Data items
        With mWorkSheet
            Cell = .Cells(mRow, mCol)
            Cell.Value = DataHeading
            Cell.HorizontalAlignment = Excel.Constants.xlGeneral
            Cell.Font.Bold = True
            Cell.Font.Name = "Arial"
            Cell.Font.Size = TextSize
            Cell = Nothing
        End With

        mRow += 1
        'Write table Data items
        R1 = mRow
        ' R1 and C1 mark the header row. R2 and C2 are whatever the last WriteToCells call
        ' left, so rows written after the header fall inside the formatted block only if they
        ' were written through WriteToCells.
        C1 = mCol
        WriteToCells("  Item  ", "  Value  ")
        ForecasterObject.PopulateExcelWorkSheet()
        FormatTable(ForecasterObject, R1, C1, R2, C2, ColWidth)

        If SelectionIndex = 7 Then
            'every line of this object which holds an object, such as an instruction will have many associated
            'items that must be writen by the "populate with instructions sub
            ExportManager.PopulateWorkSheetFromInstructions(ForecasterObject)
        End If
        mCol = CurrentCol
    End Sub

    ''' <summary>
    ''' The bitmap passes through the Windows clipboard, so whatever the user had copied is
    ''' replaced. The picture lands two rows below where OpenExcelWorkSheet left the cursor, one
    ''' column to its right.
    ''' </summary>
    Public Sub PasteTreeGraph(ByRef TreeBitmap As System.Drawing.Bitmap)
        'used to paste Tree model graph image on the Tree Graph Worksheet
        WorkSheet = OpenExcelWorkSheet("Tree Graph")
        Row += 2
        With WorkSheet
            .Cells(Row, Col + 1).Select()
        End With
        Clipboard.SetDataObject(TreeBitmap)
        WorkSheet.paste()
        ' This clears mWorkSheet, so the next export opens a new sheet.
        CloseExcelWorksheet()
    End Sub

    ''' <summary>
    ''' Formats the block from R1 to R2 and C1 to C2. Row R1 becomes a coloured heading, the
    ''' rest a coloured body, with thin borders around and between all cells. The colour indexes
    ''' depend on whether the object is an instruction and whether it is ignored.
    ''' </summary>
    Public Sub FormatTable(ByVal ForecasterObject As PlanItem, ByVal R1 As Integer, ByVal C1 As Integer, ByVal R2 As Integer, ByVal C2 As Integer, Optional ByVal ColWidth() As Integer = Nothing)
        Dim ColTitleColor As Integer
        Dim RowTitleColor As Integer
        Dim Col As Integer
        Dim CW As Integer
        If objectRoutines.IsInstructionObject(ForecasterObject) = True Then
            If ForecasterObject.IgnoreNow = True Then
                'ignore
                ColTitleColor = 48
                RowTitleColor = 40
            Else
                'active
                ColTitleColor = 48
                RowTitleColor = 15
            End If
        Else
            ColTitleColor = 53
            RowTitleColor = 36
        End If
        ' ColumnWidth applies to whole columns, so it also changes any other table sharing
        ' these columns.
        For Col = C1 To C2
            CW = Col - C1
            With mWorkSheet.Range(mWorkSheet.cells(R1, Col), mWorkSheet.cells(R2, Col))
                If ColWidth Is Nothing Then
                    .ColumnWidth = 30
                    .HorizontalAlignment = Excel.Constants.xlCenter
                Else
                    If CW < ColWidth.Length Then
                        'widths above 1000 mark a column that is not centered
                        If ColWidth(CW) > 1000 Then
                            .ColumnWidth = ColWidth(CW) - 1000
                            .HorizontalAlignment = Excel.Constants.xlGeneral
                        Else
                            .ColumnWidth = ColWidth(CW)
                            .HorizontalAlignment = Excel.Constants.xlCenter
                        End If
                    Else
                        .ColumnWidth = 30
                        .HorizontalAlignment = Excel.Constants.xlCenter
                    End If
                End If
                .VerticalAlignment = Excel.Constants.xlCenter
            End With
        Next
        With mWorkSheet.Range(mWorkSheet.cells(R1, C1), mWorkSheet.cells(R1, C2))
            .HorizontalAlignment = Excel.Constants.xlCenter
            .Interior.ColorIndex = ColTitleColor
            .Interior.Pattern = Excel.Constants.xlSolid
            .Font.ColorIndex = 2
            .Font.Bold = True
            .Font.Size = 10
            .wraptext = True
        End With
        With mWorkSheet.Range(mWorkSheet.cells(R1 + 1, C1), mWorkSheet.cells(R2, C2))
            .Interior.ColorIndex = RowTitleColor
            .Interior.Pattern = Excel.Constants.xlSolid
            .wraptext = True
        End With
        With mWorkSheet.Range(mWorkSheet.cells(R1, C1), mWorkSheet.cells(R2, C2))
            With .Borders(Excel.XlBordersIndex.xlEdgeLeft)
                .LineStyle = Excel.XlLineStyle.xlContinuous
                .Weight = Excel.XlBorderWeight.xlThin
                .ColorIndex = Excel.Constants.xlAutomatic
            End With
            With .Borders(Excel.XlBordersIndex.xlEdgeRight)
                .LineStyle = Excel.XlLineStyle.xlContinuous
                .Weight = Excel.XlBorderWeight.xlThin
                .ColorIndex = Excel.Constants.xlAutomatic
            End With
            With .Borders(Excel.XlBordersIndex.xlEdgeTop)
                .LineStyle = Excel.XlLineStyle.xlContinuous
                .Weight = Excel.XlBorderWeight.xlThin
                .ColorIndex = Excel.Constants.xlAutomatic
            End With
            With .Borders(Excel.XlBordersIndex.xlEdgeBottom)
                .LineStyle = Excel.XlLineStyle.xlContinuous
                .Weight = Excel.XlBorderWeight.xlThin
                .ColorIndex = Excel.Constants.xlAutomatic
            End With
            With .Borders(Excel.XlBordersIndex.xlInsideHorizontal)
                .LineStyle = Excel.XlLineStyle.xlContinuous
                .Weight = Excel.XlBorderWeight.xlThin
                .ColorIndex = Excel.Constants.xlAutomatic
            End With
            With .Borders(Excel.XlBordersIndex.xlInsideVertical)
                .LineStyle = Excel.XlLineStyle.xlContinuous
                .Weight = Excel.XlBorderWeight.xlThin
                .ColorIndex = Excel.Constants.xlAutomatic
            End With
        End With
    End Sub

    ''' <summary>
    ''' Each token that is not Nothing goes to column mCol plus its position minus one, and then
    ''' mRow moves down one. A Nothing token leaves its cell untouched but keeps later tokens in
    ''' place: with mCol 2, ("A", Nothing, "C") writes columns 2 and 4 and sets C2 to 4. R2 ends
    ''' as the row just written and C2 as the last column written, which FormatTable uses later.
    ''' If every token is Nothing, C2 keeps its earlier value.
    ''' </summary>
    Public Sub WriteToCells(Optional ByVal Token1 As String = Nothing, Optional ByVal Token2 As String = Nothing, Optional ByVal Token3 As String = Nothing, Optional ByVal Token4 As String = Nothing, Optional ByVal Token5 As String = Nothing, Optional ByVal Token6 As String = Nothing, Optional ByVal Token7 As String = Nothing, Optional ByVal Token8 As String = Nothing, Optional ByVal Token9 As String = Nothing, Optional ByVal Token10 As String = Nothing, Optional ByVal Token11 As String = Nothing, Optional ByVal Token12 As String = Nothing, Optional ByVal Token13 As String = Nothing)
        'this subroutine is flexible in that it accepts up to 13 numbers of any type - they are written as strings
        R2 = Me.mRow
        If Not Token1 Is Nothing Then
            mWorkSheet.Cells(Me.mRow, Me.mCol + 0).Value = FormatToken(Token1)
            Me.C2 = Me.mCol + 0
        End If
        If Not Token2 Is Nothing Then
            mWorkSheet.Cells(mRow, Me.mCol + 1).Value = FormatToken(Token2)
            Me.C2 = Me.mCol + 1
        End If
        If Not Token3 Is Nothing Then
            mWorkSheet.Cells(Me.mRow, Me.mCol + 2).Value = FormatToken(Token3)
            Me.C2 = Me.mCol + 2
        End If
        If Not Token4 Is Nothing Then
            mWorkSheet.Cells(Me.mRow, Me.mCol + 3).Value = FormatToken(Token4)
            Me.C2 = Me.mCol + 3
        End If
        If Not Token5 Is Nothing Then
            mWorkSheet.Cells(Me.mRow, Me.mCol + 4).Value = FormatToken(Token5)
            Me.C2 = Me.mCol + 4
        End If
        If Not Token6 Is Nothing Then
            mWorkSheet.Cells(Me.mRow, Me.mCol + 5).Value = FormatToken(Token6)
            Me.C2 = Me.mCol + 5
        End If
        If Not Token7 Is Nothing Then
            mWorkSheet.Cells(Me.mRow, Me.mCol + 6).Value = FormatToken(Token7)
            Me.C2 = Me.mCol + 6
        End If
        If Not Token8 Is Nothing Then
            mWorkSheet.Cells(Me.mRow, Me.mCol + 7).Value = FormatToken(Token8)
            Me.C2 = Me.mCol + 7
        End If
        If Not Token9 Is Nothing Then
            mWorkSheet.Cells(Me.mRow, Me.mCol + 8).Value = FormatToken(Token9)
            Me.C2 = Me.mCol + 8
        End If
        If Not Token10 Is Nothing Then
            mWorkSheet.Cells(Me.mRow, Me.mCol + 9).Value = FormatToken(Token10)
            Me.C2 = Me.mCol + 9
        End If
        If Not Token11 Is Nothing Then
            mWorkSheet.Cells(Me.mRow, Me.mCol + 10).Value = FormatToken(Token11)
            Me.C2 = Me.mCol + 10
        End If
        If Not Token12 Is Nothing Then
            mWorkSheet.Cells(Me.mRow, Me.mCol + 11).Value = FormatToken(Token12)
            Me.C2 = Me.mCol + 11
        End If
        If Not Token13 Is Nothing Then
            mWorkSheet.Cells(Me.mRow, Me.mCol + 12).Value = FormatToken(Token13)
            Me.C2 = Me.mCol + 12
        End If
        Me.mRow = Me.mRow + 1
        ' DoEvents lets the form repaint during long exports, but it also lets other events
        ' run in the middle of one.
        Application.DoEvents()
    End Sub

    Public Function FormatToken(ByVal Token As String) As String
        ' The apostrophe makes Excel store "True" as text rather than as a Boolean. Only this
        ' exact spelling is prefixed.
        If Token = "True" Then
            Return "'True"
        Else
            ' Only carriage-return line-feed pairs are replaced. Token must not be Nothing.
            Token = Token.Replace(vbNewLine, " ")
            Return Token
        End If
    End Function

    ''' <summary>
    ''' Selection 2 adds a "Withdrawal Accounting" sheet and Selection 3 a sheet named
    ''' SheetTitle2. Any other value writes only the first grid.
    ''' </summary>
    Public Sub ExportSelectedResultsDisplay(ByVal Selection As Integer, ByVal ForecasterObject As PlanItem, ByVal GridTitle1 As String, ByVal GridTitle2 As String, ByVal SheetTitle1 As String, ByVal SheetTitle2 As String)
        OpenExcelWorkSheet(SheetTitle1)
        PrintAreaColumns = 0
        ' OpenExcelWorkSheet has just reset ExcelGridRow for this sheet.
        mRow = ExcelGridRow
        mCol = 1
        'determine what type of results are being displayed.  
        With mWorkSheet.Cells(mRow, mCol)
            .Value = GridTitle1
            .HorizontalAlignment = Excel.Constants.xlGeneral
            .Font.Bold = True
            .Font.Name = "Arial"
            .Font.Size = 12
        End With
        mRow += 1
        ExportResultsGrid(ForecasterObject, mWorkSheet)
        If Selection = 2 Then 'if only the withdrawal accounting is wanted - not the summary table then get them  - Skip this if only the summary table is wanted
            ' This replaces whatever SheetTitle2 was passed in.
            SheetTitle2 = "Withdrawal Accounting"
            OpenExcelWorkSheet(SheetTitle2)
            PrintAreaColumns = 0
            ' For example, 22 × 2 − 9 = row 35 on a plain sheet, or 31 × 2 − 9 = row 53 on a
            ' designer copy.
            mRow = ExcelGridRow * 2 - 9
            mCol = 1
            With mWorkSheet.Cells(mRow, mCol)
                .Value = GridTitle2
                .HorizontalAlignment = Excel.Constants.xlGeneral
                .Font.Bold = True  'Formats the label associated with this table
                .Font.Name = "Arial"
                .Font.Size = 12
            End With
            mRow += 1
            ExportJournalGrid(ForecasterObject, mWorkSheet)
        End If
        If Selection = 3 Then 'Worksheets for the bottom part of the monte carlo comparison withdrawal method display options.
            'Summary table = PlanResults object in program
            OpenExcelWorkSheet(SheetTitle2)
            PrintAreaColumns = 0
            If ForecasterObject.ObjectType = "planresults" Then
                mRow = ExcelGridRow
            Else
                ' OpenExcelWorkSheet has just reset mRow, so this lands at mFirstRow + 4.
                mRow += 2
            End If
            mCol = 1
            With mWorkSheet.Cells(mRow, mCol)
                .Value = GridTitle2
                .HorizontalAlignment = Excel.Constants.xlGeneral
                .Font.Bold = True
                .Font.Name = "Arial"
                .Font.Size = 12
            End With
            mRow += 1
            ExportJournalGrid(ForecasterObject, mWorkSheet)
            mCol = 1
        End If
    End Sub

    ''' <summary>
    ''' Builds a line chart at LineChartTop, given in points, and a four-column table of year
    ''' and 90th, 50th and 10th percentile values starting one row below TableFirstRow at
    ''' TableFirstCol. Element 0 of ArrayOfSeriesData is the heading row and is replaced by
    ''' fixed labels. Every later element must hold at least four tab-separated fields, or the
    ''' error handler shows a message; an empty array ends there too.
    ''' </summary>
    Public Sub ExportWithdrawalRuleDisplays(ByVal ArrayOfSeriesData() As String, ByVal WS As Excel.Worksheet, ByVal ChartTitle As String, ByVal LineChartTop As Integer, ByVal TableFirstRow As Integer, ByVal TableFirstCol As Integer)
        Dim RowData() As String
        Dim R1 As Integer 'the row location of the 1st row 
        Dim R2 As Integer 'row location of the current line
        Dim TC As Integer 'the column locaiton of the 1st column
        Dim C1 As Integer ' Column location of first table column
        Dim NumberOfTableColumns As Integer 'speciifies the number of colums of the data table
        Dim C2 As Integer 'column location of the current column
        Dim oChart As Excel.Chart
        Dim oChartObject As Excel.ChartObject = Nothing
        Dim objseries As Excel.Series
        Dim NumberOfSeries As Integer  'Integer - Number of rows to be transferred - Recognizes that the array holds object arrays, one per row.
        Dim Percentile90Name As String = "90th Percentile"
        Dim MedianName As String = "Median Value"
        Dim Percentile10Name As String = "10th Percentile"
        Dim ArraySeriesName As String
        Dim NumberOfPoints As Integer

        Try
            With WS
                R1 = LineChartTop
                R2 = R1 + 190

                If oChartObject Is Nothing Then
                    Dim oChartobjects As Excel.ChartObjects = .ChartObjects
                    ' oChartObject is always Nothing at this point, so each call adds a new
                    ' chart 6 by 2.5 inches.
                    oChartObject = oChartobjects.Add(Left:=ExcelApp.InchesToPoints(0), Top:=R1, Width:=ExcelApp.InchesToPoints(6), Height:=ExcelApp.InchesToPoints(2.5))
                End If
                oChart = oChartObject.Chart

                'Now to build the actual table, the first line is the summary table which holds the labels  
                RowData = Split(ArrayOfSeriesData(0), vbTab)

                NumberOfSeries = RowData.Length - 1 ' minus 1 to get rid of the vbtab ending text delim 
                Me.ExcelChartRow = TableFirstRow + 1  'Me.ExcelGridRow is the last row of the summary table.
                R1 = Me.ExcelChartRow
                TC = TableFirstCol
                ParkCol = TC 'Records this point so the activecell can park here and not move around.

                NumberOfTableColumns = 4 'the year and the 90, 50, and 10 percentile results
                C1 = TC
                C2 = TC + NumberOfTableColumns - 1
                Dim TempStringArray(NumberOfTableColumns) As String ' was .cprow from the summary table called a cell field array.
                TempStringArray(0) = "Year"
                TempStringArray(1) = Percentile90Name
                TempStringArray(2) = MedianName
                TempStringArray(3) = Percentile10Name

                Dim Counter As Integer = 0
                Do          'adding one to get away from the name of the series 
                    If Counter > 0 Then ' if where ready to pass data from the data arrays 
                        RowData = Split(ArrayOfSeriesData(Counter), vbTab) 'if past the first series and 
                        TempStringArray(0) = RowData(0)
                        TempStringArray(1) = RowData(1)
                        TempStringArray(2) = RowData(2)
                        TempStringArray(3) = RowData(3)
                    End If  ' if were ready to pass data from the data arrays
                    Dim C As Integer

                    For C = TC To TC + NumberOfTableColumns - 1

                        .Cells(Me.ExcelChartRow, C).Value = TempStringArray(C - TC)
                        If Me.ExcelChartRow = R1 Then 'happens on the first row of the table 
                            ' Clearing the top-left cell leaves the corner blank, so Excel
                            ' takes the first column as category labels and the heading row as
                            ' series names.
                            If C = TC Then
                                .Cells(Me.ExcelChartRow, C).Clear()
                            End If
                            .Cells(Me.ExcelChartRow, C).HorizontalAlignment = Excel.Constants.xlCenter
                            If C = TC Then
                                .Columns(C).ColumnWidth = 7
                            ElseIf C > TC Then
                                .Columns(C).ColumnWidth = 12
                            End If
                        End If
                    Next C
                    ' With a single element only the heading row is written.
                    If Counter = UBound(ArrayOfSeriesData) Then ' if we are at the end of the line counter should equal ubound of data arrays 
                        Exit Do
                    End If   'if we are at the bottom of the arrays 
                    Me.ExcelChartRow = Me.ExcelChartRow + 1 ' go onto the next line 
                    Counter = Counter + 1 ' add to counter so we can rotate through the data arrays
                    Application.DoEvents()
                Loop
                'Screen formatting should have gotten done here, then the chart will be built 
                NumberOfPoints = Me.ExcelChartRow - R1

                'Chart the data held in the Data Table within the worksheet  
                .Range("A1").Select()
                ' The range runs from the last table row back up to the heading row; Excel
                ' accepts the two corners in either order.
                oChart.SetSourceData(Source:=WS.Range(WS.Cells(Me.ExcelChartRow, TC), WS.Cells(R1, TC + NumberOfTableColumns - 1)))
                With oChart
                    .ChartType = Excel.XlChartType.xlLine
                    .PlotBy = Excel.XlRowCol.xlColumns
                    .ChartArea.Interior.ColorIndex = 24
                    .PlotArea.Interior.ColorIndex = 2
                    .PlotArea.Border.ColorIndex = 2
                    .PlotArea.Border.Weight = Excel.XlBorderWeight.xlThin
                    .PlotArea.Border.LineStyle = Excel.Constants.xlNone

                    For Each objseries In .SeriesCollection
                        ArraySeriesName = objseries.Name
                        ' Series names come from the heading cells, so the colours apply only
                        ' while those cells hold the three name variables unchanged.
                        Select Case ArraySeriesName
                            Case Percentile90Name
                                objseries.Border.ColorIndex = 4
                                objseries.Border.Weight = Excel.XlBorderWeight.xlMedium
                            Case MedianName
                                objseries.Border.ColorIndex = 5
                                objseries.Border.Weight = Excel.XlBorderWeight.xlThick
                            Case Percentile10Name
                                objseries.Border.ColorIndex = 3
                                objseries.Border.Weight = Excel.XlBorderWeight.xlMedium
                        End Select
                        Application.DoEvents()
                    Next objseries

                    .HasTitle = True
                    .HasLegend = False    ' Prevents series names from being inserted into the heading
                    .ChartTitle.Characters.Text = ChartTitle
                    .ChartTitle.Characters.Font.Size = 12

                    Dim objAxisY As Excel.Axis
                    objAxisY = .Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
                    If NumberOfPoints >= 9 Then
                        'points
                        objAxisY.DisplayUnit = Excel.XlDisplayUnit.xlThousands
                        objAxisY.HasDisplayUnitLabel = True
                        With objAxisY.DisplayUnitLabel
                            .Caption = "Thousands"
                        End With
                    End If

                    objAxisY.HasMajorGridlines = False
                    objAxisY.TickLabels.NumberFormat = "###,###,###,##0"
                    objAxisY = Nothing
                End With
                .Range("A1").Select()
            End With

        Catch myException As ForecasterException
            Dim strMsg As String = myException.Message
            MyMsgBox(strMsg, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch myException As ApplicationException
            ExceptionManager.Publish(myException)
            MyMsgBox("Excel Operation Failed" & vbNewLine & "WorkSheet=" & WS.Name, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch myException As Exception
            ExceptionManager.Publish(myException)
            If InDevEnv() Then
                MyMsgBox("Excel Operation Failed" & vbNewLine & "WorkSheet=" & WS.Name & vbNewLine & myException.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            Else
                MyMsgBox("Excel Operation Failed" & vbNewLine & "WorkSheet=" & WS.Name, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes ArrayOfRows as a table at mRow over GridColumns columns starting at mCol, formats
    ''' it by GridType and sets the print area. It then builds the chart for that type beside
    ''' the table. Each element is one tab-separated row, and element 0 is the heading.
    ''' </summary>
    Public Sub ExportResultDisplay(ByVal WS As Object, ByVal ForecasterObject As PlanItem, ByVal ArrayOfRows() As String, ByVal GridType As Integer, ByVal GridColumns As Integer, ByVal LabelLines As Integer)

        Dim RowData() As String 'A string array based on the transaction record passed to this procedure
        Dim ColumnHeadings() As String 'the values of one line of the chart data table
        Dim R1 As Integer ' First row of data table 
        Dim R2 As Integer 'R2 is the row location of the current line
        Dim CC As Integer 'First column of table.
        Dim C As Integer 'column location of the current column
        Dim C2 As Integer 'column location of the current column for writing table
        Dim Y As Integer
        Dim TC As Integer 'first column of the chart data table
        Dim ChartRow As Integer 'row location of the current line of the chart data table
        Dim NumberOfPoints As Integer
        Dim oChart As Object
        Dim ChartObject As Object = Nothing
        Dim CI As Integer
        Dim LocalObjectFormNeeded As FormDisplay
        Dim Series As Object
        Try
            CC = mCol - 1 'Note that the mcol should be set outside of here. 
            ' For example, mCol 1 and GridColumns 8 give columns 1 to 8 and PrintAreaColumns
            ' 8.
            C2 = CC + GridColumns
            PrintAreaColumns = C2 'Seting this for printing area border settings - The C2 must become the last column in the table.

            R2 = mRow
            R1 = R2
            Y = 0
            Do 'outer Do is reading/writing a line or row
                RowData = Split(ArrayOfRows(Y), vbTab)
                Dim X As Integer = 0
                For C = mCol To C2 'Inner "For loop" is writing ColumnData to each cell on that row.
                    ' A row with fewer fields leaves its remaining cells untouched, and fields
                    ' past GridColumns are dropped.
                    If X <= UBound(RowData) Then 'If the number of cells in the row is less... 
                        WS.cells(R2, C).Value = RowData(X)
                        ' For grid types 2 and 3 the third column is indented by two spaces.
                        If (GridType = 3 Or GridType = 2) And (X + 1) = 3 Then
                            WS.cells(R2, C).Value = "  " & WS.cells(R2, C).Value
                        End If
                    End If

                    X = X + 1
                Next C
                If Y = UBound(ArrayOfRows) Then
                    Exit Do
                End If
                R2 = R2 + 1
                Y = Y + 1
                Application.DoEvents()
            Loop

            ' Format the table according to the type of grid
            'Column widths above 1000 are not centered - Invest, Journal, Cashflows, PV of Cashflows are displayed with 9
            Dim CWGrid1() As Integer = {7, 1011, 1011, 1011, 1011, 1011, 1011, 1011}
            Dim CWGrid5() As Integer = {7, 1011, 1011, 1011}
            Dim CWGrid2() As Integer = {7, 1010, 1075}
            Dim CWGrid4() As Integer = {7, 11, 11, 11, 11, 11, 11, 11}
            Dim CWGrid3() As Integer = {7, 14, 1064}
            Dim CWGrid6() As Integer = {14, 14, 10, 24, 14}
            Dim CWGrid7() As Integer = {1062, 13}
            Select Case GridType
                Case 1
                    FormatTable(ForecasterObject, R1, CC + 1, R2, PrintAreaColumns, CWGrid1)
                Case 5
                    FormatTable(ForecasterObject, R1, CC + 1, R2, PrintAreaColumns, CWGrid5)
                Case 2
                    FormatTable(ForecasterObject, R1, CC + 1, R2, PrintAreaColumns, CWGrid2)
                Case 4
                    FormatTable(ForecasterObject, R1, CC + 1, R2, PrintAreaColumns, CWGrid4)
                Case 3
                    FormatTable(ForecasterObject, R1, CC + 1, R2, PrintAreaColumns, CWGrid3)
                Case 6
                    FormatTable(ForecasterObject, R1, CC + 1, R2, PrintAreaColumns, CWGrid6)
                Case 7
                    FormatTable(ForecasterObject, R1, CC + 1, R2, PrintAreaColumns, CWGrid7)
            End Select

            'Set the print area for printing here then move back to the summary chart location 
            '//////////////////////////////Chart Coding for Figure #5///////////////////////////////////////////////////
            ' used for all 4 pages of the print area. 
            WS.PageSetup.PrintArea = WS.Range(WS.Cells(1, 1), WS.Cells(R2, PrintAreaColumns)).Address

            ' The print area set above already covers this table, so type 2 exports the table
            ' without a chart.
            If GridType = 2 Then   'Retirement Accumulation
                Return   'Used to quit the sub before building a chart.
            End If
            ' GridType 7 = withdrawal accounting
            If GridType = 7 Then
                ' Type 7 draws two withdrawal-rule charts instead. The first table goes at
                ' PrintAreaColumns + 5 and the second 9 columns further on (four table columns
                ' plus the same gap), with the charts 190 points apart.
                Dim ChartTitle As String = "Yearly Net Living Expense Funding In Current Dollars"
                Dim LineChartTop As Integer = ChartTop
                Dim TableFirstRow As Integer = ExcelGridRow + 1
                Dim TableFirstCol As Integer = PrintAreaColumns + 5 'used to be mcol_2 at the start of the table + 5
                ExportWithdrawalRuleDisplays(DisplayManager.WithdrawalRulesArray2, WS, ChartTitle, LineChartTop, TableFirstRow, TableFirstCol)
                ChartTitle = "Yearly Portfolio Values In Current Dollars"
                LineChartTop = ChartTop + 190
                TableFirstRow = ExcelGridRow + 1
                TableFirstCol = TableFirstCol + 4 + 5  'because of the data from the last table.
                ExportWithdrawalRuleDisplays(DisplayManager.WithdrawalRulesArray3, WS, ChartTitle, LineChartTop, TableFirstRow, TableFirstCol)
                Exit Sub
            End If

            ' A chart is added only when the sheet has none. If one exists, ChartObject stays
            ' Nothing and the next line throws into the handler, so each sheet carries one
            ' chart from here.
            If (WS.ChartObjects.Count = 0) Then  'Only designed for the selected results (and the current chart). Not the other things
                If GridType = 6 Then
                    ' Type 6 gets a chart 3 inches tall; the others get 2.5 inches.
                    ChartObject = WS.ChartObjects.Add(Left:=ExcelApp.InchesToPoints(0), Top:=ChartTop, Width:=ExcelApp.InchesToPoints(6), Height:=ExcelApp.InchesToPoints(3))
                Else
                    ChartObject = WS.ChartObjects.Add(Left:=ExcelApp.InchesToPoints(0), Top:=ChartTop, Width:=ExcelApp.InchesToPoints(6), Height:=ExcelApp.InchesToPoints(2.5))
                End If
            End If

            oChart = ChartObject.Chart

            Me.ExcelChartRow = Me.ExcelGridRow + 1  'Me.ExcelGridRow is the last row of the summary table.
            ChartRow = Me.ExcelChartRow
            ' The chart data table starts four empty columns to the right of the results table
            ' and one row below ExcelGridRow, e.g. column 13 for an 8-column table.
            TC = PrintAreaColumns + 5
            ParkCol = TC   'Records this point so the activecell can park here and not move around.
            'The below if contitionals are for the redesign of the Graphics data collection tables.
            If GridType = 3 Then
                'The following code is used to WRITE THE PIE CHART
                Dim NumberOfMeaningfulValues As Integer = 0
                For Y = 0 To Globals.PieChartData.GetUpperBound(0) 'Of data row values
                    ' Only positive values become slices. Zero or negative values are left out
                    ' of both the chart and its data.
                    If Globals.PieChartData(Y).DataPointValue > Decimal.Zero Then NumberOfMeaningfulValues += 1
                Next Y
                ' VB array bounds are upper bounds, so these arrays each hold one spare slot.
                Dim RowDataLegend(NumberOfMeaningfulValues) As String
                Dim RowDataValue(NumberOfMeaningfulValues) As String
                Dim RowDataColor(NumberOfMeaningfulValues) As Integer
                Dim NumberOfSlices As Integer = 0
                For Y = 0 To Globals.PieChartData.GetUpperBound(0)
                    If Globals.PieChartData(Y).DataPointValue > Decimal.Zero Then
                        RowDataLegend(NumberOfSlices) = "$" & Format(Globals.PieChartData(Y).DataPointValue, "###,###,###,##0") & "  " & Globals.PieChartData(Y).DataPointLegend
                        RowDataValue(NumberOfSlices) = Format(Globals.PieChartData(Y).DataPointValue, "###,###,###,##0")
                        RowDataColor(NumberOfSlices) = Globals.PieChartData(Y).DataPointExcelColor
                        NumberOfSlices += 1
                    End If
                Next
                If NumberOfSlices < 1 Then
                    ' With nothing to chart, a notice is written about halfway down to the
                    ' chart data row and no chart source is set.
                    WS.Cells((ChartRow / 2), 2).Value = "No Valid Numbers To Graph"
                    WS.Cells((ChartRow / 2), 2).Font.FontStyle = "Bold"
                Else
                    ' Row ChartRow holds one legend per slice (a "$" value plus its label) and
                    ' ChartRow + 1 the matching values, one column per slice. That is why the
                    ' chart plots by rows.
                    WS.Cells(ChartRow - 1, TC).Value = "Chart Data Range"
                    For CI = 0 To NumberOfSlices - 1
                        WS.Cells(ChartRow, TC + CI).Value = RowDataLegend(CI)    'This row on the excel sheet hold the chart data for the pie chart.
                        WS.Cells(ChartRow + 1, TC + CI).Value = RowDataValue(CI) 'And this row holds the values that will be charted.
                        WS.Columns(TC + CI).ColumnWidth = 20
                    Next
                    oChart.SetSourceData(Source:=WS.Range(WS.Cells(ChartRow, TC), WS.Cells((ChartRow + 1), (TC + NumberOfSlices - 1))))

                    oChart.ChartType = Excel.XlChartType.xlPie
                    oChart.ChartArea.Interior.ColorIndex = 24  'Appropriate shade of light blue.  Used for labels and for the border of the new chart.
                    oChart.PlotArea.Interior.ColorIndex = 24
                    oChart.PlotArea.Border.ColorIndex = 2 'No colored border on the bubble chart area.
                    oChart.PlotArea.Border.Weight = Excel.XlBorderWeight.xlThin
                    oChart.PlotArea.Border.LineStyle = Excel.Constants.xlNone
                    oChart.PlotBy = Excel.XlRowCol.xlRows

                    oChart.HasTitle = True
                    oChart.HasLegend = True
                    oChart.ChartTitle.Characters.text = "Estate Planning Results"
                    oChart.ChartTitle.Characters.Font.Size = 12
                    oChart.ApplyDataLabels(Type:=Excel.XlDataLabelsType.xlDataLabelsShowValue, LegendKey:=True)

                    Dim TempStringArray(NumberOfSlices - 1) As String
                    Dim TempColorArrayForPie(NumberOfSlices - 1) As Integer
                    For CI = 0 To NumberOfSlices - 1
                        TempStringArray(CI) = RowDataLegend(CI)  'needed to transfer the name of each pie's Slice/ DataPoint
                        TempColorArrayForPie(CI) = RowDataColor(CI)
                    Next CI
                    ColorPieSlices(oChart, TempStringArray, TempColorArrayForPie)
                End If ' If NumberOfSlices < 1

            Else 'all other grids using the revised array structure. 
                If GridType = 6 Then  'If Figure #6  'This if conditional performs the set up for Figure Six graphic  
                    LabelLines = 2
                    ReDim ColumnHeadings(LabelLines)
                    ColumnHeadings(0) = "Final Estate Value"
                    ColumnHeadings(1) = "Percent Probability"
                    Y = 0
                    Do
                        ' The heading row fills only the second column, leaving the first
                        ' blank for category labels.
                        If Y = 0 Then ' Y = 0 is the heading line of the probability table.
                            WS.Cells(ChartRow, TC + LabelLines - 1).Value = ColumnHeadings(1)
                        Else
                            RowData = Split(ArrayOfRows(Y), vbTab)
                            ' Field 4 gives the probability, and the first space-separated
                            ' word of field 3 gives the estate value. Rows with fewer than
                            ' five fields end in the error handler.
                            ColumnHeadings(1) = RowData(4)
                            RowData = Split(RowData(3), " ")
                            ColumnHeadings(0) = RowData(0)

                            For C = TC To TC + LabelLines - 1
                                WS.Cells(ChartRow, C).Value = ColumnHeadings(C - TC)
                            Next
                        End If
                        If Y = UBound(ArrayOfRows) Then
                            Exit Do
                        End If

                        ChartRow += 1
                        Y += 1
                        Application.DoEvents()
                    Loop

                    oChart.SetSourceData(Source:=WS.Range(WS.Cells(ExcelChartRow, TC), WS.Cells(ChartRow, TC + 1)))

                    oChart.ChartType = Excel.XlChartType.xlColumnClustered
                    oChart.HasTitle = True
                    If GridType = 6 Then
                        ' The title shows MonteCarloResults.ResultsCount as the number of
                        ' trials.
                        oChart.ChartTitle.Characters.Text = "Percent Probability Of Estate Value - " & Format(objectRoutines.MonteCarloResults.ResultsCount, "") & " Trials"
                    ElseIf GridType = 7 Then
                        oChart.ChartTitle.Characters.Text = "Withdrawal Decision Rules Monte Carlo Results"
                    End If
                    oChart.ChartTitle.Characters.Font.Size = 12

                    oChart.ChartTitle.Characters.Font.FontStyle = "Bold"
                    oChart.HasLegend = True
                    ' HasLegend is set and the legend then deleted, so the chart ends with no
                    ' legend.
                    oChart.Legend.Delete()

                    oChart.ChartArea.Interior.ColorIndex = 24  'Appropriate shade of light blue.  Used for labels and for the border of the new chart.
                    oChart.PlotArea.Interior.ColorIndex = 2  'NO colored background in the graph area

                Else  'Using the worksheet table data to populate the chart source 
                    'put all the data collected onto the worksheet then graph it.  Need to be sure the grid, especially the total grids, produce a a totals grid that is useful for producing graphs.
                    LabelLines = 5
                    ReDim ColumnHeadings(LabelLines)
                    ColumnHeadings(0) = "Year"
                    ColumnHeadings(1) = "Balance"
                    ColumnHeadings(2) = "Additions"
                    ColumnHeadings(3) = "Other Payouts"
                    ColumnHeadings(4) = "Retiree Payout"

                    'used to place the names of the Total Data Formats onto the worksheet in the range of Rows = 2 to # of items +2  and columns = ChartStartColumn value to Values data last column  
                    Y = 0
                    Do
                        If Y > 0 Then 'the first line just has the Grid column labels like column 1 is the year, 2 is balance, three is addtions etc.....
                            RowData = Split(ArrayOfRows(Y), vbTab)
                            Select Case GridType
                                Case 4
                                    ColumnHeadings(0) = RowData(0)
                                    ColumnHeadings(1) = RowData(5)
                                    ColumnHeadings(2) = RowData(2)
                                    ColumnHeadings(3) = RowData(3)
                                    ColumnHeadings(4) = RowData(4)
                                Case 1	'Retirement Accounts - Figure #4 
                                    ColumnHeadings(0) = RowData(0)
                                    ColumnHeadings(1) = RowData(7)
                                    ' Additions is the sum of fields 2 and 3 and Other Payouts
                                    ' the sum of fields 4 and 5, e.g. "1200" and "300" give
                                    ' "1500". A blank or non-numeric field throws into the
                                    ' handler.
                                    ColumnHeadings(2) = Format(CLng(RowData(2)) + CLng(RowData(3)), "")
                                    ColumnHeadings(3) = Format(CLng(RowData(4)) + CLng(RowData(5)), "")
                                    ColumnHeadings(4) = RowData(6)
                                Case 5
                                    'Revised headings - the payout line is no longer needed
                                    ColumnHeadings(0) = RowData(0)
                                    ' Balance is written as "0" on every row for this type.
                                    ColumnHeadings(1) = "0"
                                    ColumnHeadings(2) = RowData(1)
                                    ColumnHeadings(3) = Format(CLng(RowData(2)), "")
                                    ColumnHeadings(4) = RowData(3)
                                Case 2
                                Case 3
                                Case 6
                            End Select
                        End If
                        For C = TC To TC + LabelLines - 1
                            WS.Cells(ChartRow, C).Value = ColumnHeadings(C - TC)
                            If ChartRow = Me.ExcelChartRow Then
                                ' This leaves the same blank corner as in
                                ' ExportWithdrawalRuleDisplays, so the year column becomes the
                                ' category labels.
                                If C = TC Then
                                    WS.Cells(ChartRow, C).Clear()
                                End If
                                WS.Cells(ChartRow, C).HorizontalAlignment = Excel.Constants.xlCenter
                                If C = TC Then
                                    WS.Columns(C).ColumnWidth = 7
                                ElseIf C > TC Then
                                    WS.Columns(C).ColumnWidth = 12
                                End If
                            End If
                        Next C
                        If Y = UBound(ArrayOfRows) Then
                            Exit Do
                        End If
                        ChartRow += 1
                        Y += 1
                        Application.DoEvents()
                    Loop

                    WS.Range("A1").Select()
                    NumberOfPoints = ChartRow - ExcelChartRow

                    oChart.SetSourceData(Source:=WS.Range(WS.Cells(ExcelChartRow, TC), WS.Cells(ChartRow, TC + LabelLines - 1)))

                    oChart.ChartType = Excel.XlChartType.xlLine
                    oChart.PlotBy = Excel.XlRowCol.xlColumns
                    oChart.ChartArea.Interior.ColorIndex = 24  'Appropriate shade of light blue.  Used for labels and for the border of the new chart.
                    oChart.PlotArea.Interior.ColorIndex = 2  'NO colored background in the boarder region.  hinged onto white for HC formatting.
                    oChart.PlotArea.Border.ColorIndex = 2 'No colored border on the bubble chart area.
                    oChart.PlotArea.Border.Weight = Excel.XlBorderWeight.xlThin
                    oChart.PlotArea.Border.LineStyle = Excel.Constants.xlNone

                    For Each Series In oChart.SeriesCollection
                        Dim SeriesName As String = CStr(Series.Name)
                        Select Case SeriesName
                            Case "Balance"
                                Series.Border.ColorIndex = 5
                                Series.Border.Weight = Excel.XlBorderWeight.xlThick
                            Case "Additions"
                                Series.Border.ColorIndex = 4
                                Series.Border.Weight = Excel.XlBorderWeight.xlMedium
                            Case "Other Payouts"
                                Series.Border.ColorIndex = 3
                                Series.Border.Weight = Excel.XlBorderWeight.xlMedium
                            Case "Retiree Payout"
                                Series.Border.ColorIndex = 44  'This is the orangy color 
                                Series.Border.Weight = Excel.XlBorderWeight.xlMedium
                        End Select
                        Application.DoEvents()
                    Next Series

                    oChart.HasTitle = True
                    oChart.HasLegend = True
                    oChart.ChartTitle.Characters.text = ForecasterObject.Title  ' Title
                    oChart.ChartTitle.Characters.Font.Size = 12

                    Dim objAxisY As Object
                    'The following code lines are from the way that the chart was done for estate chart.
                    objAxisY = oChart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
                    If NumberOfPoints >= 9 Then
                        'points
                        objAxisY.DisplayUnit = Excel.XlDisplayUnit.xlThousands
                        objAxisY.HasDisplayUnitLabel = True
                        With objAxisY.DisplayUnitLabel
                            .Caption = "Thousands"
                        End With
                    End If

                    objAxisY.HasMajorGridlines = False
                    objAxisY.TickLabels.NumberFormat = "###,###,###,##0"
                    objAxisY = Nothing
                    ' The checkboxes on the object's form decide which of the four lines stay
                    ' on the chart.
                    LocalObjectFormNeeded = DisplayManager.FindObjectsForm(ForecasterObject)

                    If LocalObjectFormNeeded.CheckBoxLineRetireePayout.Checked = False Then
                        ' Series are deleted from 4 down to 1 so that removing a later series
                        ' never shifts the index of one still to be checked. The indexes
                        ' assume the four series Balance, Additions, Other Payouts and Retiree
                        ' Payout, in that order.
                        oChart.SeriesCollection(4).Delete()
                    End If

                    If LocalObjectFormNeeded.CheckBoxLineOtherPayouts.Checked = False Then
                        oChart.SeriesCollection(3).Delete()
                    End If
                    If LocalObjectFormNeeded.CheckBoxLineAdditions.Checked = False Then
                        oChart.SeriesCollection(2).Delete()
                    End If
                    If LocalObjectFormNeeded.CheckBoxLineBalance.Checked = False Then
                        oChart.SeriesCollection(1).Delete()
                    End If
                End If
            End If

            WS.Range("A2").Select()

        Catch myException As ForecasterException
            Dim strMsg As String = myException.Message
            MyMsgBox(strMsg, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch myException As ApplicationException
            ExceptionManager.Publish(myException)
            MyMsgBox("Excel Operation Failed" & vbNewLine & "WorkSheet=" & WS.Name, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch myException As Exception
            ExceptionManager.Publish(myException)
            If InDevEnv() Then
                MyMsgBox("Excel Operation Failed" & vbNewLine & "WorkSheet=" & WS.Name & vbNewLine & myException.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            Else
                MyMsgBox("Excel Operation Failed" & vbNewLine & "WorkSheet=" & WS.Name, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            End If
        End Try
    End Sub

    Private Sub ColorPieSlices(ByVal myChart As Object, ByVal myPointName() As String, ByVal myColorIndex() As Integer)
        Dim X As Integer
        Dim MyChartPointCount As Integer = myChart.SeriesCollection(1).Points.Count
        Dim MyChartPointX As Integer
        Dim MyChartPointLabel As String
        Dim DataLabelString As String
        ' Every chart point needs both a name and a colour. If the chart has more points than
        ' either array holds, no slice is coloured at all.
        If MyChartPointCount > UBound(myPointName) - LBound(myPointName) + 1 _
            Or MyChartPointCount > UBound(myColorIndex) - LBound(myColorIndex) + 1 Then
        Else
            'have to extract the data labels from the chart 0
            For MyChartPointX = 1 To MyChartPointCount
                ' The value label set by ApplyDataLabels is saved first, because matching
                ' needs the label to show the category name for a moment.
                If myChart.SeriesCollection(1).Points(MyChartPointX).HasDataLabel = True Then
                    DataLabelString = myChart.SeriesCollection(1).Points(MyChartPointX).DataLabel.text
                Else
                    DataLabelString = ""
                End If
                myChart.SeriesCollection(1).Points(MyChartPointX).ApplyDataLabels(Type:=Excel.XlDataLabelsType.xlDataLabelsShowLabel, AutoText:=True)
                MyChartPointLabel = myChart.SeriesCollection(1).Points(MyChartPointX).DataLabel.text
                For X = 0 To MyChartPointCount - 1
                    ' A point whose label matches no name keeps Excel's default colour. If two
                    ' legends are identical, both slices get the colour of the first match.
                    If MyChartPointLabel = myPointName(X) Then
                        myChart.SeriesCollection(1).Points(MyChartPointX).Interior.ColorIndex = myColorIndex(X)
                        Exit For
                    End If
                    Application.DoEvents()
                Next
                ' This puts back the value text saved above, so the slice shows its value
                ' again. A point that had no label gets an empty label text.
                myChart.SeriesCollection(1).Points(MyChartPointX).DataLabel.text = DataLabelString
            Next
        End If

    End Sub

    Public Sub ResetWorkbook()
        'This sub deletes all worksheets and charts in the current workbook
        Dim ExcelWorkSheetChart As Excel.Chart
        Dim ExcelWorkSheet As Object
        Try
            ' This turns off Excel's delete confirmations. The Finally turns them back on even
            ' if a delete fails.
            ExcelApp.DisplayAlerts = False
            For Each ExcelWorkSheet In ExcelWorkBook.Worksheets
                ' The active sheet is kept because Excel will not delete the last sheet of a
                ' workbook.
                If Not ExcelWorkSheet Is ExcelApp.ActiveSheet Then
                    ExcelWorkSheet.Delete()
                End If
            Next

            For Each ExcelWorkSheetChart In ExcelWorkBook.Charts
                ExcelWorkSheetChart.Delete()
            Next
        Finally
            ExcelApp.DisplayAlerts = True
        End Try
    End Sub

    ''' <summary>
    ''' Uses mWorkSheet when no sheet is given. It writes headings in A1 and B1 and shows column
    ''' B with two decimals.
    ''' </summary>
    Public Sub SetupWorksheet(Optional ByVal xlSheet As Object = Nothing)
        If xlSheet Is Nothing Then xlSheet = mWorkSheet
        With xlSheet.Cells(1, 1)
            .Formula = "AvgQty"
            .Font.Bold = True
        End With

        With xlSheet.Cells(1, 2)
            .Formula = "CategoryName"
            .Font.Bold = True
        End With

        xlSheet.Columns(1).AutoFit()

        With xlSheet.Columns(2)
            .NumberFormat = "0.00"
            .AutoFit()
        End With
    End Sub

    Public Sub CreateChart(Optional ByVal xlSheet As Excel.Worksheet = Nothing, Optional ByVal xlChart As Excel.Chart = Nothing)
        ' AddChart creates a new chart (using Excel's data-analysis strengths)
        ' Add a Bar, stacked by Categories with a 3D visual effect.
        Dim rngDataSource As Excel.Range
        If xlSheet Is Nothing Then xlSheet = mWorkSheet
        ' A new chart sheet is added after xlSheet only when no chart is passed in. The chart
        ' is later named after the sheet plus " Chart", and that name must not already be used
        ' in the workbook.
        If xlChart Is Nothing Then
            ' Add a new chart to the charts collection.
            xlChart = ExcelWorkBook.Charts.Add(After:=xlSheet)
        End If

        ' The preferred way to get a range from a sheet is to use the Cells property
        ' For example, MySheet.Cells(1,1) would return the range at A1 for Worksheet, "MySheet"
        rngDataSource = xlSheet.Cells(1, 1)
        ' CurrentRegion takes every filled cell connected to A1, so the data must start at A1
        ' with no blank row or column inside it.
        With xlChart
            ' Data for chart comes from a range of cells.  They should not be prespecified 
            ' To get all cells from a range you can set the ChartWizard source as a cell and
            '  the CurrentRegion will be used.
            .ChartWizard(Source:=rngDataSource.CurrentRegion, Gallery:=Excel.Constants.xl3DBar, PlotBy:=Excel.XlRowCol.xlColumns, CategoryLabels:=1, SeriesLabels:=1, HasLegend:=False, Title:=xlSheet.Name)

            ' Add name to chart.
            .Name = xlSheet.Name & " Chart"

            ' Set chart options.
            With .ChartGroups(1)
                .GapWidth = 20 ' Define gapwidth between bar chart bars.
                .VaryByCategories = True ' Different colors for each category.
            End With

            ' Make the title a bit more flamboyant
            With .ChartTitle
                .Font.Size = 16 ' Increase font size 
                .Shadow = True ' Give it a shadow effect
                .Border.LineStyle = Excel.Constants.xlSolid ' Give it a border. 
            End With
        End With
    End Sub

    ''' <summary>
    ''' Maps the object type to grid type and column count for the journal table. Types with an
    ''' empty case export nothing here.
    ''' </summary>
    Private Sub ExportJournalGrid(ByVal ForecasterObject As PlanItem, ByRef ExcelWorkSheet As Object)
        Select Case ForecasterObject.ObjectType
            Case "summary"
            Case "annuity", "account", "insurance", "ira", "pension"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.TransactionRecords, 2, 3, 1)
            Case "person"
            Case "params"
            Case "planresults"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.TransactionRecords, 3, 3, 1)
            Case "montecarloresults"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.JournalArray, 6, 5, 1)
            Case "decisionrulesresults"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.TransactionRecords, 7, 2, 1)
        End Select
    End Sub

    ''' <summary>
    ''' Maps the object type to grid type and column count for the results table. Monte Carlo
    ''' and decision-rule results both use JournalArray as grid type 6.
    ''' </summary>
    Private Sub ExportResultsGrid(ByVal ForecasterObject As PlanItem, ByRef ExcelWorkSheet As Object)
        Select Case ForecasterObject.ObjectType
            Case "summary"
            Case "annuity", "account", "insurance", "ira"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.YearEndRecords, 1, 8, 1)
            Case "pension"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.YearEndRecords, 5, 4, 1)
            Case "person"
            Case "params"
            Case "planresults"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.CalculationResults, 4, 6, 1)
            Case "montecarloresults"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.JournalArray, 6, 5, 1)
            Case "decisionrulesresults"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.JournalArray, 6, 5, 1)
        End Select
    End Sub
End Class
