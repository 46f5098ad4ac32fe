' The main form of a motor-programming tool. This part holds its state, its entry point and its
' startup and shutdown handling. The constructor can enforce a single running copy, then sets the
' UI culture before any localized string or control is built. It then creates the components and
' initializes the application. If that fails, it restores the per-user configuration from a
' .backup copy, finding that copy through a config.xml under the common documents folder. A
' successful start rewrites config.xml and refreshes the .backup copy, which prepares the recovery
' a later failed start relies on.
Imports SyvaRa
Imports System
Imports System.IO.Ports
Imports System.Threading
Imports System.Collections.Generic
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Reflection
Imports System.Collections
Imports System.ComponentModel
Imports System.Configuration
Imports System.Text
Imports System.Globalization
Imports C1.Win.C1FlexGrid
Imports System.IO
Imports C1.C1Report.Design
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Resources
Imports ECM_FactoryProgrammer.Globals
Imports System.Linq
Imports ECM_Toolbox_Application
Imports ECM_Toolbox_Application.ECMApplication

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Member variables/properties"
    ''' <summary>
    ''' Shared across the class and resolved against the thread's CurrentUICulture at each lookup,
    ''' so strings read after the constructor switches culture come back in the chosen language.
    ''' </summary>
    Private Shared resManager As New ResourceManager("ECM_FactoryProgrammer.strRosettaStone", GetType(frmMain).Assembly)
    ''' <summary>
    ''' 1000 * 60 * 60 = 3,600,000 milliseconds.
    ''' </summary>
    Const updateInterval As Double = 1000 * 60 * 60 'AutoUpdate every hour
#Region "v6.15.248.0"
    Private Shared populateTimer As System.Windows.Forms.Timer
    Private WithEvents populateWorker As New BackgroundWorker
#End Region '"v6.15.248.0"
    Private programList As New List(Of String)

    ''' <summary>
    ''' Created unsignaled, so a WaitOne on it blocks until Set is called, and it stays signaled
    ''' until Reset.
    ''' </summary>
    Private motorDataReadSema As New Threading.ManualResetEvent(False)
#Region "v6.15.254.0"
    ''' <summary>
    ''' Also starts unsignaled and follows the same manual-reset rule as motorDataReadSema.
    ''' </summary>
    Private fileListPopulatedSema As New Threading.ManualResetEvent(False)
#End Region '"v6.15.254.0"

    Private Const intBlinkInterval As Integer = 350 'milliseconds
    Private Const dblMotorDisconnectInterval As Double = 100 ' milliseconds
    ''' <summary>
    ''' The form starts in the Stopped state.
    ''' </summary>
    Private Status As StatusEnum = StatusEnum.Stopped
    Private ErrorFilePath As String
    Private StatusMsgLine2 As String
    Private blnStopRequested As Boolean

    Const DelimChar As String = "~"

    Dim LinkModeHashTable As New Hashtable
    Dim MtrPgm As ECM_Model

    ''' <summary>
    ''' This is resolved in the constructor, after the constructor body sets
    ''' CurrentUICulture.
    ''' </summary>
    Public PgmSuccessMsg As String

    ''' <summary>
    ''' Contains motor data to be programmed
    ''' </summary>
    Private UserMemoryMotor As UserMemory

    ''' <summary>
    ''' Contains motor data to be read back from newly-programmed motor and verified against UserMemoryMotor
    ''' </summary>
    Private MotorToValidate As UserMemory
#End Region '"Member variables/properties"

#Region "UI designer generated mess"
    Public WithEvents lblMotorType As System.Windows.Forms.Label
    Public WithEvents PictureBox1 As System.Windows.Forms.PictureBox
#Region "v6.15.253.0"
    Friend WithEvents lblStatusCompleted As System.Windows.Forms.Label
    Friend WithEvents lblStatusProgramming As System.Windows.Forms.Label
    Friend WithEvents lblStatusError As System.Windows.Forms.Label
    Friend WithEvents tmrBlink As System.Windows.Forms.Timer
#End Region '"v6.15.253.0"
#Region "v6.15.254.0"
    Friend WithEvents tmrMotorDisconnect As System.Windows.Forms.Timer
#End Region '"v6.15.254.0"
#Region "New"
    Friend WithEvents mnuOptionsRefreshProgramList As System.Windows.Forms.MenuItem
#End Region '"New"
#Region "v6.15.256.0"
    Friend WithEvents mnuOptionsCaptureSerialTraffic As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
#End Region '"v6.15.256.0"

#End Region '"UI designer generated mess"

    ''' <summary>
    ''' Built from the executable's folder rather than the working directory, and computed as a
    ''' field initializer, before the constructor body runs.
    ''' </summary>
    Private HF As String = IO.Path.Combine(Application.StartupPath, Globals.HelpFile)

    <STAThread>
    Public Shared Sub Main()
        ' Reading My.Forms.frmMain creates the default instance and runs New before the message
        ' loop starts; the loop ends when that form closes.
        Application.Run(My.Forms.frmMain)
    End Sub

#Region "Exit Handlers"

    ''' <summary>
    ''' Releases the single-instance lock on a normal shutdown of the message loop.
    ''' </summary>
    Private Shared Sub Application_Exit(ByVal sender As Object, ByVal e As System.EventArgs)
