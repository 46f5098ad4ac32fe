Option Strict Off
Option Explicit On

'''<summary>
'''Represents a strongly typed in-memory cache of data.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0"),  _
 Global.System.Serializable(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.ComponentModel.ToolboxItem(true),  _
 Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedDataSetSchema"),  _
 Global.System.Xml.Serialization.XmlRootAttribute("PROGRAM_DS"),  _
 Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.DataSet")>  _
Public Class PROGRAM_DS
    Inherits Global.System.Data.DataSet
    
    Private tableECM_PROGRAM_TABLE As ECM_PROGRAM_TABLEDataTable
    
    Private _schemaSerializationMode As Global.System.Data.SchemaSerializationMode = Global.System.Data.SchemaSerializationMode.IncludeSchema
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub New()
        MyBase.New
        Me.BeginInit
        Me.InitClass
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler MyBase.Tables.CollectionChanged, schemaChangedHandler
        AddHandler MyBase.Relations.CollectionChanged, schemaChangedHandler
        Me.EndInit
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context, false)
        If (Me.IsBinarySerialized(info, context) = true) Then
            Me.InitVars(false)
            Dim schemaChangedHandler1 As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
            AddHandler Me.Tables.CollectionChanged, schemaChangedHandler1
            AddHandler Me.Relations.CollectionChanged, schemaChangedHandler1
            Return
        End If
        Dim strSchema As String = CType(info.GetValue("XmlSchema", GetType(String)),String)
        If (Me.DetermineSchemaSerializationMode(info, context) = Global.System.Data.SchemaSerializationMode.IncludeSchema) Then
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
            If (Not (ds.Tables("ECM_PROGRAM_TABLE")) Is Nothing) Then
                MyBase.Tables.Add(New ECM_PROGRAM_TABLEDataTable(ds.Tables("ECM_PROGRAM_TABLE")))
            End If
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
            Me.InitVars
        Else
            Me.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
        End If
        Me.GetSerializationData(info, context)
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler MyBase.Tables.CollectionChanged, schemaChangedHandler
        AddHandler Me.Relations.CollectionChanged, schemaChangedHandler
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property ECM_PROGRAM_TABLE() As ECM_PROGRAM_TABLEDataTable
        Get
            Return Me.tableECM_PROGRAM_TABLE
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.BrowsableAttribute(true),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible)>  _
    Public Overrides Property SchemaSerializationMode() As Global.System.Data.SchemaSerializationMode
        Get
            Return Me._schemaSerializationMode
        End Get
        Set
            Me._schemaSerializationMode = value
        End Set
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Shadows ReadOnly Property Tables() As Global.System.Data.DataTableCollection
        Get
            Return MyBase.Tables
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Shadows ReadOnly Property Relations() As Global.System.Data.DataRelationCollection
        Get
            Return MyBase.Relations
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Overrides Sub InitializeDerivedDataSet()
        Me.BeginInit
        Me.InitClass
        Me.EndInit
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As PROGRAM_DS = CType(MyBase.Clone,PROGRAM_DS)
        cln.InitVars
        cln.SchemaSerializationMode = Me.SchemaSerializationMode
        Return cln
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Overrides Function ShouldSerializeTables() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Overrides Function ShouldSerializeRelations() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Overrides Sub ReadXmlSerializable(ByVal reader As Global.System.Xml.XmlReader)
        If (Me.DetermineSchemaSerializationMode(reader) = Global.System.Data.SchemaSerializationMode.IncludeSchema) Then
            Me.Reset
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXml(reader)
            If (Not (ds.Tables("ECM_PROGRAM_TABLE")) Is Nothing) Then
                MyBase.Tables.Add(New ECM_PROGRAM_TABLEDataTable(ds.Tables("ECM_PROGRAM_TABLE")))
            End If
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
            Me.InitVars
        Else
            Me.ReadXml(reader)
            Me.InitVars
        End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Overrides Function GetSchemaSerializable() As Global.System.Xml.Schema.XmlSchema
        Dim stream As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
        Me.WriteXmlSchema(New Global.System.Xml.XmlTextWriter(stream, Nothing))
        stream.Position = 0
        Return Global.System.Xml.Schema.XmlSchema.Read(New Global.System.Xml.XmlTextReader(stream), Nothing)
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Overloads Sub InitVars()
        Me.InitVars(true)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Overloads Sub InitVars(ByVal initTable As Boolean)
        Me.tableECM_PROGRAM_TABLE = CType(MyBase.Tables("ECM_PROGRAM_TABLE"),ECM_PROGRAM_TABLEDataTable)
        If (initTable = true) Then
            If (Not (Me.tableECM_PROGRAM_TABLE) Is Nothing) Then
                Me.tableECM_PROGRAM_TABLE.InitVars
            End If
        End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Sub InitClass()
        Me.DataSetName = "PROGRAM_DS"
        Me.Prefix = ""
        Me.Namespace = "http://tempuri.org/PROGRAM_DS.xsd"
        Me.EnforceConstraints = true
        Me.SchemaSerializationMode = Global.System.Data.SchemaSerializationMode.IncludeSchema
        Me.tableECM_PROGRAM_TABLE = New ECM_PROGRAM_TABLEDataTable()
        MyBase.Tables.Add(Me.tableECM_PROGRAM_TABLE)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Function ShouldSerializeECM_PROGRAM_TABLE() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Sub SchemaChanged(ByVal sender As Object, ByVal e As Global.System.ComponentModel.CollectionChangeEventArgs)
        If (e.Action = Global.System.ComponentModel.CollectionChangeAction.Remove) Then
            Me.InitVars
        End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Shared Function GetTypedDataSetSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
        Dim ds As PROGRAM_DS = New PROGRAM_DS()
        Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType()
        Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence()
        Dim any As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
        any.Namespace = ds.Namespace
        sequence.Items.Add(any)
        type.Particle = sequence
        Dim dsSchema As Global.System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
        If xs.Contains(dsSchema.TargetNamespace) Then
            Dim s1 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
            Dim s2 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
            Try 
                Dim schema As Global.System.Xml.Schema.XmlSchema = Nothing
                dsSchema.Write(s1)
                Dim schemas As Global.System.Collections.IEnumerator = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator
                Do While schemas.MoveNext
                    schema = CType(schemas.Current,Global.System.Xml.Schema.XmlSchema)
                    s2.SetLength(0)
                    schema.Write(s2)
                    If (s1.Length = s2.Length) Then
                        s1.Position = 0
                        s2.Position = 0
                        
                        Do While ((s1.Position <> s1.Length)  _
                                    AndAlso (s1.ReadByte = s2.ReadByte))
                            
                            
                        Loop
                        If (s1.Position = s1.Length) Then
                            Return type
                        End If
                    End If
                    
                Loop
            Finally
                If (Not (s1) Is Nothing) Then
                    s1.Close
                End If
                If (Not (s2) Is Nothing) Then
                    s2.Close
                End If
            End Try
        End If
        xs.Add(dsSchema)
        Return type
    End Function
    
    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0"),  _
     Global.System.Serializable(),  _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")>  _
    Public Class ECM_PROGRAM_TABLEDataTable
        Inherits Global.System.Data.TypedTableBase(Of ECM_PROGRAM_TABLERow)
        
        Private columnGUID As Global.System.Data.DataColumn
        
        Private columnAPPLICATION_ID As Global.System.Data.DataColumn
        
        Private columnPROGRAM_ID As Global.System.Data.DataColumn
        
        Private columnPROGRAM_NAME As Global.System.Data.DataColumn
        
        Private columnSTATUS As Global.System.Data.DataColumn
        
        Private columnEDITED_BY As Global.System.Data.DataColumn
        
        Private columnLAST_EDITED As Global.System.Data.DataColumn
        
        Private columnPROGRAM_NOTE As Global.System.Data.DataColumn
        
        Private columnPROGRAM_HORSEPOWER As Global.System.Data.DataColumn
        
        Private columnPROGRAM_VOLTAGE As Global.System.Data.DataColumn
        
        Private columnLAST_TESTEDIT_UPDATE_DATE As Global.System.Data.DataColumn
        
        Private columnLAST_TESTEDIT_UPDATED_BY As Global.System.Data.DataColumn
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New()
            MyBase.New
            Me.TableName = "ECM_PROGRAM_TABLE"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property GUIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnGUID
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property APPLICATION_IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnAPPLICATION_ID
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property PROGRAM_IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPROGRAM_ID
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property PROGRAM_NAMEColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPROGRAM_NAME
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property STATUSColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSTATUS
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property EDITED_BYColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnEDITED_BY
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property LAST_EDITEDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLAST_EDITED
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property PROGRAM_NOTEColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPROGRAM_NOTE
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property PROGRAM_HORSEPOWERColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPROGRAM_HORSEPOWER
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property PROGRAM_VOLTAGEColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnPROGRAM_VOLTAGE
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property LAST_TESTEDIT_UPDATE_DATEColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLAST_TESTEDIT_UPDATE_DATE
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property LAST_TESTEDIT_UPDATED_BYColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLAST_TESTEDIT_UPDATED_BY
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Default ReadOnly Property Item(ByVal index As Integer) As ECM_PROGRAM_TABLERow
            Get
                Return CType(Me.Rows(index),ECM_PROGRAM_TABLERow)
            End Get
        End Property
        
        Public Event ECM_PROGRAM_TABLERowChanging As ECM_PROGRAM_TABLERowChangeEventHandler
        
        Public Event ECM_PROGRAM_TABLERowChanged As ECM_PROGRAM_TABLERowChangeEventHandler
        
        Public Event ECM_PROGRAM_TABLERowDeleting As ECM_PROGRAM_TABLERowChangeEventHandler
        
        Public Event ECM_PROGRAM_TABLERowDeleted As ECM_PROGRAM_TABLERowChangeEventHandler
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Sub AddECM_PROGRAM_TABLERow(ByVal row As ECM_PROGRAM_TABLERow)
            Me.Rows.Add(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Function AddECM_PROGRAM_TABLERow(ByVal GUID As String, ByVal APPLICATION_ID As Integer, ByVal PROGRAM_ID As Integer, ByVal PROGRAM_NAME As String, ByVal STATUS As String, ByVal EDITED_BY As String, ByVal LAST_EDITED As Date, ByVal PROGRAM_NOTE As String, ByVal PROGRAM_HORSEPOWER As String, ByVal PROGRAM_VOLTAGE As Integer, ByVal LAST_TESTEDIT_UPDATE_DATE As Date, ByVal LAST_TESTEDIT_UPDATED_BY As String) As ECM_PROGRAM_TABLERow
            Dim rowECM_PROGRAM_TABLERow As ECM_PROGRAM_TABLERow = CType(Me.NewRow,ECM_PROGRAM_TABLERow)
            Dim columnValuesArray() As Object = New Object() {GUID, APPLICATION_ID, PROGRAM_ID, PROGRAM_NAME, STATUS, EDITED_BY, LAST_EDITED, PROGRAM_NOTE, PROGRAM_HORSEPOWER, PROGRAM_VOLTAGE, LAST_TESTEDIT_UPDATE_DATE, LAST_TESTEDIT_UPDATED_BY}
            rowECM_PROGRAM_TABLERow.ItemArray = columnValuesArray
            Me.Rows.Add(rowECM_PROGRAM_TABLERow)
            Return rowECM_PROGRAM_TABLERow
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function FindByGUID(ByVal GUID As String) As ECM_PROGRAM_TABLERow
            Return CType(Me.Rows.Find(New Object() {GUID}),ECM_PROGRAM_TABLERow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As ECM_PROGRAM_TABLEDataTable = CType(MyBase.Clone,ECM_PROGRAM_TABLEDataTable)
            cln.InitVars
            Return cln
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New ECM_PROGRAM_TABLEDataTable()
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub InitVars()
            Me.columnGUID = MyBase.Columns("GUID")
            Me.columnAPPLICATION_ID = MyBase.Columns("APPLICATION_ID")
            Me.columnPROGRAM_ID = MyBase.Columns("PROGRAM_ID")
            Me.columnPROGRAM_NAME = MyBase.Columns("PROGRAM_NAME")
            Me.columnSTATUS = MyBase.Columns("STATUS")
            Me.columnEDITED_BY = MyBase.Columns("EDITED_BY")
            Me.columnLAST_EDITED = MyBase.Columns("LAST_EDITED")
            Me.columnPROGRAM_NOTE = MyBase.Columns("PROGRAM_NOTE")
            Me.columnPROGRAM_HORSEPOWER = MyBase.Columns("PROGRAM_HORSEPOWER")
            Me.columnPROGRAM_VOLTAGE = MyBase.Columns("PROGRAM_VOLTAGE")
            Me.columnLAST_TESTEDIT_UPDATE_DATE = MyBase.Columns("LAST_TESTEDIT_UPDATE_DATE")
            Me.columnLAST_TESTEDIT_UPDATED_BY = MyBase.Columns("LAST_TESTEDIT_UPDATED_BY")
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Private Sub InitClass()
            Me.columnGUID = New Global.System.Data.DataColumn("GUID", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnGUID)
            Me.columnAPPLICATION_ID = New Global.System.Data.DataColumn("APPLICATION_ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnAPPLICATION_ID)
            Me.columnPROGRAM_ID = New Global.System.Data.DataColumn("PROGRAM_ID", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPROGRAM_ID)
            Me.columnPROGRAM_NAME = New Global.System.Data.DataColumn("PROGRAM_NAME", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPROGRAM_NAME)
            Me.columnSTATUS = New Global.System.Data.DataColumn("STATUS", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSTATUS)
            Me.columnEDITED_BY = New Global.System.Data.DataColumn("EDITED_BY", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnEDITED_BY)
            Me.columnLAST_EDITED = New Global.System.Data.DataColumn("LAST_EDITED", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLAST_EDITED)
            Me.columnPROGRAM_NOTE = New Global.System.Data.DataColumn("PROGRAM_NOTE", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPROGRAM_NOTE)
            Me.columnPROGRAM_HORSEPOWER = New Global.System.Data.DataColumn("PROGRAM_HORSEPOWER", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPROGRAM_HORSEPOWER)
            Me.columnPROGRAM_VOLTAGE = New Global.System.Data.DataColumn("PROGRAM_VOLTAGE", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnPROGRAM_VOLTAGE)
            Me.columnLAST_TESTEDIT_UPDATE_DATE = New Global.System.Data.DataColumn("LAST_TESTEDIT_UPDATE_DATE", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLAST_TESTEDIT_UPDATE_DATE)
            Me.columnLAST_TESTEDIT_UPDATED_BY = New Global.System.Data.DataColumn("LAST_TESTEDIT_UPDATED_BY", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLAST_TESTEDIT_UPDATED_BY)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnGUID}, true))
            Me.columnGUID.AllowDBNull = false
            Me.columnGUID.Unique = true
            Me.columnGUID.MaxLength = 36
            Me.columnAPPLICATION_ID.AllowDBNull = false
            Me.columnPROGRAM_ID.AllowDBNull = false
            Me.columnPROGRAM_NAME.AllowDBNull = false
            Me.columnPROGRAM_NAME.MaxLength = 30
            Me.columnSTATUS.AllowDBNull = false
            Me.columnSTATUS.MaxLength = 9
            Me.columnEDITED_BY.AllowDBNull = false
            Me.columnEDITED_BY.MaxLength = 30
            Me.columnLAST_EDITED.AllowDBNull = false
            Me.columnPROGRAM_NOTE.MaxLength = 200
            Me.columnPROGRAM_HORSEPOWER.AllowDBNull = false
            Me.columnPROGRAM_HORSEPOWER.MaxLength = 24
            Me.columnPROGRAM_VOLTAGE.AllowDBNull = false
            Me.columnLAST_TESTEDIT_UPDATE_DATE.AllowDBNull = false
            Me.columnLAST_TESTEDIT_UPDATED_BY.AllowDBNull = false
            Me.columnLAST_TESTEDIT_UPDATED_BY.MaxLength = 30
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function NewECM_PROGRAM_TABLERow() As ECM_PROGRAM_TABLERow
            Return CType(Me.NewRow,ECM_PROGRAM_TABLERow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New ECM_PROGRAM_TABLERow(builder)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(ECM_PROGRAM_TABLERow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            If (Not (Me.ECM_PROGRAM_TABLERowChangedEvent) Is Nothing) Then
                RaiseEvent ECM_PROGRAM_TABLERowChanged(Me, New ECM_PROGRAM_TABLERowChangeEvent(CType(e.Row,ECM_PROGRAM_TABLERow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            If (Not (Me.ECM_PROGRAM_TABLERowChangingEvent) Is Nothing) Then
                RaiseEvent ECM_PROGRAM_TABLERowChanging(Me, New ECM_PROGRAM_TABLERowChangeEvent(CType(e.Row,ECM_PROGRAM_TABLERow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            If (Not (Me.ECM_PROGRAM_TABLERowDeletedEvent) Is Nothing) Then
                RaiseEvent ECM_PROGRAM_TABLERowDeleted(Me, New ECM_PROGRAM_TABLERowChangeEvent(CType(e.Row,ECM_PROGRAM_TABLERow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            If (Not (Me.ECM_PROGRAM_TABLERowDeletingEvent) Is Nothing) Then
                RaiseEvent ECM_PROGRAM_TABLERowDeleting(Me, New ECM_PROGRAM_TABLERowChangeEvent(CType(e.Row,ECM_PROGRAM_TABLERow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub RemoveECM_PROGRAM_TABLERow(ByVal row As ECM_PROGRAM_TABLERow)
            Me.Rows.Remove(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Shared Function GetTypedTableSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
            Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType()
            Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence()
            Dim ds As PROGRAM_DS = New PROGRAM_DS()
            Dim any1 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
            any1.Namespace = "http://www.w3.org/2001/XMLSchema"
            any1.MinOccurs = New Decimal(0)
            any1.MaxOccurs = Decimal.MaxValue
            any1.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any1)
            Dim any2 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
            any2.Namespace = "urn:schemas-microsoft-com:xml-diffgram-v1"
            any2.MinOccurs = New Decimal(1)
            any2.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any2)
            Dim attribute1 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute()
            attribute1.Name = "namespace"
            attribute1.FixedValue = ds.Namespace
            type.Attributes.Add(attribute1)
            Dim attribute2 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute()
            attribute2.Name = "tableTypeName"
            attribute2.FixedValue = "ECM_PROGRAM_TABLEDataTable"
            type.Attributes.Add(attribute2)
            type.Particle = sequence
            Dim dsSchema As Global.System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
            If xs.Contains(dsSchema.TargetNamespace) Then
                Dim s1 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
                Dim s2 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
                Try 
                    Dim schema As Global.System.Xml.Schema.XmlSchema = Nothing
                    dsSchema.Write(s1)
                    Dim schemas As Global.System.Collections.IEnumerator = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator
                    Do While schemas.MoveNext
                        schema = CType(schemas.Current,Global.System.Xml.Schema.XmlSchema)
                        s2.SetLength(0)
                        schema.Write(s2)
                        If (s1.Length = s2.Length) Then
                            s1.Position = 0
                            s2.Position = 0
                            
                            Do While ((s1.Position <> s1.Length)  _
                                        AndAlso (s1.ReadByte = s2.ReadByte))
                                
                                
                            Loop
                            If (s1.Position = s1.Length) Then
                                Return type
                            End If
                        End If
                        
                    Loop
                Finally
                    If (Not (s1) Is Nothing) Then
                        s1.Close
                    End If
                    If (Not (s2) Is Nothing) Then
                        s2.Close
                    End If
                End Try
            End If
            xs.Add(dsSchema)
            Return type
        End Function
    End Class
    
    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")>  _
    Public Class ECM_PROGRAM_TABLERow
        Inherits Global.System.Data.DataRow
        
        Private tableECM_PROGRAM_TABLE As ECM_PROGRAM_TABLEDataTable
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableECM_PROGRAM_TABLE = CType(Me.Table,ECM_PROGRAM_TABLEDataTable)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property GUID() As String
            Get
                Return CType(Me(Me.tableECM_PROGRAM_TABLE.GUIDColumn),String)
            End Get
            Set
                Me(Me.tableECM_PROGRAM_TABLE.GUIDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property APPLICATION_ID() As Integer
            Get
                Return CType(Me(Me.tableECM_PROGRAM_TABLE.APPLICATION_IDColumn),Integer)
            End Get
            Set
                Me(Me.tableECM_PROGRAM_TABLE.APPLICATION_IDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property PROGRAM_ID() As Integer
            Get
                Return CType(Me(Me.tableECM_PROGRAM_TABLE.PROGRAM_IDColumn),Integer)
            End Get
            Set
                Me(Me.tableECM_PROGRAM_TABLE.PROGRAM_IDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property PROGRAM_NAME() As String
            Get
                Return CType(Me(Me.tableECM_PROGRAM_TABLE.PROGRAM_NAMEColumn),String)
            End Get
            Set
                Me(Me.tableECM_PROGRAM_TABLE.PROGRAM_NAMEColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property STATUS() As String
            Get
                Return CType(Me(Me.tableECM_PROGRAM_TABLE.STATUSColumn),String)
            End Get
            Set
                Me(Me.tableECM_PROGRAM_TABLE.STATUSColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property EDITED_BY() As String
            Get
                Return CType(Me(Me.tableECM_PROGRAM_TABLE.EDITED_BYColumn),String)
            End Get
            Set
                Me(Me.tableECM_PROGRAM_TABLE.EDITED_BYColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property LAST_EDITED() As Date
            Get
                Return CType(Me(Me.tableECM_PROGRAM_TABLE.LAST_EDITEDColumn),Date)
            End Get
            Set
                Me(Me.tableECM_PROGRAM_TABLE.LAST_EDITEDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property PROGRAM_NOTE() As String
            Get
                Try 
                    Return CType(Me(Me.tableECM_PROGRAM_TABLE.PROGRAM_NOTEColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'PROGRAM_NOTE' in table 'ECM_PROGRAM_TABLE' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableECM_PROGRAM_TABLE.PROGRAM_NOTEColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property PROGRAM_HORSEPOWER() As String
            Get
                Return CType(Me(Me.tableECM_PROGRAM_TABLE.PROGRAM_HORSEPOWERColumn),String)
            End Get
            Set
                Me(Me.tableECM_PROGRAM_TABLE.PROGRAM_HORSEPOWERColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property PROGRAM_VOLTAGE() As Integer
            Get
                Return CType(Me(Me.tableECM_PROGRAM_TABLE.PROGRAM_VOLTAGEColumn),Integer)
            End Get
            Set
                Me(Me.tableECM_PROGRAM_TABLE.PROGRAM_VOLTAGEColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property LAST_TESTEDIT_UPDATE_DATE() As Date
            Get
                Return CType(Me(Me.tableECM_PROGRAM_TABLE.LAST_TESTEDIT_UPDATE_DATEColumn),Date)
            End Get
            Set
                Me(Me.tableECM_PROGRAM_TABLE.LAST_TESTEDIT_UPDATE_DATEColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property LAST_TESTEDIT_UPDATED_BY() As String
            Get
                Return CType(Me(Me.tableECM_PROGRAM_TABLE.LAST_TESTEDIT_UPDATED_BYColumn),String)
            End Get
            Set
                Me(Me.tableECM_PROGRAM_TABLE.LAST_TESTEDIT_UPDATED_BYColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsPROGRAM_NOTENull() As Boolean
            Return Me.IsNull(Me.tableECM_PROGRAM_TABLE.PROGRAM_NOTEColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetPROGRAM_NOTENull()
            Me(Me.tableECM_PROGRAM_TABLE.PROGRAM_NOTEColumn) = Global.System.Convert.DBNull
        End Sub
    End Class
    
    '''<summary>
    '''Row event argument class
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")>  _
    Public Class ECM_PROGRAM_TABLERowChangeEvent
        Inherits Global.System.EventArgs
        
        Private eventRow As ECM_PROGRAM_TABLERow
        
        Private eventAction As Global.System.Data.DataRowAction
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New(ByVal row As ECM_PROGRAM_TABLERow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property Row() As ECM_PROGRAM_TABLERow
            Get
                Return Me.eventRow
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class
    
    Public Delegate Sub ECM_PROGRAM_TABLERowChangeEventHandler(ByVal sender As Object, ByVal e As ECM_PROGRAM_TABLERowChangeEvent)
End Class
