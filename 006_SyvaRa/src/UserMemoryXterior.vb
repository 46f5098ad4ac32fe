Imports System.ComponentModel

''' <summary>
''' Xterior User Memory Object
''' </summary>
''' <remarks></remarks>
Public Class UserMemoryXterior : Inherits UserMemory

#Region "New"
    ''' <summary>
    ''' Object Representation of the Xterior User Memory of the ECM
    ''' </summary>
    ''' <param name="Path">Initialize with a file.</param>
    ''' <remarks>If the Initialize with a file path is not provided then use the ExportFile method to make the object creation persist</remarks>
    Public Sub New(Optional Path As String = "")
        ' Path is not given to the base constructor; it goes only to the MemoryMap created below.
        MyBase.New("")
        'Reset the EEram() to zero
        'This is needed because the Xterior motor EEprom is of size 1024 and this causes overrun exceptions due to reading more than 1K of data
        blnAllowGUIDUpdate = False
        ' Every element is reset before the 142R map and defaults are applied, so nothing the base
        ' constructor put there carries over.
        For iX = m_vEE.GetLowerBound(0) To m_vEE.GetUpperBound(0) 'Range of x to y
            m_vEE(iX) = Nothing
        Next

        'Set up the 14xR Memory Map
        Map = New MemoryMap(ProductTypes.ECM_142R, Path)

        ' This runs after Map is assigned and memory is cleared. GUID_ee is generated after it, so
        ' the new id belongs to the defaulted contents.
        InitDefaults()

        'EEram has just been initialized with a variant of the defaults so let's give this a unique ID.
        'NOTE: This must be any changes to the default EEprom Ram numbers must be reflected in UserMemoryECM14Pxx.New()
        'as well.
        GUID_ee = Guid.NewGuid()

        'Default for a standard 14xR user memory the programmed expect input voltage = 230 volts
        Me.m_PgmVolts = "230v"
        m_secondaryUserMemory = NewSecondaryMemory(ProductTypes.ECM_142R, SecondaryUserMemory.ReadType.Full)
        m_archiveInfo = New ECM_Archive_Info

        'Default for a standard 14xR user memory the programmed expect input voltage = Low
        ProgramExpectedInputVoltage = Ctl_Voltage_Level.Low
        ' This is re-enabled only after every construction write, including
        ' ProgramExpectedInputVoltage above. That Low default sends TapActive down its Low branch
        ' (T6 to T8) until it is changed.
        blnAllowGUIDUpdate = True
    End Sub

#End Region

#Region "Methods"


#Region "Demand Method Overloads"

    ''' <summary>
    ''' Converts the demand byte value to into torque units, given
    ''' the product units setting (% or English) and the motor HP.
    ''' </summary>
    ''' <param name="demandInByte">An integer value expressing the demand
    ''' as it is stored in the Accustat User Memory.  Can be one of 
    ''' the set (0 to 255).</param>
    ''' <returns>The value for the requested demand in torque units
    ''' (percent of maximum or English), or the original demand value if the demand is
    ''' unrecognized or the product is not regulating in TORQUE.</returns>
    ''' <remarks>No message dialog is displayed for invalid data.</remarks>
    ''' <seealso cref="SpeedInRPM(Int16, Int16)"/>
    Public Overloads Function DemandInTorqueUnits(ByVal demandInByte As Short) As Double

        ' Zero and negative bytes come back unchanged. The result depends only on DemandUnits and
        ' Horsepower; RegMode is not read. Example: 128 in Percent is 128 * 100 / 255 = 50.2, and
        ' in torque units with HP.One it is 128 / 255 * 84 = 42.2. An unlisted Horsepower gives 0
        ' for any positive byte.
        If (demandInByte > 0) Then
            'Valid demand byte value
            If (DemandUnits = UnitsType.Percent) Then
                'Demands are expressed as Percent of Maximum Torque
                'Replace 255 with 100(%).
                DemandInTorqueUnits = (demandInByte * 100) / 255
            Else
                'Demands are expressed as Torque Units
                DemandInTorqueUnits = Convert.ToDouble((demandInByte / 255!) * Me.GetMaxTorque())
            End If
        Else
            DemandInTorqueUnits = demandInByte
        End If

    End Function

    ''' <summary>
    ''' Returns the proper demand in byte from a demand that's in English or % units.
    ''' </summary>
    ''' <param name="Dmnd">The demand in English or Metric depending on the units setting.</param>
    ''' <returns>The byte value that corresponds with the demand that was passed in.</returns>
    ''' <remarks></remarks>
    Public Overloads Function ProperDemandInByte(ByVal Dmnd As Double) As Short

        ' Percent does not consult RegMode. Example: 50% gives 50 * 255 / 100 = 127.5, which
        ' Math.Round (ties to even) makes 128.
        If DemandUnits = UnitsType.Percent Then
            'Demands are expressed as Percent of Maximum Torque
            Return Math.Round(Dmnd * 255 / 100)
        Else
            'Demands are expressed as Torque Units
            Select Case RegMode
                Case SyvaRa.UserMemory.RegulationMode.TORQUE
                    Return TorqueAsByte(Dmnd)
                Case SyvaRa.UserMemory.RegulationMode.SPEED
                    ' The demand is rounded to whole RPM and encoded with the current SpeedFactor.
                    Return SpeedInByte(Math.Round(Dmnd))
                Case Else
                    ' In other regulation modes the demand is taken as already being a byte value
                    ' and is only rounded.
                    Return Math.Round(Dmnd)
            End Select

        End If

    End Function


    ''' <summary>
    ''' Equal units return value unchanged without checking them, so even an unsupported UnitsType
    ''' passes when both sides match. Other pairs go through English base units as Single, so the
    ''' result carries Single precision.
    ''' </summary>
    Public Overloads Function ConvertDemand(value As Single, fromUnits As UnitsType, toUnits As UnitsType) As Double

        If toUnits = fromUnits Then
            ConvertDemand = value
        Else
            Dim valueInBaseUnits As Single = ConvertDemandToBaseUnits(value, fromUnits)
            ConvertDemand = ConvertDemandFromBaseUnits(valueInBaseUnits, toUnits)
        End If
    End Function


    ''' <summary>
    ''' English is the common base unit; any other UnitsType throws NotSupportedException.
    ''' </summary>
    Private Overloads Function ConvertDemandToBaseUnits(value As Single, fromUnits As UnitsType) As Single

        Select Case fromUnits

            Case UnitsType.Percent
                ' Percent is always scaled by GetMaxTorque, whatever RegMode is. Example: 50% with
                ' HP.One is 50 / 100 * 84 = 42.
                ConvertDemandToBaseUnits = value / 100! * GetMaxTorque() 'Convert % to tq units
            Case UnitsType.English
                ConvertDemandToBaseUnits = value

            Case Else
                Throw New NotSupportedException("Cannot convert from the requested unit of measure")
        End Select

    End Function


    Private Overloads Function ConvertDemandFromBaseUnits(value As Single, toUnits As UnitsType) As Single

        Select Case toUnits

            Case UnitsType.Percent
                ' DemandMaxOriginal is 0 only when regulating in torque with a Horsepower not
                ' listed in GetMaxTorque. The guard avoids that division, and any value then
                ' reports 100.
                If Me.DemandMaxOriginal > 0.0 Then
                    ' In SPEED regulation DemandMaxOriginal is 2967, the RPM of byte 255 in the
                    ' High range (255 * 256 / 22 = 2967.3); otherwise it is GetMaxTorque. Example:
                    ' 42 torque units with HP.One is 42 / 84 * 100 = 50%.
                    ConvertDemandFromBaseUnits = value / Me.DemandMaxOriginal * 100.0 'Convert tq units to %
                Else
                    ConvertDemandFromBaseUnits = 100.0 'If handmax is 0, then %max torque is 100%
                End If
            Case UnitsType.English
                ConvertDemandFromBaseUnits = value

            Case Else
                Throw New NotSupportedException("Cannot convert from the requested unit of measure")
        End Select

    End Function


    ''' <summary>
    ''' Returns original demand max value in the current units (torque or speed) currently being programmed.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Original Demand Max is used as denominator in conversion calculation from %Max to tq units. </remarks>
    Public ReadOnly Property DemandMaxOriginal() As Double
        Get
            'Returns appropriate Handmax value in current units

            If RegMode = RegulationMode.SPEED Then
                'Current units are speed, use internal speedmax value
                DemandMaxOriginal = 2967
            Else
                'Current units are torque, use max torque
                DemandMaxOriginal = GetMaxTorque()
            End If

        End Get
    End Property
#End Region

    ''' <summary>
    ''' Flag indicating that if the product is programmed for CONSTANT_CFM.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>When set to true, the feature of constant cfm will be set.  When set to false, the constant cfm is removed.</remarks>
    Public Overrides Property Constant_CFM_Mode() As Boolean
        Get
            Return (Me.RegMode = RegulationMode.CFM) 'CFM means CONSTANT_CFM
        End Get
        Set(Value As Boolean)
            ' 231 clears bits 3 and 4, so selecting CFM also drops constant speed; 247 clears bit
            ' 3 only. When CFM is not allowed, bit 3 is cleared even if Value is True.
            If Me.Constant_CFM_Mode_Allowed Then
                If Value Then
                    'Set CFM Feature: _nvFlg1 bit 3
                    ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And 231) Or 8 'Set CFM; Clear Const Torque, Const Speed bits
                Else
                    'Clear CFM Feature: _nvFlg1 bit 3
                    ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And 247) 'Clear CFM bit
                End If
            Else
                'Clear CFM Feature: _nvFlg1 bit 3
                ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And 247) 'Clear CFM bit
            End If
        End Set
    End Property
    ''' <summary>
    ''' Flag indicating that if the product is programmed for CONSTANT_TORQUE.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>When set to true, the feature of constant torque will be set.</remarks>
    Public Property Constant_Torque_Mode As Boolean
        Get
            Return (Me.RegMode = RegulationMode.TORQUE) 'CNST_TQ means CONSTANT_TORQUE
        End Get
        Set(Value As Boolean)
            ' Torque is the state with bits 3 and 4 both clear. False writes nothing; torque is
            ' left only by setting CFM or speed.
            If Value Then
                'Constant_Cfm (bit 3) and Const_Speed (bit 4) are set or cleared as individual features. Constant_Torque is not.
                'It is automatically "set" whilst the other bits are cleared.
                'So, this feature, as designed, allows for CFM, TORQUE and SPEED.

                'WARNING: Masking _nvFlg1 with 231 clears bit 3 AND bit 4.

                'Note that for new products that do not have Constant_Cfm as a uniquely settable feature,
                'there is no need for this special 'Constant_Torque' property. Just use the 'RegMode' property
                'to set EEs for CONSTANT_TORQUE

                'For torque:
                ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And 231) 'Reset Const_Cfm, Const_Speed bits (bits 3 and 4)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Flag indicating that if the product is programmed for CONSTANT_SPEED.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>When set to true, the feature of constant speed will be set.  When set to false, the constant speed is removed.</remarks>
    Public Overrides Property Constant_Speed_Mode As Boolean
        Get
            Return (Me.RegMode = RegulationMode.SPEED) 'SPD means CONSTANT_SPEED
        End Get
        Set(Value As Boolean)

            ' Or 16 runs after 231 has cleared bit 3, so these setters never leave CFM and speed
            ' both set. When speed is not allowed, bit 4 is cleared even if Value is True.
            If Me.Constant_Speed_Mode_Allowed Then
                If Value Then
                    'Set Constant_Speed Feature
                    ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And 231) Or 16 'Set SPD; Clear Const CFM, Const Speed bits
                Else
                    'Clear Constant_Speed Feature
                    ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And 239) 'Clear SPD bit
                End If
            Else
                'Clear Constant_Speed Feature
                ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And 239) 'Clear SPD bit
            End If
        End Set
    End Property
    ''' <summary>
    ''' The target demand as seen by the product for the specified speed tap.
    ''' </summary>
    ''' <param name="tapNo">The speed tap corresponding to the demand.</param>
    ''' <value></value>
    ''' <returns>The value for the demand byte.</returns>
    ''' <remarks>All demands on a single ECM Processor are stored in a single byte.  Therefore,
    ''' a demand value of 99 means that the demand is 99% of maximum torque, or
    ''' 99% of maximum speed, or 99 amps, etc.  The interpretation of any demand
    ''' is thus dependent upon the regulator mode, torque limit setting, speed limit setting,
    ''' and product parameters that designate the conversion from demand byte to product units.
    '''
    ''' We support an internal demand value of 255 which maps to the voltage feedback
    ''' for voltage products (i.e., off-line limit trimmer)
    '''
    ''' A demand value that is less than 0 or greater than 255 will cause a UserMemoryException
    ''' to be thrown.</remarks>
    ''' <exception cref="ECM_Toolbox_Exception_Lib.UserMemoryException">Demand out of range (less than 0 or more than
    ''' 255).</exception>
    Default Public Overrides Property Demand(ByVal tapNo As Tap) As Short
        'The target demand as seen by the product
        Get
            'Changed to be a short
            Dim s As Short
            'Demands are stored as an unsigned byte
            Select Case tapNo
                ' T3 to T8 are stored at _nvSpd6 to _nvSpd11, so _nvSpd3 to _nvSpd5 are never
                ' reached through a tap. Rotation and the slew rates use the same slot numbering.
                Case Tap.T0
                    s = Convert.ToInt16(ByteValueAt("_nvSpd0"))
                Case Tap.T1
                    s = Convert.ToInt16(ByteValueAt("_nvSpd1"))
                Case Tap.T2
                    s = Convert.ToInt16(ByteValueAt("_nvSpd2"))
                Case Tap.T3
                    s = Convert.ToInt16(ByteValueAt("_nvSpd6"))
                Case Tap.T4
                    s = Convert.ToInt16(ByteValueAt("_nvSpd7"))
                Case Tap.T5
                    s = Convert.ToInt16(ByteValueAt("_nvSpd8"))
                Case Tap.T6
                    s = Convert.ToInt16(ByteValueAt("_nvSpd9"))
                Case Tap.T7
                    s = Convert.ToInt16(ByteValueAt("_nvSpd10"))
                Case Tap.T8
                    s = Convert.ToInt16(ByteValueAt("_nvSpd11"))
                Case Else
                    Throw New InvalidEnumArgumentException()
            End Select
            Return s
        End Get
        Set(Value As Short)
            ' Both bounds are checked before any write, so an out-of-range value leaves memory
            ' untouched.
            If Value < 0 Or Value > 255 Then
                Throw New ECM_Toolbox_Exception_Lib.UserMemoryException("Demand value out of range.")
            End If
            'Demands are stored as an unsigned byte
            Select Case tapNo
                ' Unlike the getter, this Select has no Case Else: an unrecognised tap is passed
                ' over without a write or an exception.
                Case Tap.T0
                    ByteValueAt("_nvSpd0") = Value
                Case Tap.T1
                    ByteValueAt("_nvSpd1") = Value
                Case Tap.T2
                    ByteValueAt("_nvSpd2") = Value
                Case Tap.T3
                    ByteValueAt("_nvSpd6") = Value
                Case Tap.T4
                    ByteValueAt("_nvSpd7") = Value
                Case Tap.T5
                    ByteValueAt("_nvSpd8") = Value
                Case Tap.T6
                    ByteValueAt("_nvSpd9") = Value
                Case Tap.T7
                    ByteValueAt("_nvSpd10") = Value
                Case Tap.T8
                    ByteValueAt("_nvSpd11") = Value
            End Select

        End Set
    End Property
    ''' <summary>
    ''' Flag indicating that the input mode is set to Discrete (1-8 taps).
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>True indicates discrete mode; false otherwise.</remarks>
    Protected Overrides Property Discrete_Mode As Boolean
        Get
            ' x = (x Or 2) holds only when bit 1 is already set. Discrete means bit 1 set with bit
            ' 0 clear; both bits set reads as neither Discrete nor PWM. When bit 1 is clear the
            ' Get ends without a Return and yields False.
            If ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") Or 2) Then
                If ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") Or 1) Then
                    Return False
                Else
                    Return True
                End If
            End If
        End Get
        Set(Value As Boolean)
            If Value = True Then
                ' Bits 0 to 2 of _nvFlg1 and bit 0 of _nvFlg2 are cleared before bit 1 is set, so
                ' only one of the input bits in _nvFlg1 stays on. Each step re-reads _nvFlg1 and
                ' builds on the previous write.
                ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And 248)
                ByteValueAt("_nvFlg2") = (ByteValueAt("_nvFlg2") And 254)
                ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") Or 2)
            Else
                ' Only bit 1 is cleared; no other input mode is selected in its place.
                ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And 253)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Returns full output torque when regulating in torque mode, delay mode is active, and discrete taps 5, 7, 8, or 9 is active.
    ''' </summary>
    ''' <returns>Torque value depending on HP setting.</returns>
    ''' <remarks>Delay Mode, when it is active, will output at full torque.
    ''' 
    ''' Full Output Torque is the greater of specified programmed torque setting 
    ''' (such as when regulating in Torque mode) or value listed below:
    ''' ECM-142 1 HP: 
    ''' ECM-142 145Vdc 1 HP: 
    ''' ECM-142 0.5 HP: 
    ''' ECM-142 0.75 HP:
    ''' ECM-142 0.3333 HP:</remarks>
    Public Overrides Function GetFullOutputTorque() As Double

        'HP Value            Torque Value
        '-----------------   ------------
        'ONE HP                80          
        'ONE HP SPECIAL        54.2        
        'HALF HP               40          
        'THREE-QUARTER HP      60          
        'ONE-THIRD HP          27          


        Select Case Horsepower
            ' Only five settings are listed. Every other setting, including all special ones
            ' except OneSpecial, returns 0. OneSpecial matches its GetMaxTorque value of 54.2.
            Case HP.One
                Return 80.0

            Case HP.OneSpecial
                Return 54.2

            Case HP.OneHalf
                Return 40.0

            Case HP.ThreeQuarter
                Return 60.0

            Case HP.OneThird
                Return 27.0

            Case Else
                Return 0.0
        End Select

    End Function

    ''' <summary>
    ''' The particular motor product type supporting this user memory.
    ''' </summary>
    ''' <value></value>
    ''' <returns>ProductTypes.ECM_142R</returns>
    ''' <remarks>This value is set at construction time and may not be modified.</remarks>
    Public Overrides ReadOnly Property MotorProductType() As ProductTypes
        Get
            Return ProductTypes.ECM_142R
        End Get
    End Property
    ''' <summary>
    ''' The number of taps that are supported based upon the programmed expected input level of the controller and the product features.
    ''' </summary>
    ''' <returns>The number of taps allowed</returns>
    ''' <remarks>The valid range of values returned are 1 to 5</remarks>
    Public Overrides Function NumTapsAllowed(appInputVoltage As Ctl_Voltage_Level) As Short

        Dim b40VFeatureSet, b24VFeatureSet As Boolean

        ' Bit 2 is tested first, so when bits 2 and 3 are both set the result is 1.
        If (appInputVoltage = Ctl_Voltage_Level.Low) Then
            'Get the feature bits for Input 1 (_nvFeatureSet2 - bit 2 and bit 3
            'Note that Input1 is programmed for low input!)
            'If neither of the bits are set then we have all three taps (should never happen)
            'If bit 2 is set we have one low input tap (tap 6)
            'If only bit 3 is set we have two low input taps (tap 6 and tap 7)
            b40VFeatureSet = (ByteValueAt("_nvFeatureSet2") And 4) > 0
            b24VFeatureSet = (ByteValueAt("_nvFeatureSet2") And 8) > 0

            If (b40VFeatureSet = True) Then
                Return 1S
            ElseIf (b24VFeatureSet = True) Then
                Return 2S
            Else
                Return 3S
            End If

        End If

        ' Every level other than Low allows 5, the upper bound TapActive accepts.
        Return 5S

    End Function
    ''' <summary>
    ''' Flag, OpMode, indicating that the current operating mode of the product. When written, the appropriate memory map enum values are set based on the input mode specified.
    ''' </summary>
    ''' <value></value>
    ''' <returns>SET or GET the ECM OperatingMode enum: TSTAT, PWM, AUTOSWITCH, PWM_0_10V or SERIAL</returns>
    ''' <remarks>This method is an overloaded function setting the appropriate
    ''' number of tap fields in the tap table.  The number of tap fields supported
    ''' in the Input 1 tap table is 3.  The number of tap fields supported in the
    ''' Input 2 tap table is based on the value of bit 5 and bit 6 of the RFE10 long word
    ''' of input 1.</remarks>
    ''' <seealso cref="Input2MaxTaps"/> 
    Public Overloads Overrides Property OpMode As OperatingMode
        Get
            ' The order sets precedence when more than one flag reads true: the first match wins,
            ' and Serial is reported only when none of the four before it is.
            If Autoswitch_Mode Then Return OperatingMode.AUTOSWITCH
            If PWM_0_10V_Mode Then Return OperatingMode.PWM_0_10V
            If PWM_Mode Then Return OperatingMode.PWM
            If Discrete_Mode Then Return OperatingMode.TSTAT
            If Serial_Input_Mode Then Return OperatingMode.SERIAL

            'No input mode is set
            Return OperatingMode.NORUN

        End Get
        Set(Value As OperatingMode)
            ' NORUN and any unlisted value throw, so no mode can be removed through OpMode. The
            ' Discrete, PWM and Serial setters clear bits 0 to 2 themselves before setting their
            ' own bit.
            Select Case Value
                Case OperatingMode.PWM_0_10V
                    PWM_0_10V_Mode = True

                Case OperatingMode.PWM
                    PWM_Mode = True

                Case OperatingMode.TSTAT
                    Discrete_Mode = True

                Case OperatingMode.AUTOSWITCH
                    Autoswitch_Mode = True

                Case OperatingMode.SERIAL
                    Serial_Input_Mode = True

                Case Else
                    Throw New InvalidEnumArgumentException(Value.ToString)

            End Select


        End Set
    End Property

    Public Overrides Property OutputState() As Output_Mode
        Get
            Return GetOutputMode()
        End Get
        Set(Value As Output_Mode)
            SetOutputMode(Value)
        End Set
    End Property


    ''' <summary>
    ''' Returns the number of bytes that are required to be changed as a byte to perform the controller copy A
    ''' </summary>
    ''' <value></value>
    ''' <returns>The number of bytes used to perform a controller copy</returns>
    ''' <remarks>Together with the StartingOffset value, this value
    ''' is used to specify the size and offset for read/write operations on the Accustat
    ''' EEPROM.  This is used by the Toolbox Communication subsystem.</remarks>
    ''' 
    Public Overrides ReadOnly Property ProductionCopyABytesToReadWrite() As Short
        Get
            ' Copy A covers 13 bytes from offset 212, that is, offsets 212 to 224.
            Return 13S 'To perform a controller copy to production you must write 13 bytes
        End Get
    End Property
    ''' <summary>
    ''' Determines the High byte for the number of bytes to be read or written when performing a production copy
    ''' </summary>
    ''' <value>The High byte of the 16 bit value that represents the number of bytes the controller must change for Controller Copy A</value>
    ''' <returns>The High byte of the 16 bit value that represents the number of bytes the controller must change for Controller Copy A</returns>
    ''' <remarks>May be used for input validation.  Bytes either have their valid data in bytes 0 through 255 or bytes 256 through 1023.  Not both.</remarks>
    Public Overrides ReadOnly Property ProductionCopyABytesToReadWriteHigh() As Byte
        Get
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' Determines the Low byte for the number of bytes to be read or written when performing a production copy
    ''' </summary>
    ''' <value>Gets the low value for the number of bytes to read or write</value>
    ''' <returns>Returns the low value for the number of bytes to read or write</returns>
    ''' <remarks>Together with the StartingOffsetLow value, this value is used to specify the size and offset for read/write operations on the Accustat EEPROM.  
    ''' This is used by the Toolbox Communication subsystem</remarks>
    Public Overrides ReadOnly Property ProductionCopyABytesToReadWriteLow() As Byte
        Get
            Return 13 'To perform a controller copy to this controller you must write 13 bytes
        End Get
    End Property
    ''' <summary>
    ''' This is used during a controller copy; it determines which bytes in the EEPROM are to start being written to in the Xterior motor.
    ''' </summary>
    ''' <value></value>
    ''' <returns>The upper byte within a 16 bit integer that represents the High Byte</returns>
    ''' <remarks>The initial value is 0 and it increments by 255 at a time.It's is used to specify the Starting Offset Low.</remarks>
    Public Overrides ReadOnly Property ProductionCopyAStartingOffsetHigh() As Byte
        Get
            ' Offsets are high * 256 + low, so copy A starts at 0 * 256 + 212 = 212.
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' This is used during a controller copy; it determines which bytes in the EEPROM are to start being written to in the Xterior motor.
    ''' </summary>
    ''' <value></value>
    ''' <returns>The starting offset low is between 0 and 1023 (Not 1024)</returns>
    ''' <remarks>The initial value is 0 and it increments by 255 at a time</remarks>
    Public Overrides ReadOnly Property ProductionCopyAStartingOffsetLow() As Byte
        Get
            'Offset 0x00D4 => 212 of the memory array
            Return 212 'For the the Xterior the CopyAOffset was (0x00D4)
        End Get
    End Property
    ''' <summary>
    ''' Returns the number of bytes that are required to be changed as a byte for Controller Copy B
    ''' </summary>
    ''' <value></value>
    ''' <returns>Returns the number of bytes that are required to be changed for Controller Copy B</returns>
    ''' <remarks>Together with the StartingOffset value, this value is used to specify the size and offset for read/write operations on the Accustat EEPROM.  
    ''' This is used by the Toolbox Communication subsystem</remarks>
    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWrite() As Short
        Get
            'Bytes size 6 which is the number of intructions stored in CopyB_Flash_dedicated_Data in main.c
            Return 6S
        End Get
    End Property
    ''' <summary>
    ''' Determines the High byte for the number of bytes to be read or written when performing a production copy
    ''' </summary>
    ''' <value>The High byte for Controller Copy B</value>
    ''' <returns>The High byte for Controller Copy B</returns>
    ''' <remarks>May be used for input validation.  Bytes either have their valid data in bytes 0 through 255 or bytes 256 through 1023.  Not both.</remarks>
    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWriteHigh() As Byte
        Get
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' Determines the Low byte for the number of bytes to be read or written when performing a production copy
    ''' </summary>
    ''' <value>The low byte to be read or written</value>
    ''' <returns>The low byte to be read or written</returns>
    ''' <remarks>May be used for input validation.  Bytes either have their valid data in bytes 0 through 255 or bytes 256 through 1023.  Not both.</remarks>
    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWriteLow() As Byte
        Get
            Return 6
        End Get
    End Property
    ''' <summary>
    ''' This is used during a controller copy; it determines which bytes in the EEPROM are to start being written to in the Xterior motor.
    ''' </summary>
    ''' <value></value>
    ''' <returns>The High Byte within the 16 bit integer that represents the starting offset</returns>
    ''' <remarks>The initial value is 0 and it increments by 255 at a time</remarks>
    Public Overrides ReadOnly Property ProductionCopyBStartingOffsetHigh() As Byte
        Get
            'Bytes size 0x0100 => 256 as an offset of the memory array
            Return 1 'For the the Xterior the CopyBOffset was (0x0100)
        End Get
    End Property
    ''' <summary>
    ''' This is used during a controller copy; it determines which bytes in the EEPROM are to start being written to in the Xterior motor.
    ''' </summary>
    ''' <value></value>
    ''' <returns>The low value of the 16 bit integer that represents the starting offset</returns>
    ''' <remarks>The initial value is 0 and it increments by 255 at a time.</remarks>
    Public Overrides ReadOnly Property ProductionCopyBStartingOffsetLow() As Byte
        Get
            'Bytes size 0x0100 => 256 as an offset of the memory array
            Return 0 'For the the Xterior the CopyBOffset was (0x0100)
        End Get
    End Property
    ''' <summary>
    ''' PWM is bit 0 of _nvFlg1 set with bit 1 clear, the mirror of Discrete_Mode. When bit 0 is
    ''' clear the Get ends without a Return and yields False.
    ''' </summary>
    Protected Overrides Property PWM_Mode As Boolean
        Get
            'PWM Mode flag is Bit 0 of _nvFlg1
            If ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") Or 1) Then
                If ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") Or 2) Then
                    Return False
                Else
                    Return True
                End If
            End If
        End Get
        Set(Value As Boolean)
            If Value Then
                ' The same clearing as Discrete_Mode runs before bit 0 is set.
                ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And 248)
                ByteValueAt("_nvFlg2") = (ByteValueAt("_nvFlg2") And 254)
                ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") Or 1)
            Else
                ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And 254)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Direction of rotation for the specified tap.
    ''' </summary>
    ''' <param name="tapNo">The Tap specified.</param>
    ''' <value></value>
    ''' <returns>The rotation direction set for the given tap.</returns>
    ''' <remarks>Setting the rotation of tap 0 or tap 1 also sets the rotation in _nvVspFlgs.</remarks>
    Public Overrides Property Rotation(tapNo As Tap) As Rotation_Direction
        Get
            Select Case tapNo

                ' T3 to T8 read _nvDelFlg6 to _nvDelFlg11, the same slot numbering as Demand.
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
                    Throw New InvalidEnumArgumentException()
            End Select
        End Get
        Set(Value As Rotation_Direction)
            ' Unlike the getter, an unrecognised tap is passed over without a write or an
            ' exception.
            Select Case tapNo

                Case Tap.T0
                    ' T0 and T1 both write _nvVspFlgs, so it holds the direction of whichever of
                    ' the two was set last.
                    ByteValueAt("_nvDelFlg0") = SetRotation(ByteValueAt("_nvDelFlg0"), Value)
                    ByteValueAt("_nvVspFlgs") = SetRotation(ByteValueAt("_nvVspFlgs"), Value)

                Case Tap.T1
                    ByteValueAt("_nvDelFlg1") = SetRotation(ByteValueAt("_nvDelFlg1"), Value)
                    ByteValueAt("_nvVspFlgs") = SetRotation(ByteValueAt("_nvVspFlgs"), Value)

                Case Tap.T2
                    ByteValueAt("_nvDelFlg2") = SetRotation(ByteValueAt("_nvDelFlg2"), Value)

                Case Tap.T3
                    ByteValueAt("_nvDelFlg6") = SetRotation(ByteValueAt("_nvDelFlg6"), Value)

                Case Tap.T4
                    ByteValueAt("_nvDelFlg7") = SetRotation(ByteValueAt("_nvDelFlg7"), Value)

                Case Tap.T5
                    ByteValueAt("_nvDelFlg8") = SetRotation(ByteValueAt("_nvDelFlg8"), Value)

                Case Tap.T6
                    ByteValueAt("_nvDelFlg9") = SetRotation(ByteValueAt("_nvDelFlg9"), Value)

                Case Tap.T7
                    ByteValueAt("_nvDelFlg10") = SetRotation(ByteValueAt("_nvDelFlg10"), Value)

                Case Tap.T8
                    ByteValueAt("_nvDelFlg11") = SetRotation(ByteValueAt("_nvDelFlg11"), Value)

            End Select
        End Set
    End Property
    ''' <summary>
    ''' The horsepower setting as it is shown in reports.
    ''' </summary>
    ''' <value></value>
    ''' <returns>The horsepower text, or "???" for an unlisted setting.</returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property RptHorsepower() As String
        Get
            Select Case Horsepower
                Case HP.One
                    Return "1"

                Case HP.OneSpecial
                    Return "1 (Up to 1800 RPM)"

                Case HP.ThreeQuarter
                    Return "3/4"

                Case HP.OneHalf
                    Return "1/2"

                Case HP.OneThird
                    Return "1/3"

                Case HP.OneFifth
                    Return "1/5"

            End Select
            Return "???"
        End Get
    End Property
    ''' <summary>
    ''' Flag indicating that the input mode is set to Serial.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Serial input flag is bit 2 of _nvFlg1.</remarks>
    Protected Overrides Property Serial_Input_Mode As Boolean
        Get
            ' Only bit 2 is tested; bits 0 and 1 are not looked at here.
            If ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") Or 4) Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(Value As Boolean)
            If Value Then
                ' Bits 0 to 2 are cleared before bit 2 is set. Unlike PWM and Discrete, _nvFlg2 is
                ' left as it is.
                ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And 248)
                ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") Or 4)
            Else
                ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And 251)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Slew rate on the way down.
    ''' </summary>
    ''' <param name="tapNo">The Tap specified.</param>
    ''' <value></value>
    ''' <returns>The slew rate set to Off for the given tap.</returns>
    ''' <remarks>All slew rates values are 4 bits wide.  
    ''' The lower 4 bit values represent Off.  A value of 0 means the highest slew down rate value
    ''' while a value of 15 represents the slowest slew down rate value
    '''
    ''' A value that is less than 0 or greater than 15 will cause a UserMemoryException
    ''' to be thrown.</remarks>
    ''' <exception cref="ECM_Toolbox_Exception_Lib.UserMemoryException">Slew rate value not in the range of 0 to 15</exception>
    ''' <seealso cref="SlewOn"/>
    Public Overrides Property SlewOff(tapNo As Tap) As Slew_Rate
        Get
            Select Case tapNo

                Case Tap.T0
                    ' The Off rate is the low nibble of _nvSr; for example, &H5A gives &HA.
                    Return GetSlewRate(ByteValueAt("_nvSr0") And &HFS)

                Case Tap.T1
                    Return GetSlewRate(ByteValueAt("_nvSr1") And &HFS)

                Case Tap.T2
                    Return GetSlewRate(ByteValueAt("_nvSr2") And &HFS)

                Case Tap.T3
                    Return GetSlewRate(ByteValueAt("_nvSr6") And &HFS)

                Case Tap.T4
                    Return GetSlewRate(ByteValueAt("_nvSr7") And &HFS)

                Case Tap.T5
                    Return GetSlewRate(ByteValueAt("_nvSr8") And &HFS)

                Case Tap.T6
                    Return GetSlewRate(ByteValueAt("_nvSr9") And &HFS)

                Case Tap.T7
                    Return GetSlewRate(ByteValueAt("_nvSr10") And &HFS)

                Case Tap.T8
                    Return GetSlewRate(ByteValueAt("_nvSr11") And &HFS)

                Case Else
                    Throw New InvalidEnumArgumentException()
            End Select
        End Get
        Set(Value As Slew_Rate)
            If Convert.ToByte(Value) < 0 Or Convert.ToByte(Value) > 15 Then
                Throw New ECM_Toolbox_Exception_Lib.UserMemoryException("Slew Down(Off) value out of range.")
            End If
            Dim lowValue As Byte = Convert.ToByte(Value) And &HF%
            Select Case tapNo

                Case Tap.T0
                    ' And binds tighter than Or, so this is lowValue Or (old And &HF0), and the On
                    ' rate in the high nibble is kept. Example: 3 written into &H5A gives &H53.
                    ByteValueAt("_nvSr0") = (lowValue Or ByteValueAt("_nvSr0") And &HF0%)

                Case Tap.T1
                    ByteValueAt("_nvSr1") = (lowValue Or ByteValueAt("_nvSr1") And &HF0%)

                Case Tap.T2
                    ByteValueAt("_nvSr2") = (lowValue Or ByteValueAt("_nvSr2") And &HF0%)

                Case Tap.T3
                    ByteValueAt("_nvSr6") = (lowValue Or ByteValueAt("_nvSr6") And &HF0%)

                Case Tap.T4
                    ByteValueAt("_nvSr7") = (lowValue Or ByteValueAt("_nvSr7") And &HF0%)

                Case Tap.T5
                    ByteValueAt("_nvSr8") = (lowValue Or ByteValueAt("_nvSr8") And &HF0%)

                Case Tap.T6
                    ByteValueAt("_nvSr9") = (lowValue Or ByteValueAt("_nvSr9") And &HF0%)

                Case Tap.T7
                    ByteValueAt("_nvSr10") = (lowValue Or ByteValueAt("_nvSr10") And &HF0%)

                Case Tap.T8
                    ByteValueAt("_nvSr11") = (lowValue Or ByteValueAt("_nvSr11") And &HF0%)

            End Select
        End Set
    End Property
    ''' <summary>
    ''' Slew rate on the way up.
    ''' </summary>
    ''' <param name="tapNo">The Tap specified.</param>
    ''' <value></value>
    ''' <returns>The slew rate set to On for the given tap.</returns>
    ''' <remarks>All slew rate values are 4 bits wide.  
    ''' The high byte represents On.  A value of 0 means the highest slew up rate value
    ''' while a value of 15 represents the slowest slew up rate value
    '''
    ''' A value that is less than 0 or greater than 15 will cause a UserMemoryException
    ''' to be thrown.</remarks>
    ''' <exception cref="ECM_Toolbox_Exception_Lib.UserMemoryException">Slew rate value not in the range of 0 to 15</exception>
    ''' <seealso cref="SlewOff"/>
    Public Overrides Property SlewOn(tapNo As Tap) As Slew_Rate
        Get
            Select Case tapNo

                Case Tap.T0
                    ' The On rate is the high nibble; for example, &H5A >> 4 gives 5.
                    Return GetSlewRate(Convert.ToByte(CType(ByteValueAt("_nvSr0") >> 4, Byte) And &HF%))

                Case Tap.T1
                    Return GetSlewRate(Convert.ToByte(CType(ByteValueAt("_nvSr1") >> 4, Byte) And &HF%))

                Case Tap.T2
                    Return GetSlewRate(Convert.ToByte(CType(ByteValueAt("_nvSr2") >> 4, Byte) And &HF%))

                Case Tap.T3
                    Return GetSlewRate(Convert.ToByte(CType(ByteValueAt("_nvSr6") >> 4, Byte) And &HF%))

                Case Tap.T4
                    Return GetSlewRate(Convert.ToByte(CType(ByteValueAt("_nvSr7") >> 4, Byte) And &HF%))

                Case Tap.T5
                    Return GetSlewRate(Convert.ToByte(CType(ByteValueAt("_nvSr8") >> 4, Byte) And &HF%))

                Case Tap.T6
                    Return GetSlewRate(Convert.ToByte(CType(ByteValueAt("_nvSr9") >> 4, Byte) And &HF%))

                Case Tap.T7
                    Return GetSlewRate(Convert.ToByte(CType(ByteValueAt("_nvSr10") >> 4, Byte) And &HF%))

                Case Tap.T8
                    Return GetSlewRate(Convert.ToByte(CType(ByteValueAt("_nvSr11") >> 4, Byte) And &HF%))

                Case Else
                    Throw New InvalidEnumArgumentException()
            End Select
        End Get
        Set(Value As Slew_Rate)
            If (Convert.ToByte(Value) < 0) Or (Convert.ToByte(Value) > 15) Then
                Throw New ECM_Toolbox_Exception_Lib.UserMemoryException("Slew Up(On) value out of range.")
            End If

            ' Set high byte using slew up rate 
            Select Case tapNo

                Case Tap.T0

                    ' This parses as (Value << 4) Or (old And &HF), so the Off nibble is kept.
                    ' Example: 3 written into &H5A gives &H3A. Values up to 15 shift to at most
                    ' &HF0, so no bits fall off the byte.
                    ByteValueAt("_nvSr0") = (((Convert.ToByte(Value) << 4) Or ByteValueAt("_nvSr0") And &HF%))

                Case Tap.T1

                    ByteValueAt("_nvSr1") = (((Convert.ToByte(Value) << 4) Or ByteValueAt("_nvSr1") And &HF%))

                Case Tap.T2

                    ByteValueAt("_nvSr2") = (((Convert.ToByte(Value) << 4) Or ByteValueAt("_nvSr2") And &HF%))

                Case Tap.T3

                    ByteValueAt("_nvSr6") = (((Convert.ToByte(Value) << 4) Or ByteValueAt("_nvSr6") And &HF%))

                Case Tap.T4

                    ByteValueAt("_nvSr7") = (((Convert.ToByte(Value) << 4) Or ByteValueAt("_nvSr7") And &HF%))

                Case Tap.T5

                    ByteValueAt("_nvSr8") = (((Convert.ToByte(Value) << 4) Or ByteValueAt("_nvSr8") And &HF%))

                Case Tap.T6

                    ByteValueAt("_nvSr9") = (((Convert.ToByte(Value) << 4) Or ByteValueAt("_nvSr9") And &HF%))

                Case Tap.T7

                    ByteValueAt("_nvSr10") = (((Convert.ToByte(Value) << 4) Or ByteValueAt("_nvSr10") And &HF%))

                Case Tap.T8

                    ByteValueAt("_nvSr11") = (((Convert.ToByte(Value) << 4) Or ByteValueAt("_nvSr11") And &HF%))

                Case Else

            End Select
        End Set
    End Property

    ''' <summary>
    ''' Return the actual product speed (in RPM) corresponding to a speed 
    ''' demand.
    ''' </summary>
    ''' <param name="Speed">The demand value correponding to a speed.  Not necessarily a valid speed value.
    ''' </param>
    ''' <returns>The demand corresponding to the given speed</returns>
    ''' <remarks>This function converts speeds to byte units according to the speed factor.  Speeds are
    ''' given in RPM.  This function uses the overload that assumes the standard speed factor
    '''
    ''' This function does not do any interpretation of speed values.  Depending upon the speed factor
    ''' and the given speed value, it is possible to return an convert speed value
    ''' that is larger than 255.  This function does NOT perform any truncation of speeds, as the
    ''' speed to demand conversion should be inverse functions.</remarks>
    ''' <seealso cref="SpeedInByte(Int16)"/>
    Public Overrides Function SpeedInByte(ByVal Speed As Int32) As Short

        ' The result depends on SpeedRange at the moment of the call, through SpeedFactor.
        Return SpeedInByte(Speed, SpeedFactor)

    End Function


    ''' <summary>
    ''' Return the actual product speed (in RPM) corresponding to a speed 
    ''' demand.
    ''' </summary>
    ''' <param name="Speed">The demand value correponding to a speed.  Not necessarily a valid speed value.
    ''' </param>
    ''' <param name="SpdFactor">The speed range's corresponding speed factor</param>
    ''' <returns>The demand corresponding to the given speed</returns>
    ''' <remarks>This function converts speeds to byte units according to the speed factor.  Speeds are
    ''' given in RPM.  This function uses the overload that assumes the standard speed factor
    '''
    ''' This function does not do any interpretation of speed values.  Depending upon the speed factor
    ''' and the given speed value, it is possible to return an convert speed value
    ''' that is larger than 255.  This function does NOT perform any truncation of speeds, as the
    ''' speed to demand conversion should be inverse functions.</remarks>
    ''' <seealso cref="SpeedInByte(Int16, Int16)"/>
    Public Overrides Function SpeedInByte(ByVal Speed As Int32, ByVal SpdFactor As Short) As Short
        'Speed is only a relevant input when you are programming a product for speed. If you are 
        'programming a product for torque we will pass the value to the torque as byte conversion routine
        If RegMode = RegulationMode.SPEED Then
            ' Example: 1000 RPM in Low is 1000 * 44 / 256 = 171.875, which Convert.ToInt16 rounds
            ' to 172. In High, 2967 * 22 / 256 = 254.97 rounds to 255. The result is not limited
            ' to 255, and Convert.ToInt16 throws OverflowException once the quotient passes 32767.
            Return Convert.ToInt16(Speed * SpdFactor / 256)
        Else  'Set Demand in torque
            ' Outside SPEED regulation the Speed argument is taken as a torque demand, not an RPM.
            Return TorqueAsByte(CDbl(Speed))
        End If

    End Function

    ''' <summary>
    ''' Return the actual product speed (in RPM) corresponding to a speed 
    ''' demand.
    ''' </summary>
    ''' <param name="Speed">The demand value correponding to a speed.  Not necessarily a valid speed value.
    ''' </param>
    ''' <returns>The number of RPMs set for the speed demand.</returns>
    ''' <remarks>This function converts speeds to byte units according to the speed factor.  Speeds are
    ''' given in RPM.  This function uses the overload that assumes the standard speed factor
    '''
    ''' This function does not do any interpretation of speed values.  Depending upon the speed factor
    ''' and the given speed value, it is possible to return an convert speed value
    ''' that is larger than 255.  This function does NOT perform any truncation of speeds, as the
    ''' speed to demand conversion should be inverse functions.</remarks>
    ''' <seealso cref="SpeedInByte(Int16)"/>
    Public Overrides Function SpeedInRPM(ByVal Speed As Int16) As Integer

        ' Decodes with the current SpeedRange's factor. Bytes stored under the other range decode
        ' to the wrong RPM.
        Return SpeedInRPM(Speed, SpeedFactor)

    End Function

    ''' <summary>
    ''' Return the actual product speed (in RPM) corresponding to a speed 
    ''' demand.
    ''' </summary>
    ''' <param name="Speed">The demand value correponding to a speed.  Not necessarily a valid speed value.
    ''' </param>
    ''' <param name="SpdFactor">The speed range's corresponding speed factor</param>
    ''' <returns>The number of RPMs set for the speed demand.</returns>
    ''' <remarks>This function converts speeds to byte units according to the speed factor.  Speeds are
    ''' given in RPM.  This function uses the overload that assumes the standard speed factor
    '''
    ''' This function does not do any interpretation of speed values.  Depending upon the speed factor
    ''' and the given speed value, it is possible to return an convert speed value
    ''' that is larger than 255.  This function does NOT perform any truncation of speeds, as the
    ''' speed to demand conversion should be inverse functions.</remarks>
    ''' <seealso cref="SpeedInByte(Int16, Int16)"/>
    Public Overrides Function SpeedInRPM(ByVal Speed As Int16, ByVal SpdFactor As Short) As Integer

        If Speed > 0 Then
            ' Inverse of SpeedInByte with rounding to nearest, ties to even. Byte 172 at 44 gives
            ' 172 * 256 / 44 = 1000.7, so 1001, and 1000 RPM does not come back exactly after a
            ' round trip. A SpdFactor of 0 makes the quotient infinite, and Convert.ToInt32 throws
            ' OverflowException.
            SpeedInRPM = Convert.ToInt32(CType((Speed * 256), Double) / CType(SpdFactor, Double))
        Else
            ' Zero and negative demands are returned unconverted, so a negative value comes back
            ' as the same negative RPM.
            SpeedInRPM = Speed
        End If

    End Function

    ''' <summary>
    ''' Return the number of bytes that should be used to express a requested
    ''' torque input.
    ''' </summary>
    ''' <param name="Torque">The torque demand.</param>
    ''' <returns>The torque (in # of bytes), or 0 if the units conversion fails</returns>
    ''' <remarks>This is an overloaded method.  This method assumes the standard
    ''' torque range to byte conversion factor.</remarks>
    ''' <seealso cref="TorqueAsByte(Double, Int16)">TorqueAsByte(Double, Int16)</seealso>
    Public Overrides Function TorqueAsByte(ByVal Torque As Double) As Integer

        If DemandUnits = UnitsType.Percent Then
            ' Example: 50 / 100 * 255 = 127.5, rounded to 128.
            TorqueAsByte = Math.Round(Torque / 100 * 255)
        Else
            ' Example with HP.One: 42 / 84 * 255 = 127.5, which Math.Round (ties to even) makes
            ' 128. When Horsepower is not listed, GetMaxTorque is 0, the quotient is not finite,
            ' and the conversion to the Integer result fails.
            TorqueAsByte = Math.Round(Torque / GetMaxTorque() * 255)
        End If

    End Function
    ''' <summary>
    ''' Returns the maximum torque in newton-meters allowed
    ''' </summary>
    ''' <returns>The maximum torque allowed by the ECM or 0.0 in Voltage products.</returns>
    ''' <remarks>The ECM-142 Regulated motors can have a variety of torque range settings.</remarks>
    Public Shadows Function GetMaxTorque() As Double

        ' Shadows hides the base member by name instead of overriding it. Calls made through a
        ' UserMemory-typed reference, including from UserMemory's own code, bind to the base
        ' member, not to this table. An unlisted setting returns 0, which TorqueAsByte and
        ' DemandMaxOriginal divide by.
        Select Case Horsepower

            Case HP.One
                Return 84.0

            Case HP.OneSpecial
                Return 54.2

            Case HP.ThreeQuarter
                Return 74.15

            Case HP.ThreeQuarterSpecial
                Return 46.0

            Case HP.OneHalf
                Return 49.43

            Case HP.OneHalfSpecial
                Return 32.3

            Case HP.OneThird
                Return 32.95

            Case HP.OneThirdSpecial
                Return 21.3

            Case HP.OneQuarter
                Return 24.72

            Case HP.OneQuarterSpecial
                Return 16.00

            Case HP.OneFifth
                Return 19.77

            Case HP.OneFifthSpecial
                Return 12.8

            Case Else
                Return 0.0

        End Select
    End Function

    ''' <summary>
    ''' Determine if the given tapNo is active for the specified number of taps.
    ''' </summary>
    ''' <param name="tapNo">The Tap specified.</param>
    ''' <param name="NumTaps">Number of active taps.</param>
    ''' <returns>The state of the tap.</returns>
    ''' <remarks>NumTaps will restrict tap activity.  That means, if tapNo is an active number 
    ''' but is restricted in NumTaps, then it is labeled inactive.  Classified by tap number 
    ''' and number of active taps permitted and not permitted.
    '''
    ''' A tap is labeled active if it can be utilized or programmed.  A tap is inactive if it
    ''' cannot be utilized or programmable.
    '''
    ''' tap     active taps                                         inactive taps
    ''' ---     -----------                                         -------------------------------------
    ''' t0      active regardless of tap count                      singularly independent tap regardless of tap count
    ''' t1      active only if tap count allows                     sole dependent tap
    ''' t2      active only if tap count allows                     mutually exclusive tap only if tap 3 is present
    ''' t3      active only if tap count allows and t2 is present   mutually exclusive tap regardless of tap count
    ''' t4      active only if tap count allows                     dependent tap
    ''' t5      active only if tap count allows                     dependent tap only if tap 4 is present
    ''' t6      active only if tap count allows                     dependent tap
    ''' t7      active only if tap count allows                     dependent tap
    ''' t8      active only if tap count allows                     dependent tap only if tap 7 is present
    '''</remarks>
    Public Overrides Function TapActive(tapNo As Tap, Optional ByVal NumTaps As Integer = 0) As TapState

        ' This is tested before T0, so a negative count disables every tap, T0 included.
        If NumTaps < 0 Then
            Return TapState.inactive ' New Disabled
        End If ' NumTaps negative
        ' T0 is active for any count of 0 or more. With the default count of 0 every other tap is
        ' inactive, because each branch below rejects counts below 1.
        If tapNo = Tap.T0 Then
            Return TapState.active
        End If ' tapNo singularly zero

        ' Models starting with "460" take this branch whatever ProgramExpectedInputVoltage is. The
        ' result is T1 up to T(NumTaps), the same as the non-Low branch below.
        If Me.ProgramExpectedVoltage.StartsWith("460") Then

            If (NumTaps < 1) Or (NumTaps > 5) Then
                Return TapState.inactive ' New Disabled ' not a conceivable tap count
            End If ' NumTaps range
            Select Case tapNo
                Case Tap.T1
                    If NumTaps > 0 Then Return TapState.active ' New 1 Taps On - Tap T1 One Tap
                Case Tap.T2
                    If NumTaps > 1 Then Return TapState.active ' New 2 Taps On - Tap T2 if Two Taps
                Case Tap.T3
                    If NumTaps > 2 Then Return TapState.active ' New 3 Taps On - Tap T3 Three Taps
                Case Tap.T4
                    If NumTaps > 3 Then Return TapState.active ' New 4 Taps On - Tap T4 Four Taps
                Case Tap.T5
                    If NumTaps > 4 Then Return TapState.active ' New 5 Taps On - Tap T5 Five Taps
            End Select
            Return TapState.inactive ' New Disabled ' general catch
        End If ' 460 Up To 5 Taps

        ' Low input activates only T6, then T7, then T8 as NumTaps grows to 3; T1 to T5 are never
        ' active here. NumTapsAllowed returns 1 to 3 for Low, matching this range.
        If ProgramExpectedInputVoltage = Ctl_Voltage_Level.Low Then

            If (NumTaps < 1) Or (NumTaps > 3) Then
                Return TapState.inactive ' New Disabled ' not a conceivable tap count
            End If ' NumTaps range
            '240 low input has 1 taps
            If NumTaps = 1 Then
                Select Case tapNo
                    Case Tap.T6
                        Return TapState.active ' New One Tap On - Tap T6
                End Select
            ElseIf NumTaps = 2 Then
                '240 low input has 2 taps
                Select Case tapNo
                    Case Tap.T6
                        Return TapState.active ' New Two Taps On - Tap T6
                    Case Tap.T7
                        Return TapState.active ' New Two Taps On - Tap T7
                End Select
            ElseIf NumTaps = 3 Then
                '240 low input has 3 taps
                Select Case tapNo
                    Case Tap.T6
                        Return TapState.active ' New Three Taps On - Tap T6
                    Case Tap.T7
                        Return TapState.active ' New Three Taps On - Tap T7
                    Case Tap.T8
                        Return TapState.active ' New Three Taps On - Tap T8
                End Select
            End If
        Else
            '230VPP
            If (NumTaps < 1) Or (NumTaps > 5) Then
                Return TapState.inactive ' New Disabled ' not a conceivable tap count
            End If ' NumTaps range

            ' Other input levels activate T1 up to T(NumTaps); T6 to T8 are never active here.
            If NumTaps = 1 Then
                'Tap t 1 - always active and only active tap
                Select Case tapNo
                    Case Tap.T1
                        Return TapState.active ' New One Tap On - Tap T1
                End Select
            ElseIf NumTaps = 2 Then
                'Tap t 2
                Select Case tapNo
                    Case Tap.T1
                        Return TapState.active ' New Two Taps On - Tap T1
                    Case Tap.T2
                        Return TapState.active ' New Two Taps On - Tap T2
                End Select
            ElseIf NumTaps = 3 Then
                Select Case tapNo
                    Case Tap.T1
                        Return TapState.active ' New Three Taps On - Tap T1
                    Case Tap.T2
                        Return TapState.active ' New Three Taps On - Tap T2
                    Case Tap.T3
                        Return TapState.active ' New Three Taps On - Tap T3
                End Select
            ElseIf NumTaps = 4 Then
                Select Case tapNo
                    Case Tap.T1
                        Return TapState.active ' New Four Taps On - Tap T1
                    Case Tap.T2
                        Return TapState.active ' New Four Taps On - Tap T2
                    Case Tap.T3
                        Return TapState.active ' New Four Taps On - Tap T3
                    Case Tap.T4
                        Return TapState.active ' New Four Taps On - Tap T4
                End Select
            ElseIf NumTaps = 5 Then
                Select Case tapNo
                    Case Tap.T1
                        Return TapState.active ' New Five Taps On - Tap T1
                    Case Tap.T2
                        Return TapState.active ' New Five Taps On - Tap T2
                    Case Tap.T3
                        Return TapState.active ' New Five Taps On - Tap T3
                    Case Tap.T4
                        Return TapState.active ' New Five Taps On - Tap T4
                    Case Tap.T5
                        Return TapState.active ' New Five Taps On - Tap T5
                End Select
            End If
        End If
        Return TapState.inactive ' New Disabled
    End Function

    ''' <summary>
    ''' The number of taps that are active based upon the programmed expected input level of the controller and the product features.
    ''' </summary>
    ''' <value></value>
    ''' <returns>The number of taps that are active in the motor.</returns>
    ''' <remarks>The valid range of values returned are 0 to 5</remarks>
    Public Overrides ReadOnly Property Taps As Short
        Get
            ' The 460 block is identical to the Else block below, so the Model test only changes
            ' the result when ProgramExpectedInputVoltage is Low.
            If Me.ProgramExpectedVoltage.StartsWith("460") Then 'redundant
                ' Each byte is used as a condition, so any non-zero demand counts as set. The
                ' highest non-zero slot decides, and gaps are ignored: _nvSpd7 set with _nvSpd6
                ' zero still gives 4.
                If ByteValueAt("_nvSpd8") Then
                    Return 5S ' New 5 Taps
                End If
                If ByteValueAt("_nvSpd7") Then
                    Return 4S ' New 4 Taps
                End If
                If ByteValueAt("_nvSpd6") Then
                    Return 3S ' New 3 Taps
                End If
                If ByteValueAt("_nvSpd2") Then
                    Return 2S ' New 2 Taps
                End If

                If ByteValueAt("_nvSpd1") Then
                    Return 1S ' New 1 Tap
                End If
                ' With every slot zero this path still reports 1 tap, while the Low path reports
                ' 0.
                Return 1S
            End If 'redundant

            If Me.ProgramExpectedInputVoltage = Ctl_Voltage_Level.Low Then 'redundant
                ' Low input counts the slots behind T6 to T8 (_nvSpd9 to _nvSpd11), the same taps
                ' TapActive enables for Low.
                If ByteValueAt("_nvSpd11") Then
                    Return 3S
                End If
                If ByteValueAt("_nvSpd10") Then
                    Return 2S
                End If
                If ByteValueAt("_nvSpd9") Then
                    Return 1S
                End If
                Return 0S
            Else 'redundant
                If ByteValueAt("_nvSpd8") Then
                    Return 5S ' New 5 Taps
                End If
                If ByteValueAt("_nvSpd7") Then
                    Return 4S ' New 4 Taps
                End If
                If ByteValueAt("_nvSpd6") Then
                    Return 3S ' New 3 Taps
                End If
                If ByteValueAt("_nvSpd2") Then
                    Return 2S ' New 2 Taps
                End If

                If ByteValueAt("_nvSpd1") Then
                    Return 1S ' New 1 Tap
                End If
                Return 1S
            End If 'redundant
        End Get
    End Property
    ''' <summary>
    ''' The number of bytes that are required to be changed as a byte for this controller.
    ''' </summary>
    ''' <value></value>
    ''' <returns>  Returns the total number of bytes that need to be changed for everything in the user memory</returns>
    ''' <remarks>Together with the StartingOffset value, this value
    ''' is used to specify the size and offset for read/write operations on the Accustat
    ''' EEPROM.  This is used by the Toolbox Communication subsystem.</remarks>
    Public Overrides ReadOnly Property UserMemoryBytesToReadWrite() As Short
        Get
            ' Split into bytes the way the copy counts are, 262 is high byte 1 and low byte 6 (1 *
            ' 256 + 6).
            Return 262S 'The number of bytes that could change in the _nvDISP square bracket is 262
        End Get

    End Property
    ''' <summary>
    ''' The number of bytes required during a passmarks read or write for this controller.
    ''' </summary>
    ''' <value></value>
    ''' <returns>Returns 1 which represents the passmarks value</returns>
    ''' <remarks>Together with the PassMarksStartingOffset value, this value
    ''' is used to specify the size and offset for read/write operations on the Accustat
    ''' EEPROM.  This is used by the Toolbox Communication subsystem.</remarks>
    Public Overrides ReadOnly Property UserMemoryPassMarksBytesToReadWrite() As Short
        Get
            Return 1S 'Number of bytes that could change in the _nvPASSMARKS square bracket is 1
        End Get

    End Property
    ''' <summary>
    ''' This is used during a passmarks read\write; it determines which bytes in the EEPROM are to start being read from or written to
    ''' </summary>
    ''' <value></value>
    ''' <returns>The high byte for the passmarks offset</returns>
    ''' <remarks>Not used by this product; hard-coded value is returned; 
    ''' the Control EEPROM has only two pages.</remarks>
    Public Overrides ReadOnly Property UserMemoryPassMarksStartingOffsetHigh() As Byte
        Get
            ' This is the same high byte as the user memory block.
            Return 40 '  Byte address offset higher byte value
        End Get
    End Property
    ''' <summary>
    ''' This is used during a memory read\write; it determines which bytes in the EEPROM are to start being read from or written to
    ''' </summary>
    ''' <value></value>
    ''' <returns>The starting offset high is always 40</returns>
    ''' <remarks>The bytes stored in high memory are as follows:
    ''' All the bytes in square brackets [_nvDISP to _nvCK]
    ''' </remarks>
    Public Overrides ReadOnly Property UserMemoryStartingOffsetHigh() As Byte
        Get
            ' With UserMemoryStartingOffsetLow this gives a start of 40 * 256 + 0 = 10240. The 262
            ' bytes of UserMemoryBytesToReadWrite then run to 10501.
            Return 40 'The most significant byte of the address for _nvDISP to _nvCK
        End Get
    End Property
    ''' <summary>
    ''' This is used during a memory read\write; it determines which bytes in the EEPROM are to start being read from or written to
    ''' </summary>
    ''' <value></value>
    ''' <returns>Returns a value between 0 and 255; byte address offset (from above) low value</returns>
    ''' <remarks>Together with the StartingOffsetHigh value, this value
    ''' is used to specify the size and offset for read/write operations on the Accustat
    ''' EEPROM.  This is used by the Toolbox Communication subsystem.</remarks>
    Public Overrides ReadOnly Property UserMemoryStartingOffsetLow() As Byte
        Get
            Return 0 'The least significant byte of the address for _nvDISP to _nvCK
        End Get
    End Property
    ''' <summary>
    ''' Set the control voltage type as either AC or DC.
    ''' </summary>
    ''' <param name="voltage">The type of control voltage, either DC or AC.</param>
    ''' <remarks>When the control voltage type is set to AC, on tap is required to be active.  
    ''' But, when the control voltage type is set to DC, then no tap is required to be active.
    '''
    '''                                        Bit
    ''' Control Voltage Type       (Address)    Number
    ''' ---------------------------------------------- 
    ''' AC                           112000     7
    ''' DC                           112144     7
    ''' </remarks>
    Protected Overrides Sub SetControlVoltage(ByVal voltage As Ctl_Voltage)
        ' Control voltage type is bit 7 of _nvFlg1: 127 clears it for AC and 128 sets it for DC.
        ' Any other value writes nothing.
        Select Case voltage
            Case Ctl_Voltage.AC
                'Set the Control Voltage Type as AC; clear the bit.
                'Special Condition ==> reset demand high flag
                ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") And 127)
            Case Ctl_Voltage.DC
                'Set the Control Voltage Type as DC; set the bit.
                ByteValueAt("_nvFlg1") = (ByteValueAt("_nvFlg1") Or 128)
        End Select
    End Sub

    ''' <summary>
    ''' The Power level of the motor inputs
    ''' </summary>
    ''' <value></value>
    ''' <returns>The Power level of the inputs, a value from the Ctl_Voltage_Level enum</returns>
    ''' <remarks>Note that External Range of AC Motor Inputs is normalized to Low level motor inputs even though it is input R</remarks>
    Public Overrides ReadOnly Property MotorInputsVoltage As Ctl_Voltage_Level
        Get
            'Special inputs modes
            'External AC range motor detection
            If Demand(Tap.T1) > 0 OrElse Demand(Tap.T2) > 0 OrElse Demand(Tap.T3) > 0 OrElse Demand(Tap.T4) > 0 OrElse Demand(Tap.T5) > 0 Then
                ' Any non-zero demand on T1 to T5 reports Low before the T0 and T6 to T8 check, so
                ' Low wins when both groups hold demands. All demands zero also give Low.
                Return Ctl_Voltage_Level.Low
            End If
            'High level inputs this is for an old 9000 that has inputs other than 1
            If Demand(Tap.T0) > 0 OrElse Demand(Tap.T6) > 0 OrElse Demand(Tap.T7) > 0 OrElse Demand(Tap.T8) > 0 Then
                Return Ctl_Voltage_Level.High
            End If
            Return Ctl_Voltage_Level.Low

        End Get
    End Property

    ''' <summary>
    ''' Given whether a 460V product is regulating with 230V input, returns string "208-230v" to display instead of just "230V".
    ''' </summary>
    ''' <value></value>
    ''' <returns>Returns "208-230v" when the voltage is "230v"; otherwise the voltage itself.</returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property DisplayExpectedVoltage() As String
        Get
            Select Case ProgramExpectedVoltage
                ' Only the exact text "230v" is widened; any other value is shown unchanged.
                Case "230v"
                    Return "208-230v"
                Case Else
                    Return ProgramExpectedVoltage
            End Select
        End Get
    End Property

    ''' <summary>
    ''' A generic update of the speed range.
    ''' </summary>
    '''<param name="OldSpeedRange">The previous speed range</param>
    ''' <param name="OldSpeedValue">The old speed value in RPMs that could be converted to byte. </param>
    ''' <remarks>This sub needs to be private to allow for generic update of the speedrange based on the current demands.</remarks>
    Private Sub UpdateDemands(ByVal OldSpeedRange As Speed_Range, ByVal OldSpeedValue As Double)
        Dim TapCnt As Short = 0
        Dim NewSpeedValue As Double

        ' Update all the demands.
        For TapCnt = 0 To 8
            ' The old range's factor is passed explicitly, not SpeedFactor, because by the time
            ' UpdateSpeedRange calls this, SpeedRange already holds the new range.
            NewSpeedValue = SpeedInRPM(Demand(TapCnt), GetSpeedFactor(OldSpeedRange))
            ' A demand whose decoded RPM equals OldSpeedValue is not re-encoded and keeps its old
            ' byte. Outside SPEED regulation, SpeedInByte sends the value through TorqueAsByte
            ' instead of the speed factor.
            If NewSpeedValue <> OldSpeedValue Then
                Me.Demand(TapCnt) = SpeedInByte(NewSpeedValue)
            End If
        Next TapCnt

        ' Update the 0-100% PWM demands.
        NewSpeedValue = SpeedInRPM(PWMDemand(PWMDemandLevel.Min), GetSpeedFactor(OldSpeedRange))
        ' The PWM minimum and maximum get the same rescaling and the same OldSpeedValue skip as
        ' the taps.
        If NewSpeedValue <> OldSpeedValue Then
            PWMDemand(PWMDemandLevel.Min) = SpeedInByte(NewSpeedValue)
        End If

        NewSpeedValue = SpeedInRPM(PWMDemand(PWMDemandLevel.Max), GetSpeedFactor(OldSpeedRange))
        If NewSpeedValue <> OldSpeedValue Then
            PWMDemand(PWMDemandLevel.Max) = SpeedInByte(NewSpeedValue)
        End If

    End Sub
    ''' <summary>
    ''' Returns proper speed range based on current demand and speedvalue
    ''' </summary>
    ''' <param name="OldSpeedValue">The old speed value in RPMs that could be converted to byte. </param>
    ''' <returns>Speed range high or low depending on the demands</returns>
    ''' <remarks></remarks>
    Private Function ProperSpeedRange(ByVal OldSpeedValue As Double) As Speed_Range

        ' Start with an assumption of low speed, so we don't incorrectly
        ' remove all speed settings if the loop terminates early.
        ProperSpeedRange = Speed_Range.Low

        Dim TapCnt As Short = 0

        Dim NewSpeedValue As Double

        ' Update all the demands.
        For TapCnt = 0 To 8
            NewSpeedValue = SpeedInRPM(Demand(TapCnt))
            ' The demand equal to OldSpeedValue is skipped because it is the value being replaced.
            ' Any other tap or PWM limit above 1484 RPM keeps the range at High. SpeedInRPM here
            ' uses the current SpeedFactor, which is still the old range when called from
            ' UpdateSpeedRange.
            If (NewSpeedValue <> OldSpeedValue) AndAlso NewSpeedValue > 1484 Then
                ProperSpeedRange = Speed_Range.High
            End If
        Next TapCnt

        ' Update the 0-100% PWM demands.
        NewSpeedValue = SpeedInRPM(PWMDemand(PWMDemandLevel.Min))
        ' The PWM limits count toward the range the same way the nine taps do.
        If (NewSpeedValue <> OldSpeedValue) AndAlso NewSpeedValue > 1484 Then
            ProperSpeedRange = Speed_Range.High
        End If

        NewSpeedValue = SpeedInRPM(PWMDemand(PWMDemandLevel.Max))
        If (NewSpeedValue <> OldSpeedValue) AndAlso NewSpeedValue > 1484 Then
            ProperSpeedRange = Speed_Range.High
        End If

    End Function
    ''' <summary>
    ''' Updates the SpeedRange based on the Old Speed Value RPMs
    ''' </summary>
    ''' <param name="NewSpeedValue">The new speed value in RPMs that could be converted to byte.</param>
    ''' <param name="OldSpeedValue">The old speed value in RPMs that could be converted to byte.</param>
    ''' <remarks></remarks>
    Public Sub UpdateSpeedRange(ByVal NewSpeedValue As Double, ByVal OldSpeedValue As Double)
        ' 1484 RPM is the top of the Low range: byte 255 at factor 44 decodes to 255 * 256 / 44 =
        ' 1483.6, rounded to 1484. Any new speed above it selects High.
        Dim NewSpeedRange As Speed_Range = Speed_Range.Low
        ' OldSpeedRange is captured before SpeedRange can change. UpdateDemands needs it to decode
        ' bytes that were stored at the old factor.
        Dim OldSpeedRange As Speed_Range = SpeedRange
        ' Find the new speed value (or the actual speed in RPMs).
        If (NewSpeedValue > 1484) Then
            NewSpeedRange = Speed_Range.High
        End If

        If SpeedRange <> NewSpeedRange Then
            ' Moving up to High is always done. Moving down to Low is done only when
            ' ProperSpeedRange finds no other demand above 1484 RPM. A larger RPM re-encoded at
            ' factor 44 passes 255, and the Demand setter then throws UserMemoryException.
            ' Example: 2000 RPM gives 2000 * 44 / 256 = 344. Or evaluates both sides, so
            ' ProperSpeedRange runs even when moving up; it only reads memory.
            If NewSpeedRange = Speed_Range.High Or NewSpeedRange = ProperSpeedRange(OldSpeedValue) Then
                ' Only do the update if we decrement to low speed and we need to do an update
                SpeedRange = NewSpeedRange
                ' SpeedRange has already been switched, so UpdateDemands decodes each stored byte
                ' with the old range's factor and re-encodes it through SpeedInByte with the new
                ' one. If these two steps were swapped, every demand would be re-encoded at the
                ' old factor and come back unchanged. Example: byte 100 in Low (44) is 100 * 256 /
                ' 44 = 582 RPM, which in High (22) becomes 582 * 22 / 256 = 50.
                UpdateDemands(OldSpeedRange, OldSpeedValue)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The Speed factor used to store speeds to a range of 0 to 255.
    ''' </summary>
    ''' <value></value>
    ''' <returns>The low or high speed factor depending on the speed range</returns>
    ''' <remarks>It utilizes the SpeedRange property.  The speed factor is 44
    ''' for the low range and 22 for the high range.</remarks>
    Public ReadOnly Property SpeedFactor() As Short
        Get

            Return GetSpeedFactor(SpeedRange)
        End Get
    End Property
    ''' <summary>
    ''' Returns the minimum or maximum speed factor for the speed range used to store speeds to a range of 0 to 255.
    ''' </summary>
    ''' <param name="SpdRng">Speed range</param>
    ''' <returns>The low or high speed factor depending on the speed range</returns>
    ''' <remarks></remarks>
    Public Function GetSpeedFactor(ByVal SpdRng As Speed_Range) As Short

        ' Byte 255 decodes to 1484 RPM with 44 and 2967 RPM with 22. High spans twice the speed at
        ' half the resolution: one byte step is 256 / 44 = 5.8 RPM in Low and 256 / 22 = 11.6 RPM
        ' in High.
        Select Case SpdRng
            Case Speed_Range.Low
                Return 44S

            Case Speed_Range.High
                Return 22S

            Case Else
                Throw New InvalidEnumArgumentException()
        End Select


    End Function
    ''' <summary>
    ''' Returns the speed range value
    ''' </summary>
    ''' <value></value>
    ''' <returns>either a LOW or HIgh enum value from the Speed_Range enum</returns>
    ''' <remarks></remarks>
    Public Overloads Property SpeedRange() As Speed_Range
        Get
            Return GetSpeedRange()
        End Get
        Set(Value As Speed_Range)
            ' Writing SpeedRange directly changes only bit 5 of _nvMFlg1. Stored demand bytes are
            ' not rescaled; only UpdateSpeedRange does that, through UpdateDemands.
            SetSpeedRange(Value)
        End Set
    End Property
    ''' <summary>
    ''' Returns the frequency range value
    ''' </summary>
    ''' <value></value>
    ''' <returns>Returns either LOW or HIGH enum values from the PWM_Frequency_Range enum</returns>
    ''' <remarks></remarks>
    Public Overloads Property PWMFrequencyRange() As PWM_Frequency_Range
        Get
            Return GetPWMFrequencyRange()
        End Get
        Set(Value As PWM_Frequency_Range)
            SetPWMFrequencyRange(Value)
        End Set
    End Property

    ''' <summary>
    ''' Determines whether the motor is off at zero dc.
    ''' </summary>
    ''' <value></value>
    ''' <returns>true if the motor is off at zero dc, otherwise false, off at HVPCT</returns>
    ''' <remarks>This value is used as part of the Hvped logic. </remarks>
    Public Property MotorOffAtZeroDC() As Boolean
        Get
            Return GetMotorOffAtZeroDC()
        End Get
        Set(Value As Boolean)
            SetMotorOffAtZeroDC(Value)
        End Set
    End Property

#End Region


#Region "Regulator Modes"

    ''' <summary>
    ''' Closed Loop Proportional Speed feedback coefficient.
    ''' </summary>
    ''' <value></value>
    ''' <returns>The proportional feedback gain (0 to 255)</returns>
    ''' <remarks></remarks>
    Public Property FeedbackCoeffP() As Short
        Get
            ' The setter clamps only the upper bound to 255; a negative Value reaches the Byte
            ' conversion unchanged.
            Return ByteValueAt("_nvFbkKp")
        End Get
        Set(Value As Short)
            'hard limit the value of the prop gain to 255
            ByteValueAt("_nvFbkKp") = CType(Math.Min(255S, Value), Byte)
        End Set
    End Property
    ''' <summary>
    ''' Closed Loop Integral Speed feedback coefficient.
    ''' </summary>
    ''' <value></value>
    ''' <returns>The integral feedback gain (0 to 255)</returns>
    ''' <remarks></remarks>
    Public Property FeedbackCoeffI() As Short
        Get
            Return ByteValueAt("_nvFbkKi")
        End Get
        Set(Value As Short)
            'hard limit the value of the integral gain to 255
            ByteValueAt("_nvFbkKi") = CType(Math.Min(255S, Value), Byte)
        End Set
    End Property
    ''' <summary>
    ''' Closed Loop Derivative Speed feedback coefficient.
    ''' </summary>
    ''' <value></value>
    ''' <returns>The derivative feedback gain (0 to 255)</returns>
    ''' <remarks></remarks>
    Public Property FeedbackCoeffD() As Short
        Get
            Return ByteValueAt("_nvFbkKd")
        End Get
        Set(Value As Short)
            'hard limit the value of the derivative gain to 255
            ByteValueAt("_nvFbkKd") = CType(Math.Min(255S, Value), Byte)
        End Set
    End Property

    ''' <summary>
    ''' Flag indicating that Rescue Mode is enabled.
    ''' </summary>
    ''' <value></value>
    ''' <returns>True indicates Rescue Mode is enabled; otherwise disabled.</returns>
    ''' <remarks>
    ''' Bit Number
    ''' ==========
    ''' 0 Not Used in 14Xr page 10
    ''' 1 RESCUE_MODE
    ''' </remarks>
    Public Property RescueMode() As Boolean
        Get
            ' x = ClearBit(x, 1) holds only when bit 1 is already clear. The same test reads bits
            ' 3, 5 and 6 of _nvMFlg1 further down.
            If (ByteValueAt("_nvMFlg1") = ClearBit(ByteValueAt("_nvMFlg1"), 1)) Then
                Return False
            End If

            Return True
        End Get
        Set(Value As Boolean)

            If Value Then
                ByteValueAt("_nvMFlg1") = SetBit(ByteValueAt("_nvMFlg1"), 1)    'RESCUE_MODE=1
            Else
                ByteValueAt("_nvMFlg1") = ClearBit(ByteValueAt("_nvMFlg1"), 1) 'RESCUE_MODE=0
            End If

        End Set
    End Property
    ''' <summary>
    ''' Rescue mode speed demand
    ''' </summary>
    ''' <value></value>
    ''' <returns>The rescue mode speed.</returns>
    ''' <remarks>All demands on a single ECM Processor are stored in a single byte.  Therefore,
    ''' a demand value of 99 means that the demand is 99% of maximum torque, or
    ''' 99% of maximum speed, or 99 amps, etc.  The interpretation of any demand
    ''' is thus dependent upon the regulator mode, torque limit setting, speed limit setting,
    ''' and product parameters that designate the conversion from demand byte to product units.
    '''
    ''' We support an internal demand value of 255 which maps to the voltage feedback
    ''' for voltage products (i.e., off-line limit trimmer)
    '''
    ''' A demand value that is less than 0 or greater than 255 will cause a UserMemoryException
    ''' to be thrown.</remarks>
    Public Property RescueModeSpeed() As Short

        Get
            Return Convert.ToInt16(ByteValueAt("_nvDefDmnd"))
        End Get

        Set(Value As Short)
            ' The range is checked first, so Convert.ToByte below always receives 0 to 255.
            If Value < 0 Or Value > 255 Then
                Throw New ECM_Toolbox_Exception_Lib.UserMemoryException("Demand value out of range.")
            End If
            ByteValueAt("_nvDefDmnd") = Convert.ToByte(Value)
        End Set

    End Property
#End Region


#Region "Private Methods"
    ''' <summary>
    ''' Determines whether the unit is off at zero dc or a percent.
    ''' </summary>
    ''' <returns>true if the unit is off at 0% drive signal</returns>
    ''' <remarks></remarks>
    Private Function GetMotorOffAtZeroDC() As Boolean
        'Default is always on at 0 dc 
        If (ByteValueAt("_nvMFlg1") = ClearBit(ByteValueAt("_nvMFlg1"), 3)) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Sets whether the unit is off at zero dc or a percent.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetMotorOffAtZeroDC(ByVal isMotorOffAtZeroPercent As Boolean)

        'Set _nvMFlg1 bit 3 as follows - 
        If isMotorOffAtZeroPercent Then
            ByteValueAt("_nvMFlg1") = SetBit(ByteValueAt("_nvMFlg1"), 3) 'Set off at 0%
        Else
            ByteValueAt("_nvMFlg1") = ClearBit(ByteValueAt("_nvMFlg1"), 3) 'Set on at 0%
        End If

    End Sub
    ''' <summary>
    ''' Returns the output mode
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetOutputMode() As Output_Mode

        'If bits 0 and 1 are reset then its set to output as OFF
        'If any bit is set then output state is set to as MODE (tach)
        If ((ByteValueAt("_nvFlg3") And &H3) = 0) Then
            ' Either of bits 0 and 1 being set is read as Tach.
            Return Output_Mode.Output_OFF
        Else
            Return Output_Mode.Output_Tach 'HVSEL
        End If
    End Function

    ''' <summary>
    ''' Sets the output state of ECM (0=LVLE, 1=HVSEL, 2=TACH)
    ''' </summary>
    ''' <param name="mode">The output state of the ECM</param>
    ''' <remarks>The input output state should always come from SpeedName.  Do not pass explicit enum values!</remarks>
    Private Sub SetOutputMode(ByVal mode As Output_Mode)
        ' Tach sets both bits and Off clears both. Any other Output_Mode value writes nothing.
        Select Case mode
            Case Output_Mode.Output_OFF
                ByteValueAt("_nvFlg3") = (ByteValueAt("_nvFlg3") And &HFC%) ' Clear COUT Bits

            Case Output_Mode.Output_Tach
                ByteValueAt("_nvFlg3") = (ByteValueAt("_nvFlg3") Or &H3%) 'HVSEL or TACH setting
        End Select
    End Sub

    ''' <summary>
    ''' Returns the speed range value (Low or High).
    ''' </summary>
    ''' <returns>returns either a LOW or HIgh enum value from the Speed_Range enum</returns>
    ''' <remarks>HIGH_SPD_NAME is 2700 to 5600 rpm, while LOW_SPD_NAME is 500 to 2700.</remarks>
    Private Function GetSpeedRange() As Speed_Range

        ' 
        ' bit 5 = SPEED_RANGE set = High Speed, cleared - Low Speed
        ' 
        If (ByteValueAt("_nvMFlg1") = ClearBit(ByteValueAt("_nvMFlg1"), 5)) Then
            ' Bit 5 clear is Low (factor 44, up to 1484 RPM); set is High (factor 22, up to 2967
            ' RPM).
            Return Speed_Range.Low
        Else
            Return Speed_Range.High
        End If

    End Function
    ''' <summary>
    ''' Sets the speed range value.
    ''' </summary>
    ''' <param name="Range">A valid speed range</param>
    ''' <remarks></remarks>
    Private Sub SetSpeedRange(ByVal Range As Speed_Range)

        Select Case Range
            Case Speed_Range.Low
                ' 
                ' bit 5 = SPEED_RANGE set = High Speed, cleared = Low Speed
                ' 
                ByteValueAt("_nvMFlg1") = ClearBit(ByteValueAt("_nvMFlg1"), 5)

            Case Speed_Range.High
                ' 
                ' bit 5 = SPEED_RANGE set = High Speed, cleared = Low Speed
                ' 
                ByteValueAt("_nvMFlg1") = SetBit(ByteValueAt("_nvMFlg1"), 5)

        End Select

    End Sub
    ''' <summary>
    ''' Returns the Frequency Range of the  Pulse Width Modulation (PWM)
    ''' </summary>
    ''' <returns>Returns either LOW or HIGH enum values from the PWM_Frequency_Range enum</returns>
    ''' <remarks>The LOW renge is 200Hz to 500Hz, while the High range is 500 Hz to 1000 Hz</remarks>
    Private Function GetPWMFrequencyRange() As PWM_Frequency_Range
        ' 
        ' bit 6  
        ' 
        If (ByteValueAt("_nvMFlg1") = ClearBit(ByteValueAt("_nvMFlg1"), 6)) Then
            Return PWM_Frequency_Range.Low
        Else
            Return PWM_Frequency_Range.High
        End If

    End Function
    ''' <summary>
    ''' Sets the Pulse Width Modulation frequency range.
    ''' </summary>
    ''' <param name="Range">The PWM frequency range, Low or High</param>
    ''' <remarks></remarks>
    Private Sub SetPWMFrequencyRange(ByVal Range As PWM_Frequency_Range)

        Select Case Range
            Case PWM_Frequency_Range.Low
                ' 
                ' bit 6 = PWM_FREQUENCY_RANGE; set = High Speed, cleared - Low Speed 
                ' 
                ByteValueAt("_nvMFlg1") = ClearBit(ByteValueAt("_nvMFlg1"), 6)

            Case PWM_Frequency_Range.High
                ' 
                ' bit 6 = PWM_FREQUENCY_RANGE; set = High Speed, cleared - Low Speed 
                ' 
                ByteValueAt("_nvMFlg1") = SetBit(ByteValueAt("_nvMFlg1"), 6)

        End Select

    End Sub
#End Region


End Class