#Region "v6.15.247.0"
        SingleInstance.Release()
#End Region '"v6.15.247.0"
    End Sub

    ''' <summary>
    ''' Releases the lock when an exception escapes on a non-UI thread; the runtime still goes on to
    ''' end the process.
    ''' </summary>
    Private Shared Sub CurrentDomain_UnhandledException(ByVal sender As Object, ByVal e As System.UnhandledExceptionEventArgs)
#Region "v6.15.247.0"
        SingleInstance.Release()
#End Region '"v6.15.247.0"
    End Sub

    ''' <summary>
    ''' Handles exceptions thrown on the UI thread. It frees the lock, logs (Logger may not exist
    ''' yet, hence ?.), shows the message and ends the process with exit code 1.
    ''' </summary>
    Private Shared Sub Application_ThreadException(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
#Region "v6.15.247.0"
        SingleInstance.Release()
#End Region '"v6.15.247.0"
        Logger?.LogEvent(cLogger.EventCategory.SystemEntry, cLogger.ErrorCategory.SystemError, "", "", "", "Unhandled exception. " & e.Exception.Message)
        MessageBox.Show(e.Exception.Message)
        Environment.Exit(1)
    End Sub

#End Region '"Exit Handlers"

#Region "Initialize X"
    ''' <summary>
    ''' The handlers are registered before the lock is acquired, so the lock is released even if the
    ''' rest of construction fails.
    ''' </summary>
    Public Sub New()
        AddHandler Application.ApplicationExit, AddressOf Application_Exit
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf CurrentDomain_UnhandledException
        AddHandler Application.ThreadException, AddressOf Application_ThreadException
        Try
#Region "v6.15.254.0"


            ' The single-instance check runs only when the setting asks for it; otherwise several
            ' copies can run side by side.
            If Globals.Settings.DISSALOW_CONCURRENT_INSTANCES Then
                ' Check mutex for (domain) roaming profile
                If Not SingleInstance.Acquire() Then
                    ' Send Windows message to restore/activate the existing instance
#Region "v6.15.253.0"
                    ' HWND_BROADCAST sends WM_SHOW_FP to every top-level window.
                    ' Only the running copy's WndProc acts on it. Environment.Exit ends the
                    ' process at once, so the Exit Sub below never runs.
                    NativeMethods.PostMessage(New IntPtr(NativeMethods.HWND_BROADCAST), NativeMethods.WM_SHOW_FP, System.IntPtr.Zero, System.IntPtr.Zero)
                    Environment.Exit(0)
#End Region '"v6.15.253.0"
                    Exit Sub 'Not strictly necessary (supposed to be unreachable)
                End If
            End If
            ' Created only after the instance check, so a second copy exits before building it.
            Globals.App = New ECMApplication

#Region "Select default language based on settings (non-DB)"
            ' The setting is compared with the upper-cased localized names, read in the culture in
            ' effect before this switch. A stored value of "" behaves like auto-detect. Any other
            ' unmatched value falls back to the installed OS UI culture.
            Select Case Globals.Settings.LANGUAGE
                Case resManager.GetString("strAutoDetect").ToUpper()
                    Thread.CurrentThread.CurrentUICulture = CultureInfo.CurrentCulture
                Case resManager.GetString("strEnglish").ToUpper()
                    Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")
                Case resManager.GetString("strFrench").ToUpper()
                    Thread.CurrentThread.CurrentUICulture = New CultureInfo("fr-FR")
                Case ""
                    Thread.CurrentThread.CurrentUICulture = CultureInfo.CurrentCulture
                Case Else
#Region "JIC - If auto-detect doesn't work"
                    Thread.CurrentThread.CurrentUICulture = CultureInfo.InstalledUICulture
#End Region '"JIC - If auto-detect doesn't work"
            End Select
            PgmSuccessMsg = resManager.GetString("strSuccessfullyProgrammedMotor")

            InitializeComponent() 'THIS IS APPARENTLY WHERE THE INVISIBLE STUFF GOES CREAZT
#End Region '"Initialize App"
            ' Runs after InitializeComponent, so the form's controls already exist when
            ' application setup begins.
            InitializeApplication()
        Catch ' Corrupted version .backup file (from earlier version): delete, and let errors be handled by latest .backup file
            Try
                Logger?.LogEvent(cLogger.EventCategory.ErrorEntry,
                            cLogger.ErrorCategory.FileError, "", "", "",
                            "User configuration file corrupted. Loading from backup.")
                'Try to recover user portable settings from .backup file (catch may not even trigger)
                'Load user config file name from config.xml file
                Dim strConfiguration As String
                ' The same path that the success block below writes: CommonDocuments, then the
                ' company name, then the process name, then config.xml.
                Dim doc As XElement = XElement.Load(System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments),
                             Application.CompanyName,
                             Diagnostics.Process.GetCurrentProcess.ProcessName) & "\config.xml")
                ' The userConfigPath element holds the full path of the user.config file saved on
                ' an earlier good start.
                strConfiguration = doc.Element("userConfigPath").Value.ToString
                ' Overwrites the current user config with its .backup copy; the repaired file only
                ' takes effect on the next launch.
                FileCopy(strConfiguration & ".backup", strConfiguration)
                MessageBox.Show("User configuration file was corrupted. Restoring from backup. Please try starting application again. If problems continue, please contact your Northwind Motors representative.")
                ' Application.Exit alone would let the constructor return a half-built form, so
                ' End follows to stop the process at once.
                Application.Exit()
                End
            Catch ex As Exception
                ' Reached when config.xml is missing or unreadable, or when the copy fails; the
                ' application then stops without repairing anything.
                Logger?.LogEvent(cLogger.EventCategory.SystemEntry, cLogger.ErrorCategory.SystemError, "", "", "", "Unable to copy from backup. " & ex.Message)
                MessageBox.Show("User configuration file was corrupted and backup could not be loaded.")
                Application.Exit()
                End
            End Try
        End Try
