Option Strict Off
Option Explicit On

'''<summary>
'''Represents a strongly typed in-memory cache of data.
'''</summary>
<Global.System.Serializable(),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0"),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.ComponentModel.ToolboxItem(true),  _
 Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedDataSetSchema"),  _
 Global.System.Xml.Serialization.XmlRootAttribute("ARCHIVE_INFO"),  _
 Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.DataSet")>  _
Public Class ARCHIVE_INFO
    Inherits Global.System.Data.DataSet
    
    Private tableECM_Program_Table_Archive_Info As ECM_Program_Table_Archive_InfoDataTable
    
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
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet
            ds.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
            If (Not (ds.Tables("ECM_Program_Table_Archive_Info")) Is Nothing) Then
                MyBase.Tables.Add(New ECM_Program_Table_Archive_InfoDataTable(ds.Tables("ECM_Program_Table_Archive_Info")))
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
    Public ReadOnly Property ECM_Program_Table_Archive_Info() As ECM_Program_Table_Archive_InfoDataTable
        Get
            Return Me.tableECM_Program_Table_Archive_Info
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
        Dim cln As ARCHIVE_INFO = CType(MyBase.Clone,ARCHIVE_INFO)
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
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet
            ds.ReadXml(reader)
            If (Not (ds.Tables("ECM_Program_Table_Archive_Info")) Is Nothing) Then
                MyBase.Tables.Add(New ECM_Program_Table_Archive_InfoDataTable(ds.Tables("ECM_Program_Table_Archive_Info")))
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
        Dim stream As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream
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
        Me.tableECM_Program_Table_Archive_Info = CType(MyBase.Tables("ECM_Program_Table_Archive_Info"),ECM_Program_Table_Archive_InfoDataTable)
        If (initTable = true) Then
            If (Not (Me.tableECM_Program_Table_Archive_Info) Is Nothing) Then
                Me.tableECM_Program_Table_Archive_Info.InitVars
            End If
        End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Sub InitClass()
        Me.DataSetName = "ARCHIVE_INFO"
        Me.Prefix = ""
        Me.Namespace = "http://tempuri.org/ARCHIVE_INFO.xsd"
        Me.EnforceConstraints = true
        Me.SchemaSerializationMode = Global.System.Data.SchemaSerializationMode.IncludeSchema
        Me.tableECM_Program_Table_Archive_Info = New ECM_Program_Table_Archive_InfoDataTable
        MyBase.Tables.Add(Me.tableECM_Program_Table_Archive_Info)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Function ShouldSerializeECM_Program_Table_Archive_Info() As Boolean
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
        Dim ds As ARCHIVE_INFO = New ARCHIVE_INFO
        Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType
        Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence
        Dim any As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny
        any.Namespace = ds.Namespace
        sequence.Items.Add(any)
        type.Particle = sequence
        Dim dsSchema As Global.System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
        If xs.Contains(dsSchema.TargetNamespace) Then
            Dim s1 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream
            Dim s2 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream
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
    
    Public Delegate Sub ECM_Program_Table_Archive_InfoRowChangeEventHandler(ByVal sender As Object, ByVal e As ECM_Program_Table_Archive_InfoRowChangeEvent)
    
    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0"),  _
     Global.System.Serializable(),  _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")>  _
    Public Class ECM_Program_Table_Archive_InfoDataTable
        Inherits Global.System.Data.TypedTableBase(Of ECM_Program_Table_Archive_InfoRow)
        
        Private columnGUID As Global.System.Data.DataColumn
        
        Private columnFIELD_ID As Global.System.Data.DataColumn
        
        Private columnFIELD_LABEL As Global.System.Data.DataColumn
        
        Private columnFIELD_TYPE As Global.System.Data.DataColumn
        
        Private columnFIELD_KEY As Global.System.Data.DataColumn
        
        Private columnFIELD_VALUE_0 As Global.System.Data.DataColumn
        
        Private columnFIELD_VALUE_1 As Global.System.Data.DataColumn
        
        Private columnFIELD_VALUE_2 As Global.System.Data.DataColumn
        
        Private columnFIELD_VALUE_3 As Global.System.Data.DataColumn
        
        Private columnFIELD_VALUE_4 As Global.System.Data.DataColumn
        
        Private columnFIELD_VALUE_5 As Global.System.Data.DataColumn
        
        Private columnFIELD_VALUE_6 As Global.System.Data.DataColumn
        
        Private columnFIELD_VALUE_7 As Global.System.Data.DataColumn
        
        Private columnFIELD_VALUE_8 As Global.System.Data.DataColumn
        
        Private columnFIELD_VALUE_9 As Global.System.Data.DataColumn
        
        Private columnFIELD_VALUE_10 As Global.System.Data.DataColumn
        
        Private columnFIELD_VALUE_11 As Global.System.Data.DataColumn
        
        Private columnFIELD_VALUE_12 As Global.System.Data.DataColumn
        
        Private columnFIELD_VALUE_13 As Global.System.Data.DataColumn
        
        Private columnFIELD_VALUE_14 As Global.System.Data.DataColumn
        
        Private columnFIELD_VALUE_15 As Global.System.Data.DataColumn
        
        Private columnLAST_UPDATE_DATE As Global.System.Data.DataColumn
        
        Private columnLAST_UPDATED_BY As Global.System.Data.DataColumn
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New()
            MyBase.New
            Me.TableName = "ECM_Program_Table_Archive_Info"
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
        Public ReadOnly Property FIELD_IDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFIELD_ID
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property FIELD_LABELColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFIELD_LABEL
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property FIELD_TYPEColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFIELD_TYPE
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property FIELD_KEYColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFIELD_KEY
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property FIELD_VALUE_0Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnFIELD_VALUE_0
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property FIELD_VALUE_1Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnFIELD_VALUE_1
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property FIELD_VALUE_2Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnFIELD_VALUE_2
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property FIELD_VALUE_3Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnFIELD_VALUE_3
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property FIELD_VALUE_4Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnFIELD_VALUE_4
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property FIELD_VALUE_5Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnFIELD_VALUE_5
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property FIELD_VALUE_6Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnFIELD_VALUE_6
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property FIELD_VALUE_7Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnFIELD_VALUE_7
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property FIELD_VALUE_8Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnFIELD_VALUE_8
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property FIELD_VALUE_9Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnFIELD_VALUE_9
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property FIELD_VALUE_10Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnFIELD_VALUE_10
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property FIELD_VALUE_11Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnFIELD_VALUE_11
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property FIELD_VALUE_12Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnFIELD_VALUE_12
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property FIELD_VALUE_13Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnFIELD_VALUE_13
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property FIELD_VALUE_14Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnFIELD_VALUE_14
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property FIELD_VALUE_15Column() As Global.System.Data.DataColumn
            Get
                Return Me.columnFIELD_VALUE_15
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property LAST_UPDATE_DATEColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLAST_UPDATE_DATE
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property LAST_UPDATED_BYColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLAST_UPDATED_BY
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
        Public Default ReadOnly Property Item(ByVal index As Integer) As ECM_Program_Table_Archive_InfoRow
            Get
                Return CType(Me.Rows(index),ECM_Program_Table_Archive_InfoRow)
            End Get
        End Property
        
        Public Event ECM_Program_Table_Archive_InfoRowChanging As ECM_Program_Table_Archive_InfoRowChangeEventHandler
        
        Public Event ECM_Program_Table_Archive_InfoRowChanged As ECM_Program_Table_Archive_InfoRowChangeEventHandler
        
        Public Event ECM_Program_Table_Archive_InfoRowDeleting As ECM_Program_Table_Archive_InfoRowChangeEventHandler
        
        Public Event ECM_Program_Table_Archive_InfoRowDeleted As ECM_Program_Table_Archive_InfoRowChangeEventHandler
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Sub AddECM_Program_Table_Archive_InfoRow(ByVal row As ECM_Program_Table_Archive_InfoRow)
            Me.Rows.Add(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Function AddECM_Program_Table_Archive_InfoRow( _
                    ByVal GUID As String,  _
                    ByVal FIELD_ID As Decimal,  _
                    ByVal FIELD_LABEL As String,  _
                    ByVal FIELD_TYPE As Decimal,  _
                    ByVal FIELD_KEY As String,  _
                    ByVal FIELD_VALUE_0 As String,  _
                    ByVal FIELD_VALUE_1 As String,  _
                    ByVal FIELD_VALUE_2 As String,  _
                    ByVal FIELD_VALUE_3 As String,  _
                    ByVal FIELD_VALUE_4 As String,  _
                    ByVal FIELD_VALUE_5 As String,  _
                    ByVal FIELD_VALUE_6 As String,  _
                    ByVal FIELD_VALUE_7 As String,  _
                    ByVal FIELD_VALUE_8 As String,  _
                    ByVal FIELD_VALUE_9 As String,  _
                    ByVal FIELD_VALUE_10 As String,  _
                    ByVal FIELD_VALUE_11 As String,  _
                    ByVal FIELD_VALUE_12 As String,  _
                    ByVal FIELD_VALUE_13 As String,  _
                    ByVal FIELD_VALUE_14 As String,  _
                    ByVal FIELD_VALUE_15 As String,  _
                    ByVal LAST_UPDATE_DATE As Date,  _
                    ByVal LAST_UPDATED_BY As String) As ECM_Program_Table_Archive_InfoRow
            Dim rowECM_Program_Table_Archive_InfoRow As ECM_Program_Table_Archive_InfoRow = CType(Me.NewRow,ECM_Program_Table_Archive_InfoRow)
            Dim columnValuesArray() As Object = New Object() {GUID, FIELD_ID, FIELD_LABEL, FIELD_TYPE, FIELD_KEY, FIELD_VALUE_0, FIELD_VALUE_1, FIELD_VALUE_2, FIELD_VALUE_3, FIELD_VALUE_4, FIELD_VALUE_5, FIELD_VALUE_6, FIELD_VALUE_7, FIELD_VALUE_8, FIELD_VALUE_9, FIELD_VALUE_10, FIELD_VALUE_11, FIELD_VALUE_12, FIELD_VALUE_13, FIELD_VALUE_14, FIELD_VALUE_15, LAST_UPDATE_DATE, LAST_UPDATED_BY}
            rowECM_Program_Table_Archive_InfoRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowECM_Program_Table_Archive_InfoRow)
            Return rowECM_Program_Table_Archive_InfoRow
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function FindByGUIDFIELD_ID(ByVal GUID As String, ByVal FIELD_ID As Decimal) As ECM_Program_Table_Archive_InfoRow
            Return CType(Me.Rows.Find(New Object() {GUID, FIELD_ID}),ECM_Program_Table_Archive_InfoRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As ECM_Program_Table_Archive_InfoDataTable = CType(MyBase.Clone,ECM_Program_Table_Archive_InfoDataTable)
            cln.InitVars
            Return cln
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New ECM_Program_Table_Archive_InfoDataTable
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub InitVars()
            Me.columnGUID = MyBase.Columns("GUID")
            Me.columnFIELD_ID = MyBase.Columns("FIELD_ID")
            Me.columnFIELD_LABEL = MyBase.Columns("FIELD_LABEL")
            Me.columnFIELD_TYPE = MyBase.Columns("FIELD_TYPE")
            Me.columnFIELD_KEY = MyBase.Columns("FIELD_KEY")
            Me.columnFIELD_VALUE_0 = MyBase.Columns("FIELD_VALUE_0")
            Me.columnFIELD_VALUE_1 = MyBase.Columns("FIELD_VALUE_1")
            Me.columnFIELD_VALUE_2 = MyBase.Columns("FIELD_VALUE_2")
            Me.columnFIELD_VALUE_3 = MyBase.Columns("FIELD_VALUE_3")
            Me.columnFIELD_VALUE_4 = MyBase.Columns("FIELD_VALUE_4")
            Me.columnFIELD_VALUE_5 = MyBase.Columns("FIELD_VALUE_5")
            Me.columnFIELD_VALUE_6 = MyBase.Columns("FIELD_VALUE_6")
            Me.columnFIELD_VALUE_7 = MyBase.Columns("FIELD_VALUE_7")
            Me.columnFIELD_VALUE_8 = MyBase.Columns("FIELD_VALUE_8")
            Me.columnFIELD_VALUE_9 = MyBase.Columns("FIELD_VALUE_9")
            Me.columnFIELD_VALUE_10 = MyBase.Columns("FIELD_VALUE_10")
            Me.columnFIELD_VALUE_11 = MyBase.Columns("FIELD_VALUE_11")
            Me.columnFIELD_VALUE_12 = MyBase.Columns("FIELD_VALUE_12")
            Me.columnFIELD_VALUE_13 = MyBase.Columns("FIELD_VALUE_13")
            Me.columnFIELD_VALUE_14 = MyBase.Columns("FIELD_VALUE_14")
            Me.columnFIELD_VALUE_15 = MyBase.Columns("FIELD_VALUE_15")
            Me.columnLAST_UPDATE_DATE = MyBase.Columns("LAST_UPDATE_DATE")
            Me.columnLAST_UPDATED_BY = MyBase.Columns("LAST_UPDATED_BY")
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Private Sub InitClass()
            Me.columnGUID = New Global.System.Data.DataColumn("GUID", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnGUID)
            Me.columnFIELD_ID = New Global.System.Data.DataColumn("FIELD_ID", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFIELD_ID)
            Me.columnFIELD_LABEL = New Global.System.Data.DataColumn("FIELD_LABEL", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFIELD_LABEL)
            Me.columnFIELD_TYPE = New Global.System.Data.DataColumn("FIELD_TYPE", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFIELD_TYPE)
            Me.columnFIELD_KEY = New Global.System.Data.DataColumn("FIELD_KEY", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFIELD_KEY)
            Me.columnFIELD_VALUE_0 = New Global.System.Data.DataColumn("FIELD_VALUE_0", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFIELD_VALUE_0)
            Me.columnFIELD_VALUE_1 = New Global.System.Data.DataColumn("FIELD_VALUE_1", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFIELD_VALUE_1)
            Me.columnFIELD_VALUE_2 = New Global.System.Data.DataColumn("FIELD_VALUE_2", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFIELD_VALUE_2)
            Me.columnFIELD_VALUE_3 = New Global.System.Data.DataColumn("FIELD_VALUE_3", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFIELD_VALUE_3)
            Me.columnFIELD_VALUE_4 = New Global.System.Data.DataColumn("FIELD_VALUE_4", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFIELD_VALUE_4)
            Me.columnFIELD_VALUE_5 = New Global.System.Data.DataColumn("FIELD_VALUE_5", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFIELD_VALUE_5)
            Me.columnFIELD_VALUE_6 = New Global.System.Data.DataColumn("FIELD_VALUE_6", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFIELD_VALUE_6)
            Me.columnFIELD_VALUE_7 = New Global.System.Data.DataColumn("FIELD_VALUE_7", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFIELD_VALUE_7)
            Me.columnFIELD_VALUE_8 = New Global.System.Data.DataColumn("FIELD_VALUE_8", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFIELD_VALUE_8)
            Me.columnFIELD_VALUE_9 = New Global.System.Data.DataColumn("FIELD_VALUE_9", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFIELD_VALUE_9)
            Me.columnFIELD_VALUE_10 = New Global.System.Data.DataColumn("FIELD_VALUE_10", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFIELD_VALUE_10)
            Me.columnFIELD_VALUE_11 = New Global.System.Data.DataColumn("FIELD_VALUE_11", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFIELD_VALUE_11)
            Me.columnFIELD_VALUE_12 = New Global.System.Data.DataColumn("FIELD_VALUE_12", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFIELD_VALUE_12)
            Me.columnFIELD_VALUE_13 = New Global.System.Data.DataColumn("FIELD_VALUE_13", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFIELD_VALUE_13)
            Me.columnFIELD_VALUE_14 = New Global.System.Data.DataColumn("FIELD_VALUE_14", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFIELD_VALUE_14)
            Me.columnFIELD_VALUE_15 = New Global.System.Data.DataColumn("FIELD_VALUE_15", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFIELD_VALUE_15)
            Me.columnLAST_UPDATE_DATE = New Global.System.Data.DataColumn("LAST_UPDATE_DATE", GetType(Date), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLAST_UPDATE_DATE)
            Me.columnLAST_UPDATED_BY = New Global.System.Data.DataColumn("LAST_UPDATED_BY", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLAST_UPDATED_BY)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnGUID, Me.columnFIELD_ID}, true))
            Me.columnGUID.AllowDBNull = false
            Me.columnGUID.MaxLength = 36
            Me.columnFIELD_ID.AllowDBNull = false
            Me.columnFIELD_LABEL.AllowDBNull = false
            Me.columnFIELD_LABEL.MaxLength = 30
            Me.columnFIELD_TYPE.AllowDBNull = false
            Me.columnFIELD_VALUE_0.MaxLength = 6
            Me.columnFIELD_VALUE_1.MaxLength = 6
            Me.columnFIELD_VALUE_2.MaxLength = 6
            Me.columnFIELD_VALUE_3.MaxLength = 6
            Me.columnFIELD_VALUE_4.MaxLength = 6
            Me.columnFIELD_VALUE_5.MaxLength = 6
            Me.columnFIELD_VALUE_6.MaxLength = 6
            Me.columnFIELD_VALUE_7.MaxLength = 6
            Me.columnFIELD_VALUE_8.MaxLength = 6
            Me.columnFIELD_VALUE_9.MaxLength = 6
            Me.columnFIELD_VALUE_10.MaxLength = 6
            Me.columnFIELD_VALUE_11.MaxLength = 6
            Me.columnFIELD_VALUE_12.MaxLength = 6
            Me.columnFIELD_VALUE_13.MaxLength = 6
            Me.columnFIELD_VALUE_14.MaxLength = 6
            Me.columnFIELD_VALUE_15.MaxLength = 6
            Me.columnLAST_UPDATED_BY.MaxLength = 30
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function NewECM_Program_Table_Archive_InfoRow() As ECM_Program_Table_Archive_InfoRow
            Return CType(Me.NewRow,ECM_Program_Table_Archive_InfoRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New ECM_Program_Table_Archive_InfoRow(builder)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(ECM_Program_Table_Archive_InfoRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            If (Not (Me.ECM_Program_Table_Archive_InfoRowChangedEvent) Is Nothing) Then
                RaiseEvent ECM_Program_Table_Archive_InfoRowChanged(Me, New ECM_Program_Table_Archive_InfoRowChangeEvent(CType(e.Row,ECM_Program_Table_Archive_InfoRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            If (Not (Me.ECM_Program_Table_Archive_InfoRowChangingEvent) Is Nothing) Then
                RaiseEvent ECM_Program_Table_Archive_InfoRowChanging(Me, New ECM_Program_Table_Archive_InfoRowChangeEvent(CType(e.Row,ECM_Program_Table_Archive_InfoRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            If (Not (Me.ECM_Program_Table_Archive_InfoRowDeletedEvent) Is Nothing) Then
                RaiseEvent ECM_Program_Table_Archive_InfoRowDeleted(Me, New ECM_Program_Table_Archive_InfoRowChangeEvent(CType(e.Row,ECM_Program_Table_Archive_InfoRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            If (Not (Me.ECM_Program_Table_Archive_InfoRowDeletingEvent) Is Nothing) Then
                RaiseEvent ECM_Program_Table_Archive_InfoRowDeleting(Me, New ECM_Program_Table_Archive_InfoRowChangeEvent(CType(e.Row,ECM_Program_Table_Archive_InfoRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub RemoveECM_Program_Table_Archive_InfoRow(ByVal row As ECM_Program_Table_Archive_InfoRow)
            Me.Rows.Remove(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Shared Function GetTypedTableSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
            Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType
            Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence
            Dim ds As ARCHIVE_INFO = New ARCHIVE_INFO
            Dim any1 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny
            any1.Namespace = "http://www.w3.org/2001/XMLSchema"
            any1.MinOccurs = New Decimal(0)
            any1.MaxOccurs = Decimal.MaxValue
            any1.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any1)
            Dim any2 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny
            any2.Namespace = "urn:schemas-microsoft-com:xml-diffgram-v1"
            any2.MinOccurs = New Decimal(1)
            any2.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any2)
            Dim attribute1 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute
            attribute1.Name = "namespace"
            attribute1.FixedValue = ds.Namespace
            type.Attributes.Add(attribute1)
            Dim attribute2 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute
            attribute2.Name = "tableTypeName"
            attribute2.FixedValue = "ECM_Program_Table_Archive_InfoDataTable"
            type.Attributes.Add(attribute2)
            type.Particle = sequence
            Dim dsSchema As Global.System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
            If xs.Contains(dsSchema.TargetNamespace) Then
                Dim s1 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream
                Dim s2 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream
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
    Public Class ECM_Program_Table_Archive_InfoRow
        Inherits Global.System.Data.DataRow
        
        Private tableECM_Program_Table_Archive_Info As ECM_Program_Table_Archive_InfoDataTable
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableECM_Program_Table_Archive_Info = CType(Me.Table,ECM_Program_Table_Archive_InfoDataTable)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property GUID() As String
            Get
                Return CType(Me(Me.tableECM_Program_Table_Archive_Info.GUIDColumn),String)
            End Get
            Set
                Me(Me.tableECM_Program_Table_Archive_Info.GUIDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property FIELD_ID() As Decimal
            Get
                Return CType(Me(Me.tableECM_Program_Table_Archive_Info.FIELD_IDColumn),Decimal)
            End Get
            Set
                Me(Me.tableECM_Program_Table_Archive_Info.FIELD_IDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property FIELD_LABEL() As String
            Get
                Return CType(Me(Me.tableECM_Program_Table_Archive_Info.FIELD_LABELColumn),String)
            End Get
            Set
                Me(Me.tableECM_Program_Table_Archive_Info.FIELD_LABELColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property FIELD_TYPE() As Decimal
            Get
                Return CType(Me(Me.tableECM_Program_Table_Archive_Info.FIELD_TYPEColumn),Decimal)
            End Get
            Set
                Me(Me.tableECM_Program_Table_Archive_Info.FIELD_TYPEColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property FIELD_KEY() As String
            Get
                Try 
                    Return CType(Me(Me.tableECM_Program_Table_Archive_Info.FIELD_KEYColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FIELD_KEY' in table 'ECM_Program_Table_Archive_Info' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableECM_Program_Table_Archive_Info.FIELD_KEYColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property FIELD_VALUE_0() As String
            Get
                Try 
                    Return CType(Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_0Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FIELD_VALUE_0' in table 'ECM_Program_Table_Archive_Info' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_0Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property FIELD_VALUE_1() As String
            Get
                Try 
                    Return CType(Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_1Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FIELD_VALUE_1' in table 'ECM_Program_Table_Archive_Info' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_1Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property FIELD_VALUE_2() As String
            Get
                Try 
                    Return CType(Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_2Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FIELD_VALUE_2' in table 'ECM_Program_Table_Archive_Info' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_2Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property FIELD_VALUE_3() As String
            Get
                Try 
                    Return CType(Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_3Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FIELD_VALUE_3' in table 'ECM_Program_Table_Archive_Info' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_3Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property FIELD_VALUE_4() As String
            Get
                Try 
                    Return CType(Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_4Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FIELD_VALUE_4' in table 'ECM_Program_Table_Archive_Info' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_4Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property FIELD_VALUE_5() As String
            Get
                Try 
                    Return CType(Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_5Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FIELD_VALUE_5' in table 'ECM_Program_Table_Archive_Info' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_5Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property FIELD_VALUE_6() As String
            Get
                Try 
                    Return CType(Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_6Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FIELD_VALUE_6' in table 'ECM_Program_Table_Archive_Info' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_6Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property FIELD_VALUE_7() As String
            Get
                Try 
                    Return CType(Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_7Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FIELD_VALUE_7' in table 'ECM_Program_Table_Archive_Info' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_7Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property FIELD_VALUE_8() As String
            Get
                Try 
                    Return CType(Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_8Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FIELD_VALUE_8' in table 'ECM_Program_Table_Archive_Info' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_8Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property FIELD_VALUE_9() As String
            Get
                Try 
                    Return CType(Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_9Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FIELD_VALUE_9' in table 'ECM_Program_Table_Archive_Info' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_9Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property FIELD_VALUE_10() As String
            Get
                Try 
                    Return CType(Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_10Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FIELD_VALUE_10' in table 'ECM_Program_Table_Archive_Info' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_10Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property FIELD_VALUE_11() As String
            Get
                Try 
                    Return CType(Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_11Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FIELD_VALUE_11' in table 'ECM_Program_Table_Archive_Info' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_11Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property FIELD_VALUE_12() As String
            Get
                Try 
                    Return CType(Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_12Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FIELD_VALUE_12' in table 'ECM_Program_Table_Archive_Info' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_12Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property FIELD_VALUE_13() As String
            Get
                Try 
                    Return CType(Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_13Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FIELD_VALUE_13' in table 'ECM_Program_Table_Archive_Info' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_13Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property FIELD_VALUE_14() As String
            Get
                Try 
                    Return CType(Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_14Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FIELD_VALUE_14' in table 'ECM_Program_Table_Archive_Info' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_14Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property FIELD_VALUE_15() As String
            Get
                Try 
                    Return CType(Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_15Column),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'FIELD_VALUE_15' in table 'ECM_Program_Table_Archive_Info' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_15Column) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property LAST_UPDATE_DATE() As Date
            Get
                Try 
                    Return CType(Me(Me.tableECM_Program_Table_Archive_Info.LAST_UPDATE_DATEColumn),Date)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'LAST_UPDATE_DATE' in table 'ECM_Program_Table_Archive_Info' is "& _ 
                            "DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableECM_Program_Table_Archive_Info.LAST_UPDATE_DATEColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property LAST_UPDATED_BY() As String
            Get
                Try 
                    Return CType(Me(Me.tableECM_Program_Table_Archive_Info.LAST_UPDATED_BYColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'LAST_UPDATED_BY' in table 'ECM_Program_Table_Archive_Info' is "& _ 
                            "DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableECM_Program_Table_Archive_Info.LAST_UPDATED_BYColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsFIELD_KEYNull() As Boolean
            Return Me.IsNull(Me.tableECM_Program_Table_Archive_Info.FIELD_KEYColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetFIELD_KEYNull()
            Me(Me.tableECM_Program_Table_Archive_Info.FIELD_KEYColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsFIELD_VALUE_0Null() As Boolean
            Return Me.IsNull(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_0Column)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetFIELD_VALUE_0Null()
            Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_0Column) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsFIELD_VALUE_1Null() As Boolean
            Return Me.IsNull(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_1Column)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetFIELD_VALUE_1Null()
            Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_1Column) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsFIELD_VALUE_2Null() As Boolean
            Return Me.IsNull(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_2Column)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetFIELD_VALUE_2Null()
            Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_2Column) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsFIELD_VALUE_3Null() As Boolean
            Return Me.IsNull(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_3Column)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetFIELD_VALUE_3Null()
            Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_3Column) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsFIELD_VALUE_4Null() As Boolean
            Return Me.IsNull(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_4Column)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetFIELD_VALUE_4Null()
            Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_4Column) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsFIELD_VALUE_5Null() As Boolean
            Return Me.IsNull(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_5Column)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetFIELD_VALUE_5Null()
            Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_5Column) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsFIELD_VALUE_6Null() As Boolean
            Return Me.IsNull(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_6Column)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetFIELD_VALUE_6Null()
            Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_6Column) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsFIELD_VALUE_7Null() As Boolean
            Return Me.IsNull(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_7Column)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetFIELD_VALUE_7Null()
            Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_7Column) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsFIELD_VALUE_8Null() As Boolean
            Return Me.IsNull(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_8Column)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetFIELD_VALUE_8Null()
            Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_8Column) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsFIELD_VALUE_9Null() As Boolean
            Return Me.IsNull(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_9Column)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetFIELD_VALUE_9Null()
            Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_9Column) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsFIELD_VALUE_10Null() As Boolean
            Return Me.IsNull(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_10Column)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetFIELD_VALUE_10Null()
            Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_10Column) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsFIELD_VALUE_11Null() As Boolean
            Return Me.IsNull(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_11Column)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetFIELD_VALUE_11Null()
            Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_11Column) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsFIELD_VALUE_12Null() As Boolean
            Return Me.IsNull(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_12Column)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetFIELD_VALUE_12Null()
            Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_12Column) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsFIELD_VALUE_13Null() As Boolean
            Return Me.IsNull(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_13Column)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetFIELD_VALUE_13Null()
            Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_13Column) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsFIELD_VALUE_14Null() As Boolean
            Return Me.IsNull(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_14Column)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetFIELD_VALUE_14Null()
            Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_14Column) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsFIELD_VALUE_15Null() As Boolean
            Return Me.IsNull(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_15Column)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetFIELD_VALUE_15Null()
            Me(Me.tableECM_Program_Table_Archive_Info.FIELD_VALUE_15Column) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsLAST_UPDATE_DATENull() As Boolean
            Return Me.IsNull(Me.tableECM_Program_Table_Archive_Info.LAST_UPDATE_DATEColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetLAST_UPDATE_DATENull()
            Me(Me.tableECM_Program_Table_Archive_Info.LAST_UPDATE_DATEColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsLAST_UPDATED_BYNull() As Boolean
            Return Me.IsNull(Me.tableECM_Program_Table_Archive_Info.LAST_UPDATED_BYColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetLAST_UPDATED_BYNull()
            Me(Me.tableECM_Program_Table_Archive_Info.LAST_UPDATED_BYColumn) = Global.System.Convert.DBNull
        End Sub
    End Class
    
    '''<summary>
    '''Row event argument class
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")>  _
    Public Class ECM_Program_Table_Archive_InfoRowChangeEvent
        Inherits Global.System.EventArgs
        
        Private eventRow As ECM_Program_Table_Archive_InfoRow
        
        Private eventAction As Global.System.Data.DataRowAction
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New(ByVal row As ECM_Program_Table_Archive_InfoRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property Row() As ECM_Program_Table_Archive_InfoRow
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
End Class
