' Binds the MPT_28 product line's model to a UserMemory_MPT_28 memory object and converts between
' the model's string-valued fields and the memory's typed values. ReadFromEE fills the strings
' from memory, using enum names for coded values and ToString for numbers, then rebuilds the
' override list. WriteToEE parses the strings back into memory, skips blank fields, and finishes
' with WriteOverrides. There are three ways to construct the model: from a map path, from an
' existing memory object, or from an older ECM_Model whose properties are copied in. All of them
' must leave m_EE holding a UserMemory_MPT_28, because myEE casts it to that type.
Imports System.ComponentModel
Imports System.Runtime.ExceptionServices
Imports SyvaRa.DiagCodes
Imports Logger

''' <summary>
''' MPT Product line model.
''' </summary>
Public Class ECM_Model_MPT_28 : Inherits ECM_Model_X13

    Public Overrides ReadOnly Property MotorProductType() As UserMemory.ProductTypes
        Get
            Return UserMemory.ProductTypes.MPT_28
        End Get
    End Property
    ''' <summary>
    ''' Creates a new ECM_Model from a memory map.
    ''' </summary>
    ''' <param name="MapPath"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal MapPath As String)
        ' Chains to the memory-object constructor, which may already load MPTs and groups with an
        ' empty path. The check below retries with MapPath only if both loaded flags are still
        ' false, and InitFields then runs a second time.
        Me.New(New UserMemory_MPT_28(MapPath))
        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then LoadMPTsAndGroups(MapPath)
        InitFields()
    End Sub

    ''' <summary>
    ''' Creates a new ECM_Model from a UserMemory object.
    ''' </summary>
    ''' <param name="EE"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal EE As UserMemory_MPT_28)
        ' Loading happens before m_EE is assigned, so it cannot depend on this instance's memory
        ' object.
        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then LoadMPTsAndGroups("")
        m_EE = EE
        InitFields()
    End Sub

    ''' <summary>
    ''' Used to make a new ECM_Model from a old X13 file.
    ''' </summary>
    ''' <param name="model"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal model As ECM_Model)
        ' Starts from a blank MPT_28 memory map built with an empty path. CopyProperties runs
        ' after InitFields, so the copied values replace any field defaults they overlap.
        ' MapProperties then resets the ID.
        Me.New(New UserMemory_MPT_28(""))
        InitFields()
        CopyProperties(model)
        MapProperties(model)
    End Sub

    ''' <summary>
    ''' Ignores its argument and sets ID to zero as a Byte.
    ''' </summary>
    Public Sub MapProperties(ByVal model As ECM_Model_X13)
        Me.ID = CType(0, Byte)
    End Sub

