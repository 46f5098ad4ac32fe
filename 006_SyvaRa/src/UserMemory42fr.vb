'*****************************************************************************************
'* Name:  UserMemory42fr.vb
'* Type:  Concrete Class
'*
'*****************************************************************************************
'* History
'*
'* 01-Mar-2012: Adapted from UserMemory43ch.vb
'*               - Tailored Motor Description Stuff to Bison Series ECMs
'*****************************************************************************************
Imports System.ComponentModel
Imports ECM_Toolbox_Exception_Lib

''' <summary>
''' Presents one ECM_42fr user-memory image as typed motor settings. It reads and writes named
''' locations through ByteValueAt and WordValueAt, and packs modes, output selection, slew rates and
''' ranges into bit fields of flag bytes. Nine tap demands are raw bytes whose meaning depends on
''' the regulation mode, and every conversion to rpm, torque, airflow or percent goes through
''' DemandConvFactor or the speed factor chosen by bit 5 of _nvMFlg2. Setting the discrete, PWM or
''' serial mode calls UpdateSpeedRange, which may flip that bit and then re-encode every stored
''' speed byte for the new factor.
''' </summary>
Public Class UserMemory42fr
   Inherits UserMemory

#Region " Constructors "
   ''' <summary>
   ''' Path goes only to the MemoryMap; the base constructor gets an empty string. Setup runs in a
   ''' fixed order: the image is zeroed, the map is built, defaults are applied, and only then are
   ''' the GUID, voltage settings, secondary memory and archive info created.
   ''' </summary>
   Public Sub New(Optional ByVal Path As String = "")
      MyBase.New("")
      ' GUID updates stay disabled until the last line, so everything done during construction,
      ' including assigning the new GUID, happens with the flag False.
      blnAllowGUIDUpdate = False
      For i As Integer = m_vEE.GetLowerBound(0) To m_vEE.GetUpperBound(0)
         '* ensure that the m_vEE array has the prefix value in
         '   every entry when a new instance is created
         m_vEE(i) = 0
      Next

      ' InitDefaults runs only after Map has been built for ECM_42fr from Path.
      Map = New MemoryMap(ProductTypes.ECM_42fr, Path)
      InitDefaults()

      GUID_ee = Guid.NewGuid()
      m_PgmVolts = "115v"
      ' The secondary memory is created for the same product type, with a full read.
      m_secondaryUserMemory = Globals.NewSecondaryMemory(ProductTypes.ECM_42fr, SecondaryUserMemory.ReadType.Full)
      '* initialize archive info object
      m_archiveInfo = New ECM_Archive_Info()
      ' A new instance starts at Low, so TapActive and Taps use the non-High tap tables until this
      ' is changed.
      ProgramExpectedInputVoltage = Ctl_Voltage_Level.Low

      blnAllowGUIDUpdate = True
   End Sub
#End Region

#Region " Properties "

