' Finds other running processes that share this assembly's name and restores any of their main
' windows that are minimized. PrevInstanceCount gets the matching processes and passes each main
' window handle, including the current process's own, to ShowPreviousInstance. It then reports how
' many matching processes there are beyond this one.
Option Strict On
Option Explicit On 
Imports System.Runtime.InteropServices
Module ModulePreviousInstance
    <DllImport("user32", CharSet:=CharSet.Auto, SetLastError:=True)> Private Function IsIconic(ByVal hWnd As IntPtr) As IntPtr
    End Function
    <DllImport("user32", CharSet:=CharSet.Auto, SetLastError:=True)> Private Function SetForegroundWindow(ByVal hwnd As IntPtr) As Long
    End Function
    <DllImport("user32", CharSet:=CharSet.Auto, SetLastError:=True)> Private Function ShowWindow(ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As IntPtr
    End Function
    Dim SW_RESTORE As Integer = &H9
    Public Function PrevInstanceCount() As Integer
        Dim proc() As System.Diagnostics.Process = Nothing
        Try
            proc = System.Diagnostics.Process.GetProcessesByName(Reflection.Assembly.GetExecutingAssembly.GetName.Name)
            ' The current process is one of the matches, so only a length above one means another
            ' instance; with three matches the loop visits all three handles and returns 2.
            If proc.Length > 1 Then
                For i As Integer = proc.Length - 1 To 0 Step -1
                    ShowPreviousInstance(proc(i).MainWindowHandle)
                Next
                Return proc.Length - 1
            Else
                Return 0
            End If
        Catch ex As Exception
            ' Any failure in the lookup or the loop reports no other instances.
            Return 0
        Finally
            proc = Nothing
        End Try
    End Function
    Public Function ShowPreviousInstance(ByVal handle As IntPtr) As Boolean
        ' A process with no main window has a zero handle, which is skipped and reported as False.
        If (handle.ToInt32 <> IntPtr.Zero.ToInt32) Then
            Try
                If IsIconic(handle).ToInt32 <> 0 Then
                    ShowWindow(handle, SW_RESTORE)
                End If
                Application.DoEvents()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End If
        Return False
    End Function
End Module
