Option Strict On
Option Explicit On 
''' <summary>
''' Holds the saved-plan list and the file limit for the current registration. All state is
''' shared, so every form sees the same list and limit.
''' </summary>
Public Class PlanList
	Private Shared m_FormPlanFiles As FormPlanFiles
	Private Shared EXPIRATIONDATE As Date = #12/30/2006#
	Private Shared m_NumEntries As Integer
	Private Shared m_FileNames As Collection
	Private Shared m_DateTimeBeginPlans As Date

#Region "UNLIMITED FILE STORES"
	''' <summary>
	''' This is zero until ReadUserPriviledgeFromRegistry has run, and while it is zero no saved
	''' plan fits.
	''' </summary>
	Public Shared ReadOnly Property FileNumberLimit() As Integer
		Get
			Return PlanList.m_NumEntries
		End Get
	End Property
	''' <summary>
	''' Sets m_SerialId and m_NumEntries from the stored registration code. Returns True only
	''' for the 900-file level, and never for the fixed freeware codes.
	''' </summary>
	Public Shared Function ReadUserPriviledgeFromRegistry() As Boolean
		Dim info As String = ""
		Dim levelNum As Integer = 0
		Dim FoundString As Boolean = False
		Try
			m_UserRegistrationCode = GetSetting("forecaster", "PlanRegistration", "RegistrationCode", "")
			m_UserRegistrationDate = GetSetting("forecaster", "PlanRegistration", "RegistrationDate", "")

			' IsUnrestrictedUser overrides any stored code, so it must be set before this
			' runs.
			If IsUnrestrictedUser Then
				m_SerialId = "UNLIMITED"
				m_NumEntries = 900
				Return True
			End If
			' Known codes give fixed limits and return early. Any other non-empty code is
			' decoded below.
			Select Case m_UserRegistrationCode
				Case ""
					m_SerialId = "FREEWARE-10"
					m_NumEntries = 10
					Return False
				Case FREEUSER
					m_SerialId = "FREEWARE-10"
					m_NumEntries = 10
					Return False
				Case NORMALUSER
					m_SerialId = "FREEWARE-20"
					m_NumEntries = 20
					Return False
				Case GRANDFATHERUSER
					m_SerialId = "FREEWARE-30"
					m_NumEntries = 30
					Return False
				Case USERAFTERJULY2006
					m_SerialId = "FREEWARE-10"
					m_NumEntries = 10
					Return False
			End Select

			m_SerialId = m_UserRegistrationCode
			Globals.Expires = EXPIRATIONDATE
			If m_UserRegistrationCode.Length > 0 Then
				info = Security.DecodeString(m_UserRegistrationCode)
				' The first three characters of the decoded text are the level. Text shorter
				' than three characters, or not numeric, throws and ends in the Catch with
				' False.
				levelNum = CInt(info.Substring(0, 3))
				Select Case levelNum
					' The cases are tested top down, so each band covers up to the next one. A
					' level of 750 gives 20 files, and 599 or less gives 2.
					Case Is >= 900
						FoundString = True
						m_NumEntries = 900
					Case Is >= 800
						FoundString = False
						m_NumEntries = 40
					Case Is >= 700
						FoundString = False
						m_NumEntries = 20
					Case Is >= 600
						FoundString = False
						m_NumEntries = 10
					Case Else
						FoundString = False
						m_NumEntries = 2
				End Select
			Else
				FoundString = False
				m_NumEntries = 10
			End If

			Return FoundString
		Catch ex As Exception
			ExceptionManager.Publish(ex)
			MyMsgBox(ex.Message & vbCrLf & "You are allowed " & 2 & " file saves.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
			Return False
		End Try
	End Function
	Public Shared Property UnlimitedFilesUserPriviledge() As Boolean
		Get
			Return m_UnlimitedFilesUserPriviledge
		End Get
		Set(ByVal Value As Boolean)
			m_UnlimitedFilesUserPriviledge = Value
			' Turning the privilege on removes the stored plan list and DateTimeParameters
			' sections. Each section is checked before it is deleted because DeleteSetting
			' raises an error when the section does not exist.
			If m_UnlimitedFilesUserPriviledge Then
				'Erase the prior information saved in the registry for users who abandoned
				'Their full file access
				If GetSetting(PlanList.m_ApplicationName, "PlanList", "FileName1", "").Length > 0 Then
					DeleteSetting(PlanList.m_ApplicationName, "PlanList")
				End If
				If GetSetting(PlanList.m_ApplicationName, "DateTimeParameters", "DateTimeBegin", "").Length > 0 Then
					DeleteSetting(PlanList.m_ApplicationName, "DateTimeParameters")
				End If
			End If  '  End Code for unlimited users.
		End Set
	End Property
#End Region

#Region "PUBLIC GET / SET PROPERTIES"
	Public Shared ReadOnly Property UserRegistrationDate() As String
		Get
			If m_UserRegistrationDate.Length > 0 Then
				Return m_UserRegistrationDate
			End If
			' Returns Nothing, not an empty string, when no date was stored.
			Return Nothing
		End Get
	End Property
	Public Shared Property UserRegistrationCode() As String
		Get
			Return m_UserRegistrationCode
		End Get
		Set(ByVal Value As String)
			m_UserRegistrationCode = Value
			' The date saved is the time of this assignment, not a date carried by the code.
			m_UserRegistrationDate = Now.ToString
			SaveSetting(m_ApplicationName, "PlanRegistration", "RegistrationCode", m_UserRegistrationCode)
			SaveSetting(m_ApplicationName, "PlanRegistration", "RegistrationDate", m_UserRegistrationDate)
			' Re-reading straight away applies the new code's limit to the open session.
			ReadUserPriviledgeFromRegistry()
		End Set
	End Property
	Public Shared ReadOnly Property SerialId() As String
		Get
			Return PlanList.m_SerialId
		End Get
	End Property
#End Region
	Private Shared m_UnlimitedFilesUserPriviledge As Boolean = False
	Private Shared m_UserRegistrationCode As String = ""
	Private Shared m_UserRegistrationDate As String = ""
	Private Shared m_SerialId As String = ""
	Private Shared m_ApplicationName As String = "forecaster"
#Region "CODE THAT NULLIFIES THE LIMITATION ON FILES FOR PLANS ARCHIVED"
       '''JULY 31,2006 change to registry function to change FREEUSER to 10 file limit
'''NOT WORRIED ABOUT FILE SAVE CODES ANYMORE...2006 change
       Public Shared USERAFTERJULY2006 As String = "2512C0FB1A82C13EA9EAAE824833C43929F2E0A1921CCB7DE700CFACE24694C4"
       ''' <summary>
       ''' These are compared by exact string match in ReadUserPriviledgeFromRegistry, and
       ''' SetPlanFileLimits writes them to the registry. Changing a value moves existing users to
       ''' the decode path.
       ''' </summary>
       Public Shared GRANDFATHERUSER As String = "OTY3EWNQEHBW"
       Public Shared NORMALUSER As String = "1A82C13EA9EAAE82"
       Public Shared FREEUSER As String = "43929F2E0A1921CC"
#End Region

#Region "AUXILLARY MRU FILE METHOD...  AVOID KEYS WITH COMMAS"
	'-------------------------------------------------------------------------
	'
	' Subroutine: LimitFiles.cls to control serial numbers for save operations
	'
	'-------------------------------------------------------------------------
	' Purpose:
	' The purpose of this class is to limit file saves to file numbers not greater
	' than the limit set by the registration.
	' Concept:
	' If the file being saved currently in dictionary, and save operation completes
	' then the file will continue to be in the dictionary.
	' If the file being saved is not currently in the dictionary but the file number
	' limit is not reached, then the file will be added to the dictionary and saved.
	' If the file being saved is not currently in the dictionary AND the file number
	' limit is reached, the file will not be allowed and saved. If user wishes this,
	' they may delete a file from the dictionary, then file will be saved and placed
	' in the dictionary.
	' Note: If the user intends to overwrite a file with fewer variables, then when
	' the plan if later opened, when the tree is built automatically, the variables
	' that do not show up in the new file will be deleted and treated as nuisance data.
	' Overwriting a file with a plan that contains more variables will add the
	' additional variables to the plan, but the next time the file is opened, when
	' the tree is built automatically, those variables will, of course, show up.
#End Region

#Region "CHECKING OKAY TO SAVE OPERATIONS"
	''' <summary>
	''' CheckForOverLimit - Prompts the user to select one file to delete if there is to be any chance
	''' to continue with the operation that has already been requested.
	''' </summary>
	Public Shared Function PlanFileOptions(ByVal Msg As String, ByVal ParentForm As Form) As Boolean
		' A new dialog is built on each call so that the list shown reflects the current
		' m_FileNames.
		m_FormPlanFiles = New FormPlanFiles
		m_FormPlanFiles.Owner = ParentForm
		m_FormPlanFiles.PutCollection(PlanList.m_FileNames)
		m_FormPlanFiles.WriteLabel(Msg)
		Dim result As DialogResult = m_FormPlanFiles.ShowDialog()
		' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
		m_FormPlanFiles.Dispose()
		m_FormPlanFiles = Nothing
		' 1 is DialogResult.OK. Any other way of closing the dialog counts as a refusal.
		If result = 1 Then ' Completed OK
			Return True
		Else
			Return False
		End If
	End Function
	'----------------------------------------------------------------------------------'
	Public Shared Function OkayForNew(ByVal ParentForm As Form) As Boolean
		'''<purpose>
		'''The purpose of this function is to limit the number of New files permitted
		'''Prompts the user to select one file to delete if there is to be any chance
		'''to continue with the operation that has already been requested.
		'''</purpose>
		''' <remarks>User gets to see file list only during Save As, Open, New file processing
		''' User gets to see file list only if number of items over limit for a particular type
		''' of file access.
		'''</remarks>
		Dim count As Integer = 0
		Dim msg As String
		Dim Instructions As String
		Do
			If m_UnlimitedFilesUserPriviledge Then
				Return True
			End If
			''''This begins the new code which allows users to create new file over and over as long as
			'''they keep deleting an old, saved file.
			If LimitCheck() Then
				Return True
			End If
			' A limit of 2 only comes from the lowest decoded level, so that case gets the
			' registration hint.
			If m_NumEntries = 2 Then
				msg = "Your unregistered, free version of Forecaster"
				msg = msg & " has a limit of " & FileNumberLimit() & " saved plans (see Help/Registration...)."
			Else
				msg = "You are using the freeware version of Forecaster,"
				msg = msg & " and it has a limit of " & FileNumberLimit() & " saved plans."
			End If
			msg = msg & " You have reached your limit."
			Instructions = msg & vbCrLf & vbCrLf & "If you intend to save a new plan, you will have to delete an old file,"
			Instructions = Instructions & " one that you previously saved. You may use the list below."

			If Not PlanFileOptions(Instructions, ParentForm) Then
				Return False
			End If
			' Each pass follows a deletion in the dialog. If four deletions still leave no
			' room, this throws instead of looping again.
			count = count + 1
			If count > 3 Then
				Throw New ForecasterException(msg)
			End If
		Loop
	End Function

	Public Shared Function OkayToOpen(ByVal file_name As String, ByVal ParentForm As Form) As Boolean
		'''<purpose>
		'''The purpose of this function is to limit the number of files can be opened
		'''to limit.
		'''Prompts the user to select one file to delete if there is to be any chance
		'''to continue with the operation that has already been requested.
		'''</purpose>
		''' <remarks>User gets to see file list only during Save As, Open, New file processing
		''' User gets to see file list only if number of items over limit for a particular type
		''' of file access.
		'''</remarks>
		Dim count As Integer = 0
		Dim msg, Instructions As String
		Do
			' Example files and unlimited users never count against the limit.
			If objectRoutines.ParametersCollection(1).ExampleFile Then
				Return True
			End If
			If m_UnlimitedFilesUserPriviledge Then
				Return True
			End If
			''''This begins the new code which allows users to create new file over and over as long as
			'''they keep deleting an old, saved file.
			If OpenCheck(file_name) Then
				Return True
			End If
			msg = "You are using the freeware version of Forecaster,"
			msg = msg & " and you have reached your limit of " & m_NumEntries & " saved plans."
			Instructions = msg & vbCrLf & vbCrLf & "If you intend to save this plan, you will have to delete an old file,"
			Instructions = Instructions & " one that you previously saved, using the list below."

			If Not PlanFileOptions(Instructions, ParentForm) Then
				Return False
			End If
			count = count + 1
			If count > 3 Then
				Throw New ForecasterException(msg)
			End If
		Loop
	End Function
	'----------------------------------------------------------------------------------'
	Public Shared Function OkayToSave(ByVal file_name As String, ByVal ParentForm As Form) As Boolean
		'''<purpose>
		'''The purpose of the OkayToSave sub is to handle the new file limit situation.
		'''As far as we are concerned the purpose of the SAVE AS and the SAVE operation
		'''is the same.
		'''Prompts the user to select one file to delete if there is to be any chance
		'''to continue with the operation that has already been requested.
		'''</purpose>
		''' <remarks>User gets to see file list only during Save As, Open, New file processing
		''' User gets to see file list only if number of items over limit for a particular type
		''' of file access.
		'''</remarks>
		Dim count As Integer = 0
		Dim msg, Instructions As String
		Do
			If objectRoutines.ParametersCollection(1).ExampleFile Then
				Return True
			End If
			If m_UnlimitedFilesUserPriviledge Then
				Return True
			End If
			'''This begins the new code which allows users to create new file over and over as long as
			'''they keep deleting an old, saved file.
			If SaveCheck(file_name) Then
				Return True
			End If
			msg = "You are using the freeware version of Forecaster,"
			msg = msg & " and you can only save " & m_NumEntries & " plans. Your request to save the file:"
			msg = msg & vbCrLf & file_name
			msg = msg & vbCrLf & "can not be done, since you already have saved " & m_NumEntries & " plans."
			Instructions = msg & vbCrLf & vbCrLf & "To allow this save to continue, delete an old file,"
			Instructions = Instructions & " one that you previously saved, using the list below."

			If Not PlanFileOptions(Instructions, ParentForm) Then
				Return False
			End If
			count = count + 1
			If count > 3 Then
				Throw New ForecasterException(msg)
			End If
		Loop
	End Function
	''' <summary>
	''' Throws if ReadSavedFileNamesFromRegistry has not created the collection yet.
	''' </summary>
	Public Shared Function FileNumber() As Integer
		Return m_FileNames.Count
	End Function

	Public Shared Function AddFileToPlanList(ByVal file_name As String) As Boolean
           Dim fdItemIndex As Integer
           If objectRoutines.ParametersCollection(1).ExampleFile Then Return True
           If m_UnlimitedFilesUserPriviledge Then Return True ' '' True indicates done
           If m_FileNames.Count > 0 Then
               fdItemIndex = PlanList.FileNameIndex(file_name)
               ' The existing entry is removed first because adding a key that is already in a
               ' Collection raises an error. Collection keys ignore case, as FileNameIndex does.
               If fdItemIndex > 0 Then
                   m_FileNames.Remove(fdItemIndex)
               End If
           End If
           ' The newest file goes to the front, so index 1 is always the most recent and becomes
           ' FileName1 in the registry.
           If m_FileNames.Count > 0 Then m_FileNames.Add(Item:=file_name, Key:=file_name, Before:=PlanList.m_FileNames(1)) Else m_FileNames.Add(Item:=file_name, Key:=file_name)
           SavePlanList()
           Return True
       End Function
       ''' <summary>
       ''' Open and save use the same rule, namely on the list or under the limit.
       ''' </summary>
       Private Shared Function OpenCheck(ByVal file_name As String) As Boolean
           Return LimitCheck(file_name)
       End Function
       Private Shared Function SaveCheck(ByVal file_name As String) As Boolean
           Return LimitCheck(file_name)
       End Function
       ''' <summary>
       ''' Not on the list is limit exceeded.  Being a freeware user gives you 2 free saves.
       ''' If you are a registered user you will not be hassled.
       ''' Even if exceeded, the user can remove a file from our list and save a new one.
       ''' </summary>
       Public Shared Function LimitCheck() As Boolean
           ''' <purpose>This check does not distinguish if the file has just been
           ''' involved, or if this will be the first time.  Therefore, this 
           ''' situation will only exist when the user has the limits, or under limit,
           ''' but permitted to open/save a file. </purpose>
           If m_UnlimitedFilesUserPriviledge Then Return True
           ' An empty name skips the on-list test, so only the count decides.
           If Not LimitCheck("") Then Return False
           Return True
       End Function

       Private Shared Function LimitCheck(ByVal file_name As String) As Boolean
           ''' Either this is (a) for the new file case, or (b) dlg for either save or open.
           ''' If user has just saved a file, it will be on the list.
           ''' If user has not just saved a file, but is permitted to save a faile, and has not yet done so,
           '''then this will be the first time this file is saved.
           If file_name.Length > 0 Then
               ' A name already on the list passes even when the list is full. Overwriting does
               ' not add an entry.
               Dim crtIndex As Integer = FileNameIndex(file_name)
               If crtIndex > 0 Then
                   Return True
               End If
           End If

           ''' Either the file is new, or the user is permitted to SAVE AS, and
           '''this fiile is not on the list.

           ''' If user is permitted, and it would not exceed the allowed limit
           ''' It is okay.
           If m_FileNames.Count >= m_NumEntries Then
               ' Pruning removes at most one missing file. With a limit of 10 and 10 entries, one
               ' vanished file brings the count to 9 and the check passes.
               PrunePlanList()  ''''removes nonexistent items from list, then tries again
               If m_FileNames.Count >= m_NumEntries Then
                   Return False
               End If
           End If
           Return True
       End Function

	Private Shared Sub PrunePlanList()
		'Goal:  Any files that have been deleted by some action we can not control
		'Or which have become unreachable like Floppy disks are, should be removed
		'from our list.  We can not be over limit with unreachable files.
           '''We are looking for one more than the maximum number of files we will be 
           ''' allowed once the current file is saved and added to the list.
           ''' If the list contains a file that does not exist, delete it and leave.
           ''' If, after deleting, the # of files is still greater than the max # of 
           ''' files allowed, then repeat.  If >= # files allowed and this file name
           ''' isn't the one being overwritten, then do not save it.
           Dim crtIndex As Integer
           With m_FileNames
               For crtIndex = 1 To .Count
                   ' The loop stops after the first removal because removing shifts the later
                   ' indexes down while the For bound stays at the starting count.
                   If Not System.IO.File.Exists(.Item(crtIndex).ToString) Then
                       m_FileNames.Remove(crtIndex)
                       Exit For
                   End If
               Next
           End With
       End Sub
       ''' <summary>
       ''' Unknown names are ignored, and the registry is rewritten only when something was
       ''' removed.
       ''' </summary>
       Public Shared Sub Remove(ByVal file_name As String)
           Dim crtIndex As Integer
           crtIndex = FileNameIndex(file_name)
           If crtIndex > 0 Then
               m_FileNames.Remove(crtIndex)
               SavePlanList()
           End If
       End Sub
       Public Shared Sub SetPlanFileLimits()
           Dim temp_file_path As String
           If UserRegistrationCode.Length = 0 Then
               ' The number of stored entries decides the tier. FileName10 present means at least
               ' 10 saved plans, and FileName30 present means at least 30.
               temp_file_path = GetSetting(PlanList.m_ApplicationName, "PlanList", "FileName10")
               If temp_file_path.Length > 0 Then
                   temp_file_path = GetSetting(PlanList.m_ApplicationName, "PlanList", "FileName30")
                   If temp_file_path.Length > 0 Then
                       ' Assigning the property saves the code and recomputes the limit.
                       UserRegistrationCode = GRANDFATHERUSER
                   Else
                       UserRegistrationCode = NORMALUSER
                   End If
               Else
                   UserRegistrationCode = FREEUSER
               End If
           End If
       End Sub
#End Region
#Region "AUXILLARY MRU FILE METHOD.  AVOID KEYS WITH COMMAS"
	Public Shared Sub ReadSavedFileNamesFromRegistry()
		If m_FileNames Is Nothing Then
			m_FileNames = New Collection
		End If
		LoadPlanList()
	End Sub
	''' <summary>
	''' Removes one missing file, or the most recent entry if none is missing. The registry is
	''' not rewritten here.
	''' </summary>
	Public Shared Sub EnablePlanList()
		Dim filesCount As Integer = m_FileNames.Count
		Dim crtIndex As Integer
		With m_FileNames
			For crtIndex = 1 To .Count
				If Not System.IO.File.Exists(.Item(crtIndex).ToString) Then
					m_FileNames.Remove(crtIndex)
					Exit For
				End If
			Next
		End With
		If filesCount = m_FileNames.Count Then
			m_FileNames.Remove(1)
		End If
	End Sub
	'''VERY IMPORTANT, WHEN NON-UL USER TRANSFERS FILES.  CLEAR
	Public Shared Sub ClearPlanList()
		' Clears both the in-memory list and the stored section, so the next load starts
		' empty.
		m_FileNames.Clear()
		If GetSetting(PlanList.m_ApplicationName, "PlanList", "FileName1", "").Length > 0 Then
			DeleteSetting(PlanList.m_ApplicationName, "PlanList")
		End If
	End Sub
	Private Shared Sub LoadPlanList()
		'Fills the file name dictionary with actual pathnames from the registry.
		'Do not assume this disk is on the user's system.
		Dim crtIndex As Integer
		Dim file_path As String
		m_FileNames.Clear()
		' Only the first m_NumEntries slots are read, so the limit must be set before loading.
		' Entries beyond the limit are dropped on the SavePlanList below.
		For crtIndex = 1 To m_NumEntries
			file_path = GetSetting(PlanList.m_ApplicationName, "PlanList", "FileName" & crtIndex)
			If file_path.Length > 0 Then
				If System.IO.File.Exists(file_path) Then
					' Contains tests by key, which prevents the duplicate-key error from Add.
					If Not m_FileNames.Contains(file_path) Then
						m_FileNames.Add(Item:=file_path, Key:=file_path)
					End If
				End If
			End If
		Next crtIndex
		' Writing back compacts the list. For example, if slots 1, 3 and 4 are still valid,
		' they are stored again as FileName1 to FileName3.
		SavePlanList()
	End Sub
	Private Shared Sub SavePlanList()
		Dim crtIndex As Integer
		' The whole section is deleted first so that higher-numbered entries from a longer
		' list do not remain. If 5 entries drop to 4, FileName5 would otherwise stay.
		If GetSetting(PlanList.m_ApplicationName, "PlanList", "FileName1", "").Length > 0 Then
			DeleteSetting(PlanList.m_ApplicationName, "PlanList")
		End If
		For crtIndex = 1 To m_FileNames.Count
			SaveSetting(PlanList.m_ApplicationName, "PlanList", "FileName" & crtIndex, m_FileNames.Item(crtIndex).ToString)
		Next crtIndex
	End Sub
	''' <summary>
	''' Returns the 1-based position, or 0 when the name is absent. The match ignores case, as
	''' Windows paths do.
	''' </summary>
	Private Shared Function FileNameIndex(ByVal file_name As String) As Integer
		Dim crtIndex As Integer
		Dim crtFileName As String
		For crtIndex = 1 To m_FileNames.Count
			crtFileName = m_FileNames.Item(crtIndex).ToString
			If crtFileName.ToLower = file_name.ToLower Then
				Return crtIndex
			End If
		Next crtIndex
		Return 0
	End Function
#End Region
       ''' <summary>
       ''' Checked first in ReadUserPriviledgeFromRegistry, ahead of any stored code.
       ''' </summary>
       Public Shared IsUnrestrictedUser As Boolean = False
End Class '' PlanList
