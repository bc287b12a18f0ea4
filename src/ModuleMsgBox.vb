Module ModuleMsgBox

	''' <summary>
	''' Holds the handle of the hook now installed. The hook procedures unhook through it, so it
	''' must be set before the message box opens.
	''' </summary>
	Public hHook As Integer

	Public Const GWL_HINSTANCE As Short = -6

	Declare Function UnhookWindowsHookEx Lib "user32" (ByVal hHook As Integer) As Integer

	Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer

	Declare Function GetCurrentThreadId Lib "kernel32" () As Integer
	Declare Function SetWindowsHookEx Lib "user32" Alias "SetWindowsHookExA" (ByVal idHook As Integer, ByVal lpfn As SubClassProcDelegate, ByVal hmod As Integer, ByVal dwThreadId As Integer) As Integer

	Public Delegate Function SubClassProcDelegate(ByVal lmsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
	' The hook procedures handed to SetWindowsHookEx, held here so that they are not collected
	' while the hook is installed.
	Private ReadOnly WinProc1Hook As SubClassProcDelegate = AddressOf WinProc1
	Private ReadOnly WinProc2Hook As SubClassProcDelegate = AddressOf WinProc2

	''' <summary>
	''' These are ORed: keep the box's size so cx and cy are ignored, keep its Z order, and do not
	''' activate it.
	''' </summary>
	Public Const SWP_NOSIZE As Short = 1
	Public Const SWP_NOZORDER As Short = 4
	Public Const SWP_NOACTIVATE As Short = &H10
	Declare Function SetWindowPos Lib "user32" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer

	Declare Function GetWindowRect Lib "user32" (ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer

	''' <summary>
	''' Field order matches the Win32 RECT that GetWindowRect fills.
	''' </summary>
	Structure RECT
		Dim Left As Integer
		Dim Top As Integer
		Dim Right As Integer
		Dim Bottom As Integer
	End Structure

	''' <summary>
	''' Buttons are added to Style because MessageBoxButtons numbers match the MsgBoxStyle button
	''' numbers. For example, Critical 16 plus YesNo 4 gives 20. The sum holds only while Style
	''' carries no button bits of its own.
	''' </summary>
	Function MyMsgBox(ByVal Msg As String, Optional ByVal Style As MsgBoxStyle = MsgBoxStyle.Critical, Optional ByVal Caption As String = "Forecaster", Optional ByVal Buttons As MessageBoxButtons = MessageBoxButtons.OK) As MsgBoxResult
		Dim OwernWnd As Integer
		Dim AppThreadId As Integer
		Dim MsgBoxResult As MsgBoxResult

		Dim MyForm As System.Windows.Forms.Form
		Try
			' The hook is set on this thread just before the box is shown, so the first window it
			' sees activate is the message box. GWL_HINSTANCE yields the form's module instance,
			' which is passed as the hook's hmod.
			MyForm = FormMDI

			Try
				'Get the owner window.
				OwernWnd = GetWindowLong(MyForm.Handle.ToInt32, GWL_HINSTANCE)

				'Get the current thread id.
				AppThreadId = GetCurrentThreadId

				'Set the hook for the current thread.
				hHook = SetWindowsHookEx(WH_CBT, WinProc2Hook, OwernWnd, AppThreadId)
			Catch ex As System.Exception
				' Without the Windows hook the box still shows, at its default place.
			End Try

			'Show the MsgBox.
			MsgBoxResult = MsgBox(Msg, CInt(Buttons) + Style, Caption)
			Return MsgBoxResult
		Catch ex As System.Exception
			' Any failure is published and reported as OK, so a Yes/No caller reads a failure as
			' OK.
			ExceptionManager.Publish(ex)
			Return MsgBoxResult.Ok
		End Try

	End Function

	''' <summary>
	''' The first box opens before any hook, so it shows at the default place. Each later box gets a
	''' fresh hook that moves only that box.
	''' </summary>
	Sub TestMsgBox()
		Dim OwernWnd As Integer
		Dim AppThreadId As Integer

		Dim MyForm As System.Windows.Forms.Form = FormMDI

		'Get the owner window.
		OwernWnd = GetWindowLong(MyForm.Handle.ToInt32, GWL_HINSTANCE)

		'Get the current thread id.
		AppThreadId = GetCurrentThreadId

		'Will be at the default location: Center of screen.
		MsgBox("I'm at the default location (center of screen). ", MsgBoxStyle.RetryCancel, "This is my caption")

		'Set the hook for the current thread.
		hHook = SetWindowsHookEx(WH_CBT, WinProc2Hook, OwernWnd, AppThreadId)

		'Will be centered to the ownwer window: 
		'Including the title bar.
		MsgBox("I'm at the center of my owner window." & Environment.NewLine & "And this is my default color.", MsgBoxStyle.AbortRetryIgnore, "This is my caption")

		'Set the hook for the current thread.
		hHook = SetWindowsHookEx(WH_CBT, WinProc1Hook, OwernWnd, AppThreadId)

		'Will be positioned at the top, left corner: And has the red color.
		'The button's texts are using the default system color.
		'Less width, more height.
		MsgBox("I'm at the top left hand corner of the screen." & _
			   Environment.NewLine & _
			   "And this messagebox demonstrates how it stretches vertically." & _
			   Environment.NewLine & _
			   "Line 3." & _
			   Environment.NewLine & _
			   "Line 4" & _
			   Environment.NewLine & _
			   "Line 5" & _
			   Environment.NewLine & _
			   "Line 6" & _
			   Environment.NewLine & _
			   "Line 7" & _
			   Environment.NewLine & _
			   "Line 8" & _
			   Environment.NewLine & _
			   "Line 9" _
			   , MsgBoxStyle.YesNoCancel, "This is my caption")

	End Sub

	''' <summary>
	''' Both are 5 but mean different things: one is a hook type for SetWindowsHookEx, the other a
	''' code passed to the hook procedure.
	''' </summary>
	Public Const WH_CBT As Short = 5
	Public Const HCBT_ACTIVATE As Short = 5

	'Point to a function to set the position.
	Function WinProc1(ByVal lMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

		' On the first activation on this thread, wParam is the activated window's handle. The
		' hook then removes itself so later windows stay where they open. It returns 0 on every
		' path, which lets the activation go ahead.
		If lMsg = HCBT_ACTIVATE Then
			'Set the posion of tbe MsgBox:
			'Change the 4th and 5th parameter to 0 to ignore the size changes.
			'Change the last parameter from SWP_NOZORDER to 0 to change the Z position.
			SetWindowPos(wParam, 0, 0, 0, 0, 0, SWP_NOSIZE Or SWP_NOZORDER Or SWP_NOACTIVATE)
			'Unhook current hook.
			UnhookWindowsHookEx(hHook)
		End If
	End Function

	'Point to another function to set the position.
	Function WinProc2(ByVal lMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

		Dim MyForm As System.Windows.Forms.Form = FormMDI
		Dim OwerWndRect As RECT
		Dim MsgBoxRect As RECT
		Dim LeftPos As Integer
		Dim TopPos As Integer

		' Centres the box on the whole FormMDI window, title bar included, in screen coordinates.
		If lMsg = HCBT_ACTIVATE Then
			'If the message is the HCBT_ACTIVATE message, retrieve the coordinates
			'of the owner form.
			GetWindowRect(MyForm.Handle.ToInt32, OwerWndRect)

			'Retrieve the coordinates of the messagebox.
			GetWindowRect(wParam, MsgBoxRect)

			'Calculate the new position.
			LeftPos = OwerWndRect.Left + ((OwerWndRect.Right - OwerWndRect.Left) / 2) - ((MsgBoxRect.Right - MsgBoxRect.Left) / 2)
			' "/" gives a Double that is rounded on assignment. Example: owner top 100 and height
			' 600, box height 200, gives 100 + 300 - 100 = 300.
			TopPos = OwerWndRect.Top + ((OwerWndRect.Bottom - OwerWndRect.Top) / 2) - ((MsgBoxRect.Bottom - MsgBoxRect.Top) / 2)
			'Set the posion of tbe MsgBox:
			'Change the 4th and 5th parameter to 0 to ignore the size changes.
			'Change the last parameter from SWP_NOZORDER to 0 to change the Z position.
			SetWindowPos(wParam, 0, LeftPos, TopPos, 0, 0, SWP_NOSIZE Or SWP_NOZORDER Or SWP_NOACTIVATE)
			'Unhook the current hook.
			UnhookWindowsHookEx(hHook)
		End If
	End Function

	'Point to the function to position myform within MDI window.  Same code as above at the moment.
	Function WinProc3(ByVal lMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
		Dim MyForm As System.Windows.Forms.Form = FormMDI
		Dim OwerWndRect As RECT
		Dim MsgBoxRect As RECT
		Dim LeftPos As Integer
		Dim TopPos As Integer

		If lMsg = HCBT_ACTIVATE Then
			'If the message is the HCBT_ACTIVATE message, retrieve the coordinates
			'of the owner form.
			GetWindowRect(MyForm.Handle.ToInt32, OwerWndRect)

			'Retrieve the coordinates of the messagebox.
			GetWindowRect(wParam, MsgBoxRect)

			'Calculate the new position.
			LeftPos = OwerWndRect.Left + ((OwerWndRect.Right - OwerWndRect.Left) / 2) - ((MsgBoxRect.Right - MsgBoxRect.Left) / 2)
			TopPos = OwerWndRect.Top + ((OwerWndRect.Bottom - OwerWndRect.Top) / 2) - ((MsgBoxRect.Bottom - MsgBoxRect.Top) / 2)
			'Set the posion of tbe MsgBox:
			'Change the 4th and 5th parameter to 0 to ignore the size changes.
			'Change the last parameter from SWP_NOZORDER to 0 to change the Z position.
			SetWindowPos(wParam, 0, LeftPos, TopPos, 0, 0, SWP_NOSIZE Or SWP_NOZORDER Or SWP_NOACTIVATE)
			'Unhook the current hook.
			UnhookWindowsHookEx(hHook)
		End If
	End Function

	Private Declare Function MoveWindow Lib "user32" (ByVal hwnd As Long, _
		ByVal x As Long, ByVal y As Long, ByVal nWidth As Long, _
		ByVal nHeight As Long, ByVal bRepaint As Long) As Long

End Module
