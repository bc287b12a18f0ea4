Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml

' Writes a plan file in the version 2 layout that ReadVB6Archive reads: an array header before
' the whole and before each item, a count before each collection, and each property as a spare
' word, a type word and its value. Items carry the version 2.0.58 first.
Friend Class VB6ArchiveWriter
    Private ReadOnly Out As BinaryWriter

    Sub New(ByVal Stream As Stream)
        Out = New BinaryWriter(Stream)
        Out.Write(8192 + 12) : Out.Write(0)
    End Sub

    Sub Count(ByVal N As Integer)
        Out.Write(3) : Out.Write(3S) : Out.Write(N)
    End Sub

    ' Assets are followed by their beneficiaries, payins, payouts, transfers and deposits.
    Sub Item(ByVal ParamArray Values() As Object)
        Out.Write(8192 + 12) : Out.Write(Values.Length + 2)
        For Each Value As Object In New Object() {2S, 0S, 58S}.Concat(Values)
            Select Case Value.GetType.Name
                Case "Int16" : Out.Write(0) : Out.Write(2S) : Out.Write(CShort(Value))
                Case "Single" : Out.Write(0) : Out.Write(4S) : Out.Write(CSng(Value))
                Case "Decimal" : Out.Write(0) : Out.Write(6S) : Out.Write(CLng(CDec(Value) * 10000))
                Case "DateTime" : Out.Write(0) : Out.Write(7S) : Out.Write(CDate(Value).ToOADate)
                Case "Boolean" : Out.Write(0) : Out.Write(11S) : Out.Write(If(CBool(Value), -1S, 0S))
                Case Else
                    Dim Bytes() As Byte = Text.Encoding.GetEncoding(1252).GetBytes(CStr(Value))
                    Out.Write(0) : Out.Write(8S) : Out.Write(CShort(Bytes.Length)) : Out.Write(Bytes)
            End Select
        Next
    End Sub

    Sub Close()
        Out.Close()
    End Sub

    ' Two persons, an account with a cost, a withdrawal and a deposit, an IRA with a beneficiary
    ' and a transfer, and a pension.
    Shared Sub WritePlan(ByVal FileName As String)
        Dim W As New VB6ArchiveWriter(File.Create(FileName))
        W.Count(1)
        W.Item("Old Plan", "Old Plan", 40000D, 2010S, 2015S, 0.03F, 0.05F, 0.15F, 0.05F, "CA", "Stocks+Bonds", False, 0.1F, 0.01F, 7S, 500S, False, False)
        W.Count(2)
        W.Item("Pat", #6/15/1950#, 90S, True, True, "first", 1S, 0F)
        W.Item("Lee", #3/2/1952#, 92S, True, True, "second", 2S, 0F)
        W.Count(0)
        W.Count(1)
        W.Item("Stocks+Bonds", "Pat", "Lee", 250000D, False, False, False, True, False, False, True, False, False, False, 0F, -1.0F, -1.0F, 0F, -1.0F, False, 200000D, 0S)
        W.Count(0)
        W.Count(1)
        W.Item(1200D, 2010S, 10S, "Stocks+Bonds", "fees", False)
        W.Count(1)
        W.Item(3000D, False, 2016S, 5S, "Stocks+Bonds", "gift", False)
        W.Count(0)
        W.Count(1)
        W.Item(5000D, 2010S, 5S, "Stocks+Bonds", "savings", False)
        W.Count(0)
        W.Count(1)
        W.Item("Pat IRA", "Pat", 150000D, 2020S, True, False, False, False, False, False, -1.0F, -1.0F, False, False, True, False, "", -1.0F, 0S)
        W.Count(1)
        W.Item("Lee", False, 1S, 1.0F, 0D, "Pat IRA")
        W.Count(0)
        W.Count(0)
        W.Count(1)
        W.Item("Stocks+Bonds", False, False, 1S, 0.5F, 0D, 2020S, 1S, "Pat IRA", "rollover", False)
        W.Count(0)
        W.Count(1)
        W.Item("Pat Pension", "Pat", 2015S, True, 12000D, False, 0S, 0D, False, 0D, 0F, False, 0.15F, 0F, False, False)
        For i As Integer = 1 To 5 : W.Count(0) : Next
        W.Close()
    End Sub
End Class

Public Class PlanFileTests
    Implements IDisposable

    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "planfiles-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Mdi As FormMDI
    Private ReadOnly Mru As MruList

    ' The main window as the program's message boxes find it, with its recent-file list, an
    ' empty saved-plans list under the unregistered limit and an empty plan.
    Public Sub New()
        Directory.CreateDirectory(Folder)
        Global.Forecaster3.My.MyProject.Forms.FormMDI = Nothing
        MDIChildOutline = Nothing
        WindowRestoreComplete = False
        Mdi = Global.Forecaster3.My.MyProject.Forms.FormMDI
        Dim Version As Version = GetType(FormMDI).Assembly.GetName.Version
        VersionCaption = Version.Major & "." & Version.Minor & "." & Version.Build
        FullVersionCaption = VersionCaption & "." & Version.Revision
        Mru = New MruList("forecaster", Mdi.FileToolStripMenuItem, MruListCount)
        GetType(FormMDI).GetProperty("myMruList", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Mdi, Mru)
        PlanList.ReadUserPriviledgeFromRegistry()
        PlanList.ReadSavedFileNamesFromRegistry()
        PlanList.ClearPlanList()
        objectRoutines.RemoveAllObjects()
        FileFormatChange = False
        XMLDocSavedVersion = BuildXMLDocFromForecasterObjects()
        ' The outline is made once and kept, as the program does; its tree needs a window to
        ' report selections while the main window stays hidden.
        Mdi.NewToolStripMenuItem.PerformClick()
        MDIChildOutline.TreeView1.Handle.ToString()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Global.Forecaster3.My.MyProject.Forms.FormMDI = Nothing
        MDIChildOutline = Nothing
        Directory.Delete(Folder, True)
    End Sub

    ' Runs Action while a timer hands every modal window (message box or saved-plans dialog) to
    ' Answer, which closes it; returns the windows' titles.
    Private Shared Function Answering(ByVal Answer As Action(Of Form), ByVal Action As Action) As List(Of String)
        Dim Handled As New List(Of Form), Titles As New List(Of String)
        Using Ticker As New Timer With {.Interval = 100}
            AddHandler Ticker.Tick, Sub()
                                        For Each Open As Form In Application.OpenForms
                                            If Open.Modal AndAlso Open.Visible AndAlso Not Handled.Contains(Open) Then
                                                Handled.Add(Open) : Titles.Add(Open.Text)
                                                Answer(Open)
                                                Exit For
                                            End If
                                        Next
                                    End Sub
            Ticker.Start()
            Action()
        End Using
        Return Titles
    End Function

    Private Sub OpenRecent(ByVal FileName As String)
        Mdi.FileToolStripMenuItem.DropDownItems.OfType(Of ToolStripItem).First(Function(I) FileName.Equals(I.Tag)).PerformClick()
    End Sub

    Private Shared Function TreeTexts() As List(Of String)
        Dim Texts As New List(Of String)
        Dim Walk As Action(Of TreeNodeCollection) = Sub(Nodes)
                                                        For Each Node As TreeNode In Nodes
                                                            Texts.Add(Node.Text) : Walk(Node.Nodes)
                                                        Next
                                                    End Sub
        Walk(MDIChildOutline.TreeView1.Nodes)
        Return Texts
    End Function

    ' File/New: an empty plan in the outline, its tree, the root's grid and buttons; the Delete
    ' key on a node that can't be deleted leaves it all as it was, and on one that can, removes it.
    <Fact> Public Sub NewShowsTheEmptyOutlineAndDeleteOnTheRootDoesNothing()
        Mdi.NewToolStripMenuItem.PerformClick()

        Dim Root As TreeNode = MDIChildOutline.TreeView1.Nodes(0)
        Assert.Equal("Forecaster", Root.Text)
        Assert.Equal({"Persons", "Accounts", "IRAs & Other Plans", "Pensions & Other Incomes", "Annuities", "Insurances", "Global Plan Parameters"},
                     Root.Nodes.Cast(Of TreeNode).Select(Function(N) N.Text))
        Assert.Equal("Untitled", CurrentFileName)
        Assert.Equal("Quick Start A Plan", MDIChildOutline.Button1ToolStripButton.Text)
        Assert.Equal("Specify Plan Details", MDIChildOutline.Button2ToolStripButton.Text)
        Assert.True(MDIChildOutline.DataGridView1.Rows.Count > 0)

        Dim KeyUp As MethodInfo = GetType(FormOutline).GetMethod("TreeViewKeyUp", BindingFlags.NonPublic Or BindingFlags.Instance)
        For Each Node As TreeNode In {Root, Root.Nodes(0), Root.Nodes(6), Root.Nodes(6).Nodes(0)}
            MDIChildOutline.TreeView1.SelectedNode = Node
            Assert.Empty(Answering(Sub(Box) Box.Close(), Sub() KeyUp.Invoke(MDIChildOutline, {MDIChildOutline.TreeView1, New KeyEventArgs(Keys.Delete)})))
            Assert.Same(Node, MDIChildOutline.TreeView1.SelectedNode)
        Next
        Assert.Equal(1, ParametersCollection.Count)

        ' A deleted parameter change leaves the tree even when a remaining one is past the plan's end.
        Parameters.ParmChanges.AddNewItem().ParmChangeEffectiveYear = 2999
        Parameters.ParmChanges.AddNewItem().ParmChangeEffectiveYear = Parameters.PlanCalculationStartYear
        MDIChildOutline.BuildNewTreeView()
        MDIChildOutline.TreeView1.SelectedNode = MDIChildOutline.TreeView1.Nodes(0).Nodes(6).Nodes(0).Nodes(0).Nodes(1)
        Assert.Equal(2, Answering(Sub(Box) Box.DialogResult = DialogResult.Yes, Sub() KeyUp.Invoke(MDIChildOutline, {MDIChildOutline.TreeView1, New KeyEventArgs(Keys.Delete)})).Count)
        Assert.Single(MDIChildOutline.TreeView1.Nodes(0).Nodes(6).Nodes(0).Nodes(0).Nodes)
    End Sub

    ' Save writes the plan as Base64 of its XML and lists it under File; opening that entry
    ' brings back every item and every field, and File/Save then writes to the same file.
    <Fact> Public Sub SavedPlanOpensFromTheRecentListWithEveryItemAndField()
        For Each Name As String In {"Pat", "Lee"}
            Dim Person As PlanItem = Persons.AddNewItem()
            Person.Title = Name : Person.BirthDate = #6/15/1960# : Person.LifeExpectancy = 90
        Next
        Dim Assets As New List(Of PlanItem) From {Accounts.AddNewItem(), IRAs.AddNewItem(), Pensions.AddNewItem(), Annuities.AddNewItem(), Insurances.AddNewItem()}
        For Each Asset As PlanItem In Assets
            Asset.Title = Asset.ObjectType
            For Each Instructions As PlanItem In {Asset.Beneficiaries, Asset.Payins, Asset.Payouts, Asset.Transfers, Asset.Deposits, Asset.ParmChanges}
                If Instructions IsNot Nothing Then Instructions.AddNewItem()
            Next
        Next
        Parameters.ParmChanges.AddNewItem()
        ' Every field the file holds gets a value of its own kind that no constructor gives, so a
        ' field that is not written or not read back shows.
        Dim Plan As XmlDocument = BuildXMLDocFromForecasterObjects()
        Dim K As Integer = 0
        For Each Leaf As XmlNode In Plan.SelectNodes("//*[text()]")
            K += 1
            Dim Field As FieldInfo = GetType(PlanItem).GetField(Leaf.Name, BindingFlags.IgnoreCase Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance)
            Select Case If(Field Is Nothing OrElse {"description", "seeduseiscorrect", "assignedsourcerankconversiondone", "decisionrulesinitialized"}.Contains(Leaf.Name), Leaf.Name, Field.FieldType.Name)
                Case "seeduseiscorrect", "assignedsourcerankconversiondone", "decisionrulesinitialized" : Leaf.InnerText = "True"
                Case "Boolean" : Leaf.InnerText = CStr(Not CBool(Leaf.InnerText))
                Case "Decimal", "Double", "Single" : Leaf.InnerText = CStr(CDec(Leaf.InnerText) + K / 1000D)
                Case "Int16", "Int32" : Leaf.InnerText = CStr(CInt(Leaf.InnerText) + K Mod 5 + 1)
                Case "DateTime" : Leaf.InnerText = CStr(CDate(Leaf.InnerText).AddDays(K))
                Case "description" : Leaf.InnerText = "about " & K
            End Select
        Next
        objectRoutines.RemoveAllObjects()
        BuildObjectsFromXMLDoc(Plan)
        Parameters = ParametersCollection(1)
        Parameters.PendingSpecifiedPayoutSequence = Parameters.IsSpecifiedPayoutSequence
        XMLDocSavedVersion = BuildXMLDocFromForecasterObjects()
        Dim PlanFile As String = Path.Combine(Folder, "round trip.frc")

        Assert.Equal(MsgBoxResult.Ok, Mdi.SaveFileData(PlanFile))
        Dim Saved As String = XMLDocSavedVersion.OuterXml
        Assert.Equal(Saved, Text.Encoding.ASCII.GetString(Convert.FromBase64String(File.ReadAllText(PlanFile))))
        Assert.Equal(PlanFile, Mru.GetMruFileName(1))
        objectRoutines.RemoveAllObjects()
        XMLDocSavedVersion = BuildXMLDocFromForecasterObjects()
        Assert.Empty(Answering(Sub(Box) Box.Close(), Sub() OpenRecent(PlanFile)))

        Dim Reopened As XmlDocument = BuildXMLDocFromForecasterObjects()
        Assert.Equal(Saved, Reopened.OuterXml)
        ' Left out: what Save stamps, and what the reader sets itself (IRA instruction flags from
        ' their account, the retired long-term flag, the pending payout sequence).
        Dim Stamped() As String = {"filesavedwiththisforecasterversion", "saveddate", "userregistrationdate", "prouserregistrationcode", "userid", "examplefile",
                                   "deposittoira", "distributionfromira", "taxnormallongterm", "pendingspecifiedpayoutsequence"}
        Dim Fields = Function(Doc As XmlDocument) Doc.SelectNodes("//*[text()]").Cast(Of XmlNode).Where(Function(N) Not Stamped.Contains(N.Name)).Select(Function(N) N.Name & "=" & N.InnerText)
        Assert.Equal(Fields(Plan), Fields(Reopened))
        For Each Title As String In {"Pat", "Lee", "account", "ira", "pension", "annuity", "insurance"}
            Assert.Contains(Title, TreeTexts())
        Next
        Assert.EndsWith("[round trip.frc]", Mdi.Text)
        Assert.Equal(PlanFile, DataFilePath & CurrentFileName)
    End Sub

    ' Open reads a plain-XML plan as it is, with no newer-version warning for a plan saved by 3.0.9
    ' (older than 3.0.63), and a version 2 plan after its conversion prompt, into a plan named as a
    ' new .frc file; cancelling that prompt keeps the plan that was open, shown. A plan opened by a
    ' bare name from the current folder is saved back to that file.
    <Fact> Public Sub PlainXmlAndVersion2PlansOpen()
        Dim PlainFile As String = Path.Combine(Folder, "plain.xml")
        File.WriteAllText(PlainFile, "<?xml version=""1.0""?>
<forecaster><parameters><params><title>Plain Plan</title><planyearlybuyingpower>40000</planyearlybuyingpower>
<plancalculationstartyear>2025</plancalculationstartyear><seeduseiscorrect>True</seeduseiscorrect>
<assignedsourcerankconversiondone>True</assignedsourcerankconversiondone>
<filesavedwiththisforecasterversion>3.0.9.0</filesavedwiththisforecasterversion></params></parameters>
<persons><person><title>Pat</title><isaspouse>True</isaspouse></person><person><title>Lee</title></person></persons>
<accounts><account><title>Savings</title><initialowner>Pat</initialowner><startingvalue>250000</startingvalue>
<deposits><deposit><depositamount>5000</depositamount><depositstartyear>2025</depositstartyear></deposit></deposits>
</account><account><title>Checking</title></account></accounts></forecaster>")
        Mru.Add(PlainFile)
        Assert.Empty(Answering(Sub(Box) Box.Close(), Sub() OpenRecent(PlainFile)))

        Assert.Equal("Plain Plan", Parameters.Title)
        Assert.Equal(2, Persons.Count)
        Assert.Equal(250000D, Accounts(1).StartingValue)
        ' Checking's starting value is not set (-1), so the plan's balance is Savings' alone
        Assert.Equal(250000D, GetTotalInvestmentBalance())
        Assert.Equal(5000D, Accounts(1).Deposits(1).DepositAmount)
        Assert.Contains("Checking", TreeTexts())
        Assert.Equal("plain.xml", CurrentFileName)

        Dim OldFile As String = Path.Combine(Folder, "old plan.for")
        VB6ArchiveWriter.WritePlan(OldFile)
        Mru.Add(OldFile)
        Assert.Single(Answering(Sub(Box) Box.DialogResult = DialogResult.Cancel, Sub() OpenRecent(OldFile)))
        Assert.Equal("Plain Plan", Parameters.Title)
        Assert.Equal("plain.xml", CurrentFileName)
        Assert.Contains("Checking", TreeTexts())

        Assert.Equal({"Forecaster - Open Version 2 File Format?"}, Answering(Sub(Box) Box.DialogResult = DialogResult.OK, Sub() OpenRecent(OldFile)))
        Assert.Equal("Old Plan", Parameters.Title)
        Assert.Equal("Stocks+Bonds", Parameters.SurplusPayoutDestinationTitle)
        Assert.Equal(0.15D, Parameters.YourFederalTaxRate)
        Assert.Equal({"Pat", "Lee"}, Persons.theCollection.Cast(Of PlanItem).Select(Function(P) P.Title))
        Assert.Equal(#3/2/1952#, Persons(2).BirthDate)
        Dim Account As PlanItem = Accounts(1)
        Assert.Equal("Lee", Account.JointOwner)
        Assert.Equal(200000D, Account.CostBasis)
        Assert.Equal(1200D, Account.Payins(1).PayinAmount)
        Assert.Equal(3000D, Account.Payouts(1).PayoutAmount)
        Assert.Equal(2016S, Account.Payouts(1).PayoutStartYear)
        Assert.Equal(5000D, Account.Deposits(1).DepositAmount)
        Assert.Equal("Lee", IRAs(1).Beneficiaries(1).BeneficiaryName)
        Assert.Equal(0.5D, IRAs(1).Transfers(1).TransferPercent)
        Assert.Equal(12000D, Pensions(1).SingleLifeAnnuityAmount)
        Assert.Contains("Pat Pension", TreeTexts())
        Assert.True(FileFormatChange)
        Assert.Equal(Path.Combine(Folder, "old plan.frc"), DataFilePath & CurrentFileName)
        Assert.False(File.Exists(DataFilePath & CurrentFileName))
        Assert.Equal(DataFilePath & CurrentFileName, Mru.GetMruFileName(1))
        ' Declining to save the converted plan on New leaves a plain new plan behind.
        Assert.Single(Answering(Sub(Box) Box.DialogResult = DialogResult.No, Sub() Mdi.NewToolStripMenuItem.PerformClick()))
        Assert.Empty(Answering(Sub(Box) Box.Close(), Sub() Mdi.NewToolStripMenuItem.PerformClick()))

        Dim Cwd As String = Environment.CurrentDirectory
        Try
            Environment.CurrentDirectory = Folder
            File.Copy(PlainFile, "bare.xml")
            Mru.Add("bare.xml")
            OpenRecent("bare.xml")
            ' An edit turns Save on. A saved plan is Base64 of its XML, which starts "PD94" ("<?x").
            MDIChildOutline.ResetUserMenusAndIcons()
            Mdi.SaveToolStripMenuItem.PerformClick()
            Assert.StartsWith("PD94", File.ReadAllText("bare.xml"))
        Finally
            Environment.CurrentDirectory = Cwd
        End Try
    End Sub

    ' The recent-files list: newest first, at most MruListCount entries, shown before Exit, kept
    ' in the registry for the next run; a click opens the entry, and an entry whose file is gone
    ' is dropped when it fails to open or when a save finds it missing.
    <Fact> Public Sub RecentFilesListKeepsTheNewestAndDropsMissingFiles()
        Dim Names As New List(Of String)
        For i As Integer = 1 To 5
            Names.Add(Path.Combine(Folder, "plan" & i & ".frc"))
            File.WriteAllText(Names.Last, "")
            Mru.Add(Names.Last)
        Next
        Mru.Add(Names(2))

        Dim Expected() As String = {Names(2), Names(4), Names(3), Names(1)}
        Dim Items As List(Of ToolStripItem) = Mdi.FileToolStripMenuItem.DropDownItems.OfType(Of ToolStripItem).ToList
        Assert.Equal(Expected, Items.Where(Function(I) I.Tag IsNot Nothing).Select(Function(I) CStr(I.Tag)))
        Assert.Equal("&1 " & Names(2), Items(Items.Count - 5).Text)
        Assert.IsType(Of ToolStripSeparator)(Items(Items.Count - 6))
        Assert.Same(Mdi.ExitToolStripMenuItem, Items.Last)
        Dim Menu As New ToolStripMenuItem
        Menu.DropDownItems.Add("Exit")
        Dim NextRun As New MruList("forecaster", Menu, MruListCount)
        Assert.Equal(Expected.Concat({""}), Enumerable.Range(1, 5).Select(Function(i) NextRun.GetMruFileName(i)))

        Dim Clicked As String = Nothing
        AddHandler NextRun.OpenFile, Sub(Name) Clicked = Name
        Menu.DropDownItems.OfType(Of ToolStripItem).First(Function(I) Names(3).Equals(I.Tag)).PerformClick()
        Assert.Equal(Names(3), Clicked)
        File.Delete(Names(4))
        NextRun.TestForDeletionsThenAdd(Names(0))
        Assert.Equal({Names(0), Names(2), Names(3), Names(1)}, Enumerable.Range(1, 4).Select(Function(i) NextRun.GetMruFileName(i)))

        File.Delete(Names(2))
        Assert.Single(Answering(Sub(Box) Box.Close(), Sub() OpenRecent(Names(2))))
        Assert.Equal(Names(4), Mru.GetMruFileName(1))
    End Sub

    ' Unregistered, ten plans may be saved. An eleventh shows the saved plans: Cancel stops the
    ' save; deleting one frees its slot and the save goes on. A listed plan saves without asking.
    ' Tools/Allowed Files... shows the same list with the count.
    <Fact> Public Sub SavingPastTheFreeLimitAsksToDeleteASavedPlan()
        Assert.Equal(10, PlanList.FileNumberLimit)
        Dim Names As List(Of String) = Enumerable.Range(1, 11).Select(Function(i) Path.Combine(Folder, "plan" & i & ".frc")).ToList
        For i As Integer = 0 To 9
            Assert.Equal(MsgBoxResult.Ok, Mdi.SaveFileData(Names(i)))
        Next

        Dim Shown As New List(Of String), Label As String = Nothing
        Assert.Single(Answering(Sub(Dialog) Dialog.Close(), Sub() Assert.Equal(MsgBoxResult.Cancel, Mdi.SaveFileData(Names(10)))))
        Assert.False(File.Exists(Names(10)))
        Answering(Sub(Dialog)
                      Dim Plans As FormPlanFiles = CType(Dialog, FormPlanFiles)
                      Shown.AddRange(Plans.ListBoxFiles.Items.Cast(Of String))
                      Label = Plans.LabelInstructions.Text
                      Plans.ListBoxFiles.SelectedItem = Names(3)
                      Plans.ButtonDelete.PerformClick()
                      Plans.ButtonOK.PerformClick()
                  End Sub, Sub() Assert.Equal(MsgBoxResult.Ok, Mdi.SaveFileData(Names(10))))
        Assert.Equal(Names.Take(10).Reverse, Shown)
        Assert.Contains("you already have saved 10 plans", Label)
        Assert.True(File.Exists(Names(10)))
        Assert.Equal(10, PlanList.FileNumber)
        Assert.Empty(Answering(Sub(Dialog) Dialog.Close(), Sub() Mdi.SaveFileData(Names(0))))

        Answering(Sub(Dialog)
                      Label = CType(Dialog, FormPlanFiles).LabelInstructions.Text
                      Shown = CType(Dialog, FormPlanFiles).ListBoxFiles.Items.Cast(Of String).ToList
                      Dialog.Close()
                  End Sub, Sub() Mdi.AllowedFilesToolStripMenuItem.PerformClick())
        Assert.Contains("limit of 10 saved plans. You have 10.", Label)
        Assert.DoesNotContain(Names(3), Shown)
        Assert.Equal(Names(0), Shown(0))
    End Sub
End Class