#Region " Operating Mode "
   ''' <summary>
   ''' The getter goes through RegMode, while the setter writes bits 3 and 4 of _nvFlg1, bit 3 being
   ''' the airflow bit. When the mode is not allowed, or value is False, only bit 3 is cleared and
   ''' bit 4 is left as it was.
   ''' </summary>
   Public Overrides Property Constant_CFM_Mode() As Boolean
      Get
         Return (RegMode = RegulationMode.CFM)
      End Get
      Set(ByVal value As Boolean)
         '* don't do it if it's not allowed
         If Constant_CFM_Mode_Allowed Then
            '* if doing it
            If value = True Then
               ' 231 is &HE7, which clears bits 3 and 4 together before bit 3 is set, so the
               ' airflow and speed bits are never both left set: _nvFlg1 = &H12 becomes &H02 and
               ' then &H0A.
               ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And 231) Or &H8
            Else
               '* not doing it
               ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") And &HF7
            End If
         Else
            ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") And &HF7
         End If
      End Set
   End Property

   ''' <summary>
   ''' Mirror of Constant_CFM_Mode using bit 4 (&amp;H10) of _nvFlg1; a disallowed mode or a False
   ''' value clears only bit 4.
   ''' </summary>
   Public Overrides Property Constant_Speed_Mode() As Boolean
      Get
         Return (RegMode = RegulationMode.SPEED)
      End Get
      Set(ByVal value As Boolean)
         '* don't do it if it's not allowed
         If Constant_Speed_Mode_Allowed Then
            '* if doing it
            If value = True Then
               ' Uses the same &HE7 mask as the airflow setter, so setting speed mode also clears
               ' the airflow bit: &H0A becomes &H02 and then &H12.
               ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And 231) Or &H10
            Else
               '* not doing it
               ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") And &HEF
            End If
         Else
            ByteValueAt("_nvFlg1") = ByteValueAt("_nvFlg1") And &HEF
         End If
      End Set
   End Property

   ''' <summary>
   ''' Default property, so Me(tap) elsewhere in the class reads and writes these bytes. Taps T0 to
   ''' T2 use slots _nvSpd0 to _nvSpd2, and T3 to T8 use _nvSpd6 to _nvSpd11; slots 3 to 5 are never
   ''' touched here. The value is the raw demand byte, not a unit value.
   ''' </summary>
   Default Public Overrides Property Demand(ByVal tapNo As Tap) As Short
      Get
         Select Case tapNo
            Case Tap.T0
               Return Convert.ToInt16(ByteValueAt("_nvSpd0"))
            Case Tap.T1
               Return Convert.ToInt16(ByteValueAt("_nvSpd1"))
            Case Tap.T2
               Return Convert.ToInt16(ByteValueAt("_nvSpd2"))
            Case Tap.T3
               Return Convert.ToInt16(ByteValueAt("_nvSpd6"))
            Case Tap.T4
               Return Convert.ToInt16(ByteValueAt("_nvSpd7"))
            Case Tap.T5
               Return Convert.ToInt16(ByteValueAt("_nvSpd8"))
            Case Tap.T6
               Return Convert.ToInt16(ByteValueAt("_nvSpd9"))
            Case Tap.T7
               Return Convert.ToInt16(ByteValueAt("_nvSpd10"))
            Case Tap.T8
               Return Convert.ToInt16(ByteValueAt("_nvSpd11"))
            Case Else
               Throw New System.ComponentModel.InvalidEnumArgumentException
         End Select
      End Get
      Set(ByVal value As Short)
         ' The range is checked before the tap is examined, so 256 or -1 throws
         ' UserMemoryException whatever the tap, and CByte below cannot overflow.
         If value < 0 Or value > 255 Then Throw New UserMemoryException("Demand value out of range.")

         Select Case tapNo
            Case Tap.T0
               ByteValueAt("_nvSpd0") = CByte(value)
            Case Tap.T1
               ByteValueAt("_nvSpd1") = CByte(value)
            Case Tap.T2
               ByteValueAt("_nvSpd2") = CByte(value)
            Case Tap.T3
               ByteValueAt("_nvSpd6") = CByte(value)
            Case Tap.T4
               ByteValueAt("_nvSpd7") = CByte(value)
            Case Tap.T5
               ByteValueAt("_nvSpd8") = CByte(value)
            Case Tap.T6
               ByteValueAt("_nvSpd9") = CByte(value)
            Case Tap.T7
               ByteValueAt("_nvSpd10") = CByte(value)
            Case Tap.T8
               ByteValueAt("_nvSpd11") = CByte(value)
         End Select
      End Set
   End Property

   ''' <summary>
   ''' Discrete mode is bit 1 of _nvFlg1 with bit 0 clear; bit 2 is not consulted. With both bits 0
   ''' and 1 set, the mode counts neither as discrete nor as PWM.
   ''' </summary>
   Protected Overrides Property Discrete_Mode() As Boolean
      Get
         ' OR-ing a bit into the byte and comparing tests whether that bit is already set: &H02 =
         ' (&H02 Or &H2) is True, while &H03 passes this test but fails the bit 0 test below.
         If ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") Or &H2) Then
            If ByteValueAt("_nvFlg1") <> (ByteValueAt("_nvFlg1") Or &H1) Then
               Return True
            Else
               Return False
            End If
         Else
            Return False
         End If
      End Get
      Set(ByVal value As Boolean)
         If value Then
            ' Bits 0 to 2 are cleared first, so the PWM and serial bits are dropped before bit 1
            ' is set; the three mode bits act as one field.
            ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And &HF8)
            ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") Or &H2)
            ' After the mode bits change, the speed range is re-evaluated for the new mode. The
            ' current range from GetSpeedRange is passed in the Double old-value slot of both
            ' ProperSpeedRange and UpdateSpeedRange, which may rescale all stored speed bytes.
            UpdateSpeedRange(ProperSpeedRange(GetSpeedRange), GetSpeedRange)
         Else
            ' Turning discrete off clears only bit 1 and leaves the speed range and the other mode
            ' bits untouched.
            ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And &HFD)
         End If
      End Set
   End Property

   ''' <summary>
   ''' Full-scale torque for the motor's horsepower, used by TorqueInOzFt, DemandMax,
   ''' DemandConvFactor and HiLimRates; any Horsepower not in the table gives 0.
   ''' </summary>
   Public Overrides Function GetFullOutputTorque() As Double
      Select Case Horsepower
         Case HP.One
            Return 80
         Case HP.OneSpecial
            Return 47
         Case HP.ThreeQuarter
            Return 66
         Case HP.ThreeQuarterSpecial
            Return 66
         Case HP.ThreeQuarterExtraSpecial
            Return 35
         Case HP.OneHalf
            Return 42
         Case HP.OneHalfSpecial
            Return 23
         Case HP.OneThird
            Return 28
         Case HP.OneThirdSpecial
            Return 16
         Case HP.OneThirdExtraSpecial
            Return 28
         Case HP.OneFifteenth
            Return 7
         Case HP.OneQuarter
            Return 22
         Case HP.OneQuarterSpecial
            Return 14.6
         Case HP.OneEighthSpecial
            Return 7
         Case HP.OneEighth
            Return 10.75
         Case Else
            Return 0
      End Select
   End Function

   Public Overrides ReadOnly Property MotorProductType() As ProductTypes
      Get
         Return ProductTypes.ECM_42fr
      End Get
   End Property

   ''' <summary>
   ''' Tap count allowed for an input-voltage level. Low is always 5; High and Both depend on bits 2
   ''' (&amp;H04) and 3 (&amp;H08) of _nvFeatureSet2.
   ''' </summary>
   Public Overrides Function NumTapsAllowed(ByVal appInputVoltage As Ctl_Voltage_Level) As Short
      If appInputVoltage = Ctl_Voltage_Level.Low Then
         Return 5
      Else
         Dim blnFeatureBit2 As Boolean = (ByteValueAt("_nvFeatureSet2") And &H4) > 0
         Dim blnFeatureBit3 As Boolean = (ByteValueAt("_nvFeatureSet2") And &H8) > 0
         If appInputVoltage = Ctl_Voltage_Level.High Then
            ' Bit 2 is tested first, so &H0C gives 0 taps, &H08 gives 1 and neither bit gives 3.
            If blnFeatureBit2 Then
               Return 0
            ElseIf blnFeatureBit3 Then
               Return 1
            Else
               Return 3
            End If
         ElseIf appInputVoltage = Ctl_Voltage_Level.Both AndAlso Not blnFeatureBit2 AndAlso Not blnFeatureBit3 Then
            Return 8
         Else
            Return 0
         End If
      End If
   End Function

   ''' <summary>
   ''' The getter checks PWM, discrete, autoswitch and serial in that order and reports NORUN when
   ''' none matches, so the first test that passes wins. The setter only sets the chosen flag to
   ''' True; clearing the other mode bits is left to that flag's setter, as PWM_Mode, Discrete_Mode
   ''' and Serial_Input_Mode do by masking bits 0 to 2.
   ''' </summary>
   Public Overrides Property OpMode() As OperatingMode
      Get
         If PWM_Mode = True Then
            Return OperatingMode.PWM
         ElseIf Discrete_Mode = True Then
            Return OperatingMode.TSTAT
         ElseIf Autoswitch_Mode = True Then
            Return OperatingMode.AUTOSWITCH
         ElseIf Serial_Input_Mode = True Then
            Return OperatingMode.SERIAL
         Else
            Return OperatingMode.NORUN
         End If
      End Get
      Set(ByVal value As OperatingMode)
         Select Case value
            Case OperatingMode.PWM
               PWM_Mode = True
            Case OperatingMode.TSTAT
               Discrete_Mode = True
            Case OperatingMode.AUTOSWITCH
               Autoswitch_Mode = True
            Case OperatingMode.SERIAL
               Serial_Input_Mode = True
            Case OperatingMode.NORUN
               NoRun_Mode = True
            Case Else
               Throw New InvalidEnumArgumentException(value.ToString)
         End Select
      End Set
   End Property

   ''' <summary>
   ''' The output selection lives in the low three bits of _nvFlg3; GetOutputMode and SetOutputMode
   ''' hold the bit codes.
   ''' </summary>
   Public Overrides Property OutputState() As Output_Mode
      Get
         Return GetOutputMode()
      End Get
      Set(ByVal value As Output_Mode)
         SetOutputMode(value)
      End Set
   End Property

   ''' <summary>
   ''' PWM mode is bit 0 of _nvFlg1 with bit 1 clear, the converse of Discrete_Mode.
   ''' </summary>
   Protected Overrides Property PWM_Mode() As Boolean
      Get
         If ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") Or &H1) Then
            If ByteValueAt("_nvFlg1") <> (ByteValueAt("_nvFlg1") Or &H2) Then
               Return True
            Else
               Return False
            End If
         Else
            Return False
         End If
      End Get
      Set(ByVal value As Boolean)
         If value Then
            ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And &HF8)
            ' Enabling PWM also clears bit 0 of _nvFlg2, which no other mode setter here touches.
            ByteValueAt("_nvFlg2") = (ByteValueAt("_nvFlg2") And &HFE)
            ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") Or &H1)
            UpdateSpeedRange(ProperSpeedRange(GetSpeedRange), GetSpeedRange)
         Else
            ' 254 is &HFE, which clears only bit 0.
            ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And 254)
         End If
      End Set
   End Property

   ''' <summary>
   ''' Serial mode tests only bit 2 of _nvFlg1, so it is True whatever bits 0 and 1 hold. OpMode
   ''' checks it after PWM, discrete and autoswitch, so any of those takes precedence.
   ''' </summary>
   Protected Overrides Property Serial_Input_Mode() As Boolean
      Get
         If ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") Or &H4) Then
            Return True
         Else
            Return False
         End If
      End Get
      Set(ByVal value As Boolean)
         If value Then
            ' Same sequence as the other mode setters: clear bits 0 to 2, set bit 2, then
            ' re-evaluate the speed range.
            ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And &HF8)
            ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") Or &H4)
            UpdateSpeedRange(ProperSpeedRange(GetSpeedRange), GetSpeedRange)
         Else
            ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And &HFB)
         End If
      End Set
   End Property

   ''' <summary>
   ''' Production copy A spans 13 bytes from offset &amp;H00D4, that is 212 to 224. This count and
   ''' the high/low byte pair below must agree: 13 is &amp;H00 high and &amp;H0D low.
   ''' </summary>
   Public Overrides ReadOnly Property ProductionCopyABytesToReadWrite() As Short
      Get
         Return 13
      End Get
   End Property

   Public Overrides ReadOnly Property ProductionCopyABytesToReadWriteHigh() As Byte
      Get
         Return 0
      End Get
   End Property

   Public Overrides ReadOnly Property ProductionCopyABytesToReadWriteLow() As Byte
      Get
         Return 13
      End Get
   End Property

   Public Overrides ReadOnly Property ProductionCopyAStartingOffsetHigh() As Byte
      Get
         Return &H0
      End Get
   End Property

   Public Overrides ReadOnly Property ProductionCopyAStartingOffsetLow() As Byte
      Get
         Return &HD4
      End Get
   End Property

   ''' <summary>
   ''' Copy B is 6 bytes from offset &amp;H0100, that is 256 to 261, split into high and low bytes
   ''' the same way.
   ''' </summary>
   Public Overrides ReadOnly Property ProductionCopyBBytesToReadWrite() As Short
      Get
         Return 6
      End Get
   End Property

   Public Overrides ReadOnly Property ProductionCopyBBytesToReadWriteHigh() As Byte
      Get
         Return 0
      End Get
   End Property

   Public Overrides ReadOnly Property ProductionCopyBBytesToReadWriteLow() As Byte
      Get
         Return 6
      End Get
   End Property

   Public Overrides ReadOnly Property ProductionCopyBStartingOffsetHigh() As Byte
      Get
         Return &H1
      End Get
   End Property

   Public Overrides ReadOnly Property ProductionCopyBStartingOffsetLow() As Byte
      Get
         Return &H0
      End Get
   End Property

#End Region

   ''' <summary>
   ''' Uses the same tap-to-slot layout as Demand, with _nvDelFlg slots; GetRotation and SetRotation
   ''' do the bit work on each flag byte.
   ''' </summary>
   Public Overrides Property Rotation(ByVal tapNo As Tap) As Rotation_Direction
      Get
         Select Case tapNo
            Case Tap.T0
               Return GetRotation(ByteValueAt("_nvDelFlg0"))
            Case Tap.T1
               Return GetRotation(ByteValueAt("_nvDelFlg1"))
            Case Tap.T2
               Return GetRotation(ByteValueAt("_nvDelFlg2"))
            Case Tap.T3
               Return GetRotation(ByteValueAt("_nvDelFlg6"))
            Case Tap.T4
               Return GetRotation(ByteValueAt("_nvDelFlg7"))
            Case Tap.T5
               Return GetRotation(ByteValueAt("_nvDelFlg8"))
            Case Tap.T6
               Return GetRotation(ByteValueAt("_nvDelFlg9"))
            Case Tap.T7
               Return GetRotation(ByteValueAt("_nvDelFlg10"))
            Case Tap.T8
               Return GetRotation(ByteValueAt("_nvDelFlg11"))
            Case Else
               Throw New System.ComponentModel.InvalidEnumArgumentException
         End Select
      End Get
      Set(ByVal value As Rotation_Direction)
         Select Case tapNo
            Case Tap.T0
               ByteValueAt("_nvDelFlg0") = SetRotation(ByteValueAt("_nvDelFlg0"), value)
               ' Taps T0 and T1 also write their direction into _nvVspFlgs, so whichever of the
               ' two is set last decides that byte; the other taps leave it alone.
               ByteValueAt("_nvVspFlgs") = SetRotation(ByteValueAt("_nvVspFlgs"), value)
            Case Tap.T1
               ByteValueAt("_nvDelFlg1") = SetRotation(ByteValueAt("_nvDelFlg1"), value)
               ByteValueAt("_nvVspFlgs") = SetRotation(ByteValueAt("_nvVspFlgs"), value)
            Case Tap.T2
               ByteValueAt("_nvDelFlg2") = SetRotation(ByteValueAt("_nvDelFlg2"), value)
            Case Tap.T3
               ByteValueAt("_nvDelFlg6") = SetRotation(ByteValueAt("_nvDelFlg6"), value)
            Case Tap.T4
               ByteValueAt("_nvDelFlg7") = SetRotation(ByteValueAt("_nvDelFlg7"), value)
            Case Tap.T5
               ByteValueAt("_nvDelFlg8") = SetRotation(ByteValueAt("_nvDelFlg8"), value)
            Case Tap.T6
               ByteValueAt("_nvDelFlg9") = SetRotation(ByteValueAt("_nvDelFlg9"), value)
            Case Tap.T7
               ByteValueAt("_nvDelFlg10") = SetRotation(ByteValueAt("_nvDelFlg10"), value)
            Case Tap.T8
               ByteValueAt("_nvDelFlg11") = SetRotation(ByteValueAt("_nvDelFlg11"), value)
         End Select
      End Set
   End Property

#Region "HP Information"

   ''' <summary>
   ''' Display text only; each special variant shares the fraction text of its base horsepower.
   ''' </summary>
   Public Overrides ReadOnly Property RptHorsepower() As String
      Get
         Select Case Horsepower
            Case HP.ThreeQuarter
               Return "3/4"
            Case HP.OneHalf
               Return "1/2"
            Case HP.OneThird
               Return "1/3"
            Case HP.OneFifth
               Return "1/5"
            Case HP.OneEighth
               Return "1/8"
            Case HP.OneEighthSpecial
               Return "1/8"
            Case HP.OneFifteenth
               Return "1/15"
            Case HP.OneQuarter
               Return "1/4"
            Case HP.OneQuarterSpecial
               Return "1/4"
            Case Else
               Return "???" 'I define this to acknowledge an unknown HP.
         End Select
      End Get
   End Property

#End Region


