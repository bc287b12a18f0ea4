' Runs the life of a plan file on the main MDI form: starting a new plan, opening one from the
' recent-files list or the Open command, spotting unsaved edits, and saving. New and Open first
' call DoSaveOfCurrentDataIfChanged and stop on Cancel. They then clear objectRoutines, rebuild
' the parameters item, tax tables and change dictionaries, and finish by storing an XML snapshot
' in XMLDocSavedVersion. DataIsChanged compares a freshly built document against that snapshot,
' and SaveFileData writes the encoded XML and retakes the snapshot. FileFormatChange marks a plan
' converted from the binary format: it forces Save As, and it is cleared only by a successful save
' or by the start of the next New or Open.
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports ChartFX.WinForms
Imports System.Xml

Partial Public Class FormMDI
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Intercepts the session-end message before normal processing. The flags are set before
    ''' Application.Exit so that they are already in place for any code that runs during the exit.
    ''' The base WndProc is still called so the message is handled normally.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef e As System.Windows.Forms.Message)
        If e.Msg = WM_ENDSESSION Then
            OSexit = True 'Windows is shutting down 
            CalculationCancelled = True
            Application.Exit()
        End If
        MyBase.WndProc(e)
    End Sub

    ''' <summary>
    ''' Opens a plan chosen from the recent-files list. The name is passed ByVal here, so the .frc
    ''' name that OpenAndReadFile may substitute for a converted file does not reach the list's own
    ''' entry.
    ''' </summary>
    Private Sub myMruList_OpenFile(ByVal TheFileName As String) Handles myMruList.OpenFile
        Try
            ' Pending messages are pumped before WaitingForBrowser is read, so a change to that
            ' flag queued just before this click is seen.
            System.Windows.Forms.Application.DoEvents()
            If WaitingForBrowser Then Exit Sub

            OpenAndReadFile(TheFileName)
        Catch mbsDisplayException As ForecasterException
            ' A ForecasterException is shown as a warning, with the inner exception's message
            ' first when there is one.
            Dim exceptionMessage As String = mbsDisplayException.Message
            If mbsDisplayException.InnerException IsNot Nothing Then
                exceptionMessage = mbsDisplayException.InnerException.Message & vbCrLf & exceptionMessage
            End If
            MyMsgBox(exceptionMessage, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
            ' The entry is dropped from the list only when the inner message contains "Could not
            ' find", so a file that has gone away stops being offered while other failures leave
            ' the entry in place.
            If mbsDisplayException.InnerException IsNot Nothing AndAlso InStr(mbsDisplayException.InnerException.Message, "Could not find") > 0 Then
                myMruList.Remove(TheFileName)
            End If
            ' OpenAndReadFile sets the wait cursor before it can throw, so every catch path
            ' restores the default cursor.
            Cursor = System.Windows.Forms.Cursors.Default
        Catch ex As ApplicationException
            Cursor = System.Windows.Forms.Cursors.Default
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "1. myMruList_OpenFile.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
        Catch ex As System.Exception
            Cursor = System.Windows.Forms.Cursors.Default
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "2. myMruList_OpenFile.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Sets DataFilePath to the folder of the most recently used file or, when the list is empty,
    ''' to the user's MyDocuments folder.
    ''' </summary>
    Private Sub InitializeDataFilePath()

        ' Initialize data file path to the current user's MyDocuments folder.
        Dim userMyDocumentsFolderPath As String = GetSpecialFolder("MyDocuments")

        ' GetMruFileName(1) is the first list position, the same slot OpenAndReadFile fills with
        ' myMruList.Add; an empty string means there is no entry.
        Dim lastUsedFile As String = myMruList.GetMruFileName(1)
        If lastUsedFile.Length > 0 Then
            DataFilePath = FilePath(lastUsedFile)
        Else
            ' A separator is appended so the string ends as a folder path before FilePath takes
            ' its path part.
            DataFilePath = FilePath(userMyDocumentsFolderPath & IO.Path.DirectorySeparatorChar)
        End If
    End Sub

    ''' <summary>
    ''' Shows the user-ID dialog modally, owned by this form, unless the form is waiting on the
    ''' browser.
    ''' </summary>
    Private Sub PasswordsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles PasswordsToolStripMenuItem.Click
        Try
            If WaitingForBrowser Then Exit Sub

            Dim userIDsForm As New FormUserIDs
            userIDsForm.Owner = Me
            userIDsForm.ShowDialog()
        Catch mbsDisplayException As ForecasterException
            Dim exceptionMessage As String = mbsDisplayException.Message
            If mbsDisplayException.InnerException IsNot Nothing Then
                exceptionMessage = mbsDisplayException.InnerException.Message & vbCrLf & exceptionMessage
            End If
            MyMsgBox(exceptionMessage, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
        Catch ex As ApplicationException
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "1. PasswordsToolStripMenuItem_Click.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
        Catch ex As System.Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "2. PasswordsToolStripMenuItem_Click.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' The toolbar button shares the menu command's code path.
    ''' </summary>
    Private Sub NewToolStripButton_Click(sender As System.Object, e As System.EventArgs) Handles NewToolStripButton.Click
        NewToolStripMenuItem_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Replaces the current plan with an empty one. Nothing is cleared until the save prompt has
    ''' returned something other than Cancel.
    ''' </summary>
    Private Sub NewToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewToolStripMenuItem.Click
        Try
            ' CalculationResultsInvalid is reset even when the method then exits on
            ' WaitingForBrowser or on Cancel.
            CalculationResultsInvalid = False
            System.Windows.Forms.Application.DoEvents()
            If WaitingForBrowser Then Exit Sub

            If MsgBoxResult.Cancel = DoSaveOfCurrentDataIfChanged(MessageBoxButtons.YesNoCancel) Then Exit Sub
            objectRoutines.RemoveAllObjects()
            FileFormatChange = False
            ' AddNewItem with Nothing creates the single parameters item. The flags set next mark
            ' the seed and source-rank fixups as already done, so a new plan never gets the
            ' load-time conversions in OpenAndReadFile.
            objectRoutines.Parameters = objectRoutines.ParametersCollection.AddNewItem(CType(Nothing, PlanItem))
            objectRoutines.Parameters.SeedUseIsCorrect = True
            objectRoutines.Parameters.FileMadeWithThisForecasterVersion = FullVersionCaption
            objectRoutines.Parameters.AssignedSourceRankConversionDone = True
            ' DataFilePath comes from the recent-files list or MyDocuments, so the Save As dialog
            ' for the new plan starts there.
            InitializeDataFilePath()
            ' The name "Untitled" is what SaveFileData checks for, so the first save of a new plan
            ' always goes through the Save As dialog.
            CurrentFileName = "Untitled"
            CurrentFileNameSansExtension = "Untitled"
            Me.Text = "Forecaster " & VersionCaption & " - [" & CurrentFileNameSansExtension & "]"
            ' Tax tables are keyed by PlanCalculationStartYear. The change dictionaries are built
            ' and then merged into Parameters, and shortfall ranking is set after them, in the
            ' same order OpenAndReadFile uses.
            InitializeTaxTables(objectRoutines.Parameters.PlanCalculationStartYear)
            objectRoutines.BuildAllParamChangeDictionaries()
            objectRoutines.MergeParamChangeDictionaries(objectRoutines.Parameters)
            EstablishShortFallRanking()
            ' Item 1 of the collection is the parameters item just created. The pending payout
            ' flag is seeded from the current one before the snapshot is taken.
            objectRoutines.ParametersCollection(1).PendingSpecifiedPayoutSequence = objectRoutines.ParametersCollection(1).IsSpecifiedPayoutSequence
            ' The snapshot is taken after all setup, so an untouched new plan compares equal in
            ' DataIsChanged and closing it raises no save prompt.
            XMLDocSavedVersion = BuildXMLDocFromForecasterObjects()
            NewOutline(FormWindowState.Normal, False)
        Catch mbsDisplayException As ForecasterException
            Dim exceptionMessage As String = mbsDisplayException.Message
            If mbsDisplayException.InnerException IsNot Nothing Then
                exceptionMessage = mbsDisplayException.InnerException.Message & vbCrLf & exceptionMessage
            End If
            MyMsgBox(exceptionMessage, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
        Catch ex As ApplicationException
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & ControlChars.CrLf & ControlChars.CrLf & "...MenuItem_Click", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
        Catch ex As System.Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & ControlChars.CrLf & ControlChars.CrLf & "...MenuItem_Click", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub
    ''' <summary>
    ''' The toolbar button shares the menu command's code path.
    ''' </summary>
    Private Sub OpenForecastToolStripButton_Click(sender As System.Object, e As System.EventArgs) Handles OpenForecastToolStripButton.Click
        OpenToolStripMenuItem_Click(sender, e)
    End Sub
    Private Sub OpenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenToolStripMenuItem.Click
        ' An empty name is passed on. OpenAndReadFile hands it unchanged to GetFileData, so any
        ' choice of file happens there.
        Dim fName As String = ""
        ' Open Forecaster 3 data file.
        Try
            System.Windows.Forms.Application.DoEvents()
            If WaitingForBrowser Then Exit Sub

            OpenAndReadFile(fName)
        Catch mbsDisplayException As ForecasterException
            Dim exceptionMessage As String = mbsDisplayException.Message
            If mbsDisplayException.InnerException IsNot Nothing Then
                exceptionMessage = mbsDisplayException.InnerException.Message & vbCrLf & exceptionMessage
            End If
            MyMsgBox(exceptionMessage, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
        Catch ex As ApplicationException
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & ControlChars.CrLf & ControlChars.CrLf & "...MenuItem_Click", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
        Catch ex As System.Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & ControlChars.CrLf & ControlChars.CrLf & "...MenuItem_Click", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Loads a plan file into objectRoutines. TheFileName is ByRef: for a converted binary file it
    ''' is rewritten to the .frc name, and that name is what goes to OkayToOpen and the recent-files
    ''' list.
    ''' </summary>
    Private Sub OpenAndReadFile(ByRef TheFileName As String)
        Dim fileType As ForecasterFileType
        Dim xMsg As String = ""
        Dim sourceRankConversionPerformed As Boolean
        Dim converted As Boolean = False
        Dim fileDatOut As String = ""

        ' The save prompt comes before anything is changed, and FileFormatChange is reset only
        ' afterwards, because the prompt text depends on the current plan's FileFormatChange.
        If MsgBoxResult.Cancel = DoSaveOfCurrentDataIfChanged(MessageBoxButtons.YesNoCancel) Then
            ' Handle pending save of current file.
            ' Cancel open of new file.
            Exit Sub
        End If
        FileFormatChange = False

        Cursor = System.Windows.Forms.Cursors.WaitCursor
        ' Get file for open.

        If GetFileData(TheFileName, fileDatOut) = DialogResult.Cancel Then
            Cursor = System.Windows.Forms.Cursors.Default
            Exit Sub ' Open Cancelled or failed.
        End If
        CalculationResultsInvalid = False

        ' Verify file is an XML file created by Forecaster.
        fileType = GetFileType(fileDatOut)
        Select Case fileType
            Case ForecasterFileType.BINARYSTREAM
                Cursor = System.Windows.Forms.Cursors.Default
                xMsg = "Opening: """ + FileTitle(TheFileName, False) + """"
                xMsg += vbCrLf + vbCrLf + "The file you are opening was created in the previous version 2 of Forecaster."
                xMsg += vbCrLf + vbCrLf + "It must be converted to the format used by this new version 3."
                xMsg += vbCrLf + "After a Forecaster plan file has been converted, "
                xMsg += vbCrLf + "it can no longer be opened in the previous version."
                xMsg += vbCrLf + "The newly converted file will be named """ + FileTitle(TheFileName, True) + ".frc"","
                xMsg += vbCrLf + "with a new file extension of "".frc"","
                xMsg += vbCrLf + vbCrLf + "The version 2 format file will remain unchanged when"
                xMsg += vbCrLf + "the new file is saved using the new file name extension."
                xMsg += vbCrLf + vbCrLf + "Continue to make a new file" + vbCrLf + "for use with Forecaster version 3?"

                ' For example, opening "plan.fc2" asks to make "plan.frc"; OK sets
                ' FileFormatChange, which later forces Save As and marks the plan as needing a
                ' save.
                If MsgBoxResult.Cancel = MyMsgBox(xMsg, MsgBoxStyle.Question, "Forecaster - Open Version 2 File Format?", MessageBoxButtons.OKCancel) Then
                    If MDIChildOutline IsNot Nothing Then NewOutline() ' GetFileData cleared its display
                    Exit Sub
                Else
                    FileFormatChange = True
                    Cursor = System.Windows.Forms.Cursors.WaitCursor
                End If
        End Select
        ' From here the old plan is discarded: the path is blanked, the names are taken from the
        ' chosen file and all objects are removed.
        DataFilePath = ""
        CurrentFileName = FileTitle(TheFileName, False)
        CurrentFileNameSansExtension = FileTitle(TheFileName, True)
        objectRoutines.RemoveAllObjects()

        ' XML data becomes both the saved snapshot and the source of the objects. Binary data is
        ' read again by file name, and a failure leaves the form with the objects already removed.
        ' A file type matching neither case builds no objects here.
        Select Case fileType
            Case ForecasterFileType.XMLPLAINTEXT
                XMLDocSavedVersion = BuildXMLDocFromFileData(fileDatOut)
                BuildObjectsFromXMLDoc(XMLDocSavedVersion)
            Case ForecasterFileType.BINARYSTREAM
                If BuildObjectsFromVB6ArchiveFile(TheFileName) = False Then
                    Cursor = System.Windows.Forms.Cursors.Default
                    Exit Sub
                Else
                    ' File deserialization was successful.
                    ' File format change is done.
                    ' Do not update old binary file to new XML file format.
                    ' Preserve old file of same name.
                    ' Keep the newly created filename with different file name extension.
                End If
        End Select
        ' Worked example: with CurrentFileNameSansExtension "plan", the save name becomes
        ' OpenFileDialogInitialDirectory + "plan.frc", so the version 2 file is never overwritten.
        If FileFormatChange Then
            ' Change the file name path and extension of filename used to save plan.
            TheFileName = OpenFileDialogInitialDirectory + CurrentFileNameSansExtension + ".frc"
        End If
        ' Regardless of prior file name selected to open,
        ' establish the new directory path and new file name.
        CurrentFileName = FileTitle(TheFileName, False)
        DataFilePath = FilePath(TheFileName)

        ' 1.	Create a parameters object.
        objectRoutines.Parameters = objectRoutines.ParametersCollection.AddNewItem(CType(Nothing, PlanItem))
        ' Files whose seed use is not marked correct get Seed 0 and the mark. The fix then sticks
        ' once the file is saved.
        If objectRoutines.Parameters.SeedUseIsCorrect = False Then
            objectRoutines.Parameters.Seed = 0
            objectRoutines.Parameters.SeedUseIsCorrect = True
        End If
        ' A zero start year is replaced by the current calendar year. This happens before the tax
        ' tables and the source-rank conversion, both of which take the year.
        If objectRoutines.Parameters.PlanCalculationStartYear = 0 Then
            objectRoutines.Parameters.PlanCalculationStartYear = Convert.ToInt16(Year(Now))
        End If
        ' The done flag takes the conversion's own result, so a conversion that reports False is
        ' tried again on the next open.
        If objectRoutines.Parameters.AssignedSourceRankConversionDone = False Then
            sourceRankConversionPerformed = DoAssignedSourceRankConversion(objectRoutines.Parameters.PlanCalculationStartYear)
            objectRoutines.Parameters.AssignedSourceRankConversionDone = sourceRankConversionPerformed
        End If
        InitializeTaxTables(objectRoutines.Parameters.PlanCalculationStartYear)
        objectRoutines.BuildAllParamChangeDictionaries()
        objectRoutines.MergeParamChangeDictionaries(objectRoutines.Parameters)
        EstablishShortFallRanking()

        objectRoutines.ParametersCollection(1).PendingSpecifiedPayoutSequence = objectRoutines.ParametersCollection(1).IsSpecifiedPayoutSequence
        ' Decision-rule parameters are initialized only for files that do not yet mark them as
        ' initialized.
        If objectRoutines.Parameters.DecisionRulesInitialized = False Then
            InitializeDecisionRulesParameters(objectRoutines.Parameters)
        End If
        ' The snapshot is retaken after the load-time fixups. They therefore do not count as user
        ' edits in DataIsChanged, which is why the source-rank result is written to disk below.
        XMLDocSavedVersion = BuildXMLDocFromForecasterObjects()

        ' A file saved by a newer program only gets a warning; it is still loaded and the Roth
        ' fixup is skipped.
        If objectRoutines.FileSavedInLaterVersion(objectRoutines.Parameters.FileSavedWithThisForecasterVersion) Then
            MyMsgBox("This plan file was last saved in a Forecaster program with a version number of " + objectRoutines.Parameters.FileSavedWithThisForecasterVersion + "," + vbCrLf _
                     + "which is a newer version than the running program's version number of " + FullVersionCaption + "." + vbCrLf _
                     + "This plan file's data may be inconsistent with this program's expectations, and results may be in error." + vbCrLf _
                     + "Do not make changes to this plan file using this older version program.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
        Else
            ' Files saved before version 3.0.63 have their Roth conversion data moved. The
            ' converted flag enables the save controls and is passed to NewOutline.
            If objectRoutines.FileVersionBeforeSpecifiedVersion(objectRoutines.Parameters.FileSavedWithThisForecasterVersion, 3, 0, 63) Then
                converted = FixupRothConversionData()
                If converted Then
                    ' If the file was updated, flag it as not saved.
                    SaveToolStripMenuItem.Enabled = True
                    SaveForecastToolStripButton.Enabled = True
                    MyMsgBox("This plan file has been updated to a new internal data format." + vbCrLf + vbCrLf _
                             + "Your tax handling specifications for any Roth IRA conversion are now" + vbCrLf _
                             + "in the source IRA's transfer instruction and not in the destination Roth IRA account." + vbCrLf + vbCrLf _
                             + "Your data has been migrated by the program. Please save your file to keep the changes." + vbCrLf + vbCrLf _
                             + "You can see your data by opening an edit window for the transfer instruction" + vbCrLf _
                             + "defined from the traditional IRA to the Roth IRA account.",
                             MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
                End If
            End If
        End If

        ' The snapshot already contains the source rank conversion, so DataIsChanged would
        ' never prompt for it. It is written straight to TheFileName here instead. A converted
        ' version 2 file is not written: its .frc waits for the Save As that the format change
        ' asks for. The XML written here predates the Roth fixup, and that fixup still needs a save.
        If sourceRankConversionPerformed AndAlso Not FileFormatChange Then
            ' Make sure that the updated source rank order list is saved to the file.
            fileDatOut = XMLDocSavedVersion.OuterXml
            ' The XML is encoded the same way SaveFileData encodes it before writing, so the
            ' rewritten file can be read back by this method.
            fileDatOut = EncodeString(fileDatOut)
            PutFileData(TheFileName, fileDatOut)
        End If
        ' The window title uses CurrentFileName including its extension.
        OkayToOpen(TheFileName, Me)
        Me.Text = "Forecaster " & VersionCaption & " - [" & CurrentFileName & "]"
        NewOutline(FormWindowState.Normal, converted)
        ' Add or renew new file name to the first position in the MRU file list.
        myMruList.Add(TheFileName)
        Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Reports whether the plan in memory differs from XMLDocSavedVersion, which New, Open or Save
    ''' must have set first. Each call rebuilds XMLDocCurrentVersion.
    ''' </summary>
    Public Function DataIsChanged() As Boolean
        Dim ischanged As Boolean

        XMLDocCurrentVersion = BuildXMLDocFromForecasterObjects()
        Dim xStr As String = XMLDocCurrentVersion.OuterXml
        Dim xSaved As String = XMLDocSavedVersion.OuterXml
        ' Both strings are cut after the first '>' that follows "?>". Example: "<?xml v?><R
        ' a='1'><X/></R>" has "?>" at 1-based position 8, the search from 10 finds '>' at 18, and
        ' Substring(18) leaves "<X/></R>". The declaration and the root's opening tag, with its
        ' attributes, are therefore ignored.
        Dim firstEndPrologPosition As Integer = InStr(xSaved, "?>", CompareMethod.Text)
        Dim secondEndPrologPosition As Integer = InStr(firstEndPrologPosition + 2, xSaved, ">", CompareMethod.Text)
        ' If no "?>" is found, InStr gives 0 and the search starts at 2, so only the text up to
        ' the first '>' is dropped. If no '>' is found at all, Substring(0) keeps the whole
        ' string.
        xSaved = xSaved.Substring(secondEndPrologPosition)

        firstEndPrologPosition = InStr(xStr, "?>", CompareMethod.Text)
        secondEndPrologPosition = InStr(firstEndPrologPosition + 2, xStr, ">", CompareMethod.Text)
        xStr = xStr.Substring(secondEndPrologPosition)

        If xSaved <> xStr Then
            ischanged = True
            ' In the development environment both trimmed strings are written out so that the
            ' difference can be inspected.
            If InDevEnv() Then
                ' Write file to check in DevEnv.
                PutFileData("c:\temp\ForecasterFileOriginalData.txt", xSaved)
                PutFileData("c:\temp\ForecasterFileCurrentData.txt", xStr)
            End If
        End If

        Return ischanged
    End Function

    ''' <summary>DoSaveOfCurrentDataIfChanged saves the current data if changed or different format than before.</summary>
    Public Function DoSaveOfCurrentDataIfChanged(Optional ByVal theButton As MessageBoxButtons = MessageBoxButtons.YesNoCancel) As MsgBoxResult
        ' The prompt text depends on whether the plan was converted, edited, or both. When
        ' FileFormatChange is set and nothing was edited, DataIsChanged runs twice.
        Dim promptMessage As String = ""
        If FileFormatChange AndAlso DataIsChanged() Then
            promptMessage = """" + CurrentFileName + """" + vbCrLf + "is a new version 3 format file and has been modified." + vbCrLf + vbCrLf + "Do you want to save the changes?"
        ElseIf DataIsChanged() Then
            promptMessage = """" + CurrentFileName + """" + vbCrLf + "has been modified." + vbCrLf + vbCrLf + "Do you want to save the changes?"
        ElseIf FileFormatChange Then
            promptMessage = """" + CurrentFileName + """" + vbCrLf + "is a new version 3 format file." + vbCrLf + vbCrLf + "Do you want to save the new file?"
        Else
            ' Ok is returned with no prompt when there is nothing to save, and callers then go on.
            Return MsgBoxResult.Ok
        End If
        Dim answer As MsgBoxResult = MyMsgBox(promptMessage, MsgBoxStyle.Question + MsgBoxStyle.OkOnly, "Forecaster - Save Changes?", theButton)
        System.Windows.Forms.Application.DoEvents()

        ' No and Cancel go straight back to the caller, where Cancel stops New or Open and No lets
        ' it go on without saving. Any other answer saves.
        If answer = MsgBoxResult.No = True Or answer = MsgBoxResult.Cancel = True Then
            Return answer
        End If

        ' The result of the save becomes the answer, so cancelling its Save As dialog also cancels
        ' the caller's New or Open.
        Return SaveFileData(DataFilePath & CurrentFileName)
    End Function

    ''' <summary>
    ''' Writes the plan as encoded XML and returns Ok, or Cancel when the dialog or OkayToSave
    ''' refuses.
    ''' </summary>
    Public Function SaveFileData(Optional ByVal theFileName As String = "") As MsgBoxResult
        Dim theFolderPath As String = GetSpecialFolder("MyDocuments")
        ' Save As is forced for an empty name, the "Untitled" name of a new plan, or a converted
        ' binary plan that has not yet been saved in the new format.
        If theFileName.Length = 0 Or FileTitle(theFileName, False) = "Untitled" Or FileFormatChange = True Then
            ' The dialog starts at the plan's own folder and name when both are known, otherwise
            ' at MyDocuments.
            If DataFilePath.Length > 0 And CurrentFileName.Length > 0 Then
                SaveFileDialog1.InitialDirectory = DataFilePath
                SaveFileDialog1.FileName = CurrentFileName
            Else
                SaveFileDialog1.InitialDirectory = theFolderPath
            End If

            SaveFileDialog1.Title = "Forecaster - Save As..."
            SaveFileDialog1.Filter = "Forecaster files (*.frc)|*.frc"
            SaveFileDialog1.FilterIndex = 1
            SaveFileDialog1.RestoreDirectory = True
            If SaveFileDialog1.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
                Return MsgBoxResult.Cancel
            Else
                theFileName = SaveFileDialog1.FileName
            End If
        End If

        ' Ensures the parameters item exists before item 1 is used below; an empty collection
        ' would otherwise fail on the index.
        If objectRoutines.ParametersCollection.Count = 0 Then objectRoutines.ParametersCollection.AddNewItem(CType(Nothing, PlanItem))
        If InDevEnv() Then
            objectRoutines.ParametersCollection(1).ExampleFile = True
        Else
            objectRoutines.ParametersCollection(1).ExampleFile = False
        End If
        ' The version, date, registration and ID fields are set before the XML is built, so they
        ' are part of the written file and of the new snapshot; SavedDate changes on every save.
        If OkayToSave(theFileName, Me) = True Then
            objectRoutines.ParametersCollection(1).FileSavedWithThisForecasterVersion = FullVersionCaption
            objectRoutines.ParametersCollection(1).SavedDate = Now.ToString
            objectRoutines.ParametersCollection(1).UserRegistrationDate = UserRegistrationDate
            objectRoutines.ParametersCollection(1).UserRegistrationCode = UserRegistrationCode
            objectRoutines.ParametersCollection(1).UserID = SerialId
            XMLDocCurrentVersion = BuildXMLDocFromForecasterObjects()
            Dim fileDatOut As String = XMLDocCurrentVersion.OuterXml
            fileDatOut = EncodeString(fileDatOut)
            PutFileData(theFileName, fileDatOut)
            ' Clearing FileFormatChange stops later saves from forcing Save As and removes the
            ' format-change prompt.
            FileFormatChange = False
            ' The snapshot is rebuilt from the same objects just written, so DataIsChanged reports
            ' False until the next edit.
            XMLDocSavedVersion = BuildXMLDocFromForecasterObjects()
            AddFileToPlanList(theFileName)
            myMruList.TestForDeletionsThenAdd(theFileName)
            SaveToolStripMenuItem.Enabled = False
            SaveForecastToolStripButton.Enabled = False
            ' The path, names and title follow the name actually written, which may be a new name
            ' chosen in the dialog.
            DataFilePath = FilePath(theFileName)
            CurrentFileName = FileTitle(theFileName, False)
            CurrentFileNameSansExtension = FileTitle(theFileName, True)
            Me.Text = "Forecaster " & VersionCaption & " - [" & CurrentFileNameSansExtension & "]"
            Return MsgBoxResult.Ok
        Else
            Return MsgBoxResult.Cancel
        End If
    End Function

End Class
