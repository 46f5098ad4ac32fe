''' <summary>
''' Adapts the shared UserMemory5P0 image to the DEC Star. The constructor follows the same order as
''' the other product classes: zero the image, build the map and defaults, then create the GUID and
''' secondary memory, with GUID updates held off until these steps are done. InitDefaults limits the
''' horsepower to one of three supported ratings, and that rating selects the full output torque and
''' the report text.
''' </summary>
Public Class UserMemoryDECStar
    Inherits UserMemory5P0
    Public Sub New(Optional ByVal Path As String = "")
        MyBase.New("")
        blnAllowGUIDUpdate = False                      ' don't create GUID until init complete

        ' // init m_vEE
        Dim m As Integer
        For m = m_vEE.GetLowerBound(0) To m_vEE.GetUpperBound(0)
            m_vEE(m) = 0
        Next

        Map = New MemoryMap(ProductTypes.DEC_Star, Path)
        InitDefaults()
        GUID_ee = Guid.NewGuid                          ' // gen GUID 

        m_secondaryUserMemory = NewSecondaryMemory(ProductTypes.DEC_Star, SecondaryUserMemory.ReadType.Full)
        ' // allow GUID updates'
        blnAllowGUIDUpdate = True
        ' // create profile collection after GUID is created.
        m_profiles = Nothing
        ' The profile collection is replaced only after GUID updates are allowed again, and it
        ' replaces whatever profile collection the base constructor set.
        m_profiles = New ProfileCollectionDECStar
    End Sub

    Protected Overrides Sub InitDefaults()
        MyBase.InitDefaults()
        ' Any horsepower other than 1/2, 3/4 or 3/4 HD42 is reset to 3/4, so a fresh image always
        ' has a rating with a nonzero torque.
        If Horsepower <> UserMemory.HP.OneHalf AndAlso Horsepower <> UserMemory.HP.ThreeQuarter AndAlso Horsepower <> UserMemory.HP.ThreeQuarterExtraSpecial Then
            Horsepower = UserMemory.HP.ThreeQuarter
        End If
    End Sub

    Public Overrides Function GetFullOutputTorque() As Double
        Select Case Horsepower
            Case UserMemory.HP.ThreeQuarter : Return 66.0
            Case UserMemory.HP.OneHalf : Return 42.0
            Case UserMemory.HP.ThreeQuarterExtraSpecial : Return 70.0
            Case Else
                ' A rating outside the three supported ones yields 0 torque.
                Return 0
        End Select
    End Function
    Public Overrides ReadOnly Property RptHorsepower() As String
        Get
            Select Case Horsepower
                Case UserMemory.HP.OneHalf : Return "1/2"
                Case UserMemory.HP.ThreeQuarter : Return "3/4"
                Case UserMemory.HP.ThreeQuarterExtraSpecial : Return "3/4 HD42"
                Case Else
                    Return "???"
            End Select
        End Get
    End Property
    Public Overrides ReadOnly Property MotorProductType() As UserMemory.ProductTypes
        Get
            Return ProductTypes.DEC_Star
        End Get
    End Property
End Class