#Region " Slew Rates "
   '*************************************************************************************************
   '* Slew Down(Off) GET
   '*************************************************************************************************
   Public Overrides Property SlewOff(ByVal tapNo As Tap) As Slew_Rate
      Get
         ' The down (off) slew is the low nibble of each _nvSr byte; taps map to slots as in
         ' Demand.
         Select Case tapNo
            Case Tap.T0
               Return GetSlewRate(ByteValueAt("_nvSr0") And &HF)
            Case Tap.T1
               Return GetSlewRate(ByteValueAt("_nvSr1") And &HF)
            Case Tap.T2
               Return GetSlewRate(ByteValueAt("_nvSr2") And &HF)
            Case Tap.T3
               Return GetSlewRate(ByteValueAt("_nvSr6") And &HF)
            Case Tap.T4
               Return GetSlewRate(ByteValueAt("_nvSr7") And &HF)
            Case Tap.T5
               Return GetSlewRate(ByteValueAt("_nvSr8") And &HF)
            Case Tap.T6
               Return GetSlewRate(ByteValueAt("_nvSr9") And &HF)
            Case Tap.T7
               Return GetSlewRate(ByteValueAt("_nvSr10") And &HF)
            Case Tap.T8
               Return GetSlewRate(ByteValueAt("_nvSr11") And &HF)
            Case Else
               Throw New System.ComponentModel.InvalidEnumArgumentException
         End Select
      End Get
      Set(ByVal value As Slew_Rate)
         ' Rates above 15 are rejected so that the value fits in four bits; the mask below keeps
         ' it there.
         If Convert.ToByte(value) < 0 Or Convert.ToByte(value) > 15 Then Throw New UserMemoryException("Slew Down(Off) value out of range.")
         Dim mask As Byte = (Convert.ToByte(value) And &HF)

         Select Case tapNo
            Case Tap.T0
               ' The high (on) nibble is kept: _nvSr0 = &H5A with rate 3 becomes &H53.
               ByteValueAt("_nvSr0") = mask Or (ByteValueAt("_nvSr0") And &HF0)
            Case Tap.T1
               ByteValueAt("_nvSr1") = mask Or (ByteValueAt("_nvSr1") And &HF0)
            Case Tap.T2
               ByteValueAt("_nvSr2") = mask Or (ByteValueAt("_nvSr2") And &HF0)
            Case Tap.T3
               ByteValueAt("_nvSr6") = mask Or (ByteValueAt("_nvSr6") And &HF0)
            Case Tap.T4
               ByteValueAt("_nvSr7") = mask Or (ByteValueAt("_nvSr7") And &HF0)
            Case Tap.T5
               ByteValueAt("_nvSr8") = mask Or (ByteValueAt("_nvSr8") And &HF0)
            Case Tap.T6
               ByteValueAt("_nvSr9") = mask Or (ByteValueAt("_nvSr9") And &HF0)
            Case Tap.T7
               ByteValueAt("_nvSr10") = mask Or (ByteValueAt("_nvSr10") And &HF0)
            Case Tap.T8
               ByteValueAt("_nvSr11") = mask Or (ByteValueAt("_nvSr11") And &HF0)
         End Select
      End Set
   End Property

   '*************************************************************************************************
   '* Slew Up(On) GET
   '*************************************************************************************************
   Public Overrides Property SlewOn(ByVal tapNo As Tap) As Slew_Rate
      Get
         ' The up (on) slew is the high nibble, shifted down by four before GetSlewRate.
         Select Case tapNo
            Case Tap.T0
               Return GetSlewRate((ByteValueAt("_nvSr0") >> 4) And &HF)
            Case Tap.T1
               Return GetSlewRate((ByteValueAt("_nvSr1") >> 4) And &HF)
            Case Tap.T2
               Return GetSlewRate((ByteValueAt("_nvSr2") >> 4) And &HF)
            Case Tap.T3
               Return GetSlewRate((ByteValueAt("_nvSr6") >> 4) And &HF)
            Case Tap.T4
               Return GetSlewRate((ByteValueAt("_nvSr7") >> 4) And &HF)
            Case Tap.T5
               Return GetSlewRate((ByteValueAt("_nvSr8") >> 4) And &HF)
            Case Tap.T6
               Return GetSlewRate((ByteValueAt("_nvSr9") >> 4) And &HF)
            Case Tap.T7
               Return GetSlewRate((ByteValueAt("_nvSr10") >> 4) And &HF)
            Case Tap.T8
               Return GetSlewRate((ByteValueAt("_nvSr11") >> 4) And &HF)
            Case Else
               Throw New System.ComponentModel.InvalidEnumArgumentException
         End Select
      End Get
      Set(ByVal value As Slew_Rate)
         If Convert.ToByte(value) < 0 Or Convert.ToByte(value) > 15 Then Throw New UserMemoryException("Slew Up(On) value out of range.")
         ' Shifting a rate of 0 to 15 left by four fills only the high nibble.
         Dim mask As Byte = (Convert.ToByte(value) << 4)

         Select Case tapNo
            Case Tap.T0
               ' The low (off) nibble is kept: &H5A with rate 3 becomes &H3A.
               ByteValueAt("_nvSr0") = mask Or (ByteValueAt("_nvSr0") And &HF)
            Case Tap.T1
               ByteValueAt("_nvSr1") = mask Or (ByteValueAt("_nvSr1") And &HF)
            Case Tap.T2
               ByteValueAt("_nvSr2") = mask Or (ByteValueAt("_nvSr2") And &HF)
            Case Tap.T3
               ByteValueAt("_nvSr6") = mask Or (ByteValueAt("_nvSr6") And &HF)
            Case Tap.T4
               ByteValueAt("_nvSr7") = mask Or (ByteValueAt("_nvSr7") And &HF)
            Case Tap.T5
               ByteValueAt("_nvSr8") = mask Or (ByteValueAt("_nvSr8") And &HF)
            Case Tap.T6
               ByteValueAt("_nvSr9") = mask Or (ByteValueAt("_nvSr9") And &HF)
            Case Tap.T7
               ByteValueAt("_nvSr10") = mask Or (ByteValueAt("_nvSr10") And &HF)
            Case Tap.T8
               ByteValueAt("_nvSr11") = mask Or (ByteValueAt("_nvSr11") And &HF)
         End Select
      End Set
   End Property

   ''' <summary>
   ''' The VSP pair packs its off and on rates into the one byte _nvSrVsp, with the same nibble
   ''' layout and range check as the per-tap slews.
   ''' </summary>
   Public Overloads Property VspSlewOff() As Slew_Rate
      Get
         Return GetSlewRate(ByteValueAt("_nvSrVsp") And &HF)
      End Get
      Set(ByVal value As Slew_Rate)
         If Convert.ToByte(value) < 0 Or Convert.ToByte(value) > 15 Then Throw New UserMemoryException("Slew Down(Off) value out of range.")
         Dim mask As Byte = (Convert.ToByte(value) And &HF)
         ByteValueAt("_nvSrVsp") = mask Or (ByteValueAt("_nvSrVsp") And &HF0)
      End Set
   End Property

   Public Overloads Property VspSlewOn() As Slew_Rate
      Get
         Return GetSlewRate((ByteValueAt("_nvSrVsp") >> 4) And &HF)
      End Get
      Set(ByVal value As Slew_Rate)
         If Convert.ToByte(value) < 0 Or Convert.ToByte(value) > 15 Then Throw New UserMemoryException("Slew Up(On) value out of range.")
         Dim mask As Byte = (Convert.ToByte(value) << 4)
         ByteValueAt("_nvSrVsp") = mask Or (ByteValueAt("_nvSrVsp") And &HF)
      End Set
   End Property
#End Region

