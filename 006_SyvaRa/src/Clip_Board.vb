''' <summary>
''' Holds one copied set of demand values: constants A1–A4 in a first set, A0–A6 in a second set, an
''' airflow maximum and a label, plus an emptiness flag. Every setter except an empty label clears
''' that flag. Clear only sets it back, so callers should check IsEmpty before trusting any value.
''' </summary>
Public Class Clip_Board
    'Demand Constants
    Dim m_demandConstA1 As Double = 0.0
    Dim m_demandConstA2 As Double = 0.0
    Dim m_demandConstA3 As Double = 0.0
    Dim m_demandConstA4 As Double = 0.0

    Dim m_demandConstA0_2 As Double = 0.0
    Dim m_demandConstA1_2 As Double = 0.0
    Dim m_demandConstA2_2 As Double = 0.0
    Dim m_demandConstA3_2 As Double = 0.0
    Dim m_demandConstA4_2 As Double = 0.0
    Dim m_demandConstA5_2 As Double = 0.0
    Dim m_demandConstA6_2 As Double = 0.0

    ''' <summary>
    ''' Int16, so any maximum must fit within -32768 to 32767.
    ''' </summary>
    Dim m_airflowDemandMax As Int16 = 0
    ''' <summary>
    ''' Starts as Nothing until a label is assigned.
    ''' </summary>
    Dim m_LabelDefinition As String
    ''' <summary>
    ''' Stays True on a new instance until a setter marks data as present.
    ''' </summary>
    Dim m_empty As Boolean = True

    ''' <summary>
    ''' Letters outside A1–A4 read as 0.0 and their writes are dropped, yet such a write still marks
    ''' the board non-empty.
    ''' </summary>
    Default Public Property DemandConstant(ByVal constant As UserMemory.ConstantLetter) As Double
        Get
            Select Case constant
                Case UserMemory.ConstantLetter.A1 : Return m_demandConstA1
                Case UserMemory.ConstantLetter.A2 : Return m_demandConstA2
                Case UserMemory.ConstantLetter.A3 : Return m_demandConstA3
                Case UserMemory.ConstantLetter.A4 : Return m_demandConstA4
                Case Else
                    Return 0.0
            End Select
        End Get
        Set(ByVal value As Double)
            Select Case constant
                Case UserMemory.ConstantLetter.A1 : m_demandConstA1 = value
                Case UserMemory.ConstantLetter.A2 : m_demandConstA2 = value
                Case UserMemory.ConstantLetter.A3 : m_demandConstA3 = value
                Case UserMemory.ConstantLetter.A4 : m_demandConstA4 = value
            End Select
            m_empty = False
        End Set
    End Property
    ''' <summary>
    ''' Second set spans A0–A6. Any other letter reads as 0.0, and a write to it is ignored but
    ''' still clears the empty flag.
    ''' </summary>
    Public Property DemandConstant2(ByVal constant As UserMemory.ConstantLetter) As Double
        Get
            Select Case constant
                Case UserMemory.ConstantLetter.A0 : Return m_demandConstA0_2
                Case UserMemory.ConstantLetter.A1 : Return m_demandConstA1_2
                Case UserMemory.ConstantLetter.A2 : Return m_demandConstA2_2
                Case UserMemory.ConstantLetter.A3 : Return m_demandConstA3_2
                Case UserMemory.ConstantLetter.A4 : Return m_demandConstA4_2
                Case UserMemory.ConstantLetter.A5 : Return m_demandConstA5_2
                Case UserMemory.ConstantLetter.A6 : Return m_demandConstA6_2
                Case Else : Return 0.0
            End Select
        End Get
        Set(ByVal value As Double)
            Select Case constant
                Case UserMemory.ConstantLetter.A0 : m_demandConstA0_2 = value
                Case UserMemory.ConstantLetter.A1 : m_demandConstA1_2 = value
                Case UserMemory.ConstantLetter.A2 : m_demandConstA2_2 = value
                Case UserMemory.ConstantLetter.A3 : m_demandConstA3_2 = value
                Case UserMemory.ConstantLetter.A4 : m_demandConstA4_2 = value
                Case UserMemory.ConstantLetter.A5 : m_demandConstA5_2 = value
                Case UserMemory.ConstantLetter.A6 : m_demandConstA6_2 = value
            End Select
            m_empty = False
        End Set
    End Property

    Public Property AirFlowDemandMax() As Int16
        Get
            Return m_airflowDemandMax
        End Get
        Set(ByVal value As Int16)
            m_airflowDemandMax = value
            m_empty = False
        End Set
    End Property

    Public Property LabelDefinition() As String
        Get
            Return m_LabelDefinition
        End Get
        Set(ByVal value As String)
            m_LabelDefinition = value
            ' A null or empty label leaves the flag unchanged, so assigning one neither fills nor
            ' empties the board.
            If Not String.IsNullOrEmpty(m_LabelDefinition) Then m_empty = False
        End Set
    End Property


    Public ReadOnly Property IsEmpty() As Boolean
        Get
            Return m_empty
        End Get
    End Property

    ''' <summary>
    ''' Stored constants, maximum and label keep their old values. The next setter call marks the
    ''' board non-empty again, with those stale fields still in place.
    ''' </summary>
    Public Sub Clear()
        m_empty = True
    End Sub
End Class
