''' <summary>
''' Holds one motor address and three status flags. Both constructors lead to the same start state:
''' the parameterless one chains to address 0, and every new instance is open, untested and not in
''' conflict. The properties store and return values with no validation, so a caller can set any
''' combination of flags.
''' </summary>
Public Class Motor

  ' This class is a tiny object used to keep track of motors in the MotorCollection class.
  ' => see MotorCollection.

  Public Sub New()
    Me.New(0)
  End Sub

  Public Sub New(ByVal Address As Short)
    m_Addr = Address
    m_Conflict = False
    m_Open = True
    m_Tested = False
  End Sub

  Private m_Addr As Short
  Public Property Address() As Short
    Get
      Return m_Addr
    End Get
    Set(ByVal value As Short)
      m_Addr = value
    End Set
  End Property

  Private m_Open As Boolean
  Public Property Open() As Boolean
    Get
      Return m_Open
    End Get
    Set(ByVal value As Boolean)
      m_Open = value
    End Set
  End Property

  Private m_Tested As Boolean
  Public Property Tested() As Boolean
    Get
      Return m_Tested
    End Get
    Set(ByVal value As Boolean)
      m_Tested = value
    End Set
  End Property

  Private m_Conflict As Boolean
  Public Property Conflict() As Boolean
    Get
      Return m_Conflict
    End Get
    Set(ByVal value As Boolean)
      m_Conflict = value
    End Set
  End Property

End Class
