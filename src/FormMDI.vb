' Declares the designer half of the MDI parent form: its file dialogs, its menu strip and toolbar
' items, a few state flags, and the disposal of its component container. Every control field is
' declared WithEvents, so the rest of the partial class can bind handlers to them with Handles
' clauses. These fields start as Nothing and are only usable once the constructor's
' InitializeComponent call has run. Option Strict Off lets this file use late binding and implicit
' narrowing conversions without casts.
Option Strict Off

Imports System
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Reflection.Assembly
Imports System.Deployment.Application

Partial Public Class FormMDI
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only when disposing is True, which means the call came
        ' through Dispose and not from a finalizer. The Nothing check covers a form whose
        ' component container was never created.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs in every case, so the form's own window and child controls are
        ' released even when components is Nothing or disposing is False.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because the field is WithEvents, assigning a new dialog or menu item to it moves any Handles
    ''' bindings to the new object. Setting it to Nothing detaches them.
    ''' </summary>
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveAsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PrintToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CloseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents undoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents redoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents copyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pasteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents selectAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents customizeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents optionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CalculateForecastToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RunMonteCarloToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasswordsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AllowedFilesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WindowToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CascadeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents contentsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents indexToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents searchToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents aboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TestToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents NewToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents OpenForecastToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SaveForecastToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents CalculateForecastToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents RunMonteCarloToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents DisclaimerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LicenseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RegistrationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TaxAct2001ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TaxAct2003ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TestVersionStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WDRMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TaxLawMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TraceErrorMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VideoTutorialsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UserQAMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DoubleClickMenuItem As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Public so that code outside this form can reach the notice window. It stays Nothing until
    ''' something assigns it.
    ''' </summary>
    Public FormErrorNotice As FormNotices       'Notice form for limited distribution MDI
    Public SplashActive As Boolean = True       'Becomes false after Splash Screen processed
    Private SkipsLogin As Boolean = False       'Becomes true if DCM set on Splash screen
    ''' <summary>
    ''' WithEvents lets this class handle events raised by the MruList instance through Handles
    ''' clauses. No events are raised until an instance is assigned, because the field starts as
    ''' Nothing.
    ''' </summary>
    Private WithEvents myMruList As MruList

    ''' <summary>
    ''' This is the Windows message number for WM_ENDSESSION, which is sent when the user's session
    ''' is ending. &amp;H16 is 22 in decimal, so an incoming message ID can be compared against this
    ''' constant.
    ''' </summary>
    Private Const WM_ENDSESSION As Integer = &H16
    Private OSexit As Boolean = False

    ''' <summary>
    ''' Both flags start False.
    ''' </summary>
    Private DRFlag As Boolean = False
    Private DoubleClickInstructsCheckStateIndeterminate As Boolean = False

    ''' <summary>
    ''' InitializeComponent is called first so that the controls declared above exist before any
    ''' later constructor code or event handler touches them.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
