' Reads and writes field definition rows in one database table through ODBC, either filling a
' DataSet under a fixed table name or returning a live reader. Each public method opens the
' supplied connection if it is not already open and never closes it, so the caller owns it.
' GetDataAdapter holds the shared select, insert, update and delete commands: SelectAll fills
' through its select and Update pushes DataTable changes back through the other three. Insert and
' UpdateDescription instead run their own parameterized commands directly.
Imports System.Data.Odbc

Public Class FieldData
    Private Const SELECT_ALL_SQL As String = "select * from FAN.ECM_FIELD_DEFINITION_TABLE " & _
                                             "order by upper(DEFINITION_NAME) asc"

    ''' <summary>
    ''' Distinct over only name and description collapses rows that differ just in id or product
    ''' type, so one name used by two product types with the same description comes back once.
    ''' </summary>
    Private Const SELECT_ALL_DISTINCT_SQL As String = "select distinct DEFINITION_NAME, DESCRIPTION from " & _
                                                      "FAN.ECM_FIELD_DEFINITION_TABLE " & _
                                                      "order by upper(DEFINITION_NAME) asc"

    Private Const SELECT_BY_MPT_SQL As String = "select * from FAN.ECM_FIELD_DEFINITION_TABLE " & _
                                                "where (MOTOR_PRODUCT_TYPE=?) " & _
                                                "order by upper(DEFINITION_NAME) asc"

    ''' <summary>
    ''' DEFINITION_ID comes from the sequence rather than a parameter, so inserts bind five
    ''' positional values while updates bind six.
    ''' </summary>
    Private Const INSERT_SQL As String = "insert into FAN.ECM_FIELD_DEFINITION_TABLE " & _
                                         "(DEFINITION_ID, MOTOR_PRODUCT_TYPE, DEFINITION_NAME, DESCRIPTION, LAST_TESTEDIT_UPDATE_DATE, LAST_TESTEDIT_UPDATED_BY)    " & _
                                         "values (FAN.ECM_FIELD_DEFINITION_SEQUENCE.nextval, ?, ?, ?, ?, ?)"
    Private Const UPDATE_SQL As String = "update FAN.ECM_FIELD_DEFINITION_TABLE    " & _
                                         "set MOTOR_PRODUCT_TYPE=?, DEFINITION_NAME=?, DESCRIPTION=?, LAST_TESTEDIT_UPDATE_DATE=?, LAST_TESTEDIT_UPDATED_BY=?    " & _
                                         "where DEFINITION_ID=?"
    Private Const DELETE_SQL As String = "delete from FAN.ECM_FIELD_DEFINITION_TABLE    " & _
                                         "where DEFINITION_ID=?"

    Private Const UPDATE_DESCRIPTION_SQL As String = "update FAN.ECM_FIELD_DEFINITION_TABLE    " & _
                                                     "set DESCRIPTION = ?    " & _
                                                     "where DEFINITION_ID = ?"

    ''' <summary>
    ''' Every Fill writes into a DataSet table of this name, and Insert reads its rows from a table
    ''' of the same name.
    ''' </summary>
    Private Const FIELD_DEFS_TABLE_NAME As String = "ECM_FIELD_DEFINITION_TABLE"

