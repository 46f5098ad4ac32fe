' Models a named, serializable macro that owns a command collection and records who last edited it
' and when. A changed Name or Notes, or a DataChanged event from the commands, sets LastEdited to
' now and EditedBy to the current Windows user name; ID, MacroType and MotorProductType change
' without stamping. MacroCollection keeps macros in a list, gives each one a new GUID on Add and
' refuses a second macro with an existing name.
Imports System.Xml.Serialization
Imports System.Runtime.Serialization.Formatters.Binary

<Serializable()> _
Public Class Macro
    Implements ICloneable

    Private _Id As String
    Private _name As String
    Private _macroType As MacroTypes
    Private _notes As String
    Private _lastEdited As String = Now.ToString
    Private _editedBy As String
    ''' <summary>
    ''' Declared WithEvents so commands_DataChanged runs on its DataChanged event; assigning a new
    ''' collection through Commands moves that handler to the new instance.
    ''' </summary>
    Private WithEvents myCommands As New CommandCollection

    Public Sub New()
    End Sub

    Public Enum MacroTypes
        Protocol
        Meta
    End Enum

    Public Property ID() As String
        Get
            Return _Id
        End Get
        Set(ByVal Value As String)
            _Id = Value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            ' Only a real change stamps the edit; VB string comparison treats Nothing as equal to
            ' "", so going from unset to empty leaves LastEdited and EditedBy untouched.
            If Value <> _name Then
                Me.LastEdited = Now
                Me.EditedBy = Environment.UserName
            End If
            _name = Value
        End Set
    End Property
    <XmlElement(ElementName:="MacroType", Type:=GetType(Macro.MacroTypes))> _
    Public Property MacroType() As MacroTypes
        Get
            Return _macroType
        End Get
        Set(ByVal Value As MacroTypes)
            _macroType = Value
        End Set
    End Property
    Public Property Notes() As String
        Get
            Return _notes
        End Get
        Set(ByVal Value As String)
            If Value <> _notes Then
                Me.LastEdited = Now
                Me.EditedBy = Environment.UserName
            End If
            _notes = Value
        End Set
    End Property
    ''' <summary>
    ''' The date is kept as current-culture text, so reading it back drops fractions of a second and
    ''' relies on the same culture to parse it.
    ''' </summary>
    Public Property LastEdited() As Date
        Get
            Return Convert.ToDateTime(_lastEdited)
        End Get
        Set(ByVal Value As Date)
            _lastEdited = Value.ToString
        End Set
    End Property
    Public Property EditedBy() As String
        Get
            Return _editedBy
        End Get
        Set(ByVal Value As String)
            _editedBy = Value
        End Set
    End Property
    Public Property Commands() As CommandCollection
        Get
            Return myCommands
        End Get
        Set(ByVal Value As CommandCollection)
            myCommands = Value
        End Set
    End Property

    Private m_MotorProductType As String
    Public Property MotorProductType As String
        Get
            Return m_MotorProductType
        End Get
        Set(value As String)
            m_MotorProductType = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return Me._name
    End Function

    ''' <summary>
    ''' Deep copy by a binary round trip, so the commands are rebuilt too and every type in the
    ''' graph must be Serializable; the copy keeps the same ID.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim m As New IO.MemoryStream
        Dim b As New BinaryFormatter()
        b.Serialize(m, Me)

        m.Seek(0, IO.SeekOrigin.Begin)
        Dim c As Macro = CType(b.Deserialize(m), Macro)
        m.Close()
        Return c
    End Function

    Public Sub commands_DataChanged() Handles myCommands.DataChanged
        Me.LastEdited = Now
        Me.EditedBy = Environment.UserName
    End Sub
End Class

<Serializable()> _
Public Class MacroCollection
    Inherits CollectionBase

    Public Function Add(ByVal oMacro As Macro) As Integer
        ' A fresh GUID replaces any ID the macro already had, even one loaded from a file. It is
        ' assigned before the name check, so a rejected macro still ends up with a new ID.
        oMacro.ID = Guid.NewGuid.ToString
        If NameExists(oMacro.Name) Then
            Throw New ApplicationException("Macro Name already exists in collection.")
        End If
        Return MyBase.InnerList.Add(oMacro)
    End Function

    Public Sub Remove(ByVal oMacro As Macro)
        MyBase.InnerList.Remove(oMacro)
        RaiseEvent DataChanged()
    End Sub

    Public Function NameExists(ByVal name As String) As Boolean
        Dim bRet As Boolean
        ' Linear scan comparing names with =; the first match ends the loop, and an empty
        ' collection returns False.
        For Each tmp As Macro In Me.List
            If tmp.Name = name Then
                bRet = True
                Exit For
            End If
        Next
        Return bRet

    End Function

    <XmlElement("Macro")> _
    Public Default Property Item(ByVal index As Integer) As Macro
        Get
            Return DirectCast(MyBase.InnerList.Item(index), Macro)
        End Get
        Set(ByVal Value As Macro)
            RaiseEvent DataChanged()
            MyBase.InnerList.Item(index) = Value
        End Set
    End Property

    Public Event DataChanged()

End Class
