' Loads a license file for the toolbox, checks it and exposes its feature flags to the rest of the
' application. The constructor that takes a file pattern searches several places in order: the
' stored custom location, then the per-user application data folder, then the startup folder, and
' finally a browse prompt. Each file it finds goes through CheckLicenceIsValid, which clears
' _licFileName when it rejects the file, so the next location is tried. Accepted locations are
' saved to My.Settings through UpdateCustomLocation. Usage counts are kept in the Licenses list of
' the InstallData passed in and are matched by file name, and every feature property reads from
' lic.
Imports System.Collections.Specialized
Imports Motors.LicenseManager
Imports System.ComponentModel
Imports System.IO

Public Class Features
    Dim m_app As ECMApplication
    Dim MachineKey As Microsoft.Win32.RegistryKey
    Private Const RegistryPath As String = "Software\FentaFenCorp\ECM_Toolbox\"

    ''' <summary>
    ''' Holds the most recently loaded license. CheckLicenceIsValid replaces it on every call, even
    ''' when it then rejects the file, and every property in the region below reads from it.
    ''' </summary>
    Dim lic As Motors.LicenseManager.License
    ''' <summary>
    ''' Set to True when the user answers No to the browse prompt or cancels any file dialog. No
    ''' code here sets it back to False, so it stays True for the life of the instance.
    ''' </summary>
    Dim user_cancelled As Boolean = False

    ''' <summary>
    ''' Stores the install data and starts with an empty License object, so the feature properties
    ''' have an object to read before any file is loaded.
    ''' </summary>
    Public Sub New(ByVal instData As InstallData)
        _curInstallData = instData
        lic = New Motors.LicenseManager.License()
    End Sub

    Dim _curInstallData As InstallData
    Public ReadOnly Property CurInstallData As InstallData
        Get
            CurInstallData = _curInstallData
        End Get
    End Property
    ''' <summary>
    ''' An empty string means no license file has been accepted. CheckLicenceIsValid resets it to
    ''' empty on rejection, and the constructor's search steps test for that to decide whether to
    ''' move on.
    ''' </summary>
    Private _licFileName As String = String.Empty
    ''' <summary>
    ''' Index into _curInstallData.Licenses of the entry for _licFileName; -1 means no entry has
    ''' been matched yet. It is filled in by CheckAndUpdateLicenseData or lazily by UsageAllowed.
    ''' </summary>
    Private _licDataIdx As Integer = -1
    ''' <summary>
    ''' Searches for a file matching strLicenseFile (a file name or wildcard pattern) and stops at
    ''' the first location whose file passes CheckLicenceIsValid. CheckAndUpdateLicenseData runs at
    ''' the end in every case, including cancellation or an exception, so _licDataIdx always points
    ''' at some entry afterwards, even one whose FileName is empty.
    ''' </summary>
    Public Sub New(ByVal strLicenseFile As String, ByVal instData As InstallData)
        Me.New(instData)

        Try

            Dim licenseFileDirectory As String = String.Empty
            Dim strMessage As String = String.Empty


            'Check License file into custom location folder
            If Not String.IsNullOrEmpty(My.Settings.Licence_Location) Then
                ' A value containing ".dat" anywhere is treated as a file path and its directory
                ' is searched; any other value is searched as a directory.
                If My.Settings.Licence_Location.Contains(".dat") Then
                    licenseFileDirectory = Path.GetDirectoryName(My.Settings.Licence_Location)
                    _licFileName = getFiles(licenseFileDirectory, strLicenseFile)


                Else
                    'When the user browses for a license file, its full path is stored in this setting
                    _licFileName = getFiles(My.Settings.Licence_Location, strLicenseFile)
                End If
                ' Only a file that was actually found is validated. getFiles returns an empty
                ' string for zero matches or a cancelled choice.
                If Not String.IsNullOrEmpty(_licFileName) Then
                    CheckLicenceIsValid(strMessage)
                    ' Checked again because CheckLicenceIsValid empties _licFileName when it
                    ' rejects the file. Settings are written only for an accepted file.
                    If Not String.IsNullOrEmpty(_licFileName) Then
                        licenseFileDirectory = Path.GetDirectoryName(_licFileName)
                        'Update new current license file path folder in MySetting according to user selection
                        My.Settings.LICENCE_PATH = licenseFileDirectory
                        UpdateCustomLocation()
                    End If

                End If
            End If

            'Check for the default License file location into user appdata folder.
            If String.IsNullOrEmpty(_licFileName) Then
                ' LocalUserAppDataPath ends in a version folder, so taking its directory searches
                ' the product folder above it. A license placed there is therefore found by every
                ' version of the application.
                licenseFileDirectory = Path.GetDirectoryName(System.Windows.Forms.Application.LocalUserAppDataPath)

                _licFileName = getFiles(licenseFileDirectory, strLicenseFile)
                If Not String.IsNullOrEmpty(_licFileName) Then
                    CheckLicenceIsValid(strMessage)
                    ' The location name is prefixed to the rejection message. If a later location
                    ' also rejects its file, its message replaces this one.
                    strMessage = "Tool Installation Directory " & strMessage
                    If Not String.IsNullOrEmpty(_licFileName) Then

                        'Update new current license file path folder in MySetting according to user selection
                        My.Settings.LICENCE_PATH = licenseFileDirectory
                        UpdateCustomLocation()
                    End If
                End If

            End If

            'Check for the License file in the application startup folder.
            If String.IsNullOrEmpty(_licFileName) Then
                ' Last automatic location: the folder the executable was started from.
                licenseFileDirectory = System.Windows.Forms.Application.StartupPath
                _licFileName = getFiles(licenseFileDirectory, strLicenseFile)
                If Not String.IsNullOrEmpty(_licFileName) Then
                    CheckLicenceIsValid(strMessage)
                    strMessage = "Application Directory " & strMessage
                    If Not String.IsNullOrEmpty(_licFileName) Then

                        'Update new current license file path folder in MySetting according to user selection
                        My.Settings.LICENCE_PATH = licenseFileDirectory
                        UpdateCustomLocation()
                    End If

                End If
            End If

            ' Reached only when no location produced an accepted file. strMessage then holds the
            ' rejection text from the last location that had a file, or is empty if no file was
            ' found anywhere.
            If String.IsNullOrEmpty(_licFileName) Then
                ChooseLicencefromCustomLocation(strMessage)
            End If

        Catch ex As Exception
            ' Directory.GetFiles in getFiles throws, for example, when the stored custom folder no
            ' longer exists. The user is then offered the browse dialog with the exception text,
            ' and no later automatic location is tried.
            ChooseLicencefromCustomLocation("License File Initialization Failure." & vbLf & ex.Message)
        End Try

        ' Links the chosen file to its usage record. It runs after validation, so the UsageAllowed
        ' call inside CheckLicenceIsValid may not have found an entry yet on a file's first use.
        CheckAndUpdateLicenseData()

    End Sub

    ''' <summary>
    ''' Keeps Licence_Location only for files outside the default locations. With
    ''' LocalUserAppDataPath = A\Co\Prod\1.0, the test string is "A\Co\". A license in A\Co\Prod
    ''' matches it, so the setting is cleared and the file will be found again by the automatic
    ''' search. A license in D:\Lic does not match, so its full path is stored.
    ''' </summary>
    Private Sub UpdateCustomLocation()
        'dont save Custom location if current licence File path is from installation directory or the user appdata folder
        If Path.GetDirectoryName(_licFileName) = System.Windows.Forms.Application.StartupPath OrElse Path.GetDirectoryName(_licFileName).Contains(Path.GetDirectoryName(Path.GetDirectoryName(System.Windows.Forms.Application.LocalUserAppDataPath)) & Path.DirectorySeparatorChar) Then
            My.Settings.Licence_Location = String.Empty
            My.Settings.Save()
        Else
            My.Settings.Licence_Location = _licFileName
            My.Settings.Save()

        End If
    End Sub

    ''' <summary>
    ''' Checks the file in a fixed order: empty name, file not found, expired, usage exhausted. Each
    ''' failure sets strMessage, empties _licFileName and returns False, and a pass sets strMessage
    ''' to empty. This call has side effects: it always replaces lic, and on success
    ''' UsageAllowed(True) may use up one of the remaining uses.
    ''' </summary>
    Public Function CheckLicenceIsValid(ByRef strMessage As String) As Boolean


        Dim isLicenceValid As Boolean = True
        ' The file is loaded before the empty-name test, so lic is replaced even when _licFileName
        ' is empty.
        lic = License.LoadFromFile(_licFileName)
        If String.IsNullOrEmpty(_licFileName) Then
            isLicenceValid = False

        ElseIf License.LicenseFileNotFound Then

            strMessage = "Licence file not found "
            _licFileName = String.Empty
            isLicenceValid = False

        ElseIf ToolboxLicenseExpired Then
            strMessage = "License expiration date exceeded. License renewal is required."

            _licFileName = String.Empty
            isLicenceValid = False

        ElseIf UsageAllowed(True) = False Then
            strMessage = "Licence exceeded allowed usage of this software. License renewal is required."
            _licFileName = String.Empty
            isLicenceValid = False
        Else
            strMessage = String.Empty
        End If
        Return isLicenceValid
    End Function
    ''' <summary>
    ''' FileOk handler shared by both file dialogs. It validates the chosen file before the dialog
    ''' closes, so when ShowDialog returns OK, _licFileName already holds an accepted file.
    ''' </summary>
    Private Sub dialog_FileOk(ByVal sender As Object, ByVal e As CancelEventArgs)

        Dim dialog As System.Windows.Forms.OpenFileDialog
        dialog = TryCast(sender, System.Windows.Forms.OpenFileDialog)

        ' _licFileName is set before validation because CheckLicenceIsValid reads the field rather
        ' than taking a parameter. On rejection it is cleared again.
        _licFileName = dialog.FileName
        Dim strMessage As String = String.Empty
        If Not CheckLicenceIsValid(strMessage) Then
            MessageBox.Show("Selected " & strMessage.ToLower() & " Please select the valid license or cancel for exit")
            ' Cancelling the FileOk event keeps the dialog open so the user can pick another file
            ' or press Cancel.
            e.Cancel = True ' leave file dialog open
        End If

    End Sub

    ''' <summary>
    ''' Last resort for the constructor: it asks Yes/No and, on Yes, shows a browse dialog limited
    ''' to .dat files. The result depends on dialog_FileOk having validated the file. Returns True
    ''' once a file is accepted and False on No or Cancel, setting user_cancelled. The constructor
    ''' ignores the return value and relies on _licFileName and Cancelled instead.
    ''' </summary>
    Private Function ChooseLicencefromCustomLocation(ByVal strErrorMess As String) As Boolean


        If MsgBox(strErrorMess + " Do you want to browse for a valid license file?", MsgBoxStyle.YesNo, "License File Not Found") = MsgBoxResult.Yes Then

            Dim OpenFileDialog1 As New System.Windows.Forms.OpenFileDialog
            ' The dialog opens in the folder of the previously stored custom license. If none is
            ' stored, the dialog's own default folder is used.
            Dim licFilePath As String = My.Settings.Licence_Location
            Dim licFileDirectory As String = ""

            'Opening previous license file directory content in license file browse dialog
            If Not String.IsNullOrEmpty(licFilePath) Then
                licFileDirectory = Path.GetDirectoryName(licFilePath)
            End If
            If Not String.IsNullOrEmpty(licFileDirectory) Then
                OpenFileDialog1.InitialDirectory = licFileDirectory
            End If


            OpenFileDialog1.Filter = "ECM_License|*.dat"
            AddHandler OpenFileDialog1.FileOk, AddressOf dialog_FileOk

            ' OK can only come back after dialog_FileOk accepted a file, so no further validation
            ' is needed here.
            If (OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK) Then

                ' When the same file as the stored custom location is picked again, the settings
                ' are already correct and are not saved a second time.
                If _licFileName = licFilePath Then
                    Return True
                Else
                    'Update new license file path directory in "My.Settings.Licence_Location"
                    My.Settings.LICENCE_PATH = Path.GetDirectoryName(_licFileName)
                    UpdateCustomLocation()

                    Return True
                End If
            Else
                user_cancelled = True
                Return False
            End If

        Else
            user_cancelled = True
            Return False
        End If
    End Function

    ''' <summary>
    ''' Finds the usage record whose FileName equals _licFileName. The loop has no exit, so with
    ''' duplicate names the last one wins: entries [a, b, a] give index 2 for a. If nothing matches,
    ''' a new record is appended with the license's maximum usage count. With two existing entries,
    ''' the new one gets index 2.
    ''' </summary>
    Private Sub CheckAndUpdateLicenseData()
        Dim i As Integer

        For i = 0 To _curInstallData.Licenses.Count - 1
            If _curInstallData.Licenses(i).FileName = _licFileName Then
                _licDataIdx = i
            End If
        Next

        If _licDataIdx < 0 Then
            Dim newLic As LicenseData = New LicenseData()
            newLic.FileName = _licFileName
            ' MaxUsageCount goes through Convert.ToInt32, so a value outside the Int32 range
            ' raises OverflowException here.
            newLic.UsesRemaining = Convert.ToInt32(lic.MaxUsageCount)
            _curInstallData.Licenses.Add(newLic)
            _licDataIdx = _curInstallData.Licenses.Count - 1

        End If
    End Sub

    ''' <summary>
    ''' Returns the full path of the single match in startDir, the file the user picks from a dialog
    ''' when there are several matches, or an empty string when there are none or the user cancels.
    ''' The search is not recursive.
    ''' </summary>
    Private Function getFiles(ByVal startDir As String, ByVal strLicenseFile As String) As String
        Dim currentFolder As String = ""
        Dim matchingFiles As String()

        ' strLicenseFile may contain wildcards. An empty or missing startDir makes GetFiles throw,
        ' and that exception reaches the constructor's Catch.
        matchingFiles = Directory.GetFiles(startDir, strLicenseFile)
        ' A single match is returned without validation here; the constructor validates it with
        ' CheckLicenceIsValid.
        If matchingFiles.Count = 1 Then
            currentFolder = matchingFiles(0)
        ElseIf matchingFiles.GetLength(0) > 1 Then
            Dim dialog As System.Windows.Forms.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
            dialog.InitialDirectory = startDir
            dialog.Title = "Select ECM Toolbox License File"
            ' The filter uses the same pattern as the search, so the dialog lists only candidate
            ' license files.
            dialog.Filter = "ECM License File|" & strLicenseFile

            ' With this handler, an invalid choice keeps the dialog open, and a returned OK always
            ' means a validated file.
            AddHandler dialog.FileOk, AddressOf dialog_FileOk
            Dim result As DialogResult = dialog.ShowDialog
            If result = DialogResult.OK Then
                currentFolder = dialog.FileName
            Else
                user_cancelled = True
            End If

            dialog.Dispose()
            dialog = Nothing
        End If
        Return currentFolder
    End Function

    ''' <summary>
    ''' Returns whether the license may still be used, and with updateUses True also spends one use.
    ''' If the license does not enforce usage limits, it returns True at once and leaves the
    ''' counters alone. Otherwise it finds the record by file name if needed; no record means True.
    ''' At 0 remaining it returns False. Example: UsesRemaining 3 returns True and leaves 2; three
    ''' more calls give True, True, False.
    ''' </summary>
    Friend Function UsageAllowed(ByVal updateUses As Boolean) As Boolean
        If lic.EnforceUsageRestrictions = False Then
            Return True
        Else
            ' Lazy lookup for calls made before CheckAndUpdateLicenseData has set the index. As
            ' there, the last matching entry wins.
            If _licDataIdx = -1 Then
                Dim uLic As Integer
                For uLic = 0 To _curInstallData.Licenses.Count - 1
                    If _curInstallData.Licenses(uLic).FileName = _licFileName Then
                        _licDataIdx = uLic
                    End If
                Next
            End If
        End If
        ' A file with no usage record is allowed. This is the case for a file's first check in the
        ' constructor, before its record is created.
        If (_licDataIdx = -1) Then
            Return True
        End If

        Dim licData As LicenseData
        licData = _curInstallData.Licenses(_licDataIdx)
        Dim uses_remaining As Integer = licData.UsesRemaining

        ' A zero or negative count is refused and is never decremented further.
        If uses_remaining <= 0 Then
            Return False
        End If
        ' The count is read, reduced by one and written back to licData. A caller that only wants
        ' to ask, without spending a use, must pass False.
        If updateUses = True Then
            Dim uses_i As Integer
            Dim uses_int As Integer

            uses_int = licData.UsesRemaining
            uses_i = uses_int
            uses_i = uses_i - 1
            uses_int = uses_i
            licData.UsesRemaining = uses_int
        End If
        Return True
    End Function
    ''' <summary>
    ''' Maps True to 1 and False to 0.
    ''' </summary>
    Private Function BoolToInteger(ByVal bVal As Boolean) As Integer
        If (bVal = True) Then
            Return 1
        Else
            Return 0
        End If
    End Function