#Region " Speed Rate Conversion "
   ''' <summary>
   ''' Uses the current range's factor, so the same rpm encodes to a different byte after SpeedRange
   ''' changes.
   ''' </summary>
   Public Overrides Function SpeedInByte(ByVal SpeedInRPM As Integer) As Short
      Return SpeedInByte(SpeedInRPM, SpeedFactor)
   End Function

   Public Overrides Function SpeedInByte(ByVal SpeedInRPM As Integer, ByVal SpdFactor As Short) As Short
      ' byte = rpm * factor / 256, capped at 255; Convert.ToInt16 rounds halves to even. 1000 rpm
      ' gives 171.875, so 172 at factor 44 and 86 at factor 22. The cap means the Low range tops
      ' out near 1484 rpm and the High range near 2967 rpm. A result above 32767 throws
      ' OverflowException before the cap applies.
      Return Math.Min(Convert.ToInt16(SpeedInRPM * SpdFactor / 256), 255)
   End Function

   Public Overrides Function SpeedInRPM(ByVal Speed As Short) As Integer
      Return SpeedInRPM(Speed, SpeedFactor)
   End Function

   ''' <summary>
   ''' Inverse of SpeedInByte: rpm = byte * 256 / factor, rounded half to even. Byte 172 at factor
   ''' 44 is 1000.7, so 1001, and a round trip from 1000 rpm drifts by one. Zero and negative bytes
   ''' come back unchanged.
   ''' </summary>
   Public Overrides Function SpeedInRPM(ByVal Speed As Short, ByVal SpdFactor As Short) As Integer
      If Speed > 0 Then
         Return Convert.ToInt32(CDbl(Speed * 256) / CDbl(SpdFactor))
      Else
         Return Speed
      End If
   End Function
#End Region

#Region " Taps "

   ''' <summary>
   ''' Decides which taps are active for a tap count, using three tables. If
   ''' ProgramExpectedVoltage(True, "") begins with "460", a High input has only T0, and other
   ''' levels use T1, T1+T3 or T1+T3+T4 for 1 to 3 taps. Otherwise a High input has T0 always, plus
   ''' T6, T6+T7 or T6 to T8. Any remaining level falls to the last table, where 1 to 5 taps
   ''' activate T1 up to T1 to T5.
   ''' </summary>
   Public Overrides Function TapActive(ByVal tapNo As Tap, Optional ByVal NumTaps As Integer = 0) As TapState

      ' A negative count disables every tap, T0 included. The default count of 0 leaves only T0
      ' active, and only when the input level is High.
      If NumTaps < 0 Then
         Return TapState.inactive
      ElseIf ProgramExpectedVoltage(True, "").StartsWith("460") Then
         '* DetVolts count is evaluated per application conditions in this command
         '* There is one table in the UM for both control types

         If NumTaps < 0 Then Return TapState.inactive
         ' In the "460" table a High input ignores NumTaps entirely.
         If ProgramExpectedInputVoltage = Ctl_Voltage_Level.High Then
            '* only tap 0 is active for this control type
            Select Case tapNo
               Case Tap.T0
                  Return TapState.active
               Case Else
                  Return TapState.inactive
            End Select
         End If
         If NumTaps < 0 Then Return TapState.inactive
         ' Every path in this branch returns, so a "460" program never reaches the last table.
         If NumTaps < 1 Or NumTaps > 3 Then Return TapState.inactive
         If NumTaps = 1 Then
            Select Case tapNo
               Case Tap.T1
                  Return TapState.active
               Case Else
                  Return TapState.inactive
            End Select
         ElseIf NumTaps = 2 Then
            Select Case tapNo
               Case Tap.T1, Tap.T3
                  Return TapState.active
               Case Else
                  Return TapState.inactive
            End Select
         ElseIf NumTaps = 3 Then
            Select Case tapNo
               ' Slots _nvSpd6 and _nvSpd7 back T3 and T4, which matches the order in which Taps
               ' counts them for this table.
               Case Tap.T1, Tap.T3, Tap.T4
                  Return TapState.active
               Case Else
                  Return TapState.inactive
            End Select
         Else
            Return TapState.inactive
         End If
      Else
         If ProgramExpectedInputVoltage = Ctl_Voltage_Level.High Then
            ' T0 is active for a High input before NumTaps is range-checked, so even a count of 0
            ' or 9 keeps it active.
            If tapNo = Tap.T0 Then Return TapState.active
            ' Counts outside 1 to 3 return here and each of 1 to 3 returns below, so a High input
            ' never reaches the last table.
            If NumTaps < 1 Or NumTaps > 3 Then Return TapState.inactive
            If NumTaps = 1 Then
               Select Case tapNo
                  Case Tap.T6
                     Return TapState.active
                  Case Else
                     Return TapState.inactive
               End Select
            ElseIf NumTaps = 2 Then
               Select Case tapNo
                  Case Tap.T6, Tap.T7
                     Return TapState.active
                  Case Else
                     Return TapState.inactive
               End Select
            ElseIf NumTaps = 3 Then
               Select Case tapNo
                  Case Tap.T6, Tap.T7, Tap.T8
                     Return TapState.active
                  Case Else
                     Return TapState.inactive
               End Select
            End If
            '* Else execution will fall thru to check additional tap conditions
         End If
      End If

      '* In this case is an AC CONTROL MOTOR!!
      If NumTaps < 1 Or NumTaps > 5 Then Return TapState.inactive
      ' Reached only when the "460" test fails and the input level is not High; counts outside 1
      ' to 5 were already turned away just above.
      If NumTaps = 1 Then
         Select Case tapNo
            Case Tap.T1
               Return TapState.active
            Case Else
               Return TapState.inactive
         End Select
      ElseIf NumTaps = 2 Then
         Select Case tapNo
            Case Tap.T1, Tap.T2
               Return TapState.active
            Case Else
               Return TapState.inactive
         End Select
      ElseIf NumTaps = 3 Then
         Select Case tapNo
            Case Tap.T1, Tap.T2, Tap.T3
               Return TapState.active
            Case Else
               Return TapState.inactive
         End Select
      ElseIf NumTaps = 4 Then
         Select Case tapNo
            Case Tap.T1, Tap.T2, Tap.T3, Tap.T4
               Return TapState.active
            Case Else
               Return TapState.inactive
         End Select
      ElseIf NumTaps = 5 Then
         Select Case tapNo
            Case Tap.T1, Tap.T2, Tap.T3, Tap.T4, Tap.T5
               Return TapState.active
            Case Else
               Return TapState.inactive
         End Select
      End If
      Return TapState.inactive
   End Function

   ''' <summary>
   ''' Counts configured taps by finding the highest non-zero demand slot in the table that applies,
   ''' rather than counting non-zero slots, so empty slots below that one are ignored.
   ''' </summary>
   Public Overrides ReadOnly Property Taps() As Short
      Get
         Dim TapsCount As Short
         If ProgramExpectedVoltage(True, "").StartsWith("460") Then
            '* There is one table in the UM for both control types

            If ProgramExpectedInputVoltage = Ctl_Voltage_Level.High Then
               TapsCount = 1
            ElseIf ProgramExpectedInputVoltage = Ctl_Voltage_Level.Low Then
               ' Starts at 1, so Low with every slot zero still reports one tap. _nvSpd7 (T4) and
               ' _nvSpd6 (T3) give 3 and 2, which matches TapActive's T1+T3+T4 set.
               TapsCount = 1
               If ByteValueAt("_nvSpd7") <> 0 Then
                  TapsCount = 3
               ElseIf ByteValueAt("_nvSpd6") <> 0 Then
                  TapsCount = 2
               ElseIf ByteValueAt("_nvSpd1") <> 0 Then
                  TapsCount = 1
               End If
            Else
               ' Any other level, such as Both, reports 8 without reading the slots.
               TapsCount = 8
            End If
         Else
            If ProgramExpectedInputVoltage = Ctl_Voltage_Level.High Then
               ' High uses T6 to T8 (_nvSpd9 to _nvSpd11); unlike Low, all three at zero gives 0
               ' taps.
               If ByteValueAt("_nvSpd11") <> 0 Then
                  TapsCount = 3
               ElseIf ByteValueAt("_nvSpd10") <> 0 Then
                  TapsCount = 2
               ElseIf ByteValueAt("_nvSpd9") <> 0 Then
                  TapsCount = 1
               Else '* no active taps for this motor type
                  Return 0S
               End If
            ElseIf ProgramExpectedInputVoltage = Ctl_Voltage_Level.Low Then
               TapsCount = 1
               ' Example: _nvSpd2 set, _nvSpd6 zero and _nvSpd7 set gives 4, even though T3 is
               ' empty.
               If ByteValueAt("_nvSpd8") <> 0 Then
                  TapsCount = 5
               ElseIf ByteValueAt("_nvSpd7") <> 0 Then
                  TapsCount = 4
               ElseIf ByteValueAt("_nvSpd6") <> 0 Then
                  TapsCount = 3
               ElseIf ByteValueAt("_nvSpd2") <> 0 Then
                  TapsCount = 2
               ElseIf ByteValueAt("_nvSpd1") <> 0 Then
                  TapsCount = 1
               End If
            Else
               TapsCount = 8
            End If
         End If

         Return TapsCount
      End Get
   End Property

#End Region

#Region " Torque Calculations "
   ''' <summary>
   ''' Scales a demand byte by full-scale torque: with 42 for OneHalf, byte 128 gives 42 * 128 / 255
   ''' = 21.08.
   ''' </summary>
   Public Overrides Function TorqueInOzFt(ByVal Torque As Short) As Double
      Return GetFullOutputTorque() * Torque / 255
   End Function
   ''' <summary>
   ''' The pass marks are 2 bytes whose offset high byte is &amp;H01; the user memory itself starts
   ''' at offset &amp;H0000.
   ''' </summary>
   Public Overrides ReadOnly Property UserMemoryPassMarksBytesToReadWrite() As Short
      Get
         Return 2
      End Get
   End Property

   Public Overrides ReadOnly Property UserMemoryPassMarksStartingOffsetHigh() As Byte
      Get
         Return &H1
      End Get
   End Property

   Public Overrides ReadOnly Property UserMemoryStartingOffsetHigh() As Byte
      Get
         Return &H0
      End Get
   End Property

   Public Overrides ReadOnly Property UserMemoryStartingOffsetLow() As Byte
      Get
         Return &H0
      End Get
   End Property

#Region " !!!CAUTION!!! DO NOT MOVE MotorInputsVoltage !!!CAUTION!!! "
   ''' <summary>
   ''' Infers the input level from which tap demands are non-zero, reading them through the default
   ''' Demand property. Any of T1 to T5 marks Low, and any of T0 or T6 to T8 marks High.
   ''' </summary>
   Public Overrides ReadOnly Property MotorInputsVoltage() As Ctl_Voltage_Level
      Get
         ' Both groups non-zero gives Both; for example, T2 and T7 both set.
         If Me(UserMemory.Tap.T1) > 0 OrElse Me(UserMemory.Tap.T2) > 0 OrElse Me(UserMemory.Tap.T3) > 0 OrElse Me(UserMemory.Tap.T4) > 0 OrElse Me(UserMemory.Tap.T5) > 0 Then
            If Me(UserMemory.Tap.T0) > 0 OrElse Me(UserMemory.Tap.T6) > 0 OrElse Me(UserMemory.Tap.T7) > 0 OrElse Me(UserMemory.Tap.T8) > 0 Then
               Return Ctl_Voltage_Level.Both
            End If
         End If
         If Me(UserMemory.Tap.T1) > 0 OrElse Me(UserMemory.Tap.T2) > 0 OrElse Me(UserMemory.Tap.T3) > 0 OrElse Me(UserMemory.Tap.T4) > 0 OrElse Me(UserMemory.Tap.T5) > 0 Then
            Return UserMemory.Ctl_Voltage_Level.Low
         ElseIf Me(UserMemory.Tap.T0) > 0 OrElse Me(UserMemory.Tap.T6) > 0 OrElse Me(UserMemory.Tap.T7) > 0 OrElse Me(UserMemory.Tap.T8) > 0 Then
            Return UserMemory.Ctl_Voltage_Level.High
         Else   '* default is AC SPED motor -- indeterminate
            ' With all nine demands at zero the result falls back to Low.
            Return UserMemory.Ctl_Voltage_Level.Low
         End If
      End Get
   End Property

