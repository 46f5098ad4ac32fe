' Builds and edits the stored configuration for DEC StarDSI motors on top of UserMemory5P0. The
' constructor zeroes the EE byte array, attaches a DEC StarDSI memory map, runs InitDefaults,
' assigns a new GUID and a full secondary memory, then turns GUID updates back on. The operating
' mode is read from four mode flags in a fixed priority order and is set by forwarding to one of
' their setters. PWM, interpolation and rescue mode are single bits in the named bytes _nvFlg1 and
' _nvFlg5, reached through ByteValueAt, and the rescue speed is the whole _nvDefDmnd byte.
Imports ECM_Toolbox_Exception_Lib
''' <summary>
''' The configuration class for the DEC StarDSI motor family
''' </summary>
''' <remarks></remarks>
Public Class UserMemoryDECStarDSI
    Inherits UserMemory5P0

    ''' <summary>
    ''' Path only reaches the MemoryMap; the base is always built with an empty path.
    ''' </summary>
    Sub New(Optional ByVal Path As String = "")
        MyBase.New("")
        'since these were all initialized to 0 FF bytes, reinitialize the array to all 0s
        blnAllowGUIDUpdate = False 'set flag to prevent GUID regeneration when elements are updated
        ' Every element from the lower to the upper bound is zeroed before the map and defaults
        ' are applied.
        For I1 = m_vEE.GetLowerBound(0) To m_vEE.GetUpperBound(0)
            m_vEE(I1) = 0
        Next
        Me.Map = New MemoryMap(UserMemory.ProductTypes.DEC_Star_DSI, Path)
        Me.InitDefaults()
        ' The GUID is set while updates are still blocked, so this one new value stands instead of
        ' one produced by each default write.
        Me.GUID_ee = System.Guid.NewGuid
        m_secondaryUserMemory = Globals.NewSecondaryMemory(UserMemory.ProductTypes.DEC_Star_DSI, SecondaryUserMemory.ReadType.Full)
        ' Writes made after construction may update the GUID again.
        Me.blnAllowGUIDUpdate = True
        Me.MemoryMapType = MemoryMapTypes.ptDECStarDSI
    End Sub

    Public Overrides ReadOnly Property MotorProductType As UserMemory.ProductTypes
        Get
            Return UserMemory.ProductTypes.DEC_Star_DSI
        End Get
    End Property
    Public Overrides Property OpMode() As UserMemory.OperatingMode
        Get
            ' The first true flag wins: NORUN beats Autoswitch, which beats PWM, which beats
            ' Serial; with no flag set the result is also NORUN.
            If Me.NoRun_Mode Then
                Return UserMemory.OperatingMode.NORUN 'NO_RUN
            ElseIf Me.Autoswitch_PWM_DSI_Mode Then
                Return UserMemory.OperatingMode.AUTOSWITCH_PWM_DSI 'AUTOSWITCH
            ElseIf Me.PWM_Mode Then
                Return UserMemory.OperatingMode.PWM 'PWM
            ElseIf Me.Serial_Input_Mode Then
                Return UserMemory.OperatingMode.SERIAL 'SERIAL
            Else 'default mode
                Return UserMemory.OperatingMode.NORUN 'NO_RUN
            End If
        End Get
        Set(ByVal Value As UserMemory.OperatingMode)
            ' Only the chosen flag's setter runs, and this setter clears no other flag itself; a
            ' value outside the four throws InvalidEnumArgumentException.
            Select Case Value
                Case UserMemory.OperatingMode.NORUN
                    Me.NoRun_Mode = True
                Case UserMemory.OperatingMode.PWM
                    Me.PWM_Mode = True
                Case UserMemory.OperatingMode.SERIAL
                    Me.Serial_Input_Mode = True
                Case UserMemory.OperatingMode.AUTOSWITCH_PWM_DSI
                    Me.Autoswitch_PWM_DSI_Mode = True
                Case Else
                    Throw New ComponentModel.InvalidEnumArgumentException(Value.ToString)
            End Select
        End Set
    End Property
    Protected Overrides Property PWM_Mode() As Boolean
        Get
            ' Bit 0 must be set and bit 2 clear, so &H01 reads True and &H05 reads False.
            If (ByteValueAt("_nvFlg1") And &H1) = &H1 AndAlso (ByteValueAt("_nvFlg1") And &H4) = 0 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            If PWM_Mode_Allowed Then
                If Value = True Then
                    ' Masking with &HF8 clears bits 0 to 2 first, so &H0E becomes &H08 and then
                    ' &H09, leaving bit 2 clear as the getter needs.
                    ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") And &HF8
                    ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") Or &H1
                Else
                    ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") And &HFE
                End If
            Else
                'this is more of an error in prgramming if this happens, but there is a setter for it
                ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") And &HFE 'clear PWM bit
            End If
        End Set
    End Property
    Public Overrides Property OnDemandInterpolation() As Boolean
        Get
            ' Bit 3 of _nvFlg5 shares the byte with RescueMode, so each setter masks only its own
            ' bit.
            Return (ByteValueAt("_nvFlg5") And &H8) > &H0
        End Get
        Set(ByVal value As Boolean)
            If value Then
                ByteValueAt("_nvFlg5") = CByte(ByteValueAt("_nvFlg5") Or &H8)
            Else
                ByteValueAt("_nvFlg5") = CByte(ByteValueAt("_nvFlg5") And &HF7)
            End If
        End Set
    End Property
    Public Property RescueMode() As Boolean
        Get
            ' Bit 0 of _nvFlg5; clearing uses &HFE so bit 3 is kept.
            Return (ByteValueAt("_nvFlg5") And &H1) > &H0
        End Get
        Set(ByVal value As Boolean)
            If value Then
                ByteValueAt("_nvFlg5") = CByte(ByteValueAt("_nvFlg5") Or &H1)
            Else
                ByteValueAt("_nvFlg5") = CByte(ByteValueAt("_nvFlg5") And &HFE)
            End If
        End Set
    End Property

    Public Property RescueModeSpeed() As Int16
        Get
            Return Convert.ToInt16(ByteValueAt("_nvDefDmnd"))
        End Get
        Set(ByVal value As Int16)
            ' The check runs before Convert.ToByte, so 300 raises UserMemoryException instead of
            ' an overflow.
            If value < 0 Or value > 255 Then Throw New UserMemoryException("Demand value out of range.")
            ByteValueAt("_nvDefDmnd") = Convert.ToByte(value)
        End Set
    End Property
End Class
