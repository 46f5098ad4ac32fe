''' <summary>
''' A UserMemoryX13 variant that reports the X13HV product type and builds its own state instead of
''' using the base constructor's path. The constructor holds blnAllowGUIDUpdate False while it
''' zeroes m_vEE, builds the X13HV MemoryMap from Path, runs InitDefaults, assigns a fresh GUID_ee,
''' sets "460v" and creates a fully read secondary memory, then sets it True again.
''' </summary>
Public Class UserMemoryX13_HV
    Inherits UserMemoryX13

    Public Overrides ReadOnly Property MotorProductType As ProductTypes
        Get
            Return ProductTypes.X13HV
        End Get
    End Property

    Public Sub New(Optional Path As String = "")
        MyBase.New("")
        blnAllowGUIDUpdate = False

        For i As Integer = m_vEE.GetLowerBound(0) To m_vEE.GetUpperBound(0)
            m_vEE(i) = 0
        Next

        Map = New MemoryMap(ProductTypes.X13HV, Path)
        MyBase.InitDefaults()
        GUID_ee = System.Guid.NewGuid()
        m_PgmVolts = "460v"
        Me.m_secondaryUserMemory = Globals.NewSecondaryMemory(ProductTypes.X13HV, SyvaRa.SecondaryUserMemory.ReadType.Full)
        blnAllowGUIDUpdate = True
    End Sub

End Class