#Region " Properties "
    ''' <summary>
    ''' Typed view of m_EE for members that exist only on the MPT_28 memory (MaxOffDelay, OnDelay,
    ''' OffDelay, LowSpeedLimitFlag). DirectCast throws InvalidCastException if m_EE holds another
    ''' memory type.
    ''' </summary>
    Private ReadOnly Property myEE() As UserMemory_MPT_28
        Get
            Return DirectCast(m_EE, UserMemory_MPT_28)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Read all the values from the memory object.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub ReadFromEE()
        'General Parameters
        Me.OpMode = [Enum].GetName(GetType(UserMemory.OperatingMode), m_EE.OpMode)
        ' Enum.GetName returns Nothing when the stored number is not a defined member, so these
        ' fields can come back empty.
        Me.HorsePower = [Enum].GetName(GetType(UserMemory.HP), m_EE.Horsepower)
        Me.Input = [Enum].GetName(GetType(UserMemory.Ctl_Voltage), m_EE.ControlPowerSource)
        Me.Output = [Enum].GetName(GetType(UserMemory.Output_Mode), m_EE.OutputState)
        ' Stored as "True" or "False". WriteToEE parses it back with ParseBoolean.
        Me.BrakingOption = m_EE.BrakingOption.ToString
        'tap parameters
        Me.t1OnSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), m_EE.SlewOn(UserMemory.Tap.T1))
        Me.t2OnSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), m_EE.SlewOn(UserMemory.Tap.T2))
        Me.t3OnSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), m_EE.SlewOn(UserMemory.Tap.T3))
        Me.t4OnSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), m_EE.SlewOn(UserMemory.Tap.T4))
        Me.t5OnSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), m_EE.SlewOn(UserMemory.Tap.T5))
        Me.t1OffSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), m_EE.SlewOff(UserMemory.Tap.T1))
        Me.t2OffSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), m_EE.SlewOff(UserMemory.Tap.T2))
        Me.t3OffSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), m_EE.SlewOff(UserMemory.Tap.T3))
        Me.t4OffSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), m_EE.SlewOff(UserMemory.Tap.T4))
        Me.t5OffSlew = [Enum].GetName(GetType(UserMemory.Slew_Rate), m_EE.SlewOff(UserMemory.Tap.T5))
        ' The delay fields are read through the MPT_28-specific view.
        With myEE
            Me.MaxOffDelay = .MaxOffDelay.ToString
            Me.t1OnDelay = .OnDelay(UserMemory.Tap.T1).ToString
            Me.t2OnDelay = .OnDelay(UserMemory.Tap.T2).ToString
            Me.t3OnDelay = .OnDelay(UserMemory.Tap.T3).ToString
            Me.t4OnDelay = .OnDelay(UserMemory.Tap.T4).ToString
            Me.t5OnDelay = .OnDelay(UserMemory.Tap.T5).ToString
            Me.t1OffDelay = .OffDelay(UserMemory.Tap.T1).ToString
            Me.t2OffDelay = .OffDelay(UserMemory.Tap.T2).ToString
            Me.t3OffDelay = .OffDelay(UserMemory.Tap.T3).ToString
            Me.t4OffDelay = .OffDelay(UserMemory.Tap.T4).ToString
            Me.t5OffDelay = .OffDelay(UserMemory.Tap.T5).ToString
        End With
        Me.t1Demand = m_EE.Demand(UserMemory.Tap.T1).ToString
        Me.t2Demand = m_EE.Demand(UserMemory.Tap.T2).ToString
        Me.t3Demand = m_EE.Demand(UserMemory.Tap.T3).ToString
        Me.t4Demand = m_EE.Demand(UserMemory.Tap.T4).ToString
        Me.t5Demand = m_EE.Demand(UserMemory.Tap.T5).ToString
        ' The Min and Max PWM demand levels fill the variable-speed demand range.
        Me.VSpdMinDemand = m_EE.PWMDemand(UserMemory.PWMDemandLevel.Min).ToString
        Me.VSpdMaxDemand = m_EE.PWMDemand(UserMemory.PWMDemandLevel.Max).ToString
        Me.t1RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), m_EE.Rotation(UserMemory.Tap.T1))
        Me.t2RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), m_EE.Rotation(UserMemory.Tap.T2))
        Me.t3RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), m_EE.Rotation(UserMemory.Tap.T3))
        Me.t4RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), m_EE.Rotation(UserMemory.Tap.T4))
        Me.t5RotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), m_EE.Rotation(UserMemory.Tap.T5))
        Me.VSpdRotDir = [Enum].GetName(GetType(UserMemory.Rotation_Direction), m_EE.PWMRotation)
        Me.lsFlag = myEE.LowSpeedLimitFlag.ToString
        ' The list is cleared first so that a repeated read does not keep overrides from an
        ' earlier memory state.
        m_Overrides.Clear()
        Dim s As System.Collections.IDictionaryEnumerator = m_EE.ModelOverrides.GetEnumerator
        Do While s.MoveNext()
            Dim ovr As New Override
            ' Keys that carry the map's parameter prefix are stored without it. Right keeps the
            ' last Len(key) minus Len(prefix) characters, so a 9-character key with a 3-character
            ' prefix keeps its final 6.
            If s.Key.ToString.StartsWith(MemoryMap.ParameterPrefix) Then
                ovr.AttribName = Right(s.Key.ToString, Len(s.Key) - Len(MemoryMap.ParameterPrefix))
            Else
                ovr.AttribName = s.Key.ToString
            End If
            ovr.AttribValue = s.Value.ToString
            m_Overrides.Add(ovr)
        Loop
    End Sub

    ''' <summary>
    ''' Write all values to the memory object.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub WriteToEE()
        ' OpMode is written unconditionally, unlike the fields below, which are skipped when
        ' blank.
        m_EE.OpMode = GetOpMode(Me.OpMode)
        ' A CFM request falls back to constant speed when the memory reports that CFM mode is not
        ' allowed. Any other regulation mode leaves both flags untouched.
        Select Case GetContMode(Me.ContMode)
            Case UserMemory.RegulationMode.CFM
                If m_EE.Constant_CFM_Mode_Allowed Then
                    m_EE.Constant_CFM_Mode = True
                Else
                    m_EE.Constant_Speed_Mode = True
                End If
            Case UserMemory.RegulationMode.SPEED
                m_EE.Constant_Speed_Mode = True
        End Select
        Dim tmp As String
        tmp = Me.HorsePower
        ' From here on, an empty string means "leave the memory value as it is". Text that does
        ' not convert makes CShort or the helper parsers throw, which stops the rest of the write.
        If Not tmp = "" Then m_EE.Horsepower = GetHorsePower(tmp)
        ' Matching ignores case. Anything other than ac or dc leaves ControlPowerSource unchanged.
        ' Input and Output must not be Nothing, or ToLower throws.
        Select Case Me.Input.ToLower
            Case "ac"
                m_EE.ControlPowerSource = UserMemory.Ctl_Voltage.AC
            Case "dc"
                m_EE.ControlPowerSource = UserMemory.Ctl_Voltage.DC
        End Select
        Select Case Me.Output.ToLower
            ' Only the exact enum names, ignoring case, change the output state.
            Case "output_off" : m_EE.OutputState = UserMemory.Output_Mode.Output_OFF
            Case "output_on" : m_EE.OutputState = UserMemory.Output_Mode.Output_ON
        End Select
        If Not Me.BrakingOption = "" Then m_EE.BrakingOption = ParseBoolean(Me.BrakingOption)
        'Tap Parameters
        tmp = Me.t1OnSlew
        If Not tmp = "" Then m_EE.SlewOn(UserMemory.Tap.T1) = SlewRate(tmp)
        tmp = Me.t2OnSlew
        If Not tmp = "" Then m_EE.SlewOn(UserMemory.Tap.T2) = SlewRate(tmp)
        tmp = Me.t3OnSlew
        If Not tmp = "" Then m_EE.SlewOn(UserMemory.Tap.T3) = SlewRate(tmp)
        tmp = Me.t4OnSlew
        If Not tmp = "" Then m_EE.SlewOn(UserMemory.Tap.T4) = SlewRate(tmp)
        tmp = Me.t5OnSlew
        If Not tmp = "" Then m_EE.SlewOn(UserMemory.Tap.T5) = SlewRate(tmp)
        tmp = Me.t1OffSlew
        If Not tmp = "" Then m_EE.SlewOff(UserMemory.Tap.T1) = SlewRate(tmp)
        tmp = Me.t2OffSlew
        If Not tmp = "" Then m_EE.SlewOff(UserMemory.Tap.T2) = SlewRate(tmp)
        tmp = Me.t3OffSlew
        If Not tmp = "" Then m_EE.SlewOff(UserMemory.Tap.T3) = SlewRate(tmp)
        tmp = Me.t4OffSlew
        If Not tmp = "" Then m_EE.SlewOff(UserMemory.Tap.T4) = SlewRate(tmp)
        tmp = Me.t5OffSlew
        If Not tmp = "" Then m_EE.SlewOff(UserMemory.Tap.T5) = SlewRate(tmp)
        With myEE
            tmp = Me.MaxOffDelay
            If Not tmp = "" Then
                ' Two legacy values are remapped: 205 is stored as 239 and 50 as 59. The
                ' comparison uses CDbl, so "205.0" also matches.
                If CDbl(tmp) = 205 Then 'Handle values changes for 80 series
                    .MaxOffDelay = 239
                ElseIf CDbl(tmp) = 50 Then 'Handle values changes for 80 series
                    .MaxOffDelay = 59
                Else
                    ' CShort rounds fractional text (for example "12.6" becomes 13) and throws
                    ' OverflowException above 32767 or below -32768.
                    .MaxOffDelay = CShort(tmp)
                End If
            End If
            tmp = Me.t1OnDelay
            ' Per-tap delays use the same blank-skip rule without any remapping.
            If Not tmp = "" Then .OnDelay(UserMemory.Tap.T1) = CShort(tmp)
            tmp = Me.t2OnDelay
            If Not tmp = "" Then .OnDelay(UserMemory.Tap.T2) = CShort(tmp)
            tmp = Me.t3OnDelay
            If Not tmp = "" Then .OnDelay(UserMemory.Tap.T3) = CShort(tmp)
            tmp = Me.t4OnDelay
            If Not tmp = "" Then .OnDelay(UserMemory.Tap.T4) = CShort(tmp)
            tmp = Me.t5OnDelay
            If Not tmp = "" Then .OnDelay(UserMemory.Tap.T5) = CShort(tmp)
            tmp = Me.t1OffDelay
            If Not tmp = "" Then .OffDelay(UserMemory.Tap.T1) = CShort(tmp)
            tmp = Me.t2OffDelay
            If Not tmp = "" Then .OffDelay(UserMemory.Tap.T2) = CShort(tmp)
            tmp = Me.t3OffDelay
            If Not tmp = "" Then .OffDelay(UserMemory.Tap.T3) = CShort(tmp)
            tmp = Me.t4OffDelay
            If Not tmp = "" Then .OffDelay(UserMemory.Tap.T4) = CShort(tmp)
            tmp = Me.t5OffDelay
            If Not tmp = "" Then .OffDelay(UserMemory.Tap.T5) = CShort(tmp)
        End With
        tmp = Me.t1Demand
        If Not tmp = "" Then m_EE.Demand(UserMemory.Tap.T1) = CShort(tmp)
        tmp = Me.t2Demand
        If Not tmp = "" Then m_EE.Demand(UserMemory.Tap.T2) = CShort(tmp)
        tmp = Me.t3Demand
        If Not tmp = "" Then m_EE.Demand(UserMemory.Tap.T3) = CShort(tmp)
        tmp = Me.t4Demand
        If Not tmp = "" Then m_EE.Demand(UserMemory.Tap.T4) = CShort(tmp)
        tmp = Me.t5Demand
        If Not tmp = "" Then m_EE.Demand(UserMemory.Tap.T5) = CShort(tmp)
        tmp = Me.VSpdMinDemand
        ' The variable-speed demand bounds are written independently. Nothing here checks that Min
        ' is not greater than Max.
        If Not tmp = "" Then m_EE.PWMDemand(UserMemory.PWMDemandLevel.Min) = CShort(tmp)
        tmp = Me.VSpdMaxDemand
        If Not tmp = "" Then m_EE.PWMDemand(UserMemory.PWMDemandLevel.Max) = CShort(tmp)
        tmp = Me.t1RotDir
        If Not tmp = "" Then m_EE.Rotation(UserMemory.Tap.T1) = RotDir(tmp)
        tmp = Me.t2RotDir
        If Not tmp = "" Then m_EE.Rotation(UserMemory.Tap.T2) = RotDir(tmp)
        tmp = Me.t3RotDir
        If Not tmp = "" Then m_EE.Rotation(UserMemory.Tap.T3) = RotDir(tmp)
        tmp = Me.t4RotDir
        If Not tmp = "" Then m_EE.Rotation(UserMemory.Tap.T4) = RotDir(tmp)
        tmp = Me.t5RotDir
        If Not tmp = "" Then m_EE.Rotation(UserMemory.Tap.T5) = RotDir(tmp)
        tmp = Me.VSpdRotDir
        ' RotDir converts the direction name for the PWM input the same way as for the taps.
        If Not tmp = "" Then m_EE.PWMRotation = RotDir(tmp)
        tmp = lsFlag
        ' The property is passed ByRef, so VB copies the result back after TryParse. Text that is
        ' not a boolean, such as "yes", therefore writes False rather than leaving the flag
        ' unchanged.
        If Not tmp = "" Then Boolean.TryParse(tmp, myEE.LowSpeedLimitFlag)
        ' Runs after every named field has been written, so any values it sets land last.
        WriteOverrides()
    End Sub

    ''' <summary>
    ''' Only the map type is overridden here; BlakBoxType keeps its inherited value.
    ''' </summary>
    Public Overrides ReadOnly Property MemoryMapType() As Integer
        Get
            Return 5
        End Get
    End Property

End Class
