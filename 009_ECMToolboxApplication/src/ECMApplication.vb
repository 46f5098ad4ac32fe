' Holds the application-wide state of the motor programming tool. It runs the start-up work,
' checks the licence, and passes licence-driven feature flags and shared helpers to the rest of
' the program. The constructor runs in a fixed order: a one-time settings upgrade with protocol
' file migration, schema versions from settings, decryption of install data, and a licence loop
' that repeats until the licence is usable or the user cancels. After that it loads alternative
' customer names, creates the serial port manager, and saves settings. Once construction ends,
' m_features answers almost every property, while the port manager, log control and clipboard are
' shared with other screens. Helper methods check whether a program may be written to a motor,
' pick torque values from rating tables, and copy string settings into typed values.
Imports ECM_ComPort_IO_Lib
Imports ComPortLogControl.ComPortLogControl
Imports SyvaRa
Imports System.IO
Imports System.Xml
Imports System.Reflection
Imports System.Resources
Imports System.Configuration
Imports System.Windows.Forms

Public Class ECMApplication

#Region "Declarations"
    ''' <summary>
    ''' Created only near the end of the constructor. It stays Nothing if the constructor returns
    ''' early, which is why the LogControl setter tests it before use.
    ''' </summary>
    Private m_ComPort As ECM_ComPort_IO_Lib.CommManager
    ''' <summary>
    ''' Stays Nothing until another part of the program assigns LogControl. Until then the three Log
    ''' methods do nothing, and WriteCurrentConfigData falls back to a message box.
    ''' </summary>
    Private m_log As ComPortLogControl.ComPortLogControl
    ''' <summary>
    ''' Assigned only inside the constructor, possibly several times while the licence loop rebuilds
    ''' it. Every licence and feature property below reads through this field, so it must be set
    ''' before any of them is used.
    ''' </summary>
    Private m_features As ECM_Toolbox_Application.Features

    ''' <summary>
    ''' Holds the generic schema version for product types that have no field of their own, and for
    ''' the NONE default of SchemaVersion.
    ''' </summary>
    Private m_schema_version As String
    ''' <summary>
    ''' Each numbered field holds the schema version for the product type with the same number.
    ''' SetSchemaVersions fills them once, through SchemaVer. Several fields hold copies of the same
    ''' setting, for example 24 holds the value of 0, and 22, 26 and 28 hold the value of 14.
    ''' </summary>
    Private m_schema_version_0 As String
    Private m_schema_version_1 As String
    Private m_schema_version_2 As String
    Private m_schema_version_5 As String
    Private m_schema_version_7 As String
    Private m_schema_version_8 As String
    Private m_schema_version_9 As String
    Private m_schema_version_10 As String
    Private m_schema_version_11 As String
    Private m_schema_version_12 As String
    Private m_schema_version_13 As String
    Private m_schema_version_14 As String
    Private m_schema_version_19 As String
    Private m_schema_version_21 As String
    Private m_schema_version_22 As String
    Private m_schema_version_24 As String
    Private m_schema_version_25 As String
    Private m_schema_version_26 As String
    Private m_schema_version_27 As String
    Private m_schema_version_28 As String
    Private m_schema_version_29 As String

    ''' <summary>
    ''' Plain flags that other screens set and read through the matching properties. No method in
    ''' this class reads them.
    ''' </summary>
    Private m_MotorIsRunningInMacro As Boolean = False
    Private m_MotorIsRunningInAirflow As Boolean = False
    Private m_MotorIsRunningInX13Controller As Boolean = False
    Private m_MotorIsRunningInPWMController As Boolean = False 'PWM Constant Speed Controller
    Private m_MotorIsRunningInDSISpaController As Boolean = False 'DSI SPA Constant Speed Controller

    ''' <summary>
    ''' Decrypted from the INSTALL_DATA setting at start-up and written back, encrypted again, at
    ''' the end of the constructor. A Nothing result from decryption is treated as a corrupted
    ''' configuration.
    ''' </summary>
    Private _installData As InstallData
    Private validlicence As Boolean = False

    ''' <summary>
    ''' Starts as a new instance, and the Clipboard setter never stores Nothing, so the getter
    ''' always returns an object.
    ''' </summary>
    Private m_clipboard As New SyvaRa.Clip_Board

    ''' <summary>
    ''' Supplies the localized messages that the EnsureControlMode overloads join into strErrMsg. A
    ''' key missing from the resources yields Nothing, which concatenates as an empty string.
    ''' </summary>
    Private resManager As New ResourceManager("ECM_Toolbox_Application.strRosettaStone", GetType(ECMApplication).Assembly)

    Private Const ApplicationFolderName As String = "Applications"
    Private Const AirflowSessionsFolderName As String = "AirflowSessions"
    Private Const GroupsAndMacrosFolderName As String = "GroupsAndMacros"

    ''' <summary>
    ''' Filled by the constructor with the other names in the lookup group that contains the
    ''' customer's lower-cased name. It stays empty when no group matches.
    ''' </summary>
    Private _AlternativeCustomernames As New List(Of String)

#End Region

#Region "Construcors"

    ''' <summary>
    ''' Start-up order matters here. Schema versions and install data must exist before Features is
    ''' built, Features must pass the licence loop before CustomerName can be read for the name
    ''' lookup, and INSTALL_DATA is refreshed before the final save. Each early Return leaves the
    ''' later steps undone.
    ''' </summary>
    Public Sub New()

        ' UPGRADE_REQUIRED is cleared and saved right after Upgrade, so this block runs only once
        ' per new settings version and not on every start.
        If Settings.UPGRADE_REQUIRED Then
            Settings.Upgrade() ' upgrade user settings to the new version
            Settings.UPGRADE_REQUIRED = False ' set UPGRADE_REQUIRED back to false after settings have been upgraded
            Settings.Save() ' save settings

            'the ECM_Protocol files need to be moved from the executing directory to the public documents directory
            Dim source_path As String = System.Environment.CurrentDirectory()
            ' Protocol files are moved from the working directory into a fixed subfolder of the
            ' shared public documents folder, so that every user account sees the same set.
            Dim destination_path As String = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonDocuments), "FentaFen Corporation/ECM_Toolbox")

            'Check for leftover Melremex protocol files in the execution directory and attempt to delete
            Dim source_file As String = IO.Path.Combine(source_path, "MELREMEX.ECM_PROTOCOL")
            Dim destination_file As String = IO.Path.Combine(destination_path, "MELREMEX.ECM_PROTOCOL")
            ' The leftover protocol file is removed from the source before the copy, so it is
            ' normally not copied at all. If that delete fails, the file gets copied, and the
            ' second delete below removes it from the destination instead. Both failures are
            ' silently ignored.
            If System.IO.File.Exists(source_file) Then
                Try
                    System.IO.File.Delete(source_file)
                Catch
                    'Do nothing, just don't delete the file in the application directory
                End Try
            End If

            ' CopyDataFiles reports its own error first. This notice is an extra warning, and
            ' start-up continues either way.
            If Not CopyDataFiles(source_path, destination_path, "*.ECM_Protocol") Then
                MsgBox("An error occurred while trying to copy ECM_Protocol files to the Public directory. Please verify all of your ECM_Protocol files are in the Public Documents directory.")
            End If
            'Attempt to delete the Melremex protocol files in the target directory
            If System.IO.File.Exists(destination_file) Then
                Try
                    System.IO.File.Delete(destination_file)
                Catch
                    'Do nothing, just don't delete the file in the target directory
                End Try
            End If
            source_path = Nothing
            destination_path = Nothing
            source_file = Nothing
            destination_file = Nothing
        End If
        ' Reads only settings, so it does not depend on the licence and runs before it.
        SetSchemaVersions()
        ' Returns Nothing when the stored text can't be decrypted or deserialized. That case stops
        ' start-up below.
        _installData = InstallData.DecryptAndDeserialize(Settings.INSTALL_DATA)
        ' Returning here leaves m_features and m_ComPort unset. Every property that reads
        ' m_features depends on this step having succeeded.
        If _installData Is Nothing Then
            MessageBox.Show("The application configuration file has been corrupted. Please contact your ZalroLia representative for assistance.", "Application Configuration Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        ' App is given a reference back to this object, so Features can reach it while the licence
        ' checks run.
        m_features = New Features(My.Settings.LICENSE, _installData)
        m_features.App = Me
        ' The loop condition reads Expired and UsageAllowed through whichever m_features is
        ' current, so a rebuilt Features decides the next pass. The loop ends when Features
        ' reports Cancelled, or when the licence file is found, not expired and within its usage
        ' count. No code in this class sets Cancelled.
        Do While Not m_features.Cancelled AndAlso (m_features.License.LicenseFileNotFound OrElse Expired OrElse UsageAllowed() = False)
            ' This branch is reached only when at least one loop condition failed, and only if the
            ' licence also reports an incorrect version.
            If m_features.License.IncorrectVersion Then
                If Not m_features.Cancelled Then
                    Dim IncorrectVersionLicenseNotification As New frmLicenseNag
                    IncorrectVersionLicenseNotification.Message = "An older version of your customer license file has been detected.  It may be necessary to upgrade to a newer version in order to access all of the latest software features/product configurations.  Please contact your ZalroLia representative."
                    IncorrectVersionLicenseNotification.ShowDialog()
                End If
                ' An outdated licence ends the constructor after its notice, even when the user
                ' has cancelled. The customer name lookup, the CommManager and the final save are
                ' all skipped, so ComPort stays Nothing.
                Return
            Else
                ' The not-found notice is suppressed once Cancelled is set, so a cancelled pass
                ' does not show it again.
                If m_features.License.LicenseFileNotFound AndAlso Not m_features.Cancelled Then
                    Dim LicenseNotFoundLicenseNotification As New frmLicenseNag
                    LicenseNotFoundLicenseNotification.Message = "Runtime License Not Found. A license file is required to use this tool."
                    LicenseNotFoundLicenseNotification.ShowDialog()
                End If
                ' Unlike the not-found notice, the expiry and usage notices are shown whether or
                ' not Cancelled is set. One pass can show up to three notices in a row.
                If Expired Then
                    Dim ExpiredLicenseNotification As New frmLicenseNag
                    ExpiredLicenseNotification.Message = "License Expiration Date Exceeded. License Renewal is required."
                    ExpiredLicenseNotification.ShowDialog()
                End If
                If UsageAllowed() = False Then
                    Dim UsageLicenseNotification As New frmLicenseNag
                    UsageLicenseNotification.Message = "Exceeded Allowed Usage of this software. License Renewal is required."
                    UsageLicenseNotification.ShowDialog()
                End If
                ' Features is rebuilt only while some condition still fails. Without the rebuild,
                ' the loop would test the same unchanged object again.
                If m_features.License.IncorrectVersion OrElse _
                    m_features.License.LicenseFileNotFound OrElse _
                    Expired OrElse _
                    UsageAllowed() = False Then
                    'delete the license file location key from settings if the current user settings license file gets clobbered by the 'common documents' folder
                    If Not String.IsNullOrEmpty(My.Settings.Licence_Location) Then
                        My.Settings.Licence_Location = ""
                        My.Settings.Save()
                    End If
                    ' The new Features is built from the LICENSE setting after the stored location
                    ' was blanked and saved, and App is set on it again, as on first construction.
                    m_features = New Features(My.Settings.LICENSE, _installData)
                    m_features.App = Me
                End If
            End If
        Loop

        ' Loaded from the program's start-up folder with no Try. A missing file or a missing root
        ' element raises an exception out of the constructor.
        Dim CustomerNamesFile As XDocument = XDocument.Load(IO.Path.Combine(Application.StartupPath, "CustomerNameLookup.xml"))

        ' Names accumulate one category at a time. Example: a category lists alpha, beta and
        ' gamma, and the customer name is "Beta". The list becomes alpha, beta, gamma, then "beta"
        ' is removed, leaving alpha and gamma, and the search stops.
        For Each nameCategories As XElement In CustomerNamesFile.Element("dsCustomerNameLookup").Elements("dtCustomerNameLookup")
            For Each alternativeName As XElement In nameCategories.Element("CustomerNames").Elements
                _AlternativeCustomernames.Add(alternativeName.Value.ToString)
            Next
            ' The match is case-sensitive against the lower-cased customer name, so names in the
            ' XML must be lower case to match. Remove deletes only the first occurrence.
            If _AlternativeCustomernames.Contains(CustomerName.ToLower()) Then
                _AlternativeCustomernames.Remove(CustomerName.ToLower())

                'Stop searching once the customer names have been found
                Exit For
            Else
                'Clear the list to ensure it's empty for the next folder pass
                _AlternativeCustomernames = New List(Of String)
            End If
        Next

        CustomerNamesFile = Nothing

        ' Created only after the licence loop succeeds, so no port manager exists while a licence
        ' notice is on screen.
        m_ComPort = New CommManager

        ' Re-encrypting and storing the install data means the setting holds the object's state as
        ' it stands after the licence checks. WriteCurrentConfigData then saves it.
        Dim serializedInstallData As String = InstallData.SerializeAndEncrypt(_installData)

        Settings.INSTALL_DATA = serializedInstallData

        WriteCurrentConfigData()

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Returns the same settings instance that My.Settings returns, so changes made through either
    ''' name are saved together.
    ''' </summary>
    Public Shared ReadOnly Property Settings() As My.MySettings
        Get
            Return My.MySettings.Default
        End Get
    End Property

    ''' <summary>
    ''' Write-only indexed property used by SetSchemaVersions. Product types without a Case here,
    ''' such as MPT_004, MPT_015 to MPT_018, MPT_020 and MPT_023, all write into the single
    ''' m_schema_version field, so the last such write wins. SetSchemaVersions gives all of them
    ''' MODEL_COMPILER_VERSION, which keeps that field consistent. The Case list must match the one
    ''' in SchemaVersion, or a type would be written to one field and read from another.
    ''' </summary>
    Private WriteOnly Property SchemaVer(ByVal MPT As SyvaRa.UserMemory.ProductTypes) As String
        Set(ByVal value As String)
            Select Case MPT
                Case UserMemory.ProductTypes.MPT_009
                    m_schema_version_9 = value
                Case UserMemory.ProductTypes.MPT_000
                    m_schema_version_0 = value
                Case UserMemory.ProductTypes.MPT_001
                    m_schema_version_1 = value
                Case UserMemory.ProductTypes.MPT_008
                    m_schema_version_8 = value
                Case UserMemory.ProductTypes.MPT_005
                    m_schema_version_5 = value
                Case UserMemory.ProductTypes.MPT_012
                    m_schema_version_12 = value
                Case UserMemory.ProductTypes.MPT_011
                    m_schema_version_11 = value
                Case UserMemory.ProductTypes.MPT_014
                    m_schema_version_14 = value
                Case UserMemory.ProductTypes.MPT_007
                    m_schema_version_7 = value
                Case UserMemory.ProductTypes.MPT_013
                    m_schema_version_13 = value
                Case UserMemory.ProductTypes.MPT_010
                    m_schema_version_10 = value
                Case UserMemory.ProductTypes.MPT_002
                    m_schema_version_2 = value
                Case UserMemory.ProductTypes.MPT_019
                    m_schema_version_19 = value
                Case UserMemory.ProductTypes.MPT_021
                    m_schema_version_21 = value
                Case UserMemory.ProductTypes.MPT_022
                    m_schema_version_22 = value
                Case UserMemory.ProductTypes.MPT_024
                    m_schema_version_24 = value
                Case UserMemory.ProductTypes.MPT_026
                    m_schema_version_26 = value
                Case UserMemory.ProductTypes.MPT_027
                    m_schema_version_27 = value
                Case UserMemory.ProductTypes.MPT_028
                    m_schema_version_28 = value
                Case UserMemory.ProductTypes.MPT_029
                    m_schema_version_29 = value
                Case Else
                    m_schema_version = value
            End Select
        End Set
    End Property

    ''' <summary>
    ''' The default NONE (-1) falls through to Case Else and returns the generic version, as does any
    ''' product type without its own field. For example, SchemaVersion(MPT_022) returns the
    ''' MODEL_COMPILER_VERSION_14 setting, because SetSchemaVersions maps that type to it.
    ''' </summary>
    Public ReadOnly Property SchemaVersion(Optional ByVal MPT As SyvaRa.UserMemory.ProductTypes = SyvaRa.UserMemory.ProductTypes.NONE) As String
        Get
            Select Case MPT
                Case UserMemory.ProductTypes.MPT_009
                    Return m_schema_version_9
                Case UserMemory.ProductTypes.MPT_000
                    Return m_schema_version_0
                Case UserMemory.ProductTypes.MPT_001
                    Return m_schema_version_1
                Case UserMemory.ProductTypes.MPT_008
                    Return m_schema_version_8
                Case UserMemory.ProductTypes.MPT_005
                    Return m_schema_version_5
                Case UserMemory.ProductTypes.MPT_012
                    Return m_schema_version_12
                Case UserMemory.ProductTypes.MPT_011
                    Return m_schema_version_11
                Case UserMemory.ProductTypes.MPT_014
                    Return m_schema_version_14
                Case UserMemory.ProductTypes.MPT_007
                    Return m_schema_version_7
                Case UserMemory.ProductTypes.MPT_013
                    Return m_schema_version_13
                Case UserMemory.ProductTypes.MPT_010
                    Return m_schema_version_10
                Case UserMemory.ProductTypes.MPT_002
                    Return m_schema_version_2
                Case UserMemory.ProductTypes.MPT_019
                    Return m_schema_version_19
                Case UserMemory.ProductTypes.MPT_021
                    Return m_schema_version_21
                Case UserMemory.ProductTypes.MPT_022
                    Return m_schema_version_22
                Case UserMemory.ProductTypes.MPT_024
                    Return m_schema_version_24
                Case UserMemory.ProductTypes.MPT_026
                    Return m_schema_version_26
                Case UserMemory.ProductTypes.MPT_027
                    Return m_schema_version_27
                Case UserMemory.ProductTypes.MPT_028
                    Return m_schema_version_28
                Case UserMemory.ProductTypes.MPT_029
                    Return m_schema_version_29
                Case Else
                    Return m_schema_version
            End Select
        End Get
    End Property

    ''' <summary>
    ''' The string literal is converted to the Byte value 10 on each read.
    ''' </summary>
    Public ReadOnly Property ToolRevisionLimit() As Byte
        Get
            Return "10"
        End Get
    End Property

    ''' <summary>
    ''' Nothing when the constructor returned before creating the port manager.
    ''' </summary>
    Public ReadOnly Property ComPort() As CommManager
        Get
            Return m_ComPort
        End Get
    End Property

    ''' <summary>
    ''' Each of these five properties only stores and returns its flag. No validation, event or side
    ''' effect is attached.
    ''' </summary>
    Public Property MotorIsRunningInAirflowSession() As Boolean
        Get
            Return m_MotorIsRunningInAirflow
        End Get
        Set(ByVal value As Boolean)
            m_MotorIsRunningInAirflow = value
        End Set
    End Property

    Public Property MotorIsRunningInMacroEditor() As Boolean
        Get
            Return m_MotorIsRunningInMacro
        End Get
        Set(ByVal value As Boolean)
            m_MotorIsRunningInMacro = value
        End Set
    End Property

    Public Property MotorIsRunningInPWMController() As Boolean
        Get
            Return m_MotorIsRunningInPWMController
        End Get
        Set(ByVal value As Boolean)
            m_MotorIsRunningInPWMController = value
        End Set
    End Property

    Public Property MotorIsRunningInX13Controller() As Boolean
        Get
            Return m_MotorIsRunningInX13Controller
        End Get
        Set(ByVal value As Boolean)
            m_MotorIsRunningInX13Controller = value
        End Set
    End Property

    Public Property MotorIsRunningInDSISpaController() As Boolean
        Get
            Return m_MotorIsRunningInDSISpaController
        End Get
        Set(ByVal value As Boolean)
            m_MotorIsRunningInDSISpaController = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning Nothing clears the existing clipboard in place instead of replacing it. Holders of
    ''' the old reference therefore see it emptied.
    ''' </summary>
    Public Property Clipboard() As Clip_Board
        Get
            Return m_clipboard
        End Get
        Set(ByVal value As Clip_Board)
            If value Is Nothing Then
                m_clipboard.Clear()
            Else
                m_clipboard = value
            End If
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Fills every schema version field from settings. Each enum value starts with the generic
    ''' MODEL_COMPILER_VERSION, and the Select swaps in a specific setting for some types. Example:
    ''' MPT_024 reads MODEL_COMPILER_VERSION_0, so SchemaVersion(MPT_024) equals
    ''' SchemaVersion(MPT_000). MPT_019, MPT_021 and MPT_027 have their own fields but receive the
    ''' generic value.
    ''' </summary>
    Private Sub SetSchemaVersions()
        ' Set before the loop, so the generic field holds a value even if no enum member falls
        ' through to Case Else in SchemaVer.
        m_schema_version = My.MySettings.Default.MODEL_COMPILER_VERSION
        ' Enum.GetValues includes NONE and any member without a Case here. Those keep the generic
        ' value and write it into m_schema_version again, leaving it unchanged.
        For Each enum_MPT As SyvaRa.UserMemory.ProductTypes In [Enum].GetValues(GetType(SyvaRa.UserMemory.ProductTypes))
            Dim MotorProgramTypeVersion As String = My.MySettings.Default.MODEL_COMPILER_VERSION
            Select Case enum_MPT
                Case SyvaRa.UserMemory.ProductTypes.MPT_000
                    MotorProgramTypeVersion = My.MySettings.Default.MODEL_COMPILER_VERSION_0
                Case SyvaRa.UserMemory.ProductTypes.MPT_001
                    MotorProgramTypeVersion = My.MySettings.Default.MODEL_COMPILER_VERSION_1
                Case SyvaRa.UserMemory.ProductTypes.MPT_002
                    MotorProgramTypeVersion = My.MySettings.Default.MODEL_COMPILER_VERSION_2
                Case SyvaRa.UserMemory.ProductTypes.MPT_004
                    MotorProgramTypeVersion = My.MySettings.Default.MODEL_COMPILER_VERSION
                Case SyvaRa.UserMemory.ProductTypes.MPT_005
                    MotorProgramTypeVersion = My.MySettings.Default.MODEL_COMPILER_VERSION_5
                Case SyvaRa.UserMemory.ProductTypes.MPT_007
                    MotorProgramTypeVersion = My.MySettings.Default.MODEL_COMPILER_VERSION_7
                Case SyvaRa.UserMemory.ProductTypes.MPT_008
                    MotorProgramTypeVersion = My.MySettings.Default.MODEL_COMPILER_VERSION_8
                Case SyvaRa.UserMemory.ProductTypes.MPT_009
                    MotorProgramTypeVersion = My.MySettings.Default.MODEL_COMPILER_VERSION_9
                Case SyvaRa.UserMemory.ProductTypes.MPT_010
                    MotorProgramTypeVersion = My.MySettings.Default.MODEL_COMPILER_VERSION_10
                Case SyvaRa.UserMemory.ProductTypes.MPT_011
                    MotorProgramTypeVersion = My.MySettings.Default.MODEL_COMPILER_VERSION_11
                Case SyvaRa.UserMemory.ProductTypes.MPT_012
                    MotorProgramTypeVersion = My.MySettings.Default.MODEL_COMPILER_VERSION_12
                Case SyvaRa.UserMemory.ProductTypes.MPT_013
                    MotorProgramTypeVersion = My.MySettings.Default.MODEL_COMPILER_VERSION_13
                Case SyvaRa.UserMemory.ProductTypes.MPT_014
                    MotorProgramTypeVersion = My.MySettings.Default.MODEL_COMPILER_VERSION_14
                ' MPT_022, MPT_026 and MPT_028 reuse the MPT_014 setting, so those four fields
                ' always start equal.
                Case SyvaRa.UserMemory.ProductTypes.MPT_022
                    MotorProgramTypeVersion = My.MySettings.Default.MODEL_COMPILER_VERSION_14
                Case SyvaRa.UserMemory.ProductTypes.MPT_024
                    MotorProgramTypeVersion = My.MySettings.Default.MODEL_COMPILER_VERSION_0
                Case SyvaRa.UserMemory.ProductTypes.MPT_026
                    MotorProgramTypeVersion = My.MySettings.Default.MODEL_COMPILER_VERSION_14
                Case SyvaRa.UserMemory.ProductTypes.MPT_028
                    MotorProgramTypeVersion = My.MySettings.Default.MODEL_COMPILER_VERSION_14
                Case SyvaRa.UserMemory.ProductTypes.MPT_015 'HS
                    MotorProgramTypeVersion = My.MySettings.Default.MODEL_COMPILER_VERSION
                Case SyvaRa.UserMemory.ProductTypes.MPT_016 'Lorrovex
                    MotorProgramTypeVersion = My.MySettings.Default.MODEL_COMPILER_VERSION
                Case SyvaRa.UserMemory.ProductTypes.MPT_017 '59 SX PWM
                    MotorProgramTypeVersion = My.MySettings.Default.MODEL_COMPILER_VERSION
                Case SyvaRa.UserMemory.ProductTypes.MPT_018 'SyMAX 2.0
                    MotorProgramTypeVersion = My.MySettings.Default.MODEL_COMPILER_VERSION
                Case SyvaRa.UserMemory.ProductTypes.MPT_019 'Endura
                    MotorProgramTypeVersion = My.MySettings.Default.MODEL_COMPILER_VERSION
                Case SyvaRa.UserMemory.ProductTypes.MPT_020 'Endura-Pro ECM 2.0
                    MotorProgramTypeVersion = My.MySettings.Default.MODEL_COMPILER_VERSION
                Case SyvaRa.UserMemory.ProductTypes.MPT_021 'DEC Star DSI
                    MotorProgramTypeVersion = My.MySettings.Default.MODEL_COMPILER_VERSION
                Case SyvaRa.UserMemory.ProductTypes.MPT_023 'DSI Rocking Bed
                    MotorProgramTypeVersion = My.MySettings.Default.MODEL_COMPILER_VERSION
                Case SyvaRa.UserMemory.ProductTypes.MPT_029 'Q-Flex
                    MotorProgramTypeVersion = My.MySettings.Default.MODEL_COMPILER_VERSION_29
            End Select
            ' SchemaVer routes the value to the field that SchemaVersion reads back for the same
            ' type.
            SchemaVer(enum_MPT) = MotorProgramTypeVersion
        Next
    End Sub

    ''' <summary>
    ''' Persists user settings, and any failure is handled here and never reaches the caller. The
    ''' constructor calls it last, after INSTALL_DATA has been refreshed.
    ''' </summary>
    Public Sub WriteCurrentConfigData()
        Try
            'possibly overwrites any settings saved under the common files location if license location is saved as 'My.Settings.Licence_Location'
            '***don't save licence location under any other key***
            ' If cannot save in the expected location then application must be run in 'XP compatibility mode'
            My.Settings.Save()
            My.MySettings.Default.Save()

        Catch ex As Exception
            ' Log writes nothing until LogControl is set, and the constructor calls this before
            ' that can happen. A save failure at start-up is therefore shown in a message box.
            If m_log Is Nothing Then
                MessageBox.Show("Couldn't save settings. File was corrupted.", "Application Configuration Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                Log("Couldn't save settings. File was corrupted.")
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Looks up a fixed value from one of three rating tables. mtp picks the table: 0, then 22 or
    ''' 26, then every other value, including the default 1. Example: OneHalf gives 42 with mtp 0
    ''' and 40 otherwise. OneSpecial gives 41, 51 or 80. A rating not listed in the chosen table
    ''' returns 0.
    ''' </summary>
    Public Function GetFullOutputTorque(ByVal HP As UserMemory.HP, Optional ByVal mtp As Double = 1) As Single
        ' mtp is a Double compared with whole numbers, so a value such as 22.5 matches neither
        ' Case and uses the last table.
        Select Case mtp
            Case 0
                Select Case HP
                    Case UserMemory.HP.One
                        Return 80
                    Case UserMemory.HP.ThreeQuarter
                        Return 66
                    Case UserMemory.HP.OneHalf
                        Return 42
                    Case UserMemory.HP.OneThird
                        Return 28
                    Case UserMemory.HP.OneThirdSpecial
                        Return 15
                    Case UserMemory.HP.ThreeQuarterSpecial
                        Return 64
                    Case UserMemory.HP.OneSpecial
                        Return 41
                    Case UserMemory.HP.OneExtraSpecial
                        Return 75
                    Case Else
                        Return 0
                End Select
            ' Example from this table: ThreeQuarterSpecial returns 38 here, 64 with mtp 0, and 60
            ' in the last table. ThreePointSeven is absent, so it returns 0 here.
            Case 22, 26
                Select Case HP
                    Case UserMemory.HP.One
                        Return 80
                    Case UserMemory.HP.ThreeQuarter
                        Return 60
                    Case UserMemory.HP.OneHalf
                        Return 40
                    Case UserMemory.HP.OneThird
                        Return 27
                    Case UserMemory.HP.OneSpecial
                        Return 51
                    Case UserMemory.HP.ThreeQuarterSpecial
                        Return 38
                    Case UserMemory.HP.OneHalfSpecial
                        Return 25.5F
                    Case UserMemory.HP.OneThirdSpecial
                        Return 17
                    Case Else
                        Return 0
                End Select
            ' The only table with ThreePointSeven, which returns 100, and with the fractional
            ' ratings below one quarter. OneEighth returns 10.75 and OneQuarterSpecial returns
            ' 14.6.
            Case Else
                Select Case HP
                    Case UserMemory.HP.ThreePointSeven
                        Return 100
                    Case UserMemory.HP.One
                        Return 80
                    Case UserMemory.HP.ThreeQuarter
                        Return 60
                    Case UserMemory.HP.OneHalf
                        Return 40
                    Case UserMemory.HP.OneThird
                        Return 27
                    Case UserMemory.HP.OneFifteenth
                        Return 7
                    Case UserMemory.HP.OneEighth
                        Return 10.75F
                    Case UserMemory.HP.OneEighthSpecial
                        Return 7
                    Case UserMemory.HP.OneFifth
                        Return 16
                    Case UserMemory.HP.OneFifthSpecial
                        Return 16
                    Case UserMemory.HP.OneHalfSpecial
                        Return 40
                    Case UserMemory.HP.OnePointEight
                        Return 0
                    Case UserMemory.HP.OneQuarter
                        Return 22
                    Case UserMemory.HP.OneSixth
                        Return 13
                    Case UserMemory.HP.OneQuarterSpecial
                        Return 14.6F
                    Case UserMemory.HP.OneSpecial
                        Return 80
                    Case UserMemory.HP.OneTenth
                        Return 8
                    Case UserMemory.HP.OneThirdExtraSpecial
                        Return 27
                    Case UserMemory.HP.OneThirdSpecial
                        Return 27
                    Case UserMemory.HP.OneTwentieth
                        Return 4
                    Case UserMemory.HP.ThreeQuarterExtraSpecial
                        Return 60
                    Case UserMemory.HP.ThreeQuarterSpecial
                        Return 60
                    Case Else
                        Return 0
                End Select
        End Select

    End Function

    ' Check supplied MPT and returns False if there is an MPT issue.
    ' The supplied motor MPT will be updated to match the supplied program MPT if the function is successful.
    Public Function CheckMPT(ByVal programMPT As SyvaRa.UserMemory.ProductTypes, _
                                  Optional ByRef motorMPT As SyvaRa.UserMemory.ProductTypes = -1, _
                                  Optional ByVal bolDisplayMessages As Boolean = True) As Boolean

        ' The result starts False and becomes True only in the first two branches, or after a Yes
        ' in a prompt. Example: the lookup maps program 12 to 40. Program 12 with motor 40 passes,
        ' and the caller's motorMPT becomes 12. Program 12 with motor 41 passes only if the port
        ' manager allows it, or after a Yes from an internal-use licence.
        Dim compatible_MPT As SyvaRa.UserMemory.ProductTypes = -1
        Dim doc As XDocument = Nothing
        Dim bolProgramCanBeWritten As Boolean = False

        ' Loaded from the application base folder on every call, with no Try. A missing or
        ' malformed file raises an exception to the caller.
        doc = XDocument.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Internal_MPT_Lookup.xml"))

        ' Elements on the document returns the root only when it is named RESULTS. Any other root
        ' name skips the loop, and the program type is treated as having no mapping.
        For Each mpts As XElement In doc.Elements(XName.Get("RESULTS", ""))
            For Each runtime_mpt As XElement In mpts.Elements(XName.Get("ROW", ""))
                ' The first COLUMN holds a program type and the second its compatible motor type.
                ' CInt raises InvalidCastException for non-numeric text.
                If CInt(runtime_mpt.Elements(XName.Get("COLUMN", ""))(0).Value) = programMPT Then
                    compatible_MPT = CInt(runtime_mpt.Elements(XName.Get("COLUMN", ""))(1).Value)
                    ' Leaves the ROW loop, so the first matching row wins and later duplicates are
                    ' ignored.
                    Exit For
                End If
            Next
        Next

        ' Without a mapping, the program type itself is the compatible type, so a motor reporting
        ' the same type as the program passes the next test.
        If compatible_MPT = -1 Then compatible_MPT = programMPT ' no corresponding RUN MPT exists

        If motorMPT = compatible_MPT Then
            ' motorMPT is ByRef, so the caller's value changes here and only here. A failed check
            ' leaves it as passed in.
            motorMPT = programMPT ' trying to preserve FIELD motor's unique information
            bolProgramCanBeWritten = True 'program can be written to motor
        ElseIf ComPort.IsMotorReadAllowed(programMPT, motorMPT, True) Then
            bolProgramCanBeWritten = True 'program can be written to motor
        ElseIf motorMPT = -1 Then
            If License.InternalUse Then
                If bolDisplayMessages Then
                    If MessageBox.Show("Motor Product Type could not be determined." & vbLf & vbLf & "Do you still wish to write this program to the motor?", "Write To Motor", MessageBoxButtons.YesNo, MessageBoxIcon.Error) = DialogResult.Yes Then
                        bolProgramCanBeWritten = True 'program can be written to motor
                    End If
                End If
            End If
        Else
            ' A mismatch or unknown type with bolDisplayMessages False, or without an internal-use
            ' licence, returns False without any prompt.
            If License.InternalUse Then
                If bolDisplayMessages Then
                    If MessageBox.Show("This motor has a different Motor Product Type than the program you are trying to write." & vbLf & vbLf & "Do you still wish to write this program to the motor?", "Write To Motor", MessageBoxButtons.YesNo, MessageBoxIcon.Error) = DialogResult.Yes Then
                        bolProgramCanBeWritten = True 'program can be written to motor
                    End If
                End If
            End If
        End If

        Return bolProgramCanBeWritten

    End Function

    'Check the control mode of the ECM Model and the ECM motors "PWM Mode Allowed" property.  
    'If the ECM model is not set to operate in PWM mode and the motor does not have "PWM Mode Allowed" checked then stop the execution of the model file write.  
    Public Function EnsureControlMode(ByRef objMtrPgm As SyvaRa.ECM_Model, _
                                        ByRef objUserMemoryMotor As SyvaRa.UserMemory, _
                                       Optional ByRef strGroup As String = "", _
                                       Optional ByRef strErrMsg As String = "") As Boolean

        ' Three checks run in order: operating mode, regulation mode, then the MPT_029
        ' field-adjust option. The first one the motor does not allow sets strErrMsg to two or
        ' three resource lines joined by vbLf and returns False, so only one reason is reported.
        ' Modes not listed pass, and strErrMsg stays unchanged on success.
        Select Case objMtrPgm.EE.OpMode
            Case UserMemory.OperatingMode.PWM
                If objUserMemoryMotor.PWM_Mode_Allowed = False Then
                    strErrMsg = resManager.GetString("strYourCurrentApplicationProgramRequiresOperatingInVariableSpeed") & vbLf & _
                                         resManager.GetString("strWriteMotorOperationHasBeenAborted")
                    Return False
                End If
            Case UserMemory.OperatingMode.Serial
                If objUserMemoryMotor.Serial_Input_Mode_Allowed = False Then
                    strErrMsg = resManager.GetString("strYourCurrentApplicationProgramRequiresOperatingInSerialInput") & vbLf & _
                                         resManager.GetString("strWriteMotorOperationHasBeenAborted")
                    Return False
                End If
            Case UserMemory.OperatingMode.TSTAT
                If objUserMemoryMotor.Discrete_Mode_Allowed = False Then
                    strErrMsg = resManager.GetString("strYourCurrentApplicationProgramRequiresOperatingInDiscreteInput") & vbLf & _
                                         resManager.GetString("strWriteMotorOperationHasBeenAborted")
                    Return False
                End If
        End Select

        ' Reached only when the operating mode passed. CFM and SPEED are the only regulation modes
        ' checked.
        Select Case objMtrPgm.EE.RegMode
            Case UserMemory.RegulationMode.CFM
                If objUserMemoryMotor.Constant_CFM_Mode_Allowed = False Then
                    strErrMsg = resManager.GetString("strYourCurrentApplicationProgramRequiresOperatingInConstantCFM") & vbLf & _
                                         resManager.GetString("strWriteMotorOperationHasBeenAborted")
                    Return False
                End If
            Case UserMemory.RegulationMode.SPEED
                If objUserMemoryMotor.Constant_Speed_Mode_Allowed = False Then
                    strErrMsg = resManager.GetString("strYourCurrentApplicationProgramRequiresOperatingInConstantSpeed") & vbLf & _
                                         resManager.GetString("strWriteMotorOperationHasBeenAborted")

                    Return False
                End If
            Case Else : 'do nothing
        End Select

        ' DirectCast throws InvalidCastException if a model reports MPT_029 but is not an
        ' ECM_Model_MPT_29.
        If objMtrPgm.MotorProductType = UserMemory.ProductTypes.MPT_029 Then
            ' TapsFieldAdjustable is compared as text, so only the exact string "True" triggers
            ' the field-adjust check.
            If DirectCast(objMtrPgm, SyvaRa.ECM_Model_MPT_29).TapsFieldAdjustable = "True" Then
                If objUserMemoryMotor.Field_Adjust_Mode_Allowed = False Then
                    strErrMsg = resManager.GetString("strYourCurrentApplicationProgramRequiresOperatingInAdjustMode") & vbLf & _
                                         resManager.GetString("strWriteMotorOperationHasBeenAborted") & vbLf & _
                                         resManager.GetString("strUncheckFieldAdjustModeToContinue")
                    Return False
                End If
            End If
        End If

        ' True means every applicable mode is allowed by the motor's user memory.
        Return True
    End Function

    'Check the control mode of the ECM Model and the ECM motors "PWM Mode Allowed" property.  
    'If the ECM model is not set to operate in PWM mode and the motor does not have "PWM Mode Allowed" checked then stop the execution of the model file write.  
    Public Function EnsureControlMode(ByRef objMtrPgmMemory As SyvaRa.UserMemory, _
                                        ByRef objUserMemoryMotor As SyvaRa.UserMemory, _
                                       Optional ByRef strGroup As String = "", _
                                       Optional ByRef strErrMsg As String = "") As Boolean

        ' Same order and messages as the ECM_Model overload, but the modes come straight from a
        ' UserMemory instead of its EE member.
        Select Case objMtrPgmMemory.OpMode
            Case UserMemory.OperatingMode.PWM
                If objUserMemoryMotor.PWM_Mode_Allowed = False Then
                    strErrMsg = resManager.GetString("strYourCurrentApplicationProgramRequiresOperatingInVariableSpeed") & vbLf & _
                                         resManager.GetString("strWriteMotorOperationHasBeenAborted")
                    Return False
                End If
            Case UserMemory.OperatingMode.Serial
                If objUserMemoryMotor.Serial_Input_Mode_Allowed = False Then
                    strErrMsg = resManager.GetString("strYourCurrentApplicationProgramRequiresOperatingInSerialInput") & vbLf & _
                                         resManager.GetString("strWriteMotorOperationHasBeenAborted")
                    Return False
                End If
            Case UserMemory.OperatingMode.TSTAT
                If objUserMemoryMotor.Discrete_Mode_Allowed = False Then
                    strErrMsg = resManager.GetString("strYourCurrentApplicationProgramRequiresOperatingInDiscreteInput") & vbLf & _
                                         resManager.GetString("strWriteMotorOperationHasBeenAborted")
                    Return False
                End If
        End Select

        Select Case objMtrPgmMemory.RegMode
            Case UserMemory.RegulationMode.CFM
                If objUserMemoryMotor.Constant_CFM_Mode_Allowed = False Then
                    strErrMsg = resManager.GetString("strYourCurrentApplicationProgramRequiresOperatingInConstantCFM") & vbLf & _
                                         resManager.GetString("strWriteMotorOperationHasBeenAborted")
                    Return False
                End If
            Case UserMemory.RegulationMode.SPEED
                If objUserMemoryMotor.Constant_Speed_Mode_Allowed = False Then
                    strErrMsg = resManager.GetString("strYourCurrentApplicationProgramRequiresOperatingInConstantSpeed") & vbLf & _
                                         resManager.GetString("strWriteMotorOperationHasBeenAborted")

                    Return False
                End If
            Case Else : 'do nothing
        End Select

        ' Here the cast is to UserMemory_MPT_29, and a mismatched instance raises
        ' InvalidCastException. The taps flag is a method result rather than text.
        If objMtrPgmMemory.MotorProductType = UserMemory.ProductTypes.MPT_029 Then
            If DirectCast(objMtrPgmMemory, UserMemory_MPT_29).GetFieldAdjustableTaps Then
                If objUserMemoryMotor.Field_Adjust_Mode_Allowed = False Then
                    strErrMsg = resManager.GetString("strYourCurrentApplicationProgramRequiresOperatingInAdjustMode") & vbLf & _
                                         resManager.GetString("strWriteMotorOperationHasBeenAborted") & vbLf & _
                                         resManager.GetString("strUncheckFieldAdjustModeToContinue")
                    Return False
                End If
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Copies files matching the mask from one directory into another and never deletes the
    ''' sources. A file missing from the destination is copied directly. An existing one is replaced
    ''' only when the source looks newer and the user answers Yes. Returns False after showing a
    ''' message when the destination can't be created or any copy step throws. Otherwise returns
    ''' True, including when the user declined.
    ''' </summary>
    Private Function CopyDataFiles(ByVal strSourceDirectory As String, ByVal strDestinationDirectory As String, Optional ByVal strFilemask As String = "*.*") As Boolean
        Dim strSourceFiles() As String = Nothing
        Dim strDestinationFile As String
        Dim ex As Exception
        Dim bolFileMoved As Boolean = True

        ' Creates the destination, including missing parent folders, before any file is listed.
        If Directory.Exists(strDestinationDirectory) = False Then
            Try
                Directory.CreateDirectory(strDestinationDirectory)
            Catch ex
                MsgBox("Error creating destination directory: """ & strDestinationDirectory & """. " & _
                       "Data files will be left in original location." & vbCr & vbCr & _
                       "Exception:" & vbCr & _
                       ex.Message.ToString)

                strSourceFiles = Nothing

                Return False
            End Try
        End If

        ' Sits outside the Try, so a missing or unreadable source directory raises an exception to
        ' the caller rather than returning False. The search covers the top folder only.
        strSourceFiles = Directory.GetFiles(strSourceDirectory, strFilemask)

        Try
            For Each strSourceFile As String In strSourceFiles
                ' The destination name keeps the source file name.
                strDestinationFile = Path.Combine(strDestinationDirectory, Path.GetFileName(strSourceFile))
                ' When a file of the same name already exists, the LastEdited element under a
                ' Macro root decides.
                If File.Exists(strDestinationFile) Then
                    Dim destinationDoc As New XDocument
                    Dim sourceDate As DateTime = DateTime.MinValue
                    Dim destinationDate As DateTime = DateTime.MinValue
                    ' Loading either file has no Try of its own. A file that is not XML lands in
                    ' the outer Catch. That stops the remaining files and returns False, with the
                    ' earlier files already copied.
                    Dim sourceDoc As XDocument = XDocument.Load(strSourceFile)
                    destinationDoc = XDocument.Load(strDestinationFile)
                    Try
                        ' Both parse paths leave the date at MinValue when the Macro or LastEdited
                        ' element is missing, or when its text isn't a date. The missing-element
                        ' case comes from a NullReferenceException caught here.
                        DateTime.TryParse(sourceDoc.Element("Macro").Element("LastEdited").Value, sourceDate)
                    Catch
                        sourceDate = DateTime.MinValue
                    End Try
                    Try
                        ' Parse throws on text that isn't a date, and the Catch turns that into
                        ' MinValue.
                        destinationDate = DateTime.Parse(destinationDoc.Element("Macro").Element("LastEdited").Value)
                    Catch
                        destinationDate = DateTime.MinValue
                    End Try
                    ' If either file lacks a usable LastEdited date, the file system's last write
                    ' times decide instead.
                    If destinationDate = DateTime.MinValue OrElse sourceDate = DateTime.MinValue Then
                        If File.GetLastWriteTime(strSourceFile) > File.GetLastWriteTime(strDestinationFile) Then
                            If MsgBox("Destination file already exists and is older than source file." & vbCr & vbCr & _
                                      Path.GetFileName(strSourceFile) & vbCr & _
                                      "Source file date: " & File.GetLastWriteTime(strSourceFile).ToString & vbCr & _
                                      "Destination file date: " & File.GetLastWriteTime(strDestinationFile).ToString & vbCr & vbCr & _
                                      "If you say NO both files will be left in their original directories for comparison." & vbCr & _
                                      "Do you wish to overwrite the destination file?", _
                                      MsgBoxStyle.YesNo, "File Already Exists") = MsgBoxResult.Yes Then

                                File.Copy(strSourceFile, strDestinationFile, True)
                            End If
                        End If
                    Else
                        ' Example: source edited on a later day than the destination, so the user
                        ' is asked. Equal dates, or an older source, leave the destination
                        ' untouched without a prompt.
                        If sourceDate > destinationDate Then
                            If MsgBox("Destination file already exists and is older than source file." & vbCr & vbCr & _
                                      Path.GetFileName(strSourceFile) & vbCr & _
                                      "Source file date: " & sourceDate.ToString & vbCr & _
                                      "Destination file date: " & destinationDate.ToString & vbCr & vbCr & _
                                      "If you say NO both files will be left in their original directories for comparison." & vbCr & _
                                      "Do you wish to overwrite the destination file?", _
                                      MsgBoxStyle.YesNo, "File Already Exists") = MsgBoxResult.Yes Then

                                File.Copy(strSourceFile, strDestinationFile, True)
                            End If
                        End If
                    End If
                Else
                    ' No overwrite flag is needed, because the destination was just found to be
                    ' absent.
                    File.Copy(strSourceFile, strDestinationFile)
                End If
            Next
        Catch ex
            ' Files handled before the failure stay copied. The remaining files are not processed.
            MsgBox("Error copying data files from """ & strSourceDirectory & """ to """ & strDestinationDirectory & """. " & _
                   "Data files will be left in original location." & vbCr & vbCr & _
                   "Exception:" & vbCr & _
                   ex.Message.ToString)

            strSourceFiles = Nothing

            Return False
        End Try

        strSourceFiles = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Converts a text setting into a Boolean held by the caller. Returns True when the current
    ''' value already prints as the source text, or when the source is empty, in which case the
    ''' destination is left alone. Example: destination True, source "YES". "True" differs from
    ''' "YES", the source becomes "True", and the parse sets the destination to True.
    ''' </summary>
    Public Function CopyProperty(ByRef strSourceSetting As String, ByRef bolDestinationSetting As Boolean) As Boolean
        Try
            ' Boolean.ToString yields "True" or "False" and is never empty, so in effect only the
            ' equality test acts here.
            If bolDestinationSetting.ToString <> "" Then
                If bolDestinationSetting.ToString = strSourceSetting Then Return True
            End If
            If strSourceSetting <> "" Then
                ' Only the upper-case forms are mapped. Because the source is ByRef, the caller's
                ' string is changed too.
                Select Case strSourceSetting
                    Case "NO" : strSourceSetting = "False"
                    Case "YES" : strSourceSetting = "True"
                End Select
                ' On a failed parse, TryParse also resets the ByRef destination to False, so the
                ' caller's old value is lost even though the result is False.
                If Boolean.TryParse(strSourceSetting, bolDestinationSetting) = False Then
                    Return False
                End If
            End If
        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Same pattern for integers. Example: destination 7 and source "007" don't match as text, so
    ''' "007" is parsed and the destination becomes 7. On a failed parse the destination is reset to
    ''' 0.
    ''' </summary>
    Public Function CopyProperty(ByRef strSourceSetting As String, ByRef intDestinationSetting As Integer) As Boolean
        Try
            If intDestinationSetting.ToString <> "" Then
                If intDestinationSetting.ToString = strSourceSetting Then Return True
            End If
            If strSourceSetting <> "" Then
                If Integer.TryParse(strSourceSetting, intDestinationSetting) = False Then
                    Return False
                End If
            End If
        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Both ToString and Single.TryParse use the current culture, so the source text must use that
    ''' culture's decimal separator. A failed parse resets the destination to 0.
    ''' </summary>
    Public Function CopyProperty(ByRef strSourceSetting As String, ByRef sngDestinationSetting As Single) As Boolean
        Try
            If sngDestinationSetting.ToString <> "" Then
                If sngDestinationSetting.ToString = strSourceSetting Then Return True
            End If
            If strSourceSetting <> "" Then
                If Single.TryParse(strSourceSetting, sngDestinationSetting) = False Then
                    Return False
                End If
            End If
        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Each logging method silently drops the message until LogControl is assigned. The three
    ''' differ only in the log class passed: general, outbound or inbound.
    ''' </summary>
    Public Sub Log(ByVal msg As String)
        If Not m_log Is Nothing Then
            m_log.Log(LogClass.Log, msg, CommandType.None)
        End If
    End Sub

    Public Sub LogBytesToMotor(ByVal msg As String)
        If Not m_log Is Nothing Then
            m_log.Log(LogClass.Outbound, msg, CommandType.None)
        End If
    End Sub
    Public Sub LogBytesFromMotor(ByVal msg As String)
        If Not m_log Is Nothing Then
            m_log.Log(LogClass.Inbound, msg, CommandType.None)
        End If
    End Sub

    ''' <summary>
    ''' Setting the control also hands it to the port manager, so port traffic reaches the same
    ''' window. If the constructor returned before creating the port manager, the control is only
    ''' stored.
    ''' </summary>
    Public Property LogControl() As ComPortLogControl.ComPortLogControl
        Get
            Return m_log
        End Get
        Set(ByVal value As ComPortLogControl.ComPortLogControl)
            m_log = value
            If Not m_ComPort Is Nothing Then
                m_ComPort.SetLogWindow(m_log)
            End If
        End Set
    End Property

    ''' <summary>
    ''' These licence properties read m_features live. Only the constructor assigns that field, so
    ''' after construction they all answer from one Features object, and they fail if the
    ''' constructor stopped before building it.
    ''' </summary>
    Public ReadOnly Property UseNagDelayWhenExpired() As Boolean
        Get
            Return m_features.UseNagDelayWhenExpired
        End Get
    End Property

    Public ReadOnly Property NagDelay() As Integer
        Get
            Return m_features.NagDelay
        End Get
    End Property

    ''' <summary>
    ''' The constructor's licence loop tests this property together with UsageAllowed on every pass.
    ''' </summary>
    Public ReadOnly Property Expired() As Boolean
        Get
            Return m_features.ToolboxLicenseExpired 'Expired
        End Get
    End Property

    'Checks usage against load count. Stops usage if exceed allowed loads.
    Public Function UsageAllowed() As Boolean
        ' The result is assigned through the function name. Features is asked with False each
        ' time, and the constructor can call this several times in one loop pass.
        UsageAllowed = m_features.UsageAllowed(False)
    End Function

    Public ReadOnly Property ExpirationDate() As DateTime
        Get
            Return m_features.ExpirationDate
        End Get
    End Property

    Public ReadOnly Property EnforceExpirationDate() As Boolean
        Get
            Return m_features.EnforceExpirationDate
        End Get
    End Property

    Public ReadOnly Property MaxUsageCount() As Integer
        Get
            Return m_features.MaxUsageCount
        End Get
    End Property

    Public ReadOnly Property EnforceUsageRestrictions() As Boolean
        Get
            Return m_features.EnforceUsageRestrictions
        End Get
    End Property

#End Region

#Region "Customer Properties and Methods"

    ''' <summary>
    ''' From here on, each property passes one flag or value straight through from m_features, and
    ''' this class adds no logic of its own.
    ''' </summary>
    Public ReadOnly Property ExpandedConfigureGridAllowed() As Boolean
        Get
            Return m_features.ExpandedConfigureGridAllowed
        End Get
    End Property

    Public ReadOnly Property CustomerName() As String
        Get
            Return m_features.CustomerName
        End Get
    End Property

    ''' <summary>
    ''' Returns the list itself rather than a copy, so a caller that changes it changes what every
    ''' other caller sees.
    ''' </summary>
    Public ReadOnly Property AlternativeCustomerNames() As List(Of String)
        Get
            Return _AlternativeCustomernames
        End Get
    End Property

    Public ReadOnly Property CustomerNameReal() As String
        Get
            Return m_features.CustomerNameReal
        End Get
    End Property

    Public ReadOnly Property CustomerID() As String
        Get
            Return m_features.CustomerID
        End Get
    End Property

    ''' <summary>
    ''' CheckMPT reads InternalUse through License rather than through this property.
    ''' </summary>
    Public ReadOnly Property ForInternalUse() As Boolean
        Get
            Return m_features.InternalUse
        End Get
    End Property

    Public ReadOnly Property CanAccessForeignPrograms() As Boolean
        Get
            Return m_features.AccessForeignPrograms
        End Get
    End Property

    Public ReadOnly Property RelatedCustomerIDS() As System.Collections.Specialized.StringCollection
        Get
            Return m_features.RelatedCustomerIDS
        End Get
    End Property

    Public ReadOnly Property LicenseFileNotFound() As Boolean
        Get
            Return m_features.LicenseFileNotFound
        End Get
    End Property

    ''' <summary>
    ''' CheckMPT and the constructor's licence loop both depend on this object.
    ''' </summary>
    Public ReadOnly Property License() As Motors.LicenseManager.License
        Get
            Return m_features.License
        End Get
    End Property

    ''' <summary>
    ''' The airflow flags are split per product family, and each one is read separately from
    ''' Features.
    ''' </summary>
    Public ReadOnly Property AllowAirflowFunctions() As Boolean
        Get
            Return m_features.AllowAirflowFunctions
        End Get
    End Property

    Public ReadOnly Property AllowAirflowFunctions_5_0() As Boolean
        Get
            Return m_features.AllowAirflowFunctions_5_0
        End Get
    End Property

    Public ReadOnly Property AllowCCFM2_5_0() As Boolean
        Get
            Return m_features.AllowCCFM2_5_0
        End Get
    End Property

    Public ReadOnly Property AllowAirflowFunctions_DEC_Star() As Boolean
        Get
            Return m_features.AllowAirflowFunctions_DEC_Star
        End Get
    End Property

    Public ReadOnly Property AllowCCFM2_DEC_Star() As Boolean
        Get
            Return m_features.AllowCCFM2_DEC_Star
        End Get
    End Property

    Public ReadOnly Property AllowAirflowFunctions_59_H() As Boolean
        Get
            Return m_features.AllowAirflowFunctions_59_H
        End Get
    End Property

    Public ReadOnly Property AllowAirflowFunctions_3_0() As Boolean
        Get
            Return m_features.AllowAirflowFunctions_3_0
        End Get
    End Property

    Public ReadOnly Property AllowAirflowFunctions_MPT_35() As Boolean
        Get
            Return m_features.AllowAirflowFunctions_MPT_35
        End Get
    End Property

    Public ReadOnly Property AllowAirflowFunctions_CR59_ICE() As Boolean
        Get
            Return m_features.AllowAirflowFunctions_CR59_ICE
        End Get
    End Property

    Public ReadOnly Property AllowAirflowFunctions_SAMM() As Boolean
        Get
            Return m_features.AllowAirflowFunctions_SAMM
        End Get
    End Property

    Public ReadOnly Property AllowAirflowFunctions_42fr() As Boolean
        Get
            Return m_features.AllowAirflowFunctions_42fr
        End Get
    End Property

    Public ReadOnly Property AllowAirflowFunctions_DEC_Star_DSI() As Boolean
        Get
            Return m_features.AllowAirflowFunctions_DEC_Star_DSI
        End Get
    End Property

    Public ReadOnly Property AllowAirflowFunctions_SyMAX_i56() As Boolean
        Get
            Return m_features.AllowAirflowFunctions_SyMAX_i56
        End Get
    End Property

    Public ReadOnly Property AllowAirflowFunctions_EON_Plus() As Boolean
        Get
            Return m_features.AllowAirflowFunctions_EON_Plus
        End Get
    End Property

    Public ReadOnly Property AllowAirflowFunctions_EON_C() As Boolean
        Get
            Return m_features.AllowAirflowFunctions_EON_C
        End Get
    End Property

    Public ReadOnly Property AllowAirflowFunctions_MPT_29() As Boolean
        Get
            Return m_features.AllowAirflowFunctions_MPT_29
        End Get
    End Property

    ''' <summary>
    ''' The application and program flags follow the same per-family pattern as the airflow flags
    ''' above.
    ''' </summary>
    Public ReadOnly Property AllowApplicationAndProgramFunctions() As Boolean
        Get
            Return m_features.AllowApplicationAndProgramFunctions
        End Get
    End Property

    Public ReadOnly Property AllowApplicationAndProgramFunctions_3_0() As Boolean
        Get
            Return m_features.AllowApplicationAndProgramFunctions_3_0
        End Get
    End Property

    Public ReadOnly Property AllowApplicationAndProgramFunctions_MPT_35() As Boolean
        Get
            Return m_features.AllowApplicationAndProgramFunctions_MPT_35
        End Get
    End Property

    Public ReadOnly Property AllowApplicationAndProgramFunctions_5_0() As Boolean
        Get
            Return m_features.AllowApplicationAndProgramFunctions_5_0
        End Get
    End Property

    Public ReadOnly Property AllowApplicationAndProgramFunctions_DEC_Star() As Boolean
        Get
            Return m_features.AllowApplicationAndProgramFunctions_DEC_Star
        End Get
    End Property

    Public ReadOnly Property AllowApplicationAndProgramFunctions_CR59_Lorrovex() As Boolean
        Get
            Return m_features.AllowApplicationAndProgramFunctions_CR59_Lorrovex
        End Get
    End Property

    Public ReadOnly Property AllowApplicationAndProgramFunctions_CR59_ICE() As Boolean
        Get
            Return m_features.AllowApplicationAndProgramFunctions_CR59_ICE
        End Get
    End Property

    Public ReadOnly Property AllowApplicationAndProgramFunctions_CR142_Lorrovex() As Boolean
        Get
            Return m_features.AllowApplicationAndProgramFunctions_CR142_Lorrovex
        End Get
    End Property

    Public ReadOnly Property AllowApplicationAndProgramFunctions_HERO() As Boolean
        Get
            Return m_features.AllowApplicationAndProgramFunctions_HERO
        End Get
    End Property

    Public ReadOnly Property AllowApplicationAndProgramFunctions_X13() As Boolean
        Get
            Return m_features.AllowApplicationAndProgramFunctions_X13
        End Get
    End Property

    ''' <summary>
    ''' The variable-speed programming flags exist only for the families listed here.
    ''' </summary>
    Public ReadOnly Property AllowProgramVSpd_X13() As Boolean
        Get
            Return m_features.AllowProgramVSpd_X13
        End Get
    End Property

    Public ReadOnly Property AllowProgramVSpd_Endura() As Boolean
        Get
            Return m_features.AllowProgramVSpd_Endura
        End Get
    End Property

    Public ReadOnly Property AllowProgramVSpd_Endura_Pro() As Boolean
        Get
            Return m_features.AllowProgramVSpd_Endura_Pro
        End Get
    End Property

    Public ReadOnly Property AllowProgramVSpd_MPT_28() As Boolean
        Get
            Return m_features.AllowProgramVSpd_MPT_28
        End Get
    End Property

    Public ReadOnly Property AllowProgramVSpd_MPT_29() As Boolean
        Get
            Return m_features.AllowProgramVSpd_MPT_29
        End Get
    End Property

    Public ReadOnly Property AllowProgramVSpd_SyMAX_i56() As Boolean
        Get
            Return m_features.AllowProgramVSpd_SyMAX_i56
        End Get
    End Property

    Public ReadOnly Property AllowApplicationAndProgramFunctions_142R() As Boolean
        Get
            Return m_features.AllowApplicationAndProgramFunctions_142R
        End Get
    End Property

    Public ReadOnly Property AllowApplicationAndProgramFunctions_42fr() As Boolean
        Get
            Return m_features.AllowApplicationAndProgramFunctions_42fr
        End Get
    End Property

    Public ReadOnly Property AllowApplicationAndProgramFunctions_Leapfrog() As Boolean
        Get
            Return m_features.AllowApplicationAndProgramFunctions_Leapfrog
        End Get
    End Property

    Public ReadOnly Property AllowApplicationAndProgramFunctions_CR142_ICE() As Boolean
        Get
            Return m_features.AllowApplicationAndProgramFunctions_CR142_ICE
        End Get
    End Property

    Public ReadOnly Property AllowApplicationAndProgramFunctions_SpaECM() As Boolean
        Get
            Return m_features.AllowApplicationAndProgramFunctions_SpaECM
        End Get
    End Property

    Public ReadOnly Property AllowApplicationAndProgramFunctions_SAMM() As Boolean
        Get
            Return m_features.AllowApplicationAndProgramFunctions_SAMM
        End Get
    End Property

    Public ReadOnly Property AllowApplicationAndProgramFunctions_59_H() As Boolean
        Get
            Return m_features.AllowApplicationAndProgramFunctions_59_H
        End Get
    End Property

    Public ReadOnly Property AllowApplicationAndProgramFunctions_Endura() As Boolean
        Get
            Return m_features.AllowApplicationAndProgramFunctions_Endura
        End Get
    End Property

    Public ReadOnly Property AllowApplicationAndProgramFunctions_Endura_Pro() As Boolean
        Get
            Return m_features.AllowApplicationAndProgramFunctions_Endura_Pro
        End Get
    End Property


    Public ReadOnly Property AllowApplicationAndProgramFunctions_MPT_28() As Boolean
        Get
            Return m_features.AllowApplicationAndProgramFunctions_MPT_28
        End Get
    End Property

    Public ReadOnly Property AllowApplicationAndProgramFunctions_MPT_29() As Boolean
        Get
            Return m_features.AllowApplicationAndProgramFunctions_MPT_29
        End Get
    End Property

    Public ReadOnly Property AllowApplicationAndProgramFunctions_SyMAX_i56() As Boolean
        Get
            Return m_features.AllowApplicationAndProgramFunctions_SyMAX_i56
        End Get
    End Property

    Public ReadOnly Property AllowApplicationAndProgramFunctions_DEC_Star_DSI() As Boolean
        Get
            Return m_features.AllowApplicationAndProgramFunctions_DEC_Star_DSI
        End Get
    End Property

    ''' <summary>
    ''' A flag for distributor functions, separate from the general application and program flag
    ''' above.
    ''' </summary>
    Public ReadOnly Property AllowApplicationAndProgramDistributorFunctions() As Boolean
        Get
            Return m_features.AllowApplicationAndProgramDistributorFunctions
        End Get
    End Property

    ''' <summary>
    ''' The following four flags cover single options of one family each, rather than a whole group
    ''' of functions.
    ''' </summary>
    Public ReadOnly Property AllowHiLimitOscillation_5P0() As Boolean
        Get
            Return m_features.AllowHiLimitOscillation_5P0
        End Get
    End Property

    Public ReadOnly Property AllowHighSpeed_5_0() As Boolean
        Get
            Return m_features.AllowHighSpeed_5_0
        End Get
    End Property

    Public ReadOnly Property AllowProgramOutputBlink_MPT_29() As Boolean
        Get
            Return m_features.AllowProgramOutputBlink_MPT_29
        End Get
    End Property

    Public ReadOnly Property AllowProgramOutputRPM_MPT_29() As Boolean
        Get
            Return m_features.AllowProgramOutputRPM_MPT_29
        End Get
    End Property

    ''' <summary>
    ''' Group and macro flags. CR59_ICE has two of them, a general one and a DSI default one.
    ''' </summary>
    Public ReadOnly Property AllowGroupAndMacroFunctions() As Boolean
        Get
            Return m_features.AllowGroupAndMacroFunctions
        End Get
    End Property

    Public ReadOnly Property AllowGroupAndMacroFunctions_3_0() As Boolean
        Get
            Return m_features.AllowGroupAndMacroFunctions_3_0
        End Get
    End Property

    Public ReadOnly Property AllowGroupAndMacroFunctions_MPT_35() As Boolean
        Get
            Return m_features.AllowGroupAndMacroFunctions_MPT_35
        End Get
    End Property

    Public ReadOnly Property AllowGroupAndMacroFunctions_142R() As Boolean
        Get
            Return m_features.AllowGroupAndMacroFunctions_142R
        End Get
    End Property

    Public ReadOnly Property AllowGroupAndMacroFunctions_42fr() As Boolean
        Get
            Return m_features.AllowGroupAndMacroFunctions_42fr
        End Get
    End Property

    Public ReadOnly Property AllowGroupAndMacroFunctions_CR142_ICE() As Boolean
        Get
            Return m_features.AllowGroupAndMacroFunctions_CR142_ICE
        End Get
    End Property

    Public ReadOnly Property AllowGroupAndMacroFunctions_CR59_ICE() As Boolean
        Get
            Return m_features.AllowGroupAndMacroFunctions_CR59_ICE
        End Get
    End Property

    Public ReadOnly Property AllowGroupAndMacroFunctionsDSIDefault_CR59_ICE() As Boolean
        Get
            Return m_features.AllowGroupAndMacroFunctionsDSIDefault_CR59_ICE
        End Get
    End Property

    Public ReadOnly Property AllowGroupAndMacroFunctions_SpaECM() As Boolean
        Get
            Return m_features.AllowGroupAndMacroFunctions_SpaECM
        End Get
    End Property

    Public ReadOnly Property AllowGroupAndMacroFunctions_HERO_DSI() As Boolean
        Get
            Return m_features.AllowGroupAndMacroFunctions_HERO_DSI
        End Get
    End Property

    Public ReadOnly Property AllowGroupAndMacroFunctions_SAMM() As Boolean
        Get
            Return m_features.AllowGroupAndMacroFunctions_SAMM
        End Get
    End Property

    Public ReadOnly Property AllowGroupAndMacroFunctions_59_H() As Boolean
        Get
            Return m_features.AllowGroupAndMacroFunctions_59_H
        End Get
    End Property

    Public ReadOnly Property AllowGroupAndMacroFunctions_DEC_Star_DSI() As Boolean
        Get
            Return m_features.AllowGroupAndMacroFunctions_DEC_Star_DSI
        End Get
    End Property

    Public ReadOnly Property AllowGroupAndMacroFunctions_EON_C() As Boolean
        Get
            Return m_features.AllowGroupAndMacroFunctions_EON_C
        End Get
    End Property

    ''' <summary>
    ''' Prop function flags exist only in a general form and for 142R.
    ''' </summary>
    Public ReadOnly Property AllowPropFunctions() As Boolean
        Get
            Return m_features.AllowPropFunctions
        End Get
    End Property

    Public ReadOnly Property AllowPropFunctions_142R() As Boolean
        Get
            Return m_features.AllowPropFunctions_142R
        End Get
    End Property

    ''' <summary>
    ''' PWM function flags, one per product family, followed by a separate constant-speed flag for
    ''' 3_0.
    ''' </summary>
    Public ReadOnly Property AllowPWMFunctions() As Boolean
        Get
            Return m_features.AllowPWMFunctions
        End Get
    End Property

    Public ReadOnly Property AllowPWMFunctions_5_0() As Boolean
        Get
            Return m_features.AllowPWMFunctions_5_0
        End Get
    End Property

    Public ReadOnly Property AllowPWMFunctions_DEC_Star() As Boolean
        Get
            Return m_features.AllowPWMFunctions_DEC_Star
        End Get
    End Property

    Public ReadOnly Property AllowPWMFunctions_3_0() As Boolean
        Get
            Return m_features.AllowPWMFunctions_3_0
        End Get
    End Property

    Public ReadOnly Property AllowPWMFunctions_MPT_35() As Boolean
        Get
            Return m_features.AllowPWMFunctions_MPT_35
        End Get
    End Property

    Public ReadOnly Property AllowPWMFunctions_CR59_ICE() As Boolean
        Get
            Return m_features.AllowPWMFunctions_CR59_ICE
        End Get
    End Property

    Public ReadOnly Property AllowPWMFunctions_HERO() As Boolean
        Get
            Return m_features.AllowPWMFunctions_HERO
        End Get
    End Property

    Public ReadOnly Property AllowPWMFunctions_X13() As Boolean
        Get
            Return m_features.AllowPWMFunctions_X13
        End Get
    End Property
    Public ReadOnly Property AllowPWMFunctions_142R() As Boolean
        Get
            Return m_features.AllowPWMFunctions_142R
        End Get
    End Property

    Public ReadOnly Property AllowPWMFunctions_42fr() As Boolean
        Get
            Return m_features.AllowPWMFunctions_42fr
        End Get
    End Property

    Public ReadOnly Property AllowPWMFunctions_CR142_Ice() As Boolean
        Get
            Return m_features.AllowPWMFunctions_CR142_Ice
        End Get
    End Property

    Public ReadOnly Property AllowPWMFunctions_SAMM() As Boolean
        Get
            Return m_features.AllowPWMFunctions_SAMM
        End Get
    End Property

    Public ReadOnly Property AllowPWMFunctions_59_H() As Boolean
        Get
            Return m_features.AllowPWMFunctions_59_H
        End Get
    End Property

    Public ReadOnly Property AllowPWMFunctions_Endura() As Boolean
        Get
            Return m_features.AllowPWMFunctions_Endura
        End Get
    End Property

    Public ReadOnly Property AllowPWMFunctions_Endura_Pro() As Boolean
        Get
            Return m_features.AllowPWMFunctions_Endura_Pro
        End Get
    End Property

    Public ReadOnly Property AllowPWMFunctions_MPT_28() As Boolean
        Get
            Return m_features.AllowPWMFunctions_MPT_28
        End Get
    End Property

    Public ReadOnly Property AllowPWMFunctions_MPT_29() As Boolean
        Get
            Return m_features.AllowPWMFunctions_MPT_29
        End Get
    End Property

    Public ReadOnly Property AllowPWMFunctions_DEC_Star_DSI() As Boolean
        Get
            Return m_features.AllowPWMFunctions_DEC_Star_DSI
        End Get
    End Property

    Public ReadOnly Property AllowPWMFunctions_SyMAX_i56() As Boolean
        Get
            Return m_features.AllowPWMFunctions_SyMAX_i56
        End Get
    End Property

    Public ReadOnly Property AllowPWMConstantSpeedFunctions_3_0() As Boolean
        Get
            Return m_features.AllowPWMConstantSpeedFunctions_3_0
        End Get
    End Property

    ''' <summary>
    ''' Virtual development flags, one per product family, read the same way as the groups above.
    ''' </summary>
    Public ReadOnly Property AllowVirtualDevelopmentFunctions() As Boolean
        Get
            Return m_features.AllowVirtualDevelopmentFunctions
        End Get
    End Property

    Public ReadOnly Property AllowVirtualDevelopmentFunctions_3_0() As Boolean
        Get
            Return m_features.AllowVirtualDevelopmentFunctions_3_0
        End Get
    End Property

    Public ReadOnly Property AllowVirtualDevelopmentFunctions_MPT_35() As Boolean
        Get
            Return m_features.AllowVirtualDevelopmentFunctions_MPT_35
        End Get
    End Property

    Public ReadOnly Property AllowVirtualDevelopmentFunctions_5_0() As Boolean
        Get
            Return m_features.AllowVirtualDevelopmentFunctions_5_0
        End Get
    End Property

    Public ReadOnly Property AllowVirtualDevelopmentFunctions_DEC_Star() As Boolean
        Get
            Return m_features.AllowVirtualDevelopmentFunctions_DEC_Star
        End Get
    End Property

    Public ReadOnly Property AllowVirtualDevelopmentFunctions_CR59_Lorrovex() As Boolean
        Get
            Return m_features.AllowVirtualDevelopmentFunctions_CR59_Lorrovex
        End Get
    End Property

    Public ReadOnly Property AllowVirtualDevelopmentFunctions_CR59_ICE() As Boolean
        Get
            Return m_features.AllowVirtualDevelopmentFunctions_CR59_ICE
        End Get
    End Property

    Public ReadOnly Property AllowVirtualDevelopmentFunctions_CR142_Lorrovex() As Boolean
        Get
            Return m_features.AllowVirtualDevelopmentFunctions_CR142_Lorrovex
        End Get
    End Property

    Public ReadOnly Property AllowVirtualDevelopmentFunctions_X13() As Boolean
        Get
            Return m_features.AllowVirtualDevelopmentFunctions_X13
        End Get
    End Property

    Public ReadOnly Property AllowVirtualDevelopmentFunctions_142R() As Boolean
        Get
            Return m_features.AllowVirtualDevelopmentFunctions_142R
        End Get
    End Property

    Public ReadOnly Property AllowVirtualDevelopmentFunctions_42fr() As Boolean
        Get
            Return m_features.AllowVirtualDevelopmentFunctions_42fr
        End Get
    End Property

    Public ReadOnly Property AllowVirtualDevelopmentFunctions_CR142_ICE() As Boolean
        Get
            Return m_features.AllowVirtualDevelopmentFunctions_CR142_ICE
        End Get
    End Property

    Public ReadOnly Property AllowVirtualDevelopmentFunctions_SpaECM() As Boolean
        Get
            Return m_features.AllowVirtualDevelopmentFunctions_SpaECM
        End Get
    End Property

    Public ReadOnly Property AllowVirtualDevelopmentFunctions_SAMM() As Boolean
        Get
            Return m_features.AllowVirtualDevelopmentFunctions_SAMM
        End Get
    End Property

    Public ReadOnly Property AllowVirtualDevelopmentFunctions_59_H() As Boolean
        Get
            Return m_features.AllowVirtualDevelopmentFunctions_59_H
        End Get
    End Property

    Public ReadOnly Property AllowVirtualDevelopmentFunctions_Endura() As Boolean
        Get
            Return m_features.AllowVirtualDevelopmentFunctions_Endura
        End Get
    End Property

    Public ReadOnly Property AllowVirtualDevelopmentFunctions_Endura_Pro() As Boolean
        Get
            Return m_features.AllowVirtualDevelopmentFunctions_Endura_Pro
        End Get
    End Property


    Public ReadOnly Property AllowVirtualDevelopmentFunctions_MPT_28() As Boolean
        Get
            Return m_features.AllowVirtualDevelopmentFunctions_MPT_28
        End Get
    End Property

    Public ReadOnly Property AllowVirtualDevelopmentFunctions_MPT_29() As Boolean
        Get
            Return m_features.AllowVirtualDevelopmentFunctions_MPT_29
        End Get
    End Property

    Public ReadOnly Property AllowVirtualDevelopmentFunctions_SyMax_i56() As Boolean
        Get
            Return m_features.AllowVirtualDevelopmentFunctions_SyMax_i56
        End Get
    End Property

    Public ReadOnly Property AllowVirtualDevelopmentFunctions_DEC_Star_DSI() As Boolean
        Get
            Return m_features.AllowVirtualDevelopmentFunctions_DEC_Star_DSI
        End Get
    End Property

    ''' <summary>
    ''' Both DSI Spa flags read members spelled AllowDSISPaFunctions in Features, with different
    ''' capitals from the names of these properties.
    ''' </summary>
    Public ReadOnly Property AllowDSISpaFunctions() As Boolean
        Get
            Return m_features.AllowDSISPaFunctions
        End Get
    End Property

    Public ReadOnly Property AllowDSISpaFunctions_SpaECM() As Boolean
        Get
            Return m_features.AllowDSISPaFunctions_SpaECM
        End Get
    End Property
#End Region

End Class
