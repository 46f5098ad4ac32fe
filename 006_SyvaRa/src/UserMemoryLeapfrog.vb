' Exposes the Leapfrog product's non-volatile parameter image as typed properties over the byte
' and word slots of the base UserMemory, addressed by symbol names such as "_nvFlg1". Most
' properties are single bits: each getter masks one bit of a named byte, and each setter ORs the
' bit in or ANDs it out, leaving the byte's other bits as they were. Multi-bit fields pack
' enumerations into part of a byte: the output mode sits in the low three bits of _nvFlg3, and a
' combined blower/CFM code sits in the low three bits of _nvMax_dTdt. Setting BlowerType first
' rewrites that code from the current CFM rating and then writes four calibration words, _nvA1 to
' _nvA4, which GetFanType later matches to tell Fan from FanLight. DeterminePassMarks packs bit 0
' of eight test-result words into one pass-mark byte.
Imports System.ComponentModel
Imports ECM_Toolbox_Exception_Lib

Public Class UserMemoryLeapfrog
    Inherits UserMemory

#Region "Constructor"
    ''' <summary>
    ''' Builds an instance with a zeroed EE image, a LEAPFROG memory map built from Path, the base
    ''' defaults, a fresh GUID and new archive info. The base constructor receives "" and Path is
    ''' used only for the MemoryMap. The assignments made during setup, the GUID included, all
    ''' happen while blnAllowGUIDUpdate is False.
    ''' </summary>
    Public Sub New(Optional ByVal Path As String = "")
        MyBase.New("")

        Me.blnAllowGUIDUpdate = False

        'Init EE to all zeros
        For i As Integer = Me.m_vEE.GetLowerBound(0) To Me.m_vEE.GetUpperBound(0)
            Me.m_vEE(i) = 0
        Next

        Me.Map = New MemoryMap(ProductTypes.LEAPFROG, Path)
        ' Runs after the image is cleared and the map exists, so the defaults are written onto
        ' zeros rather than onto whatever the array held before.
        Me.InitDefaults()
        Me.GUID_ee = Guid.NewGuid
        Me.m_archiveInfo = New ECM_Archive_Info()

        ' Re-enabled only after the GUID and archive info are assigned, so those assignments
        ' happen with the flag off.
        Me.blnAllowGUIDUpdate = True
    End Sub
#End Region

