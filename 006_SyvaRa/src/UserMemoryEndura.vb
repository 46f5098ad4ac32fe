' Builds and edits the stored configuration for Endura motors on top of UserMemoryX13. The
' parameterless constructor zeroes the EE array with GUID updates blocked, attaches an Endura
' memory map, runs the base defaults, assigns a new GUID, stores "230v" as the programmed voltage
' and attaches a full secondary memory. The copy constructor runs that first and then copies
' properties from an existing UserMemoryX13. Fixed offsets and a horsepower label table adapt
' placement and reports.
Imports ECM_Toolbox_Exception_Lib
Imports ECM_Toolbox_Exception_Lib.UserMemoryException
Imports System.Runtime.CompilerServices

''' <summary>
''' Configuration class for the Endura motor.
''' </summary>
''' <remarks></remarks>
Public Class UserMemoryEndura
    Inherits UserMemoryX13

    Sub New(Optional ByVal Path As String = "")
        MyBase.New("")
        'since these were all initialized to 0 FF bytes, reinitialize the array to all 0s
        blnAllowGUIDUpdate = False 'set flag to prevent GUID regeneration when elements are updated
        For I1 = m_vEE.GetLowerBound(0) To m_vEE.GetUpperBound(0)
            m_vEE(I1) = 0
        Next
        Map = New MemoryMap(UserMemory.ProductTypes.ENDURA, Path)
        ' MyBase forces the UserMemoryX13 version even if this class overrides InitDefaults.
        MyBase.InitDefaults()
        GUID_ee = System.Guid.NewGuid
        ' The field is written directly, so SetMotorVoltage does not run during construction.
        m_PgmVolts = "230v"
        m_secondaryUserMemory = Globals.NewSecondaryMemory(UserMemory.ProductTypes.ENDURA, SecondaryUserMemory.ReadType.Full)
        blnAllowGUIDUpdate = True
    End Sub

    Sub New(ByVal objUserMemoryX13 As UserMemoryX13)
        ' MyClass.New chains to this class's own constructor, so copying starts from a zeroed,
        ' defaulted Endura and the copied values overwrite those defaults.
        MyClass.New("")
        Me.CopyMemoryProperties(objUserMemoryX13)
    End Sub

    Public Overrides ReadOnly Property MotorProductType As UserMemory.ProductTypes
        Get
            Return UserMemory.ProductTypes.ENDURA
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryStartingOffsetHigh() As Byte
        Get
            Return 52
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryStartingOffsetLow() As Byte
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryPassMarksStartingOffsetHigh() As Byte
        Get
            Return 52
        End Get
    End Property

    ''' <summary>
    ''' ReInitialize and Path are ignored; the setter stores the text and then calls
    ''' SetMotorVoltage.
    ''' </summary>
    Public Overrides Property ProgramExpectedVoltage(Optional ByVal ReInitialize As Boolean = True, Optional ByVal Path As String = "") As String
        Get
            Return m_PgmVolts
        End Get
        Set(ByVal Value As String)
            m_PgmVolts = Value
            SetMotorVoltage()
        End Set
    End Property
    Public Overrides ReadOnly Property RptHorsepower As String
        Get
            ' Any value outside the eight listed gives "???".
            Select Case Horsepower
                Case UserMemory.HP.One
                    Return "1 (Up to 1200 RPM)"
                Case UserMemory.HP.ThreeQuarter
                    Return "3/4 (Up to 1200 RPM)"
                Case UserMemory.HP.OneHalf
                    Return "1/2 (Up to 1200 RPM)"
                Case UserMemory.HP.OneThird
                    Return "1/3 (Up to 1200 RPM)"
                Case UserMemory.HP.OneSpecial
                    Return "1 (Up to 1800 RPM)"
                Case UserMemory.HP.ThreeQuarterSpecial
                    Return "3/4 (Up to 1800 RPM)"
                Case UserMemory.HP.OneHalfSpecial
                    Return "1/2 (Up to 1800 RPM)"
                Case UserMemory.HP.OneThirdSpecial
                    Return "1/3 (Up to 1800 RPM)"
                Case Else
                    Return "???"
            End Select
        End Get
    End Property
End Class