#End Region

   ''' <summary>
   ''' The control voltage is bit 7 of _nvFlg1: AC clears it and DC sets it, and the other bits are
   ''' preserved.
   ''' </summary>
   Protected Overrides Sub SetControlVoltage(ByVal voltage As Ctl_Voltage)
      Select Case voltage
         Case Ctl_Voltage.AC
            ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And &H7F)
         Case Ctl_Voltage.DC
            ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") Or &H80)
         Case Else
            Throw New System.ComponentModel.InvalidEnumArgumentException()
      End Select
   End Sub

   ''' <summary>
   ''' Matches GetFullOutputTorque for every HP. DemandMaxOriginal uses this table, so
   ''' percent conversions in torque mode use these values.
   ''' </summary>
   Public Overloads Function GetFullOutputTorqueOriginal() As Double
      Select Case Horsepower
         Case HP.One
            Return 80
         Case HP.OneSpecial
            Return 47
         Case HP.ThreeQuarter
            Return 66
         Case HP.ThreeQuarterSpecial
            Return 66
         Case HP.ThreeQuarterExtraSpecial
            Return 35
         Case HP.OneHalf
            Return 42
         Case HP.OneHalfSpecial
            Return 23
         Case HP.OneThird
            Return 28
         Case HP.OneThirdSpecial
            Return 16
         Case HP.OneThirdExtraSpecial
            Return 28
         Case HP.OneFifteenth
            Return 7
         Case HP.OneQuarter
            Return 22
         Case HP.OneQuarterSpecial
            Return 14.6
         Case HP.OneEighthSpecial
            Return 7
         Case HP.OneEighth
            Return 10.75
         Case Else
            Return 0
      End Select
   End Function

   ''' <summary>
   ''' demand * DemandConvFactor, capped at 255. In torque mode the factor is 255 / full torque, so
   ''' a demand of 40 with 80 full scale gives 127.5, which rounds to the even value 128.
   ''' </summary>
   Public Overloads Function TorqueInByte(ByVal demand As Double) As Short
      Return Math.Min(Convert.ToInt16(demand * DemandConvFactor), 255)
   End Function
#End Region

#Region " Air Flow Conversions "
   ''' <summary>
   ''' Rounds half up with Int(x + 0.5), unlike the half-to-even rounding in TorqueInByte. With
   ''' AirflowDemandMax 2040 the factor is 0.125, so 1020 gives 127.5 + 0.5 = 128 and 1019 gives
   ''' 127.
   ''' </summary>
   Public Overloads Function AirflowInByte(ByVal demand As Short) As Short
      Return Math.Min(Convert.ToInt16(Int(demand * DemandConvFactor + 0.5)), 255)
   End Function
#End Region

#Region " Demand Conversions "

   ''' <summary>
   ''' Converts a demand in the current display units to its byte. Percent scales by 255 / 100; 50
   ''' gives 127.5, which the implicit Short conversion rounds to 128. Otherwise the regulation mode
   ''' picks the airflow, torque or speed encoder, and any other mode passes the number through.
   ''' </summary>
   Public Function ProperDemandInByte(ByVal Dmnd As Double) As Short
      If DemandUnits = UnitsType.Percent Then
         Return Dmnd * 255 / 100
      Else
         Select Case RegMode
            Case RegulationMode.CFM
               Return AirflowInByte(Dmnd)
            Case RegulationMode.TORQUE
               Return TorqueInByte(Dmnd)
            Case RegulationMode.SPEED
               Return SpeedInByte(Dmnd)
            Case Else
               Return Dmnd
         End Select
      End If
   End Function

   ''' <summary>
   ''' Inverse of ProperDemandInByte. Percent is byte * 100 / 255, so 128 gives about 50.2. Airflow
   ''' and torque are decoded to English units and then converted to DemandUnits. Speed uses
   ''' DemandInSpeedUnits, which scales by _nvSpdExp rather than by the fixed 256 of SpeedInRPM.
   ''' </summary>
   Public Function ProperDemand(ByVal Dmnd As Short) As Double
      If DemandUnits = UnitsType.Percent Then
         Return (Dmnd * 100) / 255
      Else
         Select Case RegMode
            Case RegulationMode.CFM
               Return ConvertDemand(DemandInAirflowUnits(Dmnd), UnitsType.English, DemandUnits)
            Case RegulationMode.TORQUE
               Return ConvertDemand(DemandInTorqueUnits(Dmnd), UnitsType.English, DemandUnits)
            Case RegulationMode.SPEED
               Return DemandInSpeedUnits(Dmnd, True)
            Case Else
               Return Dmnd
         End Select
      End If
   End Function

   ''' <summary>
   ''' Re-encodes every speed byte after the range bit has changed. Each tap and the PWM minimum and
   ''' maximum are decoded with the old range's factor and encoded again with the current one, so
   ''' SpeedRange must already hold the new range when this runs. Going from Low to High turns byte
   ''' 172 into 1001 rpm and then into 86.
   ''' </summary>
   Private Sub UpdateDemands(ByVal OldSpeedRange As Speed_Range, ByVal OldSpeedValue As Double)
      Dim dReturn As Double

      For i As Short = 0 To 8
         dReturn = SpeedInRPM(Me(CType(i, Tap)), SpeedFactor(OldSpeedRange))
         Me(CType(i, Tap)) = SpeedInByte(dReturn)
      Next

      'update min/max pwm speeds
      dReturn = SpeedInRPM(PWMDemand(PWMDemandLevel.Min), SpeedFactor(OldSpeedRange))
      ' The PWM limits are rewritten only when their decoded rpm differs from OldSpeedValue; the
      ' nine taps are rewritten every time.
      If dReturn <> OldSpeedValue Then PWMDemand(PWMDemandLevel.Min) = SpeedInByte(dReturn)

      dReturn = SpeedInRPM(PWMDemand(PWMDemandLevel.Max), SpeedFactor(OldSpeedRange))
      If dReturn <> OldSpeedValue Then PWMDemand(PWMDemandLevel.Max) = SpeedInByte(dReturn)
   End Sub

   ''' <summary>
   ''' Decides which range the stored demands need: High when any relevant demand decodes above 1484
   ''' rpm and differs from f_OldSpeedValue, otherwise Low. Discrete and autoswitch check the nine
   ''' taps, PWM and autoswitch check the PWM minimum and maximum, and other modes give Low.
   ''' Decoding uses the current factor, so while the range is Low the largest byte, 255, decodes to
   ''' 1484 and cannot pass the threshold.
   ''' </summary>
   Private Function ProperSpeedRange(ByVal f_OldSpeedValue As Double) As Speed_Range
      ProperSpeedRange = Speed_Range.Low

      Dim dReturn As Double
      ' OpMode is read once so that all the checks below see the same mode.
      Dim currentMode As OperatingMode = OpMode
      If currentMode = OperatingMode.TSTAT Or currentMode = OperatingMode.AUTOSWITCH Then
         'loop thru the discrete speeds and check for speed dependent info
         '   if so set to high
         For i As Short = 0 To 8
            dReturn = SpeedInRPM(Me(CType(i, Tap)))
            If dReturn <> f_OldSpeedValue AndAlso dReturn > 1484 Then ProperSpeedRange = Speed_Range.High
         Next
      End If

      If currentMode = OperatingMode.PWM Or currentMode = OperatingMode.AUTOSWITCH Then
         'check min/max pwm speeds for speed dependent info...if so set to high
         dReturn = SpeedInRPM(PWMDemand(PWMDemandLevel.Min))
         If dReturn <> f_OldSpeedValue AndAlso dReturn > 1484 Then ProperSpeedRange = Speed_Range.High

         dReturn = SpeedInRPM(PWMDemand(PWMDemandLevel.Max))
         If dReturn <> f_OldSpeedValue AndAlso dReturn > 1484 Then ProperSpeedRange = Speed_Range.High
      End If
   End Function

   ''' <summary>
   ''' The target range is High only for a speed above 1484 in speed regulation, and nothing happens
   ''' when the range already matches. A move to Low is refused while ProperSpeedRange still wants
   ''' High, so stored demands above 1484 rpm keep the range at High. When the range does change,
   ''' the old range is remembered, the bit is written, and UpdateDemands re-encodes all speed bytes
   ''' from the old factor to the new one.
   ''' </summary>
   Public Sub UpdateSpeedRange(ByVal NewSpeedValue As Double, ByVal OldSpeedValue As Double)
      Dim s_RangeToCheck As Speed_Range = Speed_Range.Low
      Dim s_RollbackSpeedRange As Speed_Range = SpeedRange

      If NewSpeedValue > 1484 AndAlso Me.RegMode = RegulationMode.SPEED Then s_RangeToCheck = Speed_Range.High

      If SpeedRange = s_RangeToCheck OrElse (s_RangeToCheck <> ProperSpeedRange(OldSpeedValue) AndAlso s_RangeToCheck <> Speed_Range.High) Then Exit Sub

      SpeedRange = s_RangeToCheck
      ' Example of a change from High to Low: byte 86 decodes at factor 22 to 1001 rpm and
      ' re-encodes at factor 44 to 172.
      UpdateDemands(s_RollbackSpeedRange, OldSpeedValue)
   End Sub

   ''' <summary>
   ''' Factor for the range currently held in bit 5 of _nvMFlg2.
   ''' </summary>
   Public Overloads ReadOnly Property SpeedFactor() As Short
      Get
         Return SpeedFactor(SpeedRange)
      End Get
   End Property

   ''' <summary>
   ''' Since byte = rpm * factor / 256, one byte step is about 5.8 rpm in Low (44) and about 11.6
   ''' rpm in High (22).
   ''' </summary>
   Public Overloads ReadOnly Property SpeedFactor(ByVal SpdRng As Speed_Range) As Short
      Get
         Select Case SpdRng
            Case Speed_Range.Low
               Return 44
            Case Speed_Range.High
               Return 22
            Case Else
               Throw New InvalidEnumArgumentException
         End Select
      End Get
   End Property

   ''' <summary>
   ''' Setting this writes only the range bit; UpdateSpeedRange is the path that also rescales the
   ''' stored demands.
   ''' </summary>
   Public Property SpeedRange() As Speed_Range
      Get
         Return GetSpeedRange()
      End Get
      Set(ByVal value As Speed_Range)
         SetSpeedRange(value)
      End Set
   End Property

   ''' <summary>
   ''' Bit 7 of _nvMFlg1: clear is Low and set is High.
   ''' </summary>
   Public Property PWMFrequencyRange() As PWM_Frequency_Range
      Get
         Return GetPWMFrequencyRange()
      End Get
      Set(ByVal value As PWM_Frequency_Range)
         SetPWMFrequencyRange(value)
      End Set
   End Property

#End Region

#Region " High Limit / Circulator Settings "
   '* MFLG2 bit 5 used to determine mode:  reset = Low Speed Mode set = High Speed Mode

   Public Property MultHiLimitSpeed(Optional ByVal truncate As Boolean = False) As Short
      Get
         ' The limit is decoded with the High factor 22 whatever SpeedRange holds;
         ' SetMultHiLimitSpeed encodes it the same way.
         Return GetMultHiLimitSpeed()
      End Get
      Set(ByVal value As Short)
         SetMultHiLimitSpeed(value)
      End Set
   End Property

   ''' <summary>
   ''' A raw byte in _nvCutNL with no unit conversion; the setter keeps only the low eight bits, so
   ''' 300 is stored as 44.
   ''' </summary>
   Public Property MultHiLimitRate() As Short
      Get
         Return Convert.ToInt16(ByteValueAt("_nvCutNL"))
      End Get
      Set(ByVal value As Short)
         ByteValueAt("_nvCutNL") = value And &HFF
      End Set
   End Property
#End Region

#Region " Multiple High Speed Limits "
   ''' <summary>
   ''' DemandInSpeedUnits computes round(byte / speed factor * 2 ^ _nvSpdExp) and multiplies by this
   ''' factor, which is 1 here.
   ''' </summary>
   Public ReadOnly Property DemandScaleFactor() As Short
      Get
         Return 1
      End Get
   End Property

   ''' <summary>
   ''' This is the negated exponent, so dividing by 2 ^ DemandShiftFactor is the same as multiplying
   ''' by 2 ^ _nvSpdExp.
   ''' </summary>
   Public ReadOnly Property DemandShiftFactor() As Short
      Get
         Return -DemandSpeedExponent
      End Get
   End Property

   ''' <summary>
   ''' The raw value of _nvSpdExp; with 8, the speed decoders agree with SpeedInRPM's fixed divisor
   ''' of 256.
   ''' </summary>
   Public ReadOnly Property DemandSpeedExponent() As Short
      Get
         Return GetDemandSpeedExponent()
      End Get
   End Property

#Region " Demand Speed Exponent "
   Private Function GetDemandSpeedExponent() As Short
      Return Convert.ToInt16(ByteValueAt("_nvSpdExp"))
   End Function
#End Region

   ''' <summary>
   ''' Same 44 and 22 as SpeedFactor, chosen from the current SpeedRange.
   ''' </summary>
   Public ReadOnly Property DemandSpeedFactor() As Short  'Equivalent to old RPM Scaling Factor
      Get
         If SpeedRange = Speed_Range.High Then
            'High Speed Mode
            Return 22
         Else
            'Low Speed Mode
            Return 44
         End If
      End Get
   End Property
