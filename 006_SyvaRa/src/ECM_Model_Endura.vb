''' <summary>
''' ECM_Model for the Endura motor product type.
''' </summary>
Public Class ECM_Model_Endura : Inherits ECM_Model_X13

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ByVal MapPath As String)
        ' The chained constructor already runs InitFields, so fields are initialised twice when
        ' built from a map path.
        Me.New(New UserMemoryEndura(MapPath))
        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then LoadMPTsAndGroups(MapPath)
        InitFields()
    End Sub

    ''' <summary>
    ''' Creates a new ECM_Model from a UserMemory object.
    ''' </summary>
    ''' <param name="EE"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal EE As UserMemoryEndura)
        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then LoadMPTsAndGroups("")
        m_EE = EE
        InitFields()
    End Sub
    ''' <summary>
    ''' Used to make a new ECM_Model from a old X13 file.
    ''' </summary>
    ''' <param name="model"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal model As ECM_Model)
        Me.New(New UserMemoryEndura(""))
        InitFields()
        ' CopyProperties fills fields from the source, and MapProperties runs after it so its ID
        ' of 0 replaces any copied ID.
        CopyProperties(model)
        ' The argument narrows to ECM_Model_X13, so a source of any other ECM_Model type throws
        ' InvalidCastException.
        MapProperties(model)
    End Sub

    Public Sub MapProperties(ByVal model As ECM_Model_X13)
        Me.ID = CShort("0")
    End Sub

    Public Overrides ReadOnly Property MotorProductType() As UserMemory.ProductTypes
        Get
            Return UserMemory.ProductTypes.ENDURA
        End Get
    End Property

    Public Overrides ReadOnly Property BlakBoxType() As Integer
        Get
            Return 2
        End Get
    End Property

    Public Overrides ReadOnly Property MemoryMapType() As Integer
        Get
            Return 2
        End Get
    End Property
End Class
