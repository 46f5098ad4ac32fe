Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "16.10.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                
#If _MyType = "WindowsForms" Then
               If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                Return defaultInstance
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("14")>  _
        Public ReadOnly Property MODEL_COMPILER_VERSION() As String
            Get
                Return CType(Me("MODEL_COMPILER_VERSION"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("15")>  _
        Public ReadOnly Property MODEL_COMPILER_VERSION_0() As String
            Get
                Return CType(Me("MODEL_COMPILER_VERSION_0"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("14")>  _
        Public ReadOnly Property MODEL_COMPILER_VERSION_1() As String
            Get
                Return CType(Me("MODEL_COMPILER_VERSION_1"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("14")>  _
        Public ReadOnly Property MODEL_COMPILER_VERSION_2() As String
            Get
                Return CType(Me("MODEL_COMPILER_VERSION_2"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("14")>  _
        Public ReadOnly Property MODEL_COMPILER_VERSION_5() As String
            Get
                Return CType(Me("MODEL_COMPILER_VERSION_5"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("14")>  _
        Public ReadOnly Property MODEL_COMPILER_VERSION_7() As String
            Get
                Return CType(Me("MODEL_COMPILER_VERSION_7"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("14")>  _
        Public ReadOnly Property MODEL_COMPILER_VERSION_8() As String
            Get
                Return CType(Me("MODEL_COMPILER_VERSION_8"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("15")>  _
        Public ReadOnly Property MODEL_COMPILER_VERSION_9() As String
            Get
                Return CType(Me("MODEL_COMPILER_VERSION_9"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("14")>  _
        Public ReadOnly Property MODEL_COMPILER_VERSION_10() As String
            Get
                Return CType(Me("MODEL_COMPILER_VERSION_10"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("14")>  _
        Public ReadOnly Property MODEL_COMPILER_VERSION_11() As String
            Get
                Return CType(Me("MODEL_COMPILER_VERSION_11"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("14")>  _
        Public ReadOnly Property MODEL_COMPILER_VERSION_12() As String
            Get
                Return CType(Me("MODEL_COMPILER_VERSION_12"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("14")>  _
        Public ReadOnly Property MODEL_COMPILER_VERSION_13() As String
            Get
                Return CType(Me("MODEL_COMPILER_VERSION_13"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("15")>  _
        Public ReadOnly Property MODEL_COMPILER_VERSION_14() As String
            Get
                Return CType(Me("MODEL_COMPILER_VERSION_14"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public ReadOnly Property DO_OPTO_TEST() As Boolean
            Get
                Return CType(Me("DO_OPTO_TEST"),Boolean)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("ECMCR.AppSupport@vendor.example")>  _
        Public ReadOnly Property ECMCR_SUPPORT_EMAIL_ADDRESS() As String
            Get
                Return CType(Me("ECMCR_SUPPORT_EMAIL_ADDRESS"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("ECM.AppSupport@vendor.example")>  _
        Public ReadOnly Property ECM_SUPPORT_EMAIL_ADDRESS() As String
            Get
                Return CType(Me("ECM_SUPPORT_EMAIL_ADDRESS"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Leisure.Support@vendor.example")>  _
        Public ReadOnly Property LEISURE_SUPPORT_EMAIL_ADDRESS() As String
            Get
                Return CType(Me("LEISURE_SUPPORT_EMAIL_ADDRESS"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("ECM_License*.dat")>  _
        Public ReadOnly Property LICENSE() As String
            Get
                Return CType(Me("LICENSE"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public ReadOnly Property LOG_PURGE_MONTHS() As Integer
            Get
                Return CType(Me("LOG_PURGE_MONTHS"),Integer)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("3")>  _
        Public ReadOnly Property MOTOR_KICK_LEVEL_PCT() As Single
            Get
                Return CType(Me("MOTOR_KICK_LEVEL_PCT"),Single)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1.5")>  _
        Public ReadOnly Property MOTOR_KICK_TIME_SECS() As Single
            Get
                Return CType(Me("MOTOR_KICK_TIME_SECS"),Single)
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property AIRFLOW_CUSTOM_HELP_DATA_FILE_PATH() As String
            Get
                Return CType(Me("AIRFLOW_CUSTOM_HELP_DATA_FILE_PATH"),String)
            End Get
            Set
                Me("AIRFLOW_CUSTOM_HELP_DATA_FILE_PATH") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property AIRFLOW_DATA_FILE_PATH() As String
            Get
                Return CType(Me("AIRFLOW_DATA_FILE_PATH"),String)
            End Get
            Set
                Me("AIRFLOW_DATA_FILE_PATH") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property AIRFLOW_FREEZE_MODE_USE_CONSTANT_SPEED() As Boolean
            Get
                Return CType(Me("AIRFLOW_FREEZE_MODE_USE_CONSTANT_SPEED"),Boolean)
            End Get
            Set
                Me("AIRFLOW_FREEZE_MODE_USE_CONSTANT_SPEED") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property AIRFLOW_FREEZE_MODE_USE_CONSTANT_SPEED_5P0() As Boolean
            Get
                Return CType(Me("AIRFLOW_FREEZE_MODE_USE_CONSTANT_SPEED_5P0"),Boolean)
            End Get
            Set
                Me("AIRFLOW_FREEZE_MODE_USE_CONSTANT_SPEED_5P0") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("NO")>  _
        Public Property ALLOW_REPROGRAM() As String
            Get
                Return CType(Me("ALLOW_REPROGRAM"),String)
            End Get
            Set
                Me("ALLOW_REPROGRAM") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property CABLE_COUNT() As Integer
            Get
                Return CType(Me("CABLE_COUNT"),Integer)
            End Get
            Set
                Me("CABLE_COUNT") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("500")>  _
        Public Property CABLE_THRESHOLD() As Integer
            Get
                Return CType(Me("CABLE_THRESHOLD"),Integer)
            End Get
            Set
                Me("CABLE_THRESHOLD") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property CONSTANT_SPEED_D() As String
            Get
                Return CType(Me("CONSTANT_SPEED_D"),String)
            End Get
            Set
                Me("CONSTANT_SPEED_D") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property CONSTANT_SPEED_I() As String
            Get
                Return CType(Me("CONSTANT_SPEED_I"),String)
            End Get
            Set
                Me("CONSTANT_SPEED_I") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property CONSTANT_SPEED_P() As String
            Get
                Return CType(Me("CONSTANT_SPEED_P"),String)
            End Get
            Set
                Me("CONSTANT_SPEED_P") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property DATA_DISTRIBUTOR_FILE_PATH() As String
            Get
                Return CType(Me("DATA_DISTRIBUTOR_FILE_PATH"),String)
            End Get
            Set
                Me("DATA_DISTRIBUTOR_FILE_PATH") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property DATA_FILE_PATH() As String
            Get
                Return CType(Me("DATA_FILE_PATH"),String)
            End Get
            Set
                Me("DATA_FILE_PATH") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property DATA_RECOVERY_PATH() As String
            Get
                Return CType(Me("DATA_RECOVERY_PATH"),String)
            End Get
            Set
                Me("DATA_RECOVERY_PATH") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property DISTRIBUTOR_SYNC_AUTO() As Boolean
            Get
                Return CType(Me("DISTRIBUTOR_SYNC_AUTO"),Boolean)
            End Get
            Set
                Me("DISTRIBUTOR_SYNC_AUTO") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property DISTRIBUTOR_SYNC_AUTO_BATCH() As String
            Get
                Return CType(Me("DISTRIBUTOR_SYNC_AUTO_BATCH"),String)
            End Get
            Set
                Me("DISTRIBUTOR_SYNC_AUTO_BATCH") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property DISTRIBUTOR_SYNC_AUTO_FREQ() As String
            Get
                Return CType(Me("DISTRIBUTOR_SYNC_AUTO_FREQ"),String)
            End Get
            Set
                Me("DISTRIBUTOR_SYNC_AUTO_FREQ") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property DISTRIBUTOR_SYNC_AUTO_ONPUB() As String
            Get
                Return CType(Me("DISTRIBUTOR_SYNC_AUTO_ONPUB"),String)
            End Get
            Set
                Me("DISTRIBUTOR_SYNC_AUTO_ONPUB") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property DISTRIBUTOR_SYNC_MANUAL() As Boolean
            Get
                Return CType(Me("DISTRIBUTOR_SYNC_MANUAL"),Boolean)
            End Get
            Set
                Me("DISTRIBUTOR_SYNC_MANUAL") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property DO_NOT_SHOW_APP_SELECTION() As Boolean
            Get
                Return CType(Me("DO_NOT_SHOW_APP_SELECTION"),Boolean)
            End Get
            Set
                Me("DO_NOT_SHOW_APP_SELECTION") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property DO_NOT_SHOW_DSI_SPA_NOTE() As Boolean
            Get
                Return CType(Me("DO_NOT_SHOW_DSI_SPA_NOTE"),Boolean)
            End Get
            Set
                Me("DO_NOT_SHOW_DSI_SPA_NOTE") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property DO_NOT_SHOW_PWM_NOTE() As Boolean
            Get
                Return CType(Me("DO_NOT_SHOW_PWM_NOTE"),Boolean)
            End Get
            Set
                Me("DO_NOT_SHOW_PWM_NOTE") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property DO_NOT_SHOW_X13_CONTROL_NOTE() As Boolean
            Get
                Return CType(Me("DO_NOT_SHOW_X13_CONTROL_NOTE"),Boolean)
            End Get
            Set
                Me("DO_NOT_SHOW_X13_CONTROL_NOTE") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property DO_PROGRAM_SUCCESS_MOTOR_KICK() As Boolean
            Get
                Return CType(Me("DO_PROGRAM_SUCCESS_MOTOR_KICK"),Boolean)
            End Get
            Set
                Me("DO_PROGRAM_SUCCESS_MOTOR_KICK") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property ERROR_DATA_FILE_PATH() As String
            Get
                Return CType(Me("ERROR_DATA_FILE_PATH"),String)
            End Get
            Set
                Me("ERROR_DATA_FILE_PATH") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property IMPORT_FILE_PATH() As String
            Get
                Return CType(Me("IMPORT_FILE_PATH"),String)
            End Get
            Set
                Me("IMPORT_FILE_PATH") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("MXByWUTen1v6MpSwn9vZT/rsNk5SZWdhbEJlbG9pdA32==")>  _
        Public Property INSTALL_DATA() As String
            Get
                Return CType(Me("INSTALL_DATA"),String)
            End Get
            Set
                Me("INSTALL_DATA") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("AUTO DETECT")>  _
        Public Property LANGUAGE() As String
            Get
                Return CType(Me("LANGUAGE"),String)
            End Get
            Set
                Me("LANGUAGE") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("LabelInfo.txt")>  _
        Public Property LABEL_INFO_FILE_NAME() As String
            Get
                Return CType(Me("LABEL_INFO_FILE_NAME"),String)
            End Get
            Set
                Me("LABEL_INFO_FILE_NAME") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property LABEL_INFO_FILE_PATH() As String
            Get
                Return CType(Me("LABEL_INFO_FILE_PATH"),String)
            End Get
            Set
                Me("LABEL_INFO_FILE_PATH") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("LinkMode.txt")>  _
        Public Property LINK_MODE_FILE_NAME() As String
            Get
                Return CType(Me("LINK_MODE_FILE_NAME"),String)
            End Get
            Set
                Me("LINK_MODE_FILE_NAME") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property LINK_MODE_FILE_PATH() As String
            Get
                Return CType(Me("LINK_MODE_FILE_PATH"),String)
            End Get
            Set
                Me("LINK_MODE_FILE_PATH") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("LinkModeResults.txt")>  _
        Public Property LINK_MODE_OUTPUT_FILE_NAME() As String
            Get
                Return CType(Me("LINK_MODE_OUTPUT_FILE_NAME"),String)
            End Get
            Set
                Me("LINK_MODE_OUTPUT_FILE_NAME") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MACRO_DATA_FILE_PATH() As String
            Get
                Return CType(Me("MACRO_DATA_FILE_PATH"),String)
            End Get
            Set
                Me("MACRO_DATA_FILE_PATH") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("255")>  _
        Public Property MOTOR_CABLE_CONNECTION_RESPONSE_VALUE() As Short
            Get
                Return CType(Me("MOTOR_CABLE_CONNECTION_RESPONSE_VALUE"),Short)
            End Get
            Set
                Me("MOTOR_CABLE_CONNECTION_RESPONSE_VALUE") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property PASSWORD() As String
            Get
                Return CType(Me("PASSWORD"),String)
            End Get
            Set
                Me("PASSWORD") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property PERFORM_ADDITIONAL_BARCODE_PROCESSING() As Boolean
            Get
                Return CType(Me("PERFORM_ADDITIONAL_BARCODE_PROCESSING"),Boolean)
            End Get
            Set
                Me("PERFORM_ADDITIONAL_BARCODE_PROCESSING") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property PRINT_ERROR_LABEL() As Boolean
            Get
                Return CType(Me("PRINT_ERROR_LABEL"),Boolean)
            End Get
            Set
                Me("PRINT_ERROR_LABEL") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property PRINT_LABEL() As Boolean
            Get
                Return CType(Me("PRINT_LABEL"),Boolean)
            End Get
            Set
                Me("PRINT_LABEL") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property PRINT_TO_FILE() As Boolean
            Get
                Return CType(Me("PRINT_TO_FILE"),Boolean)
            End Get
            Set
                Me("PRINT_TO_FILE") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property PRINT_TO_FILE_PATH() As String
            Get
                Return CType(Me("PRINT_TO_FILE_PATH"),String)
            End Get
            Set
                Me("PRINT_TO_FILE_PATH") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property PRINTER() As String
            Get
                Return CType(Me("PRINTER"),String)
            End Get
            Set
                Me("PRINTER") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property PROGRAMS_FILTER() As String
            Get
                Return CType(Me("PROGRAMS_FILTER"),String)
            End Get
            Set
                Me("PROGRAMS_FILTER") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property STARTUP_IN_LINK_MODE() As Boolean
            Get
                Return CType(Me("STARTUP_IN_LINK_MODE"),Boolean)
            End Get
            Set
                Me("STARTUP_IN_LINK_MODE") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property TIME_LAPSE_FOR_LAST_MOTOR_PROGRAMMED() As String
            Get
                Return CType(Me("TIME_LAPSE_FOR_LAST_MOTOR_PROGRAMMED"),String)
            End Get
            Set
                Me("TIME_LAPSE_FOR_LAST_MOTOR_PROGRAMMED") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property UPGRADE_REQUIRED() As Boolean
            Get
                Return CType(Me("UPGRADE_REQUIRED"),Boolean)
            End Get
            Set
                Me("UPGRADE_REQUIRED") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property UPLOAD_TO_PRODUCTION() As Boolean
            Get
                Return CType(Me("UPLOAD_TO_PRODUCTION"),Boolean)
            End Get
            Set
                Me("UPLOAD_TO_PRODUCTION") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property PRINT_ORIGIN_AT_MARGINS() As Boolean
            Get
                Return CType(Me("PRINT_ORIGIN_AT_MARGINS"),Boolean)
            End Get
            Set
                Me("PRINT_ORIGIN_AT_MARGINS") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property PERFORM_ADDITIONAL_BARCODE_PROCESSING1() As Boolean
            Get
                Return CType(Me("PERFORM_ADDITIONAL_BARCODE_PROCESSING1"),Boolean)
            End Get
            Set
                Me("PERFORM_ADDITIONAL_BARCODE_PROCESSING1") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property AIRFLOW_STANDARD_HELP_DATA_FILE_PATH() As String
            Get
                Return CType(Me("AIRFLOW_STANDARD_HELP_DATA_FILE_PATH"),String)
            End Get
            Set
                Me("AIRFLOW_STANDARD_HELP_DATA_FILE_PATH") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property PRINT_ERROR_LABEL1() As Boolean
            Get
                Return CType(Me("PRINT_ERROR_LABEL1"),Boolean)
            End Get
            Set
                Me("PRINT_ERROR_LABEL1") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property IMPORT_FILE_PATH1() As String
            Get
                Return CType(Me("IMPORT_FILE_PATH1"),String)
            End Get
            Set
                Me("IMPORT_FILE_PATH1") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property AIRFLOW_STANDARD_HELP_DATA_FILE_PATH1() As String
            Get
                Return CType(Me("AIRFLOW_STANDARD_HELP_DATA_FILE_PATH1"),String)
            End Get
            Set
                Me("AIRFLOW_STANDARD_HELP_DATA_FILE_PATH1") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property IMPORT_FILE_PATH2() As String
            Get
                Return CType(Me("IMPORT_FILE_PATH2"),String)
            End Get
            Set
                Me("IMPORT_FILE_PATH2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property PRINT_ERROR_LABEL2() As Boolean
            Get
                Return CType(Me("PRINT_ERROR_LABEL2"),Boolean)
            End Get
            Set
                Me("PRINT_ERROR_LABEL2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property PERFORM_ADDITIONAL_BARCODE_PROCESSING2() As Boolean
            Get
                Return CType(Me("PERFORM_ADDITIONAL_BARCODE_PROCESSING2"),Boolean)
            End Get
            Set
                Me("PERFORM_ADDITIONAL_BARCODE_PROCESSING2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property BLINK_ON_ERROR() As Boolean
            Get
                Return CType(Me("BLINK_ON_ERROR"),Boolean)
            End Get
            Set
                Me("BLINK_ON_ERROR") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property AIRFLOW_STANDARD_HELP_DATA_FILE_PATH2() As String
            Get
                Return CType(Me("AIRFLOW_STANDARD_HELP_DATA_FILE_PATH2"),String)
            End Get
            Set
                Me("AIRFLOW_STANDARD_HELP_DATA_FILE_PATH2") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property PERFORM_ADDITIONAL_BARCODE_PROCESSING3() As Boolean
            Get
                Return CType(Me("PERFORM_ADDITIONAL_BARCODE_PROCESSING3"),Boolean)
            End Get
            Set
                Me("PERFORM_ADDITIONAL_BARCODE_PROCESSING3") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property PRINT_ERROR_LABEL3() As Boolean
            Get
                Return CType(Me("PRINT_ERROR_LABEL3"),Boolean)
            End Get
            Set
                Me("PRINT_ERROR_LABEL3") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property SHOW_UI_DURING_PROGRAMMING() As Boolean
            Get
                Return CType(Me("SHOW_UI_DURING_PROGRAMMING"),Boolean)
            End Get
            Set
                Me("SHOW_UI_DURING_PROGRAMMING") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property DISPLAY_ERRORS_IN_LINK_MODE() As Boolean
            Get
                Return CType(Me("DISPLAY_ERRORS_IN_LINK_MODE"),Boolean)
            End Get
            Set
                Me("DISPLAY_ERRORS_IN_LINK_MODE") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("NO")>  _
        Public Property AUDIT_UPON_SUCCESS() As String
            Get
                Return CType(Me("AUDIT_UPON_SUCCESS"),String)
            End Get
            Set
                Me("AUDIT_UPON_SUCCESS") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property AIRFLOW_STANDARD_HELP_DATA_FILE_PATH3() As String
            Get
                Return CType(Me("AIRFLOW_STANDARD_HELP_DATA_FILE_PATH3"),String)
            End Get
            Set
                Me("AIRFLOW_STANDARD_HELP_DATA_FILE_PATH3") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property PRINT_ERROR_LABEL4() As Boolean
            Get
                Return CType(Me("PRINT_ERROR_LABEL4"),Boolean)
            End Get
            Set
                Me("PRINT_ERROR_LABEL4") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property PERFORM_ADDITIONAL_BARCODE_PROCESSING4() As Boolean
            Get
                Return CType(Me("PERFORM_ADDITIONAL_BARCODE_PROCESSING4"),Boolean)
            End Get
            Set
                Me("PERFORM_ADDITIONAL_BARCODE_PROCESSING4") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property IMPORT_FILE_PATH3() As String
            Get
                Return CType(Me("IMPORT_FILE_PATH3"),String)
            End Get
            Set
                Me("IMPORT_FILE_PATH3") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property Licence_Location() As String
            Get
                Return CType(Me("Licence_Location"),String)
            End Get
            Set
                Me("Licence_Location") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property LICENCE_PATH() As String
            Get
                Return CType(Me("LICENCE_PATH"),String)
            End Get
            Set
                Me("LICENCE_PATH") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property FORCE_LINK_MODE() As Boolean
            Get
                Return CType(Me("FORCE_LINK_MODE"),Boolean)
            End Get
            Set
                Me("FORCE_LINK_MODE") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property DISSALOW_CONCURRENT_INSTANCES() As Boolean
            Get
                Return CType(Me("DISSALOW_CONCURRENT_INSTANCES"),Boolean)
            End Get
            Set
                Me("DISSALOW_CONCURRENT_INSTANCES") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property SELECTED_LABEL_INDEX() As Integer
            Get
                Return CType(Me("SELECTED_LABEL_INDEX"),Integer)
            End Get
            Set
                Me("SELECTED_LABEL_INDEX") = value
            End Set
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("16")>  _
        Public ReadOnly Property MODEL_COMPILER_VERSION_29() As String
            Get
                Return CType(Me("MODEL_COMPILER_VERSION_29"),String)
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property INCLUDE_SUB_FOLDERS() As Boolean
            Get
                Return CType(Me("INCLUDE_SUB_FOLDERS"),Boolean)
            End Get
            Set
                Me("INCLUDE_SUB_FOLDERS") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.ECM_Toolbox_Application.My.MySettings
            Get
                Return Global.ECM_Toolbox_Application.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
