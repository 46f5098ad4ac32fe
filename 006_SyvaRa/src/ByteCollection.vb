''' <summary>
''' Typed list of bytes over CollectionBase's inner list. Remove and the indexer setter raise
''' DataChanged before the change is applied, Remove even when the byte is absent. Add raises
''' nothing.
''' </summary>
Public Class ByteCollection
    Inherits CollectionBase

    Public Event DataChanged()

    Public Sub New()

    End Sub

    Public Function Add(ByVal oByte As Byte) As Integer
        Return InnerList.Add(oByte)
    End Function

    Public Sub Remove(ByVal oByte As Byte)
        RaiseEvent DataChanged()
        InnerList.Remove(oByte)
    End Sub

    Default Public Property Item(ByVal index As Integer) As Byte
        Get
            Return CType(InnerList.Item(index), Byte)
        End Get
        Set(ByVal value As Byte)
            RaiseEvent DataChanged()
            InnerList.Item(index) = value
        End Set
    End Property


End Class
