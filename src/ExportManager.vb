Imports System
Imports System.Diagnostics
Imports System.Windows.Forms


Friend Class ExportManager

   ''' <summary>
   ''' Wired once in UpdateExportMenu; its Tag carries the object to export.
   ''' </summary>
   Private Shared ExportMenu As ToolStripMenuItem

   ''' <summary>
   ''' Counts windows other than the Plan Outline; CheckBox4 and CheckBox5 are enabled only when it
   ''' is above zero.
   ''' </summary>
   Private Shared ChildWindowCount As Integer = 0

   '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
   Private Shared Function InitializeExcel() As Boolean
      ' Reuses the late-bound Excel object after the first success and only reopens its
      ' application. On failure the flag is cleared so the next call builds a new object; the full
      ' exception text is shown only in the development environment.
      Try
         If ExcelManagerObjectInitialized Then
            ExcelManager.OpenExcelApplication()
         Else
            ExcelManager = New ExcelLateBind
            ExcelManager.OpenExcelApplication()
         End If

         ExcelManagerObjectInitialized = True
         Return ExcelManagerObjectInitialized

      Catch ex As Exception
         ExcelManagerObjectInitialized = False
         ExceptionManager.Publish(ex)
         If InDevEnv() Then
            MyMsgBox("The export to Excel failed:" & vbCrLf & ex.ToString, _
                     MsgBoxStyle.Critical, _
                     "Forecaster", MessageBoxButtons.OK)
         Else
            MyMsgBox("The export to Excel failed", _
                MsgBoxStyle.Critical, _
                "Forecaster", MessageBoxButtons.OK)
         End If

         Return ExcelManagerObjectInitialized
      End Try

   End Function

   Private Shared Function InitializeExcelApplication() As Boolean
      ' Any exception is swallowed and reported only as False.
      Try
         ExcelManager.OpenExcelApplication()

         Return True

      Catch ex As Exception
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Typed Object so its members bind at run time; this file must therefore compile with Option
   ''' Strict off.
   ''' </summary>
   Public Shared ExcelManager As Object

   Private Shared ExcelManagerObjectInitialized As Boolean = False
   '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

   Public Shared Sub RemoveExportMenu(ByVal ForecasterObject As PlanItem)
      ' Resets the count whatever object is passed.
      ChildWindowCount = 0
   End Sub

   Public Shared Sub UpdateExportMenu(ByVal ForecasterObject As PlanItem)

      Dim frmTitle As String = ForecasterObject.Title
      Dim frmType As String = ForecasterObject.ObjectType

      ' The handler is added only the first time, so one click never raises the export twice.
      If ExportMenu Is Nothing Then
         ExportMenu = FormMDI.ExportToolStripMenuItem
         ExportMenu.Text = "Export To Excel..."
         AddHandler ExportMenu.Click, AddressOf ExportMenuItem_Click
      End If

      ExportMenu.Enabled = True

      If ForecasterObject.Title <> "Plan Outline" Then
         ChildWindowCount += 1
      End If

      ' The latest window wins; the click handler exports whatever is stored here.
      ExportMenu.Tag = ForecasterObject

      ' Results windows have no tree node to select.
      Select Case ForecasterObject.ObjectType
         Case "planresults", "montecarloresults"
         Case Else
            ' must do a single treenode selection process to get the object values to be correct since users could
            '    have multiple windows open and select from one and then come back here to access the information
            MDIChildOutline.SelectTreeNode(ForecasterObject.MyID)
      End Select

   End Sub

   Public Shared Sub ExportMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
      Dim Message As String
      Dim MessageTitle As String

      Dim ForecasterObject As PlanItem
      Dim TreeNodeObject As PlanItem = Nothing

      ' sender is the export menu item; its Tag was set to a PlanItem by UpdateExportMenu.
      Dim clickedItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
      ForecasterObject = CType(clickedItem.Tag, PlanItem)

      Message = ForecasterObject.Title

      ' create the export dialog box form
      Dim FormExport As New FormExport
      FormExport.Owner = FormMDI
      FormExport.Text = ForecasterObject.Title & " - Export Options"
      FormExport.LabelWait.Visible = False
      FormExport.LabelTakeAwhile.Visible = False
      FormExport.CheckBoxDesignerForm.Visible = False
      FormExport.CheckBox1.Text = "The Outline Window Tree Graph"
      FormExport.CheckBox3.Text = "All Component Data From Whole Plan"

      Select Case ForecasterObject.ObjectType
         Case "planresults", "montecarloresults", "decisionrulesresults"
            FormExport.CheckBox2.Text = "Component Data Of Selection"
         Case "summary"
            FormExport.CheckBox2.Text = "Component Data Of Selected Tree Node"
            FormExport.CheckBox2.Enabled = True
            ' Summary exports the outline's selected node, so a node must be selected.
            TreeNodeObject = CType(MDIChildOutline.TreeView1.SelectedNode.Tag, PlanItem)
         Case Else
            FormExport.CheckBox2.Text = "Component Data Of Selected Window"
            FormExport.CheckBox2.Enabled = True
      End Select

      FormExport.ActiveWindowObject = ForecasterObject
      FormExport.TreeNodeObject = TreeNodeObject

      ' Activations alone miscount (closing any window resets the count), so count the open windows.
      ChildWindowCount = FormMDI.MdiChildren.Length - 1
      If ChildWindowCount > 0 Then
         FormExport.CheckBox4.Enabled = True
         If ForecasterObject.Title = "Plan Outline" Then
            FormExport.CheckBox5.Text = "Only Selected Window"
            FormExport.CheckBox5.Enabled = False
         Else
            FormExport.CheckBox5.Text = "Only Selected Window - (" & ForecasterObject.Title & ")"
            FormExport.CheckBox5.Enabled = True
         End If
      Else
         FormExport.CheckBox4.Enabled = False
         FormExport.CheckBox5.Enabled = False
      End If

      FormExport.ShowDialog()
      FormExport.Dispose()

   End Sub

   Public Shared Sub ExportThisRequest(ByVal FormExport As FormExport)

      Try
         ' Hides the buttons and lets DoEvents paint the wait labels before the long Excel work
         ' starts.
         FormExport.ButtonExport.Visible = False
         FormExport.ButtonCancel.Visible = False
         FormExport.LabelWait.Visible = True
         FormExport.LabelTakeAwhile.Visible = True

         FormMDI.UseWaitCursor = True
         Application.DoEvents()

         ' Returns early on failure; the Finally block also clears the wait cursor.
         If Not InitializeExcel() Then
            FormMDI.UseWaitCursor = False
            Return
         End If

         If FormExport.CheckBoxDesignerForm.Checked Then
            ExcelManager.DesignerFormName = "elvibex.xls"
         Else
            ExcelManager.DesignerFormName = Nothing
         End If

         ' DesignerFormName is set before the workbook opens.
         ExcelManager.OpenExcelWorkbook()
         ExcelManager.ProperCasePlanName = CurrentFileNameSansExtension

         'Processing Export Graph 
         ' get the active form that the tree views, not necessarily the one the activeworkspace would get
         Dim ForecasterObject As PlanItem = FormExport.ActiveWindowObject
         Dim UseWorkSheetTitle As String = ForecasterObject.Title
         If FormExport.CheckBox1.Checked Then
            ' Expanded so the bitmap shows every node.
            MDIChildOutline.TreeView1.ExpandAll()
            Dim PrintImage As Image = PrintTreeview.PrepareTreeView(MDIChildOutline.TreeView1)
            Dim BMP As Bitmap = PrintTreeview._controlBitmap
            ExcelManager.PasteTreeGraph(BMP)
         End If

         'Processing Component Data 
         If FormExport.CheckBox2.Checked Then
            ' get the active form that the tree views, not necessarily the one the activeworkspace would get
            If FormExport.TreeNodeObject IsNot Nothing Then
               ForecasterObject = FormExport.TreeNodeObject
            End If

            ' A collection node takes its plural type, e.g. "account" becomes "accounts"; an
            ' instruction collection takes its parent's title and its type; a single item takes
            ' its own title or its grandparent's title and its parent's collection type. Unmatched
            ' types keep the window title.
            Select Case ForecasterObject.CollectionType
               Case "params", "person", "annuity", "account", "insurance", "ira", "pension"
                  UseWorkSheetTitle = FormatSheetTitle(ForecasterObject.CollectionType & "s")
               Case "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange"
                  UseWorkSheetTitle = _
                     FormatSheetTitle(ForecasterObject.Parent.Title & " " & InitCap(ForecasterObject.CollectionType) & "s")
               Case Else
                  Select Case ForecasterObject.ObjectType
                     Case "params", "person", "annuity", "account", "insurance", "ira", "pension"
                        UseWorkSheetTitle = FormatSheetTitle(ForecasterObject.Title)
                     Case "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange"
                        UseWorkSheetTitle = _
                           FormatSheetTitle(ForecasterObject.Parent.Parent.Title & " " & InitCap(ForecasterObject.Parent.CollectionType))
                  End Select
            End Select

            ExcelManager.OpenExcelWorkSheet(UseWorkSheetTitle)
            ' Selection 7 adds trace lines to what selection 5 writes.
            If FormExport.CheckBox6.Checked Then
               ForecasterObject.ExportSelection(7) ' to include trace lines
            Else
               ForecasterObject.ExportSelection(5)
            End If
            ExcelManager.CloseExcelWorksheet()
         End If

         ' Processing All Component Data 
         If FormExport.CheckBox3.Checked Then
            ' Whole-plan data goes to a single "All Components" sheet.
            ExcelManager.OpenExcelWorkSheet("All Components")
            PopulateWorkSheetFromComponentObjects(7) ' to include trace lines
            ExcelManager.CloseExcelWorksheet()
         End If

         ' Processing Currently Displayed Summary And Component Data 
         If FormExport.CheckBox4.Checked Then
            PopulateWorkSheetFromDisplayedObjects()
            ExcelManager.CloseExcelWorksheet()
         End If

         If FormExport.CheckBox5.Checked Then
            ' Export the window named in the option, even if CheckBox2 replaced ForecasterObject above.
            ForecasterObject = FormExport.ActiveWindowObject
            If ForecasterObject.ObjectType = "montecarloresults" Then
               ForecasterObject.ExportSelection(1)
            ElseIf ForecasterObject.ObjectType = "decisionrulesresults" Then
               ForecasterObject.ExportSelection(2)
            Else
               ForecasterObject.ExportSelection(3)
            End If
            ExcelManager.CloseExcelWorksheet()
         End If

         If FormExport.CheckBoxDesignerForm.Checked Then
            ' Runs last so the designer sheet is hidden only after every export has written.
            ExcelManager.HideDesignerWorkSheet()
         End If

         ExcelManager.ParkSelection()
         ExcelManager.ShowWorkBook()

      Catch ex As Exception
         ' Any failure is published and reported to the user instead of being rethrown.
         ExceptionManager.Publish(ex)
         If InDevEnv() Then
            MyMsgBox("The export to Excel failed:" & vbCrLf & ex.ToString, _
                     MsgBoxStyle.Critical, _
                     "Forecaster", MessageBoxButtons.OK)
         Else
            MyMsgBox("The export to Excel failed", _
                     MsgBoxStyle.Critical, _
                     "Forecaster", MessageBoxButtons.OK)
         End If
      Finally
         ' Runs on every path, including the early return above.
         FormMDI.UseWaitCursor = False
      End Try


   End Sub

   ''' <summary>
   ''' Exports the plan results, the Monte Carlo results and each component whose window is open.
   ''' </summary>
   Public Shared Sub PopulateWorkSheetFromDisplayedObjects()

      ' populate possibly one worksheet form the excel export manager
      '     the information that is displayed in the MDI window and the active form and its tree node

      ' process the Plan Results Summary information, if its window is open
      If DisplayManager.FindObjectsForm(PlanResults) IsNot Nothing Then
         '  select the worksheet to fill and fill it with the summary screen results          
         PlanResults.ExportSelection(3)
      End If

      ' process the Monte Carlo Results Summary information, if its window is open
      If DisplayManager.FindObjectsForm(MonteCarloResults) IsNot Nothing Then
         '  select the worksheet to fill and fill it with the summary screen results          
         If MonteCarloResults.ObjectType = "montecarloresults" Then
            MonteCarloResults.ExportSelection(1)
         Else
            MonteCarloResults.ExportSelection(2)
         End If
      End If

      '  if the outline form is within any component form, do some extra processing
      PopulateWorkSheetFromComponentObjects(3)

   End Sub

   Public Shared Sub PopulateWorkSheetFromComponentObjects(ByVal Selection As Integer)

      ' populate possibly many worksheets from the excel export manager
      '      the information that is in memory but can not be seen 

      ExportManager.PopulateWorkSheetFromCollection(Persons, Selection)
      ExportManager.PopulateWorkSheetFromCollection(Accounts, Selection)
      ExportManager.PopulateWorkSheetFromCollection(IRAs, Selection)
      ExportManager.PopulateWorkSheetFromCollection(Insurances, Selection)
      ExportManager.PopulateWorkSheetFromCollection(Pensions, Selection)
      ExportManager.PopulateWorkSheetFromCollection(Annuities, Selection)
      ExportManager.PopulateWorkSheetFromCollection(ParametersCollection, Selection)

   End Sub

   Public Shared Sub PopulateWorkSheetFromCollection(ByRef Collection1 As PlanItem, ByVal Selection As Integer)
      Dim ForecasterObject As PlanItem
      ' populate worksheets one at a time from a base plan item collection i.e. like the bank accounts

      ' loop thru all objects in the collection and add each object to the ssampler grid by populating each worksheet
      For Each ForecasterObject In Collection1.theCollection
         ' Selection 3 exports displayed results only, so an item without an open window is skipped.
         If Selection = 3 AndAlso DisplayManager.FindObjectsForm(ForecasterObject) Is Nothing Then Continue For
         ForecasterObject.ExportSelection(Selection)
      Next

   End Sub

   Public Shared Sub PopulateWorkSheetFromInstructions(ByVal ForecasterObject As PlanItem)
      Dim tmpForecasterObject As PlanItem = ForecasterObject

      ' Top-level types export the whole plan collection; instruction types export this object as
      ' the collection; anything else exports its six instruction collections, and only when
      ' HasInstructions is set.
      Select Case tmpForecasterObject.CollectionType
         Case "person"
            BuildWorkSheetFromChildObjects(Persons)

         Case "annuity"
            BuildWorkSheetFromChildObjects(Annuities)

         Case "account"
            BuildWorkSheetFromChildObjects(Accounts)

         Case "insurance"
            BuildWorkSheetFromChildObjects(Insurances)

         Case "ira"
            BuildWorkSheetFromChildObjects(IRAs)

         Case "pension"
            BuildWorkSheetFromChildObjects(Pensions)

         Case "params"
            BuildWorkSheetFromChildObjects(ParametersCollection)

         Case "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange"
            BuildWorkSheetFromChildObjects(ForecasterObject)

         Case Else
            ' let's process any child collections 
            '   i.e. tax items for persons... cashflow items for accounts, insurance, IRAs, pensions

            If tmpForecasterObject.HasInstructions Then

               BuildWorkSheetFromChildObjects(tmpForecasterObject.Deposits)
               BuildWorkSheetFromChildObjects(tmpForecasterObject.Payouts)

               BuildWorkSheetFromChildObjects(tmpForecasterObject.Transfers)
               BuildWorkSheetFromChildObjects(tmpForecasterObject.Payins)

               BuildWorkSheetFromChildObjects(tmpForecasterObject.Beneficiaries)
               BuildWorkSheetFromChildObjects(tmpForecasterObject.ParmChanges)

            End If

      End Select

      tmpForecasterObject = Nothing
   End Sub

   Private Shared Sub BuildWorkSheetFromChildObjects(ByVal Collection2 As PlanItem)
      Dim ForecasterObject As PlanItem
      ' let's fill the forms from the top -- if this particular forecasterObject type doesn't have objects then there is nothing to export

      If Collection2 Is Nothing OrElse Collection2.Count = 0 Then
         Return
      End If

      For Each ForecasterObject In Collection2.theCollection
         BuildWorkSheetFromSingleChildObject(ForecasterObject)
      Next

   End Sub

   Private Shared Sub BuildWorkSheetFromSingleChildObject(ByVal ForecasterObject As PlanItem)
      ForecasterObject.ExportSelection(6)

   End Sub

   ''' <summary>
   ''' Excel limits sheet names to 31 characters and forbids : \ / ? * [ ]. E.g. a 40-character
   ''' title with Suffix "ab" keeps 26 characters, then "...ab", 31 in all. The short branch always
   ''' adds a space before Suffix.
   ''' </summary>
   Public Shared Function FormatSheetTitle(ByVal Title As String, Optional ByVal Suffix As String = "") As String
      Dim UseWorkSheetTitle As String
      If Title.Length + Suffix.Length + 1 > 31 Then
         UseWorkSheetTitle = Title.Substring(0, 28 - Suffix.Length) & "..." & Suffix
      Else
         UseWorkSheetTitle = Title & " " & Suffix
      End If
      ' Each forbidden character becomes an underscore.
      UseWorkSheetTitle = UseWorkSheetTitle.Replace(":", "_")
      UseWorkSheetTitle = UseWorkSheetTitle.Replace("\", "_")
      UseWorkSheetTitle = UseWorkSheetTitle.Replace("/", "_")
      UseWorkSheetTitle = UseWorkSheetTitle.Replace("?", "_")
      UseWorkSheetTitle = UseWorkSheetTitle.Replace("*", "_")
      UseWorkSheetTitle = UseWorkSheetTitle.Replace("[", "_")
      UseWorkSheetTitle = UseWorkSheetTitle.Replace("]", "_")

      Return UseWorkSheetTitle
   End Function


End Class
