Imports System.Xml.Serialization

'''****************************************************************************************************  
'''<summary>Argument</summary>  
''' 
'''Argument is a named value of a command.  Argument bytes take it by name, formula bytes use it as
'''a variable, and in Receive mode Formula recomputes it from the received bytes.  An Enumeration
'''argument names its values in ArgumentEnums.
<Serializable()> _
Public Class Argument

#Region "Variables"

    Private _name As String
    Private _value As String
    Private _formula As String
    Private _commandType As ArgumentTranslations
    Private _argumentEnums As New NamedValueCollection

#End Region

#Region "Constructors"

    Public Sub New()

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Enumeration for the translation of the argument's value
    ''' </summary>
    Public Enum ArgumentTranslations
        None
        Enumeration
    End Enum

    ''' <summary>
    ''' Property Name
    ''' </summary>
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set

    End Property

    ''' <summary>
    ''' Property Value
    ''' </summary>
    Public Property Value() As String
        Get
            Return _value
        End Get
        Set(ByVal Value As String)
            _value = Value
        End Set

    End Property

    ''' <summary>
    ''' Formula evaluated from the Byte variables of a received command
    ''' </summary>
    Public Property Formula() As String
        Get
            Return _formula
        End Get
        Set(ByVal Value As String)
            _formula = Value
        End Set

    End Property

    ''' <summary>
    ''' Property Command Type: how the value translates
    ''' </summary>
    <XmlElement(ElementName:="CommandType", Type:=GetType(Argument.ArgumentTranslations))> _
    Public Property CommandType() As ArgumentTranslations
        Get
            Return _commandType
        End Get
        Set(ByVal Value As ArgumentTranslations)
            _commandType = Value
        End Set

    End Property

    ''' <summary>
    ''' The named values of an Enumeration argument
    ''' </summary>
    Public Property ArgumentEnums() As NamedValueCollection
        Get
            Return _argumentEnums
        End Get
        Set(ByVal Value As NamedValueCollection)
            _argumentEnums = Value
        End Set

    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' GetUnfriendlyValue returns the value as it is sent: for an Enumeration argument whose
    ''' value is one of its names, the number of that name; otherwise the value itself.
    ''' </summary>
    Public Function GetUnfriendlyValue() As String

        If _commandType = ArgumentTranslations.Enumeration Then
            For Each nv As NamedValue In _argumentEnums
                If UCase(nv.Name) = UCase(_value) Then
                    Return nv.Value.ToString()
                End If
            Next
        End If

        Return _value

    End Function

#End Region

End Class

'''****************************************************************************************************  
'''<summary>ArgumentCollection</summary>  
''' 
'''ArgumentCollection contains a collection of Argument Objects.
<Serializable()> _
Public Class ArgumentCollection
    Inherits CollectionBase

#Region "Methods"

    ''' <summary>
    ''' add takes an Argument Object as an argument and adds it to the Collection
    ''' </summary>
    Public Function Add(ByVal oArgument As Argument) As Integer
        Return Me.InnerList.Add(oArgument)
    End Function

    ''' <summary>
    ''' access to specific Argument by index
    ''' </summary>
    <XmlElement("Argument")> _
    Default Public Property Item(ByVal index As Integer) As Argument

        Get
            Return CType(Me.InnerList(index), Argument)
        End Get

        Set(ByVal Value As Argument)
            Me.InnerList(index) = Value
        End Set

    End Property

#End Region

End Class
