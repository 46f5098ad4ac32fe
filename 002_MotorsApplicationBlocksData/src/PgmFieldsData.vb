' Reads and writes motor program field values over ODBC, where each value row ties a program GUID
' to a field definition by DEFINITION_ID, and each definition is found by motor product type plus
' an upper-cased name. The database methods are shared, open the connection when it is not open
' and leave it open afterwards. Reads fill a caller's DataSet, and writes build positional
' parameters from a DataRow's named columns. InsertByFieldNameAndMPT chains DefinitionIDExists,
' GetNextID and InsertFieldDef to create a missing definition before storing the value, and passes
' one optional transaction to every step. GetFieldName and GetFieldKey translate between
' lower-case keys and the stored definition names.
Imports System.Data.Odbc
Imports System.Collections.Generic

Public Class PgmFieldsData
  Private Const SELECT_ALL_SQL As String = _
    "select * from FAN.ECM_PROGRAM_FIELDS_TABLE"
  ''' <summary>
  ''' Joins each value row of one GUID to its definition, giving one row of id, name and value per
  ''' stored field.
  ''' </summary>
  Private Const SELECT_FIELDS_BY_GUID_SQL As String = _
    "select d.DEFINITION_ID, d.DEFINITION_NAME, f.DEFINITION_VALUE " & _
    "   from FAN.ECM_FIELD_DEFINITION_TABLE d, FAN.ECM_PROGRAM_FIELDS_TABLE f " & _
    "   where f.GUID=? and d.DEFINITION_ID=f.DEFINITION_ID "
  Private Const SELECT_MAX_ID_SQL As String = _
    "select max(DEFINITION_ID) from FAN.ECM_FIELD_DEFINITION_TABLE"
  Private Const INSERT_SQL As String = _
    "insert into FAN.ECM_PROGRAM_FIELDS_TABLE (GUID, DEFINITION_ID, DEFINITION_VALUE, LAST_TESTEDIT_UPDATE_DATE, LAST_TESTEDIT_UPDATED_BY) " & _
    "   values (?, ?, ?, ?, ?)"
  Private Const INSERT_FIELD_DEF_SQL As String = _
    "insert into FAN.ECM_FIELD_DEFINITION_TABLE (DEFINITION_ID, MOTOR_PRODUCT_TYPE, DEFINITION_NAME, DESCRIPTION," & _
       " LAST_TESTEDIT_UPDATE_DATE, LAST_TESTEDIT_UPDATED_BY) " & _
    "   values (?, ?, ?, ?, ?, ?)"
  ''' <summary>
  ''' The definition ID is not bound directly but looked up by product type and name inside the
  ''' statement, so a matching definition row has to exist before this runs.
  ''' </summary>
  Private Const INSERT_BY_FIELD_NAME_AND_MPT_SQL As String = _
    "insert into FAN.ECM_PROGRAM_FIELDS_TABLE (GUID, DEFINITION_ID, DEFINITION_VALUE, LAST_TESTEDIT_UPDATE_DATE, LAST_TESTEDIT_UPDATED_BY) " & _
     "   values (?, (select DEFINITION_ID from FAN.ECM_FIELD_DEFINITION_TABLE where MOTOR_PRODUCT_TYPE=? and DEFINITION_NAME=?), ?, ?, ?)"
  Private Const DEFINITION_ID_EXISTS_SQL As String = _
    "select DEFINITION_ID from FAN.ECM_FIELD_DEFINITION_TABLE where MOTOR_PRODUCT_TYPE=? and DEFINITION_NAME=?"
  Private Const UPDATE_VALUE_SQL As String = _
    "update FAN.ECM_PROGRAM_FIELDS_TABLE " & _
    "   set DEFINITION_VALUE=?, LAST_TESTEDIT_UPDATE_DATE=?, LAST_TESTEDIT_UPDATED_BY=? " & _
    "   where GUID=? and DEFINITION_ID=?"
  ''' <summary>
  ''' Sets GUID as well as the value, so the row is moved from the old GUID (the first WHERE
  ''' placeholder) to the new one; the definition is again resolved by product type and name.
  ''' </summary>
  Private Const UPDATE_VALUE_BY_FIELD_NAME_SQL As String = _
    "update FAN.ECM_PROGRAM_FIELDS_TABLE " & _
    "   set GUID=?, DEFINITION_VALUE=?, LAST_TESTEDIT_UPDATE_DATE=?, LAST_TESTEDIT_UPDATED_BY=? " & _
    "   where GUID=? and DEFINITION_ID=(select DEFINITION_ID from FAN.ECM_FIELD_DEFINITION_TABLE " & _
      "where MOTOR_PRODUCT_TYPE=? and DEFINITION_NAME=?)"

  ''' <summary>
  ''' Name of the DataTable that SelectAll fills and then keys.
  ''' </summary>
  Private Const PROGRAM_FIELDS_TABLE_NAME As String = "ECM_PROGRAM_FIELDS_TABLE"

  ''' <summary>
  ''' The composite key of GUID and DEFINITION_ID lets callers look up a row with Rows.Find(guid,
  ''' id), and a later Fill into the same table merges rows with equal keys instead of appending
  ''' them.
  ''' </summary>
  Public Shared Sub SelectAll(ByVal ds As DataSet, ByVal conn As OdbcConnection)
    If conn.State <> ConnectionState.Open Then conn.Open()
    Dim da As New OdbcDataAdapter(SELECT_ALL_SQL, conn)
    da.Fill(ds, PROGRAM_FIELDS_TABLE_NAME)
    ds.Tables(PROGRAM_FIELDS_TABLE_NAME).PrimaryKey = _
       New DataColumn() {ds.Tables(PROGRAM_FIELDS_TABLE_NAME).Columns("GUID"), _
                         ds.Tables(PROGRAM_FIELDS_TABLE_NAME).Columns("DEFINITION_ID")}
  End Sub

  ''' <summary>
  ''' Adds the joined rows to a DataSet table named PROGRAM_FIELDS without setting a key, so a
  ''' second call into the same DataSet appends a second copy of any rows already there.
  ''' </summary>
  Public Shared Sub SelectFieldsByGuid(ByVal guid As String, ByVal ds As DataSet, ByVal conn As OdbcConnection)
    If conn.State <> ConnectionState.Open Then conn.Open()
    Dim cmd As New OdbcCommand(SELECT_FIELDS_BY_GUID_SQL, conn)
    cmd.Parameters.AddWithValue("@GUID", guid)
    Dim da As OdbcDataAdapter = New OdbcDataAdapter(cmd)
    da.Fill(ds, "PROGRAM_FIELDS")
  End Sub


  ''' <summary>
  ''' Expects the row to hold the value in a column named VALUE, unlike UpdateValue, which reads
  ''' DEFINITION_VALUE. It has no transaction parameter, so it cannot join a transaction started on
  ''' the connection.
  ''' </summary>
  Public Shared Sub Insert(ByVal row As DataRow, ByVal conn As OdbcConnection)
    If conn.State <> ConnectionState.Open Then conn.Open()
    Dim cmd As New OdbcCommand(INSERT_SQL, conn)
    ' ODBC binds parameters by position, not by name, so they must be added in the order of the
    ' placeholders in INSERT_SQL.
    cmd.Parameters.AddWithValue("@GUID", row("GUID"))
    cmd.Parameters.AddWithValue("@FIELD_ID", row("DEFINITION_ID"))
    cmd.Parameters.AddWithValue("@VALUE", row("VALUE"))
    cmd.Parameters.AddWithValue("@DATE", row("LAST_TESTEDIT_UPDATE_DATE"))
    cmd.Parameters.AddWithValue("@UPDATED_BY", row("LAST_TESTEDIT_UPDATED_BY"))
    cmd.ExecuteNonQuery()
  End Sub

  ''' <summary>
  ''' The row must supply DEFINITION_ID, MPT, FIELD_NAME and the two audit columns. The name is
  ''' upper-cased for both name and description, which matches the upper-casing that every lookup by
  ''' name applies.
  ''' </summary>
  Public Shared Sub InsertFieldDef(ByVal row As DataRow, ByVal conn As OdbcConnection, Optional ByVal trans As OdbcTransaction = Nothing)
    If conn.State <> ConnectionState.Open Then conn.Open()
    Dim cmd As New OdbcCommand(INSERT_FIELD_DEF_SQL, conn)
    cmd.Parameters.AddWithValue("@DEFINITION_ID", row("DEFINITION_ID"))
    cmd.Parameters.AddWithValue("@MOTOR_PRODUCT_TYPE", row("MPT"))
    cmd.Parameters.AddWithValue("@DEFINITION_NAME", row("FIELD_NAME").ToString.ToUpper())
    cmd.Parameters.AddWithValue("@DESCRIPTION", row("FIELD_NAME").ToString.ToUpper())
    cmd.Parameters.AddWithValue("@LAST_TESTEDIT_UPDATE_DATE", row("LAST_TESTEDIT_UPDATE_DATE"))
    cmd.Parameters.AddWithValue("@LAST_TESTEDIT_UPDATED_BY", row("LAST_TESTEDIT_UPDATED_BY"))
    ' When a transaction is pending on the connection, ODBC rejects a command that is not
    ' enlisted in it.
    If Not trans Is Nothing Then
      cmd.Transaction = trans
    End If
    cmd.ExecuteNonQuery()
  End Sub

  ''' <summary>
  ''' Returns the number of rows the value insert affected, or 1 when the value branch is skipped.
  ''' Every command gets the same transaction, so a rollback by the caller undoes a newly created
  ''' definition along with its value.
  ''' </summary>
  Public Shared Function InsertByFieldNameAndMPT(ByVal row As DataRow, ByVal conn As OdbcConnection, Optional ByVal trans As OdbcTransaction = Nothing) As Integer
    Dim id As Integer = -1
    ' Creates a definition only when none exists for this product type and name, so repeated calls
    ' for the same field reuse one DEFINITION_ID.
    If Not DefinitionIDExists(row, conn, trans) Then
      ' For example, if the highest existing ID is 41, the new definition gets 42.
      id = GetNextID(row, conn, trans)
      ' A scratch row is built because InsertFieldDef reads DEFINITION_ID from the row, and the
      ' caller's row does not carry the newly assigned ID.
      Dim dt As New DataTable("FIELD_VALUES")
      dt.Columns.Add("GUID", GetType(System.String))
      dt.Columns.Add("MPT", GetType(System.Int32))
      dt.Columns.Add("DEFINITION_ID", GetType(System.Int32))
      dt.Columns.Add("FIELD_NAME", GetType(System.String))
      dt.Columns.Add("VALUE", GetType(System.String))
      dt.Columns.Add("LAST_TESTEDIT_UPDATE_DATE", GetType(System.DateTime))
      dt.Columns.Add("LAST_TESTEDIT_UPDATED_BY", GetType(System.String))

      Dim rowClone As DataRow = dt.NewRow()
      rowClone("GUID") = row("GUID")
      rowClone("MPT") = row("MPT")
      rowClone("DEFINITION_ID") = id
      rowClone("FIELD_NAME") = row("FIELD_NAME")
      rowClone("VALUE") = row("VALUE")
      rowClone("LAST_TESTEDIT_UPDATE_DATE") = row("LAST_TESTEDIT_UPDATE_DATE")
      rowClone("LAST_TESTEDIT_UPDATED_BY") = row("LAST_TESTEDIT_UPDATED_BY")

      InsertFieldDef(rowClone, conn, trans)

    End If

    If row("VALUE") IsNot String.Empty Then

      If conn.State <> ConnectionState.Open Then conn.Open()
      ' Runs after the definition insert above, so the subquery in the statement can resolve the
      ' ID that may just have been created in the same transaction.
      Dim cmd As New OdbcCommand(INSERT_BY_FIELD_NAME_AND_MPT_SQL, conn)
      cmd.Parameters.AddWithValue("@GUID", row("GUID"))
      cmd.Parameters.AddWithValue("@MPT", row("MPT"))
      cmd.Parameters.AddWithValue("@FIELD_NAME", row("FIELD_NAME").ToString.ToUpper())
      cmd.Parameters.AddWithValue("@VALUE", row("VALUE"))
      cmd.Parameters.AddWithValue("@DATE", row("LAST_TESTEDIT_UPDATE_DATE"))
      cmd.Parameters.AddWithValue("@UPDATED_BY", row("LAST_TESTEDIT_UPDATED_BY"))
      If Not trans Is Nothing Then
        cmd.Transaction = trans
      End If
      InsertByFieldNameAndMPT = cmd.ExecuteNonQuery()
    Else
      ' No command is run here; the caller is told one row was affected.
      InsertByFieldNameAndMPT = 1

    End If

  End Function

  ''' <summary>
  ''' Reads the current maximum inside the caller's transaction and adds one. The row argument is
  ''' not read.
  ''' </summary>
  Private Shared Function GetNextID(ByVal row As DataRow, ByVal conn As OdbcConnection, Optional ByVal trans As OdbcTransaction = Nothing) As Integer
    If conn.State <> ConnectionState.Open Then conn.Open()
    Dim cmd As New OdbcCommand(SELECT_MAX_ID_SQL, conn)
    If Not trans Is Nothing Then
      cmd.Transaction = trans
    End If
    ' ExecuteScalar returns the single value of the MAX query, a database null while the table is
    ' empty, which counts as 0 so that the first ID is 1.
    Dim maxId As Object = cmd.ExecuteScalar()
    Return If(IsDBNull(maxId), 0, CInt(maxId)) + 1
  End Function


  ''' <summary>
  ''' Maps a lower-case field key to its stored definition name, e.g. "t1offdelay" gives
  ''' "TAP1_OFFDELAY". The dictionary is rebuilt on every call.
  ''' </summary>
  Public Shared Function GetFieldName(ByVal fieldKey As String) As String
    ' GetFieldKey holds the reverse of this table, so an entry added here needs its partner
    ' there. Taps 6 to 8 have no off-delay entry.
    Dim d As New Dictionary(Of String, String)
    d.Add("operatingmode", "OPERATING_MODE")
    d.Add("braking", "BRAKING_FLAG")
    d.Add("speedrange", "SPD_RANGE")
    d.Add("input", "INPUT")
    d.Add("inputvoltage", "INPUT_VOLTAGE")
    d.Add("output", "OUTPUT")
    d.Add("t0onslew", "TAP0_ONSLEW")
    d.Add("t0offslew", "TAP0_OFFSLEW")
    d.Add("t0demand", "TAP0_DEMAND")
    d.Add("t0rotdir", "TAP0_ROTATION")
    d.Add("t1onslew", "TAP1_ONSLEW")
    d.Add("t1offslew", "TAP1_OFFSLEW")
    d.Add("t1demand", "TAP1_DEMAND")
    d.Add("t1rotdir", "TAP1_ROTATION")
    d.Add("t1offdelay", "TAP1_OFFDELAY")
    d.Add("t2onslew", "TAP2_ONSLEW")
    d.Add("t2offslew", "TAP2_OFFSLEW")
    d.Add("t2demand", "TAP2_DEMAND")
    d.Add("t2rotdir", "TAP2_ROTATION")
    d.Add("t2offdelay", "TAP2_OFFDELAY")
    d.Add("t3onslew", "TAP3_ONSLEW")
    d.Add("t3offslew", "TAP3_OFFSLEW")
    d.Add("t3demand", "TAP3_DEMAND")
    d.Add("t3rotdir", "TAP3_ROTATION")
    d.Add("t3offdelay", "TAP3_OFFDELAY")
    d.Add("t4onslew", "TAP4_ONSLEW")
    d.Add("t4offslew", "TAP4_OFFSLEW")
    d.Add("t4demand", "TAP4_DEMAND")
    d.Add("t4rotdir", "TAP4_ROTATION")
    d.Add("t4offdelay", "TAP4_OFFDELAY")
    d.Add("t5onslew", "TAP5_ONSLEW")
    d.Add("t5offslew", "TAP5_OFFSLEW")
    d.Add("t5demand", "TAP5_DEMAND")
    d.Add("t5rotdir", "TAP5_ROTATION")
    d.Add("t5offdelay", "TAP5_OFFDELAY")
    d.Add("t6onslew", "TAP6_ONSLEW")
    d.Add("t6offslew", "TAP6_OFFSLEW")
    d.Add("t6demand", "TAP6_DEMAND")
    d.Add("t6rotdir", "TAP6_ROTATION")
    d.Add("t7onslew", "TAP7_ONSLEW")
    d.Add("t7offslew", "TAP7_OFFSLEW")
    d.Add("t7demand", "TAP7_DEMAND")
    d.Add("t7rotdir", "TAP7_ROTATION")
    d.Add("t8onslew", "TAP8_ONSLEW")
    d.Add("t8offslew", "TAP8_OFFSLEW")
    d.Add("t8demand", "TAP8_DEMAND")
    d.Add("t8rotdir", "TAP8_ROTATION")
    d.Add("vspdmindemand", "VSPD_MIN_DEMAND")
    d.Add("vspdmaxdemand", "VSPD_MAX_DEMAND")
    d.Add("vspdrotdir", "VSPD_ROTATION")
    d.Add("pwmsignalrange", "PWM_SIGNAL_RANGE")
    d.Add("dsidemand", "DSI_DEMAND")
    d.Add("rescuemode", "RESCUE_MODE")
    d.Add("maxoffdelay", "MAX_OFF_DELAY")
    d.Add("rescuemodespeed", "RESCUE_MODE_SPEED")

    ' An unknown key makes the indexer throw; the catch then returns the input unchanged, e.g.
    ' "t6offdelay" comes back as "t6offdelay". Lookups are case-sensitive, so "T1ONSLEW" is also
    ' returned as is, and Nothing makes the indexer throw and is returned as Nothing.
    Try
      GetFieldName = d(fieldKey)
    Catch ex As Exception
      GetFieldName = fieldKey
    End Try

  End Function

  ''' <summary>
  ''' Inverse of GetFieldName: it maps a stored definition name back to its lower-case key, e.g.
  ''' "TAP3_ROTATION" gives "t3rotdir".
  ''' </summary>
  Public Shared Function GetFieldKey(ByVal fieldName As String) As String
    Dim d As New Dictionary(Of String, String)
    d.Add("OPERATING_MODE", "operatingmode")
    d.Add("BRAKING_FLAG", "braking")
    d.Add("SPD_RANGE", "speedrange")
    d.Add("INPUT", "input")
    d.Add("INPUT_VOLTAGE", "inputvoltage")
    d.Add("OUTPUT", "output")
    d.Add("TAP0_ONSLEW", "t0onslew")
    d.Add("TAP0_OFFSLEW", "t0offslew")
    d.Add("TAP0_DEMAND", "t0demand")
    d.Add("TAP0_ROTATION", "t0rotdir")
    d.Add("TAP1_ONSLEW", "t1onslew")
    d.Add("TAP1_OFFSLEW", "t1offslew")
    d.Add("TAP1_DEMAND", "t1demand")
    d.Add("TAP1_ROTATION", "t1rotdir")
    d.Add("TAP1_OFFDELAY", "t1offdelay")
    d.Add("TAP2_ONSLEW", "t2onslew")
    d.Add("TAP2_OFFSLEW", "t2offslew")
    d.Add("TAP2_DEMAND", "t2demand")
    d.Add("TAP2_ROTATION", "t2rotdir")
    d.Add("TAP2_OFFDELAY", "t2offdelay")
    d.Add("TAP3_ONSLEW", "t3onslew")
    d.Add("TAP3_OFFSLEW", "t3offslew")
    d.Add("TAP3_DEMAND", "t3demand")
    d.Add("TAP3_ROTATION", "t3rotdir")
    d.Add("TAP3_OFFDELAY", "t3offdelay")
    d.Add("TAP4_ONSLEW", "t4onslew")
    d.Add("TAP4_OFFSLEW", "t4offslew")
    d.Add("TAP4_DEMAND", "t4demand")
    d.Add("TAP4_ROTATION", "t4rotdir")
    d.Add("TAP4_OFFDELAY", "t4offdelay")
    d.Add("TAP5_ONSLEW", "t5onslew")
    d.Add("TAP5_OFFSLEW", "t5offslew")
    d.Add("TAP5_DEMAND", "t5demand")
    d.Add("TAP5_ROTATION", "t5rotdir")
    d.Add("TAP5_OFFDELAY", "t5offdelay")
    d.Add("TAP6_ONSLEW", "t6onslew")
    d.Add("TAP6_OFFSLEW", "t6offslew")
    d.Add("TAP6_DEMAND", "t6demand")
    d.Add("TAP6_ROTATION", "t6rotdir")
    d.Add("TAP7_ONSLEW", "t7onslew")
    d.Add("TAP7_OFFSLEW", "t7offslew")
    d.Add("TAP7_DEMAND", "t7demand")
    d.Add("TAP7_ROTATION", "t7rotdir")
    d.Add("TAP8_ONSLEW", "t8onslew")
    d.Add("TAP8_OFFSLEW", "t8offslew")
    d.Add("TAP8_DEMAND", "t8demand")
    d.Add("TAP8_ROTATION", "t8rotdir")
    d.Add("VSPD_MIN_DEMAND", "vspdmindemand")
    d.Add("VSPD_MAX_DEMAND", "vspdmaxdemand")
    d.Add("VSPD_ROTATION", "vspdrotdir")
    d.Add("PWM_SIGNAL_RANGE", "pwmsignalrange")
    d.Add("DSI_DEMAND", "dsidemand")
    d.Add("RESCUE_MODE", "rescuemode")
    d.Add("MAX_OFF_DELAY", "maxoffdelay")
    d.Add("RESCUE_MODE_SPEED", "rescuemodespeed")

    ' An unmatched name, including one differing only in case, is returned unchanged through the
    ' caught exception.
    Try
      GetFieldKey = d(fieldName)
    Catch ex As Exception
      GetFieldKey = fieldName
    End Try

  End Function

  ''' <summary>
  ''' True when any definition row matches the row's MPT and upper-cased FIELD_NAME. Only the
  ''' presence of rows is read, not the ID itself.
  ''' </summary>
  Private Shared Function DefinitionIDExists(ByVal row As DataRow, ByVal conn As OdbcConnection, Optional ByVal trans As OdbcTransaction = Nothing) As Boolean
    If conn.State <> ConnectionState.Open Then conn.Open()
    Dim cmd As New OdbcCommand(DEFINITION_ID_EXISTS_SQL, conn)
    cmd.Parameters.AddWithValue("@MPT", row("MPT"))
    cmd.Parameters.AddWithValue("@FIELD_NAME", row("FIELD_NAME").ToString.ToUpper())
    If Not trans Is Nothing Then
      cmd.Transaction = trans
    End If
    Dim reader As OdbcDataReader = cmd.ExecuteReader()
    Dim hasRows As Boolean = reader.HasRows
    ' The reader is closed before returning because ADO.NET will not run another command on this
    ' connection, such as the inserts that follow in InsertByFieldNameAndMPT, while a data reader
    ' is still open on it.
    reader.Close()
    Return hasRows

  End Function

  ''' <summary>
  ''' Moves one field's value row from oldGuid to the row's GUID and rewrites its value and audit
  ''' columns. It returns the affected row count, which is 0 when no row exists for oldGuid and that
  ''' definition.
  ''' </summary>
  Public Shared Function UpdateNewGuidByFieldNameAndMPT(ByVal oldGuid As String, ByVal row As DataRow, ByVal conn As OdbcConnection, Optional ByVal trans As OdbcTransaction = Nothing) As Integer

    If row("VALUE") IsNot String.Empty Then

      If conn.State <> ConnectionState.Open Then conn.Open()
      Dim cmd As New OdbcCommand(UPDATE_VALUE_BY_FIELD_NAME_SQL, conn)
      ' The parameters follow the placeholder order: the four SET values first, then the old GUID,
      ' product type and upper-cased name of the WHERE clause.
      cmd.Parameters.AddWithValue("@GUID", row("GUID"))
      cmd.Parameters.AddWithValue("@VALUE", row("VALUE"))
      cmd.Parameters.AddWithValue("@DATE", row("LAST_TESTEDIT_UPDATE_DATE"))
      cmd.Parameters.AddWithValue("@UPDATED_BY", row("LAST_TESTEDIT_UPDATED_BY"))
      cmd.Parameters.AddWithValue("@OLD_GUID", oldGuid)
      cmd.Parameters.AddWithValue("@MPT", row("MPT"))
      cmd.Parameters.AddWithValue("@FIELD_NAME", row("FIELD_NAME").ToString.ToUpper())
      If Not trans Is Nothing Then
        cmd.Transaction = trans
      End If
      UpdateNewGuidByFieldNameAndMPT = cmd.ExecuteNonQuery()
    Else
      ' As in InsertByFieldNameAndMPT, the skipped branch reports one affected row without running
      ' a command.
      UpdateNewGuidByFieldNameAndMPT = 1

    End If

  End Function

  ''' <summary>
  ''' Suited to rows from the SelectAll table, whose columns include DEFINITION_VALUE, GUID and
  ''' DEFINITION_ID. The three SET values are added before the two key values to match the
  ''' placeholder order.
  ''' </summary>
  Public Shared Sub UpdateValue(ByVal row As DataRow, ByVal conn As OdbcConnection)
    If conn.State <> ConnectionState.Open Then conn.Open()
    Dim cmd As New OdbcCommand(UPDATE_VALUE_SQL, conn)
    cmd.Parameters.AddWithValue("@VALUE", row("DEFINITION_VALUE"))
    cmd.Parameters.AddWithValue("@DATE", row("LAST_TESTEDIT_UPDATE_DATE"))
    cmd.Parameters.AddWithValue("@UPDATED_BY", row("LAST_TESTEDIT_UPDATED_BY"))
    cmd.Parameters.AddWithValue("@GUID", row("GUID"))
    cmd.Parameters.AddWithValue("@FIELD_ID", row("DEFINITION_ID"))
    cmd.ExecuteNonQuery()
  End Sub

End Class
