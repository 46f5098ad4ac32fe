Imports EcmMath.EcmMath
Public Class UserMemorySAMM
    Inherits UserMemory
    ''' <summary>
    ''' Event Module raises when the memory contents change. 
    ''' </summary>
    ''' <remarks>
    ''' This is by calling the setter properties (EE member by reference) or the DataReceivedHandler (EE member ByVal)</remarks>
    Public Event MemoryChanged(ByRef aChangeInfo As MemoryChangeInfo)
    ''' <summary>
    ''' Initialize default values for SAMM Motor Memory
    ''' </summary>
    ''' <param name="Path">File path to location.  Blank string for defaults.</param>
    Public Sub New(Optional ByVal Path As String = "")
        ' The base class is built with an empty path, and the caller's path goes only to the
        ' memory map.
        MyBase.New("")
        'defaulting all the bytes is wrong for SAMM this because there are no checksum bytes and the system computes a checksum of
        'zero based on all zero bytes.
        Me.blnAllowGUIDUpdate = False 'set to false during initial setup and then true at end of constructor
        ' Every byte is cleared explicitly, so InitDefaults starts from a known all-zero image
        ' instead of the base class defaults.
        For Index As Integer = m_vEE.GetLowerBound(0) To m_vEE.GetUpperBound(0)
            m_vEE(Index) = 0
        Next Index
        ' The map is built before InitDefaults, so any lookup by name made during setup finds the
        ' SAMM layout. Path is used only here; the base class always gets an empty path.
        Map = New MemoryMap(UserMemory.ProductTypes.SAMM, Path)

        Me.InitDefaults()
        ''user memory of the saved file;  this is not copied into the saved file.
        Me.GUID_ee = Guid.NewGuid
        Me.m_PgmVolts = "120v"
        Me.m_secondaryUserMemory = Globals.NewSecondaryMemory(UserMemory.ProductTypes.SAMM, SyvaRa.SecondaryUserMemory.ReadType.Full)
        Me.blnAllowGUIDUpdate = True

    End Sub
    ''' <summary>
    ''' Determine whether the motor speed is controlled by constant CFM rates of air delivery for which pressure in the system will
    ''' vary automatically to maintain the desired CFM.
    ''' </summary>
    ''' <value>true if the motor speed is controlled by constant CFM rates and varying pressures in the system.
    ''' false otherwise.</value>
    ''' <remarks></remarks>
    Public Overrides Property Constant_CFM_Mode() As Boolean
        Get
            Return Me.RegMode = RegulationMode.CFM
        End Get
        Set(ByVal Value As Boolean)
            ' True clears bits 3 and 4 (mask E7) and then sets bit 3, so CFM and speed modes never
            ' share the flag byte. For example, 0x1A becomes 0x02 Or 0x08 = 0x0A. False clears
            ' only bit 3.
            If Value = True Then
                'same as pressure setting

                Me.ByteValueAt("_nvFlg1") = CType((Me.ByteValueAt("_nvFlg1") And &HE7) Or &H8, Byte)
            Else
                Me.ByteValueAt("_nvFlg1") = CType(Me.ByteValueAt("_nvFlg1") And &HF7, Byte)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Determine whether the motor speed is controlled at constant Speeds for which pressure in the system will
    ''' vary automatically to maintain the desired CFM.
    ''' </summary>
    ''' <value>true if the motor speed is controlled by constant Speeds and varying pressures in the system.
    ''' false otherwise.</value>
    ''' <remarks></remarks>
    Public Overrides Property Constant_Speed_Mode() As Boolean
        Get
            'NoSensor mode without_PG_Mode
            Return RegMode = RegulationMode.SPEED
        End Get
        Set(ByVal Value As Boolean)
            If Value = True Then
                ' Bits 3 and 4 are cleared before bit 4 is set, so CFM mode is switched off in the
                ' same write.
                Me.ByteValueAt("_nvFlg1") = CType((Me.ByteValueAt("_nvFlg1") And &HE7) Or &H10, Byte)
            Else
                ' Only bit 4 is cleared, and bit 3 is left as it was.
                Me.ByteValueAt("_nvFlg1") = CType(Me.ByteValueAt("_nvFlg1") And &HEF, Byte)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Demand for Constant Speed mode is used in almost no 1/6hp applications.
    ''' Must be two bytes for new product. Only lower byte settable for ambit
    ''' </summary>
    ''' <param name="tapNo"></param>
    ''' <value>Demand. Valid from 0 to 255</value>
    ''' <returns>Demand</returns>
    ''' <remarks></remarks>
    Public Default Overrides Property Demand(ByVal tapNo As Tap) As Short
        Get
            ' Each tap holds one byte, so the value returned is always 0 to 255.
            Select Case tapNo
                Case Tap.T0
                    Return CType(Me.ByteValueAt("_nvSpd0"), Int16)
                Case Tap.T1
                    Return CType(Me.ByteValueAt("_nvSpd1"), Int16)
                Case Tap.T2
                    Return CType(Me.ByteValueAt("_nvSpd2"), Int16)
                Case Else
                    Throw New ComponentModel.InvalidEnumArgumentException
            End Select
        End Get
        Set(ByVal Value As Short)
            ' The range is checked before the tap is looked at. Only 0 to 255 fits the single
            ' speed byte each tap has.
            If Value < 0 Or Value > &HFF Then Throw New ECM_Toolbox_Exception_Lib.UserMemoryException("Demand value out of range.")
            Select Case tapNo
                Case Tap.T0
                    Me.ByteValueAt("_nvSpd0") = CType(Value, Byte)
                Case Tap.T1
                    Me.ByteValueAt("_nvSpd1") = CType(Value, Byte)
                Case Tap.T2
                    Me.ByteValueAt("_nvSpd2") = CType(Value, Byte)
            End Select
        End Set
    End Property

    Protected Overrides Property Discrete_Mode() As Boolean
        Get
            'false if both stat and discrete jumpers
            If Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") Or &H2) AndAlso Me.ByteValueAt("_nvFlg1") <> (Me.ByteValueAt("_nvFlg1") Or &H1) Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Value = True Then
                ' Bits 0 to 2 are cleared first, so turning discrete on also turns serial input
                ' (bit 2) and bit 0 off.
                Me.ByteValueAt("_nvFlg1") = CType(Me.ByteValueAt("_nvFlg1") And &HF8, Byte)
                Me.ByteValueAt("_nvFlg1") = CType(Me.ByteValueAt("_nvFlg1") Or &H2, Byte)
            Else
                ' Only bit 1 is cleared, and the other mode bits are left untouched.
                Me.ByteValueAt("_nvFlg1") = CType(Me.ByteValueAt("_nvFlg1") And &HFD, Byte)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only 1/6 hp has a full-output value. Any other horsepower returns 0, so products with it are
    ''' 0.
    ''' </summary>
    Public Overrides Function GetFullOutputTorque() As Double
        Select Case Me.Horsepower
            Case [HP].OneSixth
                Return 30.0
            Case Else
                Return 0
        End Select
    End Function

    Public Overrides ReadOnly Property MotorProductType() As UserMemory.ProductTypes
        Get
            Return UserMemory.ProductTypes.SAMM
        End Get
    End Property

    ''' <summary>
    ''' This always returns 3, whatever the input voltage, matching the three speed bytes _nvSpd0 to
    ''' _nvSpd2.
    ''' </summary>
    Public Overrides Function NumTapsAllowed(ByVal appInputVoltage As UserMemory.Ctl_Voltage_Level) As Short
        Return 3
    End Function

    Public Overrides Property OpMode() As UserMemory.OperatingMode
        Get
            ' The checks run in a fixed order, so when several mode flags are set the earliest
            ' match wins. With none set, TSTAT is reported.
            If Me.Autoswitch_Mode Then
                Return OperatingMode.AUTOSWITCH
            ElseIf Me.PWM_Mode Then
                Return OperatingMode.PWM
            ElseIf Me.Discrete_Mode Then
                Return OperatingMode.TSTAT
            ElseIf Me.Serial_Input_Mode Then
                Return OperatingMode.SERIAL
            Else 'default to discrete
                Return OperatingMode.TSTAT 'UserMemorySAMM defaults to TSTAT
            End If
        End Get
        Set(ByVal Value As UserMemory.OperatingMode)
            ' Each case only switches the chosen mode on. Whether other mode bits are cleared
            ' depends on that mode's setter; the discrete and serial setters clear bits 0 to 2.
            Select Case Value
                Case OperatingMode.PWM
                    PWM_Mode = True
                Case OperatingMode.TSTAT
                    Discrete_Mode = True
                Case OperatingMode.AUTOSWITCH
                    Autoswitch_Mode = True
                Case OperatingMode.SERIAL
                    Serial_Input_Mode = True
                Case Else
                    Throw New ComponentModel.InvalidEnumArgumentException(Value.ToString)
            End Select
        End Set
    End Property

    Public Overrides Property OutputState() As UserMemory.Output_Mode
        Get
            Return Me.GetOutputMode()
        End Get
        Set(ByVal Value As UserMemory.Output_Mode)
            Me.SetOutputMode(Value)
        End Set
    End Property
    ''' <summary>
    ''' Number of bytes In User Memory to copy To Production Serial Port In Automated Code A *API - BEMS*
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ProductionCopyABytesToReadWrite() As Short
        Get
            Return 13
        End Get
    End Property
    ''' <summary>
    ''' HIGH Byte Of Number Of Bytes In User Memory Range to Copy to Production Serial Port In Automated Code A
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ProductionCopyABytesToReadWriteHigh() As Byte
        Get
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' LOW Byte Of Number Of Bytes In User Memory Range to Copy to Production Serial Port In Automated Code A
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ProductionCopyABytesToReadWriteLow() As Byte
        Get
            Return 13
        End Get
    End Property
    ''' <summary>
    ''' HIGH Byte Of The Low Byte Of Starting Address In User Memory To Copy To Production Serial Port In Automated Code A
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ProductionCopyAStartingOffsetHigh() As Byte
        Get
            Return 0 'high byte
        End Get
    End Property

    ''' <summary>
    ''' Low Byte Of The Low Byte Of Starting Address In User Memory To Copy To Production Serial Port In Automated Code A
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ProductionCopyAStartingOffsetLow() As Byte
        Get
            ' Range A starts at 0 * 256 + 212 = 212, and its 13 bytes cover addresses 212 to 224.
            Return 212
        End Get
    End Property
    ''' <summary>
    ''' Number of bytes In User Memory to copy To Production Serial Port In Automated Code B *API - BEMS*
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>BEMS(?) </remarks>
    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWrite() As Short
        Get
            Return 6
        End Get
    End Property

    ''' <summary>
    ''' HIGH Byte Of Number Of Bytes In User Memory Range to Copy to Production Serial Port In Automated Code B
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWriteHigh() As Byte
        Get
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' LOW Byte Of Number Of Bytes In User Memory Range to Copy to Production Serial Port In Automated Code B
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ProductionCopyBBytesToReadWriteLow() As Byte
        Get
            Return 6
        End Get
    End Property
    ''' <summary>
    ''' HIGH Byte Of The Low Byte Of Starting Address In User Memory To Copy To Production Serial Port In Automated Code B
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ProductionCopyBStartingOffsetHigh() As Byte
        Get
            ' Range B starts at 1 * 256 + 0 = 256.
            Return 1 'high byte
        End Get
    End Property
    ''' <summary>
    ''' Low Byte Of The Low Byte Of Starting Address In User Memory To Copy To Production Serial Port In Automated Code B
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ProductionCopyBStartingOffsetLow() As Byte
        Get
            Return 0
        End Get
    End Property

    Public Overrides Property Rotation(ByVal tapNo As UserMemory.Tap) As UserMemory.Rotation_Direction
        Get
            Select Case tapNo
                Case Tap.T0
                    ' Each tap keeps its direction in its own _nvDelFlg byte.
                    Return GetRotation(Me.ByteValueAt("_nvDelFlg0"))
                Case Tap.T1
                    Return GetRotation(Me.ByteValueAt("_nvDelFlg1"))
                Case Tap.T2
                    Return GetRotation(Me.ByteValueAt("_nvDelFlg2"))
                Case Else
                    Throw New ComponentModel.InvalidEnumArgumentException
            End Select
        End Get
        Set(ByVal Value As UserMemory.Rotation_Direction)
            Select Case tapNo
                Case Tap.T0
                    ' SetRotation receives the current byte, and its result replaces the whole
                    ' byte.
                    Me.ByteValueAt("_nvDelFlg0") = SetRotation(Me.ByteValueAt("_nvDelFlg0"), Value)
                Case Tap.T1
                    Me.ByteValueAt("_nvDelFlg1") = SetRotation(Me.ByteValueAt("_nvDelFlg1"), Value)
                Case Tap.T2
                    Me.ByteValueAt("_nvDelFlg2") = SetRotation(Me.ByteValueAt("_nvDelFlg2"), Value)
            End Select
        End Set
    End Property

    Public Overrides ReadOnly Property RptHorsepower() As String
        Get
            Select Case Me.Horsepower
                Case [HP].OneSixth
                    Return "1/6"
                Case Else
                    Return "???"
            End Select
        End Get
    End Property

    Protected Overrides Property Serial_Input_Mode() As Boolean
        Get
            ' Serial input mode is reported whenever bit 2 is set, whatever bits 0 and 1 hold.
            If Me.ByteValueAt("_nvFlg1") = (Me.ByteValueAt("_nvFlg1") Or &H4) Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value = True Then
                'clears the mode bits 0 to 2 of the ByteValueAt(Address("_nvFlg1"))
                Me.ByteValueAt("_nvFlg1") = CType(Me.ByteValueAt("_nvFlg1") And &HF8, Byte)
                'setting the serial input bit in the ByteValueAt(Address("_nvFlg1")):
                Me.ByteValueAt("_nvFlg1") = CType(Me.ByteValueAt("_nvFlg1") Or &H4, Byte)
            Else
                ' Only bit 2 is cleared.
                Me.ByteValueAt("_nvFlg1") = CType(Me.ByteValueAt("_nvFlg1") And &HFB, Byte)
            End If
        End Set
    End Property

    Public Overrides Function SpeedInByte(ByVal SpeedInRPM As Integer) As Short
        ' Stored speed is RPM times 22 divided by 2 to the power _nvSpdExp. For example, 1000 RPM
        ' with exponent 2 gives 22000 / 4 = 5500. CType to Int16 rounds to the nearest value and
        ' throws OverflowException above 32767, which happens at 1500 RPM with exponent 0 (33000).
        Return CType((SpeedInRPM * 22) / (2 ^ (ByteValueAt("_nvSpdExp"))), Int16)
    End Function

    Public Overrides Function SpeedInRPM(ByVal Speed As Short) As Integer
        ' This is the inverse of SpeedInByte. For example, 5500 with exponent 2 gives 5500 * 4 /
        ' 22 = 1000 RPM, rounded to the nearest integer.
        Return CType(((Speed * (2 ^ (ByteValueAt("_nvSpdExp")))) / 22), Integer)
    End Function

    Public Overrides Function TapActive(ByVal tapNo As Tap, Optional ByVal NumTaps As Integer = 0) As UserMemory.TapState
        ' Zero means "use the count derived from the stored speed bytes". A count n makes taps T0
        ' through T(n-1) active. Any count outside 1 to 3 reports every tap inactive.
        If NumTaps = 0 Then NumTaps = Me.Taps 'set to number of TAPs saved to memory.  
        If NumTaps < 0 Then 'Invalid number of TAPs.'
            Return TapState.inactive
        ElseIf NumTaps < 1 Or NumTaps > 3 Then 'Invalid number of TAPs.'
            Return TapState.inactive
        ElseIf NumTaps = 1 Then
            Select Case tapNo
                Case Tap.T0
                    Return TapState.active
                Case Else
                    Return TapState.inactive
            End Select
        ElseIf NumTaps = 2 Then
            Select Case tapNo
                Case Tap.T0, Tap.T1
                    Return TapState.active
                Case Else
                    Return TapState.inactive
            End Select
        ElseIf NumTaps = 3 Then
            Select Case tapNo
                Case Tap.T0, Tap.T1, Tap.T2
                    Return TapState.active
                Case Else
                    Return TapState.inactive
            End Select
        Else
            Return TapState.inactive
        End If

    End Function

    Public Overrides ReadOnly Property Taps() As Short
        Get

            ' Each speed byte is converted to Boolean, so any nonzero value counts. The count
            ' comes from the highest nonzero tap: a nonzero _nvSpd2 gives 3 even when _nvSpd1 is
            ' zero, and all zero gives 1.
            If Me.ByteValueAt("_nvSpd2") Then
                Return 3
            ElseIf Me.ByteValueAt("_nvSpd1") Then
                Return 2
            Else
                Return 1
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryBytesToReadWrite() As Short
        Get
            ' The user memory read and write covers 432 bytes starting at address 0 (high 0, low
            ' 0), which is addresses 0 to 431.
            Return 432
        End Get
    End Property

    ''' <summary>
    ''' Number of Bytes in User Memory Used for Storing Passmarks
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property UserMemoryPassMarksBytesToReadWrite() As Short
        Get
            Return 2
        End Get
    End Property
    ''' <summary>
    ''' High Byte Of The Low Byte Of Starting Address Of User Memory Range Used for Storing Passmarks
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property UserMemoryPassMarksStartingOffsetHigh() As Byte
        Get
            ' The passmark range starts at 256 plus the low byte.
            Return 1 'high byte
        End Get
    End Property
    ''' <summary>
    ''' High Byte Of The Low Byte Of Starting Address Of User Memory Range
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property UserMemoryStartingOffsetHigh() As Byte
        Get
            Return 0 'high byte
        End Get
    End Property
    ''' <summary>
    ''' Low Byte Of The Low Byte Of Starting Address Of User Memory Range
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property UserMemoryStartingOffsetLow() As Byte
        Get
            Return 0 'low byte
        End Get
    End Property

    Public Overrides ReadOnly Property RptTorque(ByVal tapNo As UserMemory.Tap) As String
        Get
            If Me.TapActive(tapNo) = TapState.active Then
                If Me.Demand(tapNo) Then
                    ' Demand is taken as a fraction of 255 and multiplied by the full output. For
                    ' example, demand 128 with a full output of 30 gives "15.06".
                    Return Format(CType(Me.Demand(tapNo) / 255, Single) * Me.GetFullOutput, "0.00")
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        End Get
    End Property

    Public Function DemandInTorqueUnits(ByVal Dmnd As Short) As Integer
        'if demand is given always working in base units
        'for SAMM DEMAND = TORQUE
        'full output for 1/6 HP is 30
        If Dmnd > 0 Then
            ' Byte demand is mapped onto a full output of 30. For example, 128 gives 15 and 255
            ' gives 29.88, which rounds to 30. Zero and negative values are returned unchanged.
            Return CType((Dmnd / 256) * 30, Integer) 'DmndFactor is 1 for SAMM (no vA1 scale on SAMM)
        Else
            Return Dmnd
        End If
    End Function

    Public Function DemandInTorqueUnits(ByVal Dmnd As Short, ByVal DmndFactor As Short) As Integer
        'SAMM DOES NOT USE Demand Factor
        Return Me.ProperDemand(Dmnd, DmndFactor)
    End Function

    Private Function ProperDemand(ByVal Dmnd As Short, ByVal DmndFactor As Short) As Integer
        'if demand is given always working in base units to scaling
        'include denominators
        If Dmnd > 0 Then
            ' Demand is scaled up by 256 and divided by the factor. For example, 10 with factor 1
            ' gives 2560. A factor of 0 divides to infinity, and the conversion to Integer then
            ' throws OverflowException.
            Return CType(((Dmnd * 256) / DmndFactor), Integer)
        Else
            Return Dmnd
        End If
    End Function

    Public Function TorqueInByte(ByVal Dmnd As Double) As Short
        ' Torque is mapped onto 0 to 255 over a full scale of 30. For example, 15 gives 127.5,
        ' which rounds to even as 128. Inputs above 30 give results above 255, because nothing
        ' clamps them here.
        Return CType((Dmnd / 30) * 255, Short)
    End Function

    Public Function DemandInByte(ByVal Dmnd As Integer, ByVal DmndFactor As Short) As Short
        'SAMM does not DEMAND a DEMAND FACTOR. Factor will always be 1 though. 
        Return CType((Dmnd * DmndFactor) / 256, Int16)
    End Function

    Public Function DemandInPowerUnits(ByVal Dmnd As Short) As Integer
        'if demand is given always working in base units
        'need to determine full output for given HP
        If Dmnd > 0 Then
            ' Byte demand is mapped onto a full power of 135. For example, 128 gives 67.5, which
            ' rounds to 68. Zero and negative values are returned unchanged.
            Return CType((Dmnd / 256) * 135, Integer) 'DmndFactor is 1 for SAMM
        Else
            Return Dmnd
        End If
    End Function

    Public Function DemandInPowerUnits(ByVal Dmnd As Short, ByVal DmndFactor As Short) As Integer
        'SAMM DOES NOT USE DEMAND FACTOR.
        Return Me.ProperDemand(Dmnd, DmndFactor)
    End Function

    Public Function PowerInByte(ByVal Dmnd As Double) As Short
        ' Power is mapped onto 0 to 255 over a full scale of 135. For example, 67.5 gives 127.5,
        ' which rounds to 128.
        Return CType((Dmnd / 135) * 255, Short)
    End Function

    Public Function PowerInByte(ByVal Dmnd As Integer, ByVal DmndFactor As Short) As Short
        'SAMM does not DEMAND a DEMAND factor. Factor will always be 1 though. 
        Return Me.DemandInByte(Dmnd, DmndFactor)
    End Function

    Public Property SpeedRange() As Speed_Range
        Get
            Return Me.GetSpeedRange
        End Get
        Set(ByVal value As Speed_Range)
            Me.SetSpeedRange(value)
        End Set
    End Property

    Public Property NumPoles() As Short
        Get
            Return CType(Me.ByteValueAt("_nvPoles"), Int16)
        End Get
        Set(ByVal Value As Short)
            ' Poles are stored in a single byte, so only 0 to 255 is accepted.
            If value < 0 Or value > &HFF Then Throw New ECM_Toolbox_Exception_Lib.UserMemoryException("Number of Poles value out of range.")
            Me.ByteValueAt("_nvPoles") = CType(value, Byte)
        End Set
        
    End Property
    ''' <summary>
    ''' The number of the hall effect sensor output pulses that the motor
    ''' generated in one revolution using the defined number of winding poles.
    ''' </summary>
    ''' <value>Value Samm can hold in Eeprom byte</value>
    ''' <returns>Number of Pulses</returns>
    ''' <remarks></remarks>
    Public Property NumPulses() As Short
        Get
            Return CType(Me.ByteValueAt("_nvN_Pulses"), Int16)
        End Get
        Set(ByVal Value As Short)
            ' Pulses are stored in a single byte, so only 0 to 255 is accepted.
            If Value < 0 Or Value > &HFF Then Throw New ECM_Toolbox_Exception_Lib.UserMemoryException("Number of Pulses value out of range.")
            Me.ByteValueAt("_nvN_Pulses") = CType(Value, Byte)
        End Set
    End Property

    Public Property FeedbackConstant(ByVal Constant As UserMemory.FeedbackConstantLetter) As Short
        Get
            Select Case Constant
                Case FeedbackConstantLetter.Kp
                    Return CType(Me.ByteValueAt("_nvFbkKp"), Int16)
                Case FeedbackConstantLetter.Kd
                    Return CType(Me.ByteValueAt("_nvFbkKd"), Int16)
                Case FeedbackConstantLetter.Ki
                    Return CType(Me.ByteValueAt("_nvFbkKi"), Int16)
                Case Else
                    Throw New ComponentModel.InvalidEnumArgumentException
            End Select
        End Get
        Set(ByVal Value As Short)
            ' Each gain is stored in a single byte, so only 0 to 255 is accepted.
            If Value < 0 Or Value > &HFF Then Throw New ECM_Toolbox_Exception_Lib.UserMemoryException("Demand value out of range.")
            Select Case Constant
                Case FeedbackConstantLetter.Kp
                    Me.ByteValueAt("_nvFbkKp") = CType(Value, Byte)
                Case FeedbackConstantLetter.Kd
                    Me.ByteValueAt("_nvFbkKd") = CType(Value, Byte)
                Case FeedbackConstantLetter.Ki
                    Me.ByteValueAt("_nvFbkKi") = CType(Value, Byte)
            End Select
        End Set
    End Property
    ''' <summary>
    ''' The Synchronous Constants A1, A2, A3 And A4 are used for "Synchronous" Speed Calculations. Both A And B Constants
    ''' are approximately the same value. Any variations can cause the measured speed to be inaccurate and vice versa.
    ''' Each value is limited to 14 bits (2 exponent, 12 value).
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Synchronous Speed Calculation Constants</remarks>
    Public Property DemandConstant_Power(ByVal Constant As UserMemory.ConstantLetter) As Integer
        Get
            ' A1 to A4 are 16-bit little-endian words, read and written through
            ' CorrectWordValueAt.
            Select Case Constant
                Case ConstantLetter.A1
                    Return CorrectWordValueAt("_nvA1")
                Case ConstantLetter.A2
                    Return CorrectWordValueAt("_nvA2")
                Case ConstantLetter.A3
                    Return CorrectWordValueAt("_nvA3")
                Case ConstantLetter.A4
                    Return CorrectWordValueAt("_nvA4")
                Case Else
                    Throw New ComponentModel.InvalidEnumArgumentException
            End Select
        End Get

        Set(ByVal Value As Integer)
            Select Case Constant
                Case ConstantLetter.A1
                    Me.CorrectWordValueAt("_nvA1") = Value
                Case ConstantLetter.A2
                    Me.CorrectWordValueAt("_nvA2") = Value
                Case ConstantLetter.A3
                    Me.CorrectWordValueAt("_nvA3") = Value
                Case ConstantLetter.A4
                    Me.CorrectWordValueAt("_nvA4") = Value
                Case Else
                    Throw New ComponentModel.InvalidEnumArgumentException
            End Select
        End Set
    End Property
    ''' <summary>
    ''' The Synchronous Constants A1, A2, A3 And A4 are used for "Synchronous" Speed Calculations. Both A And B Constants
    ''' are approximately the same value. Any variations can cause the measured speed to be inaccurate and vice versa.
    ''' Each value is limited to 14 bits (2 exponent, 12 value).
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Synchronous Speed Calculation Constants</remarks>
    Private Property CorrectWordValueAt(ByVal m_addr As Short) As Integer
        Get
            'If passed in address is less than zero or
            'the passed in address is greater than the length of the
            'mock EE array minus one
            If m_addr < 0 Or m_addr > Me.m_vEE.GetUpperBound(0) - 1 Then
                Throw New ECM_Toolbox_Exception_Lib.UserMemoryException(String.Format("Address {0} out of User Memory Address Range", m_addr.ToString))
            End If
            'Create a value that is shifted left 1 byte from the high byte of
            'stored data added to the low byte of the stored data
            Return (Convert.ToInt32(Me.m_vEE(m_addr + 1)) << 8) + (Convert.ToInt32(Me.m_vEE(m_addr)))
        End Get
        Set(ByVal Value As Integer)
            'shift the value shift right one byte
            'mask the value to the lower eight bits
            'write as a byte to the nakedData vector.
            'If passed in address is less than zero or
            'the passed in address is greater than the length of the
            'mock EE array minus one
            If m_addr < 0 Or m_addr > Me.m_vEE.GetUpperBound(0) - 1 Then
                Throw New ECM_Toolbox_Exception_Lib.UserMemoryException(String.Format("Address {0} out of User Memory Address Range", m_addr.ToString))
            End If
            ' Only bits 8 to 15 reach the high byte and bits 0 to 7 the low byte, so anything
            ' above 16 bits is dropped. For example, 70000 (0x11170) is stored as 0x1170, and -1
            ' is stored as FF FF and reads back as 65535.
            Me.ByteValueAt(CType(m_addr + 1, UInt16)) = CType(((Value >> 8) And &HFF), Byte)
            Me.ByteValueAt(CType(m_addr, UInt16)) = CType(Value And &HFF, Byte)

            ' The word event is raised only after both bytes are written, so handlers see the
            ' complete new value. It carries the address of the low byte.
            RaiseEvent MemoryChanged(New MemoryChangeInfo(m_addr, MemoryChangeInfo.mem_type.word_data))

        End Set
    End Property
    ''' <summary>
    ''' The Synchronous Constants A1, A2, A3 And A4 are used For "Synchronous" Speed calculations. Both A And B constants
    ''' are approximately the same value. Any variations can cause the measured speed to be inaccurate and vice versa.
    ''' Each value is limited to 14 bits (2 exponent, 12 value).
    ''' </summary>
    ''' <param name="paramNameStr"></param>
    ''' <value>Synchronous Speed Calculation Constants</value>
    ''' <returns>Synchronous speed constant used to calculate speed</returns>
    ''' <remarks></remarks>

    Public Property CorrectWordValueAt(ByVal paramNameStr As String) As Integer
        Get
            ' The name is resolved to an address through the base map. The bounds check in the
            ' Short overload then applies to that address.
            Return Me.CorrectWordValueAt(MyBase.Map(paramNameStr))
        End Get
        Set(ByVal Value As Integer)
            Me.CorrectWordValueAt(MyBase.Map(paramNameStr)) = Value
        End Set
    End Property

    ''' <summary>
    ''' set each bit in the user memory passmark byte to indicate which test have passed
    ''' inspects the specific test conditions and sets or clears each bit accordingly
    ''' MUST be called after the starting or passmark condition fo the specific test has been set (true or false)
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DeterminePassMarks()

        ' The byte is zeroed first, so the result is exactly the OR of the eight bits. Bit 0 of
        ' each test word sets one bit: _NFBurnin=bit0, _NPCTInitial=1, _NFCTHipot=2,
        ' _NPMTinitial=3, _NPMTPostBI=4, _NPCustInitial=5, _NPBurnin=6, _NFMTHipot=7. For example,
        ' burn-in and hipot passes give 1 + 4 = 5.
        Try
            'the two passmark bytes in the user memory are specific to the test conditions
            'for the eight fault masks and eight passmarks.  zero out these bytes for starters
            Me.ByteValueAt("_nvPassmarksNew") = 0
            'set the bit if the bburnin test is a pass
            Me.ByteValueAt("_nvPassmarksNew") = CType(Me.ByteValueAt("_nvPassmarksNew") Or (Me.WordValueAt("_NFBurnin") And &H1) * 1.0, Byte)
            'set the bit if the initial current test is a pass
            Me.ByteValueAt("_nvPassmarksNew") = CType(Me.ByteValueAt("_nvPassmarksNew") Or (Me.WordValueAt("_NPCTInitial") And &H1) * 2.0, Byte)
            'set the bit if the hipot test is a pass
            Me.ByteValueAt("_nvPassmarksNew") = CType(Me.ByteValueAt("_nvPassmarksNew") Or (Me.WordValueAt("_NFCTHipot") And &H1) * 4.0, Byte)
            'set the bit if the initial motor test is a pass
            Me.ByteValueAt("_nvPassmarksNew") = CType(Me.ByteValueAt("_nvPassmarksNew") Or (Me.WordValueAt("_NPMTinitial") And &H1) * 8.0, Byte)
            'set the bit if the post burnin motor test is a pass
            Me.ByteValueAt("_nvPassmarksNew") = CType(Me.ByteValueAt("_nvPassmarksNew") Or (Me.WordValueAt("_NPMTPostBI") And &H1) * 16.0, Byte)
            'set the bit if the customer inuitial test is a pass
            Me.ByteValueAt("_nvPassmarksNew") = CType(Me.ByteValueAt("_nvPassmarksNew") Or (Me.WordValueAt("_NPCustInitial") And &H1) * 32.0, Byte)
            'set the bit if the burnin test is a complete pass
            Me.ByteValueAt("_nvPassmarksNew") = CType(Me.ByteValueAt("_nvPassmarksNew") Or (Me.WordValueAt("_NPBurnin") And &H1) * 64.0, Byte)
            'set the bit if the hipot test is a pass
            Me.ByteValueAt("_nvPassmarksNew") = CType(Me.ByteValueAt("_nvPassmarksNew") Or (Me.WordValueAt("_NFMTHipot") And &H1) * 128.0, Byte)

        Catch ex As Exception
            ' If a lookup fails partway, the passmark byte keeps the bits set before the failure.
            ' The original exception is kept as the inner exception.
            Throw New ECM_Toolbox_Exception_Lib.UserMemoryException("Unable to determine new PassMarks.", ex)
        End Try

    End Sub
    Public Overrides ReadOnly Property RptDirOfRotation(ByVal tapNo As UserMemory.Tap) As String
        Get
            ' TapState is tested as a Boolean here, so any nonzero value counts as active.
            If TapActive(tapNo) Then

                Select Case Me.Rotation(tapNo)

                    Case Rotation_Direction.CW
                        Return "CW"
                    Case Rotation_Direction.CCW
                        Return "CCW"
                    Case Else
                        ' An unrecognised direction gives Nothing, while an inactive tap gives an
                        ' empty string.
                        Return Nothing

                End Select
            Else
                Return ""
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property RptPctFullOutput(ByVal tapNo As UserMemory.Tap) As String
        Get
            If TapActive(tapNo) = TapState.active Then
                If Me.Demand(tapNo) Then
                    ' Demand is shown as a percentage of 255. For example, 128 gives "50.20".
                    Return Format(Me.Demand(tapNo) / &HFF * 100.0, "0.00")
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        End Get
    End Property
    ''' <summary>
    ''' Get the output mode defined in the user memory EE 
    ''' according to the control codes
    ''' </summary>
    ''' <returns>Output_OFF | Output_Tach | Output_Hall</returns>
    ''' <remarks></remarks>
    Private Function GetOutputMode() As UserMemory.Output_Mode
        'this value is stored in bits 0 to 2 of Flag byte 3 for the SAMM
        '011 = Output_Tach
        '101 = Output_Hall
        '000 = Output_OFF
        Select Case Me.ByteValueAt("_nvFlg3") And &H7
            Case 0
                Return Output_Mode.Output_OFF
            Case 3
                Return Output_Mode.Output_Tach
            Case 5
                Return Output_Mode.Output_Hall
            ' Codes 1, 2, 4, 6 and 7 in bits 0 to 2 throw here, so reading OutputState fails for
            ' any such byte.
            Case Else
                Throw New ComponentModel.InvalidEnumArgumentException
        End Select

    End Function
    ''' <summary>
    ''' Set the output mode based on the control codes
    ''' </summary>
    ''' <param name="mode">Output_Tach | Output_Hall | Output_OFF</param>
    ''' <remarks></remarks>
    Private Sub SetOutputMode(ByVal mode As UserMemory.Output_Mode)
        'Output mode is stored in the lower 3 bits of Flag byte 3.

        'To turn off just the 0,1,2 bits in the Flag byte 3.
        Me.ByteValueAt("_nvFlg3") = CType(Me.ByteValueAt("_nvFlg3") And 248, Byte)

        ' Bits 0 to 2 are already clear at this point, and bits 3 to 7 are kept. For example, 0xA6
        ' set to Hall becomes 0xA0 Or 5 = 0xA5. An unrecognised mode throws after the clear, so
        ' the stored mode then reads as Output_OFF.
        Select Case mode
            Case Output_Mode.Output_Tach
                Me.ByteValueAt("_nvFlg3") = CType(Me.ByteValueAt("_nvFlg3") Or 3, Byte)
            Case Output_Mode.Output_Hall
                Me.ByteValueAt("_nvFlg3") = CType(Me.ByteValueAt("_nvFlg3") Or 5, Byte)
            Case Output_Mode.Output_OFF
                Me.ByteValueAt("_nvFlg3") = CType(Me.ByteValueAt("_nvFlg3") And 248, Byte)
            Case Else
                Throw New ComponentModel.InvalidEnumArgumentException
        End Select
    End Sub

    Private Function GetSpeedRange() As Speed_Range
        ' Only bit 5 decides the range. If clearing it leaves the byte unchanged, the bit was
        ' already 0.
        If Me.ByteValueAt("_nvMFlg1") = UserMemory.ClearBit(Me.ByteValueAt("_nvMFlg1"), 5) Then
            Return Speed_Range.Low 'Bit 5 = 0,   low range
        Else
            Return Speed_Range.High 'Bit 5 = 1,   high range
        End If
    End Function

    Private Sub SetSpeedRange(ByVal Range As Speed_Range)
        Select Case Range
            Case Speed_Range.Low
                Me.ByteValueAt("_nvMFlg1") = UserMemory.ClearBit(Me.ByteValueAt("_nvMFlg1"), 5)  'low range
            Case Speed_Range.High
                Me.ByteValueAt("_nvMFlg1") = UserMemory.SetBit(Me.ByteValueAt("_nvMFlg1"), 5)  'high range
        End Select
    End Sub
End Class