#Region "Licensed Features and Properties"
    ''' <summary>
    ''' Holds an ECMApplication reference that the caller sets; nothing here reads it.
    ''' </summary>
    Friend Property App As ECMApplication
        Get
            Return (m_app)
        End Get
        Set(value As ECMApplication)
            m_app = value
        End Set
    End Property

    ''' <summary>
    ''' True when the user declined or cancelled a license dialog. Callers should check it, because
    ''' lic may then still hold a rejected license or the empty one from the first constructor.
    ''' </summary>
    Friend ReadOnly Property Cancelled As Boolean
        Get
            Return user_cancelled
        End Get
    End Property
    ''' <summary>
    ''' Converted with Convert.ToInt32, so an out-of-range value raises OverflowException.
    ''' </summary>
    Friend ReadOnly Property MaxUsageCount() As Integer
        Get
            Return Convert.ToInt32(lic.MaxUsageCount)
        End Get
    End Property
    Friend ReadOnly Property InternalUse() As Boolean
        Get
            Return lic.InternalUse
        End Get
    End Property
    Friend ReadOnly Property NagDelay As Integer
        Get
            Return lic.NagDelay
        End Get
    End Property
    Friend ReadOnly Property UseNagDelayWhenExpired As Boolean
        Get
            Return lic.UseNagWhenExpired
        End Get
    End Property
    ''' <summary>
    ''' Has no flag of its own in the license; it follows InternalUse.
    ''' </summary>
    Friend ReadOnly Property ExpandedConfigureGridAllowed As Boolean
        Get
            Return InternalUse
        End Get
    End Property
    ''' <summary>
    ''' Compares only the date part of the current time. If ExpirationDate has no time part, the
    ''' license is still valid on its expiration day and counts as expired from the next day. When
    ''' enforcement is off, it is never expired, whatever the date.
    ''' </summary>
    Friend ReadOnly Property ToolboxLicenseExpired() As Boolean
        Get
            If lic.EnforceExpirationDate = True Then
                Return Now.Date > lic.ExpirationDate
            Else
                Return False
            End If
        End Get
    End Property
    Friend ReadOnly Property CustomerName() As String
        Get
            Return (lic.CustomerName)
        End Get
    End Property

    Friend ReadOnly Property CustomerNameReal() As String
        Get
            Return (lic.CustomerNameReal)
        End Get
    End Property

    Friend ReadOnly Property CustomerID() As String
        Get
            Return (lic.CustomerID)
        End Get
    End Property

    ''' <summary>
    ''' Builds a new collection on every read from indexes 0 to 299 of lic.RelatedCustID, skipping
    ''' Nothing and empty strings and keeping their order. If index 0 and index 2 hold IDs and index
    ''' 1 is empty, two entries are returned.
    ''' </summary>
    Friend ReadOnly Property RelatedCustomerIDS() As StringCollection
        Get
            Dim strCollection As StringCollection
            Dim i As Short
            strCollection = New StringCollection()


            ' The bound 299 is fixed here. IDs at higher indexes are not read, and a smaller array
            ' would throw an index error.
            For i = 0 To 299
                If lic.RelatedCustID(i) IsNot Nothing AndAlso lic.RelatedCustID(i).Length <> 0 Then
                    strCollection.Add(lic.RelatedCustID(i))
                End If
            Next

            Return (strCollection)
        End Get
    End Property

    Friend ReadOnly Property AccessForeignPrograms() As Boolean
        Get
            Return (lic.AccessForeignPrograms)
        End Get
    End Property
    Friend ReadOnly Property ExpirationDate() As DateTime
        Get
            Return (lic.ExpirationDate)
        End Get
    End Property
    Friend ReadOnly Property EnforceExpirationDate() As Boolean
        Get
            Return (lic.EnforceExpirationDate)
        End Get
    End Property
    Friend ReadOnly Property EnforceUsageRestrictions() As Boolean
        Get
            Return (lic.EnforceUsageRestrictions)
        End Get
    End Property

    Friend ReadOnly Property AllowAirflowFunctions() As Boolean
        Get
            Return (lic.AllowAirflowFunctions)
        End Get
    End Property

    Friend ReadOnly Property AllowAirflowFunctions_5_0() As Boolean
        Get
            Return (lic.AllowAirflowFunctions_5_0)
        End Get
    End Property


    Friend ReadOnly Property AllowCCFM2_5_0() As Boolean
        Get
            Return (lic.AllowCCFM2_5_0)
        End Get
    End Property

    Friend ReadOnly Property AllowAirflowFunctions_DEC_Star() As Boolean
        Get
            Return (lic.AllowAirflowFunctions_DEC_Star)
        End Get
    End Property
    Friend ReadOnly Property AllowCCFM2_DEC_Star() As Boolean
        Get
            Return (lic.AllowCCFM2_DEC_Star)
        End Get
    End Property

    Friend ReadOnly Property AllowAirflowFunctions_3_0() As Boolean
        Get
            Return (lic.AllowAirflowFunctions_3_0)
        End Get
    End Property

    Friend ReadOnly Property AllowAirflowFunctions_MPT_35() As Boolean
        Get
            Return (lic.AllowAirflowFunctions_MPT_35)
        End Get
    End Property

    Friend ReadOnly Property AllowAirflowFunctions_CR59_ICE() As Boolean
        Get
            Return (lic.AllowAirflowFunctions_CR59_ICE)
        End Get
    End Property

    Friend ReadOnly Property AllowAirflowFunctions_59_H() As Boolean
        Get
            Return (lic.AllowAirflowFunctions_59_H)
        End Get
    End Property

    Friend ReadOnly Property AllowAirflowFunctions_SAMM() As Boolean
        Get
            Return (lic.AllowAirflowFunctions_SAMM)
        End Get
    End Property

    Friend ReadOnly Property AllowAirflowFunctions_42fr() As Boolean
        Get
            Return (lic.AllowAirflowFunctions_42fr)
        End Get
    End Property
    Friend ReadOnly Property AllowAirflowFunctions_DEC_Star_DSI() As Boolean
        Get
            Return (lic.AllowAirflowFunctions_DEC_Star_DSI)
        End Get
    End Property

    Friend ReadOnly Property AllowAirflowFunctions_SyMAX_i56() As Boolean
        Get
            Return (lic.AllowAirflowFunctions_SyMAX_i56)
        End Get
    End Property

    ''' <summary>
    ''' The license member read here is AllowAirflowFunctions_MPT_32, not one named for this
    ''' property.
    ''' </summary>
    Friend ReadOnly Property AllowAirflowFunctions_EON_Plus() As Boolean
        Get
            Return (lic.AllowAirflowFunctions_MPT_32)
        End Get
    End Property

    Friend ReadOnly Property AllowAirflowFunctions_EON_C() As Boolean
        Get
            Return (lic.AllowAirflowFunctions_EON_C)
        End Get
    End Property

    Friend ReadOnly Property AllowAirflowFunctions_MPT_29() As Boolean
        Get
            Return (lic.AllowAirflowFunctions_MPT_29)
        End Get
    End Property

    Friend ReadOnly Property AllowApplicationAndProgramFunctions() As Boolean
        Get
            Return (lic.AllowApplicationAndProgramFunctions)
        End Get
    End Property

    Friend ReadOnly Property AllowApplicationAndProgramFunctions_5_0() As Boolean
        Get
            Return (lic.AllowApplicationAndProgramFunctions_5_0)
        End Get
    End Property

    Friend ReadOnly Property AllowApplicationAndProgramFunctions_DEC_Star() As Boolean
        Get
            Return (lic.AllowApplicationAndProgramFunctions_DEC_Star)
        End Get
    End Property
    Friend ReadOnly Property AllowApplicationAndProgramFunctions_3_0() As Boolean
        Get
            Return (lic.AllowApplicationAndProgramFunctions_3_0)
        End Get
    End Property
    Friend ReadOnly Property AllowApplicationAndProgramFunctions_MPT_35() As Boolean
        Get
            Return (lic.AllowApplicationAndProgramFunctions_MPT_35)
        End Get
    End Property
    Friend ReadOnly Property AllowApplicationAndProgramFunctions_CR59_Lorrovex() As Boolean
        Get
            Return (lic.AllowApplicationAndProgramFunctions_CR59_Lorrovex)
        End Get
    End Property
    Friend ReadOnly Property AllowApplicationAndProgramFunctions_CR59_ICE() As Boolean
        Get
            Return (lic.AllowApplicationAndProgramFunctions_CR59_ICE)
        End Get
    End Property
    Friend ReadOnly Property AllowApplicationAndProgramFunctions_CR142_Lorrovex() As Boolean
        Get
            Return (lic.AllowApplicationAndProgramFunctions_CR142_Lorrovex)
        End Get
    End Property
    Friend ReadOnly Property AllowApplicationAndProgramFunctions_HERO() As Boolean
        Get
            Return (lic.AllowApplicationAndProgramFunctions_HERO)
        End Get
    End Property

    Friend ReadOnly Property AllowApplicationAndProgramFunctions_X13() As Boolean
        Get
            Return (lic.AllowApplicationAndProgramFunctions_X13)
        End Get
    End Property
    Friend ReadOnly Property AllowProgramVSpd_X13() As Boolean
        Get
            Return (lic.AllowProgramVSpd_X13)
        End Get
    End Property
    Friend ReadOnly Property AllowProgramVSpd_Endura() As Boolean
        Get
            Return (lic.AllowProgramVSpd_Endura)
        End Get
    End Property
    Friend ReadOnly Property AllowProgramVSpd_Endura_Pro() As Boolean
        Get
            Return (lic.AllowProgramVSpd_Endura_Pro)
        End Get
    End Property
    Friend ReadOnly Property AllowProgramVSpd_MPT_28() As Boolean
        Get
            Return (lic.AllowProgramVSpd_MPT_28)
        End Get
    End Property
    Friend ReadOnly Property AllowProgramVSpd_MPT_29() As Boolean
        Get
            Return (lic.AllowProgramVSpd_MPT_29)
        End Get
    End Property
    Friend ReadOnly Property AllowProgramVSpd_SyMAX_i56() As Boolean
        Get
            Return (lic.AllowProgramVSpd_SyMAX_i56)
        End Get
    End Property
    Friend ReadOnly Property AllowApplicationAndProgramFunctions_142R() As Boolean
        Get
            Return (lic.AllowApplicationAndProgramFunctions_142R)
        End Get
    End Property

    Friend ReadOnly Property AllowApplicationAndProgramFunctions_CR142_ICE() As Boolean
        Get
            Return (lic.AllowApplicationAndProgramFunctions_CR142_ICE)
        End Get
    End Property

    ''' <summary>
    ''' Reads the license's _WD flag.
    ''' </summary>
    Friend ReadOnly Property AllowApplicationAndProgramFunctions_SpaECM() As Boolean
        Get
            Return (lic.AllowApplicationAndProgramFunctions_WD)
        End Get
    End Property
    Friend ReadOnly Property AllowApplicationAndProgramFunctions_SAMM() As Boolean
        Get
            Return (lic.AllowApplicationAndProgramFunctions_SAMM)
        End Get
    End Property
    Friend ReadOnly Property AllowApplicationAndProgramFunctions_59_H() As Boolean
        Get
            Return (lic.AllowApplicationAndProgramFunctions_59_H)
        End Get
    End Property

    Friend ReadOnly Property AllowApplicationAndProgramFunctions_Endura() As Boolean
        Get
            Return (lic.AllowApplicationAndProgramFunctions_Endura)
        End Get
    End Property

    Friend ReadOnly Property AllowApplicationAndProgramFunctions_Endura_Pro() As Boolean
        Get
            Return (lic.AllowApplicationAndProgramFunctions_Endura_Pro)
        End Get
    End Property

    Friend ReadOnly Property AllowApplicationAndProgramFunctions_MPT_28() As Boolean
        Get
            Return (lic.AllowApplicationAndProgramFunctions_MPT_28)
        End Get
    End Property

    Friend ReadOnly Property AllowApplicationAndProgramFunctions_MPT_29() As Boolean
        Get
            Return (lic.AllowApplicationAndProgramFunctions_MPT_29)
        End Get
    End Property
    Friend ReadOnly Property AllowApplicationAndProgramFunctions_SyMAX_i56() As Boolean
        Get
            Return (lic.AllowApplicationAndProgramFunctions_SyMAX_i56)
        End Get
    End Property
    Friend ReadOnly Property AllowApplicationAndProgramFunctions_DEC_Star_DSI() As Boolean
        Get
            Return (lic.AllowApplicationAndProgramFunctions_DEC_Star_DSI)
        End Get
    End Property

    Friend ReadOnly Property AllowApplicationAndProgramDistributorFunctions() As Boolean
        Get
            Return (lic.AllowApplicationAndProgramDistributorFunctions)
        End Get
    End Property

    Friend ReadOnly Property AllowApplicationAndProgramFunctions_42fr() As Boolean
        Get
            Return (lic.AllowApplicationAndProgramFunctions_42FR)
        End Get
    End Property

    Friend ReadOnly Property AllowApplicationAndProgramFunctions_Leapfrog() As Boolean
        Get
            Return (lic.AllowApplicationAndProgramFunctions_Leapfrog)
        End Get
    End Property
    Friend ReadOnly Property AllowHiLimitOscillation_5P0() As Boolean
        Get
            Return (lic.AllowHiLimitOscillation_5P0)
        End Get
    End Property
    Friend ReadOnly Property AllowHighSpeed_5_0() As Boolean
        Get
            Return (lic.AllowHighSpeed_5_0)
        End Get
    End Property
    Friend ReadOnly Property AllowProgramOutputBlink_MPT_29() As Boolean
        Get
            Return (lic.AllowProgramOutputBlink_MPT_29)
        End Get
    End Property
    Friend ReadOnly Property AllowProgramOutputRPM_MPT_29() As Boolean
        Get
            Return (lic.AllowProgramOutputRPM_MPT_29)
        End Get
    End Property
    Friend ReadOnly Property AllowGroupAndMacroFunctions() As Boolean
        Get
            Return (lic.AllowGroupAndMacroFunctions)
        End Get
    End Property
    Friend ReadOnly Property AllowGroupAndMacroFunctions_3_0() As Boolean
        Get
            Return (lic.AllowGroupAndMacroFunctions_3_0)
        End Get
    End Property
    Friend ReadOnly Property AllowGroupAndMacroFunctions_MPT_35() As Boolean
        Get
            Return (lic.AllowGroupAndMacroFunctions_MPT_35)
        End Get
    End Property

    Friend ReadOnly Property AllowGroupAndMacroFunctions_142R() As Boolean
        Get
            Return (lic.AllowGroupAndMacroFunctions_142R)
        End Get
    End Property

    Friend ReadOnly Property AllowGroupAndMacroFunctions_42fr() As Boolean
        Get
            Return (lic.AllowGroupAndMacroFunctions_42FR)
        End Get
    End Property

    Friend ReadOnly Property AllowGroupAndMacroFunctions_CR142_ICE() As Boolean
        Get
            Return (lic.AllowGroupAndMacroFunctions_CR142_ICE)
        End Get
    End Property
    Friend ReadOnly Property AllowGroupAndMacroFunctions_CR59_ICE() As Boolean
        Get
            Return (lic.AllowGroupAndMacroFunctions_CR59_ICE)
        End Get
    End Property

    Friend ReadOnly Property AllowGroupAndMacroFunctionsDSIDefault_CR59_ICE() As Boolean
        Get
            Return (lic.AllowGroupAndMacroFunctionsDSIDefault_CR59_ICE)
        End Get
    End Property

    ''' <summary>
    ''' Reads the license's _WD flag.
    ''' </summary>
    Friend ReadOnly Property AllowGroupAndMacroFunctions_SpaECM() As Boolean
        Get
            Return (lic.AllowGroupAndMacroFunctions_WD)
        End Get
    End Property
    Friend ReadOnly Property AllowGroupAndMacroFunctions_HERO_DSI() As Boolean
        Get
            Return (lic.AllowGroupAndMacroFunctions_HERO_DSI)
        End Get
    End Property

    Friend ReadOnly Property AllowGroupAndMacroFunctions_SAMM() As Boolean
        Get
            Return (lic.AllowGroupAndMacroFunctions_SAMM)
        End Get
    End Property
    Friend ReadOnly Property AllowGroupAndMacroFunctions_59_H() As Boolean
        Get
            Return (lic.AllowGroupAndMacroFunctions_59_H)
        End Get
    End Property
    Friend ReadOnly Property AllowGroupAndMacroFunctions_DEC_Star_DSI() As Boolean
        Get
            Return (lic.AllowGroupAndMacroFunctions_DEC_Star_DSI)
        End Get
    End Property
    Friend ReadOnly Property AllowGroupAndMacroFunctions_EON_C() As Boolean
        Get
            Return (lic.AllowGroupAndMacroFunctions_EON_C)
        End Get
    End Property
    Friend ReadOnly Property AllowPropFunctions() As Boolean
        Get
            Return (lic.AllowPropFunctions)
        End Get
    End Property
    Friend ReadOnly Property AllowPropFunctions_142R() As Boolean
        Get
            Return (lic.AllowPropFunctions_142R)
        End Get
    End Property
    Friend ReadOnly Property AllowPWMFunctions() As Boolean
        Get
            Return (lic.AllowPWMFunctions)
        End Get
    End Property

    Friend ReadOnly Property AllowPWMFunctions_5_0() As Boolean
        Get
            Return (lic.AllowPWMFunctions_5_0)
        End Get
    End Property

    Friend ReadOnly Property AllowPWMFunctions_DEC_Star() As Boolean
        Get
            Return (lic.AllowPWMFunctions_DEC_Star)
        End Get
    End Property
    Friend ReadOnly Property AllowPWMFunctions_3_0() As Boolean
        Get
            Return (lic.AllowPWMFunctions_3_0)
        End Get
    End Property

    Friend ReadOnly Property AllowPWMFunctions_MPT_35() As Boolean
        Get
            Return (lic.AllowPWMFunctions_MPT_35)
        End Get
    End Property
    Friend ReadOnly Property AllowPWMFunctions_CR59_ICE() As Boolean
        Get
            Return (lic.AllowPWMFunctions_CR59_ICE)
        End Get
    End Property
    Friend ReadOnly Property AllowPWMFunctions_HERO() As Boolean
        Get
            Return (lic.AllowPWMFunctions_HERO)
        End Get
    End Property

    Friend ReadOnly Property AllowPWMFunctions_X13() As Boolean
        Get
            Return (lic.AllowPWMFunctions_X13)
        End Get
    End Property
    Friend ReadOnly Property AllowPWMFunctions_142R() As Boolean
        Get
            Return (lic.AllowPWMFunctions_142R)
        End Get
    End Property
    Friend ReadOnly Property AllowPWMFunctions_42fr() As Boolean
        Get
            Return (lic.AllowPWMFunctions_42FR)
        End Get
    End Property
    Friend ReadOnly Property AllowPWMFunctions_CR142_Ice() As Boolean
        Get
            Return (lic.AllowPWMFunctions_CR142_ICE)
        End Get
    End Property
    Friend ReadOnly Property AllowPWMFunctions_SAMM() As Boolean
        Get
            Return (lic.AllowPWMFunctions_SAMM)
        End Get
    End Property

    Friend ReadOnly Property AllowPWMFunctions_59_H() As Boolean
        Get
            Return (lic.AllowPWMFunctions_59_H)
        End Get
    End Property
    Friend ReadOnly Property AllowPWMFunctions_Endura() As Boolean
        Get
            Return (lic.AllowPWMFunctions_Endura)
        End Get
    End Property

    ''' <summary>
    ''' True if either the X13 flag or the Endura_Pro flag is set in the license, so an X13 license
    ''' also enables this.
    ''' </summary>
    Friend ReadOnly Property AllowPWMFunctions_Endura_Pro() As Boolean
        Get
            Return (lic.AllowPWMFunctions_X13 OrElse lic.AllowPWMFunctions_Endura_Pro)
        End Get
    End Property
    Friend ReadOnly Property AllowPWMFunctions_MPT_28() As Boolean
        Get
            Return (lic.AllowPWMFunctions_MPT_28)
        End Get
    End Property
    Friend ReadOnly Property AllowPWMFunctions_MPT_29() As Boolean
        Get
            Return (lic.AllowPWMFunctions_MPT_29)
        End Get
    End Property
    Friend ReadOnly Property AllowPWMFunctions_DEC_Star_DSI() As Boolean
        Get
            Return (lic.AllowPWMFunctions_DEC_Star_DSI)
        End Get
    End Property
    Friend ReadOnly Property AllowPWMFunctions_SyMAX_i56() As Boolean
        Get
            Return (lic.AllowPWMFunctions_SyMAX_i56)
        End Get
    End Property
    Friend ReadOnly Property AllowPWMConstantSpeedFunctions_3_0() As Boolean
        Get
            Return (lic.AllowPWMConstantSpeedFunctions_3_0)
        End Get
    End Property

    Friend ReadOnly Property AllowVirtualDevelopmentFunctions() As Boolean
        Get
            Return (lic.AllowVirtualDevelopmentFunctions)
        End Get
    End Property

    Friend ReadOnly Property AllowVirtualDevelopmentFunctions_5_0() As Boolean
        Get
            Return (lic.AllowVirtualDevelopmentFunctions_5_0)
        End Get
    End Property

    Friend ReadOnly Property AllowVirtualDevelopmentFunctions_DEC_Star() As Boolean
        Get
            Return (lic.AllowVirtualDevelopmentFunctions_DEC_Star)
        End Get
    End Property
    Friend ReadOnly Property AllowVirtualDevelopmentFunctions_3_0() As Boolean
        Get
            Return (lic.AllowVirtualDevelopmentFunctions_3_0)
        End Get
    End Property
    Friend ReadOnly Property AllowVirtualDevelopmentFunctions_MPT_35() As Boolean
        Get
            Return (lic.AllowVirtualDevelopmentFunctions_MPT_35)
        End Get
    End Property
    Friend ReadOnly Property AllowVirtualDevelopmentFunctions_CR59_Lorrovex() As Boolean
        Get
            Return (lic.AllowVirtualDevelopmentFunctions_CR59_Lorrovex)
        End Get
    End Property
    Friend ReadOnly Property AllowVirtualDevelopmentFunctions_CR59_ICE() As Boolean
        Get
            Return (lic.AllowVirtualDevelopmentFunctions_CR59_ICE)
        End Get
    End Property
    Friend ReadOnly Property AllowVirtualDevelopmentFunctions_CR142_Lorrovex() As Boolean
        Get
            Return (lic.AllowVirtualDevelopmentFunctions_CR142_Lorrovex)
        End Get
    End Property
    Friend ReadOnly Property AllowVirtualDevelopmentFunctions_X13() As Boolean
        Get
            Return (lic.AllowVirtualDevelopmentFunctions_X13)
        End Get
    End Property
    Friend ReadOnly Property AllowVirtualDevelopmentFunctions_142R() As Boolean
        Get
            Return (lic.AllowVirtualDevelopmentFunctions_142R)
        End Get
    End Property
    Friend ReadOnly Property AllowVirtualDevelopmentFunctions_42fr() As Boolean
        Get
            Return (lic.AllowVirtualDevelopmentFunctions_42FR)
        End Get
    End Property
    Friend ReadOnly Property AllowVirtualDevelopmentFunctions_CR142_ICE() As Boolean
        Get
            Return (lic.AllowVirtualDevelopmentFunctions_CR142_ICE)
        End Get
    End Property
    ''' <summary>
    ''' Reads the license's _WD flag.
    ''' </summary>
    Friend ReadOnly Property AllowVirtualDevelopmentFunctions_SpaECM() As Boolean
        Get
            Return (lic.AllowVirtualDevelopmentFunctions_WD)
        End Get
    End Property
    Friend ReadOnly Property AllowVirtualDevelopmentFunctions_SAMM() As Boolean
        Get
            Return (lic.AllowVirtualDevelopmentFunctions_SAMM)
        End Get
    End Property
    Friend ReadOnly Property AllowVirtualDevelopmentFunctions_59_H() As Boolean
        Get
            Return (lic.AllowVirtualDevelopmentFunctions_59_H)
        End Get
    End Property
    Friend ReadOnly Property AllowVirtualDevelopmentFunctions_Endura() As Boolean
        Get
            Return (lic.AllowVirtualDevelopmentFunctions_Endura)
        End Get
    End Property

    Friend ReadOnly Property AllowVirtualDevelopmentFunctions_Endura_Pro() As Boolean
        Get
            Return (lic.AllowVirtualDevelopmentFunctions_Endura_Pro)
        End Get
    End Property
    Friend ReadOnly Property AllowVirtualDevelopmentFunctions_MPT_28() As Boolean

        Get
            Return (lic.AllowVirtualDevelopmentFunctions_MPT_28)
        End Get
    End Property

    Friend ReadOnly Property AllowVirtualDevelopmentFunctions_MPT_29() As Boolean
        Get
            Return (lic.AllowVirtualDevelopmentFunctions_MPT_29)
        End Get
    End Property
    Friend ReadOnly Property AllowVirtualDevelopmentFunctions_SyMax_i56() As Boolean
        Get
            Return (lic.AllowVirtualDevelopmentFunctions_SyMAX_i56)
        End Get
    End Property
    Friend ReadOnly Property AllowVirtualDevelopmentFunctions_DEC_Star_DSI() As Boolean
        Get
            Return (lic.AllowVirtualDevelopmentFunctions_DEC_Star_DSI)
        End Get
    End Property

    Friend ReadOnly Property AllowDSISPaFunctions() As Boolean
        Get
            Return (lic.AllowDSISpaFunctions)
        End Get
    End Property

    ''' <summary>
    ''' Reads the license's _WD flag.
    ''' </summary>
    Friend ReadOnly Property AllowDSISPaFunctions_SpaECM() As Boolean
        Get
            Return (lic.AllowDSISpaFunctions_WD)
        End Get
    End Property

    ''' <summary>
    ''' Reflects the state of lic as last loaded, which may be a file that CheckLicenceIsValid has
    ''' since rejected.
    ''' </summary>
    Friend ReadOnly Property LicenseFileNotFound() As Boolean
        Get
            Return (lic.LicenseFileNotFound)
        End Get
    End Property
    ''' <summary>
    ''' Returns lic directly, giving callers the license object that every property above reads.
    ''' </summary>
    Friend ReadOnly Property License() As Motors.LicenseManager.License
        Get
            Return lic
        End Get
    End Property
#End Region

End Class
