' Drives the plan outline window. It turns the PlanItem hierarchy held by objectRoutines into a
' TreeView, shows the selected item's properties in DataGridView1 and sets up ToolStrip1 for that
' item. Toolbar buttons, the Delete key, drag-and-drop and grid double-clicks all go through
' DataEntryDialog_Request, which saves every object to XML, runs the data entry dialog, rebuilds
' the objects from that XML on cancel, refreshes rankings and then rebuilds the whole tree.
' Because a rebuild clears every node, scroll position and selection are restored afterwards by
' object ID through SetTreeViewScrollPosition and SelectTreeNode. A drag passes through MouseDown,
' DragEnter, DragOver (with Timer1 auto-scrolling) and DragDrop, and closing the form asks to save
' before tearing down menus and objects.
Option Explicit On

Imports System.Xml
Imports System.ComponentModel

Friend Class FormOutline
    ''' <summary>
    ''' Both fonts are built from the tree's font in BuildTreeViewFromObjects. Nodes of ignored
    ''' items use the strikeout font, and the double-click toggle switches a node between the two
    ''' fonts.
    ''' </summary>
    Public NormalFontValue As Font
    Public StrikeoutFontValue As Font
    Private isDragDrop As Boolean = False
    ''' <summary>
    ''' True when the current drag began with the right mouse button. DragEnter, DragOver and
    ''' DragDrop all read it to choose between copy and move.
    ''' </summary>
    Private isDragCopy As Boolean = False
    ''' <summary>
    ''' Shared between DragOver, which arms Timer1, and Timer1_Tick, which scrolls one node above or
    ''' below ScrollTargetNode in the direction stored here.
    ''' </summary>
    Private ScrollUp As Boolean = False
    Private ScrollTargetNode As TreeNode
    Private Const WM_VSCROLL As Integer = 277
    Private Const WM_HSCROLL As Integer = 276
    Private Const SB_LINEUP As Integer = 0
    Private Const SB_LINEDOWN As Integer = 1
    Private Const SB_LEFT As Integer = 6

#Region " Startup, Termination and Initialization "
    ''' <summary>
    ''' Summary item created in InitializeControls that owns this window's print and export menu
    ''' entries. Each InitializeControls replaces it after removing the old entries, and
    ''' FormOutline_FormClosing uses it to remove them.
    ''' </summary>
    Private CurrentSummaryObject As PlanItem

    Public WorkingAreaValue As Rectangle
    Public IgnoreDimensions As Boolean
    Public TheFormMDI As FormMDI
    ''' <summary>
    ''' Menu and toolbar items of the MDI parent, assigned from outside after construction. This
    ''' form only toggles their Enabled state, so each must be assigned before Initialize, an edit
    ''' or FormOutline_FormClosing touches it.
    ''' </summary>
    Public SaveForecastToolStripButton As ToolStripButton
    Public CalculateForecastToolStripButton As ToolStripButton
    Public RunMonteCarloToolStripButton As ToolStripButton
    Public DecisionRulesToolStripButton As ToolStripButton
    Public CascadeToolStripMenuItem As ToolStripMenuItem
    Public TileHorizontalToolStripMenuItem As ToolStripMenuItem
    Public TileVerticalToolStripMenuItem As ToolStripMenuItem
    Public ArrangeIconsToolStripMenuItem As ToolStripMenuItem
    Public CloseToolStripMenuItem As ToolStripMenuItem
    Public SaveToolStripMenuItem As ToolStripMenuItem
    Public SaveAsToolStripMenuItem As ToolStripMenuItem
    Public PrintToolStripMenuItem As ToolStripMenuItem
    Public ExportToolStripMenuItem As ToolStripMenuItem
    Public CalculateForecastToolStripMenuItem As ToolStripMenuItem
    Public RunMonteCarloToolStripMenuItem As ToolStripMenuItem
    ''' <summary>
    ''' Captured by TreeViewAfterSelect, DragEnter and DragDrop before any rebuild, so the selection
    ''' and scroll position can be restored by ID, or through the old node's Tag, after the tree has
    ''' been cleared and recreated.
    ''' </summary>
    Private SavedPrevVisibleTreeNodeObjectID As String
    Private SavedSelectedTreeNodeObjectID As String
    Private SavedSelectedTreeNodeText As String
    Private SavedTopNodeAtStart As TreeNode
    Private SavedTopNodeAfterDrop As TreeNode
    Private Const WM_ENDSESSION As Integer = 22
    ''' <summary>
    ''' Set only by WndProc when the session ends, and read by FormOutline_FormClosing to drop the
    ''' Cancel choice from the save prompt.
    ''' </summary>
    Private OSexit As Boolean = False

    ''' <summary>
    ''' Applies a reordering made by DropMoveOperation. The collection is sorted by its
    ''' TreeviewSequence values and the tree is rebuilt from the objects. Save and Calculate are
    ''' then re-enabled, while Monte Carlo and Decision Rules are turned off.
    ''' </summary>
    Public Sub CreateNewTreeviewSequence(ByVal dropNode As TreeNode, ByRef CollectionObject As PlanItem)
        'Renumber CollectionObject.TreeviewSequence and sort CollectionObject.theCollection in that sequence
        Call Calculation.SortCollectionByTreeviewSequence(CollectionObject)

        'rebuild the TreeView1
        Call BuildNewTreeView()

        'restore the Outline menu and icons
        Call ResetUserMenusAndIcons()

        'Close all calculation display forms if the collection type is an instruction type
        Select Case CollectionObject.CollectionType
            ' Reordering instructions can change calculated results, so every open calculation
            ' display is closed. Moving any other item type leaves the displays open.
            Case "beneficiary", "transfer", "deposit", "cost", "withdrawal"
                Call DisplayManager.CloseAllCalculationDisplays(True)
        End Select
    End Sub

    ''' <summary>
    ''' Resets the tree to a single root node tagged with the Summary object; ClearDisplay uses it
    ''' when no plan objects are shown. Images 0 and 1 come from ThisImageIndex 2 minus 2 and minus
    ''' 1, the same level scheme CollectionObjects2TVNodes uses.
    ''' </summary>
    Public Sub BuildTreeViewStub(ByRef TreeView As TreeView, ByRef ImageList As ImageList)
        'Clear and create the very top node of the TreeView
        '(the top node Forecaster object is the Summary object)
        Dim ThisImageIndex As Short = 2
        Dim ForecasterNode As TreeNode = Nothing

        TreeView.ImageList = ImageList
        TreeView.Nodes.Clear()
        ForecasterNode = TreeView.Nodes.Add("Forecaster")
        ForecasterNode.ImageIndex = ThisImageIndex - 2
        ForecasterNode.SelectedImageIndex = ThisImageIndex - 1
        ForecasterNode.Tag = objectRoutines.Summary
        ForecasterNode.ExpandAll()
        Call EnsureVisibleWithoutRightScrolling(ForecasterNode)
    End Sub

    ''' <summary>
    ''' Rebuilds the whole tree from the global collections in a fixed order: persons, accounts,
    ''' IRAs, pensions, annuities, insurances, then parameters. That is also the order they appear
    ''' under the root. The fonts are recreated before any item node is added, because
    ''' CollectionObjects2TVNodes gives ignored items StrikeoutFontValue.
    ''' </summary>
    Public Sub BuildTreeViewFromObjects(ByRef TreeView As TreeView, ByRef ImageList As ImageList)
        'Build the treeview for collection sub-objects of the Summary object
        Dim ThisCollectionObject As PlanItem
        Dim ThisImageIndex As Short = 2
        Dim ForecasterNode As TreeNode = Nothing

        TreeView.ImageList = ImageList
        TreeView.Nodes.Clear()
        ForecasterNode = TreeView.Nodes.Add("Forecaster")
        ForecasterNode.ImageIndex = ThisImageIndex - 2
        ForecasterNode.SelectedImageIndex = ThisImageIndex - 1
        ForecasterNode.Tag = objectRoutines.Summary
        NormalFontValue = New Font(TreeView.Font, FontStyle.Regular)
        StrikeoutFontValue = New Font(TreeView.Font, FontStyle.Strikeout)
        ThisCollectionObject = objectRoutines.Persons
        Call CollectionObjects2TVNodes(TreeView, ThisImageIndex, ForecasterNode, ThisCollectionObject)
        ThisCollectionObject = objectRoutines.Accounts
        Call CollectionObjects2TVNodes(TreeView, ThisImageIndex, ForecasterNode, ThisCollectionObject)
        ThisCollectionObject = objectRoutines.IRAs
        Call CollectionObjects2TVNodes(TreeView, ThisImageIndex, ForecasterNode, ThisCollectionObject)
        ThisCollectionObject = objectRoutines.Pensions
        Call CollectionObjects2TVNodes(TreeView, ThisImageIndex, ForecasterNode, ThisCollectionObject)
        ThisCollectionObject = objectRoutines.Annuities
        Call CollectionObjects2TVNodes(TreeView, ThisImageIndex, ForecasterNode, ThisCollectionObject)
        ThisCollectionObject = objectRoutines.Insurances
        Call CollectionObjects2TVNodes(TreeView, ThisImageIndex, ForecasterNode, ThisCollectionObject)
        ThisCollectionObject = objectRoutines.ParametersCollection
        Call CollectionObjects2TVNodes(TreeView, ThisImageIndex, ForecasterNode, ThisCollectionObject)
        ' Expanding only after every node exists opens all levels at once, instruction collections
        ' included.
        ForecasterNode.ExpandAll()
        Call EnsureVisibleWithoutRightScrolling(ForecasterNode)
    End Sub

    ''' <summary>
    ''' Adds one collection node under tvParentN and a child node for each item, recursing into each
    ''' item's six instruction collections. Indent encodes depth for the ImageList: it rises by 2
    ''' for the collection and by 2 again for its items, and each node uses Indent-2 as its image
    ''' and Indent-1 when selected. Starting from 2, a top collection gets images 2/3, its items
    ''' 4/5, their instruction collections 6/7 and those instructions 8/9. Every node's Tag holds
    ''' its PlanItem, and all later lookups rely on that.
    ''' </summary>
    Friend Sub CollectionObjects2TVNodes(ByRef tv As TreeView, ByVal Indent As Short, ByRef tvParentN As TreeNode, _
        ByRef CollectionOfObjects As PlanItem, Optional ByVal InstructionsLevel As Boolean = False)
        Dim NodeText As String
        Dim ItemNodeText As String
        Dim InstructionsCollection As PlanItem
        Dim ObjectItemCounter As Integer
        Dim ObjectItem As PlanItem
        Dim TempNode As TreeNode = Nothing            'New blank TreeNode
        Dim TempNode2 As TreeNode = Nothing           'New blank TreeNode
        ObjectItemCounter = 0
        Dim ParentNode As TreeNode

        Try
            ' A Nothing collection adds no node, so an item lacking a given instruction kind
            ' simply skips it.
            If CollectionOfObjects Is Nothing Then Exit Sub 'ie. beneficiaries within an ira
            ' An empty instruction collection gets no node, while an empty top-level collection
            ' still gets one. Setting the ByRef argument to Nothing changes only the variable the
            ' caller passed in.
            If CollectionOfObjects.Count = 0 And InstructionsLevel = True Then
                'Force delete of CollectionOfObjects instruction object here
                CollectionOfObjects = Nothing
                Exit Sub
            End If
            ' Indent is ByVal, so raising it here does not change the caller's level or the level
            ' used for sibling calls.
            Indent = CShort(Indent + 2)
            ParentNode = tvParentN

            NodeText = CollectionOfObjects.GetTreeViewNodeText()
            TempNode = ParentNode.Nodes.Add(NodeText)
            TempNode.ImageIndex = Indent - 2   'open doc icon
            TempNode.SelectedImageIndex = Indent - 1
            TempNode.Tag = CollectionOfObjects

            Indent = CShort(Indent + 2)
            For Each ObjectItem In CollectionOfObjects.theCollection
                With ObjectItem
                    ItemNodeText = .GetTreeViewNodeText()
                    TempNode2 = TempNode.Nodes.Add(ItemNodeText)
                    ' Ignored items are shown struck out in red. TreeViewDoubleClick applies the
                    ' same styling when it toggles IgnoreNow.
                    If .IgnoreNow = True Then
                        TempNode2.NodeFont = StrikeoutFontValue
                        TempNode2.ForeColor = Color.Red
                    End If
                    TempNode2.ImageIndex = Indent - 2   'open doc icon
                    TempNode2.SelectedImageIndex = Indent - 1
                    TempNode2.Tag = ObjectItem

                    If .HasInstructions = True Then
                        InstructionsCollection = .Payins
                        ' Instruction collections are passed with InstructionsLevel True so that
                        ' empty ones are skipped. The order of these six calls sets their order
                        ' under the item.
                        Call CollectionObjects2TVNodes(tv, Indent, TempNode2, InstructionsCollection, True)
                        InstructionsCollection = .Deposits
                        Call CollectionObjects2TVNodes(tv, Indent, TempNode2, InstructionsCollection, True)
                        InstructionsCollection = .Payouts
                        Call CollectionObjects2TVNodes(tv, Indent, TempNode2, InstructionsCollection, True)
                        InstructionsCollection = .Transfers
                        Call CollectionObjects2TVNodes(tv, Indent, TempNode2, InstructionsCollection, True)
                        InstructionsCollection = .Beneficiaries
                        Call CollectionObjects2TVNodes(tv, Indent, TempNode2, InstructionsCollection, True)
                        InstructionsCollection = .ParmChanges
                        Call CollectionObjects2TVNodes(tv, Indent, TempNode2, InstructionsCollection, True)
                    End If
                End With
            Next ObjectItem
        Catch ex As Exception
            ' A failure at any depth surfaces as a ForecasterException wrapping the original, and
            ' each recursive level adds another wrapper, so the cause is reached through
            ' InnerException.
            Throw New ForecasterException("Error building treeview of objects", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Wrapper for bringing a node into view. Drag, drop, timer and build code all scroll through
    ''' it, so a change here affects all of those paths.
    ''' </summary>
    Private Sub EnsureVisibleWithoutRightScrolling(ByVal TheNode As TreeNode)
        Call TheNode.EnsureVisible()
    End Sub

    ''' <summary>
    ''' A right-button press starts a copy drag and any other button a move. The choice is fixed
    ''' here for the whole drag, because the later handlers only read isDragCopy.
    ''' </summary>
    Private Sub TreeView1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView1.MouseDown
        isDragDrop = False
        If e.Button = Windows.Forms.MouseButtons.Right Then
            isDragCopy = True
        Else
            isDragCopy = False
        End If
    End Sub

    Public Sub TreeView1_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles TreeView1.ItemDrag
        ' Both effects are offered so that DragEnter and DragOver can pick either one according to
        ' isDragCopy.
        Call DoDragDrop(e.Item, DragDropEffects.Move Or DragDropEffects.Copy) 'get into dragdrop to let it decide copy and/or move

    End Sub

    Public Sub TreeView1_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TreeView1.DragEnter
        ' Only TreeNode data is accepted. The top node at this moment is kept in
        ' SavedTopNodeAtStart, so a cancel in the data entry dialog can scroll back to where the
        ' drag began.
        If e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) = True Then
            If isDragCopy = True Then
                e.Effect = DragDropEffects.Copy
            Else
                e.Effect = DragDropEffects.Move
            End If
            isDragDrop = True
            SavedTopNodeAtStart = TreeView1.TopNode
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Runs repeatedly during a drag. It arms auto-scroll near the top or bottom edge, selects the
    ''' node under the pointer and sets the effect from DragOverCopyTest or DragOverMoveTest.
    ''' Selecting the node matters: it raises TreeViewAfterSelect, which sets up ToolStrip1 for the
    ''' target that DragOverCopyTest then inspects. DragDrop also takes its target from
    ''' SelectedNode.
    ''' </summary>
    Public Sub TreeView1_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TreeView1.DragOver
        Dim dropNode As TreeNode
        Dim targetPoint As Point
        Dim TargetNode As TreeNode
        Dim ThisTreeView As TreeView

        If e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) = False Then Exit Sub
        'Retrieve the client coordinates of the mouse position.
        ThisTreeView = CType(sender, TreeView)
        targetPoint = CType(sender, TreeView).PointToClient(New Point(e.X, e.Y))

        'Select the node at the mouse position.
        TargetNode = ThisTreeView.GetNodeAt(targetPoint)
        ' A pointer Y within 200 pixels of the top arms an upward scroll, and one within 150
        ' pixels of the bottom arms a downward scroll. For example, in a tree 600 pixels tall, Y =
        ' 500 lies in the bottom band because it is above 450. Anywhere else cancels a pending
        ' scroll, so moving away from an edge stops the scrolling.
        If targetPoint.Y > 0 AndAlso targetPoint.Y < 200 Then
            'scroll up if near the top of the tree view
            If Not TargetNode Is Nothing AndAlso Not TargetNode.PrevVisibleNode Is Nothing Then
                'only if the top node hasn't been reached
                ScrollTargetNode = TargetNode
                ScrollUp = True
                ' Timer1 fires every 200 ms, as set in FormOutline_Load, and Timer1_Tick disables
                ' it after one step. Continued scrolling therefore depends on later DragOver
                ' events enabling it again.
                Timer1.Enabled = True 'start timer which waits and scrolls
            End If
        ElseIf targetPoint.Y > (ThisTreeView.Size.Height - 150) AndAlso targetPoint.Y < ThisTreeView.Size.Height Then
            If Not TargetNode Is Nothing AndAlso Not TargetNode.NextVisibleNode Is Nothing Then
                'only if the last node hasn't been reached
                ScrollTargetNode = TargetNode
                ScrollUp = False
                Timer1.Enabled = True 'start timer which waits and scrolls
            End If
        Else
            Timer1.Enabled = False 'if not in shiftup/down area, cancel any pending scroll request
        End If

        'Exit if the target node is not pointed to by the mouse
        If TargetNode Is Nothing Then
            Timer1.Enabled = False
            e.Effect = DragDropEffects.None
            Exit Sub
        End If

        ' Retrieve the node that was dragged.
        dropNode = CType(e.Data.GetData("System.Windows.Forms.TreeNode"), TreeNode)
        ThisTreeView.SelectedNode = TargetNode
        Call EnsureVisibleWithoutRightScrolling(TargetNode)
        ' Copy and move use different acceptance rules. A failed test sets None, so no drop can
        ' happen at this position.
        If isDragCopy = True AndAlso DragOverCopyTest(dropNode, TargetNode) Then
            e.Effect = DragDropEffects.Copy
        ElseIf isDragCopy = False AndAlso DragOverMoveTest(dropNode, TargetNode) = True Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Moves the view one node past ScrollTargetNode in the armed direction. DragOver arms the
    ''' timer only when that neighbour exists, so it is not Nothing at the moment of arming.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If ScrollUp = True Then
            Call EnsureVisibleWithoutRightScrolling(ScrollTargetNode.PrevVisibleNode)
        Else
            Call EnsureVisibleWithoutRightScrolling(ScrollTargetNode.NextVisibleNode)
        End If
        Timer1.Enabled = False
    End Sub

    ''' <summary>
    ''' Decides whether a copy drop is allowed. Only instruction objects can be copied; collections,
    ''' the summary, params and data objects are refused. The target must be a collection whose
    ''' CollectionType equals the dropped type, the params object for a parameter change, or a data
    ''' object whose toolbar enables the matching add button.
    ''' </summary>
    Private Function DragOverCopyTest(ByVal dropNode As TreeNode, ByVal targetNode As TreeNode) As Boolean
        'Evaluate whether the target node is acceptable for this drop operation
        Dim DroppedForecasterObject As PlanItem
        Dim TargetForecasterObject As PlanItem
        Dim DroppedObjectType As String
        Dim TargetObjectType As String
        Dim ToolStripInner As ToolStrip

        'Do not allow drops outside the treeview
        If Not targetNode Is Nothing AndAlso Not dropNode Is Nothing Then
            If Not targetNode.Tag Is Nothing AndAlso Not dropNode.Tag Is Nothing Then
                'chug on
            Else
                Return False
            End If
        Else : Return False
        End If

        DroppedForecasterObject = CType(dropNode.Tag, PlanItem)
        TargetForecasterObject = CType(targetNode.Tag, PlanItem)
        ' Dropping a node onto itself is never a valid copy.
        If targetNode Is dropNode Then
            Return False
        End If
        DroppedObjectType = DroppedForecasterObject.ObjectType
        'Do not allow drops of ind data objects
        Select Case DroppedObjectType
            Case "collection", "summary", "person", "annuity", "account", _
                "insurance", "ira", "pension", "params"
                Return False
            Case Else
                'chug on
        End Select
        TargetObjectType = TargetForecasterObject.ObjectType
        'Do not allow drops on anything except a collection of similar objects
        Select Case TargetObjectType
            Case "collection"
                If DroppedForecasterObject.ObjectType <> TargetForecasterObject.CollectionType Then
                    Return False
                End If
            Case "params"
                If DroppedForecasterObject.ObjectType <> "parameterchange" Then
                    Return False
                End If
            ' ToolStrip1 shows the target's buttons here because DragOver selected the target just
            ' before this test. Items(2) to Items(6) are checked for deposit, withdrawal,
            ' transfer, cost and beneficiary, the same order of types that DropCopyOperation maps
            ' to button numbers 3 to 7. A disabled button refuses that instruction type.
            Case "annuity", "account", "insurance", "ira", "pension"
                'only allow drops of instruction objects into indv data objects of the same asset type
                'and only if the drop is of the correct type for the target indv data object
                ToolStripInner = ToolStrip1
                If DroppedForecasterObject.ObjectType = "deposit" AndAlso _
                    ToolStripInner.Items(2).Enabled = False Then
                    Return False
                End If
                If DroppedForecasterObject.ObjectType = "withdrawal" AndAlso _
                    ToolStripInner.Items(3).Enabled = False Then
                    Return False
                End If
                If DroppedForecasterObject.ObjectType = "transfer" AndAlso _
                    ToolStripInner.Items(4).Enabled = False Then
                    Return False
                End If
                If DroppedForecasterObject.ObjectType = "cost" AndAlso _
                    ToolStripInner.Items(5).Enabled = False Then
                    Return False
                End If
                If DroppedForecasterObject.ObjectType = "beneficiary" AndAlso _
                    ToolStripInner.Items(6).Enabled = False Then
                    Return False
                End If
                ToolStripInner = Nothing
            Case "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange", _
                "person", "summary"
                'do not allow drops on beneficiaries, transfers, deposits, costs, withdrawals,
                'parameterchanges, persons or the summary asset object
                Return False
            ' Target types not listed above fall through, and the copy is accepted.
            Case Else
                'chug on
        End Select

        'an OK
        Return True
    End Function

    ''' <summary>
    ''' Decides whether a move drop is allowed. Moves only reorder items within one parent: both
    ''' items need a parent, and the target must either share the dropped item's parent or be that
    ''' parent. The params object and collections of the listed types cannot be moved.
    ''' </summary>
    Private Function DragOverMoveTest(ByVal dropNode As TreeNode, ByVal targetNode As TreeNode) As Boolean
        'Evaluate whether the target node is acceptable for this drop operation
        Dim DroppedForecasterObject As PlanItem
        Dim TargetForecasterObject As PlanItem
        Dim DroppedObjectType As String

        'Do not allow drops outside the treeview
        If Not targetNode Is Nothing AndAlso Not dropNode Is Nothing Then
            If Not targetNode.Tag Is Nothing AndAlso Not dropNode.Tag Is Nothing Then
                'chug on
            Else
                Return False
            End If
        Else : Return False
        End If
        If targetNode Is dropNode Then
            Return False
        End If

        TargetForecasterObject = CType(targetNode.Tag, PlanItem)
        DroppedForecasterObject = CType(dropNode.Tag, PlanItem)

        'do not allow single parameter object to be dropped anywhere
        If DroppedForecasterObject.ObjectType = "params" Then Return False

        'do not allow collections to be moved
        If DroppedForecasterObject.ObjectType = "collection" Then
            DroppedObjectType = DroppedForecasterObject.CollectionType
            Select Case DroppedObjectType
                Case "account", "annuity", "insurance", "ira", "pension", "person", "params"
                    Return False
            End Select
            Select Case DroppedObjectType
                Case "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange"
                    Return False
            End Select
        End If

        'Do not allow instruction objects to move between two different individual data objects
        If Not (DroppedForecasterObject.Parent Is Nothing) AndAlso Not (TargetForecasterObject.Parent Is Nothing) Then
            ' For example, two siblings under the same parent pass the first comparison, and
            ' dropping an item onto its own parent passes the second. Items under two different
            ' parents fail both comparisons.
            If TargetForecasterObject.Parent.MyID = DroppedForecasterObject.Parent.MyID OrElse _
                TargetForecasterObject.MyID = DroppedForecasterObject.Parent.MyID Then
                'OK
            Else
                Return False
            End If
        Else : Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Carries out the drop. Timer1 is stopped first so that no pending scroll moves the view
    ''' during the rebuild. The top node is captured before anything changes, so the rebuilt tree
    ''' can be scrolled back to it.
    ''' </summary>
    Public Sub TreeView1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TreeView1.DragDrop
        Timer1.Enabled = False
        Dim dropNode As TreeNode
        Dim ThisTreeView As TreeView
        Dim TargetNode As TreeNode

        If e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) = False Then Exit Sub

        ThisTreeView = CType(sender, TreeView)
        SavedTopNodeAfterDrop = ThisTreeView.TopNode
        ' Retrieve the node that was dragged.
        dropNode = CType(e.Data.GetData("System.Windows.Forms.TreeNode"), TreeNode)
        'The target is the node selected during the drag over
        TargetNode = ThisTreeView.SelectedNode

        ' The target is the node DragOver selected last, not the node under the drop point, so it
        ' has already passed the copy or move test.
        If isDragCopy = True Then
            Call DropCopyOperation(ThisTreeView, dropNode, TargetNode)
        Else
            Call DropMoveOperation(ThisTreeView, dropNode, TargetNode)
        End If
    End Sub

    ''' <summary>
    ''' A copy opens the data entry dialog as if the target's add button for the dropped type had
    ''' been pressed, and passes the dropped object on so that DataEntryDialog_Request can build the
    ''' new item's XML from it. Button numbers: 1 for a matching collection, 2 for a parameter
    ''' change dropped on params, and 3 to 8 for deposit, withdrawal, transfer, cost, beneficiary
    ''' and parameter change dropped on a data object.
    ''' </summary>
    Private Sub DropCopyOperation(ByVal selectedTreeview As TreeView, ByVal dropNode As TreeNode, ByVal targetNode As TreeNode)
        Dim DroppedForecasterObject As PlanItem
        Dim TargetForecasterObject As PlanItem

        DroppedForecasterObject = CType(dropNode.Tag, PlanItem)
        TargetForecasterObject = CType(targetNode.Tag, PlanItem)

        Select Case TargetForecasterObject.ObjectType

            Case "collection"
                'only allow drops of certain objects into their similar object collection
                If DroppedForecasterObject.ObjectType = TargetForecasterObject.CollectionType Then
                    Call DataEntryDialog_Request(TargetForecasterObject, 1, DroppedForecasterObject)
                End If

            Case "params"
                If DroppedForecasterObject.ObjectType = "parameterchange" Then
                    Call DataEntryDialog_Request(TargetForecasterObject, 2, DroppedForecasterObject)
                End If

            Case "annuity", "account", "insurance", "ira", "pension"
                'only allow drops of instruction objects into indv data objects of the same asset type
                'and only if the drop is of the correct type for the target indv data object
                If DroppedForecasterObject.ObjectType = "deposit" Then
                    Call DataEntryDialog_Request(TargetForecasterObject, 3, DroppedForecasterObject)
                End If
                If DroppedForecasterObject.ObjectType = "withdrawal" Then
                    Call DataEntryDialog_Request(TargetForecasterObject, 4, DroppedForecasterObject)
                End If
                If DroppedForecasterObject.ObjectType = "transfer" Then
                    Call DataEntryDialog_Request(TargetForecasterObject, 5, DroppedForecasterObject)
                End If
                If DroppedForecasterObject.ObjectType = "cost" Then
                    Call DataEntryDialog_Request(TargetForecasterObject, 6, DroppedForecasterObject)
                End If
                If DroppedForecasterObject.ObjectType = "beneficiary" Then
                    Call DataEntryDialog_Request(TargetForecasterObject, 7, DroppedForecasterObject)
                End If
                If DroppedForecasterObject.ObjectType = "parameterchange" Then
                    Call DataEntryDialog_Request(TargetForecasterObject, 8, DroppedForecasterObject)
                End If
            ' Any other target type does nothing.
            Case Else
        End Select

    End Sub

    ''' <summary>
    ''' A move changes only TreeviewSequence and re-sorts the parent collection; no dialog is shown.
    ''' When the target is a sibling, the dropped item takes the target's sequence plus 5: with the
    ''' target at 20 it gets 25 and sorts after the target, provided the next sibling is above 25.
    ''' When the target is the parent, the low value 5 moves it toward the start. The tree is then
    ''' rebuilt, scrolled back to the top node saved at the drop, and the moved item is selected by
    ''' MyID.
    ''' </summary>
    Private Sub DropMoveOperation(ByVal selectedTreeview As TreeView, ByVal dropNode As TreeNode, ByVal targetNode As TreeNode)
        Dim DroppedForecasterObject As PlanItem
        Dim TargetForecasterObject As PlanItem

        'allow move of the dropped node to be in a different position in the collection
        DroppedForecasterObject = CType(dropNode.Tag, PlanItem)
        TargetForecasterObject = CType(targetNode.Tag, PlanItem)
        If TargetForecasterObject.Parent.MyID = DroppedForecasterObject.Parent.MyID Then
            DroppedForecasterObject.TreeviewSequence = TargetForecasterObject.TreeviewSequence + 5
        ElseIf TargetForecasterObject.MyID = DroppedForecasterObject.Parent.MyID Then
            DroppedForecasterObject.TreeviewSequence = 5
        End If
        Call CreateNewTreeviewSequence(dropNode, DroppedForecasterObject.Parent)

        'reset up scroll position
        Call SetTreeViewScrollPosition(CStr(SavedTopNodeAfterDrop.Tag.ObjectIDStamp))
        'ensure dropped node is visible
        Call EnsureVisibleWithoutRightScrolling(dropNode)
        'select the dropped node and display the grid and toolstrip
        Call SelectTreeNode(DroppedForecasterObject.MyID)
    End Sub

#End Region

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        '- This call is required by the Windows Form Designer.
        Call InitializeComponent()

    End Sub

    ''' <summary>
    ''' When the session-ending message arrives, OSexit and the global CalculationCancelled are set
    ''' before Application.Exit, so FormOutline_FormClosing offers only Yes or No on saving. The
    ''' message is still passed on to the base handler afterwards.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef e As Message)
        If e.Msg = WM_ENDSESSION Then
            OSexit = True
            CalculationCancelled = True
            Windows.Forms.Application.Exit()
        End If
        Call MyBase.WndProc(e)
    End Sub

    ''' <summary>
    ''' Lays out the MDI children in cascade through FormMDI.
    ''' </summary>
    Public Sub SetLocation(ByVal mLeftLocation As Integer, ByVal mTopLocation As Integer)
        Call FormMDI.LayoutMdi(MdiLayout.Cascade)
    End Sub

    ''' <summary>
    ''' Each activation refreshes the export menu for the global Summary object. MenuItem_Click
    ''' relies on this when it activates the form.
    ''' </summary>
    Private Sub FormOutline_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ExportManager.UpdateExportMenu(objectRoutines.Summary)
    End Sub

    ''' <summary>
    ''' The working area is the MDI parent's client rectangle, with its height reduced by the bottom
    ''' edge of FormMDI.ToolStrip1. For example, a client height of 700 with the tool strip at top
    ''' 25 and 30 tall leaves 645. Timer1 stays off until a drag arms it.
    ''' </summary>
    Private Sub FormOutline_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        WorkingAreaValue = CType(Me.MdiParent, Form).ClientRectangle
        WorkingAreaValue.Height = CType(Me.MdiParent, Form).ClientSize.Height - FormMDI.ToolStrip1.Top - FormMDI.ToolStrip1.Height
        Call RestoreWindow(Me, WorkingAreaValue)
        Me.Icon = CType(Me.MdiParent, Form).Icon
        Me.Text = "Plan Outline"
        Me.Timer1.Enabled = False
        Me.Timer1.Interval = 200
    End Sub

#Region " Plan Cleanup "
    Private FirstCollapseSeen As Boolean
    Private FormOutlineClosing As Boolean = False

    ''' <summary>
    ''' Asks to save, then tears the plan down in order: calculation displays, the Windows menu
    ''' entry, the print and export menus, all objects and the parameter-change grid. Finally it
    ''' disables the plan's menus and icons. A Cancel answer stops the close before any teardown
    ''' happens. SkipSaveDataTest bypasses the prompt, and after a session end only Yes and No are
    ''' offered, so the close cannot be cancelled then.
    ''' </summary>
    Private Sub FormOutline_FormClosing(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim MsgBoxButtons As MessageBoxButtons
        Dim rex As ForecasterException
        Dim msg As String
        Dim vbaex As ApplicationException
        Dim ex As Exception

        Try
            If SkipSaveDataTest = True Then
                Me.DialogResult = DialogResult.No
            Else
                If OSexit = True Then
                    MsgBoxButtons = MessageBoxButtons.YesNo
                Else
                    MsgBoxButtons = MessageBoxButtons.YesNoCancel
                End If
                Me.DialogResult = CType(FormMDI.DoSaveOfCurrentDataIfChanged(MsgBoxButtons), DialogResult)
            End If

            If Me.DialogResult = DialogResult.Cancel Then
                e.Cancel = True
                Exit Sub
            End If

            CalculationResultsInvalid = False

            ' Set before the displays are closed, so FormOutline_Move and FormOutline_Resize stop
            ' saving the window layout during teardown.
            FormOutlineClosing = True
            Call DisplayManager.CloseAllCalculationDisplays(False)

            'Destroy the Windows menu
            Call DeleteWindowsMenu()
            ' The summary item exists only once InitializeControls has run, so the print and
            ' export menus are removed only when they were attached.
            If CurrentSummaryObject IsNot Nothing Then
                PrintManager.ClearPrintMenu()
                Call ExportManager.RemoveExportMenu(CurrentSummaryObject)
            End If

            'remove all objects so their sub object destructors cleanup their displays etc
            Call objectRoutines.RemoveAllObjects()

            'Close DataGridViewParmChanges
            DataGridViewParmChanges = Nothing

            'Disable the Window, Export and Print menus and Save, Calculate and DRs icons
            CascadeToolStripMenuItem.Enabled = False
            TileHorizontalToolStripMenuItem.Enabled = False
            TileVerticalToolStripMenuItem.Enabled = False
            ArrangeIconsToolStripMenuItem.Enabled = False
            CloseToolStripMenuItem.Enabled = False

            SaveForecastToolStripButton.Enabled = False
            CalculateForecastToolStripButton.Enabled = False
            RunMonteCarloToolStripButton.Enabled = False
            DecisionRulesToolStripButton.Enabled = False

            SaveToolStripMenuItem.Enabled = False
            SaveAsToolStripMenuItem.Enabled = False
            PrintToolStripMenuItem.Enabled = False
            ExportToolStripMenuItem.Enabled = False
            CalculateForecastToolStripMenuItem.Enabled = False
            RunMonteCarloToolStripMenuItem.Enabled = False
            ' The saved-version XML is rebuilt after all objects are removed, so it captures the
            ' emptied state rather than the plan that was just closed.
            XMLDocSavedVersion = BuildXMLDocFromForecasterObjects()
            DataFilePath = ""
            CurrentFileName = ""
            FormMDI.Text = "Forecaster " & VersionCaption
            ' The file path and name are already cleared, and this releases the global reference
            ' to the window.
            MDIChildOutline = Nothing
        Catch rex
            ' A ForecasterException is shown with its inner message first. ApplicationException
            ' and any other exception are published through ExceptionManager before being shown.
            ' The other handlers in this form use the same three-level pattern.
            msg = rex.Message
            If rex.InnerException IsNot Nothing Then
                msg = rex.InnerException.Message & vbCrLf & msg
            End If

            MyMsgBox(msg, MsgBoxStyle.Exclamation, _
                 "Forecaster", MessageBoxButtons.OK)
        Catch vbaex
            ExceptionManager.Publish(vbaex)
            MyMsgBox(vbaex.Message, MsgBoxStyle.Critical, _
                "Forecaster", MessageBoxButtons.OK)
        Catch ex
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message, MsgBoxStyle.Critical, _
                "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub
#End Region

#Region " Windows Menu "
    'ToolStripMenuItem array
    Private WindowsToolStripMenuItem As ToolStripMenuItem
    Private Tss As ToolStripSeparator
    Private Tsmi As ToolStripMenuItem

    ''' <summary>
    ''' Adds a separator and an entry titled with the form's current Text to the parent's Windows
    ''' menu. Both are kept in fields so DeleteWindowsMenu removes exactly these two. The title is
    ''' fixed when this is called, so it shows the caption only if FormOutline_Load has already set
    ''' it. This must run before the form closes, because FormOutline_FormClosing calls
    ''' DeleteWindowsMenu through WindowsToolStripMenuItem.
    ''' </summary>
    Public Sub AddWindowsMenu(ByVal theWindowsToolStripMenuItem As ToolStripMenuItem)
        WindowsToolStripMenuItem = theWindowsToolStripMenuItem
        'Add seperator to the Windows menu
        Tss = New ToolStripSeparator()

        'Add an instance to the Windows menu
        Tsmi = New ToolStripMenuItem()
        Tsmi.Text = Me.Text
        WindowsToolStripMenuItem.DropDownItems.Add(Tss)
        WindowsToolStripMenuItem.DropDownItems.Add(Tsmi)
        'Map the Click event for generated item
        AddHandler Tsmi.Click, AddressOf MenuItem_Click
    End Sub

    Private Sub DeleteWindowsMenu()
        WindowsToolStripMenuItem.DropDownItems.Remove(Tsmi)
        WindowsToolStripMenuItem.DropDownItems.Remove(Tss)
    End Sub

    '***Important! this sub only applies to the Windows menu Click Event
    Private Sub MenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim rex As ForecasterException
        Dim msg As String
        Dim vbaex As ApplicationException
        Dim ex As Exception

        Try
            ' Showing, restoring and activating brings this window forward even when it is
            ' minimized or hidden.
            Call Me.Show()

            Me.WindowState = System.Windows.Forms.FormWindowState.Normal

            'Activating will cause the Activated Event to occur
            Me.Activate()

        Catch rex
            msg = rex.Message
            If rex.InnerException IsNot Nothing Then
                msg = rex.InnerException.Message & vbCrLf & msg
            End If
            MyMsgBox(msg, MsgBoxStyle.Exclamation, _
                 "Forecaster", MessageBoxButtons.OK)
        Catch vbaex
            ExceptionManager.Publish(vbaex)
            MyMsgBox(vbaex.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub
#End Region

#Region " Outline Treeview Building "
    ''' <summary>
    ''' Hides the property grid and reduces the tree to its root node. BeginUpdate and EndUpdate
    ''' prevent repainting during the rebuild, and DoEvents lets the result paint at once.
    ''' </summary>
    Public Sub ClearDisplay()
        Me.DataGridView1.Visible = False
        Me.TreeView1.BeginUpdate()
        Call Me.BuildTreeViewStub(Me.TreeView1, Me.ImageList1)
        Me.TreeView1.EndUpdate()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Full rebuild from the object collections. Any TreeNode held elsewhere then belongs to the
    ''' cleared tree, which is why callers find nodes again by ID.
    ''' </summary>
    Public Sub BuildNewTreeView()
        Me.TreeView1.BeginUpdate()

        Call Me.BuildTreeViewFromObjects(Me.TreeView1, Me.ImageList1)

        Me.TreeView1.EndUpdate()
        Me.TreeView1.Visible = True

        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Prepares the window before use. Save starts disabled until an edit calls
    ''' ResetUserMenusAndIcons.
    ''' </summary>
    Public Sub Initialize()
        Me.SaveToolStripMenuItem.Enabled = False
        Me.SaveForecastToolStripButton.Enabled = False
        Call InitializeControls()
    End Sub

    ''' <summary>
    ''' Resets the grid columns and hides, disables and blanks every ToolStrip1 item until a
    ''' selection sets them up. Calculate is enabled only when at least one parameters item exists,
    ''' and Save As only when IsVirginPlan is False. A new summary PlanItem replaces the previous
    ''' one, whose print and export entries are removed first so they are not duplicated.
    ''' </summary>
    Private Sub InitializeControls()
        Dim i As Integer
        With Me.DataGridView1
            'initialize the DataGridView1
            If .ColumnCount = 0 Then
                ' Columns are added only the first time; later calls just reset the header text.
                .Columns.Add("ItemCol", " Item")
                .Columns.Add("ValueCol", " Value")
            End If
            .Columns.Item(0).HeaderText = " Item"
            .Columns.Item(1).HeaderText = " Value"
        End With

        'initialize the toolstrip
        With Me.ToolStrip1
            For i = 0 To .Items.Count - 1
                .Items.Item(i).Visible = False
                .Items.Item(i).Enabled = False
                .Items.Item(i).Text = ""
            Next
            .Refresh()
        End With

        If ParametersCollection.Count = 0 Then
            Me.CalculateForecastToolStripMenuItem.Enabled = False
            Me.CalculateForecastToolStripButton.Enabled = False
        Else
            Me.CalculateForecastToolStripMenuItem.Enabled = True
            Me.CalculateForecastToolStripButton.Enabled = True
        End If

        If IsVirginPlan() Then
            'Set Save As menu Enabled Property to False
            Me.SaveAsToolStripMenuItem.Enabled = False
        Else
            Me.SaveAsToolStripMenuItem.Enabled = True
        End If

        Me.CascadeToolStripMenuItem.Enabled = True
        Me.TileHorizontalToolStripMenuItem.Enabled = True
        Me.TileVerticalToolStripMenuItem.Enabled = True

        Me.ArrangeIconsToolStripMenuItem.Enabled = True

        Me.PrintToolStripMenuItem.Enabled = True
        Me.ExportToolStripMenuItem.Enabled = True

        Me.RunMonteCarloToolStripMenuItem.Enabled = False

        Me.RunMonteCarloToolStripButton.Enabled = False
        Me.DecisionRulesToolStripButton.Enabled = False

        'Select the Data tab
        Me.TabControl1.SelectedTab = Me.TabPageData
        Application.DoEvents()

        If Me.CurrentSummaryObject IsNot Nothing Then
            PrintManager.RemovePrintMenu(Me.CurrentSummaryObject)
            ExportManager.RemoveExportMenu(Me.CurrentSummaryObject)
        End If

        Me.CurrentSummaryObject = New PlanItem("summary", False)

        Call Me.SelectTreeNode(Me.CurrentSummaryObject.ObjectIDStamp)
        PrintManager.AddPrintMenu(Me.CurrentSummaryObject)
        ExportManager.UpdateExportMenu(Me.CurrentSummaryObject)

        Application.DoEvents()
    End Sub
#End Region

#Region " Outline grid "
    ''' <summary>
    ''' Double-clicking the grid acts like the first toolbar button, which sends button number 1 for
    ''' the item stored in that button's Tag.
    ''' </summary>
    Private Sub DataGridView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.DoubleClick
        Me.Button1ToolStripButton.PerformClick()
    End Sub

    Private Sub DataGridView1_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles DataGridView1.ColumnWidthChanged
        'using this event instead of click event because DataGridView1_Click event doesn't fire during DataGridView1.Visible = False
        If Me.WindowState <> FormWindowState.Minimized Then
            Call ResizeColWidths(Me.DataGridView1)
        End If
    End Sub

    Private Sub DataGridView1_Resize1(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.Resize
        If Me.WindowState <> FormWindowState.Minimized Then
            Call ResizeColWidths(Me.DataGridView1)
        End If
    End Sub

    ''' <summary>
    ''' Clearing every selection keeps the grid display-only.
    ''' DataGridViewParmChanges_SelectionChanged does the same for the parameter-change grid.
    ''' </summary>
    Private Sub DataGridView1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.SelectionChanged
        Me.DataGridView1.ClearSelection()
    End Sub
#End Region

#Region " Outline Help Text "
    ''' <summary>
    ''' The bytes are decoded as ASCII into RTF markup, so any byte above 127 becomes a replacement
    ''' character. The String overload takes RTF text directly.
    ''' </summary>
    Public Sub RichTextBoxLoadText(ByRef ResourceArray() As Byte)
        Dim AE As New System.Text.ASCIIEncoding()
        Me.RichTextBox1.Rtf = AE.GetString(ResourceArray)
    End Sub

    Public Sub RichTextBoxLoadText(ByRef ResourceString As String)
        Me.RichTextBox1.Rtf = ResourceString
    End Sub

    ''' <summary>
    ''' Zeroing the selection length keeps text from being highlighted in the help box.
    ''' </summary>
    Private Sub RichTextBox1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RichTextBox1.SelectionChanged
        Me.RichTextBox1.SelectionLength = 0
    End Sub
#End Region

#Region " Outline Treeview and Toolstrip buttons Processing "
    ''' <summary>
    ''' Single path for every edit. If the object reports ButtonNumber as its delete button, the
    ''' user confirms and the object is removed. Otherwise any number except -1 opens FormDataEntry
    ''' for the item returned by GetDataEntryTargetObject, and -1 returns without doing anything.
    ''' Before the dialog every object is saved to XML, so a Cancel can rebuild the collections
    ''' exactly. Both paths end with a tree rebuild, a scroll restore and a reselection.
    ''' </summary>
    Private Sub DataEntryDialog_Request(ByVal ForecasterObject As PlanItem, ByVal ButtonNumber As Integer, _
        Optional ByRef DragDroppedNodeObject As PlanItem = Nothing)
        'Handle the Click event for buttons 1-8 of ToolStrip1, treeview drag/drop,
        'datagridview double-click or the delete key
        Dim CancelInPlay As Boolean
        Dim SourceRankChangesFlag As Boolean
        Dim DragDropUnderway As Boolean
        Dim SelectedPlanItem As PlanItem
        Dim ParmChangeMsg As String
        Dim mDialogResult As DialogResult
        Dim DroppedNodeObjectID As String
        Dim PrevVisibleTreeNodeObjectID As String
        Dim TopNodeAtStart As TreeNode
        Dim SavedTreeNodeCollection As XmlDocument
        Dim rex As ForecasterException
        Dim msg As String
        Dim vbaex As ApplicationException
        Dim ex As System.Exception

        Try
            TopNodeAtStart = Nothing
            PrevVisibleTreeNodeObjectID = ""
            DroppedNodeObjectID = ""
            SourceRankChangesFlag = False
            DragDropUnderway = False
            ' TopNodeAtStart and PrevVisibleTreeNodeObjectID decide where the rebuilt tree scrolls
            ' and what it selects. For a delete they are the current top node and the node above
            ' the deleted one, as recorded by TreeViewAfterSelect.
            If ForecasterObject.IsDeleteButton(ButtonNumber) Then
                TopNodeAtStart = TreeView1.TopNode
                PrevVisibleTreeNodeObjectID = SavedPrevVisibleTreeNodeObjectID
                'call the subroutine to perform the actual delete or exit if changed mind
                If HandleDeleteRequest(ForecasterObject) = True Then
                    SourceRankChangesFlag = True
                    DragDropUnderway = True
                    'Close all calculation forms
                    Call DisplayManager.CloseAllCalculationDisplays(True)
                    ' The object is already removed when this message comes back, so the message
                    ' is shown and the updates and rebuild below still run.
                    ParmChangeMsg = ProcessAllParameterChangeInstructions(ForecasterObject)
                    If ParmChangeMsg.Length > 0 Then
                        MyMsgBox(ParmChangeMsg, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                    End If

                    Call UpdateAccountObjectsAfterSourceRankEdit()
                    Call EstablishShortFallRanking()

                Else
                    Exit Sub
                End If
            Else
                If ButtonNumber <> -1 Then
                    ' The params item's specified-payout flag is copied into its pending field, so
                    ' the pending value starts equal to the current one when the dialog opens.
                    ParametersCollection.Item(1).PendingSpecifiedPayoutSequence = ParametersCollection.Item(1).IsSpecifiedPayoutSequence
                    ' Snapshot of every object taken before anything is added, so a cancel can
                    ' rebuild the collections exactly as they were.
                    SavedTreeNodeCollection = BuildXMLDocFromForecasterObjects()
                    SelectedPlanItem = ForecasterObject.GetDataEntryTargetObject(ButtonNumber)
                    ' For a drag copy, the dropped object's BuildXMLItemNode is called with the
                    ' new item, and the scroll restore uses the top node captured at the drop.
                    ' Otherwise the current top node is used and is also saved for a possible
                    ' cancel.
                    If Not DragDroppedNodeObject Is Nothing Then
                        TopNodeAtStart = SavedTopNodeAfterDrop
                        DroppedNodeObjectID = DragDroppedNodeObject.ObjectIDStamp
                        Call DragDroppedNodeObject.BuildXMLItemNode(Nothing, Nothing, 0, SelectedPlanItem)
                    Else
                        TopNodeAtStart = TreeView1.TopNode
                        SavedTopNodeAtStart = TopNodeAtStart
                    End If
                    ' By default the new or edited item is selected after the rebuild.
                    PrevVisibleTreeNodeObjectID = SelectedPlanItem.ObjectIDStamp

                    Call DisplayManager.CloseAllCalculationDisplays(True)

                    'Disable the Run Monte Carlo menu item
                    RunMonteCarloToolStripMenuItem.Enabled = False

                    'Disable the Run Monte Carlo and Decision Rules icons
                    RunMonteCarloToolStripButton.Enabled = False
                    DecisionRulesToolStripButton.Enabled = False

                    'call data entry dialog for user to enter new information or change the item
                    DialogFormDataEntry = New FormDataEntry
                    DialogFormDataEntry.Owner = Me
                    DialogFormDataEntry.InitializeDataEntryDialog(SelectedPlanItem, False, False)
                    mDialogResult = DialogFormDataEntry.ShowDialog()
                    If mDialogResult = DialogResult.OK Then
                        SelectedPlanItem.aaTitle = SelectedPlanItem.Title
                    Else
                        CancelInPlay = True
                        'If a cancel occurs in the middle of an object add, the temporary object must 
                        'be deleted to restore the object collections in their correct relationship.
                        'Therefore, the objectcollections are cleared and rebuilt from an xml doc.
                        TopNodeAtStart = SavedTopNodeAtStart
                        ' After a cancel, the new item no longer exists. The selection therefore
                        ' goes back to the dropped node for a drag copy, or otherwise to the node
                        ' selected before the dialog.
                        If DroppedNodeObjectID.Length > 0 Then
                            PrevVisibleTreeNodeObjectID = DroppedNodeObjectID
                        Else
                            PrevVisibleTreeNodeObjectID = SavedSelectedTreeNodeObjectID
                        End If
                        ' Clearing everything and rebuilding from the snapshot removes the
                        ' half-added item. BackOutSourceRankEditChanges then runs on the rebuilt
                        ' objects.
                        RemoveAllObjects()
                        BuildObjectsFromXMLDoc(SavedTreeNodeCollection)

                        Call BackOutSourceRankEditChanges()
                    End If

                    ' Parameters is assigned again after the objects may have been recreated. A
                    ' start year of 0 is replaced by the year of Now, and the tax tables are then
                    ' loaded for the resulting year.
                    Parameters = ParametersCollection.AddNewItem(Nothing)
                    If Parameters.PlanCalculationStartYear = 0 Then
                        Parameters.PlanCalculationStartYear = CShort(Year(Now))
                    End If
                    InitializeTaxTables(Parameters.PlanCalculationStartYear)

                    'Monte Carlo must be able to scan for ParameterChange instructions affecting any
                    'ind data object's ROI or living expenses in any year, regardless if a display dialog
                    'is currently open. These routines are called to create these dictionaries.
                    Call BuildAllParamChangeDictionaries()
                    Call MergeParamChangeDictionaries(Parameters)
                    ' Source ranks are updated only when the edit was kept. SourceRankChangesFlag
                    ' follows FormMDI.DataIsChanged, so an OK with no real change leaves the menus
                    ' as they were.
                    If CancelInPlay = False Then
                        'Update the SourceRank objects
                        Call UpdateAccountObjectsAfterSourceRankEdit()
                        If FormMDI.DataIsChanged() = True Then
                            SourceRankChangesFlag = True
                        End If
                    End If

                    Call EstablishShortFallRanking()
                    Application.DoEvents()

                    ' Dispose of dialogform data entry
                    DialogFormDataEntry.Dispose()
                    ' The dialog is disposed after both OK and Cancel, before the tree is rebuilt.
                    DialogFormDataEntry = Nothing
                Else
                    Exit Sub ' the Delete key on a node that can't be deleted does nothing
                End If
            End If
            ' Menus are reset only when something changed; the rebuild, scroll and selection
            ' always run. The scroll target is read from the Tag of TopNodeAtStart, a node from
            ' before the rebuild that still points to its PlanItem after the nodes are cleared.
            If SourceRankChangesFlag = True Then Call ResetUserMenusAndIcons()
            Call BuildNewTreeView()
            Call SetTreeViewScrollPosition(CStr(TopNodeAtStart.Tag.ObjectIDStamp))
            Call SelectTreeNode(PrevVisibleTreeNodeObjectID)
            Application.DoEvents()

        Catch rex
            msg = rex.Message
            If rex.InnerException IsNot Nothing Then
                msg = rex.InnerException.Message & vbCrLf & msg
            End If
            MyMsgBox(msg, MsgBoxStyle.Exclamation, _
                 "Forecaster", MessageBoxButtons.OK)
        Catch vbaex
            ExceptionManager.Publish(vbaex)
            MyMsgBox(vbaex.Message & vbCrLf & vbCrLf & "1. DataEntryDialog_Request.", _
                MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)

        Catch ex
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "2. DataEntryDialog_Request.", _
                MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Called after any change. Save, Save As and Calculate become available, while Monte Carlo and
    ''' Decision Rules stay off until they are enabled elsewhere.
    ''' </summary>
    Public Sub ResetUserMenusAndIcons()
        Me.SaveAsToolStripMenuItem.Enabled = True
        Me.SaveToolStripMenuItem.Enabled = True
        Me.SaveForecastToolStripButton.Enabled = True
        Me.CalculateForecastToolStripMenuItem.Enabled = True
        Me.CalculateForecastToolStripButton.Enabled = True
        Me.RunMonteCarloToolStripMenuItem.Enabled = False
        Me.RunMonteCarloToolStripButton.Enabled = False
        Me.DecisionRulesToolStripButton.Enabled = False
    End Sub

    ''' <summary>
    ''' Returns the last node in display order by following the last child at every level from the
    ''' last root node, whether or not those nodes are expanded. Returns Nothing for an empty tree.
    ''' </summary>
    Public Function GetBottomTreeNode() As TreeNode
        'Will need to be modified if there is more than one node at outline level
        Dim TheTreeNode As TreeNode = Nothing
        If Me.TreeView1.Nodes.Count > 0 Then
            Call CallRecursiveGetBottomTreeNode(Me.TreeView1.Nodes(Me.TreeView1.Nodes.Count - 1), TheTreeNode)
        End If
        Return TheTreeNode
    End Function

    Private Sub CallRecursiveGetBottomTreeNode(ByVal Node As TreeNode, ByRef TheTreeNode As TreeNode)
        If Node.Nodes.Count > 0 Then
            Call CallRecursiveGetBottomTreeNode(Node.Nodes(Node.Nodes.Count - 1), TheTreeNode)
        Else
            TheTreeNode = Node
        End If
    End Sub

    ''' <summary>
    ''' Depth-first search over all roots for the node whose PlanItem ObjectIDStamp equals TargetID.
    ''' TheTreeNode is left unchanged when nothing matches, so callers see whatever it held before.
    ''' </summary>
    Public Sub GetTreeNode(ByVal TargetID As String, ByRef TheTreeNode As TreeNode)
        ' Find given treenode
        Dim n As Integer
        For n = 0 To TreeView1.Nodes.Count - 1
            If CallRecursiveGetTreeNode(TreeView1.Nodes(n), TargetID, TheTreeNode) = False Then Exit Sub
        Next
    End Sub

    ''' <summary>
    ''' Returning False means found and stops the search at every level; True means keep looking.
    ''' Every node visited must carry a PlanItem Tag, because the Tag is cast without a Nothing
    ''' check.
    ''' </summary>
    Private Function CallRecursiveGetTreeNode(ByVal Node As System.Windows.Forms.TreeNode, ByVal TargetID As String, _
                                              ByRef TheTreeNode As TreeNode) As Boolean
        'call recursive to find tree node for passed TargetID
        If CType(Node.Tag, PlanItem).ObjectIDStamp = TargetID Then
            TheTreeNode = Node
            Return False
        End If
        Dim Str As String
        Dim i As Integer
        Str = Node.Text
        For i = 0 To Node.Nodes.Count - 1
            If CallRecursiveGetTreeNode(Node.Nodes(i), TargetID, TheTreeNode) = False Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Selects by ObjectIDStamp; the Integer overload matches MyID instead. Setting SelectedNode
    ''' raises TreeViewAfterSelect, which refreshes the grid, the toolbar and the help text.
    ''' </summary>
    Public Sub SelectTreeNode(ByVal TargetID As String)
        ' Select given treenode
        Dim n As Integer
        For n = 0 To TreeView1.Nodes.Count - 1
            If CallRecursiveSelectTreeNode(TreeView1.Nodes(n), TargetID) = False Then Exit Sub
        Next
    End Sub

    Public Sub SelectTreeNode(ByVal TargetID As Integer)
        ' Select given treenode
        Dim n As Integer
        For n = 0 To TreeView1.Nodes.Count - 1
            If CallRecursiveSelectTreeNode(TreeView1.Nodes(n), TargetID) = False Then Exit Sub
        Next
    End Sub

    Private Function CallRecursiveSelectTreeNode(ByVal Node As System.Windows.Forms.TreeNode, ByVal TargetID As String) As Boolean
        'call recursive to select tree node for passed TargetID
        If CType(Node.Tag, PlanItem).ObjectIDStamp = TargetID Then
            TreeView1.SelectedNode = Node
            Return False
        End If
        Dim Str As String
        Dim i As Integer
        Str = Node.Text
        For i = 0 To Node.Nodes.Count - 1
            If CallRecursiveSelectTreeNode(Node.Nodes(i), TargetID) = False Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Unlike the String version, this one skips nodes that have no Tag.
    ''' </summary>
    Private Function CallRecursiveSelectTreeNode(ByVal Node As System.Windows.Forms.TreeNode, ByVal TargetID As Integer) As Boolean
        'call recursive to select tree node for passed TargetID
        If Not (Node.Tag Is Nothing) AndAlso CType(Node.Tag, PlanItem).MyID = TargetID Then
            TreeView1.SelectedNode = Node
            Return False
        End If
        Dim Str As String
        Dim i As Integer
        Str = Node.Text
        For i = 0 To Node.Nodes.Count - 1
            If CallRecursiveSelectTreeNode(Node.Nodes(i), TargetID) = False Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Each toolbar button forwards the PlanItem in its Tag together with its fixed number, 1 to 8.
    ''' The object decides what that number means through GetDataEntryTargetObject and
    ''' IsDeleteButton.
    ''' </summary>
    Private Sub Button1ToolStripButton_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles Button1ToolStripButton.Click
        Call Me.DataEntryDialog_Request(CType(sender.Tag, PlanItem), 1)
    End Sub

    Private Sub Button2ToolStripButton_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles Button2ToolStripButton.Click
        Call Me.DataEntryDialog_Request(CType(sender.Tag, PlanItem), 2)
    End Sub

    Private Sub Button3ToolStripButton_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles Button3ToolStripButton.Click
        Call Me.DataEntryDialog_Request(CType(sender.Tag, PlanItem), 3)
    End Sub

    Private Sub Button4ToolStripButton_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles Button4ToolStripButton.Click
        Call Me.DataEntryDialog_Request(CType(sender.Tag, PlanItem), 4)
    End Sub

    Private Sub Button5ToolStripButton_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles Button5ToolStripButton.Click
        Call Me.DataEntryDialog_Request(CType(sender.Tag, PlanItem), 5)
    End Sub

    Private Sub Button6ToolStripButton_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles Button6ToolStripButton.Click
        Call Me.DataEntryDialog_Request(CType(sender.Tag, PlanItem), 6)
    End Sub

    Private Sub Button7ToolStripButton_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles Button7ToolStripButton.Click
        Call Me.DataEntryDialog_Request(CType(sender.Tag, PlanItem), 7)
    End Sub

    Private Sub Button8ToolStripButton_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles Button8ToolStripButton.Click
        Call Me.DataEntryDialog_Request(CType(sender.Tag, PlanItem), 8)
    End Sub

    ''' <summary>
    ''' The confirmation uses the text of the node selected last. Only a Yes removes the object
    ''' through RemoveThisObject and returns True. A No leaves the plan unchanged, and
    ''' DataEntryDialog_Request then exits.
    ''' </summary>
    Private Function HandleDeleteRequest(ByVal ForecasterObject As PlanItem) As Boolean
        Dim ReturnFlag As Boolean
        Dim ReturnedRelatedObject As PlanItem = Nothing

        If MyMsgBox("Delete " & ForecasterObject.ObjectType & _
            " """ & SavedSelectedTreeNodeText & """?", MsgBoxStyle.Question, _
            "Forecaster - Confirm Delete?", MessageBoxButtons.YesNo) = MsgBoxResult.Yes Then

            ReturnedRelatedObject = RemoveThisObject(ForecasterObject)
            ReturnFlag = True
        Else
            'don't delete and return false
        End If
        Return ReturnFlag
    End Function
#End Region

#Region " Outline treeview "
    ''' <summary>
    ''' The Delete key sends -1. DataEntryDialog_Request deletes only if the selected object's
    ''' IsDeleteButton accepts -1; otherwise it returns without opening a dialog.
    ''' </summary>
    Private Sub TreeViewKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TreeView1.KeyUp
        'handles delete key processing for selected item
        Dim ThisTreeView As TreeView = CType(sender, System.Windows.Forms.TreeView)
        Dim ButtonNumber As Integer
        Dim ForecasterObject As PlanItem
        Dim rex As ForecasterException
        Dim msg As String
        Dim vbaex As ApplicationException
        Dim ex As Exception

        Try
            If e.KeyCode = Keys.Delete Then
                ForecasterObject = CType(ThisTreeView.SelectedNode.Tag, PlanItem)
                ButtonNumber = -1

                'call routine to process request
                Call DataEntryDialog_Request(ForecasterObject, ButtonNumber)
                Application.DoEvents()
            End If

        Catch rex
            msg = rex.Message
            If rex.InnerException IsNot Nothing Then
                msg = rex.InnerException.Message & vbCrLf & msg
            End If
            MyMsgBox(msg, MsgBoxStyle.Exclamation, _
                 "Forecaster", MessageBoxButtons.OK)
        Catch vbaex
            ExceptionManager.Publish(vbaex)
            MyMsgBox(vbaex.Message & vbCrLf & vbCrLf & "1. TreeViewKeyUp.", _
                MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "2. TreeViewKeyUp.", _
                MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Parameter-change collections show their own grid on mouse up rather than in
    ''' TreeViewAfterSelect. The node is selected first if it is not already the saved selection.
    ''' The right button merges the parent's changes and shows the merged dictionary, while the left
    ''' button shows only this collection's own dictionary.
    ''' </summary>
    Private Sub TreeView1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView1.MouseUp
        Dim SelectedForecasterObject As PlanItem
        Dim ThisTreeView As TreeView
        Dim SelectedTreeViewHitTestInfo As TreeViewHitTestInfo
        Dim ex As System.Exception
        Dim SelectedCollectionObject As PlanItem

        Try
            ' Releasing the mouse ends any pending drag auto-scroll.
            Timer1.Enabled = False
            ThisTreeView = CType(sender, System.Windows.Forms.TreeView)
            SelectedTreeViewHitTestInfo = ThisTreeView.HitTest(e.X, e.Y)
            If SelectedTreeViewHitTestInfo Is Nothing OrElse _
                SelectedTreeViewHitTestInfo.Node Is Nothing OrElse _
                SelectedTreeViewHitTestInfo.Node.Tag Is Nothing Then Exit Sub
            SelectedForecasterObject = CType(SelectedTreeViewHitTestInfo.Node.Tag, PlanItem)
            SelectedCollectionObject = SelectedForecasterObject
            'Exit Sub for collections not containing parameterchanges
            If SelectedCollectionObject.ObjectType <> "collection" OrElse _
                SelectedCollectionObject.CollectionType <> "parameterchange" Then Exit Sub
            If SavedSelectedTreeNodeObjectID <> SelectedCollectionObject.ObjectIDStamp Then
                TreeView1.SelectedNode = SelectedTreeViewHitTestInfo.Node
            End If
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Call MergeParamChangeDictionaries(SelectedCollectionObject.Parent)
                Call ShowParmChanges(SelectedCollectionObject.MergedParamChangeDictionary)
            ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
                Call ShowParmChanges(SelectedCollectionObject.ParamChangeDictionary)
            End If
            SelectedCollectionObject = Nothing
        Catch ex
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "1. TreeView1_MouseUp", _
                MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' When DoubleClickInstructs is on, this toggles IgnoreNow on an instruction item and restyles
    ''' only that node, without a rebuild. The Save button then follows FormMDI.DataIsChanged, so
    ''' toggling back to the saved state disables Save again.
    ''' </summary>
    Private Sub TreeViewDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView1.DoubleClick

        Dim ThisTreeView As TreeView
        Dim ForecasterCollectionObject As PlanItem
        Dim errnumber As Integer
        Dim rex As ForecasterException
        Dim msg As String
        Dim vbaex As ApplicationException
        Dim ex As Exception
        Dim ForecasterObject As PlanItem

        If DoubleClickInstructs = False Then Exit Sub

        Try
            'Toggle the ignore state of the double clicked instruction
            ThisTreeView = CType(sender, System.Windows.Forms.TreeView)
            If ThisTreeView.SelectedNode IsNot Nothing AndAlso ThisTreeView.SelectedNode.Tag IsNot Nothing Then

                ForecasterCollectionObject = CType(ThisTreeView.SelectedNode.Tag, PlanItem)
                ForecasterObject = ForecasterCollectionObject
                Select Case ForecasterObject.ObjectType
                    Case "parameterchange", "transfer", "cost", "withdrawal", "deposit", _
                        "beneficiary"
                        errnumber = 0
                        If ForecasterObject.IgnoreNow = True Then
                            ForecasterObject.IgnoreNow = False
                            ThisTreeView.SelectedNode.NodeFont = NormalFontValue
                            ThisTreeView.SelectedNode.ForeColor = Color.Black
                        Else
                            ForecasterObject.IgnoreNow = True
                            ThisTreeView.SelectedNode.NodeFont = StrikeoutFontValue
                            ThisTreeView.SelectedNode.ForeColor = Color.Red
                        End If
                End Select

                ForecasterObject = Nothing

                ' The dictionaries are rebuilt for any double-clicked node that has a Tag, not
                ' only for instruction types, so the ignore state is reflected in them.
                Call BuildAllParamChangeDictionaries()
                Call MergeParamChangeDictionaries(Parameters)

                If FormMDI.DataIsChanged Then
                    DataChanged = True
                    Me.SaveForecastToolStripButton.Enabled = True
                Else
                    Me.SaveForecastToolStripButton.Enabled = False
                End If
            End If
        Catch rex
            msg = rex.Message
            If rex.InnerException IsNot Nothing Then
                msg = rex.InnerException.Message & vbCrLf & msg
            End If
            MyMsgBox(msg, MsgBoxStyle.Exclamation, _
                 "Forecaster", MessageBoxButtons.OK)
        Catch vbaex
            ExceptionManager.Publish(vbaex)
            MyMsgBox(vbaex.Message & vbCrLf & vbCrLf & "1. TreeViewAfterSelect.", _
                MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "2. TreeViewAfterSelect.", _
                MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Any click on the tree returns to the Data tab.
    ''' </summary>
    Private Sub TreeViewClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView1.Click
        Dim ex As System.Exception

        Try
            TabControl1.SelectedTab = TabPageData

        Catch ex
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "1. TreeView1_MouseUp", _
                MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End Try

    End Sub

    Private Sub TreeViewAfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        ' 1) Set up grid
        ' 2) Set up tool bar
        ' 3) Load help text
        ' 4) remember previous visible object ObjectID in case delete is a cancel
        Dim ThisTreeView As TreeView
        Dim ForecasterCollectionObject As PlanItem
        Dim PrevForecasterObject As PlanItem
        Dim msg As String
        Dim rex As ForecasterException
        Dim vbaex As ApplicationException
        Dim ex As Exception
        Dim ForecasterObject As PlanItem

        Try

            ThisTreeView = CType(sender, System.Windows.Forms.TreeView)
            If ThisTreeView.SelectedNode IsNot Nothing AndAlso ThisTreeView.SelectedNode.Tag IsNot Nothing Then
                ' If the node above is a collection with a single item, the parent's ID is saved
                ' instead. Deleting that only item leaves the collection empty, and an empty
                ' instruction collection gets no node on rebuild, so the parent is the nearest
                ' node that will still exist.
                If ThisTreeView.SelectedNode.PrevVisibleNode IsNot Nothing AndAlso _
                        ThisTreeView.SelectedNode.PrevVisibleNode.Tag IsNot Nothing Then

                    PrevForecasterObject = CType(ThisTreeView.SelectedNode.PrevVisibleNode.Tag, PlanItem)
                    If PrevForecasterObject.ObjectType = "collection" AndAlso _
                        PrevForecasterObject.theCollection.Count = 1 Then
                        If Not PrevForecasterObject.Parent.ObjectIDStamp Is Nothing Then
                            SavedPrevVisibleTreeNodeObjectID = PrevForecasterObject.Parent.ObjectIDStamp
                        End If
                    Else
                        SavedPrevVisibleTreeNodeObjectID = PrevForecasterObject.ObjectIDStamp
                    End If
                End If

                ForecasterCollectionObject = CType(ThisTreeView.SelectedNode.Tag, PlanItem)
                ForecasterObject = ForecasterCollectionObject
                ' The ID and text are kept for the delete prompt in HandleDeleteRequest and for
                ' restoring the selection after a cancelled dialog.
                SavedSelectedTreeNodeObjectID = ForecasterObject.ObjectIDStamp
                SavedSelectedTreeNodeText = ThisTreeView.SelectedNode.Text
                ' Collections of parameter change objects have their own datagridview
                ' and aren't set up on the outline screen grid.
                If ForecasterObject.ObjectType = "collection" AndAlso _
                    ForecasterObject.CollectionType = "parameterchange" Then
                    'grid is shown on mouse up
                Else
                    'Display properties in the outline datagridview1 
                    If Not DataGridViewParmChanges Is Nothing Then
                        DataGridViewParmChanges.Visible = False
                    End If
                    DataGridView1.Visible = True

                    'Show the DataGridView1
                    DataGridView1.BringToFront()
                    ' Rows are cleared so PopulateOutlineGrid fills the grid only with the new
                    ' selection's properties.
                    DataGridView1.RowCount = 0
                    Call ForecasterObject.PopulateOutlineGrid(Me.DataGridView1, False)
                    Call ResizeColWidths(Me.DataGridView1)
                End If
                ' Set toolbar for new selection
                Call ForecasterObject.ConfigureToolStrip(ToolStrip1)

                ' Set help field for indv planning item selected 
                Call ForecasterObject.LoadHelpTabText(Me)

                'Select the Data tab
                ForecasterObject = Nothing
                TabControl1.SelectedTab = TabPageData


            End If

        Catch rex
            msg = rex.Message
            If rex.InnerException IsNot Nothing Then
                msg = rex.InnerException.Message & vbCrLf & msg
            End If
            MyMsgBox(msg, MsgBoxStyle.Exclamation, _
                 "Forecaster", MessageBoxButtons.OK)
        Catch vbaex
            ExceptionManager.Publish(vbaex)
            MyMsgBox(vbaex.Message & vbCrLf & vbCrLf & "1. TreeViewAfterSelect.", _
                MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "2. TreeViewAfterSelect.", _
                MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub
#End Region

#Region " Params Changed DataGridViewParmChanges DataGridView "
    Private Sub DataGridViewParmChanges_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ThisDataGridView As DataGridView
        ThisDataGridView = CType(sender, System.Windows.Forms.DataGridView)
        ThisDataGridView.ClearSelection()
    End Sub

    Private Sub DataGridViewParmChanges_Resize(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim FormOutlineDataGridView As DataGridView
        FormOutlineDataGridView = CType(sender, System.Windows.Forms.DataGridView)
        Call DataGridViewParmChangesResize(FormOutlineDataGridView)
    End Sub

    ''' <summary>
    ''' Spreads the available width over the columns in proportion to their minimum widths, but only
    ''' when those minimums together are narrower than the grid. The eight parameter-change columns
    ''' have minimums summing to 390; a grid 784 pixels wide gives 780, so every column doubles, for
    ''' example Year goes from 50 to 100. If not every column is then displayed, a second pass
    ''' subtracts the vertical scroll bar width. At most two passes run.
    ''' </summary>
    Private Sub DataGridViewParmChangesResize(ByVal theDataGridView As DataGridView)
        Dim ccw As Integer   'Current Column Width
        Dim loop2 As Integer = 0
        Static ResizeCalled As Boolean = False
        Dim tcw As Integer 'Target Column Widths
        Dim i As Integer
        Dim j As Integer
        Dim dg As DataGridView

        ' The Static flag blocks re-entry, since changing widths and visibility below can raise
        ' Resize again while this call is still running.
        If ResizeCalled = True Then
            Exit Sub 'Resize Event stacking
        End If

        dg = theDataGridView
        ' A grid with no columns or under 10 pixels wide keeps its current widths.
        If dg.Columns.Count = 0 OrElse dg.Width < 10 Then Exit Sub


        dg.SuspendLayout()   'SuspendLayout prevents the Resize Event stacking
        ResizeCalled = True
        tcw = dg.Width - 4
        For i = 0 To dg.Columns.Count - 1
            ccw = ccw + dg.Columns.Item(i).MinimumWidth
        Next
        Do
            If ccw >= tcw OrElse loop2 > 1 Then Exit Do

            dg.Visible = False
            For j = 0 To dg.Columns.Count - 1
                ' CInt rounds each share, so the columns can total a pixel or so more or less than
                ' tcw.
                dg.Columns.Item(j).Width = CInt(tcw * (dg.Columns.Item(j).MinimumWidth / ccw))
            Next
            loop2 = loop2 + 1
            If dg.DisplayedColumnCount(False) = dg.Columns.Count Then Exit Do
            tcw = dg.Width - System.Windows.Forms.SystemInformation.VerticalScrollBarWidth - 4
        Loop
        dg.Visible = True
        ResizeCalled = False ' Allow any legitimate events to call this routine
        dg.ResumeLayout()
        dg = Nothing
    End Sub

    ''' <summary>
    ''' Hides DataGridView1 and shows the parameter-change grid in its place. The grid is created
    ''' once inside Panel1 with its handlers hooked, and its eight columns are rebuilt on every
    ''' call. Each dictionary entry becomes one row, and a negative field value means not set, so
    ''' that cell stays empty. A Nothing or empty dictionary exits right after the columns are
    ''' rebuilt.
    ''' </summary>
    Public Sub ShowParmChanges(ByRef ParamChangeDictionary As Dictionary(Of Integer, ParmChange))
        'Show the DataGridViewParmChanges and populate it with the parameter changes by year
        Dim dgvr As DataGridViewRow
        Dim ObjectParamChange As ParmChange
        Dim DataGridViewRowCount As Integer
        Dim KV As KeyValuePair(Of Integer, ParmChange)
        Dim LeastDataGridViewRows As DataGridViewRowCollection

        Me.DataGridView1.Visible = False

        If DataGridViewParmChanges Is Nothing Then
            DataGridViewParmChanges = CreateDataGridView(Me.Panel1, Me.ToolStrip1.Height)
            AddHandler DataGridViewParmChanges.SelectionChanged, AddressOf Me.DataGridViewParmChanges_SelectionChanged
            AddHandler DataGridViewParmChanges.Resize, AddressOf Me.DataGridViewParmChanges_Resize
        End If

        DataGridViewParmChanges.Visible = True

        With DataGridViewParmChanges
            ' Setting ColumnCount to 0 removes every column, so the Add calls below cannot create
            ' duplicates.
            .ColumnCount = 0
            .Columns.Add("Col1", "Year")
            .Columns("Col1").Width = 50
            .Columns("Col1").MinimumWidth = 50

            .Columns.Add("Col2", "ROI")
            .Columns("Col2").Width = 40
            .Columns("Col2").MinimumWidth = 40

            .Columns.Add("Col3", "Fed Tax")
            .Columns("Col3").Width = 40
            .Columns("Col3").MinimumWidth = 40

            .Columns.Add("Col4", "State Tax")
            .Columns("Col4").Width = 40
            .Columns("Col4").MinimumWidth = 40

            .Columns.Add("Col5", "Fed Cap Gains Tax")
            .Columns("Col5").Width = 50
            .Columns("Col5").MinimumWidth = 50

            .Columns.Add("Col6", "COLA")
            .Columns("Col6").Width = 40
            .Columns("Col6").MinimumWidth = 40

            .Columns.Add("Col7", "Retirement Living Expense")
            .Columns("Col7").Width = 70
            .Columns("Col7").MinimumWidth = 70

            .Columns.Add("Col8", "Individual Gift Tax Exclusion")
            .Columns("Col8").Width = 60
            .Columns("Col8").MinimumWidth = 60

            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
            .EditMode = DataGridViewEditMode.EditProgrammatically
            .ReadOnly = True
            .RowHeadersWidth = 4
            .RowHeadersVisible = False
            .ScrollBars = ScrollBars.Both
            .BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            .Dock = System.Windows.Forms.DockStyle.Fill
            .Visible = True
            .Show()
            .BringToFront()
        End With

        If ParamChangeDictionary Is Nothing OrElse ParamChangeDictionary.Count = 0 Then Exit Sub
        ObjectParamChange = New ParmChange
        LeastDataGridViewRows = DataGridViewParmChanges.Rows
        DataGridViewRowCount = 0
        LeastDataGridViewRows.Clear()

        For Each KV In ParamChangeDictionary
            ObjectParamChange = KV.Value
            dgvr = New DataGridViewRow
            LeastDataGridViewRows.Add(dgvr)

            'add a row for the next year and add all the data

            'Year col
            If ObjectParamChange.EffectiveYear >= 0 Then
                LeastDataGridViewRows(DataGridViewRowCount).Cells(0).Value = ObjectParamChange.EffectiveYear.ToString
            End If

            'ROI
            If ObjectParamChange.EarningsRate >= 0 Then
                LeastDataGridViewRows(DataGridViewRowCount).Cells(1).Value = _
                    ModuleSubRoutines.FormatPercent(ObjectParamChange.EarningsRate)
            End If

            'Fed tax
            If ObjectParamChange.FederalIncomeTax >= 0 Then
                LeastDataGridViewRows(DataGridViewRowCount).Cells(2).Value = _
                    ModuleSubRoutines.FormatPercent(ObjectParamChange.FederalIncomeTax)
            End If

            'State tax
            If ObjectParamChange.StateIncomeTax >= 0 Then
                LeastDataGridViewRows(DataGridViewRowCount).Cells(3).Value = _
                    ModuleSubRoutines.FormatPercent(ObjectParamChange.StateIncomeTax)
            End If

            'CapGains tax
            If ObjectParamChange.CapitalGainsTax >= 0 Then
                LeastDataGridViewRows(DataGridViewRowCount).Cells(4).Value = _
                    ModuleSubRoutines.FormatPercent(ObjectParamChange.CapitalGainsTax)
            End If

            'Inflation rate
            If ObjectParamChange.InflationRate >= 0 Then
                LeastDataGridViewRows(DataGridViewRowCount).Cells(5).Value = _
                    ModuleSubRoutines.FormatPercent(ObjectParamChange.InflationRate)
            End If

            'Living expense
            If ObjectParamChange.LivingExpenseAdjusted >= 0 Then
                ' Living expense shows only the first form that is set, in this priority order: an
                ' adjusted dollar amount, then a change factor shown as a percent away from 1,
                ' then a specified amount. For example, a factor of 1.05 shows
                ' FormatPercent(0.05), and 0.9 shows a minus sign before FormatPercent(0.1).
                LeastDataGridViewRows(DataGridViewRowCount).Cells(6).Value = _
                    ModuleDataSubRoutines.FormatDollars(ObjectParamChange.LivingExpenseAdjusted, "###,###,###,##0")
            ElseIf ObjectParamChange.LivingExpenseChangeFactor >= 0 Then
                If ObjectParamChange.LivingExpenseChangeFactor >= 1 Then
                    LeastDataGridViewRows(DataGridViewRowCount).Cells(6).Value = _
                        ModuleSubRoutines.FormatPercent(ObjectParamChange.LivingExpenseChangeFactor - 1)
                Else
                    LeastDataGridViewRows(DataGridViewRowCount).Cells(6).Value = _
                        "-" & ModuleSubRoutines.FormatPercent(1 - ObjectParamChange.LivingExpenseChangeFactor)
                End If
            ElseIf ObjectParamChange.LivingExpenseSpecified <> -1 Then
                ' Here -1 is the not-set marker rather than any negative value, and a specified
                ' value of 0 leaves the cell empty.
                If ObjectParamChange.LivingExpenseSpecified > 0 Then
                    LeastDataGridViewRows(DataGridViewRowCount).Cells(6).Value = _
                        String.Format("{0:###,###,###,##0}", ObjectParamChange.LivingExpenseSpecified)
                ElseIf ObjectParamChange.LivingExpenseSpecified < 0 Then
                    LeastDataGridViewRows(DataGridViewRowCount).Cells(6).Value = _
                        String.Format("{0:###,###,###,##0}", ObjectParamChange.LivingExpenseSpecified)
                End If
            End If

            'Gift Tax yearly exclusion
            If ObjectParamChange.IndividualYearlyGiftTaxExclusion >= 0 Then
                LeastDataGridViewRows(DataGridViewRowCount).Cells(7).Value = _
                    ModuleDataSubRoutines.FormatDollars(ObjectParamChange.IndividualYearlyGiftTaxExclusion, "###,###,###,##0")
            End If

            DataGridViewRowCount = DataGridViewRowCount + 1
        Next
        LeastDataGridViewRows = Nothing
        ' Widths are recalculated only after all rows exist.
        DataGridViewParmChangesResize(DataGridViewParmChanges)
    End Sub

    ''' <summary>
    ''' Scrolls so that the node for theTopNodeObjectID becomes the top row. Revealing the bottom
    ''' node first scrolls to the end, and EnsureVisible on the target then scrolls back up only as
    ''' far as needed, which normally leaves it as the first visible row. If no node matches,
    ''' TheBottomTreeNode still holds the bottom node, so the view stays at the end.
    ''' </summary>
    Private Sub SetTreeViewScrollPosition(ByVal theTopNodeObjectID As String)

        Dim TheBottomTreeNode As TreeNode = Nothing

        TheBottomTreeNode = Me.GetBottomTreeNode()
        If TheBottomTreeNode IsNot Nothing Then TheBottomTreeNode.EnsureVisible()

        Call GetTreeNode(theTopNodeObjectID, TheBottomTreeNode)
        If TheBottomTreeNode IsNot Nothing Then TheBottomTreeNode.EnsureVisible()
    End Sub

    ''' <summary>
    ''' Scrolls to the last node. An empty tree makes GetBottomTreeNode return Nothing, and the
    ''' EnsureVisible call then throws.
    ''' </summary>
    Public Sub testTreeViewScrollPosition()
        Dim TheBottomTreeNode As TreeNode
        TheBottomTreeNode = Me.GetBottomTreeNode
        TheBottomTreeNode.EnsureVisible()
    End Sub

#End Region

    ''' <summary>
    ''' Records the position while the window is in its normal state, and otherwise the window
    ''' state. It is skipped once closing has begun, so teardown does not overwrite the saved
    ''' layout.
    ''' </summary>
    Private Sub FormOutline_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move
        If FormOutlineClosing Then Exit Sub

        If Me.WindowState = FormWindowState.Normal Then
            SaveWindowPosition(Me)
        Else
            SaveWindowState(Me)
        End If
    End Sub

    ''' <summary>
    ''' Same rule as FormOutline_Move, applied when the window is resized.
    ''' </summary>
    Private Sub FormOutline_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If FormOutlineClosing Then Exit Sub

        If Me.WindowState = FormWindowState.Normal Then
            SaveWindowPosition(Me)
        Else
            SaveWindowState(Me)
        End If
    End Sub
End Class
