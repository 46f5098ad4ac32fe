' Maps the ECM_CR142_ICE layout of an inherited byte image onto typed settings, reading and
' writing named locations through ByteValueAt and masking single bits so that other flags in the
' same byte keep their values. The constructor zeroes the byte array by hand, installs the
' product's memory map, loads defaults and assigns one fresh GUID while GUID updates are held off.
' Per-tap settings (demand, rotation, slew) share one tap-to-location mapping: T0–T2 use suffixes
' 0–2 and T3–T8 use suffixes 6–11. Conversion between stored speed bytes and RPM depends on the
' speed-range bit of _nvMFlg1, and UpdateSpeedRange rescales every stored demand when that range
' flips. Tap counts and active-tap answers depend on the expected program voltage text and on
' ProgramExpectedInputVoltage.
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports ECM_Toolbox_Exception_Lib

Partial Public Class UserMemoryCR142ICE
    Inherits UserMemory


#Region "VARIABLE COLLECTIONS"

#End Region

#Region "NEW SUBROUTINES"
    ''' <summary>
    ''' Path goes only to the MemoryMap, and the base constructor gets an empty string. The order
    ''' matters: GUID updates are switched off first, the array is zeroed, the map is built before
    ''' InitDefaults runs, and the GUID is replaced once near the end.
    ''' </summary>
    Public Sub New(Optional Path As String = "")
        MyBase.New("")


        ' Kept False for the whole constructor so that the initial writes below do not refresh the
        ' GUID one by one.
        blnAllowGUIDUpdate = False

        With Me

            'Clear EE array
            'If you call ClearEEArray the blnAllowGUIDUpdate flag in thesystem memory will be set to true
            'and the GUID will update
            'We don't want that here because of the constructor. We will initialize the array manually and get a new
            'GUID at the end of initialization.
            For i As Integer = MyBase.m_vEE.GetLowerBound(0) To MyBase.m_vEE.GetUpperBound(0)
                ' The loop runs over the array's own bounds, so it stays correct whatever size the
                ' base class allocated.
                MyBase.m_vEE(i) = CByte(0)
            Next

            'CR143 ee MAP.
            .Map = New MemoryMap(ProductTypes.ECM_CR142_ICE, Path)
            ' Runs after Map is assigned, so the defaults are written against this product's
            ' layout.
            .InitDefaults()
            ' Assigned while blnAllowGUIDUpdate is still False, so this is the only GUID the new
            ' image starts with.
            MyBase.GUID_ee = Guid.NewGuid()

            ' Starting program voltage text. DisplayExpectedVoltage compares against the exact
            ' string "230v", so the lowercase unit must match there.
            .m_PgmVolts = "230v"
            ' The secondary memory is created for the same product type that MotorProductType
            ' reports, with a full read.
            .m_secondaryUserMemory = NewSecondaryMemory(UserMemory.ProductTypes.ECM_CR142_ICE, SyvaRa.SecondaryUserMemory.ReadType.Full)
            .m_archiveInfo = New ECM_Archive_Info
            ' The Low level chosen here sends TapActive and Taps down their Low branches until a
            ' caller changes it.
            .ProgramExpectedInputVoltage = Ctl_Voltage_Level.Low
        End With

        ' Restored last, once the fresh GUID is in place.
        blnAllowGUIDUpdate = True

    End Sub

#End Region


#Region "CR143 VARIABLE CONTROL VALUES"
    ''' <summary>
    ''' Bits 3 and 4 of _nvFlg1 form a pair. Turning CFM on clears both with &amp;HE7 and then sets
    ''' bit 3, so it can never coexist with speed mode's bit 4. Example: _nvFlg1 = &amp;H17 set True
    ''' gives (&amp;H17 And &amp;HE7) = &amp;H07, then Or &amp;H8 = &amp;H0F. Turning it off clears
    ''' only bit 3 and leaves bit 4 alone.
    ''' </summary>
    Public Overrides Property Constant_CFM_Mode As Boolean
        '   ----------------------------------------------------------------------------
        '   PURPOSE: Set Constant_CFM_Mode
        '   INPUTS: ON/OFF Constant_CFM_Modee 5A 7.5A
        '   RETURNS: None 
        '            Call from 
        '   ///////////////////////////////////////////////////////////////////////////
        Get
            ' The getter reads the inherited RegMode instead of testing bit 3 itself, so its
            ' answer follows however RegMode decodes these bits.
            Return (RegMode = RegulationMode.CFM)
        End Get
        Set(value As Boolean)
            If Constant_CFM_Mode_Allowed Then
                If value Then
                    ByteValueAt("_nvFlg1") = CByte((ByteValueAt("_nvFlg1") And &HE7) Or &H8)
                Else
                    ByteValueAt("_nvFlg1") = CByte((ByteValueAt("_nvFlg1") And &HF7))
                End If

            Else
                ' When CFM is not allowed, any write ends with bit 3 cleared, even a write of
                ' True.
                ByteValueAt("_nvFlg1") = CByte((ByteValueAt("_nvFlg1") And &HF7))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Mirrors Constant_CFM_Mode, using bit 4 (&amp;H10). Enabling clears bits 3 and 4 before
    ''' setting bit 4. Example: &amp;H0F set True gives (&amp;H0F And &amp;HE7) = &amp;H07, then Or
    ''' &amp;H10 = &amp;H17. Disabling, or any write while the mode is not allowed, clears only bit
    ''' 4 with &amp;HEF.
    ''' </summary>
    Public Overrides Property Constant_Speed_Mode As Boolean
        '   ----------------------------------------------------------------------------
        '   PURPOSE: Set Constant_Speed_Mode
        '   INPUTS: ON/OFF Constant_Speed_Modedle 5A 7.5A
        '   RETURNS: None 
        '            Call from 
        '   ///////////////////////////////////////////////////////////////////////////
        Get
            Return (RegMode = RegulationMode.SPEED)
        End Get
        Set(value As Boolean)
            If Constant_Speed_Mode_Allowed Then
                If value Then
                    ByteValueAt("_nvFlg1") = CByte((ByteValueAt("_nvFlg1") And &HE7) Or &H10)
                Else
                    ByteValueAt("_nvFlg1") = CByte((ByteValueAt("_nvFlg1") And &HEF))
                End If
            Else
                ByteValueAt("_nvFlg1") = CByte((ByteValueAt("_nvFlg1") And &HEF))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Values are raw stored bytes, not RPM; SpeedInRPM converts them. The tap map skips suffixes
    ''' 3–5, so T3 reads _nvSpd6 and T8 reads _nvSpd11. Rotation, SlewOn and SlewOff use the same
    ''' mapping.
    ''' </summary>
    Public Overrides Property Demand(tapNo As Tap) As Short
        '   ----------------------------------------------------------------------------
        '   PURPOSE: Returns the Demand setting for the given tapNo as short
        '   INPUTS: 
        '   RETURNS: None 
        '            Call from 
        '   ///////////////////////////////////////////////////////////////////////////
        Get

            Select Case tapNo

                Case Tap.T0
                    ' Convert.ToInt16 widens the stored byte, so every result lies in 0–255.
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
                    ' An unlisted tap throws in the getter.
                    Throw New InvalidEnumArgumentException
            End Select

        End Get
        Set(value As Short)
            ' The range is checked before CByte, so out-of-range input raises UserMemoryException
            ' instead of an overflow. An unlisted tap in the setter writes nothing and raises no
            ' error.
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
    ''' Returns a fixed figure for each horsepower rating. Ratings not listed here, including
    ''' OneFifth, which RptHorsepower does list, give 0.
    ''' </summary>
    Public Overrides Function GetFullOutputTorque() As Double
        Select Case Horsepower
            Case HP.One
                Return 80
            Case HP.OneHalf
                Return 40
            Case HP.ThreeQuarter
                Return 60
            Case HP.OneThird
                Return 27
            Case Else
                Return 0
        End Select
    End Function

#End Region

#Region "CR142-ICE variables"

    ''' <summary>
    ''' The same constant the constructor passes to MemoryMap and NewSecondaryMemory.
    ''' </summary>
    Public Overrides ReadOnly Property MotorProductType() As ProductTypes
        '   ----------------------------------------------------------------------------
        '   PURPOSE: Gets the ECM product type
        '   INPUTS: None
        '   RETURNS: MotorProductType
        '            Call from LanguageSpecific code
        '   ///////////////////////////////////////////////////////////////////////////
        Get
            Return UserMemory.ProductTypes.ECM_CR142_ICE
        End Get

    End Property

    ''' <summary>
    ''' For the Low level, two bits of _nvFeatureSet2 decide the result, and bit &amp;H4 is tested
    ''' before bit &amp;H8. Example: &amp;H0C gives 0, &amp;H08 gives 1, and neither bit gives 3.
    ''' Any other level returns 5 without reading memory.
    ''' </summary>
    Public Overrides Function NumTapsAllowed(appInputVoltage As Ctl_Voltage_Level) As Short
        '   ----------------------------------------------------------------------------
        '   PURPOSE: Gets The number of Taps value
        '   INPUTS: none
        '   RETURNS: Numtaps value
        '            Call from 
        '   ///////////////////////////////////////////////////////////////////////////
        If appInputVoltage = Ctl_Voltage_Level.Low Then
            Dim mode460 As Boolean = (MyBase.ByteValueAt("_nvFeatureSet2") And &H4) > 0
            Dim mode265 As Boolean = (MyBase.ByteValueAt("_nvFeatureSet2") And &H8) > 0

            If mode460 Then
                'No taps allowed
                Return 0
            ElseIf mode265 Then
                'Two tap feature
                Return 1
            Else
                Return 3
            End If
        Else
            Return 5
        End If
    End Function

    ''' <summary>
    ''' The getter tests the flags in priority order: Autoswitch, PWM, Discrete, then Serial. TSTAT
    ''' is both the Discrete result and the fallback when no flag is set.
    ''' </summary>
    Public Overrides Property OpMode As OperatingMode
        '   ----------------------------------------------------------------------------
        '   PURPOSE: Gets and Sets the Operating Mode
        '   INPUTS: None
        '   RETURNS: OpMode
        '            Call from 
        '   ///////////////////////////////////////////////////////////////////////////
        Get
            '* Returns the selected operating mode
            If Autoswitch_Mode Then
                Return OperatingMode.AUTOSWITCH
            ElseIf PWM_Mode Then
                Return OperatingMode.PWM
            ElseIf Discrete_Mode Then
                Return OperatingMode.TSTAT
            ElseIf Serial_Input_Mode Then
                Return OperatingMode.SERIAL
            Else
                Return OperatingMode.TSTAT
            End If
        End Get
        Set(value As OperatingMode)
            'Set the selected operating mode
            Select Case value
                ' The setter only sets the chosen flag. PWM_Mode and Serial_Input_Mode clear bits
                ' 0–2 of _nvFlg1 before setting their own bit, so choosing either one replaces the
                ' earlier mode bits in that byte.
                Case OperatingMode.PWM
                    PWM_Mode = True
                Case OperatingMode.TSTAT
                    Discrete_Mode = True
                Case OperatingMode.AUTOSWITCH
                    Autoswitch_Mode = True
                Case OperatingMode.SERIAL
                    Serial_Input_Mode = True
                Case Else
                    ' Unlisted modes throw with the value's name as the message.
                    Throw New InvalidEnumArgumentException(value.ToString)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Stored in bits 0–1 of _nvFlg3 through GetOutputMode and SetOutputMode.
    ''' </summary>
    Public Overrides Property OutputState() As Output_Mode
        '   ----------------------------------------------------------------------------
        '   PURPOSE: Gets and Sets The Output State
        '   INPUTS: O/P State
        '   RETURNS: True if correct USER MODE was programs
        '            Call from OptionsUserMemory
        '   ///////////////////////////////////////////////////////////////////////////
        Get
            Return GetOutputMode()
        End Get
        Set(value As Output_Mode)
            SetOutputMode(value)
        End Set
    End Property

    ''' <summary>
    ''' Copy A block: 13 bytes. The High/Low pair below must agree with this Short: 0*256 + 13 = 13.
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

    ''' <summary>
    ''' Copy A starting offset, built from high and low bytes: 0*256 + 212 = 212.
    ''' </summary>
    Public Overrides ReadOnly Property ProductionCopyAStartingOffsetHigh() As Byte
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyAStartingOffsetLow() As Byte
        Get
            Return 212
        End Get
    End Property

    ''' <summary>
    ''' Copy B block: 6 bytes. The High/Low pair agrees with it: 0*256 + 6 = 6.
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

    ''' <summary>
    ''' Copy B starting offset: 1*256 + 0 = 256.
    ''' </summary>
    Public Overrides ReadOnly Property ProductionCopyBStartingOffsetHigh() As Byte
        Get
            Return 1
        End Get
    End Property

    Public Overrides ReadOnly Property ProductionCopyBStartingOffsetLow() As Byte
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' The getter decodes the direction from the tap's _nvDelFlg byte with GetRotation. An unlisted
    ''' tap throws.
    ''' </summary>
    Public Overrides Property Rotation(tapNo As Tap) As Rotation_Direction
        '   ----------------------------------------------------------------------------
        '   PURPOSE: Gets and Sets the Rotation Direction
        '   INPUTS: tapNumber
        '   RETURNS: Rotation_Direction
        '            Call from 
        '   ///////////////////////////////////////////////////////////////////////////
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
                    Throw New InvalidEnumArgumentException
            End Select
        End Get
        Set(value As Rotation_Direction)
            ' For T0 and T1, the same direction is also written into the shared _nvVspFlgs byte,
            ' so whichever of those two taps was set last decides it. The other taps change only
            ' their own byte, and an unlisted tap writes nothing.
            Select Case tapNo
                Case Tap.T0
                    ByteValueAt("_nvDelFlg0") = SetRotation(ByteValueAt("_nvDelFlg0"), value)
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

    ''' <summary>
    ''' An unlisted rating reports "???".
    ''' </summary>
    Public Overrides ReadOnly Property RptHorsepower() As String
        '   ----------------------------------------------------------------------------
        '   PURPOSE: Gets/returns the HP value as advertised in the PDS
        '   INPUTS: 
        '   RETURNS: HP as string
        '   ///////////////////////////////////////////////////////////////////////////
        Get
            ' OneFifth has a text here but falls to 0 in GetFullOutputTorque.
            Select Case Horsepower
                Case HP.One
                    Return "1"
                Case HP.ThreeQuarter
                    Return "3/4"
                Case HP.OneHalf
                    Return "1/2"
                Case HP.OneThird
                    Return "1/3"
                Case HP.OneFifth
                    Return "1/5"
                Case Else
                    Return "???"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Bit 2 of _nvFlg1 is one of the mode bits that PWM_Mode and this property share within bits
    ''' 0–2.
    ''' </summary>
    Protected Overrides Property Serial_Input_Mode() As Boolean
        '   ----------------------------------------------------------------------------
        '   PURPOSE: Sets/Gets the Serial_Input_Mode bit
        '   INPUTS: None
        '   RETURNS: None
        '            Call from 
        '   ///////////////////////////////////////////////////////////////////////////
        Get

            ' This tests bit 2 by checking that OR-ing &H4 leaves the byte unchanged. Example:
            ' &H05 Or &H4 = &H05, so True; &H01 Or &H4 = &H05, which differs from &H01, so False.
            ' Unlike PWM_Mode, the other mode bits are not checked.
            Return ((MyBase.ByteValueAt("_nvFlg1") = (MyBase.ByteValueAt("_nvFlg1") Or &H4)))
        End Get
        Set(value As Boolean)
            If value Then
                ' Enabling takes two writes: bits 0–2 are cleared first, then bit 2 is set, so no
                ' earlier mode bit survives. Disabling clears only bit 2 (&HFB).
                MyBase.ByteValueAt("_nvFlg1") = CByte(MyBase.ByteValueAt("_nvFlg1") And &HF8)
                MyBase.ByteValueAt("_nvFlg1") = CByte(MyBase.ByteValueAt("_nvFlg1") Or &H4)
            Else
                MyBase.ByteValueAt("_nvFlg1") = CByte(MyBase.ByteValueAt("_nvFlg1") And &HFB)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Uses the low nibble of the tap's _nvSr byte; SlewOn keeps the high nibble of the same byte.
    ''' An unlisted tap throws in the getter.
    ''' </summary>
    Public Overrides Property SlewOff(tapNo As Tap) As Slew_Rate
        '   ----------------------------------------------------------------------------
        '   PURPOSE: Gets and Sets the Slew_Rate
        '   INPUTS: tapNumber and Slew Rate Value
        '   RETURNS: Slew_Rate
        '            Call from 
        '   ///////////////////////////////////////////////////////////////////////////
        Get
            Select Case tapNo
                Case Tap.T0
                    Return UserMemory.GetSlewRate(MyBase.ByteValueAt("_nvSr0") And &HF)
                Case Tap.T1
                    Return UserMemory.GetSlewRate(MyBase.ByteValueAt("_nvSr1") And &HF)
                Case Tap.T2
                    Return UserMemory.GetSlewRate(MyBase.ByteValueAt("_nvSr2") And &HF)
                Case Tap.T3
                    Return UserMemory.GetSlewRate(MyBase.ByteValueAt("_nvSr6") And &HF)
                Case Tap.T4
                    Return UserMemory.GetSlewRate(MyBase.ByteValueAt("_nvSr7") And &HF)
                Case Tap.T5
                    Return UserMemory.GetSlewRate(MyBase.ByteValueAt("_nvSr8") And &HF)
                Case Tap.T6
                    Return UserMemory.GetSlewRate(MyBase.ByteValueAt("_nvSr9") And &HF)
                Case Tap.T7
                    Return UserMemory.GetSlewRate(MyBase.ByteValueAt("_nvSr10") And &HF)
                Case Tap.T8
                    Return UserMemory.GetSlewRate(MyBase.ByteValueAt("_nvSr11") And &HF)
                Case Else
                    Throw New InvalidEnumArgumentException
            End Select
        End Get
        Set(value As Slew_Rate)
            ' Values above 15 do not fit the 4-bit field and are rejected before any byte is
            ' touched.
            If (Convert.ToByte(value) < 0) Or (Convert.ToByte(value) > 15) Then
                Throw New UserMemoryException("Slew Down(Off) value out of range.")
            Else
                ' And &HF keeps s inside the low nibble, and And &HF0 below keeps the existing
                ' SlewOn nibble. Example: value 5 with _nvSr0 = &H3A gives 5 Or &H30 = &H35.
                Dim s As Byte = CByte(Convert.ToByte(value) And &HF)

                Select Case tapNo
                    Case Tap.T0
                        MyBase.ByteValueAt("_nvSr0") = CByte((s Or (MyBase.ByteValueAt("_nvSr0") And &HF0)))
                    Case Tap.T1
                        MyBase.ByteValueAt("_nvSr1") = CByte((s Or (MyBase.ByteValueAt("_nvSr1") And &HF0)))
                    Case Tap.T2
                        MyBase.ByteValueAt("_nvSr2") = CByte((s Or (MyBase.ByteValueAt("_nvSr2") And &HF0)))
                    Case Tap.T3
                        MyBase.ByteValueAt("_nvSr6") = CByte((s Or (MyBase.ByteValueAt("_nvSr6") And &HF0)))
                    Case Tap.T4
                        MyBase.ByteValueAt("_nvSr7") = CByte((s Or (MyBase.ByteValueAt("_nvSr7") And &HF0)))
                    Case Tap.T5
                        MyBase.ByteValueAt("_nvSr8") = CByte((s Or (MyBase.ByteValueAt("_nvSr8") And &HF0)))
                    Case Tap.T6
                        MyBase.ByteValueAt("_nvSr9") = CByte((s Or (MyBase.ByteValueAt("_nvSr9") And &HF0)))
                    Case Tap.T7
                        MyBase.ByteValueAt("_nvSr10") = CByte((s Or (MyBase.ByteValueAt("_nvSr10") And &HF0)))
                    Case Tap.T8
                        MyBase.ByteValueAt("_nvSr11") = CByte((s Or (MyBase.ByteValueAt("_nvSr11") And &HF0)))
                    Case Else
                End Select
            End If
        End Set
    End Property

    ''' <summary>
    ''' Uses the high nibble of the tap's _nvSr byte, next to SlewOff's low nibble. An unlisted tap
    ''' throws in the getter and is ignored by the setter.
    ''' </summary>
    Public Overrides Property SlewOn(tapNo As Tap) As Slew_Rate
        '   ----------------------------------------------------------------------------
        '   PURPOSE: Gets and Sets the Slew_Rate
        '   INPUTS: tapNumber and Slew Rate Value
        '   RETURNS: Slew_Rate
        '            Call from 
        '   ///////////////////////////////////////////////////////////////////////////
        Get
            Select Case tapNo
                Case Tap.T0
                    ' Shifting right by 4 and masking with &HF extracts the high nibble. Example:
                    ' &H75 gives 7.
                    Return UserMemory.GetSlewRate((((MyBase.ByteValueAt("_nvSr0") >> 4) And &HF)))
                Case Tap.T1
                    Return UserMemory.GetSlewRate((((MyBase.ByteValueAt("_nvSr1") >> 4) And &HF)))
                Case Tap.T2
                    Return UserMemory.GetSlewRate((((MyBase.ByteValueAt("_nvSr2") >> 4) And &HF)))
                Case Tap.T3
                    Return UserMemory.GetSlewRate((((MyBase.ByteValueAt("_nvSr6") >> 4) And &HF)))
                Case Tap.T4
                    Return UserMemory.GetSlewRate((((MyBase.ByteValueAt("_nvSr7") >> 4) And &HF)))
                Case Tap.T5
                    Return UserMemory.GetSlewRate((((MyBase.ByteValueAt("_nvSr8") >> 4) And &HF)))
                Case Tap.T6
                    Return UserMemory.GetSlewRate((((MyBase.ByteValueAt("_nvSr9") >> 4) And &HF)))
                Case Tap.T7
                    Return UserMemory.GetSlewRate((((MyBase.ByteValueAt("_nvSr10") >> 4) And &HF)))
                Case Tap.T8
                    Return UserMemory.GetSlewRate((((MyBase.ByteValueAt("_nvSr11") >> 4) And &HF)))
                Case Else
                    Throw New InvalidEnumArgumentException
            End Select
        End Get
        Set(value As Slew_Rate)
            If (Convert.ToByte(value) < 0) Or (Convert.ToByte(value) > 15) Then
                Throw New UserMemoryException("Slew Up(On) value out of range.")
            Else
                ' The 0–15 value is shifted into the high nibble, and And &HF below keeps
                ' SlewOff's bits. Example: value 7 with &H35 gives &H70 Or &H05 = &H75.
                Dim s As Byte = CByte((Convert.ToByte(value) << 4))
                Select Case tapNo
                    Case Tap.T0
                        MyBase.ByteValueAt("_nvSr0") = CByte((s Or (MyBase.ByteValueAt("_nvSr0") And &HF)))
                    Case Tap.T1
                        MyBase.ByteValueAt("_nvSr1") = CByte((s Or (MyBase.ByteValueAt("_nvSr1") And &HF)))
                    Case Tap.T2
                        MyBase.ByteValueAt("_nvSr2") = CByte((s Or (MyBase.ByteValueAt("_nvSr2") And &HF)))
                    Case Tap.T3
                        MyBase.ByteValueAt("_nvSr6") = CByte((s Or (MyBase.ByteValueAt("_nvSr6") And &HF)))
                    Case Tap.T4
                        MyBase.ByteValueAt("_nvSr7") = CByte((s Or (MyBase.ByteValueAt("_nvSr7") And &HF)))
                    Case Tap.T5
                        MyBase.ByteValueAt("_nvSr8") = CByte((s Or (MyBase.ByteValueAt("_nvSr8") And &HF)))
                    Case Tap.T6
                        MyBase.ByteValueAt("_nvSr9") = CByte((s Or (MyBase.ByteValueAt("_nvSr9") And &HF)))
                    Case Tap.T7
                        MyBase.ByteValueAt("_nvSr10") = CByte((s Or (MyBase.ByteValueAt("_nvSr10") And &HF)))
                    Case Tap.T8
                        MyBase.ByteValueAt("_nvSr11") = CByte((s Or (MyBase.ByteValueAt("_nvSr11") And &HF)))
                    Case Else
                End Select
            End If
        End Set
    End Property

    ''' <summary>
    ''' Uses the factor for the current SpeedRange, so the same RPM encodes to different bytes in
    ''' Low and High.
    ''' </summary>
    Public Overrides Function SpeedInByte(SpeedInRPM As Integer) As Short
        '   ----------------------------------------------------------------------------
        '   PURPOSE: Gets the Speed value
        '   INPUTS: none
        '   RETURNS: SpeedValue as Short
        '            Call from 
        '   ///////////////////////////////////////////////////////////////////////////
        Return SpeedInByte(SpeedInRPM, SpeedFactor)
    End Function

    ''' <summary>
    ''' byte = RPM * factor / 256. The / gives a Double, which Convert.ToInt16 rounds to the nearest
    ''' whole number (ties go to even). Example: 1200 RPM gives 206.25 → 206 at factor 44 and
    ''' 103.125 → 103 at factor 22. The result is not capped at 255: 1500 RPM at factor 44 gives
    ''' 257.8 → 258, which the Demand setter rejects.
    ''' </summary>
    Public Overrides Function SpeedInByte(SpeedInRPM As Integer, SpdFactor As Short) As Short
        '   ----------------------------------------------------------------------------
        '   PURPOSE: Gets the Speed value as an 8 bit value
        '   INPUTS: Speed
        '   RETURNS: SpeedValue as Short
        '            Call from 
        '   ///////////////////////////////////////////////////////////////////////////
        Return Convert.ToInt16((SpeedInRPM * SpdFactor) / 256)
    End Function

    ''' <summary>
    ''' Decodes with the current SpeedRange's factor; pass an explicit factor to decode bytes stored
    ''' under the other range.
    ''' </summary>
    Public Overrides Function SpeedInRPM(Speed As Short) As Integer
        '   ----------------------------------------------------------------------------
        '   PURPOSE: Gets the Speed value as an 8 bit value
        '   INPUTS: Speed
        '   RETURNS: SpeedValue as Integer
        '            Call from 
        '   ///////////////////////////////////////////////////////////////////////////
        Return SpeedInRPM(Speed, SpeedFactor)
    End Function

    ''' <summary>
    ''' The inverse is RPM = byte * 256 / factor, rounded. Example: 206 at factor 44 gives 52736 /
    ''' 44 = 1198.5 → 1199, so a round trip from 1200 RPM returns 1199. Zero and negative inputs
    ''' pass through unchanged, so a 0 demand stays 0.
    ''' </summary>
    Public Overrides Function SpeedInRPM(Speed As Short, SpdFactor As Short) As Integer
        '   ----------------------------------------------------------------------------
        '   PURPOSE: Gets the Speed value as an 8 bit value
        '   INPUTS: Speed
        '   RETURNS: SpeedValue as Integer
        '            Call from 
        '   ///////////////////////////////////////////////////////////////////////////
        If Speed > 0 Then
            Return Convert.ToInt32((Speed * 256) / SpdFactor)
        Else
            Return Speed
        End If
    End Function

    ''' <summary>
    ''' The answer depends first on whether the expected program voltage text starts with "460",
    ''' then on ProgramExpectedInputVoltage, then on NumTaps. Active sets: 460 with Low gives T0
    ''' only. 460 with another level gives T1; T1,T3; T1,T3,T4. Non-460 with Low gives T0 plus T6;
    ''' T6,T7; T6–T8. Non-460 with another level gives T1 up to T1–T5 for counts 1–5.
    ''' </summary>
    Public Overrides Function TapActive(tapNo As Tap, Optional NumTaps As Integer = 0) As TapState

        ' A negative count makes every tap inactive, including T0 in the branches that would
        ' otherwise report it active.
        If NumTaps < 0 Then
            Return TapState.inactive
        End If

        ' Prefix test on the text. Example: "460v" takes this branch, while "230v" goes to the
        ' else.
        If ProgramExpectedVoltage(True, "").StartsWith("460") Then

            If NumTaps < 0 Then Return TapState.inactive

            ' Under 460 with Low, NumTaps is ignored once it is not negative: only T0 is active,
            ' even with the default count of 0.
            If ProgramExpectedInputVoltage = Ctl_Voltage_Level.Low Then
                'The motor can be connected to either 208-230V or 460V
                'In the 460V configuration the motor does not have any LSW taps

                If tapNo = Tap.T0 Then
                    Return TapState.active
                Else
                    Return TapState.inactive
                End If

            Else

                ' Under 460 with any other level, T0 is never active, and counts outside 1–3,
                ' including the default 0, leave every tap inactive.
                If NumTaps < 0 Then
                    Return TapState.inactive

                ElseIf NumTaps < 1 Or NumTaps > 3 Then
                    Return TapState.inactive

                ElseIf NumTaps = 1 Then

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
                        Case Tap.T1, Tap.T3, Tap.T4
                            Return TapState.active
                        Case Else
                            Return TapState.inactive
                    End Select

                Else
                    Return TapState.inactive
                End If
            End If

        Else    ' NOT 460V

            If ProgramExpectedInputVoltage = Ctl_Voltage_Level.Low Then

                'The motor can be connected to either 208-230V or 460V
                'In the 460V configuration the motor does not have any LSW taps

                If tapNo = Tap.T0 Then
                    Return TapState.active

                ElseIf NumTaps < 1 Or NumTaps > 3 Then
                    Return TapState.inactive

                ElseIf NumTaps = 1 Then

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

            Else

                ' Counts 1 to 5 activate the first that many of T1–T5 in order; T0 and T6–T8 are
                ' never active here.
                If NumTaps < 1 Or NumTaps > 5 Then
                    Return TapState.inactive

                ElseIf NumTaps = 1 Then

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
            End If

        End If

        Return TapState.inactive

    End Function

    ''' <summary>
    ''' Infers the tap count from which demand bytes are non-zero, checking the highest location
    ''' first, so a lower zero byte does not reduce the count. The locations match TapActive's sets:
    ''' under 460 with another level, _nvSpd7 (T4) gives 3 and _nvSpd6 (T3) gives 2. Non-460 with
    ''' Low checks T8, T7, T6 and can return 0. Non-460 with another level checks T5, T4, T3, T2,
    ''' with 1 as its floor.
    ''' </summary>
    Public Overrides ReadOnly Property Taps() As Short
        Get
            If ProgramExpectedVoltage(True, "").StartsWith("460") Then

                ' Under 460 with Low, the result is 1 whatever the demand bytes hold.
                If ProgramExpectedInputVoltage = Ctl_Voltage_Level.Low Then
                    'Expected value is 460V
                    Return 1

                Else

                    ' Example: _nvSpd7 = 0 and _nvSpd6 = 90 give 2, whatever _nvSpd1 holds.
                    If ByteValueAt("_nvSpd7") <> 0 Then
                        Return 3
                    ElseIf ByteValueAt("_nvSpd6") <> 0 Then
                        Return 2
                    Else
                        Dim unused As Object = ByteValueAt("_nvSpd1")
                        Return 1
                    End If
                End If

            Else  ' NOT 460V

                If ProgramExpectedInputVoltage = Ctl_Voltage_Level.Low Then

                    'Expected value is 230V

                    If ByteValueAt("_nvSpd11") <> 0 Then
                        Return 3
                    ElseIf ByteValueAt("_nvSpd10") <> 0 Then
                        Return 2
                    ElseIf ByteValueAt("_nvSpd9") <> 0 Then
                        Return 1
                    Else
                        Return 0
                    End If

                Else
                    'Expected value is 277V

                    If ByteValueAt("_nvSpd8") <> 0 Then
                        ' Example: _nvSpd8 = 0, _nvSpd7 = 0 and _nvSpd6 = 90 give 3, even if
                        ' _nvSpd2 is 0.
                        Return 5
                    ElseIf ByteValueAt("_nvSpd7") <> 0 Then
                        Return 4
                    ElseIf ByteValueAt("_nvSpd6") <> 0 Then
                        Return 3
                    ElseIf ByteValueAt("_nvSpd2") <> 0 Then
                        Return 2
                    Else
                        Dim unused As Object = ByteValueAt("_nvSpd1")
                        Return 1
                    End If
                End If

            End If
        End Get
    End Property

#End Region

    ''' <summary>
    ''' The user memory block is 262 bytes, starting at high byte &amp;H28 and low byte &amp;H00,
    ''' which is &amp;H2800.
    ''' </summary>
    Public Overrides ReadOnly Property UserMemoryBytesToReadWrite() As Short
        Get
            Return 262
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryPassMarksBytesToReadWrite() As Short
        Get
            Return 1
        End Get
    End Property

    ''' <summary>
    ''' The pass-marks byte shares its high offset byte with the user memory block.
    ''' </summary>
    Public Overrides ReadOnly Property UserMemoryPassMarksStartingOffsetHigh() As Byte
        Get
            Return &H28
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryStartingOffsetHigh() As Byte
        Get
            Return &H28
        End Get
    End Property

    Public Overrides ReadOnly Property UserMemoryStartingOffsetLow() As Byte
        Get
            Return &H0
        End Get
    End Property

    ''' <summary>
    ''' Any non-zero demand on T1–T5 gives Low, even when T0 or T6–T8 are also set. Only T0 or T6–T8
    ''' non-zero gives High, and all zero falls back to Low. Each read goes through the tap map, so
    ''' T3 here is _nvSpd6.
    ''' </summary>
    Public Overrides ReadOnly Property MotorInputsVoltage As Ctl_Voltage_Level
        Get
            If Me.Demand(Tap.T1) > 0 _
                OrElse Me.Demand(Tap.T2) > 0 _
                OrElse Me.Demand(Tap.T3) > 0 _
                OrElse Me.Demand(Tap.T4) > 0 _
                OrElse Me.Demand(Tap.T5) > 0 Then
                Return Ctl_Voltage_Level.Low

            ElseIf Me.Demand(Tap.T0) > 0 _
            OrElse Me.Demand(Tap.T6) > 0 _
            OrElse Me.Demand(Tap.T7) > 0 _
            OrElse Me.Demand(Tap.T8) > 0 Then
                Return Ctl_Voltage_Level.High

            Else
                Return Ctl_Voltage_Level.Low
            End If
        End Get
    End Property

    ''' <summary>
    ''' Only the exact text "230v" is widened for display; any other value, including a different
    ''' case, is shown as ProgramExpectedVoltage returns it.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayExpectedVoltage As String
        Get
            Select Case ProgramExpectedVoltage(True, "")
                Case "230v"
                    Return "208-230v"
                Case Else
                    Return ProgramExpectedVoltage(True, "")
            End Select
        End Get
    End Property

