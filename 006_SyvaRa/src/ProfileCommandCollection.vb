''' <summary>
''' Typed list of profile commands. DataChanged fires on Remove and on an Item Set, but Add raises
''' no event.
''' </summary>
Public Class ProfileCommandCollection
    Inherits System.Collections.CollectionBase

#Region " Notification Code "
    Public Event DataChanged() ' Declare the datachanged event.
#End Region
    'Declare the add command so that we add a command to our collection of user program commands.
    Public Function Add(ByVal oProfileCommand As ProfileCommand) As Integer
        ' Any code that adds item to the list happens in this
        ' procedure. It is the "add" procedure.
        Add = InnerList.Add(oProfileCommand)
    End Function

    'Declare a way to remove a specific command.
    Public Sub Remove(ByVal oProfileCommand As ProfileCommand)
        ' The event fires before the item is removed, so handlers still see the old contents.
        RaiseEvent DataChanged()
        InnerList.Remove(oProfileCommand)
    End Sub

    'Declare a method to access a specific profile command
    Default Public Property Item(ByVal index As Integer) As ProfileCommand
        Get
            ' The Get property gets an item from the list.
            Return CType(InnerList(index), ProfileCommand)
        End Get
        Set(ByVal Value As ProfileCommand)
            ' The Set property sets the value of an item.
            RaiseEvent DataChanged()
            ' The event fires before the slot is replaced, so handlers still see the previous
            ' command at this index.
            InnerList(index) = Value
        End Set
    End Property

End Class
