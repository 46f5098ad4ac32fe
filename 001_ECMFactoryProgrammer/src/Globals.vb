' Shares the application object, logger, main form, help file, settings and TIB version flag
' across the program, so any form can reach them without passing references.
Imports ECM_Toolbox_Application
Imports SyvaRa

Public Module Globals
    Public App As ECMApplication
    Public Logger As cLogger
    Public MainForm As frmMain
    Public HelpFile As String = UserInterface.resManager.GetString("strECMFPHelp")

    Public ReadOnly Property Settings() As Global.ECM_Toolbox_Application.My.MySettings
        Get
            Return Global.ECM_Toolbox_Application.My.MySettings.Default
        End Get
    End Property

    Public CorrectTIBVersion As Boolean
End Module