#End Region

#Region " A1-A4 Constant "
   ''' <summary>
   ''' Reads decode the stored byte or word, and writes clamp and encode, with Emulate2P3 choosing
   ''' single-precision arithmetic. Values survive a round trip only to the byte or word resolution.
   ''' </summary>
   Public Property DemandConstant_Airflow(ByVal Constant As ConstantLetter, Optional ByVal Emulate2P3 As Boolean = False) As Double
      Get
         Return GetDemandConstant(Constant)
      End Get
      Set(ByVal value As Double)
         SetDemandConstant(Constant, value, Emulate2P3)
      End Set
   End Property

   ''' <summary>
   ''' Decoded ranges: A1 is 1 to 2 and A2 is 0 to 1, both in steps of 1/255; A4 is 0 to 2 in steps
   ''' of 2/255; A3 is stored as a 16-bit base-2 logarithm. Example: an A1 byte of 128 gives 1.502.
   ''' </summary>
   Private Function GetDemandConstant(ByVal constant As ConstantLetter) As Double
      Select Case constant
         Case ConstantLetter.A1
            Return CDbl(ByteValueAt(LookupDemandConstantTag(constant))) / 255 + 1
         Case ConstantLetter.A2
            Return ByteValueAt(LookupDemandConstantTag(constant)) / 255
         Case ConstantLetter.A3
            '* A3 is an exponential constant stored as a 16 bit value:
            '   the high byte and the low byte are combined into the exponent
            '   that is given to Math.Exp()
            Dim word As Integer = WordValueAt(LookupDemandConstantTag(constant))
            ' The high byte is the integer part and the low byte the fraction of one fixed-point
            ' number, so e / 16 + m / 4096 equals the whole word W / 4096.
            Dim mantissa As Short = word And &HFF
            Dim exponent As Short = (word And &HFF00) >> 8
            ' exp(x * 2 * ln 2) is 2 ^ (2x), so the result is 1 / 2 ^ (W / 2048). Word &H5000
            ' (20480) gives 2 ^ 10 = 1024, so A3 = 1/1024.
            Dim expValue As Double = Math.Exp((CDbl(exponent) / 16 + CDbl(mantissa) / 4096) * 2 * Math.Log(2))

            If expValue = 0 Then
               Return 1
            Else
               Return 1 / expValue
            End If
         Case ConstantLetter.A4
            ' A byte of 255 gives 2.0, and 128 gives about 1.004.
            Return CDbl(ByteValueAt(LookupDemandConstantTag(constant))) * 2 / 255
         Case Else
            Throw New InvalidEnumArgumentException()
      End Select
   End Function

   ''' <summary>
   ''' Maps each letter to its memory tag; an unknown letter throws InvalidDataException before
   ''' anything is read or written.
   ''' </summary>
   Private Shared Function LookupDemandConstantTag(ByVal constant As ConstantLetter) As String
      Select Case constant
         Case ConstantLetter.A1
            Return "_nvA1"
         Case ConstantLetter.A2
            Return "_nvA2"
         Case ConstantLetter.A3
            Return "_nvA3"
         Case ConstantLetter.A4
            Return "_nvA4"
         Case Else
            Throw New System.IO.InvalidDataException("Invalid demand constant letter value")
      End Select
   End Function

   ''' <summary>
   ''' Clamps the value into each constant's range, then stores the inverse of GetDemandConstant's
   ''' decoding. Both branches use the same limits and formulas and differ only in whether the
   ''' arithmetic runs on a Single copy or on the Double itself. CShort and CInt round halves to
   ''' even.
   ''' </summary>
   Private Sub SetDemandConstant(ByVal constant As ConstantLetter, ByVal value As Double, Optional ByVal Emulate2P3 As Boolean = False)
      If Emulate2P3 Then
         '* Emulation of the Srv2P3, in which all constants were handled
         '  as floats making it necessary to typecast them so that they
         '  could be subjected to bounds checking.
         '  Used for UM 43cs & 43ch
         Dim adj_value As Single = CSng(value)
         Select Case constant
            Case ConstantLetter.A1
               If adj_value > 2.0F Then
                  adj_value = 2.0F
               ElseIf adj_value < 1.0F Then
                  adj_value = 1.0F
               End If
               ' An A1 of 1.5 gives 127.5, stored as 128, which reads back as 1.502.
               Dim unscaledValue As Short = CShort((adj_value - 1.0F) * 255)
               ByteValueAt(LookupDemandConstantTag(constant)) = unscaledValue And &HFF
            Case ConstantLetter.A2
               If adj_value > 1.0F Then
                  adj_value = 1.0F
               ElseIf adj_value < 0.0F Then
                  adj_value = 0.0F
               End If
               Dim unscaledValue As Short = CShort(adj_value * 255)
               ByteValueAt(LookupDemandConstantTag(constant)) = unscaledValue And &HFF
            Case ConstantLetter.A3
               ' These limits keep the encoded word within 16 bits: 0.001 encodes to about 20410,
               ' and 2.34E-10 to about 65520.
               If adj_value > 0.001F Then
                  adj_value = 0.001F
               ElseIf adj_value < 2.34E-10F Then
                  adj_value = 2.34E-10F
               End If
               ' log2(1 / A3) / 2 * 4096 is the word W; 1/1024 gives exactly 20480, or &H5000, the
               ' word used in GetDemandConstant's example.
               Dim unscaledValue As Integer = CInt((Math.Log(1 / adj_value) / Math.Log(2)) / 2 * 4096)
               WordValueAt(LookupDemandConstantTag(constant)) = unscaledValue And &HFFFF
            Case ConstantLetter.A4
               If adj_value > 2.0F Then
                  adj_value = 2.0F
               ElseIf adj_value < 0.0F Then
                  adj_value = 0.0F
               End If
               ' An A4 of 1.0 gives 127.5, stored as 128.
               Dim unscaledValue As Short = CShort((adj_value * 255) / 2)
               ByteValueAt(LookupDemandConstantTag(ConstantLetter.A4)) = unscaledValue And &HFF
            Case Else
         End Select
      Else
         '* Treats the constants as doubles for pass by value to the
         '  scaling functions.  Permits faithful scaling since there
         '  are no intermediate type conversions
         '  Used for Bison 4-bit
         '
         Select Case constant
            Case ConstantLetter.A1
               If value > 2 Then
                  value = 2
               ElseIf value < 1 Then
                  value = 1
               End If
               Dim unscaledValue As Short = CShort((value - 1) * 255)
               ByteValueAt(LookupDemandConstantTag(constant)) = unscaledValue And &HFF
            Case ConstantLetter.A2
               If value > 1 Then
                  value = 1
               ElseIf value < 0 Then
                  value = 0
               End If
               Dim unscaledValue As Short = CShort(value * 255)
               ByteValueAt(LookupDemandConstantTag(constant)) = unscaledValue And &HFF
            Case ConstantLetter.A3
               ' Same A3 limits as the Single branch, here compared as Doubles.
               If value > 0.001 Then
                  value = 0.001
               ElseIf value < 2.34E-10 Then
                  value = 2.34E-10
               End If
               Dim unscaledValue As Integer = CInt((Math.Log(1 / value) / Math.Log(2)) / 2 * 4096)
               WordValueAt(LookupDemandConstantTag(constant)) = unscaledValue And &HFFFF
            Case ConstantLetter.A4
               If value > 2.0R Then
                  value = 2.0R
               ElseIf value < 0.0R Then
                  value = 0.0R
               End If
               Dim unscaledValue As Short = CShort(value * 255 / 2)
               ByteValueAt(LookupDemandConstantTag(ConstantLetter.A4)) = unscaledValue And &HFF
            Case Else
         End Select
      End If
   End Sub
#End Region

