Imports System.Xml.Serialization

'''****************************************************************************************************  
'''<summary>ByteDefinition</summary>  
''' 
'''ByteDefinition tells what one byte of a command holds and at which position it stands.  Value
'''holds the constant, the argument name or the formula, according to ByteType.
<Serializable()> _
Public Class ByteDefinition

#Region "Variables"

    Private _byteType As ByteTypes
    Private _position As Integer
    Private _value As String

#End Region

#Region "Constructors"

    Public Sub New()

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Enumeration for ByteType
    ''' </summary>
    Public Enum ByteTypes
        Constant
        Argument
        Formula
        Ignore
        ReceiveValue
        CheckSumV1Low
        CheckSumV1High
        CheckSumFletcherLow
        CheckSumFletcherHigh
    End Enum

    ''' <summary>
    ''' Property Byte Type
    ''' </summary>
    <XmlElement(ElementName:="ByteType", Type:=GetType(ByteDefinition.ByteTypes))> _
    Public Property ByteType() As ByteTypes
        Get
            Return _byteType
        End Get
        Set(ByVal Value As ByteTypes)
            _byteType = Value
        End Set

    End Property

    ''' <summary>
    ''' Position of the byte in the command, 0 to Length - 1
    ''' </summary>
    Public Property Position() As Integer
        Get
            Return _position
        End Get
        Set(ByVal Value As Integer)
            _position = Value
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

#End Region

End Class

'''****************************************************************************************************  
'''<summary>ByteDefinitionCollection</summary>  
''' 
'''ByteDefinitionCollection contains a collection of ByteDefinition Objects.
<Serializable()> _
Public Class ByteDefinitionCollection
    Inherits CollectionBase

#Region "Methods"

    ''' <summary>
    ''' add takes a ByteDefinition Object as an argument and adds it to the Collection
    ''' </summary>
    Public Function Add(ByVal oByteDefinition As ByteDefinition) As Integer
        Return Me.InnerList.Add(oByteDefinition)
    End Function

    ''' <summary>
    ''' access to specific ByteDefinition by index
    ''' </summary>
    <XmlElement("ByteDefinition")> _
    Default Public Property Item(ByVal index As Integer) As ByteDefinition

        Get
            Return CType(Me.InnerList(index), ByteDefinition)
        End Get

        Set(ByVal Value As ByteDefinition)
            Me.InnerList(index) = Value
        End Set

    End Property

#End Region

End Class
