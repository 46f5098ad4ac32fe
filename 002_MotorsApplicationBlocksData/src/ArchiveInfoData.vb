' Reads and writes rows of the FAN.ECM_PROGRAM_TABLE_ARCHIVE_INFO table over ODBC through shared
' methods that hold no instance state. The two select methods fill a table of the caller's DataSet
' under one shared name and key it on GUID plus FIELD_ID, so rows from several calls gather in the
' same DataTable. Insert and UpdateNewGUID read their values from a DataRow shaped like that table
' and return the affected row count. Each method opens the caller's connection if needed and
' leaves it open, so closing it stays with the caller.
Imports System
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.Odbc

Public Class ArchiveInfoData
    ''' <summary>
    ''' Loads the whole table with no filter. The result must include GUID and FIELD_ID columns,
    ''' because the key is built from them after Fill.
    ''' </summary>
    Const SELECT_ALL_SQL As String = "select * from FAN.ECM_PROGRAM_TABLE_ARCHIVE_INFO"
    Const SELECT_BY_GUID_SQL As String = "select * from FAN.ECM_PROGRAM_TABLE_ARCHIVE_INFO where GUID=?"
    ''' <summary>
    ''' Five key and label columns, sixteen FIELD_VALUE columns and two audit columns give 23
    ''' placeholders.
    ''' </summary>
    Const INSERT_SQL As String = "insert into FAN.ECM_PROGRAM_TABLE_ARCHIVE_INFO " & _
                                    "   (GUID,FIELD_ID,FIELD_LABEL,FIELD_TYPE,FIELD_KEY,FIELD_VALUE_0,FIELD_VALUE_1,FIELD_VALUE_2,FIELD_VALUE_3,FIELD_VALUE_4,FIELD_VALUE_5,FIELD_VALUE_6,FIELD_VALUE_7,FIELD_VALUE_8,FIELD_VALUE_9,FIELD_VALUE_10,FIELD_VALUE_11,FIELD_VALUE_12,FIELD_VALUE_13,FIELD_VALUE_14,FIELD_VALUE_15,LAST_UPDATE_DATE,LAST_UPDATED_BY) " & _
                                    "   values (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
    ''' <summary>
    ''' The set clause has 22 placeholders and the where clause has 2, so UpdateNewGUID must add 24
    ''' parameters in this exact order.
    ''' </summary>
    Const UPDATE_NEW_GUID_SQL As String = "update FAN.ECM_PROGRAM_TABLE_ARCHIVE_INFO " & _
                                            "   set GUID=?, FIELD_LABEL=?, FIELD_TYPE=?, FIELD_KEY=?, FIELD_VALUE_0=?, FIELD_VALUE_1=?, FIELD_VALUE_2=?, FIELD_VALUE_3=?, FIELD_VALUE_4=?, FIELD_VALUE_5=?, FIELD_VALUE_6=?, FIELD_VALUE_7=?, FIELD_VALUE_8=?, FIELD_VALUE_9=?, FIELD_VALUE_10=?, FIELD_VALUE_11=?, FIELD_VALUE_12=?, FIELD_VALUE_13=?, FIELD_VALUE_14=?, FIELD_VALUE_15=?, LAST_UPDATE_DATE=?, LAST_UPDATED_BY=? " & _
                                            "   where GUID=? and FIELD_ID=?"
    ''' <summary>
    ''' This DataTable name is shared by both select methods and leaves out the FAN schema prefix
    ''' used in the SQL, so callers look the table up by this bare name.
    ''' </summary>
    Const ARCHIVE_INFO_TABLE As String = "ECM_PROGRAM_TABLE_ARCHIVE_INFO"

    ''' <summary>
    ''' After the key is set, a later Fill into the same ds, from this method or SelectByGUID,
    ''' refreshes rows with a matching GUID and FIELD_ID instead of adding duplicates.
    ''' </summary>
    Public Shared Sub SelectAll(ByVal ds As DataSet, ByVal conn As OdbcConnection)
        If conn.State <> ConnectionState.Open Then conn.Open()
        Dim adapter As New OdbcDataAdapter(SELECT_ALL_SQL, conn)
        adapter.Fill(ds, ARCHIVE_INFO_TABLE)
        ' Setting the key after Fill requires the loaded rows to be unique on the GUID and
        ' FIELD_ID pair.
        ds.Tables(ARCHIVE_INFO_TABLE).PrimaryKey = New DataColumn() {ds.Tables(ARCHIVE_INFO_TABLE).Columns("GUID"), _
                                                    ds.Tables(ARCHIVE_INFO_TABLE).Columns("FIELD_ID")}
    End Sub

    Public Shared Sub SelectByGUID(ByVal guid As String, ByVal ds As DataSet, ByVal conn As OdbcConnection)
        If conn.State <> ConnectionState.Open Then conn.Open()
        Dim cmd As New OdbcCommand(SELECT_BY_GUID_SQL, conn)
        ' ODBC ignores the parameter name, so this single value fills the only placeholder. A GUID
        ' with no stored rows adds nothing to the table.
        cmd.Parameters.AddWithValue("@GUID", guid)
        Dim adapter As New OdbcDataAdapter(cmd)
        adapter.Fill(ds, ARCHIVE_INFO_TABLE)
        ds.Tables(ARCHIVE_INFO_TABLE).PrimaryKey = New DataColumn() {ds.Tables(ARCHIVE_INFO_TABLE).Columns("GUID"), _
                                                    ds.Tables(ARCHIVE_INFO_TABLE).Columns("FIELD_ID")}
    End Sub

    ''' <summary>
    ''' Writes one new row taken from every column of row and returns ExecuteNonQuery's count, which
    ''' is 1 for a single inserted row. A column missing from row makes its indexer throw before any
    ''' SQL runs, and DBNull values are sent as database nulls.
    ''' </summary>
    Public Shared Function Insert(ByVal row As DataRow, ByVal conn As OdbcConnection, Optional ByVal trans As OdbcTransaction = Nothing) As Integer
        If conn.State <> ConnectionState.Open Then conn.Open()
        Dim cmd As New OdbcCommand(INSERT_SQL, conn)
        ' Parameter names are ignored by ODBC. Each AddWithValue must follow the column order of
        ' INSERT_SQL, 23 values for 23 placeholders.
        cmd.Parameters.AddWithValue("@GUID", row("GUID"))
        cmd.Parameters.AddWithValue("@FIELD_ID", row("FIELD_ID"))
        cmd.Parameters.AddWithValue("@FIELD_LABEL", row("FIELD_LABEL"))
        cmd.Parameters.AddWithValue("@FIELD_TYPE", row("FIELD_TYPE"))
        cmd.Parameters.AddWithValue("@FIELD_KEY", row("FIELD_KEY"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_0", row("FIELD_VALUE_0"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_1", row("FIELD_VALUE_1"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_2", row("FIELD_VALUE_2"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_3", row("FIELD_VALUE_3"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_4", row("FIELD_VALUE_4"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_5", row("FIELD_VALUE_5"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_6", row("FIELD_VALUE_6"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_7", row("FIELD_VALUE_7"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_8", row("FIELD_VALUE_8"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_9", row("FIELD_VALUE_9"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_10", row("FIELD_VALUE_10"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_11", row("FIELD_VALUE_11"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_12", row("FIELD_VALUE_12"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_13", row("FIELD_VALUE_13"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_14", row("FIELD_VALUE_14"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_15", row("FIELD_VALUE_15"))
        cmd.Parameters.AddWithValue("@LAST_UPDATE_DATE", row("LAST_UPDATE_DATE"))
        cmd.Parameters.AddWithValue("@LAST_UPDATED_BY", row("LAST_UPDATED_BY"))
        ' Without a transaction, the insert runs as its own statement on conn.
        If trans IsNot Nothing Then
            cmd.Transaction = trans
        End If

        Return cmd.ExecuteNonQuery()
    End Function

    ''' <summary>
    ''' Rewrites the stored row found by oldGuid and the row's FIELD_ID so that it carries the row's
    ''' GUID and other values, while FIELD_ID itself stays the same. For example, oldGuid "A" with a
    ''' row holding GUID "B" and FIELD_ID 3 turns stored row (A, 3) into (B, 3). If oldGuid equals
    ''' the row's GUID, only the non-key columns change.
    ''' </summary>
    Public Shared Function UpdateNewGUID(ByVal oldGuid As String, ByVal row As DataRow, ByVal conn As OdbcConnection, Optional ByVal trans As OdbcTransaction = Nothing) As Integer
        If conn.State <> ConnectionState.Open Then conn.Open()
        Dim cmd As New OdbcCommand(UPDATE_NEW_GUID_SQL, conn)
        cmd.Parameters.AddWithValue("@GUID", row("GUID"))
        cmd.Parameters.AddWithValue("@FIELD_LABEL", row("FIELD_LABEL"))
        cmd.Parameters.AddWithValue("@FIELD_TYPE", row("FIELD_TYPE"))
        cmd.Parameters.AddWithValue("@FIELD_KEY", row("FIELD_KEY"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_0", row("FIELD_VALUE_0"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_1", row("FIELD_VALUE_1"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_2", row("FIELD_VALUE_2"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_3", row("FIELD_VALUE_3"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_4", row("FIELD_VALUE_4"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_5", row("FIELD_VALUE_5"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_6", row("FIELD_VALUE_6"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_7", row("FIELD_VALUE_7"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_8", row("FIELD_VALUE_8"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_9", row("FIELD_VALUE_9"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_10", row("FIELD_VALUE_10"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_11", row("FIELD_VALUE_11"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_12", row("FIELD_VALUE_12"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_13", row("FIELD_VALUE_13"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_14", row("FIELD_VALUE_14"))
        cmd.Parameters.AddWithValue("@FIELD_VALUE_15", row("FIELD_VALUE_15"))
        cmd.Parameters.AddWithValue("@LAST_UPDATE_DATE", row("LAST_UPDATE_DATE"))
        cmd.Parameters.AddWithValue("@LAST_UPDATED_BY", row("LAST_UPDATED_BY"))
        ' ODBC binds by position, not name, so these two must stay last to fill the where
        ' clause's GUID then FIELD_ID. The new GUID is bound first, for the set clause.
        cmd.Parameters.AddWithValue("@OLD_GUID", oldGuid)
        cmd.Parameters.AddWithValue("@FIELD_ID", row("FIELD_ID"))
        ' If a transaction is pending on conn, ODBC rejects a command whose Transaction is not
        ' set, so callers inside one must pass it.
        If trans IsNot Nothing Then
            cmd.Transaction = trans
        End If

        ' Returns 0 when no stored row matches oldGuid with this FIELD_ID, so callers can detect
        ' that nothing was moved.
        Return cmd.ExecuteNonQuery()
    End Function

End Class