#Region "Select"

    ''' <summary>
    ''' The reader stays open on conn after return, so the caller must read and close it.
    ''' </summary>
    Public Shared Function SelectAllDistinct(ByVal conn As OdbcConnection) As OdbcDataReader
        If (Not (conn.State = ConnectionState.Open)) Then conn.Open()

        Dim cmd As New OdbcCommand(SELECT_ALL_DISTINCT_SQL, conn)

        Return cmd.ExecuteReader()
    End Function

    Public Shared Sub SelectAllDistinct(ByVal ds As DataSet, ByVal conn As OdbcConnection)
        If Not conn.State = ConnectionState.Open Then conn.Open()

        Dim cmd As New OdbcCommand(SELECT_ALL_DISTINCT_SQL, conn)
        Dim da As New OdbcDataAdapter(cmd)

        da.Fill(ds, FIELD_DEFS_TABLE_NAME)
    End Sub

    Public Shared Sub SelectAll(ByVal ds As DataSet, ByVal conn As OdbcConnection)
        If Not conn.State = ConnectionState.Open Then conn.Open()

        GetDataAdapter(conn).Fill(ds, FIELD_DEFS_TABLE_NAME)

        ' The key is set after Fill so callers can look rows up by DEFINITION_ID, for example with
        ' Rows.Find.
        ds.Tables(FIELD_DEFS_TABLE_NAME).PrimaryKey = New DataColumn() {ds.Tables(FIELD_DEFS_TABLE_NAME).Columns("DEFINITION_ID")}
    End Sub

    Public Shared Sub SelectByMPT(ByVal ds As DataSet, ByVal mptCode As String, ByVal conn As OdbcConnection)
        If Not conn.State = ConnectionState.Open Then conn.Open()

        Dim cmd As New OdbcCommand(SELECT_BY_MPT_SQL, conn)

        ' ODBC ignores the name; the value binds to the single "?" by position.
        cmd.Parameters.AddWithValue("@Code", mptCode)

        Dim da As New OdbcDataAdapter(cmd)

        da.Fill(ds, FIELD_DEFS_TABLE_NAME)
    End Sub

#End Region

#Region "Update"

    Public Shared Function GetDataAdapter(ByVal conn As OdbcConnection) As OdbcDataAdapter
        Dim da As New OdbcDataAdapter(SELECT_ALL_SQL, conn)

        da.UpdateCommand = New OdbcCommand(UPDATE_SQL, conn)
        ' Each parameter takes its value from the row column named last, so one adapter serves
        ' every row without per-row setup.
        da.UpdateCommand.Parameters.Add(New OdbcParameter("@MPT", OdbcType.Numeric, 4, "MOTOR_PRODUCT_TYPE"))
        da.UpdateCommand.Parameters.Add(New OdbcParameter("@NAME", OdbcType.VarChar, 30, "DEFINITION_NAME"))
        da.UpdateCommand.Parameters.Add(New OdbcParameter("@DESC", OdbcType.VarChar, 200, "DESCRIPTION"))
        da.UpdateCommand.Parameters.Add(New OdbcParameter("@DATE", OdbcType.DateTime, 1, "LAST_TESTEDIT_UPDATE_DATE"))
        da.UpdateCommand.Parameters.Add(New OdbcParameter("@UPDATE_BY", OdbcType.VarChar, 30, "LAST_TESTEDIT_UPDATED_BY"))
        ' ODBC binds "?" markers by position, not by name, so DEFINITION_ID must stay the last
        ' parameter to match the where clause of UPDATE_SQL.
        da.UpdateCommand.Parameters.Add(New OdbcParameter("@ID", OdbcType.Decimal, 38, "DEFINITION_ID"))

        da.InsertCommand = New OdbcCommand(INSERT_SQL, conn)
        da.InsertCommand.Parameters.Add(New OdbcParameter("@MPT", OdbcType.Numeric, 4, "MOTOR_PRODUCT_TYPE"))
        da.InsertCommand.Parameters.Add(New OdbcParameter("@NAME", OdbcType.VarChar, 30, "DEFINITION_NAME"))
        da.InsertCommand.Parameters.Add(New OdbcParameter("@DESC", OdbcType.VarChar, 200, "DESCRIPTION"))
        da.InsertCommand.Parameters.Add(New OdbcParameter("@DATE", OdbcType.DateTime, 1, "LAST_TESTEDIT_UPDATE_DATE"))
        da.InsertCommand.Parameters.Add(New OdbcParameter("@UPDATE_BY", OdbcType.VarChar, 30, "LAST_TESTEDIT_UPDATED_BY"))

        da.DeleteCommand = New OdbcCommand(DELETE_SQL, conn)
        da.DeleteCommand.Parameters.Add(New OdbcParameter("@ID", OdbcType.Decimal, 38, "DEFINITION_ID"))

        Return da
    End Function

    ''' <summary>
    ''' The adapter raises a concurrency error when an update or delete affects zero rows, for
    ''' example a modified row whose DEFINITION_ID no longer exists in the table.
    ''' </summary>
    Public Shared Sub Update(ByVal dt As DataTable, ByVal conn As OdbcConnection)
        If Not conn.State = ConnectionState.Open Then conn.Open()

        ' Added rows go through the insert command, modified rows go through the update
        ' command and deleted rows go through the delete command.
        GetDataAdapter(conn).Update(dt)
    End Sub

    ''' <summary>
    ''' Parameters are added description first, then id, matching the marker order in
    ''' UPDATE_DESCRIPTION_SQL. An unknown id changes nothing and raises no error.
    ''' </summary>
    Public Shared Sub UpdateDescription(ByVal id As Integer, ByVal desc As String, ByVal conn As OdbcConnection)
        If Not conn.State = ConnectionState.Open Then conn.Open()

        Dim cmd As New OdbcCommand(UPDATE_DESCRIPTION_SQL, conn)

        cmd.Parameters.AddWithValue("@DESCRIPTION", desc)
        cmd.Parameters.AddWithValue("@ID", id)

        cmd.ExecuteNonQuery()
    End Sub

#End Region

#Region "Insert New Field Definitions"

    ''' <summary>
    ''' Sends every row in the table regardless of RowState, ignores each row's DEFINITION_ID in
    ''' favor of the sequence, and leaves row states unchanged. The result sums affected counts, so
    ''' three rows inserting one each return 3.
    ''' </summary>
    Public Shared Function Insert(ByVal ds As DataSet, ByVal conn As OdbcConnection) As Integer

        If Not conn.State = ConnectionState.Open Then conn.Open()

        Dim cmd As New OdbcCommand(INSERT_SQL, conn)
        Dim total As Integer = 0

        For Each dr As DataRow In ds.Tables(FIELD_DEFS_TABLE_NAME).Rows
            ' The command is reused across rows, so without clearing, parameters would pile up and
            ' a second row would bind ten values against five markers.
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@MPT", dr("MOTOR_PRODUCT_TYPE"))
            cmd.Parameters.AddWithValue("@NAME", dr("DEFINITION_NAME"))
            cmd.Parameters.AddWithValue("@DESC", dr("DESCRIPTION"))
            cmd.Parameters.AddWithValue("@DATE", dr("LAST_TESTEDIT_UPDATE_DATE"))
            cmd.Parameters.AddWithValue("@UPDATEDBY", dr("LAST_TESTEDIT_UPDATED_BY"))

            total += cmd.ExecuteNonQuery()
        Next

        Return total
    End Function

#End Region

End Class