#End Region '"v6.15.254.0"

#Region "v6.15.252.0"
        ' Reached only after a successful start, because both failure paths above end the process.
        Try

            Dim strXMLNEW As String

            ' PerUserRoamingAndLocal yields the local per-user config file, the one restored from
            ' .backup on a failed start.
            Dim cfg As System.Configuration.Configuration =
                        System.Configuration.ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.PerUserRoamingAndLocal)
            Dim xNEW As New XElement("configuration")
            Dim xNew1 As New XElement("userConfigPath", cfg.FilePath)
            xNEW.Add(xNew1)

            strXMLNEW = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments),
                         Application.CompanyName,
                         Diagnostics.Process.GetCurrentProcess.ProcessName) & "\config.xml"
            ' CreateDirectory does nothing if the folder already exists, so this is safe to repeat
            ' on every start.
            System.IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(strXMLNEW))
            xNEW.Save(strXMLNEW)

            ' Saves the configuration that just loaded without error as the .backup used by the
            ' recovery path above.
            cfg.SaveAs(cfg.FilePath & ".backup")

        Catch ex As Exception
            ' A failure here is only logged; startup carries on without a fresh backup.
            Logger.LogEvent(cLogger.EventCategory.SystemEntry,
                            cLogger.ErrorCategory.SystemError, "", "", "",
                            "Unable to update backup user config file. " & ex.Message)
        End Try