#Region " Air Flow Constants "
   ''' <summary>
   ''' Kept only in this object, not in the memory image; one slot per constant letter.
   ''' </summary>
   Private _origAFConstants(3) As Double
   Public Property OriginalAirflowConstant(ByVal constant As ConstantLetter) As Double
      Get
         ' Indexed by the ConstantLetter value minus one; a value that falls outside 0 to 3 throws
         ' IndexOutOfRangeException.
         Return _origAFConstants(constant - 1)
      End Get
      Set(ByVal value As Double)
         _origAFConstants(constant - 1) = value
      End Set
   End Property
#End Region

#Region " Auxilliary Features "
#Region " Setup Flags "
   ''' <summary>
   ''' Stored in _nvCfmScl in the form produced by CalcMultAuxOutBlink. That conversion is its own
   ''' inverse, so the same call converts in both directions.
   ''' </summary>
   Public Property MultAuxOutBlink(Optional ByVal truncate As Boolean = False) As Double
      Get
         ' Reading while 0 is stored writes 1 into _nvCfmScl, so a get can change the image and a
         ' 0 byte is never decoded.
         If ByteValueAt("_nvCfmScl") = 0 Then
            ByteValueAt("_nvCfmScl") = 1
         End If
         Return CalcMultAuxOutBlink(ByteValueAt("_nvCfmScl"))
      End Get
      Set(ByVal value As Double)
         ' 0 stores 0, and results over 255 store 255; otherwise the byte is rounded half to even,
         ' or truncated when truncate is True.
         If value = 0 Then
            ByteValueAt("_nvCfmScl") = 0
         ElseIf CalcMultAuxOutBlink(value) > 255 Then
            ByteValueAt("_nvCfmScl") = 255
         Else
            If truncate = True Then
               ByteValueAt("_nvCfmScl") = Convert.ToByte(Int(CalcMultAuxOutBlink(value)))
            Else
               ByteValueAt("_nvCfmScl") = Convert.ToByte(Math.Round(CalcMultAuxOutBlink(value)))
            End If
         End If

      End Set
   End Property

   ''' <summary>
   ''' Computes 2560 / (value * DemandConvFactor). With a factor of 0.125 (CFM with AirflowDemandMax
   ''' 2040), byte 100 gives 204.8, and 204.8 gives back 100.
   ''' </summary>
   Public Function CalcMultAuxOutBlink(ByVal value As Double) As Double
      Return 2560 / (value * DemandConvFactor)
   End Function
#End Region

   Public Property FeedbackCoeffP() As Short
      Get
         Return ByteValueAt("_nvFbkKp")
      End Get
      Set(ByVal value As Short)
         ' The feedback coefficients are raw bytes, and CByte throws OverflowException for values
         ' outside 0 to 255.
         ByteValueAt("_nvFbkKp") = CByte(value)
      End Set
   End Property

   Public Property FeedbackCoeffI() As Short
      Get
         Return ByteValueAt("_nvFbkKi")
      End Get
      Set(ByVal value As Short)
         ByteValueAt("_nvFbkKi") = CByte(value)
      End Set
   End Property

   Public Property FeedbackCoeffD() As Short
      Get
         Return ByteValueAt("_nvFbkKd")
      End Get
      Set(ByVal value As Short)
         ByteValueAt("_nvFbkKd") = CByte(value)
      End Set
   End Property
#End Region

   '*************************************************************************************************
   '* ECM OUTPUT MODE GET
   '*************************************************************************************************
   Private Function GetOutputMode() As Output_Mode
      ' The output mode is the low three bits of _nvFlg3; codes 0, 2, 3, 4, 6 and 7 are defined.
      Select Case ByteValueAt("_nvFlg3") And &H7
         Case &H0
            Return Output_Mode.Output_OFF
         Case &H2
            Return Output_Mode.Output_Blink
         Case &H3
            Return Output_Mode.Output_Tach
         Case &H4
            Return Output_Mode.Output_Limit_Under_Speed
         Case &H6
            Return Output_Mode.Output_Limit_Over_Under_Speed
         Case &H7
            Return Output_Mode.Output_Limit_Over_Speed
         ' Codes 1 and 5 have no mode, so they throw.
         Case Else
            Throw New InvalidEnumArgumentException
      End Select
   End Function

   '*************************************************************************************************
   '* ECM OUTPUT MODE SET
   '*************************************************************************************************
   Private Sub SetOutputMode(ByVal mode As Output_Mode)
      '* first clear all the bits
      ByteValueAt("_nvFlg3") = ByteValueAt("_nvFlg3") And &HF8

      '* now set the appropriate bits
      Select Case mode
         ' The low three bits were just cleared, so Output_OFF, which has no case, leaves code 0
         ' while the upper five bits survive: &HA5 set to Tach becomes &HA3.
         Case Output_Mode.Output_Blink
            ByteValueAt("_nvFlg3") = ByteValueAt("_nvFlg3") Or &H2
         Case Output_Mode.Output_Tach
            ByteValueAt("_nvFlg3") = ByteValueAt("_nvFlg3") Or &H3
         Case Output_Mode.Output_Limit_Under_Speed
            ByteValueAt("_nvFlg3") = ByteValueAt("_nvFlg3") Or &H4
         Case Output_Mode.Output_Limit_Over_Under_Speed
            ByteValueAt("_nvFlg3") = ByteValueAt("_nvFlg3") Or &H6
         Case Output_Mode.Output_Limit_Over_Speed
            ByteValueAt("_nvFlg3") = ByteValueAt("_nvFlg3") Or &H7
      End Select
   End Sub

   '*************************************************************************************************
   '* ECM SPEED RANGE GET
   '*************************************************************************************************
   Private Function GetSpeedRange() As Speed_Range
      ' Tests bit 5 of _nvMFlg2: if clearing the bit leaves the byte unchanged, the bit was clear
      ' and the range is Low.
      If ByteValueAt("_nvMFlg2") = ClearBit(ByteValueAt("_nvMFlg2"), 5) Then
         Return Speed_Range.Low
      Else
         Return Speed_Range.High
      End If
   End Function

   '*************************************************************************************************
   '* ECM SPEED RANGE SET
   '*************************************************************************************************
   Private Sub SetSpeedRange(ByVal s_NewSpeedRange As Speed_Range)
      Select Case s_NewSpeedRange
         Case Speed_Range.Low
            ByteValueAt("_nvMFlg2") = ClearBit(ByteValueAt("_nvMFlg2"), 5)
         Case Speed_Range.High
            ByteValueAt("_nvMFlg2") = SetBit(ByteValueAt("_nvMFlg2"), 5)
      End Select
   End Sub

   '*************************************************************************************************
   '* ECM PWM FREQUENCY GET
   '*************************************************************************************************
   Private Function GetPWMFrequencyRange() As PWM_Frequency_Range
      ' Same compare-with-cleared test, applied to bit 7 of _nvMFlg1.
      If ByteValueAt("_nvMFlg1") = ClearBit(ByteValueAt("_nvMFlg1"), 7) Then
         Return PWM_Frequency_Range.Low
      Else
         Return PWM_Frequency_Range.High
      End If
   End Function

   '*************************************************************************************************
   '* ECM PWM FREQUENCY SET
   '*************************************************************************************************
   Private Sub SetPWMFrequencyRange(ByVal Range As PWM_Frequency_Range)
      Select Case Range
         Case PWM_Frequency_Range.Low
            ByteValueAt("_nvMFlg1") = ClearBit(ByteValueAt("_nvMFlg1"), 7)
         Case PWM_Frequency_Range.High
            ByteValueAt("_nvMFlg1") = SetBit(ByteValueAt("_nvMFlg1"), 7)
      End Select
   End Sub

   '* Airflows are fixed at 2000 cfm
   Public Overrides Function GetFullOutputAirflow() As Short
      ' Used as the airflow full scale by DemandMax and as the fallback when _nvMaxCFM is 0.
      Return 2000
   End Function

   Private Function GetMultHiLimitSpeed() As Short
      ' Decodes _nvCutOff with the same factor 22 that SetMultHiLimitSpeed uses. With _nvSpdExp 8,
      ' byte 172 gives 172 / 22 * 256 = 2001.
      Return DemandInSpeedUnits(ByteValueAt("_nvCutOff"), 22, False)
   End Function

   '*******************************************************************************
   'Purpose:  Convert Demand from Bit Setting to Desired Units
   '*******************************************************************************
   Public Overloads Function DemandInSpeedUnits(ByVal demandInByte As Short, Optional ByVal limit As Boolean = True) As Short
      ' Divides the byte by DemandSpeedFactor, scales by 2 ^ _nvSpdExp, rounds half to even, then
      ' multiplies by DemandScaleFactor. With exponent 8 and factor 44, byte 172 gives 1001.
      Return Convert.ToInt16(Math.Round((demandInByte / DemandSpeedFactor) / 2 ^ DemandShiftFactor) * DemandScaleFactor)
   End Function


   ''' <summary>
   ''' Same formula with an explicit factor, so a caller can decode in a range other than the
   ''' current one.
   ''' </summary>
   Public Overloads Function DemandInSpeedUnits(ByVal demandInByte As Short, ByVal spdFactor As Short, Optional ByVal limit As Boolean = True) As Short
      Return Convert.ToInt16(Math.Round((demandInByte / spdFactor) / 2 ^ DemandShiftFactor) * DemandScaleFactor)
   End Function

   '*******************************************************************************
   'Purpose:  Convert Demand from Bit Setting to Desired Units
   '*******************************************************************************
   Public Overloads Function DemandInTorqueUnits(ByVal demandInByte As Short) As Double
      ' Zero and negative bytes are returned unchanged; otherwise the result is byte /
      ' DemandConvFactor. With 80 full-scale torque, 128 gives 128 / 3.1875 = 40.16.
      If demandInByte > 0 Then
         Return Convert.ToDouble(demandInByte / DemandConvFactor)
      Else
         Return demandInByte
      End If
   End Function

   '*******************************************************************************
   'Purpose:  Convert Demand from Bit Setting to Desired Units
   '*******************************************************************************
   Public Overloads Function DemandInAirflowUnits(ByVal demandInByte As Short) As Short
      ' Same as the torque decoder, but rounded half to even to a whole Short: 128 at factor 0.125
      ' gives 1024.
      If demandInByte > 0 Then
         Return Convert.ToInt16(demandInByte / DemandConvFactor)
      Else
         Return demandInByte
      End If
   End Function

   ''' <summary>
   ''' Full scale in the current regulation mode: a fixed 2000 for airflow, SpeedDemandMax for speed
   ''' and the torque table otherwise. For airflow, DemandConvFactor uses AirflowDemandMax instead
   ''' of this value.
   ''' </summary>
   Public ReadOnly Property DemandMax() As Double
      Get
         If Me.RegMode = RegulationMode.CFM Then
            Return GetFullOutputAirflow()
         ElseIf Me.RegMode = RegulationMode.SPEED Then
            Return SpeedDemandMax
         Else
            Return GetFullOutputTorque()
         End If
      End Get
   End Property

   '* this property exists b/c for this motor, the ProperDemand and DemandMax properties
   '  have been modified.
   '  However, they rely on other routines whose results depend on each
   '  other as follows:
   '       Demand is needed in % terms to convert from bit terms
   '       DemandMax in torque or cfm terms is needed to express Demand in % terms
   'However, a torque and/or cfm value is also needed to convert the Demand unit
   '   from bits to torque or cfm, and this translation needs to happen sometimes,
   '   otherwise the user would not see the same units as last time, nor would
   '   the user be able to transition back to those units when needed
   '  DemandMaxOriginal provides a way for ProperDemand to stay in %-terms long
   '   enough to get bits translated to torque/cfm or vica-versa when demand
   '   units are changed, without messing up the % .  After the conversion, DemandMax
   '   may jump to SpeedDemandMax, and ProperDemand can correctly express
   '   the old bit value in % terms.
   Public ReadOnly Property DemandMaxOriginal() As Double
      Get
         ' Differs from DemandMax only in which torque table it reads; ConvertDemandFromBaseUnits
         ' scales percent output by this value.
         If Me.RegMode = RegulationMode.CFM Then
            Return GetFullOutputAirflow()
         ElseIf Me.RegMode = RegulationMode.SPEED Then
            Return SpeedDemandMax
         Else
            Return GetFullOutputTorqueOriginal()
         End If
      End Get
   End Property

   '* SpeedDemandMax is 1800 since the symbol assuming the starting value of
   '   255 scaled by the product of the slope constants (A1*A4) and by the
   '   max of A2 and SpeedDemandMax promises to be 1 rps (aka 60 rpm),
   '   Since the UI enforces A2 <= A4, the UI should only allow A2 to be 1.
   '   This means that SpeedDemandMax should be 1/A1/A4 so that the UI
   '   value won't have to change.  There is a limit as to how low A1 can be,
   '   as well as how A4 can be.  Therefore, SpeedDemandMax must be setup to
   '   reflect the maximum value needed to ensure no less than a .001 rps
   '   (aka 60 rpm) in v x-48.
   '
   Private m_SpeedDemandMax As Short = 1800
   ''' <summary>
   ''' Held only in the object, not in the memory image, and set to 1800 for each new instance.
   ''' </summary>
   Public Property SpeedDemandMax() As Short
      Get
         Return CShort(m_SpeedDemandMax)
      End Get
      Set(ByVal value As Short)
         m_SpeedDemandMax = value
      End Set
   End Property
   Public Property AirflowDemandMax() As Short
      Get
         ' Assigning to the property name sets the return value. A stored 0 reports the 2000 full
         ' scale, so writing 0 through the setter selects that default.
         AirflowDemandMax = WordValueAt("_nvMaxCFM")

         If AirflowDemandMax = 0 Then AirflowDemandMax = GetFullOutputAirflow()
      End Get
      Set(ByVal value As Short)
         WordValueAt("_nvMaxCFM") = value
      End Set
   End Property

   ''' <summary>
   ''' Counts per demand unit. Airflow uses 255 / AirflowDemandMax, so 2040 gives 0.125; everything
   ''' else uses 255 / DemandMax, for example 255 / 80 = 3.1875 for torque with HP.One.
   ''' </summary>
   Private ReadOnly Property DemandConvFactor() As Double
      Get
         If Me.RegMode = RegulationMode.CFM Then
            Return 255.0F / AirflowDemandMax
         Else
            Return 255 / DemandMax
         End If
      End Get
   End Property

   ''' <summary>
   ''' Converts through English base units, so percent and metric never convert directly into each
   ''' other. Values pass through Single, which limits precision to about seven digits. When both
   ''' units are the same, the input is returned untouched.
   ''' </summary>
   Public Overloads Function ConvertDemand(ByVal value As Single, ByVal fromUnits As UnitsType, ByVal toUnits As UnitsType) As Double
      If toUnits = fromUnits Then
         Return value
      Else
         Dim demandInBaseUnits As Single = ConvertDemandToBaseUnits(value, fromUnits)
         Return ConvertDemandFromBaseUnits(demandInBaseUnits, toUnits)
      End If
   End Function


   Private Overloads Function ConvertDemandToBaseUnits(ByVal value As Single, ByVal fromUnits As UnitsType) As Single
      Select Case fromUnits
         Case UnitsType.Percent
            ' Percent input is scaled by DemandMax, while percent output uses DemandMaxOriginal;
            ' in CFM mode, 50 percent gives 1000.
            ConvertDemandToBaseUnits = CSng(value / 100 * DemandMax)
         Case UnitsType.English
            ConvertDemandToBaseUnits = value
         Case UnitsType.Metric
            If Me.RegMode = RegulationMode.CFM Then
               ConvertDemandToBaseUnits = value / AF_FACTOR_CUBIC_METER_PER_HOUR
            ElseIf Me.RegMode = RegulationMode.TORQUE Then
               ConvertDemandToBaseUnits = value * AF_FACTOR_NEWTON_METERS
            ElseIf Me.RegMode = RegulationMode.SPEED Then
               ConvertDemandToBaseUnits = value
            Else
               Throw New NotSupportedException("Regulation Mode is not supported")
            End If
         Case Else
            Throw New NotSupportedException("Cannot convert from the requested unit of measure")
      End Select
   End Function

   Private Overloads Function ConvertDemandFromBaseUnits(ByVal value As Single, ByVal toUnits As UnitsType) As Single

      Select Case toUnits
         Case UnitsType.Percent
            ' When there is no positive full scale, every value reports as 100 percent.
            If DemandMaxOriginal > 0 Then
               ConvertDemandFromBaseUnits = CSng(value / DemandMaxOriginal * 100)
            Else
               ConvertDemandFromBaseUnits = 100
            End If
         Case UnitsType.English
            ConvertDemandFromBaseUnits = value
         Case UnitsType.Metric
            If Me.RegMode = RegulationMode.CFM Then
               ConvertDemandFromBaseUnits = value * AF_FACTOR_CUBIC_METER_PER_HOUR
            ElseIf Me.RegMode = RegulationMode.TORQUE Then
               ConvertDemandFromBaseUnits = value / AF_FACTOR_NEWTON_METERS
            ElseIf Me.RegMode = RegulationMode.SPEED Then
               ConvertDemandFromBaseUnits = value
            Else
               Throw New NotSupportedException("Regulation Mode is not supported")
            End If
         Case Else
            Throw New NotSupportedException("Cannot convert from the requested unit of measure")
      End Select


   End Function

