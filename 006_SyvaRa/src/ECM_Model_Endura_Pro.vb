' Models an Endura Pro controller on top of the X13 model, reporting the ENDURA_PRO product type
' and memory map type 0; every constructor attaches a UserMemoryEnduraPro image and initialises
' fields, and loads the shared MPT and group tables only while neither is flagged as loaded.
Imports System.ComponentModel

Public Class ECM_Model_Endura_Pro
    Inherits ECM_Model_X13

    Public Overrides ReadOnly Property MotorProductType As UserMemory.ProductTypes
        Get
            Return UserMemory.ProductTypes.ENDURA_PRO
        End Get
    End Property

    Public Sub New(ByVal MapPath As String)
        Me.New(New UserMemoryEnduraPro(MapPath))
        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then
            LoadMPTsAndGroups(MapPath)
        End If
        InitFields()
    End Sub

    Public Sub New(ByVal EE As UserMemoryEnduraPro)
        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then
            LoadMPTsAndGroups("")
        End If
        m_EE = EE
        InitFields()
    End Sub

    Public Sub New(ByVal model As ECM_Model)
        Me.New(New UserMemoryEnduraPro(""))
        InitFields()
        ' Properties are copied before MapProperties runs, so the copied ID is then replaced by 0.
        CopyProperties(model)
        MapProperties(model)
    End Sub

    Public Sub MapProperties(ByVal model As ECM_Model_X13)
        ID = CShort("0")
    End Sub

    Public Overrides ReadOnly Property MemoryMapType As Integer
        Get
            Return 0
        End Get
    End Property
End Class