#End Region '"v6.15.252.0"

    End Sub

    ''' <summary>
    ''' Disposes the designer container's components when called from Dispose(), then lets the base
    ''' form release its handle.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "WndProc"
    ''' <summary>
    ''' Receives the WM_SHOW_FP broadcast posted by a second copy that found the lock already held.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Looking for showing the form
        If m.Msg = NativeMethods.WM_SHOW_FP Then
            ' Now make sure this window is RESTORED and shown in front of the current active window
            If Me.WindowState = FormWindowState.Minimized Then
                ' A minimized window is restored first; bringing it to the front alone would leave
                ' it minimized.
                Me.WindowState = FormWindowState.Normal
            End If
#Region "v6.15.253.0"
            ' Setting TopMost briefly lifts the window above the active one, and clearing it again
            ' restores normal z-order behaviour.
            Me.TopMost = True
            Me.BringToFront()
            Me.TopMost = False
#End Region '"v6.15.253.0"
        End If
        ' Every message, including WM_SHOW_FP, is still passed to the base form so default
        ' handling is not lost.
        MyBase.WndProc(m)
    End Sub
#End Region '"WndProc"

#End Region '"Initialize X"

#Region "Windows Form Designer generated code"

    Friend WithEvents mnu As System.Windows.Forms.MainMenu
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptions As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptionsSettings As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptionsViewLog As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelpAbout As System.Windows.Forms.MenuItem
    Friend WithEvents cboProgram As System.Windows.Forms.ComboBox
    Friend WithEvents lblProgram As System.Windows.Forms.Label
    Friend WithEvents lblQuantity As System.Windows.Forms.Label
    Friend WithEvents cmdStartStop As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents nudQuantity As System.Windows.Forms.NumericUpDown
    Friend WithEvents gbPgmSummary As System.Windows.Forms.GroupBox
    Friend WithEvents mnuHelpFactPgmrHelp As System.Windows.Forms.MenuItem
    Friend WithEvents lblBatchProgress As System.Windows.Forms.Label
    Friend WithEvents pbBatchProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents gbCableMonitor As System.Windows.Forms.GroupBox
    Friend WithEvents pbCableWearIndicator As System.Windows.Forms.ProgressBar
    Friend WithEvents txtHP As System.Windows.Forms.TextBox
    Friend WithEvents lblHP As System.Windows.Forms.Label
    Friend WithEvents lblNotes As System.Windows.Forms.Label
    Friend WithEvents txtNotes As System.Windows.Forms.TextBox
    Friend WithEvents mnuOptionsViewSerialLog As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptionsResetCableWear As System.Windows.Forms.MenuItem
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdCableTest As System.Windows.Forms.Button
    Friend WithEvents txtCableTestCount As System.Windows.Forms.TextBox
    Friend WithEvents lblCableTest As System.Windows.Forms.Label
    Friend WithEvents lblVoltage As System.Windows.Forms.Label
    Friend WithEvents txtVoltage As System.Windows.Forms.TextBox
    Friend WithEvents cmdPreview As System.Windows.Forms.Button
    Friend WithEvents mnuFileAudit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptionsLinkMode As System.Windows.Forms.MenuItem
    Friend WithEvents tmrLinkMode As System.Windows.Forms.Timer
    Friend WithEvents mnuTools As System.Windows.Forms.MenuItem
    Friend WithEvents mnuToolsReadProgModFirmwareRev As System.Windows.Forms.MenuItem
    Friend WithEvents mnuToolsReadMotorFirmwareRev As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' A custom control from the ComPortLogControl library rather than a standard TextBox.
    ''' </summary>
    Friend WithEvents txtLog As ComPortLogControl.ComPortLogControl
    Friend WithEvents mnuToolsEditECMErrorMessages As System.Windows.Forms.MenuItem
    Friend WithEvents imgButtonIconsList As System.Windows.Forms.ImageList
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' The designer container emptied in Dispose.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
#End Region '"Windows Form Designer generated code"

End Class
