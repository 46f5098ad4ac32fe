''' <summary>
''' Override pairs an attribute name with a value, and both default to an empty string. Overides is
''' an ArrayList of Override items. Its Contains matches on AttribName without regard to case, not
''' on the object itself. For example, Contains("color") is True when the list holds an item named
''' "Color".
''' </summary>
Public Class Override

#Region " Constructor "

    Public Sub New()

    End Sub

    Public Sub New(ByVal attributeName As String, ByVal attributeValue As String)
        m_AttribName = attributeName
        m_AttribValue = attributeValue
    End Sub

#End Region

#Region " Properties "


    Private m_AttribName As String = ""
    Public Property AttribName() As String
        Get
            Return m_AttribName
        End Get
        Set(ByVal Value As String)
            m_AttribName = Value
        End Set
    End Property

    Private m_AttribValue As String = ""
    Public Property AttribValue() As String
        Get
            Return m_AttribValue
        End Get
        Set(ByVal Value As String)
            m_AttribValue = Value
        End Set
    End Property

#End Region

End Class

Public Class Overides
    Inherits ArrayList


    ''' <summary>
    ''' Each element is cast to Override, so any element of another type throws during the search.
    ''' The search stops at the first match, and an empty list returns False.
    ''' </summary>
    Public Overrides Function Contains(ByVal item As Object) As Boolean
        Dim result As Boolean
        For Each itm As Override In Me
            If itm.AttribName.Equals(item.ToString(), StringComparison.OrdinalIgnoreCase) = True Then
                result = True
                Exit For
            Else
                result = False
            End If
        Next
        Return result
    End Function
End Class
