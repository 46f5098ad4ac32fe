' Adds a report component field to the main form, which is declared across several partial class
' parts.
Imports ECM_Toolbox_Application.Toolbox_Application
Imports System.Threading
Imports SyvaRa.ECMConstants
Imports SyvaRa.ECM_Class
Imports SyvaRa.ProgramFile.ProgramDataSource
Imports System.Data.SqlClient
Imports SyvaRa
Imports FentaFen.Reports.ECMTestReport

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WithEvents lets Handles clauses in frmMain's partial parts bind to this report's events, and
    ''' the field stays Nothing until it is assigned.
    ''' </summary>
    Private WithEvents C1Report1 As C1.C1Report.C1Report

End Class
