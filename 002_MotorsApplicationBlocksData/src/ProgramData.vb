' Reads and writes rows of the FAN.ECM_PROGRAM_TABLE database table over an ODBC connection,
' through shared methods on one class that keep no state of their own. Every method opens the
' caller's connection if it is not already open and leaves it open, so closing it is up to the
' caller. Fill-style methods load rows into a caller's DataSet under fixed table names. Lookup
' methods return a Boolean, a string or a new DataSet from parameterized queries, most of them
' joined to the application table. Write methods send row values back either through a configured
' data adapter or through single insert and update commands that can join a caller's transaction.
Imports System.Data.Odbc
Imports System.Data.SqlClient
Public Class ProgramData
    Private Const PROGRAM_TABLE As String = "FAN.ECM_PROGRAM_TABLE"

    ''' <summary>
    ''' Sorting on upper(GUID) orders rows regardless of letter case. This query is the adapter's
    ''' select command, so it decides what SelectAll loads.
    ''' </summary>
    Private Const SELECT_ALL_SQL As String = _
            "select * from FAN.ECM_PROGRAM_TABLE " & _
            "order by upper(GUID) asc"

    Private Const SELECT_BY_APP_ID_SQL As String = _
            "select * from FAN.ECM_PROGRAM_TABLE " & _
            "   where APPLICATION_ID=?"

    Private Const SELECT_BY_GUID_SQL As String = _
            "select * " & _
            "   from FAN.ECM_PROGRAM_TABLE " & _
            "   where GUID=?"

    ''' <summary>
    ''' Joins each program to its application on APPLICATION_ID, so one row carries application
    ''' name, motor product type and customer along with the program's own summary columns. A GUID
    ''' whose application row is absent yields no row.
    ''' </summary>
    Private Const SELECT_SUMMARY_BY_GUID_SQL As String = _
            "select a.APPLICATION_NAME as APPLICATION_NAME, a.MOTOR_PRODUCT_TYPE, a.CUSTOMER, p.PROGRAM_NAME, p.STATUS, p.EDITED_BY, p.LAST_EDITED, p.PROGRAM_HORSEPOWER, p.PROGRAM_VOLTAGE " & _
            "   from FAN.ECM_PROGRAM_TABLE p, FAN.ECM_APPLICATION_TABLE a " & _
            "   where a.APPLICATION_ID=p.APPLICATION_ID and p.GUID=?"

    ''' <summary>
    ''' Adds the motor product type table to reach MOTOR_PRODUCT_NAME. The two placeholders take the
    ''' application name first and the program name second, which is the order
    ''' SelectProgramSummaryByAppAndProg adds them.
    ''' </summary>
    Private Const SELECT_SUMMARY_BY_APP_PGM_SQL As String = _
            "select a.APPLICATION_NAME as APPLICATION_NAME, m.MOTOR_PRODUCT_NAME, m.MOTOR_PRODUCT_TYPE, a.CUSTOMER, p.PROGRAM_NAME, p.STATUS, p.EDITED_BY, p.LAST_EDITED, p.PROGRAM_HORSEPOWER, p.PROGRAM_VOLTAGE " & _
            "   from FAN.ECM_PROGRAM_TABLE p, FAN.ECM_APPLICATION_TABLE a, FAN.ECM_MOTOR_PRODUCT_TYPE m " & _
            "   where a.APPLICATION_ID=p.APPLICATION_ID and a.APPLICATION_NAME=? and p.PROGRAM_NAME=? and a.MOTOR_PRODUCT_TYPE=m.MOTOR_PRODUCT_TYPE"

    ''' <summary>
    ''' Returns GUIDs of programs whose application's motor product type belongs to the given
    ''' internal group, leaving out the product types listed in the inner not in clause.
    ''' </summary>
    Private Const SELECT_GUIDS_BY_MPT_SQL As String = _
            "select p.GUID " & _
            "   from FAN.ECM_PROGRAM_TABLE p, FAN.ECM_APPLICATION_TABLE a " & _
            "   where a.APPLICATION_ID=p.APPLICATION_ID and a.MOTOR_PRODUCT_TYPE in(SELECT motor_product_type FROM FAN.ECM_MOTOR_PRODUCT_TYPE where motor_product_type not in(-1,3,4,6,15,17) and internal_mpt_group=?)"

    ''' <summary>
    ''' Only the GUID column is selected, so ExecuteScalar in DoesGUIDExist reads it directly from
    ''' the first row.
    ''' </summary>
    Private Const CHECK_GUID_EXISTS_SQL As String = _
        "select GUID " & _
        "from FAN.ECM_PROGRAM_TABLE " & _
        "   where GUID=? " & _
        "   order by PROGRAM_ID"

    ''' <summary>
    ''' Matches on all four of application name, customer, program ID and program name, so a hit
    ''' pins down one program together with its GUID.
    ''' </summary>
    Private Const SELECT_PROG_APP_GUID_SQL As String = _
            "select a.APPLICATION_NAME, a.CUSTOMER, p.PROGRAM_ID, p.PROGRAM_NAME, p.GUID from FAN.ECM_PROGRAM_TABLE p, FAN.ECM_APPLICATION_TABLE a " & _
              "   where a.APPLICATION_ID=p.APPLICATION_ID and a.APPLICATION_NAME=? and a.CUSTOMER=? and p.PROGRAM_ID=? and p.PROGRAM_NAME=?"

    ''' <summary>
    ''' Twelve placeholders in this column order. Both GetDataAdapter and Insert add their
    ''' parameters in this same order because ODBC binds them by position.
    ''' </summary>
    Private Const INSERT_SQL As String = _
            "insert into FAN.ECM_PROGRAM_TABLE (GUID, APPLICATION_ID, PROGRAM_ID, PROGRAM_NAME, STATUS, EDITED_BY, LAST_EDITED, PROGRAM_NOTE, PROGRAM_HORSEPOWER, PROGRAM_VOLTAGE, LAST_TESTEDIT_UPDATE_DATE, LAST_TESTEDIT_UPDATED_BY) " & _
                "   values (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"

    ''' <summary>
    ''' APPLICATION_ID and GUID are not in the set list, so an update through this statement never
    ''' moves a program to another application or changes its key. UpdateNewGUID uses a separate
    ''' statement for the key change.
    ''' </summary>
    Private Const UPDATE_SQL As String = _
            "update FAN.ECM_PROGRAM_TABLE " & _
            "   set PROGRAM_ID=?, PROGRAM_NAME=?, STATUS=?, EDITED_BY=?, LAST_EDITED=?, PROGRAM_NOTE=?, PROGRAM_HORSEPOWER=?, PROGRAM_VOLTAGE=?, LAST_TESTEDIT_UPDATE_DATE=?, LAST_TESTEDIT_UPDATED_BY=? " & _
                "   where GUID=?"

    Private Const DELETE_SQL As String = _
            "delete from FAN.ECM_PROGRAM_TABLE " & _
                "   where GUID=?"

    ''' <summary>
    ''' Same columns as UPDATE_SQL with GUID added first. The final placeholder is the old GUID that
    ''' finds the row, so the first and last parameters differ when the key is renamed.
    ''' </summary>
    Private Const UPDATE_NEW_GUID_SQL As String = _
            "update FAN.ECM_PROGRAM_TABLE " & _
            "   set GUID=?, PROGRAM_ID=?, PROGRAM_NAME=?, STATUS=?, EDITED_BY=?, LAST_EDITED=?, PROGRAM_NOTE=?, PROGRAM_HORSEPOWER=?, PROGRAM_VOLTAGE=?, LAST_TESTEDIT_UPDATE_DATE=?, LAST_TESTEDIT_UPDATED_BY=? " & _
                "   where GUID=?"

    ''' <summary>
    ''' DataSet table name under which SelectAll, SelectByAppID and SelectProgramByGuid store rows
    ''' and set the GUID primary key. Update expects a DataTable shaped like this one.
    ''' </summary>
    Private Const PROGRAM_TABLE_NAME As String = "ECM_PROGRAM_TABLE"

    ''' <summary>
    ''' Builds a new adapter on each call, with select, insert, update and delete commands all on
    ''' the given connection. Each parameter is bound to a source column name, so the adapter pulls
    ''' values from the DataRow being saved. Update relies on it to route rows by RowState: Added
    ''' rows go to InsertCommand, Modified rows to UpdateCommand and Deleted rows to DeleteCommand.
    ''' </summary>
    Public Shared Function GetDataAdapter(conn As OdbcConnection) As OdbcDataAdapter
        Dim adapter As New OdbcDataAdapter(SELECT_ALL_SQL, conn)

        ' ODBC binds "?" placeholders by position and ignores parameter names, so these must be
        ' added in the same order as the placeholders in UPDATE_SQL, with GUID last for the where
        ' clause.
        adapter.UpdateCommand = New OdbcCommand(UPDATE_SQL, conn)
        adapter.UpdateCommand.Parameters.Add(New OdbcParameter("@PGM_ID", OdbcType.Decimal, 2, "PROGRAM_ID"))
        adapter.UpdateCommand.Parameters.Add(New OdbcParameter("@PGM_NAME", OdbcType.VarChar, 30, "PROGRAM_NAME"))
        adapter.UpdateCommand.Parameters.Add(New OdbcParameter("@STATUS", OdbcType.VarChar, 9, "STATUS"))
        adapter.UpdateCommand.Parameters.Add(New OdbcParameter("@EDITED_BY", OdbcType.VarChar, 30, "EDITED_BY"))
        adapter.UpdateCommand.Parameters.Add(New OdbcParameter("@LAST_EDITED", OdbcType.DateTime, 1, "LAST_EDITED"))
        adapter.UpdateCommand.Parameters.Add(New OdbcParameter("@NOTE", OdbcType.VarChar, 200, "PROGRAM_NOTE"))
        adapter.UpdateCommand.Parameters.Add(New OdbcParameter("@HORSEPOWER", OdbcType.VarChar, 19, "PROGRAM_HORSEPOWER"))
        adapter.UpdateCommand.Parameters.Add(New OdbcParameter("@VOLTAGE", OdbcType.Decimal, 3, "PROGRAM_VOLTAGE"))
        adapter.UpdateCommand.Parameters.Add(New OdbcParameter("@UPDATE_DATE", OdbcType.DateTime, 1, "LAST_TESTEDIT_UPDATE_DATE"))
        adapter.UpdateCommand.Parameters.Add(New OdbcParameter("@UPDATED_BY", OdbcType.VarChar, 30, "LAST_TESTEDIT_UPDATED_BY"))
        adapter.UpdateCommand.Parameters.Add(New OdbcParameter("@GUID", OdbcType.VarChar, 36, "GUID"))

        ' Insert parameters follow INSERT_SQL's column order, starting with GUID and
        ' APPLICATION_ID, which the update command does not carry.
        adapter.InsertCommand = New OdbcCommand(INSERT_SQL, conn)
        adapter.InsertCommand.Parameters.Add(New OdbcParameter("@GUID", OdbcType.VarChar, 36, "GUID"))
        adapter.InsertCommand.Parameters.Add(New OdbcParameter("@APP_ID", OdbcType.Decimal, 38, "APPLICATION_ID"))
        adapter.InsertCommand.Parameters.Add(New OdbcParameter("@PGM_ID", OdbcType.Decimal, 2, "PROGRAM_ID"))
        adapter.InsertCommand.Parameters.Add(New OdbcParameter("@PGM_NAME", OdbcType.VarChar, 30, "PROGRAM_NAME"))
        adapter.InsertCommand.Parameters.Add(New OdbcParameter("@STATUS", OdbcType.VarChar, 9, "STATUS"))
        adapter.InsertCommand.Parameters.Add(New OdbcParameter("@EDITED_BY", OdbcType.VarChar, 30, "EDITED_BY"))
        adapter.InsertCommand.Parameters.Add(New OdbcParameter("@LAST_EDITED", OdbcType.DateTime, 1, "LAST_EDITED"))
        adapter.InsertCommand.Parameters.Add(New OdbcParameter("@NOTE", OdbcType.VarChar, 200, "PROGRAM_NOTE"))
        adapter.InsertCommand.Parameters.Add(New OdbcParameter("@HORSEPOWER", OdbcType.VarChar, 19, "PROGRAM_HORSEPOWER"))
        adapter.InsertCommand.Parameters.Add(New OdbcParameter("@VOLTAGE", OdbcType.Decimal, 3, "PROGRAM_VOLTAGE"))
        adapter.InsertCommand.Parameters.Add(New OdbcParameter("@UPDATE_DATE", OdbcType.DateTime, 1, "LAST_TESTEDIT_UPDATE_DATE"))
        adapter.InsertCommand.Parameters.Add(New OdbcParameter("@UPDATED_BY", OdbcType.VarChar, 30, "LAST_TESTEDIT_UPDATED_BY"))

        ' Delete matches on GUID alone, so the GUID column must be present in any table passed to
        ' Update.
        adapter.DeleteCommand = New OdbcCommand(DELETE_SQL, conn)
        adapter.DeleteCommand.Parameters.Add(New OdbcParameter("@GUID", OdbcType.VarChar, 36, "GUID"))
        Return adapter

    End Function


    Public Shared Sub SelectAll(ByVal ds As DataSet, ByVal conn As OdbcConnection)
        ' Opening the connection first means Fill finds it open and leaves it open, instead of
        ' opening and closing it itself.
        If (conn.State <> ConnectionState.Open) Then conn.Open()
        ' Rows go into the table named by PROGRAM_TABLE_NAME, which the first Fill creates. Once
        ' the GUID key is set below, Rows.Find can look up a program by GUID. A later Fill into
        ' the same table then refreshes matching rows instead of adding duplicates.
        GetDataAdapter(conn).Fill(ds, PROGRAM_TABLE_NAME)

        'Set the primary key (in the DataSet)
        ds.Tables(PROGRAM_TABLE_NAME).PrimaryKey = New DataColumn() {ds.Tables(PROGRAM_TABLE_NAME).Columns("GUID")}
    End Sub

    ''' <summary>
    ''' Returns True only when the first row's GUID equals the argument exactly under VB string
    ''' comparison. No row makes ExecuteScalar return Nothing and a null column gives DBNull; both
    ''' give False.
    ''' </summary>
    Public Shared Function DoesGUIDExist(ByVal guid As String, ByVal conn As OdbcConnection) As Boolean
        If (conn.State <> ConnectionState.Open) Then conn.Open()
        Dim command As New OdbcCommand(CHECK_GUID_EXISTS_SQL, conn)
        command.Parameters.AddWithValue("@GUID", guid)
        Dim result As Object = command.ExecuteScalar
        If (result IsNot Nothing) AndAlso (result IsNot DBNull.Value) _
        AndAlso CStr(result) = guid Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Loads every program of one application into the shared PROGRAM_TABLE_NAME table, so rows
    ''' from earlier fills of that table stay alongside them, and the GUID key is then set on the
    ''' combined table.
    ''' </summary>
    Public Shared Sub SelectByAppID(ByVal appID As Integer, ByVal ds As DataSet, ByVal conn As OdbcConnection)
        If (conn.State <> ConnectionState.Open) Then conn.Open()
        Dim command As New OdbcCommand(SELECT_BY_APP_ID_SQL, conn)
        command.Parameters.AddWithValue("@APP_ID", appID)
        Dim adapter As New OdbcDataAdapter(command)
        adapter.Fill(ds, PROGRAM_TABLE_NAME)

        'Set the primary key (in the DataSet)
        ds.Tables(PROGRAM_TABLE_NAME).PrimaryKey = New DataColumn() {ds.Tables(PROGRAM_TABLE_NAME).Columns("GUID")}
    End Sub

    ''' <summary>
    ''' Returns the GUID of the program identified by application name, customer, program ID and
    ''' program name, or Nothing when none matches. The first returned row is checked again in .NET
    ''' against all four inputs, using exact string and Int16 comparison. A row the database matched
    ''' under a looser comparison is therefore rejected: a stored "FAN" does not pass the check for
    ''' "Fan".
    ''' </summary>
    Public Shared Function SelectProgAppGuid(ByVal appName As String, _
                                             ByVal cust As String, _
                                             ByVal progId As Int16, _
                                             ByVal progName As String, _
                                             ByVal conn As OdbcConnection) As String

        If (conn.State <> ConnectionState.Open) Then conn.Open()
        Dim command As New OdbcCommand(SELECT_PROG_APP_GUID_SQL, conn)
        command.Parameters.AddWithValue("@APPLICATION_NAME", appName)
        command.Parameters.AddWithValue("@CUSTOMER", cust)
        command.Parameters.AddWithValue("@PROGRAM_ID", progId)
        command.Parameters.AddWithValue("@PROGRAM_NAME", progName)


        Dim adapter As New OdbcDataAdapter(command)
        Dim ds As New DataSet
        ' The table is named "GUID" but is read back as Tables(0), since this new DataSet holds
        ' only that table.
        adapter.Fill(ds, "GUID")
        If (ds.Tables(0).Rows.Count > 0) Then
            If ds.Tables(0).Rows(0).Item("APPLICATION_NAME").ToString() = appName AndAlso _
            ds.Tables(0).Rows(0).Item("CUSTOMER").ToString() = cust AndAlso _
            Convert.ToInt16(ds.Tables(0).Rows(0).Item("PROGRAM_ID")) = progId AndAlso _
            ds.Tables(0).Rows(0).Item("PROGRAM_NAME").ToString() = progName Then
                Return ds.Tables(0).Rows(0).Item("GUID").ToString()
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns a new DataSet whose one table holds the MODEL_NUMBER of each motor-table row whose
    ''' GUID belongs to a program of any application with the given name and customer. Null
    ''' arguments are replaced by empty strings so that each parameter is bound to a string value.
    ''' </summary>
    Public Shared Function GetAffectedModels(ByVal appName As String, ByVal customer As String, ByVal conn As OdbcConnection) As DataSet

        If (conn.State <> ConnectionState.Open) Then conn.Open()


        Dim command As New OdbcCommand("SELECT m.MODEL_NUMBER " & _
        "FROM FAN.MOTOR_TABLE_29_39 m, FAN.ECM_PROGRAM_TABLE p WHERE p.GUID=m.GUID AND p.APPLICATION_ID " & _
        "IN (SELECT APPLICATION_ID FROM FAN.ECM_APPLICATION_TABLE WHERE APPLICATION_NAME=? AND CUSTOMER=?)", conn)
        command.Parameters.AddWithValue("@APPLICATION_NAME", If(appName, String.Empty))
        command.Parameters.AddWithValue("@CUSTOMER", If(customer, String.Empty))


        Dim adapter As New OdbcDataAdapter(command)
        Dim ds As New DataSet
        adapter.Fill(ds)
        Return ds
    End Function

    ''' <summary>
    ''' Returns a new DataSet from the application table joined to the program table. Category 2
    ''' matches by application name and program ID, with the ID passed as text. Categories 1, 3 and
    ''' 4 share one match, by application name and program name, and ignore programID.
    ''' </summary>
    Public Shared Function GetProgram(ByVal appName As String, ByVal programName As String, ByVal programID As Integer, ByVal category As Integer, ByVal conn As OdbcConnection) As DataSet
        If (conn.State <> ConnectionState.Open) Then conn.Open()
        Dim command As New OdbcCommand

        Select Case category
            Case 1
                command.CommandText = "SELECT * FROM FAN.ECM_APPLICATION_TABLE a, FAN.ECM_PROGRAM_TABLE p WHERE a.APPLICATION_ID=p.APPLICATION_ID AND a.APPLICATION_NAME=? AND p.PROGRAM_NAME=?"
                command.Parameters.AddWithValue("@APPLICATION_NAME", If(appName, String.Empty))
                command.Parameters.AddWithValue("@PROGRAM_NAME", If(programName, String.Empty))
            Case 2
                command.CommandText = "SELECT * FROM FAN.ECM_APPLICATION_TABLE a, FAN.ECM_PROGRAM_TABLE p WHERE a.APPLICATION_ID=p.APPLICATION_ID AND a.APPLICATION_NAME=? AND p.PROGRAM_ID=?"
                command.Parameters.AddWithValue("@APPLICATION_NAME", If(appName, String.Empty))
                command.Parameters.AddWithValue("@PROGRAM_ID", programID.ToString())
            Case 3
                command.CommandText = "SELECT * FROM FAN.ECM_APPLICATION_TABLE a, FAN.ECM_PROGRAM_TABLE p WHERE a.APPLICATION_ID=p.APPLICATION_ID AND a.APPLICATION_NAME=? AND p.PROGRAM_NAME=?"
                command.Parameters.AddWithValue("@APPLICATION_NAME", If(appName, String.Empty))
                command.Parameters.AddWithValue("@PROGRAM_NAME", If(programName, String.Empty))
            Case 4
                command.CommandText = "SELECT * FROM FAN.ECM_APPLICATION_TABLE a, FAN.ECM_PROGRAM_TABLE p WHERE a.APPLICATION_ID=p.APPLICATION_ID AND a.APPLICATION_NAME=? AND p.PROGRAM_NAME=?"
                command.Parameters.AddWithValue("@APPLICATION_NAME", If(appName, String.Empty))
                command.Parameters.AddWithValue("@PROGRAM_NAME", If(programName, String.Empty))
        End Select

        ' The command was created without a connection, so it is attached here before the adapter
        ' runs it.
        command.Connection = conn
        Dim adapter As New OdbcDataAdapter(command)
        Dim ds As New DataSet
        adapter.Fill(ds)
        Return ds

    End Function

    ''' <summary>
    ''' Returns True when any program, in any application, already uses the name. HasRows is read
    ''' and the reader closed before returning, so the connection is free for the next command.
    ''' </summary>
    Public Shared Function ProgramNameExists(ByVal name As String, ByVal conn As OdbcConnection) As Boolean
        If (conn.State <> ConnectionState.Open) Then conn.Open()
        Dim command As New OdbcCommand("SELECT * FROM FAN.ECM_PROGRAM_TABLE WHERE PROGRAM_NAME=?", conn)
        command.Parameters.AddWithValue("@PROGRAM_NAME", If(name, String.Empty))
        Dim reader As OdbcDataReader = command.ExecuteReader
        Dim hasRows As Boolean = reader.HasRows
        reader.Close()
        Return hasRows
    End Function

    ''' <summary>
    ''' True when the application name is stored with a customer other than the given one. For name
    ''' "A" and customer "X", a stored ("A", "Y") gives True, while ("A", "X") alone gives False.
    ''' </summary>
    Public Shared Function DifferentCustomersSameAppName(ByVal name As String, ByVal customer As String, ByVal conn As OdbcConnection) As Boolean
        If (conn.State <> ConnectionState.Open) Then conn.Open()
        Dim command As New OdbcCommand("SELECT * FROM FAN.ECM_APPLICATION_TABLE WHERE APPLICATION_NAME=? AND CUSTOMER<>?", conn)
        command.Parameters.AddWithValue("@APPLICATION_NAME", If(name, String.Empty))
        command.Parameters.AddWithValue("@CUSTOMER", If(customer, String.Empty))
        Dim reader As OdbcDataReader = command.ExecuteReader
        Dim hasRows As Boolean = reader.HasRows
        reader.Close()
        Return hasRows
    End Function

    ''' <summary>
    ''' True when, under the same customer and application, a program with a different GUID already
    ''' holds this program ID under a different name. The program ID is bound as a string.
    ''' </summary>
    Public Shared Function DifferentFiles(ByVal programName As String, ByVal programID As Integer, ByVal programGUID As String, ByVal customer As String, ByVal appName As String, ByVal conn As OdbcConnection) As Boolean
        If (conn.State <> ConnectionState.Open) Then conn.Open()
        Dim command As New OdbcCommand("SELECT * FROM FAN.ECM_APPLICATION_TABLE a, FAN.ECM_PROGRAM_TABLE p WHERE p.PROGRAM_NAME <> ? AND p.PROGRAM_ID=? AND p.GUID <> ? AND a.CUSTOMER=? AND a.APPLICATION_NAME=? AND a.APPLICATION_ID=p.APPLICATION_ID", conn)
        command.Parameters.AddWithValue("@PROGRAM_NAME", If(programName, String.Empty))
        command.Parameters.AddWithValue("@PROGRAM_ID", CStr(programID))
        command.Parameters.AddWithValue("@GUID", If(programGUID, String.Empty))
        command.Parameters.AddWithValue("@CUSTOMER", If(customer, String.Empty))
        command.Parameters.AddWithValue("@APPLICATION_NAME", If(appName, String.Empty))
        Dim reader As OdbcDataReader = command.ExecuteReader
        Dim hasRows As Boolean = reader.HasRows
        reader.Close()
        Return hasRows
    End Function

    ''' <summary>
    ''' Loads into table "OldApps" every program of the same customer and application that has this
    ''' program name but a different GUID. The program ID plays no part in the filter.
    ''' </summary>
    Public Shared Function RetrieveOldProgram(ByVal programName As String, ByVal programID As Integer, ByVal programGUID As String, ByVal customer As String, ByVal appName As String, ByVal conn As OdbcConnection) As DataSet
        If (conn.State <> ConnectionState.Open) Then conn.Open()
        Dim command As New OdbcCommand("SELECT * FROM FAN.ECM_APPLICATION_TABLE a, FAN.ECM_PROGRAM_TABLE p WHERE p.PROGRAM_NAME = ? AND p.GUID <> ? AND a.CUSTOMER=? AND a.APPLICATION_NAME=? AND a.APPLICATION_ID=p.APPLICATION_ID", conn)
        command.Parameters.AddWithValue("@PROGRAM_NAME", If(programName, String.Empty))
        command.Parameters.AddWithValue("@GUID", If(programGUID, String.Empty))
        command.Parameters.AddWithValue("@CUSTOMER", If(customer, String.Empty))
        command.Parameters.AddWithValue("@APPLICATION_NAME", If(appName, String.Empty))
        Dim adapter As New OdbcDataAdapter(command)
        Dim ds As New DataSet
        adapter.Fill(ds, "OldApps")
        Return ds

    End Function


    ''' <summary>
    ''' Checks existence with HasRows and does no value comparison in .NET as DoesGUIDExist does, so
    ''' any row the database matches counts.
    ''' </summary>
    Public Shared Function GUIDExists(ByVal guid As String, ByVal conn As OdbcConnection) As Boolean
        If (conn.State <> ConnectionState.Open) Then conn.Open()
        Dim command As New OdbcCommand("SELECT * FROM FAN.ECM_PROGRAM_TABLE WHERE GUID=?", conn)
        command.Parameters.AddWithValue("@GUID", If(guid, String.Empty))
        Dim reader As OdbcDataReader = command.ExecuteReader

        Dim hasRows As Boolean = reader.HasRows
        reader.Close()
        Return hasRows

    End Function

    ''' <summary>
    ''' True when a program with this application, customer, ID and name exists under a GUID other
    ''' than the given one. Passing the GUID of that same program returns False, while a second
    ''' record with identical identity fields returns True.
    ''' </summary>
    Public Shared Function GUIDIsDifferent(ByVal appName As String, ByVal customer As String, ByVal programID As Integer, ByVal programName As String, ByVal GUID As String, ByVal conn As OdbcConnection) As Boolean
        If (conn.State <> ConnectionState.Open) Then conn.Open()
        Dim command As New OdbcCommand("SELECT * FROM FAN.ECM_APPLICATION_TABLE a, FAN.ECM_PROGRAM_TABLE p WHERE a.APPLICATION_ID=p.APPLICATION_ID AND a.APPLICATION_NAME=? AND a.CUSTOMER=? AND p.PROGRAM_ID=? AND p.PROGRAM_NAME=? AND p.GUID<>?", conn)
        command.Parameters.AddWithValue("@APPLICATION_NAME", If(appName, String.Empty))
        command.Parameters.AddWithValue("@CUSTOMER", If(customer, String.Empty))
        command.Parameters.AddWithValue("@PROGRAM_ID", programID.ToString())
        command.Parameters.AddWithValue("@PROGRAM_NAME", If(programName, String.Empty))
        command.Parameters.AddWithValue("@GUID", If(GUID, String.Empty))
        Dim reader As OdbcDataReader = command.ExecuteReader
        Dim hasRows As Boolean = reader.HasRows
        reader.Close()
        Return hasRows
    End Function

    ''' <summary>
    ''' Loads the program with this GUID into the PROGRAM_TABLE_NAME table and keys it on GUID, so a
    ''' following Update on that table can save changes to it.
    ''' </summary>
    Public Shared Sub SelectProgramByGuid(ByVal guid As String, ByVal ds As DataSet, ByVal conn As OdbcConnection)
        If (conn.State <> ConnectionState.Open) Then conn.Open()
        Dim command As New OdbcCommand(SELECT_BY_GUID_SQL, conn)
        command.Parameters.AddWithValue("@GUID", guid)
        Dim adapter As New OdbcDataAdapter(command)
        adapter.Fill(ds, PROGRAM_TABLE_NAME)

        'Set the primary key (in the DataSet)
        ds.Tables(PROGRAM_TABLE_NAME).PrimaryKey = New DataColumn() {ds.Tables(PROGRAM_TABLE_NAME).Columns("GUID")}
    End Sub

    ''' <summary>
    ''' Adds the joined application and program summary for one GUID to a "SUMMARY" table. That
    ''' table has no primary key, so calling this twice on the same DataSet appends a second copy.
    ''' </summary>
    Public Shared Sub SelectProgramSummaryByGuid(ByVal guid As String, ByVal ds As DataSet, ByVal conn As OdbcConnection)
        If (conn.State <> ConnectionState.Open) Then conn.Open()
        Dim command As New OdbcCommand(SELECT_SUMMARY_BY_GUID_SQL, conn)
        command.Parameters.AddWithValue("@GUID", guid)
        Dim adapter As New OdbcDataAdapter(command)
        adapter.Fill(ds, "SUMMARY")
    End Sub

    ''' <summary>
    ''' Fills the same "SUMMARY" table name with the columns of SELECT_SUMMARY_BY_APP_PGM_SQL, which
    ''' add MOTOR_PRODUCT_NAME. Parameters are added application name first to match the
    ''' placeholders.
    ''' </summary>
    Public Shared Sub SelectProgramSummaryByAppAndProg(ByVal appName As String, ByVal progName As String, ByVal ds As DataSet, ByVal conn As OdbcConnection)
        If (conn.State <> ConnectionState.Open) Then conn.Open()
        Dim command As New OdbcCommand(SELECT_SUMMARY_BY_APP_PGM_SQL, conn)
        command.Parameters.AddWithValue("@APP_NAME", appName)
        command.Parameters.AddWithValue("@PROGRAM_NAME", progName)
        Dim adapter As New OdbcDataAdapter(command)
        adapter.Fill(ds, "SUMMARY")
    End Sub

    ''' <summary>
    ''' The group value is bound as a string to internal_mpt_group, and the results go into table
    ''' "GUIDS".
    ''' </summary>
    Public Shared Sub SelectGuidsByMPT(ByVal mpt As String, ByVal ds As DataSet, ByVal conn As OdbcConnection)
        If (conn.State <> ConnectionState.Open) Then conn.Open()
        Dim command As New OdbcCommand(SELECT_GUIDS_BY_MPT_SQL, conn)
        command.Parameters.AddWithValue("@MPT", mpt)
        Dim adapter As New OdbcDataAdapter(command)
        adapter.Fill(ds, "GUIDS")
    End Sub

    ''' <summary>
    ''' Rewrites one program row, including its GUID, finding it by oldGUID; all other values come
    ''' from row. Returns the count of rows changed, which is 0 when oldGUID matches nothing.
    ''' Parameter names are only labels: the twelve values are added in the order of
    ''' UPDATE_NEW_GUID_SQL's placeholders.
    ''' </summary>
    Public Shared Function UpdateNewGUID(ByVal oldGUID As String, ByVal row As DataRow, ByVal conn As OdbcConnection, Optional ByVal trans As OdbcTransaction = Nothing) As Integer
        If (conn.State <> ConnectionState.Open) Then conn.Open()
        Dim command As New OdbcCommand(UPDATE_NEW_GUID_SQL, conn)
        command.Parameters.AddWithValue("@GUID", row("GUID"))
        command.Parameters.AddWithValue("@PROGRAM_ID", row("PROGRAM_ID"))
        command.Parameters.AddWithValue("@PROGRAM_NAME", row("PROGRAM_NAME"))
        command.Parameters.AddWithValue("@STATUS", row("STATUS"))
        command.Parameters.AddWithValue("@EDITED_BY", row("EDITED_BY"))
        command.Parameters.AddWithValue("@LAST_EDITED", row("LAST_EDITED"))
        command.Parameters.AddWithValue("@NOTE", row("PROGRAM_NOTE"))
        command.Parameters.AddWithValue("@HORSEPOWER", row("PROGRAM_HORSEPOWER"))
        command.Parameters.AddWithValue("@VOLTAGE", row("PROGRAM_VOLTAGE"))
        command.Parameters.AddWithValue("@LAST_TESTEDIT_UPDATE_DATE", row("LAST_TESTEDIT_UPDATE_DATE"))
        command.Parameters.AddWithValue("@LAST_TESTEDIT_UPDATED_BY", row("LAST_TESTEDIT_UPDATED_BY"))
        command.Parameters.AddWithValue("@OLDGUID", oldGUID)

        ' A command on a connection with an open transaction must be given that transaction, so
        ' callers that began one pass it here.
        If Not trans Is Nothing Then command.Transaction = trans
        Return command.ExecuteNonQuery
    End Function


    ''' <summary>
    ''' Saves every Added, Modified and Deleted row of dt through GetDataAdapter's commands. dt must
    ''' carry the program table's columns, since each parameter reads its value by column name.
    ''' </summary>
    Public Shared Sub Update(ByVal dt As DataTable, ByVal conn As OdbcConnection)
        If (conn.State <> ConnectionState.Open) Then conn.Open()
        GetDataAdapter(conn).Update(dt)
    End Sub

    ''' <summary>
    ''' Inserts one row directly, without regard to the DataTable's row state, and returns the
    ''' number of rows inserted. A DBNull column in row is sent as a database null. The optional
    ''' transaction lets the insert join one the caller already began on conn.
    ''' </summary>
    Public Shared Function Insert(ByVal row As DataRow, ByVal conn As OdbcConnection, Optional ByVal trans As OdbcTransaction = Nothing) As Integer
        If (conn.State <> ConnectionState.Open) Then conn.Open()
        Dim command As New OdbcCommand(INSERT_SQL, conn)
        command.Parameters.AddWithValue("@GUID", row("GUID"))
        command.Parameters.AddWithValue("@APP_ID", row("APPLICATION_ID"))
        command.Parameters.AddWithValue("@PROGRAM_ID", row("PROGRAM_ID"))
        command.Parameters.AddWithValue("@PROGRAM_NAME", row("PROGRAM_NAME"))
        command.Parameters.AddWithValue("@STATUS", row("STATUS"))
        command.Parameters.AddWithValue("@EDITED_BY", row("EDITED_BY"))
        command.Parameters.AddWithValue("@LAST_EDITED", row("LAST_EDITED"))
        command.Parameters.AddWithValue("@NOTE", row("PROGRAM_NOTE"))
        command.Parameters.AddWithValue("@HORSEPOWER", row("PROGRAM_HORSEPOWER"))
        command.Parameters.AddWithValue("@VOLTAGE", row("PROGRAM_VOLTAGE"))
        command.Parameters.AddWithValue("@LAST_TESTEDIT_UPDATE_DATE", row("LAST_TESTEDIT_UPDATE_DATE"))
        command.Parameters.AddWithValue("@LAST_TESTEDIT_UPDATED_BY", row("LAST_TESTEDIT_UPDATED_BY"))
        If Not trans Is Nothing Then command.Transaction = trans
        Return command.ExecuteNonQuery
    End Function

End Class
