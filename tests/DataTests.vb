Imports System.Data.Odbc
Imports Motors.ApplicationBlocks.Data
Imports Xunit

''' <summary>
''' The data classes of Motors.ApplicationBlocks.Data against the local MariaDB that
''' 002_MotorsApplicationBlocksData/db/setup.sh starts and loads, on rows of the tests' own.
''' </summary>
Public Class DataTests
    ''' <summary>
    ''' One unseeded Random is shared by all tests, so the IDs it picks change from run to run.
    ''' </summary>
    Private Shared ReadOnly Rng As New Random()

    Private Shared Function Open() As OdbcConnection
        ' The Global qualifier makes My resolve to the data library's settings, so the tests use
        ' that library's connection string.
        Dim conn As New OdbcConnection(Global.Motors.ApplicationBlocks.Data.My.MySettings.Default.ConnectionString)
        conn.Open()
        Return conn
    End Function

    Private Shared Function NewGuid() As String
        Return Guid.NewGuid().ToString()
    End Function

    Private Shared Function NewName() As String
        ' "T" plus 20 upper-case hex digits makes a 21-character name that earlier runs' rows will
        ' not share.
        Return "T" & Guid.NewGuid().ToString("N").Substring(0, 20).ToUpper()
    End Function

    Private Shared Function AddProgram(ds As PROGRAM_DS, appId As Integer, id As Integer, name As String) As PROGRAM_DS.ECM_PROGRAM_TABLERow
        ' Each program row gets a new GUID, so repeated runs add rows instead of colliding on the
        ' key.
        Return ds.ECM_PROGRAM_TABLE.AddECM_PROGRAM_TABLERow(NewGuid(), appId, id, name, "TEST", "tester", Now, "note", "1/2", 230, Now, "tester")
    End Function

    <Fact>
    Public Sub ProgramData_InsertUpdateAndNewGuid_ReadBack()
        Using conn = Open()
            Dim ds As New PROGRAM_DS
            Dim first = AddProgram(ds, 1, 1, "PGM A")
            ' Insert returns the number of rows affected, one for the single new program.
            Assert.Equal(1, ProgramData.Insert(first, conn))

            ' Through the adapter: a changed row goes by its update command, a new row by its insert command.
            Dim back As New PROGRAM_DS
            ProgramData.SelectProgramByGuid(first.GUID, back, conn)
            back.ECM_PROGRAM_TABLE(0).STATUS = "RELEASED"
            Dim second = AddProgram(back, 1, 2, "PGM B")
            ' A single adapter call sends both the modified first row and the added second row.
            ProgramData.Update(back.ECM_PROGRAM_TABLE, conn)

            Dim oldGuid = second.GUID
            ' The GUID is changed in memory and the old one is passed alongside, so UpdateNewGUID
            ' can locate the stored row by its old key.
            second.GUID = NewGuid()
            Assert.Equal(1, ProgramData.UpdateNewGUID(oldGuid, second, conn))

            Dim all As New PROGRAM_DS
            ProgramData.SelectAll(all, conn)
            Assert.Equal("RELEASED", all.ECM_PROGRAM_TABLE.FindByGUID(first.GUID).STATUS)
            Assert.Equal("PGM B", all.ECM_PROGRAM_TABLE.FindByGUID(second.GUID).PROGRAM_NAME)
            ' After the rename, nothing is stored under the old GUID.
            Assert.Null(all.ECM_PROGRAM_TABLE.FindByGUID(oldGuid))
        End Using
    End Sub

    <Fact>
    Public Sub ProgramData_FindsProgramsThroughTheirApplication()
        Using conn = Open()
            ' A random application ID from 1000 upward stays clear of the fixed application ID 1
            ' that AddProgram is given elsewhere.
            Dim appId = Rng.Next(1000, Integer.MaxValue)
            Dim app = NewName()
            ' ODBC binds "?" markers by position, so the parameters must be added in column order;
            ' their names are not used.
            Dim cmd As New OdbcCommand("insert into FAN.ECM_APPLICATION_TABLE (APPLICATION_ID, MOTOR_PRODUCT_TYPE, APPLICATION_NAME, CUSTOMER) values (?, ?, ?, ?)", conn)
            cmd.Parameters.AddWithValue("@ID", appId)
            cmd.Parameters.AddWithValue("@MPT", "5")
            cmd.Parameters.AddWithValue("@NAME", app)
            cmd.Parameters.AddWithValue("@CUSTOMER", "CUST")
            cmd.ExecuteNonQuery()
            Dim ds As New PROGRAM_DS
            Dim pgm = AddProgram(ds, appId, 3, "PGM C")
            ProgramData.Insert(pgm, conn)

            ' The program is found by application name, customer, program ID 3 and program name.
            Assert.Equal(pgm.GUID, ProgramData.SelectProgAppGuid(app, "CUST", 3, "PGM C", conn))
            ' A freshly made GUID can never equal the stored one, so this must report a
            ' difference.
            Assert.True(ProgramData.GUIDIsDifferent(app, "CUST", 3, "PGM C", NewGuid(), conn))
            Assert.Equal(1, ProgramData.GetProgram(app, Nothing, 3, 2, conn).Tables(0).Rows.Count)
            Dim summary As New DataSet
            ProgramData.SelectProgramSummaryByGuid(pgm.GUID, summary, conn)
            ' The summary joins the application, so its name shows up in the SUMMARY table.
            Assert.Equal(app, summary.Tables("SUMMARY").Rows(0)("APPLICATION_NAME"))
        End Using
    End Sub

    <Fact>
    Public Sub ProgramData_GuidNotThere_DoesNotExist()
        Using conn = Open()
            ' A GUID made just now has never been inserted.
            Assert.False(ProgramData.DoesGUIDExist(NewGuid(), conn))
        End Using
    End Sub

    <Fact>
    Public Sub FieldData_InsertUpdateAndDescription_ReadBack()
        Using conn = Open()
            Dim name = NewName()
            Dim ds As New FIELDDEF_DS
            ds.ECM_FIELD_DEFINITION_TABLE.AddECM_FIELD_DEFINITION_TABLERow("5", name, "first", Now, "tester")
            Assert.Equal(1, FieldData.Insert(ds, conn))

            Dim all As New FIELDDEF_DS
            FieldData.SelectAll(all, conn)
            ' The name is unique, so Single finds exactly the new row, with the DEFINITION_ID the
            ' database gave it.
            Dim row = all.ECM_FIELD_DEFINITION_TABLE.Single(Function(d) d.DEFINITION_NAME = name)
            row.DEFINITION_NAME = name & "X"
            FieldData.Update(all.ECM_FIELD_DEFINITION_TABLE, conn)
            ' The rename goes through the adapter and the description through its own call by ID;
            ' the read by MPT "5" must show both changes.
            FieldData.UpdateDescription(row.DEFINITION_ID, "second", conn)

            Dim back As New FIELDDEF_DS
            FieldData.SelectByMPT(back, "5", conn)
            Dim stored = back.ECM_FIELD_DEFINITION_TABLE.FindByDEFINITION_ID(row.DEFINITION_ID)
            Assert.Equal(name & "X", stored.DEFINITION_NAME)
            Assert.Equal("second", stored.DESCRIPTION)
        End Using
    End Sub

    <Fact>
    Public Sub PgmFieldsData_ValuesByFieldName_ReadBack()
        Using conn = Open()
            ' The row shape that InsertByFieldNameAndMPT and InsertFieldDef read.
            Dim values As New DataTable("FIELD_VALUES")
            values.Columns.Add("GUID") : values.Columns.Add("MPT", GetType(Integer))
            values.Columns.Add("DEFINITION_ID", GetType(Integer)) : values.Columns.Add("FIELD_NAME") : values.Columns.Add("VALUE")
            values.Columns.Add("LAST_TESTEDIT_UPDATE_DATE", GetType(Date)) : values.Columns.Add("LAST_TESTEDIT_UPDATED_BY")
            Dim guid = NewGuid()
            ' A random DEFINITION_ID between 1,000,000 and 2,000,000,000 is unlikely to meet an
            ' existing one; InsertFieldDef runs first so the definition exists before its value.
            Dim known = values.Rows.Add(guid, 5, Rng.Next(1000000, 2000000000), NewName(), "10", Now, "tester")
            PgmFieldsData.InsertFieldDef(known, conn)
            Assert.Equal(1, PgmFieldsData.InsertByFieldNameAndMPT(known, conn))
            ' A name with no definition yet gets one (next ID) before its value.
            Dim unknown = values.Rows.Add(guid, 5, DBNull.Value, NewName(), "20", Now, "tester")
            Assert.Equal(1, PgmFieldsData.InsertByFieldNameAndMPT(unknown, conn))

            Dim all As New PROGRAM_FIELDS_DS
            PgmFieldsData.SelectAll(all, conn)
            ' Rows are found by the pair of GUID and definition ID.
            Dim stored = all.ECM_Program_Fields_Table.FindByGUIDDEFINITION_ID(guid, CInt(known("DEFINITION_ID")))
            stored.DEFINITION_VALUE = "11"
            PgmFieldsData.UpdateValue(stored, conn)
            Dim movedGuid = NewGuid()
            known("GUID") = movedGuid : known("VALUE") = "12"
            ' The old GUID is passed separately, because the row already carries the new GUID and
            ' value "12".
            Assert.Equal(1, PgmFieldsData.UpdateNewGuidByFieldNameAndMPT(guid, known, conn))

            Dim byGuid As New DataSet
            PgmFieldsData.SelectFieldsByGuid(guid, byGuid, conn)
            ' Once the known value has moved, only the unknown name's value "20" is left under the
            ' old GUID; Single fails if anything else remains.
            Assert.Equal("20", byGuid.Tables("PROGRAM_FIELDS").Rows.Cast(Of DataRow).Single()("DEFINITION_VALUE"))
            Dim back As New PROGRAM_FIELDS_DS
            PgmFieldsData.SelectAll(back, conn)
            Assert.Equal("12", back.ECM_Program_Fields_Table.FindByGUIDDEFINITION_ID(movedGuid, CInt(known("DEFINITION_ID"))).DEFINITION_VALUE)
        End Using
    End Sub

    <Fact>
    Public Sub MPTData_InsertAndUpdate_ReadBack()
        Using conn = Open()
            Dim all As New MPT_DS
            MPTData.SelectAll(all, conn)
            ' Range(10, 90) yields "10" to "99"; the first code not yet in the table is taken, and
            ' First throws if every one is taken.
            Dim code = Enumerable.Range(10, 90).Select(Function(i) CStr(i)).First(Function(c) all.ECM_MOTOR_PRODUCT_TYPE.FindByMOTOR_PRODUCT_TYPE(c) Is Nothing)
            Dim row = all.ECM_MOTOR_PRODUCT_TYPE.AddECM_MOTOR_PRODUCT_TYPERow(code, "Test motor", Now, "tester")
            ' MPTData reports success as a Boolean, where the other classes here return row
            ' counts.
            Assert.True(MPTData.Insert(row, conn))
            row.MOTOR_PRODUCT_NAME = "Renamed motor"
            Assert.True(MPTData.Update(row, conn))

            Dim back As New MPT_DS
            MPTData.SelectByMPTType(code, back, conn)
            Assert.Equal("Renamed motor", back.ECM_MOTOR_PRODUCT_TYPE.Single().MOTOR_PRODUCT_NAME)
        End Using
    End Sub

    <Fact>
    Public Sub ArchiveInfoData_InsertAndNewGuid_ReadBack()
        Using conn = Open()
            Dim ds As New ARCHIVE_INFO
            Dim row = ds.ECM_Program_Table_Archive_Info.NewECM_Program_Table_Archive_InfoRow()
            Dim oldGuid = NewGuid()
            row.GUID = oldGuid : row.FIELD_ID = 1 : row.FIELD_LABEL = "Label" : row.FIELD_TYPE = 2
            row.FIELD_VALUE_0 = "v0" : row.LAST_UPDATE_DATE = Now : row.LAST_UPDATED_BY = "tester"
            ds.ECM_Program_Table_Archive_Info.Rows.Add(row)
            ' The row is filled by hand and added to its table before Insert, which must affect
            ' one row.
            Assert.Equal(1, ArchiveInfoData.Insert(row, conn))
            row.GUID = NewGuid() : row.FIELD_VALUE_0 = "v1"
            ' The old GUID finds the stored row; the row itself carries the new GUID and the new
            ' value "v1".
            Assert.Equal(1, ArchiveInfoData.UpdateNewGUID(oldGuid, row, conn))

            Dim back As New ARCHIVE_INFO
            ArchiveInfoData.SelectByGUID(row.GUID, back, conn)
            Assert.Equal("v1", back.ECM_Program_Table_Archive_Info.Single().FIELD_VALUE_0)
        End Using
    End Sub

    <Fact>
    Public Sub DataAdapters_DeletedRow_IsDeletedByUpdate()
        Using conn = Open()
            Dim name = NewName()
            Dim defs As New FIELDDEF_DS
            defs.ECM_FIELD_DEFINITION_TABLE.AddECM_FIELD_DEFINITION_TABLERow("5", name, "gone", Now, "tester")
            FieldData.Insert(defs, conn)
            Dim allDefs As New FIELDDEF_DS
            FieldData.SelectAll(allDefs, conn)
            ' Delete only marks the row, and the adapter's Update then sends the delete command.
            allDefs.ECM_FIELD_DEFINITION_TABLE.Single(Function(d) d.DEFINITION_NAME = name).Delete()
            FieldData.Update(allDefs.ECM_FIELD_DEFINITION_TABLE, conn)
            Dim backDefs As New FIELDDEF_DS
            FieldData.SelectAll(backDefs, conn)
            Assert.DoesNotContain(backDefs.ECM_FIELD_DEFINITION_TABLE, Function(d) d.DEFINITION_NAME = name)

            Dim pgms As New PROGRAM_DS
            Dim pgm = AddProgram(pgms, 1, 4, "PGM D")
            ProgramData.Insert(pgm, conn)
            Dim back As New PROGRAM_DS
            ProgramData.SelectProgramByGuid(pgm.GUID, back, conn)
            back.ECM_PROGRAM_TABLE(0).Delete()
            ProgramData.Update(back.ECM_PROGRAM_TABLE, conn)
            Assert.False(ProgramData.DoesGUIDExist(pgm.GUID, conn))
        End Using
    End Sub

    <Fact>
    Public Sub PgmFieldsData_FirstDefinition_GetsIdOne()
        Using conn = Open()
            ' Everything runs inside one transaction that the Finally rolls back, so emptying the
            ' definition table does not outlast the test.
            Dim trans = conn.BeginTransaction()
            Try
                Dim clear As New OdbcCommand("delete from FAN.ECM_FIELD_DEFINITION_TABLE", conn, trans)
                clear.ExecuteNonQuery()
                Dim values As New DataTable("FIELD_VALUES")
                ' This table has no DEFINITION_ID column, unlike the one in the value test, so the
                ' name counts as new.
                values.Columns.Add("GUID") : values.Columns.Add("MPT", GetType(Integer)) : values.Columns.Add("FIELD_NAME") : values.Columns.Add("VALUE")
                values.Columns.Add("LAST_TESTEDIT_UPDATE_DATE", GetType(Date)) : values.Columns.Add("LAST_TESTEDIT_UPDATED_BY")
                Dim row = values.Rows.Add(NewGuid(), 5, NewName(), "30", Now, "tester")
                ' The transaction is passed on, so the insert sees the emptied table.
                Assert.Equal(1, PgmFieldsData.InsertByFieldNameAndMPT(row, conn, trans))

                Dim first As New OdbcCommand("select DEFINITION_ID from FAN.ECM_FIELD_DEFINITION_TABLE", conn, trans)
                ' With the table emptied, the new definition is its only row, and the expected ID
                ' is 1.
                Assert.Equal(1, CInt(first.ExecuteScalar()))
            Finally
                trans.Rollback()
            End Try
        End Using
    End Sub
End Class