#Region "Enumerations"

    ''' <summary>
    ''' Enumeration values run from 0 to 3, but _nvMax_dTdt stores codes 1 to 7. Codes 1 to 4 are
    ''' used for the SSF/SSFL family and codes 5 to 7 for the MSF/MSFL family; see SetCFMRating and
    ''' SetBlowerType.
    ''' </summary>
    Public Enum CFMRatings
        CFM_50
        CFM_80
        CFM_90
        CFM_110
    End Enum

    ''' <summary>
    ''' The SSF/SSFL versus MSF/MSFL split comes from the code in _nvMax_dTdt (below 5 or not). The
    ''' plain versus L variant comes from the calibration words; see GetBlowerType.
    ''' </summary>
    Public Enum BlowerTypes
        SSF
        SSFL
        MSF
        MSFL
    End Enum

    Private Enum FanTypes
        Fan
        FanLight
    End Enum

#End Region

#Region "Properties"

#Region "User-Adjustable"

    ''' <summary>
    ''' Gets or Sets the Canister CFM Rating (as read from the GUI)
    ''' </summary>
    ''' <remarks>Only certain CFM ratings can be combined</remarks>
    Public Property CFM_Rating As CFMRatings
        Get
            ' Decoded from the low three bits of _nvMax_dTdt. Both code 2 and code 5 read back as
            ' CFM_80, so the rating alone does not show which blower family is stored.
            Return Me.GetCFMRating()
        End Get
        Set(ByVal value As CFMRatings)
            ' For the four enum members this always stores an SSF/SSFL code (value + 1, at most
            ' 4). Assigning a rating directly on a unit set to MSF or MSFL therefore moves it into
            ' the SSF/SSFL family, so set BlowerType after CFM_Rating to keep an MSF/MSFL choice.
            Me.SetCFMRating(value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or Sets the Blower Type (which determines fan calibration curves)
    ''' </summary>
    ''' <remarks>This also automatically programs the correct CFM rating</remarks>
    Public Property BlowerType As BlowerTypes
        Get
            ' Throws InvalidEnumArgumentException when _nvA1 to _nvA4 match neither calibration
            ' list, for example when all four words are 0.
            Return Me.GetBlowerType()
        End Get
        Set(ByVal value As BlowerTypes)
            ' SetBlowerType reads CFM_Rating first, so the stored code must decode (1 to 7), or
            ' the setter throws before anything is written.
            Me.SetBlowerType(value)
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for whether to use the external Crystal as the clock source. [_nvMflg0]
    ''' </summary>
    Public Property UseExternalXtal As Boolean
        Get
            ' Bit &H8 of _nvMflg0. The getter tests just that bit, and the setter ORs it in or
            ' ANDs with the complement &HF7, leaving the other seven bits untouched. Each Boolean
            ' property in this region follows the same pattern with its own byte and mask.
            Return (Me.ByteValueAt("_nvMflg0") And &H8) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvMflg0") = (Me.ByteValueAt("_nvMflg0") Or &H8)
            Else
                ' Example: _nvMflg0 = &H0D with False gives &H0D And &HF7 = &H05.
                Me.ByteValueAt("_nvMflg0") = (Me.ByteValueAt("_nvMflg0") And &HF7)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for whether to disable automatic restart of the clock should it fail. [_nvMflg0]
    ''' </summary>
    Public Property DisableXtalAutoRestart As Boolean
        Get
            ' Across these three properties _nvMflg0 uses bits &H8, &H4 and &H1; bit &H2 is not
            ' touched by this class.
            Return (Me.ByteValueAt("_nvMflg0") And &H4) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvMflg0") = (Me.ByteValueAt("_nvMflg0") Or &H4)
            Else
                Me.ByteValueAt("_nvMflg0") = (Me.ByteValueAt("_nvMflg0") And &HFB)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for whether to use the Infineon IGBT Thermal Model. [_nvMflg0]
    ''' </summary>
    Public Property SelectInfineonIGBTThermalModel As Boolean
        Get
            Return (Me.ByteValueAt("_nvMflg0") And &H1) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvMflg0") = (Me.ByteValueAt("_nvMflg0") Or &H1)
            Else
                Me.ByteValueAt("_nvMflg0") = (Me.ByteValueAt("_nvMflg0") And &HFE)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for whether the No-Load Speed Trip feature is enabled (for Humidifier Systems). [_nvMflg1]
    ''' </summary>
    Public Property EnableNoLoadTripFeature As Boolean
        Get
            ' _nvMflg1 backs six flags in this class: &H40, &H20, &H10, &H8, &H2 and &H1. Bits
            ' &H80 and &H4 are not touched here.
            Return (Me.ByteValueAt("_nvMflg1") And &H40) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvMflg1") = (Me.ByteValueAt("_nvMflg1") Or &H40)
            Else
                Me.ByteValueAt("_nvMflg1") = (Me.ByteValueAt("_nvMflg1") And &HBF)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for whether to disable the IDLE Slow throttling to 8 MHz (to save battery). [_nvMflg1]
    ''' </summary>
    Public Property DisableShiftTo8MHzForIdleMode As Boolean
        Get
            Return (Me.ByteValueAt("_nvMflg1") And &H20) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvMflg1") = (Me.ByteValueAt("_nvMflg1") Or &H20)
            Else
                Me.ByteValueAt("_nvMflg1") = (Me.ByteValueAt("_nvMflg1") And &HDF)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for whether to disable the Edge Capture PWM Measurement Process. [_nvMflg1]
    ''' </summary>
    Public Property DisableEdgeCapturePWMMeasureProcess As Boolean
        Get
            Return (Me.ByteValueAt("_nvMflg1") And &H10) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvMflg1") = (Me.ByteValueAt("_nvMflg1") Or &H10)
            Else
                Me.ByteValueAt("_nvMflg1") = (Me.ByteValueAt("_nvMflg1") And &HEF)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for whether the PWMLevel 50% to 100% read is equivalent to the OFF state. [_nvMflg1]
    ''' </summary>
    ''' <remarks>This allows the cycle to turn OFF when the screw is tensioned</remarks>
    Public Property PWMDCInputEquatesToOffState As Boolean
        Get
            ' This is bit &H8 of _nvMflg1, a different byte from the _nvFlg1 bit &H8 that
            ' Constant_CFM_Mode writes; the two names differ only by the M.
            Return (Me.ByteValueAt("_nvMflg1") And &H8) <> 0
        End Get
        Set(value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvMflg1") = (Me.ByteValueAt("_nvMflg1") Or &H8)
            Else
                Me.ByteValueAt("_nvMflg1") = (Me.ByteValueAt("_nvMflg1") And &HF7)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for whether the Harmonic Injection Sine Wave is negative. [_nvMflg1]
    ''' </summary>
    Public Property SignOfHarmonicSine As Boolean
        Get
            Return (Me.ByteValueAt("_nvMflg1") And &H2) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvMflg1") = (Me.ByteValueAt("_nvMflg1") Or &H2)
            Else
                Me.ByteValueAt("_nvMflg1") = (Me.ByteValueAt("_nvMflg1") And &HFD)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for whether the Harmonic Injection is enabled. [_nvMflg1]
    ''' </summary>
    Public Property HarmonicInjectionEnabled As Boolean
        Get
            Return (Me.ByteValueAt("_nvMflg1") And &H1) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvMflg1") = (Me.ByteValueAt("_nvMflg1") Or &H1)
            Else
                Me.ByteValueAt("_nvMflg1") = (Me.ByteValueAt("_nvMflg1") And &HFE)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for whether the instantaneous Record feature is enabled (For debugging). [_nvMflg2]
    ''' </summary>
    Public Property InstantRecord As Boolean
        Get
            ' _nvMflg2 holds four flags in its low nibble: &H8, &H4, &H2 and &H1.
            Return (Me.ByteValueAt("_nvMflg2") And &H8) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvMflg2") = (Me.ByteValueAt("_nvMflg2") Or &H8)
            Else
                Me.ByteValueAt("_nvMflg2") = (Me.ByteValueAt("_nvMflg2") And &HF7)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for whether the 50ms A/D Scaninng combined watchdog interrupt is disabled. [_nvMflg2]
    ''' </summary>
    Public Property DisableADWatchdog As Boolean
        Get
            Return (Me.ByteValueAt("_nvMflg2") And &H4) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvMflg2") = (Me.ByteValueAt("_nvMflg2") Or &H4)
            Else
                Me.ByteValueAt("_nvMflg2") = (Me.ByteValueAt("_nvMflg2") And &HFB)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for whether a Backward Start is disallowed. [_nvMflg2]
    ''' </summary>
    Public Property BackwardStartDisabled As Boolean
        Get
            Return (Me.ByteValueAt("_nvMflg2") And &H2) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvMflg2") = (Me.ByteValueAt("_nvMflg2") Or &H2)
            Else
                Me.ByteValueAt("_nvMflg2") = (Me.ByteValueAt("_nvMflg2") And &HFD)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for whether to force a Backward Start. [_nvMflg2]
    ''' </summary>
    Public Property ForceBackwardStart As Boolean
        Get
            Return (Me.ByteValueAt("_nvMflg2") And &H1) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvMflg2") = (Me.ByteValueAt("_nvMflg2") Or &H1)
            Else
                Me.ByteValueAt("_nvMflg2") = (Me.ByteValueAt("_nvMflg2") And &HFE)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for whether to allow communication client to write to Clock (Clock Test Mode). [_nvFlg1]
    ''' </summary>
    Public Property AllowClockTest As Boolean
        Get
            ' _nvFlg1 bits &H80 and &H40 sit above the regulation and input-mode bits (&H10, &H8
            ' and &H2) that Constant_CFM_Mode, Constant_Speed_Mode and Discrete_Mode rewrite.
            ' Their masks &HE7, &HF7, &HEF, &HF8 and &HFD all keep bits &H80 and &H40, so these
            ' two flags survive mode changes.
            Return (Me.ByteValueAt("_nvFlg1") And &H80) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") Or &H80)
            Else
                Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") And &H7F)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for whether to allow the customer to alternate regulation Modes (via Host). [_nvFlg1]
    ''' </summary>
    ''' <remarks>This overrides the Input Signal, so the mode remains the same even if the input source changes</remarks>
    Public Property AltRegMode As Boolean
        Get
            Return (Me.ByteValueAt("_nvFlg1") And &H40) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") Or &H40)
            Else
                Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") And &HBF)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for whether the Autoswitch feature is in Continuous Mode or One-Step. [_nvFlg2]
    ''' </summary>
    Public Property ContinuousAutoswitch As Boolean
        Get
            ' _nvFlg2 uses bits &H80 down to &H4 for six flags. DisallowPver1 and DisallowPver2
            ' store a disallow bit, so a byte of 0 leaves both protocols allowed.
            Return (Me.ByteValueAt("_nvFlg2") And &H80) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvFlg2") = (Me.ByteValueAt("_nvFlg2") Or &H80)
            Else
                Me.ByteValueAt("_nvFlg2") = (Me.ByteValueAt("_nvFlg2") And &H7F)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for whether to turn on the Receive Interrupt when using Pver1/Pver2 protocols. [_nvFlg2]
    ''' </summary>
    Public Property PverRxInterrupt As Boolean
        Get
            Return (Me.ByteValueAt("_nvFlg2") And &H40) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvFlg2") = (Me.ByteValueAt("_nvFlg2") Or &H40)
            Else
                Me.ByteValueAt("_nvFlg2") = (Me.ByteValueAt("_nvFlg2") And &HBF)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for disallowing Pver1 Protocols (it is active on startup by default)
    ''' </summary>
    Public Property DisallowPver1 As Boolean
        Get
            Return (Me.ByteValueAt("_nvFlg2") And &H20) <> 0
        End Get
        Set(value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvFlg2") = (Me.ByteValueAt("_nvFlg2") Or &H20)
            Else
                Me.ByteValueAt("_nvFlg2") = (Me.ByteValueAt("_nvFlg2") And &HDF)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for disallowing Pver2 Protocols (it is active on startup by default)
    ''' </summary>
    Public Property DisallowPver2 As Boolean
        Get
            Return (Me.ByteValueAt("_nvFlg2") And &H10) <> 0
        End Get
        Set(value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvFlg2") = (Me.ByteValueAt("_nvFlg2") Or &H10)
            Else
                Me.ByteValueAt("_nvFlg2") = (Me.ByteValueAt("_nvFlg2") And &HEF)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for disallowing the custome from entering the Climate Talk solution
    ''' </summary>
    Public Property DisallowClimateTalkLite As Boolean
        Get
            Return (Me.ByteValueAt("_nvFlg2") And &H8) <> 0
        End Get
        Set(value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvFlg2") = (Me.ByteValueAt("_nvFlg2") Or &H8)
            Else
                Me.ByteValueAt("_nvFlg2") = (Me.ByteValueAt("_nvFlg2") And &HF7)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for using the PWM Supply Voltage Level to start/stop the cycle. [_nvFlg2]
    ''' </summary>
    ''' <remarks>Only works when used with an external PWMLevel generator (not onboard)</remarks>
    Public Property UsePWMLevelToStartStop As Boolean
        Get
            Return (Me.ByteValueAt("_nvFlg2") And &H4) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvFlg2") = (Me.ByteValueAt("_nvFlg2") Or &H4)
            Else
                Me.ByteValueAt("_nvFlg2") = (Me.ByteValueAt("_nvFlg2") And &HFB)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Determines the default Mode the cycle will enter into when transitioning out of Autoswitch mode.
    ''' </summary>
    ''' <value>OperatingMode.TSTAT or OperatingMode.PWM</value>
    ''' <returns>OperatingMode</returns>
    Public Property AutoswitchDefault As OperatingMode
        Get
            ' Bit &H80 of _nvFlg3 selects the mode: clear means TSTAT and set means PWM. The
            ' masked value can only be 0 or &H80, so the getter returns one of these two.
            Select Case (Me.ByteValueAt("_nvFlg3") And &H80)
                Case Is = 0
                    Return [OperatingMode].TSTAT
                Case Is = &H80
                    Return [OperatingMode].PWM
                Case Else
                    Throw New InvalidEnumArgumentException()
            End Select
        End Get
        Set(ByVal value As OperatingMode)
            ' Only PWM and TSTAT are accepted. SERIAL or any other value raises
            ' InvalidEnumArgumentException and leaves the byte unchanged.
            Select Case value
                Case Is = [OperatingMode].PWM
                    Me.ByteValueAt("_nvFlg3") = (Me.ByteValueAt("_nvFlg3") Or &H80)
                Case Is = [OperatingMode].TSTAT
                    Me.ByteValueAt("_nvFlg3") = (Me.ByteValueAt("_nvFlg3") And &H7F)
                Case Else
                    Throw New InvalidEnumArgumentException()
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for whether slew rate is turned OFF at Start (faster). [_nvFlg3]
    ''' </summary>
    Public Property NoSlewOnStart As Boolean
        Get
            ' _nvFlg3 holds flags &H80 to &H10 in its high nibble and the three-bit output-mode
            ' field (mask &H7) read by GetOutputMode; bit &H8 is not touched here.
            Return (Me.ByteValueAt("_nvFlg3") And &H40) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvFlg3") = (Me.ByteValueAt("_nvFlg3") Or &H40)
            Else
                Me.ByteValueAt("_nvFlg3") = (Me.ByteValueAt("_nvFlg3") And &HBF)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for whether the Amplifier is compensated/calibrated at each start. [_nvFlg3]
    ''' </summary>
    Public Property EnableAmplifierCalibrationAtStarts As Boolean
        Get
            Return (Me.ByteValueAt("_nvFlg3") And &H20) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvFlg3") = (Me.ByteValueAt("_nvFlg3") Or &H20)
            Else
                Me.ByteValueAt("_nvFlg3") = (Me.ByteValueAt("_nvFlg3") And &HDF)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean signifying whether the Serial Timeout is enabled. [_nvFlg3]
    ''' </summary>
    Public Property SerialModeTimeoutEnabled As Boolean
        Get
            Return (Me.ByteValueAt("_nvFlg3") And &H10) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvFlg3") = (Me.ByteValueAt("_nvFlg3") Or &H10)
            Else
                Me.ByteValueAt("_nvFlg3") = (Me.ByteValueAt("_nvFlg3") And &HEF)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for whether to allow reading of the Commanded Torque Parameter when in CCFM Mode. [_nvFlg4]
    ''' </summary>
    Public Property AllowRqstTorqueInCCfmMode As Boolean
        Get
            ' Every bit of _nvFlg4, from &H80 down to &H1, backs one property in this group.
            Return (Me.ByteValueAt("_nvFlg4") And &H80) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvFlg4") = (Me.ByteValueAt("_nvFlg4") Or &H80)
            Else
                Me.ByteValueAt("_nvFlg4") = (Me.ByteValueAt("_nvFlg4") And &H7F)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for whether to allow reading of the Commanded Torque Parameter when in CSpd Mode. [_nvFlg4]
    ''' </summary>
    Public Property AllowRqstTorqueInCSpdMode As Boolean
        Get
            Return (Me.ByteValueAt("_nvFlg4") And &H40) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvFlg4") = (Me.ByteValueAt("_nvFlg4") Or &H40)
            Else
                Me.ByteValueAt("_nvFlg4") = (Me.ByteValueAt("_nvFlg4") And &HBF)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for whether to disallow PV1/PV2 Scratchpad Commands. [_nvFlg4]
    ''' </summary>
    Public Property DisallowPV1PV2ScratchpadCmds As Boolean
        Get
            Return (Me.ByteValueAt("_nvFlg4") And &H20) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvFlg4") = (Me.ByteValueAt("_nvFlg4") Or &H20)
            Else
                Me.ByteValueAt("_nvFlg4") = (Me.ByteValueAt("_nvFlg4") And &HDF)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for whether to allow Scratchpad Commands for Climate Talk. [_nvFlg4]
    ''' </summary>
    Public Property AllowClmtTalkScratchpadCmds As Boolean
        Get
            Return (Me.ByteValueAt("_nvFlg4") And &H10) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvFlg4") = (Me.ByteValueAt("_nvFlg4") Or &H10)
            Else
                Me.ByteValueAt("_nvFlg4") = (Me.ByteValueAt("_nvFlg4") And &HEF)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for whether to allow Commands associated with Blak Box Mode for Climate Talk. [_nvFlg4]
    ''' </summary>
    Public Property AllowClmtTalkBlakBox As Boolean
        Get
            Return (Me.ByteValueAt("_nvFlg4") And &H8) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvFlg4") = (Me.ByteValueAt("_nvFlg4") Or &H8)
            Else
                Me.ByteValueAt("_nvFlg4") = (Me.ByteValueAt("_nvFlg4") And &HF7)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for whether to allow parameter reads/writes from EE to allow RAMP/SOAK with module temperature control. [_nvFlg4]
    ''' </summary>
    Public Property AllowClmtTalkModuleTemp As Boolean
        Get
            Return (Me.ByteValueAt("_nvFlg4") And &H4) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvFlg4") = (Me.ByteValueAt("_nvFlg4") Or &H4)
            Else
                Me.ByteValueAt("_nvFlg4") = (Me.ByteValueAt("_nvFlg4") And &HFB)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for whether the cycle quickly ramps down in Pver2 rather than using normal Slew Rate. [_nvFlg4]
    ''' </summary>
    Public Property Pver2NoSlewOnStop As Boolean
        Get
            Return (Me.ByteValueAt("_nvFlg4") And &H2) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvFlg4") = (Me.ByteValueAt("_nvFlg4") Or &H2)
            Else
                Me.ByteValueAt("_nvFlg4") = (Me.ByteValueAt("_nvFlg4") And &HFD)
            End If
        End Set
    End Property

    ''' <summary>
    ''' [ECM3P0 and higher ONLY] - Boolean value for whether to use the 2P3 method of Torque Calculation
    ''' </summary>
    Public Property ECM2P3TorqueCompatibility As Boolean
        Get
            Return (Me.ByteValueAt("_nvFlg4") And &H1) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvFlg4") = (Me.ByteValueAt("_nvFlg4") Or &H1)
            Else
                Me.ByteValueAt("_nvFlg4") = (Me.ByteValueAt("_nvFlg4") And &HFE)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value to Invert the 0-Line (Humidifier in Summer mode draws a horizontal line along the liquid glycol in the casing). [_nvFlg1_23]
    ''' </summary>
    Public Property Invert0Line As Boolean
        Get
            ' _nvFlg1_23 uses bits &H10, &H2 and &H1.
            Return (Me.ByteValueAt("_nvFlg1_23") And &H10) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvFlg1_23") = (Me.ByteValueAt("_nvFlg1_23") Or &H10)
            Else
                Me.ByteValueAt("_nvFlg1_23") = (Me.ByteValueAt("_nvFlg1_23") And &HEF)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for whether the adjacent table function is heating only. [_nvFlg1_23]
    ''' </summary>
    ''' <remarks>Used to differentiate Summer Mode values of Heat when looking at the adjacent table for the Humidifier</remarks>
    Public Property BackTableHeatOnly As Boolean
        Get
            Return (Me.ByteValueAt("_nvFlg1_23") And &H2) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvFlg1_23") = (Me.ByteValueAt("_nvFlg1_23") Or &H2)
            Else
                Me.ByteValueAt("_nvFlg1_23") = (Me.ByteValueAt("_nvFlg1_23") And &HFD)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean value for whether the Instant OFF at OFF-switch is enabled. [_nvFlg1_23]
    ''' </summary>
    Public Property InstantOffEnabled As Boolean
        Get
            Return (Me.ByteValueAt("_nvFlg1_23") And &H1) <> 0
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                Me.ByteValueAt("_nvFlg1_23") = (Me.ByteValueAt("_nvFlg1_23") Or &H1)
            Else
                Me.ByteValueAt("_nvFlg1_23") = (Me.ByteValueAt("_nvFlg1_23") And &HFE)
            End If
        End Set
    End Property

#End Region

    'Humidifier AC Motor-Specific:
    Public Overrides Property Constant_CFM_Mode As Boolean
        Get
            ' Read back through RegMode from the base class rather than from bit &H8 directly, so
            ' the result follows however the base decodes the regulation bits.
            Return Me.RegMode = RegulationMode.CFM
        End Get
        Set(ByVal value As Boolean)
            ' When the mode is not allowed, any assignment, True included, only clears bit &H8.
            If (Me.Constant_CFM_Mode_Allowed) Then
                If (value = True) Then
                    ' &HE7 clears both &H10 and &H8 before &H8 is set, so this setter never leaves
                    ' CFM and speed regulation set together. Example: &H52 And &HE7 = &H42, then
                    ' Or &H8 = &H4A.
                    Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") And &HE7) Or &H8
                Else
                    Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") And &HF7)
                End If
            Else
                Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") And &HF7)
            End If
        End Set
    End Property

    'Humidifier AC Motor-Specific:
    Public Overrides Property Constant_Speed_Mode As Boolean
        Get
            Return Me.RegMode = RegulationMode.SPEED
        End Get
        Set(ByVal value As Boolean)
            If (Me.Constant_Speed_Mode_Allowed) Then
                If (value = True) Then
                    ' Mirrors Constant_CFM_Mode using bit &H10. Example: &H4A And &HE7 = &H42,
                    ' then Or &H10 = &H52, which drops CFM regulation.
                    Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") And &HE7) Or &H10
                Else
                    Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") And &HEF)
                End If
            Else
                Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") And &HEF)
            End If
        End Set
    End Property

    Default Public Overrides Property Demand(ByVal tapNo As Tap) As Short
        Get
            Throw New NotImplementedException()
        End Get
        Set(ByVal value As Short)
            Throw New NotImplementedException()
        End Set
    End Property

    Protected Overrides Property Discrete_Mode As Boolean
        Get
            ' True exactly when bit &H2 is set, because ORing &H2 into the byte leaves it
            ' unchanged only if the bit was already on.
            If (Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") Or &H2)) Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If (value = True) Then
                ' Clears bits &H4, &H2 and &H1 before setting &H2, so any other input mode held in
                ' those low bits is dropped. Example: &H1D becomes &H18, then &H1A.
                Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") And &HF8)
                Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") Or &H2)
            Else
                ' Clearing only bit &H2 leaves the other low mode bits as they were.
                Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") And &HFD)
            End If
        End Set
    End Property

    Public Overrides Function GetFullOutputTorque() As Double
        Throw New NotImplementedException
    End Function

    Public Overrides ReadOnly Property MotorProductType As ProductTypes
        Get
            Return ProductTypes.LEAPFROG
        End Get
    End Property

    'Not Supported
    Public Overrides Function NumTapsAllowed(ByVal appInputVoltage As Ctl_Voltage_Level) As Short
        Return 0
    End Function

    Public Overrides Property OpMode As OperatingMode
        Get
            ' Checked in priority order: PWM, then discrete, then serial. As overridden in this
            ' class, PWM_Mode and Serial_Input_Mode return False, so each reachable branch yields
            ' TSTAT.
            If (Me.PWM_Mode) Then
                Return OperatingMode.PWM
            ElseIf (Me.Discrete_Mode) Then
                Return OperatingMode.TSTAT
            ElseIf (Me.Serial_Input_Mode) Then
                Return OperatingMode.SERIAL
            Else
                Return OperatingMode.TSTAT 'Assume not implemented yet
            End If
        End Get
        Set(ByVal value As OperatingMode)
            ' TSTAT goes through Discrete_Mode, which also clears the other low mode bits of
            ' _nvFlg1.
            Select Case value
                Case OperatingMode.PWM
                    Me.PWM_Mode = True
                Case OperatingMode.TSTAT
                    Me.Discrete_Mode = True
                Case OperatingMode.SERIAL
                    Me.Serial_Input_Mode = True
                Case Else
                    Throw New InvalidEnumArgumentException(value.ToString)
            End Select
        End Set
    End Property

    Public Overrides Property OutputState As Output_Mode
        Get
            ' Both directions work on the low three bits of _nvFlg3; see GetOutputMode and
            ' SetOutputMode.
            Return Me.GetOutputMode()
        End Get
        Set(ByVal value As Output_Mode)
            Me.SetOutputMode(value)
        End Set
    End Property

    'Communication Properties
    Public Overrides ReadOnly Property ProductionCopyABytesToReadWrite As Short
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyABytesToReadWriteHigh As Byte
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyABytesToReadWriteLow As Byte
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyAStartingOffsetHigh As Byte
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyAStartingOffsetLow As Byte
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWrite As Short
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWriteHigh As Byte
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWriteLow As Byte
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBStartingOffsetHigh As Byte
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBStartingOffsetLow As Byte
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    'Not Supported
    Protected Overrides Property PWM_Mode As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property

    Public Overrides Property Rotation(ByVal tapNo As Tap) As Rotation_Direction
        Get
            Throw New NotImplementedException()
        End Get
        Set(ByVal value As Rotation_Direction)
            Throw New NotImplementedException()
        End Set
    End Property

    Public Overrides ReadOnly Property RptHorsepower As String
        Get
            ' Goes through GetCFMRating, so MSF/MSFL codes 5 to 7 give the same labels as codes 2
            ' to 4. A code of 0 raises InvalidEnumArgumentException instead of reaching "???".
            Select Case Me.CFM_Rating
                Case CFMRatings.CFM_50
                    Return "50 CFM"
                Case CFMRatings.CFM_80
                    Return "80 CFM"
                Case CFMRatings.CFM_90
                    Return "90 CFM"
                Case CFMRatings.CFM_110
                    Return "110 CFM"
                Case Else
                    Return "???"
            End Select
        End Get
    End Property

    'Not Supported
    Protected Overrides Property Serial_Input_Mode As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property

    'Memory Drop Specific Properties
    Public Overrides Property SlewOff(ByVal tapNo As Tap) As Slew_Rate
        Get
            Throw New NotImplementedException()
        End Get
        Set(ByVal value As Slew_Rate)
            Throw New NotImplementedException()
        End Set
    End Property

    Public Overrides Property SlewOn(ByVal tapNo As Tap) As Slew_Rate
        Get
            Throw New NotImplementedException()
        End Get
        Set(ByVal value As Slew_Rate)
            Throw New NotImplementedException()
        End Set
    End Property

    Public Overrides Function SpeedInByte(ByVal SpeedInRPM As Integer) As Short
        Throw New NotImplementedException()
    End Function

    Public Overrides Function SpeedInByte(ByVal SpeedInRPM As Integer, ByVal SpdFactor As Short) As Short
        Throw New NotImplementedException()
    End Function

    Public Overrides Function SpeedInRPM(ByVal Speed As Short) As Integer
        Throw New NotImplementedException()
    End Function

    Public Overrides Function SpeedInRPM(ByVal Speed As Short, ByVal SpdFactor As Short) As Integer
        Throw New NotImplementedException()
    End Function

    Public Overrides Function TapActive(ByVal tapNo As Tap, Optional ByVal NumTaps As Integer = 0) As TapState
        Throw New NotImplementedException()
    End Function

    Public Overrides ReadOnly Property Taps As Short
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' These are fixed transfer sizes. The user-memory block starts at offset 0 (high and low bytes
    ''' both 0), and the pass-mark block is two bytes with an offset high byte of 1.
    ''' </summary>
    Public Overrides ReadOnly Property UserMemoryBytesToReadWrite As Short
        Get
            Return 438
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryPassMarksBytesToReadWrite As Short
        Get
            Return 2
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryPassMarksStartingOffsetHigh As Byte
        Get
            Return 1
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryStartingOffsetHigh As Byte
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryStartingOffsetLow As Byte
        Get
            Return 0
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Maps the low three bits of _nvMax_dTdt to a rating. Codes 1 to 4 are CFM_50 to CFM_110 for
    ''' SSF/SSFL, and codes 5 to 7 are CFM_80 to CFM_110 for MSF/MSFL. Code 0 has no rating and
    ''' throws. Example: &amp;H0E And 7 = 6, which gives CFM_90.
    ''' </summary>
    Private Function GetCFMRating() As CFMRatings
        Dim mask As Integer = 7

        Select Case Me.ByteValueAt("_nvMax_dTdt") And mask
            Case Is = 1
                Return CFMRatings.CFM_50
            Case Is = 2
                Return CFMRatings.CFM_80
            Case Is = 3
                Return CFMRatings.CFM_90
            Case Is = 4
                Return CFMRatings.CFM_110
            Case Is = 5
                Return CFMRatings.CFM_80
            Case Is = 6
                Return CFMRatings.CFM_90
            Case Is = 7
                Return CFMRatings.CFM_110
            Case Else
                Throw New InvalidEnumArgumentException
        End Select
    End Function

    ''' <summary>
    ''' Values below 4 are real enum members and are stored as value + 1, so CFM_80 (value 1)
    ''' becomes code 2. In this class, values of 4 or more come from SetBlowerType, which passes
    ''' CFM_80 + 4 and so on; these are stored as is, so CFM_110 + 4 = 7.
    ''' </summary>
    Private Sub SetCFMRating(ByVal value As CFMRatings)
        If (CType(value, Integer) < 4) Then
            ' And &H0 discards all of the byte's previous bits, so after the write _nvMax_dTdt
            ' holds only the code.
            Me.ByteValueAt("_nvMax_dTdt") = (Me.ByteValueAt("_nvMax_dTdt") And &H0) Or (CType(value, Integer) + 1)
        Else
            Me.ByteValueAt("_nvMax_dTdt") = (Me.ByteValueAt("_nvMax_dTdt") And &H0) Or CType(value, Integer)
        End If
    End Sub

    ''' <summary>
    ''' The family comes from the code: 1 to 4 are SSF/SSFL and 5 to 7 are MSF/MSFL. Unlike
    ''' GetCFMRating, code 0 is not rejected here and counts as SSF/SSFL. The Fan or FanLight
    ''' variant comes from GetFanType, which can throw.
    ''' </summary>
    Private Function GetBlowerType() As BlowerTypes
        If ((Me.ByteValueAt("_nvMax_dTdt") And 7) < 5) Then 'Less than 5 indicates SSF
            If (Me.GetFanType = FanTypes.Fan) Then
                Return BlowerTypes.SSF
            Else
                Return BlowerTypes.SSFL
            End If
        Else
            If (Me.GetFanType = FanTypes.Fan) Then
                Return BlowerTypes.MSF
            Else
                Return BlowerTypes.MSFL
            End If
        End If
    End Function

    ''' <summary>
    ''' Runs in two stages: the stored code is first moved into the chosen family, then the four
    ''' calibration words are written. Both stages use cfm, the rating read before the code is
    ''' rewritten. The rewrite keeps the same rating, so the second stage sees the same value either
    ''' way.
    ''' </summary>
    Private Sub SetBlowerType(ByVal value As BlowerTypes)
        Dim cfm As CFMRatings = Me.CFM_Rating

        ' Only the four named members reach either branch; any other value skips both the code
        ' update and the coefficient writes.
        If (value = BlowerTypes.MSF OrElse value = BlowerTypes.MSFL) Then
            Select Case cfm
                Case CFMRatings.CFM_80
                    ' CFM_80 + 4 is 5, which is outside the enum. SetCFMRating stores it unchanged
                    ' as code 5, which GetCFMRating reads back as CFM_80 and GetBlowerType treats
                    ' as MSF/MSFL.
                    Me.CFM_Rating = CType(CFMRatings.CFM_80 + 4, CFMRatings)
                Case CFMRatings.CFM_90
                    Me.CFM_Rating = CType(CFMRatings.CFM_90 + 4, CFMRatings)
                Case CFMRatings.CFM_110
                    Me.CFM_Rating = CType(CFMRatings.CFM_110 + 4, CFMRatings)
                ' CFM_50 has no MSF/MSFL code, so the stored code is left as it is.
                Case Else
            End Select
        ElseIf (value = BlowerTypes.SSF OrElse value = BlowerTypes.SSFL) Then
            ' Reassigning the same rating through CFM_Rating stores value + 1. This turns an
            ' MSF/MSFL code such as 6 back into SSF/SSFL code 3 for CFM_90.
            Select Case cfm
                Case CFMRatings.CFM_50
                    Me.CFM_Rating = CFMRatings.CFM_50
                Case CFMRatings.CFM_80
                    Me.CFM_Rating = CFMRatings.CFM_80
                Case CFMRatings.CFM_90
                    Me.CFM_Rating = CFMRatings.CFM_90
                Case CFMRatings.CFM_110
                    Me.CFM_Rating = CFMRatings.CFM_110
                Case Else
            End Select
        End If

        ' MSF and MSFL each write a single coefficient set whatever the rating, while SSF and SSFL
        ' pick a set by cfm. Each set writes all four of _nvA1 to _nvA4, so no coefficient from a
        ' previous blower type is left behind.
        Select Case value
            Case Is = BlowerTypes.MSF

                Me.WordValueAt("_nvA1") = 4
                Me.WordValueAt("_nvA2") = 202
                Me.WordValueAt("_nvA3") = 38358
                Me.WordValueAt("_nvA4") = 161

            Case Is = BlowerTypes.MSFL

                Me.WordValueAt("_nvA1") = 0
                Me.WordValueAt("_nvA2") = 171
                Me.WordValueAt("_nvA3") = 41182
                Me.WordValueAt("_nvA4") = 176

            Case Is = BlowerTypes.SSF

                Select Case cfm
                    Case Is = CFMRatings.CFM_50

                        Me.WordValueAt("_nvA1") = 0
                        Me.WordValueAt("_nvA2") = 250
                        Me.WordValueAt("_nvA3") = 51037
                        Me.WordValueAt("_nvA4") = 217

                    Case Is = CFMRatings.CFM_80

                        Me.WordValueAt("_nvA1") = 0
                        Me.WordValueAt("_nvA2") = 245
                        Me.WordValueAt("_nvA3") = 40741
                        Me.WordValueAt("_nvA4") = 172

                    Case Is = CFMRatings.CFM_90

                        Me.WordValueAt("_nvA1") = 0
                        Me.WordValueAt("_nvA2") = 253
                        Me.WordValueAt("_nvA3") = 41436
                        Me.WordValueAt("_nvA4") = 175

                    Case Is = CFMRatings.CFM_110

                        ' These are the same four numbers as the MSF set, so GetFanType reports
                        ' Fan for both, and the two are told apart only by the code in
                        ' _nvMax_dTdt.
                        Me.WordValueAt("_nvA1") = 4
                        Me.WordValueAt("_nvA2") = 202
                        Me.WordValueAt("_nvA3") = 38358
                        Me.WordValueAt("_nvA4") = 161

                    Case Else
                End Select

            Case Is = BlowerTypes.SSFL

                Select Case cfm

                    Case Is = CFMRatings.CFM_50

                        Me.WordValueAt("_nvA1") = 0
                        Me.WordValueAt("_nvA2") = 241
                        Me.WordValueAt("_nvA3") = 49176
                        Me.WordValueAt("_nvA4") = 208

                    Case Is = CFMRatings.CFM_80

                        Me.WordValueAt("_nvA1") = 0
                        Me.WordValueAt("_nvA2") = 252
                        Me.WordValueAt("_nvA3") = 43610
                        Me.WordValueAt("_nvA4") = 184

                    Case Is = CFMRatings.CFM_90

                        Me.WordValueAt("_nvA1") = 0
                        Me.WordValueAt("_nvA2") = 251
                        Me.WordValueAt("_nvA3") = 43107
                        Me.WordValueAt("_nvA4") = 182

                    Case Is = CFMRatings.CFM_110

                        Me.WordValueAt("_nvA1") = 2
                        Me.WordValueAt("_nvA2") = 237
                        Me.WordValueAt("_nvA3") = 39385
                        Me.WordValueAt("_nvA4") = 165

                    Case Else
                End Select

            Case Else

        End Select
    End Sub

    ''' <summary>
    ''' Identifies the variant by comparing each of _nvA1 to _nvA4 with that variant's list of
    ''' values written by SetBlowerType. Each word is checked on its own, so a mixture of values
    ''' from different sets of the same variant still matches.
    ''' </summary>
    Private Function GetFanType() As FanTypes
        Dim a1 As Double = Me.WordValueAt("_nvA1")
        Dim a2 As Double = Me.WordValueAt("_nvA2")
        Dim a3 As Double = Me.WordValueAt("_nvA3")
        Dim a4 As Double = Me.WordValueAt("_nvA4")

        ' The Fan lists collect the MSF set and the SSF sets, and the second branch collects the
        ' MSFL and SSFL sets. The _nvA2 lists share no value, so no image can match both branches.
        If (((a1 = 4) Or (a1 = 0)) AndAlso _
            ((a2 = 202) Or (a2 = 245) Or (a2 = 250) Or (a2 = 253)) AndAlso _
            ((a3 = 38358) Or (a3 = 40741) Or (a3 = 51037) Or (a3 = 41436)) AndAlso _
            ((a4 = 161) Or (a4 = 172) Or (a4 = 217) Or (a4 = 175))) Then

            Return FanTypes.Fan

        ElseIf (((a1 = 0) Or (a1 = 2)) AndAlso _
                ((a2 = 171) Or (a2 = 241) Or (a2 = 252) Or (a2 = 251) Or (a2 = 237)) AndAlso _
                ((a3 = 41182) Or (a3 = 49176) Or (a3 = 43610) Or (a3 = 43107) Or (a3 = 39385)) AndAlso _
                ((a4 = 176) Or (a4 = 208) Or (a4 = 184) Or (a4 = 182) Or (a4 = 165))) Then
            ' Example: MSFL writes 0, 171, 41182 and 176. Because 171 is not in the Fan list for
            ' _nvA2, the first test fails and this branch matches.
            Return FanTypes.FanLight

        Else
            ' Reached when any word is outside both lists, for example an image where all four
            ' words are 0 (0 is allowed for _nvA1 but not for _nvA2).
            Throw New InvalidEnumArgumentException
        End If
    End Function

    Private Function GetOutputMode() As Output_Mode
        ' All eight values of the three-bit field map to a mode, so with this mask the Case Else
        ' is never reached.
        Select Case (Me.ByteValueAt("_nvFlg3") And &H7)
            Case Is = 0
                Return Output_Mode.Output_OFF
            Case Is = 1
                Return Output_Mode.Output_ON
            Case Is = 2
                Return Output_Mode.Output_Blink
            Case Is = 3
                Return Output_Mode.Output_Tach
            Case Is = 4
                Return Output_Mode.Output_Limit_Under_Speed
            Case Is = 5
                Return Output_Mode.Output_Hall
            Case Is = 6
                Return Output_Mode.Output_Limit_Over_Under_Speed
            Case Is = 7
                Return Output_Mode.Output_Limit_Over_Speed
            Case Else
                Throw New InvalidEnumArgumentException
        End Select
    End Function

    Private Sub SetOutputMode(ByVal mode As Output_Mode)
        ' Clears the three-bit field first so that the OR below sets exactly the new code. Without
        ' this step old bits would mix in: Blink (2) written over a stored Tach (3) would stay 3.
        ' Example: &H45 becomes &H40, and Tach then gives &H43.
        Me.ByteValueAt("_nvFlg3") = (Me.ByteValueAt("_nvFlg3") And &HF8)
        Select Case mode
            Case Is = Output_Mode.Output_ON
                Me.ByteValueAt("_nvFlg3") = (Me.ByteValueAt("_nvFlg3") Or &H1)
            Case Is = Output_Mode.Output_Blink
                Me.ByteValueAt("_nvFlg3") = (Me.ByteValueAt("_nvFlg3") Or &H2)
            Case Is = Output_Mode.Output_Tach
                Me.ByteValueAt("_nvFlg3") = (Me.ByteValueAt("_nvFlg3") Or &H3)
            Case Is = Output_Mode.Output_Limit_Under_Speed
                Me.ByteValueAt("_nvFlg3") = (Me.ByteValueAt("_nvFlg3") Or &H4)
            Case Is = Output_Mode.Output_Hall
                Me.ByteValueAt("_nvFlg3") = (Me.ByteValueAt("_nvFlg3") Or &H5)
            Case Is = Output_Mode.Output_Limit_Over_Under_Speed
                Me.ByteValueAt("_nvFlg3") = (Me.ByteValueAt("_nvFlg3") Or &H6)
            Case Is = Output_Mode.Output_Limit_Over_Speed
                Me.ByteValueAt("_nvFlg3") = (Me.ByteValueAt("_nvFlg3") Or &H7)
            ' OFF is code 0, so clearing the field is all it needs. An Output_Mode value not
            ' listed here also leaves the field at 0.
            Case Is = Output_Mode.Output_OFF
        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds _nvPassmarksNew from scratch: bit n of the byte takes bit 0 of the n-th word. The
    ''' words, in order from bit 0 to bit 7, are _NFBurnin, _NPCTInitial, _NFCTHipot, _NPMTinitial,
    ''' _NPMTPostBI, _NPCustInitial, _NPBurnin and _NFMTHipot.
    ''' </summary>
    Public Sub DeterminePassMarks()
        Try
            ' Zeroed first because every later step only ORs bits in, so a bit left from a
            ' previous call would otherwise survive. Example: _NFBurnin = 3 and _NPCTInitial = 1,
            ' with the other words even, gives 1 + 2 = &H03. A word of 2 contributes nothing
            ' because only its bit 0 is used.
            Me.ByteValueAt("_nvPassmarksNew") = 0

            'Build the Binary Flags for Passmarks
            'Burnin
            Me.ByteValueAt("_nvPassmarksNew") = Me.ByteValueAt("_nvPassmarksNew") Or ((Me.WordValueAt("_NFBurnin") And 1) * (2 ^ 0))

            'PCT Initial
            Me.ByteValueAt("_nvPassmarksNew") = Me.ByteValueAt("_nvPassmarksNew") Or ((Me.WordValueAt("_NPCTInitial") And 1) * (2 ^ 1))

            'HiPot Initial
            Me.ByteValueAt("_nvPassmarksNew") = Me.ByteValueAt("_nvPassmarksNew") Or ((Me.WordValueAt("_NFCTHipot") And 1) * (2 ^ 2))

            'PMT Initial
            Me.ByteValueAt("_nvPassmarksNew") = Me.ByteValueAt("_nvPassmarksNew") Or ((Me.WordValueAt("_NPMTinitial") And 1) * (2 ^ 3))

            'PMT PostBI
            Me.ByteValueAt("_nvPassmarksNew") = Me.ByteValueAt("_nvPassmarksNew") Or ((Me.WordValueAt("_NPMTPostBI") And 1) * (2 ^ 4))

            'CustInitial
            Me.ByteValueAt("_nvPassmarksNew") = Me.ByteValueAt("_nvPassmarksNew") Or ((Me.WordValueAt("_NPCustInitial") And 1) * (2 ^ 5))

            'PostBurinin
            Me.ByteValueAt("_nvPassmarksNew") = Me.ByteValueAt("_nvPassmarksNew") Or ((Me.WordValueAt("_NPBurnin") And 1) * (2 ^ 6))

            'HiPot Initial
            Me.ByteValueAt("_nvPassmarksNew") = Me.ByteValueAt("_nvPassmarksNew") Or ((Me.WordValueAt("_NFMTHipot") And 1) * (2 ^ 7))

        Catch ex As Exception
            ' Any exception from a lookup or conversion inside the block is rethrown as
            ' UserMemoryException, with the original as its inner exception. Bits written before
            ' the failure remain in _nvPassmarksNew.
            Throw New UserMemoryException("Unable to determine new PassMarks.", ex)
        End Try
    End Sub

#End Region

End Class
