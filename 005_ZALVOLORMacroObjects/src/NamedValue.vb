''' <summary>
''' Pairs a trimmed name with a Double value and keeps such pairs in a typed list. The Name setter
''' strips surrounding whitespace, so "  Gain " is stored as "Gain", and a Nothing name throws
''' NullReferenceException. The collection only casts and forwards to its inner list, so it accepts
''' duplicate names and Nothing entries.
''' </summary>
<Serializable()> _
Public Class NamedValue
    Private _name As String
    Private _value As Double

    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal update As String)
            _name = update.Trim
        End Set
    End Property
    Public Property Value() As Double
        Get
            Return _value
        End Get
        Set(ByVal update As Double)
            _value = update
        End Set
    End Property
End Class

<Serializable()> _
Public Class NamedValueCollection
    Inherits CollectionBase

    Public Function Add(ByVal oNamedValue As NamedValue) As Integer
        Return MyBase.InnerList.Add(oNamedValue)
    End Function

    Public Sub Remove(ByVal oNamedValue As NamedValue)
        MyBase.InnerList.Remove(oNamedValue)
    End Sub

    Public Default Property Item(ByVal index As Integer) As NamedValue
        Get
            Return DirectCast(MyBase.InnerList.Item(index), NamedValue)
        End Get
        Set(ByVal Value As NamedValue)
            MyBase.InnerList.Item(index) = Value
        End Set
    End Property
End Class
