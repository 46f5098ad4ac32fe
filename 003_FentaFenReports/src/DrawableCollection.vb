Imports System.Collections
Imports System.Runtime.Serialization
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' Add and Insert set IsSelected to True, while Remove, RemoveAt and Clear set it to False. So for
''' items that enter and leave through these methods, being in the collection and being selected
''' stay in step.
''' </summary>
<CLSCompliant(True), Serializable()> _
Public Class DrawableCollection
	Implements IList, ISerializable
#Region " Data "
	' This is not indexed, since resizing and other operations
	' will alter the index after the time it was inserted
	''' <summary>
	''' The drawable collection
	''' </summary>
	Private _Drawables as ArrayList
#End Region

#Region " Properties "
	''' <summary>
	''' WasDragged is left out of XML and out of GetObjectData, and both constructors reset it to
	''' False.
	''' </summary>
	<XmlIgnore>
	Public WasDragged as Boolean

	''' <summary>Gets or sets the drawables in this Drawing</summary>
	<XmlElement(GetType(FentaFen.Reports.Drawable)), _
			XmlElement(GetType(FentaFen.Reports.DrawableLine)), _
			XmlElement(GetType(FentaFen.Reports.DrawableRectangle)), _
			XmlElement(GetType(FentaFen.Reports.DrawableEllipse)), _
			XmlElement(GetType(FentaFen.Reports.DrawableImage)), _
			XmlElement(GetType(FentaFen.Reports.DrawableText)), _
			XmlElement(GetType(FentaFen.Reports.DrawableBarcode))>
	Public Property Drawables As ArrayList
		Get
			Return _Drawables
		End Get
		Set(ByVal Value As ArrayList)
			_Drawables = Value
		End Set
	End Property
#End Region

#Region " Constructor "
		Public Sub New()
			_Drawables = New ArrayList
			WasDragged = False
		End Sub

#End Region

#Region " Methods "
	''' <summary>
	''' Set the default fore color for all non-text drawables
	''' in the collection
	''' </summary>
	<XmlIgnore>
		Public WriteOnly Property ForeColor As Drawing.Color
			Set	(Value As Drawing.Color)
				' Text drawables are skipped because their colour is set through FontColor
				' instead.
				For	Each d As Drawable In _Drawables
					If	TypeOf d Is DrawableText = False Then
						d.ForeColor = Value
					End If
				Next
			End Set
		End Property

	''' <summary>
	''' Set the default fill color for all drawables
	''' in the collection
	''' </summary>
	<XmlIgnore>
		Public WriteOnly Property FillColor As Drawing.Color
			Set	( Value As Drawing.Color)
				For	Each d As Drawable In _Drawables
					d.FillColor = Value
				Next
			End Set
		End Property

	''' <summary>
	''' Set the default font color for all text drawables
	''' in the collectiom
	''' </summary>
	<XmlIgnore>
		Public WriteOnly Property FontColor As Drawing.Color
			Set	( Value As Drawing.Color)
				For	Each d As Drawable In _Drawables
					If	TypeOf d Is DrawableText Then
						DirectCast(d, DrawableText).FontColor = Value
					End If
				Next
			End Set
		End Property

	''' <summary>
	''' Set the default font for all text drawables
	''' in the collection
	''' </summary>
	<XmlIgnore>
		Public WriteOnly Property Font As Font
			Set	( Value As Font)
				For	Each d As Drawable In _Drawables
					If	TypeOf d Is DrawableText Then
						DirectCast(d, DrawableText).Font = Value
					End If
				Next
			End Set
		End Property

	''' <summary>
	''' Set the default line width for all drawables
	''' in the collection
	''' </summary>
	<XmlIgnore>
		Public WriteOnly Property LineWidth As Integer
			Set	( Value As Integer)
				For	Each d as Drawable In _Drawables
					d.LineWidth = Value
				Next
			End Set
		End Property

	''' <summary>
	''' Get the total size of the area enclosing this object
	''' in drawing coordinates
	''' </summary>
	<XmlIgnore>
		Public ReadOnly Property GetBounds As Rectangle
			Get
				Dim rectTotal As New Rectangle
				If	Not _Drawables Is Nothing _
				AndAlso	_Drawables.Count > 0 Then
					' Seeding with the first item keeps the origin out of the union, which an
					' empty Rectangle would pull in. That item is then merged with itself again,
					' which changes nothing.
					rectTotal = DirectCast(_Drawables.Item(0), Drawable).GetBounds()
					For	Each d as Drawable In _Drawables
						rectTotal = MergeBounds(rectTotal, d.GetBounds)
					Next
				End If

				' A Nothing or empty list returns a zero-sized Rectangle at 0,0.
				Return rectTotal
			End Get
		End Property

	''' <summary>
	''' Return the total area of two rectangles being
	''' inside of their total area.
	''' </summary>
	''' <param name="Rect1">Starting Rectangle</param>
	''' <param name="Rect2">Ending Rectangle</param>
	Private Function MergeBounds (Rect1 as Rectangle, Rect2 as Rectangle) As Rectangle
		Dim newRect	as New Rectangle(Rect1.X, Rect1.Y, Rect1.Width, Rect1.Height )
		If	Rect2.X < newRect.X Then newRect.X = Rect2.X
		If	Rect2.Y < newRect.Y Then newRect.Y = Rect2.Y

		' Take Rect1 (10,10,20,5) and Rect2 (5,12,10,10): X=5, Y=10, Width=max(30,15)-5=25,
		' Height=max(15,22)-10=12.
		newRect.Width = Math.Max(Rect1.X + Rect1.Width, Rect2.X + Rect2.Width) - newRect.X
		newRect.Height = Math.Max(Rect1.Y + Rect1.Height, Rect2.Y + Rect2.Height) - newRect.Y

		Return newRect
	End Function


	''' <summary>
	''' Move all drawables in the collection by the specified
	''' distance.
	''' </summary>
	Public Sub Move(distanceFromOrigin As Point)
		If	_Drawables Is Nothing = False _
			AndAlso	_Drawables.Count > 0 Then
			' Both corners shift by the same offset, so each drawable keeps its size and corner
			' order.
			For	Each d As Drawable In _Drawables
				d.X1 += distanceFromOrigin.X
				d.Y1 += distanceFromOrigin.Y
				d.X2 += distanceFromOrigin.X
				d.Y2 += distanceFromOrigin.Y
			Next
		End If
	End Sub

	''' <summary>Return the top object if only one drawable exists</summary>
	Public Function Top As Drawable
		Dim returnDrawable	As Drawable = Nothing

		' The result is Nothing when the collection is Nothing, empty, or holds more than one
		' drawable.
		If	_Drawables Is Nothing = False _
			AndAlso	_Drawables.Count = 1 Then
			returnDrawable = DirectCast(_Drawables.Item(0), Drawable)
		End If

		Return returnDrawable
	End Function

