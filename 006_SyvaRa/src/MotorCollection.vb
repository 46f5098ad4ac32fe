Imports System.Collections

''' <summary>
''' Typed wrapper over CollectionBase that holds only Motor objects.
''' </summary>
Public Class MotorCollection
  Inherits System.Collections.CollectionBase

  ' This class is just a typed collection of Motor objects => see Motor.
  ' It is used in ModelAnalyzer to quickly detect conflicting address usage scenarios.

#Region " DataChanged Event "

  Public Event DataChanged()
#End Region

#Region " Collection Methods "

  ''' <summary>
  ''' Add does not raise DataChanged; only Remove and the Item setter do.
  ''' </summary>
  Public Function Add(ByVal oMotor As Motor) As Integer
    Return Me.InnerList.Add(oMotor)
  End Function

  Public Sub Remove(ByVal oMotor As Motor)
    ' Raised before the removal, so handlers still see the motor in the list.
    RaiseEvent DataChanged()
    Me.InnerList.Remove(oMotor)
  End Sub

  Default Public Property Item(ByVal index As Integer) As Motor
    Get
      Return CType(Me.InnerList.Item(index), Motor)
    End Get
    Set(ByVal Value As Motor)
      ' Raised before the replacement, so handlers see the old entry.
      RaiseEvent DataChanged()
      Me.InnerList.Item(index) = Value
    End Set
  End Property

#End Region

End Class
