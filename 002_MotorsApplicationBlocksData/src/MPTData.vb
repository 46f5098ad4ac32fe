' Reads and writes rows of the FAN.ECM_MOTOR_PRODUCT_TYPE table through an ODBC connection the
' caller supplies. Each shared method opens that connection if it is not already open and never
' closes it, so closing is left to the caller. The two selects load rows into the DataSet table
' named by MPT_TABLE_NAME, and Insert and Update read a DataRow's fields through the column-name
' constants, so a row from that table can be passed straight to them.
Imports System.Data.Odbc

Public Class MPTData


    'constants about ECM_MOTOR_PRODUCT_TYPE
    Public Const MPT_TABLE_NAME As String = "ECM_MOTOR_PRODUCT_TYPE"
    Public Const MPT_CODE_COL As String = "MOTOR_PRODUCT_TYPE"
    Public Const MPT_NAME_COL As String = "MOTOR_PRODUCT_NAME"
    Public Const MPT_UPDATE_DATE As String = "LAST_UPDATE_DATE"
    Public Const MPT_UPDATED_BY As String = "LAST_UPDATED_BY"

    'constant SQL statements
    Private Const SELECT_ALL_SQL As String = "select * from FAN.ECM_MOTOR_PRODUCT_TYPE order by upper(MOTOR_PRODUCT_NAME) asc"
    Private Const SELECT_BY_CODE_SQL As String = "select * from FAN.ECM_MOTOR_PRODUCT_TYPE Where (MOTOR_PRODUCT_TYPE=?)"
    Private Const INSERT_MPT_SQL As String = "insert into FAN.ECM_MOTOR_PRODUCT_TYPE(MOTOR_PRODUCT_TYPE, MOTOR_PRODUCT_NAME, LAST_UPDATE_DATE, LAST_UPDATED_BY) VALUES (?, ?, ?, ?)"
    Private Const UPDATE_MPT_SQL As String = "update FAN.ECM_MOTOR_PRODUCT_TYPE  " & _
                                             "set MOTOR_PRODUCT_NAME = ?, LAST_UPDATE_DATE = ?, LAST_UPDATED_BY = ?  " & _
                                             "where (MOTOR_PRODUCT_TYPE = ?)"
    ''' <summary>
    ''' Loads every product type, sorted by name without regard to case, because the ORDER BY
    ''' compares upper(MOTOR_PRODUCT_NAME).
    ''' </summary>
    Public Shared Sub SelectAll(ByVal ds As DataSet, ByVal conn As OdbcConnection)
        If conn.State <> ConnectionState.Open Then conn.Open()
        Dim adapter As New OdbcDataAdapter(SELECT_ALL_SQL, conn)
        adapter.Fill(ds, MPT_TABLE_NAME)
    End Sub
    Public Shared Sub SelectByMPTType(ByVal mptCode As String, ByVal ds As DataSet, _
                                      ByVal conn As OdbcConnection)

        If conn.State <> ConnectionState.Open Then conn.Open()
        Dim cmd As New OdbcCommand(SELECT_BY_CODE_SQL, conn)
        ' The single "?" is bound by position, so this value fills the WHERE clause; an unknown
        ' code adds no rows to the table.
        cmd.Parameters.AddWithValue("@Code", mptCode)
        Dim adapter As New OdbcDataAdapter(cmd)
        adapter.Fill(ds, MPT_TABLE_NAME)
    End Sub
    ''' <summary>
    ''' Parameters are added in the same order as the INSERT column list, since ODBC binds each "?"
    ''' by position.
    ''' </summary>
    Public Shared Function Insert(ByVal mptRow As DataRow, _
                              ByVal conn As OdbcConnection) As Boolean

        If conn.State <> ConnectionState.Open Then conn.Open()
        Dim cmd As New OdbcCommand(INSERT_MPT_SQL, conn)
        cmd.Parameters.AddWithValue("@Code", mptRow(MPT_CODE_COL))
        cmd.Parameters.AddWithValue("@Name", mptRow(MPT_NAME_COL))
        cmd.Parameters.AddWithValue("@UpdateDate", mptRow(MPT_UPDATE_DATE))
        cmd.Parameters.AddWithValue("@UpdatedBy", mptRow(MPT_UPDATED_BY))

        ' Only exactly one affected row counts as success; any other count returns False rather
        ' than raising.
        If (1 <> cmd.ExecuteNonQuery) Then
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Changes the name and audit fields of the row whose code matches, leaving the code itself as
    ''' it was.
    ''' </summary>
    Public Shared Function Update(ByVal mptRow As DataRow, _
                                  ByVal conn As OdbcConnection) As Boolean

        If conn.State <> ConnectionState.Open Then conn.Open()
        Dim cmd As New OdbcCommand(UPDATE_MPT_SQL, conn)
        cmd.Parameters.AddWithValue("@Name", mptRow(MPT_NAME_COL))
        cmd.Parameters.AddWithValue("@UpdateDate", mptRow(MPT_UPDATE_DATE))
        cmd.Parameters.AddWithValue("@UpdatedBy", mptRow(MPT_UPDATED_BY))
        ' ODBC binds each "?" by position, not by name, so the code is added last to match the
        ' WHERE clause; the "@" names are ignored.
        cmd.Parameters.AddWithValue("@Code", mptRow(MPT_CODE_COL))

        ' A code that matches no row affects 0 rows, so the method returns False.
        If (1 <> cmd.ExecuteNonQuery) Then
            Return False
        End If

        Return True
    End Function
End Class
