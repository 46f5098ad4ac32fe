''' <summary>
''' Holds descriptive data for one model as plain get/set properties with no validation or side
''' effects: its name, publication status, editor, last edit time, notes and two part numbers.
''' ECM_Model_Infos gathers such records in an untyped list.
''' </summary>
Public Class ECM_Model_Info

#Region "Public"

    Public Sub New()
    End Sub

#End Region

#Region "Private"
    Private m_MdlName As String
    Private m_PubStatus As ECM_Model.PubState
    Private m_EditedBy As String
    ''' <summary>
    ''' Starts as the default Date until set, since the constructor assigns nothing.
    ''' </summary>
    Private m_LastEdited As Date
    Private m_Notes As String
    Private m_OEMPrtNbr As String
    Private m_RPartNbr As String
#End Region

#Region "Properties"
    Public Property MdlName() As String
        Get
            Return m_MdlName
        End Get
        Set(ByVal value As String)
            m_MdlName = value
        End Set
    End Property

    Public Property PubStatus() As ECM_Model.PubState
        Get
            Return m_PubStatus
        End Get
        Set(ByVal value As ECM_Model.PubState)
            m_PubStatus = value
        End Set
    End Property

    Public Property EditedBy() As String
        Get
            Return m_EditedBy
        End Get
        Set(ByVal value As String)
            m_EditedBy = value
        End Set
    End Property

    Public Property LastEdited() As Date
        Get
            Return m_LastEdited
        End Get
        Set(ByVal value As Date)
            m_LastEdited = value
        End Set
    End Property

    Public Property Notes() As String
        Get
            Return m_Notes
        End Get
        Set(ByVal value As String)
            m_Notes = value
        End Set
    End Property

    Public Property OEMPartNumber() As String
        Get
            Return m_OEMPrtNbr
        End Get
        Set(ByVal value As String)
            m_OEMPrtNbr = value
        End Set
    End Property

    Public Property RPartNumber() As String
        Get
            Return m_RPartNbr
        End Get
        Set(ByVal value As String)
            m_RPartNbr = value
        End Set
    End Property
#End Region

End Class

''' <summary>
''' Inherits an untyped ArrayList, so nothing stops non-ECM_Model_Info items from being added, and
''' callers must cast each item back on reading.
''' </summary>
Public Class ECM_Model_Infos : Inherits ArrayList
#Region "Public"

    Public Sub New()

    End Sub

#End Region

End Class