#Region " PROTECTED CR143 ICE VARIABLES "

    ''' <summary>
    ''' Returns High if any stored demand (the nine taps plus PWM min and max), decoded with the
    ''' current SpeedFactor, exceeds 1200 RPM. Values equal to OldSpeedValue are skipped, so the
    ''' speed being replaced does not count. Example: a byte of 110 at factor 22 gives 110*256/22 =
    ''' 1280, so High.
    ''' </summary>
    Private Function ProperSpeedRange(ByVal OldSpeedValue As Double) As Speed_Range
        ProperSpeedRange = Speed_Range.Low

        Dim SpeedValue As Double

        ' CHECK USER MEMORY

        For i As Short = 0 To 8
            ' The loop casts 0 to 8 to Tap, so each number must be a tap the Demand getter lists,
            ' or it throws.
            SpeedValue = SpeedInRPM(Demand(CType(i, Tap)))

            If (SpeedValue <> OldSpeedValue) Then
                If (SpeedValue > 1200) Then
                    ProperSpeedRange = Speed_Range.High
                End If
            End If
        Next

        ' CHECK PWM DEMANDS

        SpeedValue = SpeedInRPM(PWMDemand(PWMDemandLevel.Min))

        If (SpeedValue <> OldSpeedValue) Then
            If (SpeedValue > 1200) Then
                ProperSpeedRange = Speed_Range.High
            End If
        End If

        SpeedValue = SpeedInRPM(PWMDemand(PWMDemandLevel.Max))

        If (SpeedValue <> OldSpeedValue) Then
            If (SpeedValue > 1200) Then
                ProperSpeedRange = Speed_Range.High
            End If
        End If
    End Function

    ''' <summary>
    ''' Re-encodes every demand: it decodes with the old range's factor and encodes with
    ''' SpeedInByte's current factor, so SpeedRange must already hold the new range when this runs.
    ''' Example, Low to High with a byte of 200: 200*256/44 = 1163.6 → 1164 RPM, then 1164*22/256 =
    ''' 100.03 → 100. Entries equal to OldSpeedValue are left as stored.
    ''' </summary>
    Private Sub UpdateDemands(ByVal OldSpeedRange As Speed_Range, ByVal OldSpeedValue As Double)
        ' UPDATE USER MEMORY DEMANDS

        Dim SpeedValue As Double

        For i As Short = 0 To 8
            SpeedValue = SpeedInRPM(Demand(CType(i, Tap)), GetSpeedFactor(OldSpeedRange))

            If (SpeedValue <> OldSpeedValue) Then
                ' A move to Low is allowed only when no other speed exceeds 1200 RPM, which keeps
                ' re-encoded bytes at or below 206 (1200*44/256 = 206.25), inside the Demand
                ' setter's 0–255 range.
                Demand(CType(i, Tap)) = SpeedInByte(CInt(SpeedValue))
            End If
        Next

        ' UPDATE PWM DEMANDS

        SpeedValue = SpeedInRPM(PWMDemand(PWMDemandLevel.Min), GetSpeedFactor(OldSpeedRange))

        If (SpeedValue <> OldSpeedValue) Then
            PWMDemand(PWMDemandLevel.Min) = SpeedInByte(CInt(SpeedValue))
        End If

        SpeedValue = SpeedInRPM(PWMDemand(PWMDemandLevel.Max), GetSpeedFactor(OldSpeedRange))

        If (SpeedValue <> OldSpeedValue) Then
            PWMDemand(PWMDemandLevel.Max) = SpeedInByte(CInt(SpeedValue))
        End If
    End Sub

    ''' <summary>
    ''' The target is High when NewSpeedValue exceeds 1200 RPM and Low otherwise. A move up always
    ''' happens; a move down happens only if ProperSpeedRange finds no other stored speed above
    ''' 1200. If the range does not change, nothing is rewritten.
    ''' </summary>
    Public Sub UpdateSpeedRange(ByVal NewSpeedValue As Double, ByVal OldSpeedValue As Double)
        ' SET SPEED RANGE TO LOWER

        Dim NewSpeedRange As Speed_Range = Speed_Range.Low
        ' Captured before SpeedRange can change, because UpdateDemands needs the old factor to
        ' decode the stored bytes.
        Dim OldSpeedRange As Speed_Range = SpeedRange

        ' SET SPEED RANGE TO HIGHER (IF NECESSARY)

        If (NewSpeedValue > 1200) Then
            NewSpeedRange = Speed_Range.High
        End If

        ' UPDATE SPEED RANGE (IF NECESSARY)

        If (SpeedRange <> NewSpeedRange) Then
            ' Or evaluates both sides, so ProperSpeedRange runs even on a move up; it only reads.
            ' It runs before SpeedRange is changed, so it decodes with the old factor.
            If (NewSpeedRange = Speed_Range.High) Or (NewSpeedRange = ProperSpeedRange(OldSpeedValue)) Then
                SpeedRange = NewSpeedRange
                ' Runs after the range bit is written, so SpeedInByte encodes with the new factor.
                UpdateDemands(OldSpeedRange, OldSpeedValue)
            End If
        End If
    End Sub

    Public ReadOnly Property SpeedFactor As Short
        Get
            Return GetSpeedFactor(SpeedRange)
        End Get
    End Property


    ''' <summary>
    ''' A smaller factor spreads the 0–255 byte over a wider span: the top byte 255 decodes to
    ''' 65280/44 = 1483.6 → 1484 RPM in Low and 65280/22 = 2967.3 → 2967 RPM in High.
    ''' </summary>
    Public Function GetSpeedFactor(SpdRng As Speed_Range) As Short
        Select Case SpdRng
            Case Speed_Range.Low
                GetSpeedFactor = 44
            Case Speed_Range.High
                GetSpeedFactor = 22
            Case Else
                Throw New InvalidEnumArgumentException
        End Select
    End Function

#End Region

    ''' <summary>
    ''' Bit 5 of _nvMFlg1. Setting this property directly does not rescale any demand;
    ''' UpdateSpeedRange is the path that keeps stored bytes consistent with the factor.
    ''' </summary>
    Public Overloads Property SpeedRange() As Speed_Range
        '   ----------------------------------------------------------------------------
        '   PURPOSE: sets the speed range between two types (between 1 and 2)
        '   INPUTS: Speed range value
        '   RETURNS: 
        '            Call from 
        '   ///////////////////////////////////////////////////////////////////////////
        Get
            'returns the speed range
            Return (GetSpeedRange())
        End Get
        Set(value As Speed_Range)
            'sets the speed range
            SetSpeedRange(value)
        End Set
    End Property
    ''' <summary>
    ''' Bit 6 of _nvMFlg1, read and written through GetPWMFrequencyRange and SetPWMFrequencyRange.
    ''' </summary>
    Public Overloads Property PWMFrequencyRange() As PWM_Frequency_Range
        '   ----------------------------------------------------------------------------
        '   PURPOSE: gets and sets the pwm freqyuency
        '   INPUTS: 
        '   RETURNS: 
        '            Call from 
        '   ///////////////////////////////////////////////////////////////////////////
        Get
            'returns the PWM Freq range
            Return (GetPWMFrequencyRange())
        End Get
        Set(value As PWM_Frequency_Range)
            SetPWMFrequencyRange(value)
        End Set
    End Property
    Public Overloads Property RescueMode() As Boolean
        '   ----------------------------------------------------------------------------
        '   PURPOSE: Sets rescue mode
        '   INPUTS: Rescue mode boolean
        '   RETURNS: Rescue mode boolean
        '            Call from 
        '   ///////////////////////////////////////////////////////////////////////////
        Get
            ' The bit is read as set when clearing it would change the byte; the byte is unchanged
            ' only when bit 1, as ClearBit counts it, is already clear.
            If ByteValueAt("_nvMFlg1") = UserMemory.ClearBit(ByteValueAt("_nvMFlg1"), 1) Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(value As Boolean)
            If value Then
                ByteValueAt("_nvMFlg1") = UserMemory.SetBit(ByteValueAt("_nvMFlg1"), 1)
            Else
                ByteValueAt("_nvMFlg1") = UserMemory.ClearBit(ByteValueAt("_nvMFlg1"), 1)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stored as a raw byte in _nvDefDmnd. It is not converted through SpeedInRPM here.
    ''' </summary>
    Public Overloads Property RescueModeSpeed() As Short
        '   ----------------------------------------------------------------------------
        '   PURPOSE: Gets and sets the rescue mode speed
        '   INPUTS: 
        '   RETURNS: 
        '            Call from 
        '   ///////////////////////////////////////////////////////////////////////////
        Get
            Return Convert.ToInt16(ByteValueAt("_nvDefDmnd"))
        End Get
        Set(value As Short)
            ' The same 0–255 check as Demand, done before Convert.ToByte can overflow.
            If value < 0 Or value > 255 Then Throw New UserMemoryException("Demand value out of range.")
            ByteValueAt("_nvDefDmnd") = Convert.ToByte(value)
        End Set
    End Property

#Region "PRIVATE CR143 VARIABLES CONTROL"


    ''' <summary>
    ''' Either of bits 0–1 being set reads as ON. Example: &amp;H02 gives Output_ON, and only
    ''' &amp;H00 in those bits gives OFF.
    ''' </summary>
    Private Function GetOutputMode() As Output_Mode
        '   ----------------------------------------------------------------------------
        '   PURPOSE: Gets the Outpute mode state
        '   INPUTS: OutPut state
        '   RETURNS: True if correct USER MODE was programs
        '            Call from OutputMode
        '   ///////////////////////////////////////////////////////////////////////////
        If (ByteValueAt("_nvFlg3") And &H3) = 0 Then
            Return Output_Mode.Output_OFF
        Else
            Return Output_Mode.Output_ON
        End If
    End Function


    Private Sub SetOutputMode(ByVal mode As Output_Mode)
        '   ----------------------------------------------------------------------------
        '   PURPOSE: Sets the Outpute mode state
        '   INPUTS: OutPut state
        '   RETURNS: True if correct USER MODE was programs
        '            Call from 
        '   ///////////////////////////////////////////////////////////////////////////
        Select Case mode
            Case Output_Mode.Output_ON
                ' ON sets both bits and OFF clears both, so values written through this method
                ' always have the two bits agreeing.
                ByteValueAt("_nvFlg3") = CByte(ByteValueAt("_nvFlg3") Or &H3)
            Case Output_Mode.Output_OFF
                ByteValueAt("_nvFlg3") = CByte(ByteValueAt("_nvFlg3") And &HFC)
        End Select
    End Sub

    ''' <summary>
    ''' Uses the same compare-with-cleared-bit test as RescueMode, here on bit 5.
    ''' </summary>
    Private Function GetSpeedRange() As Speed_Range
        '   ----------------------------------------------------------------------------
        '   PURPOSE: Gets the speed range
        '   INPUTS: Range value
        '   RETURNS: 
        '            Call from 
        '   ///////////////////////////////////////////////////////////////////////////
        If ByteValueAt("_nvMFlg1") = UserMemory.ClearBit(ByteValueAt("_nvMFlg1"), 5) Then
            Return Speed_Range.Low
        Else
            Return Speed_Range.High
        End If
    End Function


    Private Sub SetSpeedRange(ByVal Range As Speed_Range)
        '   ----------------------------------------------------------------------------
        '   PURPOSE: sets the speed range
        '   INPUTS: Speed range
        '   RETURNS: 
        '            Call from 
        '   ///////////////////////////////////////////////////////////////////////////
        Select Case Range
            ' Unlisted ranges write nothing.
            Case Speed_Range.Low
                ByteValueAt("_nvMFlg1") = UserMemory.ClearBit(ByteValueAt("_nvMFlg1"), 5)
            Case Speed_Range.High
                ByteValueAt("_nvMFlg1") = UserMemory.SetBit(ByteValueAt("_nvMFlg1"), 5)
        End Select
    End Sub


    ''' <summary>
    ''' Bit 6 of _nvMFlg1, tested with the same compare-with-cleared-bit idiom.
    ''' </summary>
    Private Function GetPWMFrequencyRange() As PWM_Frequency_Range
        '   ----------------------------------------------------------------------------
        '   PURPOSE: gets the frequency
        '   INPUTS: 
        '   RETURNS: 
        '            Call from 
        '   ///////////////////////////////////////////////////////////////////////////
        If ByteValueAt("_nvMFlg1") = UserMemory.ClearBit(ByteValueAt("_nvMFlg1"), 6) Then
            Return PWM_Frequency_Range.Low
        Else
            Return PWM_Frequency_Range.High
        End If
    End Function

    Private Sub SetPWMFrequencyRange(ByVal Range As PWM_Frequency_Range)
        '   ----------------------------------------------------------------------------
        '   PURPOSE: sets the frequency
        '   INPUTS: 
        '   RETURNS: 
        '            Call from 
        '   ///////////////////////////////////////////////////////////////////////////
        Select Case Range
            ' Unlisted ranges write nothing.
            Case PWM_Frequency_Range.Low
                ByteValueAt("_nvMFlg1") = UserMemory.ClearBit(ByteValueAt("_nvMFlg1"), 6)
            Case PWM_Frequency_Range.High
                ByteValueAt("_nvMFlg1") = UserMemory.SetBit(ByteValueAt("_nvMFlg1"), 6)
        End Select
    End Sub


#End Region

    Protected Overrides Property PWM_Mode() As Boolean
        '   ----------------------------------------------------------------------------
        '   PURPOSE: Sets/Gets the PWM_Mode bit
        '   INPUTS: None
        '   RETURNS: None
        '            Call from 
        '   ///////////////////////////////////////////////////////////////////////////
        Get
            ' PWM needs bit 0 set and bit 1 clear. Example: &H01 gives True, while &H03 gives
            ' False because bit 1 is set.
            If ((MyBase.ByteValueAt("_nvFlg1") And &H1) = &H1) AndAlso ((MyBase.ByteValueAt("_nvFlg1") And &H2) = 0) Then
                ' Proper PWM value
                Return True
            Else
                ' Otherwise
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value Then
                ' Enabling clears bits 0–2 before setting bit 0, so Serial_Input_Mode's bit 2 is
                ' dropped. Disabling clears only bit 0 (&HFE).
                MyBase.ByteValueAt("_nvFlg1") = CByte(MyBase.ByteValueAt("_nvFlg1") And &HF8)
                MyBase.ByteValueAt("_nvFlg1") = CByte(MyBase.ByteValueAt("_nvFlg1") Or &H1)
            Else
                MyBase.ByteValueAt("_nvFlg1") = CByte(MyBase.ByteValueAt("_nvFlg1") And &HFE)
            End If
        End Set
    End Property

End Class