#End Region

#Region " Cloning "
	''' <summary>
	''' Clone this collection of drawables so a user
	''' can edit the clone without affecting the original
	''' </summary>
	Public Function Clone As DrawableCollection
		Dim cloneCollection	as New DrawableCollection

		For	Each d as Drawable In _Drawables
			' Because Add is used, every cloned drawable comes out marked as selected.
			cloneCollection.Add( d.Clone)
		Next

		Return cloneCollection
	End Function
#End Region

#Region " Implements IList "
	''' <summary>
	''' Copy the contents of this collection to another array
	''' </summary>
	Public Sub CopyTo(array as System.Array, index as Integer) Implements System.Collections.IList.CopyTo
		_Drawables.CopyTo(array, index)
	End Sub

	''' <summary>
	''' Return the number of drawables in this collection
	''' </summary>
	Public ReadOnly Property Count As Integer Implements System.Collections.IList.Count
		Get
			Return _Drawables.Count
		End Get
	End Property

	''' <summary>
	''' Return true if access to the collection is synchronized
	''' </summary>
	Public ReadOnly Property IsSynchronized as Boolean Implements System.Collections.IList.IsSynchronized
		Get
			Return _Drawables.IsSynchronized
		End Get
	End Property

	''' <summary>
	''' Get the sync root
	''' </summary>
    Public ReadOnly Property SyncRoot As Object Implements System.Collections.IList.SyncRoot
        Get
            Return _Drawables.SyncRoot
        End Get
    End Property

	''' <summary>
	''' Get an enumerator for this collection
	''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IList.GetEnumerator
        Return _Drawables.GetEnumerator
    End Function

	''' <summary>
	''' Add a drawable to the collection
	''' </summary>
    Public Function Add(ByVal value As Object) As Integer Implements System.Collections.IList.Add
        ' A value that is Nothing raises NullReferenceException here. A value that is not a
        ' Drawable raises InvalidCastException. Either way, nothing is added.
        DirectCast(value, Drawable).IsSelected = True

        Return _Drawables.Add(value)
    End Function

	''' <summary>
	''' Remove all Drawables from this collection
	''' </summary>
    Public Sub Clear() Implements System.Collections.IList.Clear
        ' Flags are cleared first, because once the list is cleared the items can no longer be
        ' reached from here.
        For Each d As Drawable In _Drawables
            d.IsSelected = False
        Next

        _Drawables.Clear()
    End Sub

	''' <summary>
	''' Return true if the supplied Drawable exists in this collection
	''' </summary>
    Public Function Contains(ByVal value As Object) As Boolean Implements System.Collections.IList.Contains
        Return _Drawables.Contains(value)
    End Function

	''' <summary>
	''' Return the index of the supplied drawable
	''' </summary>
    Public Function IndexOf(ByVal value As Object) As Integer Implements System.Collections.IList.IndexOf
        Return _Drawables.IndexOf(value)
    End Function

	''' <summary>
	''' insert a drawable into this collection at a specificed postion
	''' </summary>
    Public Sub Insert(ByVal index As Integer, ByVal value As Object) Implements System.Collections.IList.Insert
        DirectCast(value, Drawable).IsSelected = True

        _Drawables.Insert(index, value)
    End Sub

    Public ReadOnly Property IsFixedSize As Boolean Implements System.Collections.IList.IsFixedSize
        Get
            Return _Drawables.IsFixedSize
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean Implements System.Collections.IList.IsReadOnly
        Get
            Return _Drawables.IsReadOnly
        End Get
    End Property

    Public Default Property Item(ByVal index As Integer) As Object Implements System.Collections.IList.Item
        Get
            Return _Drawables.Item(index)
        End Get
        Set(ByVal Value As Object)
            ' Unlike Add and Insert, assigning through the indexer leaves IsSelected of both the
            ' old and the new item unchanged.
            _Drawables.Item(index) = Value
        End Set
    End Property

    Public Sub Remove(ByVal value As Object) Implements System.Collections.IList.Remove
        DirectCast(value, Drawable).IsSelected = False

        _Drawables.Remove(value)
    End Sub

    Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.IList.RemoveAt
        ' The item is read before RemoveAt, because afterwards the index refers to a different
        ' item or lies past the end.
        DirectCast(_Drawables.Item(index), Drawable).IsSelected = False

        _Drawables.RemoveAt(index)
    End Sub
#End Region

#Region " Deserialization "
	''' <summary>
	''' deserialize this from Stream
	''' </summary>
	Public Sub New(ByVal Info As SerializationInfo, ByVal Context As StreamingContext)
		_Drawables = New ArrayList
		WasDragged = False
		With Info
			' The key "Drawables" must match the one written in GetObjectData. The stored list
			' replaces the empty one created just above.
			Drawables = DirectCast(.GetValue("Drawables", GetType(ArrayList)), ArrayList)
		End With
	End Sub
#End Region

#Region " Serialization "
	''' <summary>
	''' Save the data to a stream
	''' </summary>
	Public Sub GetObjectData(ByVal Info As SerializationInfo, ByVal Context As StreamingContext) Implements ISerializable.GetObjectData
		With Info
			.AddValue("Drawables", Drawables, GetType(ArrayList))
		End With
	End Sub
#End Region

End Class
