' Holds a named group of macro items, stamps who last changed its name or notes and when, and
' keeps groups in a collection that rejects duplicate names. A Group owns a GroupItemsCollection
' that admits only Command and GroupMacroName objects. Group and GroupMacroName copy themselves
' deeply by running a BinaryFormatter round trip through a memory stream. GroupCollection's copy
' constructor uses that clone, so the copied collection shares no Group objects with its source.
' The Xml attributes name the collections' elements and declare the two item types for XML
' serialization.
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml.Serialization

<Serializable()> _
Public Class Group : Implements ICloneable

    Private _name As String
    Private _notes As String
    Private _lastEdited As String
    Private _editedBy As String

    ''' <summary>
    ''' Admits only Command and GroupMacroName items. Clone copies the items along with the group.
    ''' </summary>
    Private myItems As New GroupItemsCollection

    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            ' Stamps the edit time and user only when the value really changes. VB string = treats
            ' Nothing and "" as equal.
            If _name <> Value Then
                LastEdited = Now()
                EditedBy = Environment.UserName
            End If
            _name = Value
        End Set
    End Property


    Public Property Notes() As String
        Get
            Return _notes
        End Get
        Set(ByVal Value As String)
            If _notes <> Value Then
                LastEdited = Now()
                EditedBy = Environment.UserName
            End If
            _notes = Value
        End Set
    End Property

    Public Property LastEdited() As Date
        Get
            ' Stored as text through Date.ToString, so a read-back value has no fraction of a
            ' second.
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

    Public Property Items() As GroupItemsCollection
        Get
            Return myItems
        End Get
        Set(ByVal Value As GroupItemsCollection)
            myItems = Value
        End Set
    End Property


    Public Overrides Function ToString() As String
        Return _name
    End Function

    ''' <summary>
    ''' The BinaryFormatter round trip copies the whole object graph, items included. Any reachable
    ''' object that is not serializable makes Serialize throw.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' Make a copy of this Macro Group
        Dim MS As New MemoryStream()
        Dim BinF As New BinaryFormatter()
        BinF.Serialize(MS, Me)
        ' Rewinds so that Deserialize reads from the start of what was just written.
        MS.Seek(0, SeekOrigin.Begin)
        Dim ret As Group = DirectCast(BinF.Deserialize(MS), Group)
        MS.Close()

        Return ret
    End Function

    Sub New()
        ' Gives LastEdited a parseable value before any edit.
        _lastEdited = Now.ToString
    End Sub

End Class

<Serializable()> _
Public Class GroupCollection : Inherits CollectionBase

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal groups As GroupCollection)
        MyBase.New()
        ' A duplicate name in the source makes Add throw.
        For Each oGroup As Group In groups
            Me.Add(DirectCast(oGroup.Clone, Group))
        Next oGroup
    End Sub

    Public Function Add(ByVal oGroup As Group) As Integer
        ' Names are compared with =, so the match is case-sensitive under the default Option
        ' Compare Binary.
        If NameExists(oGroup.Name) Then
            Throw New ApplicationException("Group Name already exists in collection.")
        Else
            Return MyBase.InnerList.Add(oGroup)
        End If
    End Function

    Public Function NameExists(ByVal name As String) As Boolean
        For Each g As Group In List
            If g.Name = name Then Return True
        Next
        Return False
    End Function

    Public Sub Remove(ByVal oGroup As Group)
        ' Group does not override Equals, so only the same instance is removed. An unknown
        ' instance is ignored.
        MyBase.InnerList.Remove(oGroup)
    End Sub

    <XmlElement("Group")> _
    Public Default Property Item(ByVal index As Integer) As Group
        Get
            Return CType(MyBase.InnerList(index), Group)
        End Get
        Set(ByVal newValue As Group)
            ' Unlike Add, this replaces an entry without checking for a duplicate name.
            MyBase.InnerList(index) = newValue
        End Set
    End Property

End Class

<Serializable()> _
<XmlInclude(GetType(GroupMacroName))> _
<XmlInclude(GetType(Command))> _
Public Class GroupItemsCollection : Inherits CollectionBase

    Public Sub New()
        MyBase.New()
    End Sub

    Public Function Add(ByVal Obj As Object) As Integer
        ' Any other type throws. Remove ignores other types silently.
        If TypeOf Obj Is Command Or TypeOf Obj Is GroupMacroName Then
            Return MyBase.InnerList.Add(Obj)
        Else
            Throw New Exception("Attempt to add an invalid object type to GroupItemsCollection.")
        End If
    End Function

    Public Sub Remove(ByVal Obj As Object)
        If TypeOf Obj Is Command Or TypeOf Obj Is GroupMacroName Then
            MyBase.InnerList.Remove(Obj)
        End If
    End Sub

    <XmlElement("MacroNameOrCommand")> _
    Public Default Property Item(ByVal index As Integer) As Object
        Get
            If TypeOf (MyBase.InnerList(index)) Is GroupMacroName Then
                Return CType(MyBase.InnerList(index), GroupMacroName)
            ElseIf TypeOf (MyBase.InnerList(index)) Is Command Then
                Return CType(MyBase.InnerList(index), Command)
            Else
                Return ""
            End If
        End Get
        Set(ByVal newValue As Object)
            If Not (TypeOf (newValue) Is GroupMacroName) And Not (TypeOf (newValue) Is Command) Then
                Throw New Exception("Invalid object type added to GroupItemsCollection.")
            Else
                MyBase.InnerList(index) = newValue
            End If
        End Set
    End Property
    
End Class

<Serializable()> _
Public Class GroupMacroName : Implements ICloneable

    Private _name As String


    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return _name
    End Function

    ''' <summary>
    ''' Uses the same BinaryFormatter round trip as Group.Clone.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim MS As New MemoryStream()
        Dim BinF As New BinaryFormatter()
        BinF.Serialize(MS, Me)
        MS.Seek(0, SeekOrigin.Begin)
        Dim ret As GroupMacroName = DirectCast(BinF.Deserialize(MS), GroupMacroName)
        MS.Close()

        Return ret
    End Function

End Class