#Region " Multiple High Speed Limits "
   Private Sub SetMultHiLimitSpeed(ByVal value As Short)
      ' The factor 22 caps the limit near 2967 rpm; 2000 rpm is stored as 172.
      ByteValueAt("_nvCutOff") = SpeedInByte(value, 22)
   End Sub
#End Region

   Public ReadOnly Property HiLimRates() As String()
      Get
         ' CInt rounds the full torque half to even, so 10.75 is passed as 11 and 14.6 as 15.
         Return Globals.CalcHiLimRates(CInt(GetFullOutputTorque()))
      End Get
   End Property

   ''' <summary>
   ''' Sixteen entries, each four times its index, from 0 to 60.
   ''' </summary>
   Private HiLimRateSlopes As Integer() = {0, 4, 8, 12, 16, 20, 24, 28, 32, 36, 40, 44, 48, 52, 56, 60}

   ''' <summary>
   ''' Rebuilds _nvPassmarksNew from zero. Each of the eight test words contributes its bit 0 at the
   ''' bit position named by its PassMarks member: a word ending in 1 sets that bit, and a word
   ''' ending in 0 leaves it clear.
   ''' </summary>
   Public Sub DeterminePassMarks()
      Try
         ByteValueAt("_nvPassmarksNew") = 0

         '* finaltest.S line 31-35, OpmBits
         '* Set bit to '1' if test passed
         ByteValueAt("_nvPassmarksNew") = ByteValueAt("_nvPassmarksNew") Or ((WordValueAt("_NFBurnin") And &H1) * CInt(2 ^ PassMarks.Burnin))       '* Burnin (0x01, 1)
         ByteValueAt("_nvPassmarksNew") = ByteValueAt("_nvPassmarksNew") Or ((WordValueAt("_NPCTInitial") And &H1) * CInt(2 ^ PassMarks.FinalCommTestInitial))   '* FinalCommTestInitial (0x02, 2)
         ByteValueAt("_nvPassmarksNew") = ByteValueAt("_nvPassmarksNew") Or ((WordValueAt("_NFCTHipot") And &H1) * CInt(2 ^ PassMarks.FinalCommTestHipot))   '* FinalCommTestHipot (0x04, 4)
         ByteValueAt("_nvPassmarksNew") = ByteValueAt("_nvPassmarksNew") Or ((WordValueAt("_NPMTinitial") And &H1) * CInt(2 ^ PassMarks.ProdMtrTestInitial))    '* ProdMtrTestInitial (0x08, 8)
         ByteValueAt("_nvPassmarksNew") = ByteValueAt("_nvPassmarksNew") Or ((WordValueAt("_NPMTPostBI") And &H1) * CInt(2 ^ PassMarks.ProdMtrTestPostBI))    '* ProdMtrTestPostBI (0x10, 16)
         ByteValueAt("_nvPassmarksNew") = ByteValueAt("_nvPassmarksNew") Or ((WordValueAt("_NPCustInitial") And &H1) * CInt(2 ^ PassMarks.CustomerTestInitial))   '* CustomerTestInitial (0x20, 32)
         ByteValueAt("_nvPassmarksNew") = ByteValueAt("_nvPassmarksNew") Or ((WordValueAt("_NPBurnin") And &H1) * CInt(2 ^ PassMarks.CustomerTestPostBurnin)) '* CustomerTestPostBurnin (0x40, 64)
         ByteValueAt("_nvPassmarksNew") = ByteValueAt("_nvPassmarksNew") Or ((WordValueAt("_NFMTHipot") And &H1) * CInt(2 ^ PassMarks.CustomerTestPostFinal)) '* CustomerTestPostFinal (0x80, 128)
         '* After final test, Burnin, Pre-Final & Post-Final pass marks are reset
         '* See ST_PRNGetcode().
      Catch ex As Exception
         ' Any failure while the byte is being built is rethrown as UserMemoryException with the
         ' original as the inner exception; bits written before the failure stay in
         ' _nvPassmarksNew.
         Throw New UserMemoryException("Unable to determine new PassMarks.", ex)
      End Try
   End Sub

#End Region

End Class
