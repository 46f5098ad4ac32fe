Imports System.ComponentModel
Imports System.Xml
Imports SyvaRa.UserMemory

''' <summary>
''' Editable model for product type MPT_29. Every setting is held as text so it can bind to the UI
''' and go to XML unchanged. ReadFromEE and WriteToEE convert between that text and the typed memory
''' image, and empty text means the default noted at each write.
''' </summary>
Public Class ECM_Model_MPT_29
    Inherits ECM_Model

#Region "Constructors"
    ''' <summary>
    ''' Constructor that creates an emotor object.  If an existing EcmLvUserMemory object(EE) is passed in, then it takes the information
    '''  from EE and instantiates it into the ECM_Model object that is created during the construction of this object.
    ''' </summary>
    ''' <param name="MapPath">File path to the updated2.map file.</param>
    ''' <remarks>
    ''' Pre-cond:
    '''     This constructor is used if an existing EcmLvUserMemory object is not available to pass into the other constructor
    '''     or if a blank object is wanted rather than starting with a memory map's information already in it.
    ''' Post-cond:
    '''     A blank motor object is instantiated
    ''' </remarks>
    Public Sub New(ByVal MapPath As String)
        ' The chained constructor already checks the loaded flags and calls InitFields. The check
        ' below runs the load with the map path only if both flags are still clear after that.
        Me.New(New UserMemory_MPT_29(MapPath))

        ' since this constructor can be used without a memory map being passed in, if no memory map has been parsed
        ' yet (through a previous instance) then we need to parse it for this object, otherwise all EE parameters
        ' will not be parsed, and will be missing from the file when it is saved
        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then
            LoadMPTsAndGroups(MapPath)
        End If

        ' Initilize the member fields to represent properties that have states different then their base module default
        InitFields()

    End Sub
    ''' <summary>
    ''' Constructor that creates an emotor object and initializes with the contents of a memory map file (usually updated2.map file).
    ''' </summary>
    ''' <param name="EE">EcmLvUserMemory object used to initialize the ECM_Object</param>
    ''' <remarks>
    ''' Pre-cond:
    '''     The memory map file has been parsed and metadata relevent to its module type has been pulled from it.
    ''' Post-cond:
    '''     An ECM_Model_XXXX object is created.
    '''     Where XXXX is the last four characters of the file name that describes the motor type
    '''       ex. blank_emotor.map would be ECM_Model_BlankEmtr
    ''' </remarks>
    Public Sub New(ByVal EE As UserMemory_MPT_29)
        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then
            LoadMPTsAndGroups("")
        End If

        ' Every read and write in this class goes through this memory object.
        m_EE = EE

        ' Initilize the member fields to represent properties that have states different then their base module default
        InitFields()

    End Sub
#End Region

#Region "Methods"
    Public Sub MapProperties(ByVal model As ECM_Model)
        ID = 0
    End Sub

#End Region

#Region "Properties"
    ''' ******************************************************************************
    ''' <summary>
    ''' Returns the EE User Memory object associated with ECM_Model object 
    ''' </summary>
    ''' <remarks>
    ''' Pre-cond:
    '''     The ECM_Model_ object created is initialized with a specific EE 
    '''     user memory object, representing a single motor programming type.
    ''' Post-cond:
    '''     The EE user memory object is returned
    ''' </remarks>
    ''' ******************************************************************************
    Private ReadOnly Property myEE() As UserMemory_MPT_29
        Get
            Return m_EE
        End Get
    End Property


    Public Overrides ReadOnly Property MotorProductType() As UserMemory.ProductTypes
        Get
            Return UserMemory.ProductTypes.MPT_29
        End Get
    End Property

    ''' ******************************************************************************
    ''' <summary>
    ''' Returns the MemoryMapType Id, which can be matched up to a map type in memory_bmaps table
    ''' </summary>
    ''' <remarks>
    ''' Pre-cond:
    '''     The EE user memory object is set
    ''' Post-cond:
    '''     The EE user memory object is returned
    ''' </remarks>
    ''' ******************************************************************************
    Public Overrides ReadOnly Property MemoryMapType() As Integer
        Get
            Return 5
        End Get
    End Property

#End Region

#Region "Element Properties"
#Region "Base Properties"

    Private _Input As String = String.Empty
    Public Property Input() As String
        Get
            Return _Input
        End Get
        Set(ByVal Value As String)
            _Input = Value
        End Set
    End Property

    Private _InputVoltage As String = String.Empty
    Public Property InputVoltage() As String
        Get
            Return _InputVoltage
        End Get
        Set(ByVal Value As String)
            _InputVoltage = Value
        End Set
    End Property


    Private _Output As String = String.Empty
    Public Property Output() As String
        Get
            Return _Output
        End Get
        Set(ByVal Value As String)
            _Output = Value
        End Set
    End Property

    Private _Tap0_Demand As String = String.Empty
    Public Property Tap0_Demand() As String
        Get
            Return _Tap0_Demand
        End Get
        Set(ByVal Value As String)
            _Tap0_Demand = Value
        End Set
    End Property

    Private _Tap1_Demand As String = String.Empty
    Public Property Tap1_Demand() As String
        Get
            Return _Tap1_Demand
        End Get
        Set(ByVal Value As String)
            _Tap1_Demand = Value
        End Set
    End Property

    Private _Tap2_Demand As String = String.Empty
    Public Property Tap2_Demand() As String
        Get
            Return _Tap2_Demand
        End Get
        Set(ByVal Value As String)
            _Tap2_Demand = Value
        End Set
    End Property

    Private _Tap3_Demand As String = String.Empty
    Public Property Tap3_Demand() As String
        Get
            Return _Tap3_Demand
        End Get
        Set(ByVal Value As String)
            _Tap3_Demand = Value
        End Set
    End Property

    Private _Tap4_Demand As String = String.Empty
    Public Property Tap4_Demand() As String
        Get
            Return _Tap4_Demand
        End Get
        Set(ByVal Value As String)
            _Tap4_Demand = Value
        End Set
    End Property

    Private _Tap0_RotDir As String = String.Empty
    Public Property Tap0_RotDir() As String
        Get
            Return _Tap0_RotDir
        End Get
        Set(ByVal Value As String)
            _Tap0_RotDir = Value
        End Set
    End Property

    Private _Tap1_RotDir As String = String.Empty
    Public Property Tap1_RotDir() As String
        Get
            Return _Tap1_RotDir
        End Get
        Set(ByVal Value As String)
            _Tap1_RotDir = Value
        End Set
    End Property

    Private _Tap2_RotDir As String = String.Empty
    Public Property Tap2_RotDir() As String
        Get
            Return _Tap2_RotDir
        End Get
        Set(ByVal Value As String)
            _Tap2_RotDir = Value
        End Set
    End Property

    Private _Tap3_RotDir As String = String.Empty
    Public Property Tap3_RotDir() As String
        Get
            Return _Tap3_RotDir
        End Get
        Set(ByVal Value As String)
            _Tap3_RotDir = Value
        End Set
    End Property

    Private _Tap4_RotDir As String = String.Empty
    Public Property Tap4_RotDir() As String
        Get
            Return _Tap4_RotDir
        End Get
        Set(ByVal Value As String)
            _Tap4_RotDir = Value
        End Set
    End Property

    Private _Tap0_OffDelay As String = String.Empty
    Public Property Tap0_OffDelay() As String
        Get
            Return _Tap0_OffDelay
        End Get
        Set(ByVal Value As String)
            _Tap0_OffDelay = Value
        End Set
    End Property

    Private _Tap1_OffDelay As String = String.Empty
    Public Property Tap1_OffDelay() As String
        Get
            Return _Tap1_OffDelay
        End Get
        Set(ByVal Value As String)
            _Tap1_OffDelay = Value
        End Set
    End Property

    Private _Tap2_OffDelay As String = String.Empty
    Public Property Tap2_OffDelay() As String
        Get
            Return _Tap2_OffDelay
        End Get
        Set(ByVal Value As String)
            _Tap2_OffDelay = Value
        End Set
    End Property

    Private _Tap3_OffDelay As String = String.Empty
    Public Property Tap3_OffDelay() As String
        Get
            Return _Tap3_OffDelay
        End Get
        Set(ByVal Value As String)
            _Tap3_OffDelay = Value
        End Set
    End Property

    Private _Tap4_OffDelay As String = String.Empty
    Public Property Tap4_OffDelay() As String
        Get
            Return _Tap4_OffDelay
        End Get
        Set(ByVal Value As String)
            _Tap4_OffDelay = Value
        End Set
    End Property


    Private _Tap0_LowerLimit As String = String.Empty
    Public Property Tap0_LowerLimit() As String
        Get
            Return _Tap0_LowerLimit
        End Get
        Set(ByVal Value As String)
            _Tap0_LowerLimit = Value
        End Set
    End Property

    Private _Tap0_UpperLimit As String = String.Empty
    Public Property Tap0_UpperLimit() As String
        Get
            Return _Tap0_UpperLimit
        End Get
        Set(ByVal Value As String)
            _Tap0_UpperLimit = Value
        End Set
    End Property

    Private _Tap1_LowerLimit As String = String.Empty
    Public Property Tap1_LowerLimit() As String
        Get
            Return _Tap1_LowerLimit
        End Get
        Set(ByVal Value As String)
            _Tap1_LowerLimit = Value
        End Set
    End Property

    Private _Tap1_UpperLimit As String = String.Empty
    Public Property Tap1_UpperLimit() As String
        Get
            Return _Tap1_UpperLimit
        End Get
        Set(ByVal Value As String)
            _Tap1_UpperLimit = Value
        End Set
    End Property

    Private _Tap2_LowerLimit As String = String.Empty
    Public Property Tap2_LowerLimit() As String
        Get
            Return _Tap2_LowerLimit
        End Get
        Set(ByVal Value As String)
            _Tap2_LowerLimit = Value
        End Set
    End Property

    Private _Tap2_UpperLimit As String = String.Empty
    Public Property Tap2_UpperLimit() As String
        Get
            Return _Tap2_UpperLimit
        End Get
        Set(ByVal Value As String)
            _Tap2_UpperLimit = Value
        End Set
    End Property

    Private _Tap3_LowerLimit As String = String.Empty
    Public Property Tap3_LowerLimit() As String
        Get
            Return _Tap3_LowerLimit
        End Get
        Set(ByVal Value As String)
            _Tap3_LowerLimit = Value
        End Set
    End Property

    Private _Tap3_UpperLimit As String = String.Empty
    Public Property Tap3_UpperLimit() As String
        Get
            Return _Tap3_UpperLimit
        End Get
        Set(ByVal Value As String)
            _Tap3_UpperLimit = Value
        End Set
    End Property

    Private _SpeedRange As String = String.Empty
    Public Property SpeedRange() As String
        Get
            Return _SpeedRange
        End Get
        Set(ByVal Value As String)
            _SpeedRange = Value
        End Set
    End Property

    Private _PWMSignalRange As String = String.Empty
    Public Property PWMSignalRange() As String
        Get
            Return _PWMSignalRange
        End Get
        Set(ByVal Value As String)
            _PWMSignalRange = Value
        End Set
    End Property

    Private _HighLimitSpeed As String = String.Empty
    Public Property HighLimitSpeed() As String
        Get
            Return _HighLimitSpeed
        End Get
        Set(ByVal Value As String)
            _HighLimitSpeed = Value
        End Set
    End Property

    Private _HighLimitRate As String = String.Empty
    Public Property HighLimitRate() As String
        Get
            Return _HighLimitRate
        End Get
        Set(ByVal Value As String)
            _HighLimitRate = Value
        End Set
    End Property

    Private _VSpdOn As String = String.Empty
    Public Property VSpdOn() As String
        Get
            Return _VSpdOn
        End Get
        Set(ByVal Value As String)
            _VSpdOn = Value
        End Set
    End Property

    Private _VSpdOff As String = String.Empty
    Public Property VSpdOff() As String
        Get
            Return _VSpdOff
        End Get
        Set(ByVal Value As String)
            _VSpdOff = Value
        End Set
    End Property

    Private _AuxOutBlink As String = String.Empty
    Public Property AuxOutBlink() As String
        Get
            Return _AuxOutBlink
        End Get
        Set(ByVal Value As String)
            _AuxOutBlink = Value
        End Set
    End Property

    Private _DemandUnits As String = String.Empty
    Public Property DemandUnits() As String
        Get
            Return _DemandUnits
        End Get
        Set(ByVal Value As String)
            _DemandUnits = Value
        End Set
    End Property

    Private _DemandFloor As String = String.Empty
    Public Property DemandFloor() As String
        Get
            Return _DemandFloor
        End Get
        Set(ByVal Value As String)
            _DemandFloor = Value
        End Set
    End Property


    Private _TapsFieldAdjustable As String = String.Empty
    Public Property TapsFieldAdjustable() As String
        Get
            Return _TapsFieldAdjustable
        End Get
        Set(ByVal Value As String)
            _TapsFieldAdjustable = Value
        End Set
    End Property

    Private _AirflowDemandMax As String = String.Empty
    Public Property AirflowDemandMax() As String
        Get
            Return _AirflowDemandMax
        End Get
        Set(ByVal Value As String)
            _AirflowDemandMax = Value
        End Set
    End Property

    Private _A1 As String = String.Empty
    Public Property A1() As String
        Get
            Return _A1
        End Get
        Set(ByVal Value As String)
            _A1 = Value
        End Set
    End Property

    Private _A2 As String = String.Empty
    Public Property A2() As String
        Get
            Return _A2
        End Get
        Set(ByVal Value As String)
            _A2 = Value
        End Set
    End Property

    Private _A3 As String = String.Empty
    Public Property A3() As String
        Get
            Return _A3
        End Get
        Set(ByVal Value As String)
            _A3 = Value
        End Set
    End Property

    Private _A4 As String = String.Empty
    Public Property A4() As String
        Get
            Return _A4
        End Get
        Set(ByVal Value As String)
            _A4 = Value
        End Set
    End Property




#End Region

#End Region

#Region "Methods to load object with data from EE data area"
    ''' <summary>
    ''' Sets or resets any properties that represent program specifc properties that are represented as unique states
    ''' of that property and should be represented with a specific drop-down item and not the 
    ''' base module state',  
    ''' </summary>
    ''' <remarks>
    ''' Pre-Cond: 
    '''     None
    ''' Post-cond:
    '''     Property values match states represented by specific motor programming type or a blank string if no override
    '''</remarks>
    Friend Sub InitFields()
        ' The map is cleared first because the string constructor chains to the EE constructor, so
        ' InitFields runs twice. Re-adding existing keys without clearing would then hit
        ' duplicates.
        m_fields.Clear()

        ' These four keys must exist before ReadFromEE, WriteToEE and LoadProgramNode read or
        ' write them.
        m_fields.Add("vspdmindemand", String.Empty)
        m_fields.Add("vspdmaxdemand", String.Empty)
        m_fields.Add("vspdrotdir", String.Empty)
        m_fields.Add("operatingmode", String.Empty)   ' MPT-29 for RG motor with Module 228 uses a different op mode, straight PWM

    End Sub


    Private mpt29_ee As UserMemory_MPT_29 = Nothing
    ''' ******************************************************************************
    ''' <summary>
    ''' ' Populate the emotor object properties from the EE object passed in
    ''' </summary>
    ''' <remarks>
    ''' Pre-cond:
    '''     ECM_Model object has been created and is blank - no property settings have been made.
    '''     MDL_EE object has been instantiated and populated with values from either a existing but generic MotorProgramming Type
    '''     (Ex. Constant Demand PSC) under the Model Name json.  OR from values in EEPROM from an actual motor being read in.
    ''' Post-cond:
    '''     All the settings represent an actual motor
    ''' </remarks>
    ''' ******************************************************************************
    Public Overrides Sub ReadFromEE()

        '       Get the EE User memory layout for this motor type
        mpt29_ee = myEE

        ' Enum.GetName returns Nothing when the stored number is not a defined member. In that
        ' case these properties become Nothing rather than empty text.
        DemandUnits = [Enum].GetName(GetType(UnitsType), EE.DemandUnits) ' This is the correct/current display value for Desired_Speed

        ' Has to be processed first before the UserMemory items is set... it will some of them!
        m_fields("operatingmode") = [Enum].GetName(GetType(OperatingMode), mpt29_ee.OpMode)
        ContMode = [Enum].GetName(GetType(RegulationMode), mpt29_ee.RegMode)
        HorsePower = [Enum].GetName(GetType(HP), mpt29_ee.Horsepower)
        SpeedRange = [Enum].GetName(GetType(Speed_Range), mpt29_ee.SpeedRange)
        Input = [Enum].GetName(GetType(Ctl_Voltage), mpt29_ee.ControlPowerSource)

        Output = [Enum].GetName(GetType(Output_Mode), mpt29_ee.OutputState)

        Tap0_Demand = mpt29_ee(Tap.T0).ToString
        Tap1_Demand = mpt29_ee(Tap.T1).ToString
        Tap2_Demand = mpt29_ee(Tap.T2).ToString
        Tap3_Demand = mpt29_ee(Tap.T3).ToString
        Tap4_Demand = mpt29_ee(Tap.T4).ToString

        Tap0_RotDir = mpt29_ee.Rotation(Tap.T0).ToString
        Tap1_RotDir = mpt29_ee.Rotation(Tap.T1).ToString
        Tap2_RotDir = mpt29_ee.Rotation(Tap.T2).ToString
        Tap3_RotDir = mpt29_ee.Rotation(Tap.T3).ToString
        Tap4_RotDir = mpt29_ee.Rotation(Tap.T4).ToString

        ' Convert.ToBoolean in WriteToEE accepts "True" or "False" in any case and throws
        ' FormatException on other text. That is why empty text is skipped there.
        TapsFieldAdjustable = mpt29_ee.GetFieldAdjustableTaps().ToString()

        Tap0_OffDelay = mpt29_ee.OffDelay(Tap.T0).ToString()
        Tap1_OffDelay = mpt29_ee.OffDelay(Tap.T1).ToString()
        Tap2_OffDelay = mpt29_ee.OffDelay(Tap.T2).ToString()
        Tap3_OffDelay = mpt29_ee.OffDelay(Tap.T3).ToString()
        Tap4_OffDelay = mpt29_ee.OffDelay(Tap.T4).ToString()

        ' Only taps 0 to 3 have demand limits. Tap 4 has none in memory or in the XML.
        Tap0_LowerLimit = mpt29_ee.DemandLimit(Tap.T0, UserMemory_MPT_29.TapLimit.Lower).ToString
        Tap1_LowerLimit = mpt29_ee.DemandLimit(Tap.T1, UserMemory_MPT_29.TapLimit.Lower).ToString
        Tap2_LowerLimit = mpt29_ee.DemandLimit(Tap.T2, UserMemory_MPT_29.TapLimit.Lower).ToString
        Tap3_LowerLimit = mpt29_ee.DemandLimit(Tap.T3, UserMemory_MPT_29.TapLimit.Lower).ToString
        Tap0_UpperLimit = mpt29_ee.DemandLimit(Tap.T0, UserMemory_MPT_29.TapLimit.Upper).ToString
        Tap1_UpperLimit = mpt29_ee.DemandLimit(Tap.T1, UserMemory_MPT_29.TapLimit.Upper).ToString
        Tap2_UpperLimit = mpt29_ee.DemandLimit(Tap.T2, UserMemory_MPT_29.TapLimit.Upper).ToString
        Tap3_UpperLimit = mpt29_ee.DemandLimit(Tap.T3, UserMemory_MPT_29.TapLimit.Upper).ToString
        ' The PWM demand levels and rotation are kept in m_fields under the lower-case keys that
        ' InitFields creates, not in properties of this class.
        m_fields("vspdmindemand") = mpt29_ee.PWMDemand(UserMemory.PWMDemandLevel.Min).ToString()
        m_fields("vspdmaxdemand") = mpt29_ee.PWMDemand(UserMemory.PWMDemandLevel.Max).ToString()
        m_fields("vspdrotdir") = [Enum].GetName(GetType(Rotation_Direction), mpt29_ee.PWMRotation)


        'Can the user have overrides
        'within the motor Program we are working with
        'sets the parameters to Zero
        m_Overrides.Clear()
        ' The overrides list is cleared just above, so a second read replaces it rather than
        ' adding to it. Each value is kept as text and parsed back as a number in WriteToEE.
        Dim [or] As IDictionaryEnumerator = mpt29_ee.ModelOverrides.GetEnumerator()
        While [or].MoveNext = True
            Dim oItem As New Override

            'The Key “isparamovr (30)”
            'displayed ‘Disallow (param30)’
            If [or].Key.ToString.StartsWith(MemoryMap.ParameterPrefix) Then
                ' The memory-map parameter prefix is stripped for display and storage. For
                ' example, with a prefix P, the key "P30" is kept as "30". WriteToEE adds the
                ' prefix back only when the prefixed name exists in the map.
                oItem.AttribName = Right([or].Key.ToString, Len([or].Key) - Len(MemoryMap.ParameterPrefix))
            Else
                oItem.AttribName = [or].Key.ToString
            End If
            oItem.AttribValue = [or].Value.ToString()
            m_Overrides.Add(oItem)
        End While

        VSpdOn = mpt29_ee.PWMTurnOnPoint.ToString()
        VSpdOff = mpt29_ee.PWMTurnOffPoint.ToString()
        AirflowDemandMax = mpt29_ee.AirflowDemandMax.ToString()
        HighLimitSpeed = mpt29_ee.MultipliersHighLimitSpeed(False).ToString()
        HighLimitRate = mpt29_ee.MultipliersHighLimitRate.ToString()
        AuxOutBlink = mpt29_ee.MultiplierAuxOutBlink(False).ToString()

        A1 = mpt29_ee.DemandConstant_Airflow(UserMemory.ConstantLetter.A1, False).ToString(numberFormatEnUS)
        A2 = mpt29_ee.DemandConstant_Airflow(UserMemory.ConstantLetter.A2, False).ToString(numberFormatEnUS)
        A3 = mpt29_ee.DemandConstant_Airflow(UserMemory.ConstantLetter.A3, False).ToString(numberFormatEnUS)
        A4 = mpt29_ee.DemandConstant_Airflow(UserMemory.ConstantLetter.A4, False).ToString(numberFormatEnUS)

    End Sub

    ''' Pre-cond:
    '''     ECM_Model has been initialized based on reading data from a blank MDL_EE
    ''' 
    Public Overrides Sub WriteToEE()

        '       Should the app type be check here, just in case someone forgot to set model
        '       For instance, should a ECM_PSC model be allowed to be written to an MPT-02?
        '       Perhaps the app_type comes in OK, but MPT number does not match?

        mpt29_ee = myEE
#Region "Set motor properties"

        ' Enum.Parse is case-sensitive and throws ArgumentException when DemandUnits is empty or
        ' not a UnitsType name. That happens before any other field is written.
        mpt29_ee.DemandUnits = [Enum].Parse(GetType(UnitsType), DemandUnits)
        ' GetOpMode never throws. "TSTAT" gives 1, "PWM" gives 0, and anything else, including
        ' empty text, gives 5.
        mpt29_ee.OpMode = GetEnumeration(Of OperatingMode)(GetOpMode(m_fields("operatingmode")).ToString(), "0")
        Dim ContMode = GetEnumeration(Of RegulationMode)(GetContMode(Me.ContMode).ToString(), "0")
        ' SPEED and TORQUE set or clear Constant_Speed_Mode. CFM sets Constant_CFM_Mode and leaves
        ' the speed flag alone. Any other result changes neither flag.
        Select Case ContMode
            Case RegulationMode.SPEED
                mpt29_ee.Constant_Speed_Mode = True
            Case RegulationMode.TORQUE
                mpt29_ee.Constant_Speed_Mode = False
            Case RegulationMode.CFM
                mpt29_ee.Constant_CFM_Mode = True
        End Select

        ' Only set the HorsePower if a value is passed in
        If Not String.IsNullOrEmpty(HorsePower) Then
            ' Empty horsepower leaves the stored value unchanged. Any non-empty name other than
            ' ONEQUARTER throws from GetHorsePower and stops WriteToEE after DemandUnits and
            ' OpMode have already been written.
            mpt29_ee.Horsepower = GetEnumeration(Of HP)(GetHorsePower(HorsePower).ToString(), "0")
        End If

        ' SpeedRange, Input and Output must not be Nothing here, because ToLower is called on
        ' them. Text that matches no case leaves the stored value unchanged.
        Select Case SpeedRange.ToLower
            Case "high"
                mpt29_ee.SpeedRange = UserMemory.Speed_Range.High
            Case "low"
                mpt29_ee.SpeedRange = UserMemory.Speed_Range.Low
        End Select

        Select Case Input.ToLower
            Case "ac"
                mpt29_ee.ControlPowerSource = UserMemory.Ctl_Voltage.AC
            Case "dc"
                mpt29_ee.ControlPowerSource = UserMemory.Ctl_Voltage.DC
        End Select

        Select Case Output.ToLower
            Case "output_off"
                EE.OutputState = UserMemory.Output_Mode.Output_OFF
            Case "output_blink"
                EE.OutputState = UserMemory.Output_Mode.Output_Blink
            Case "output_tach"
                EE.OutputState = UserMemory.Output_Mode.Output_Tach
            Case "output_adjustmode"
                EE.OutputState = UserMemory.Output_Mode.Output_AdjustMode
        End Select

        ' Empty text writes 0. Convert.ToInt16 accepts -32768..32767; it throws OverflowException
        ' outside that range and FormatException on non-numeric text, and either one stops the
        ' write partway.
        mpt29_ee.OffDelay(Tap.T0) = CType(If(String.IsNullOrEmpty(Tap0_OffDelay), 0, Convert.ToInt16(Tap0_OffDelay)), Int16)
        mpt29_ee.OffDelay(Tap.T1) = CType(If(String.IsNullOrEmpty(Tap1_OffDelay), 0, Convert.ToInt16(Tap1_OffDelay)), Int16)
        mpt29_ee.OffDelay(Tap.T2) = CType(If(String.IsNullOrEmpty(Tap2_OffDelay), 0, Convert.ToInt16(Tap2_OffDelay)), Int16)
        mpt29_ee.OffDelay(Tap.T3) = CType(If(String.IsNullOrEmpty(Tap3_OffDelay), 0, Convert.ToInt16(Tap3_OffDelay)), Int16)
        mpt29_ee.OffDelay(Tap.T4) = CType(If(String.IsNullOrEmpty(Tap4_OffDelay), 0, Convert.ToInt16(Tap4_OffDelay)), Int16)

        mpt29_ee(Tap.T0) = CType(If(String.IsNullOrEmpty(Tap0_Demand), 0, Convert.ToInt16(Tap0_Demand)), Int16)
        mpt29_ee(Tap.T1) = CType(If(String.IsNullOrEmpty(Tap1_Demand), 0, Convert.ToInt16(Tap1_Demand)), Int16)
        mpt29_ee(Tap.T2) = CType(If(String.IsNullOrEmpty(Tap2_Demand), 0, Convert.ToInt16(Tap2_Demand)), Int16)
        mpt29_ee(Tap.T3) = CType(If(String.IsNullOrEmpty(Tap3_Demand), 0, Convert.ToInt16(Tap3_Demand)), Int16)
        mpt29_ee(Tap.T4) = CType(If(String.IsNullOrEmpty(Tap4_Demand), 0, Convert.ToInt16(Tap4_Demand)), Int16)

        ' Empty rotation text writes Forward.
        mpt29_ee.Rotation(Tap.T0) = If(String.IsNullOrEmpty(Tap0_RotDir), Rotation_Direction.Forward, GetEnumeration(Of Rotation_Direction)(Tap0_RotDir, ""))
        mpt29_ee.Rotation(Tap.T1) = If(String.IsNullOrEmpty(Tap1_RotDir), Rotation_Direction.Forward, GetEnumeration(Of Rotation_Direction)(Tap1_RotDir, ""))
        mpt29_ee.Rotation(Tap.T2) = If(String.IsNullOrEmpty(Tap2_RotDir), Rotation_Direction.Forward, GetEnumeration(Of Rotation_Direction)(Tap2_RotDir, ""))
        mpt29_ee.Rotation(Tap.T3) = If(String.IsNullOrEmpty(Tap3_RotDir), Rotation_Direction.Forward, GetEnumeration(Of Rotation_Direction)(Tap3_RotDir, ""))
        mpt29_ee.Rotation(Tap.T4) = If(String.IsNullOrEmpty(Tap4_RotDir), Rotation_Direction.Forward, GetEnumeration(Of Rotation_Direction)(Tap4_RotDir, ""))


        ' Limits are bytes, 0..255. Text such as "256" or "-1" throws OverflowException. Only taps
        ' 0 to 3 carry limits.
        mpt29_ee.DemandLimit(Tap.T0, UserMemory_MPT_29.TapLimit.Lower) = CByte(If(String.IsNullOrEmpty(Tap0_LowerLimit), 0, Convert.ToByte(Tap0_LowerLimit)))
        mpt29_ee.DemandLimit(Tap.T1, UserMemory_MPT_29.TapLimit.Lower) = CByte(If(String.IsNullOrEmpty(Tap1_LowerLimit), 0, Convert.ToByte(Tap1_LowerLimit)))
        mpt29_ee.DemandLimit(Tap.T2, UserMemory_MPT_29.TapLimit.Lower) = CByte(If(String.IsNullOrEmpty(Tap2_LowerLimit), 0, Convert.ToByte(Tap2_LowerLimit)))
        mpt29_ee.DemandLimit(Tap.T3, UserMemory_MPT_29.TapLimit.Lower) = CByte(If(String.IsNullOrEmpty(Tap3_LowerLimit), 0, Convert.ToByte(Tap3_LowerLimit)))
        mpt29_ee.DemandLimit(Tap.T0, UserMemory_MPT_29.TapLimit.Upper) = CByte(If(String.IsNullOrEmpty(Tap0_UpperLimit), 0, Convert.ToByte(Tap0_UpperLimit)))
        mpt29_ee.DemandLimit(Tap.T1, UserMemory_MPT_29.TapLimit.Upper) = CByte(If(String.IsNullOrEmpty(Tap1_UpperLimit), 0, Convert.ToByte(Tap1_UpperLimit)))
        mpt29_ee.DemandLimit(Tap.T2, UserMemory_MPT_29.TapLimit.Upper) = CByte(If(String.IsNullOrEmpty(Tap2_UpperLimit), 0, Convert.ToByte(Tap2_UpperLimit)))
        mpt29_ee.DemandLimit(Tap.T3, UserMemory_MPT_29.TapLimit.Upper) = CByte(If(String.IsNullOrEmpty(Tap3_UpperLimit), 0, Convert.ToByte(Tap3_UpperLimit)))
        'quick workaround to prevent InvalidCastException when value is empty string
        If Not String.IsNullOrEmpty(TapsFieldAdjustable) Then mpt29_ee.SetFieldAdjustableTaps(Convert.ToBoolean(TapsFieldAdjustable))

        mpt29_ee.PWMDemand(UserMemory.PWMDemandLevel.Min) = If(String.IsNullOrEmpty(m_fields("vspdmindemand")), CShort(0), Convert.ToInt16(m_fields("vspdmindemand")))
        mpt29_ee.PWMDemand(UserMemory.PWMDemandLevel.Max) = If(String.IsNullOrEmpty(m_fields("vspdmaxdemand")), CShort(0), Convert.ToInt16(m_fields("vspdmaxdemand")))
        ' Empty VSpdRotDir keeps the stored PWM rotation. Non-empty text must be CW or CCW.
        If Not String.IsNullOrEmpty(VSpdRotDir) Then
            mpt29_ee.PWMRotation = GetEnumeration(Of Rotation_Direction)(VspdRotationDirection(VSpdRotDir).ToString, "0")
        End If
        mpt29_ee.AirflowDemandMax = If(String.IsNullOrEmpty(AirflowDemandMax), CShort(0), Int16.Parse(AirflowDemandMax))

        mpt29_ee.MultipliersHighLimitSpeed(False) = If(String.IsNullOrEmpty(HighLimitSpeed), CShort(0), Int16.Parse(HighLimitSpeed))
        mpt29_ee.MultipliersHighLimitRate = If(String.IsNullOrEmpty(HighLimitRate), CShort(0), Int16.Parse(HighLimitRate))
        mpt29_ee.PWMTurnOnPoint = If(String.IsNullOrEmpty(VSpdOn), CShort(0), Int16.Parse(VSpdOn))
        mpt29_ee.PWMTurnOffPoint = If(String.IsNullOrEmpty(VSpdOff), CShort(0), Int16.Parse(VSpdOff))
        mpt29_ee.MultiplierAuxOutBlink(False) = If(String.IsNullOrEmpty(AuxOutBlink), 0D, Double.Parse(AuxOutBlink))

        ' Empty A1 and A3 default to 1, and empty A2 and A4 default to 0. Every other numeric
        ' field defaults to 0.
        mpt29_ee.A1 = If(String.IsNullOrEmpty(A1), 1D, Double.Parse(A1, numberFormatEnUS))
        mpt29_ee.A2 = If(String.IsNullOrEmpty(A2), 0D, Double.Parse(A2, numberFormatEnUS))
        mpt29_ee.A3 = If(String.IsNullOrEmpty(A3), 1D, Double.Parse(A3, numberFormatEnUS))
        mpt29_ee.A4 = If(String.IsNullOrEmpty(A4), 0D, Double.Parse(A4, numberFormatEnUS))

#End Region

        ' Do this also to the models memory map, and any overrides in table data
        Dim sParam As String
        For Each o As Override In m_Overrides
            ' Entries that are Nothing are skipped rather than failing the write.
            If o Is Nothing Then Continue For

            sParam = o.AttribName
            Dim sValue As String = o.AttribValue

            ' Reverses the strip in ReadFromEE. A bare name that the map does not know with the
            ' prefix is used as it is, so non-parameter overrides keep their own names.
            If EE.ParameterExist(MemoryMap.ParameterPrefix & sParam) Then sParam = MemoryMap.ParameterPrefix & sParam

            'Set this param attribute falag as an override
            mpt29_ee.Override(sParam) = True

            'Retrieve this parameters value based on its size and
            'bit offset and then mask bits based on size
            Select Case mpt29_ee.GetParameterSize(sParam)
                ' Byte parameters keep only the low 8 bits of an Int16. For example, "300" stores
                ' 44 and "-1" stores 255. Text outside -32768..32767 throws OverflowException.
                Case "B"
                    mpt29_ee.ByteValueAt(sParam) = Convert.ToByte(Int16.Parse(sValue) And &HFF)
                ' Word parameters keep the low 16 bits of an Int32. For example, "70000" stores
                ' 4464 and "-1" stores 65535.
                Case "W"
                    mpt29_ee.WordValueAt(sParam) = Int32.Parse(sValue) And &HFFFF
                ' Long-word values are written with no mask. The text must fit a Long.
                Case "L"
                    mpt29_ee.LongWordValueAt(sParam) = Long.Parse(sValue)
                ' Any size code other than B, W or L is treated as a byte, masked the same way but
                ' parsed as Int32.
                Case Else
                    mpt29_ee.ByteValueAt(sParam) = Convert.ToByte(Int32.Parse(sValue) And &HFF)
            End Select

        Next
        ' Runs after the overrides, so the units chosen in the model are the last units value
        ' written in this call.
        WriteDemandUnitsToEE()

    End Sub

    ''' <summary>
    ''' Used to convert description as stored in database into HP Enum
    ''' </summary>
    ''' <param name="strHP"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetHorsePower(ByVal strHP As String) As Int16
        ' The name is upper-cased first, so "OneQuarter" and "onequarter" both give 2. Every other
        ' name throws InvalidEnumArgumentException.
        Select Case strHP.ToUpper
            Case "ONEQUARTER" : Return CType(2, Int16)
            Case Else
                Throw New InvalidEnumArgumentException
        End Select
    End Function

    ''' <summary>
    ''' Used to convert description as stored in database into OperatingMode Enum
    ''' </summary>
    ''' <param name="strOpMode">MPT's opmode value to match to Enum</param>
    ''' <returns>value of OpMode enum to use ot set the MemoryMap opmode</returns>
    ''' <remarks></remarks>
    Private Function GetOpMode(ByVal strOpMode As String) As Int16

        ' The comparison is case-sensitive, so "tstat" falls through to 5.
        Select Case strOpMode
            Case "TSTAT" : Return CType(1, Int16)
            Case "PWM" : Return CType(0, Int16)
            Case Else : Return CType(5, Int16)  'UserMemory.OperatingMode.Speed
        End Select
    End Function

    ''' <summary>
    '''  Used to convert description as stored in database into ContMode Enum
    ''' </summary>
    ''' <param name="strContMode"></param>
    ''' <returns>value of ContMode enum to use ot set MemroyMap contmode</returns>
    ''' <remarks></remarks>
    Private Function GetContMode(ByVal strContMode As String) As Int16
        ' The comparison is case-sensitive. "SPEED" gives 2, "CFM" gives 1, and any other text,
        ' including "speed", gives 0.
        Select Case strContMode
            Case "SPEED" : Return CType(2, Int16)
            Case "CFM" : Return CType(1, Int16)
            Case Else : Return CType(0, Int16)  '"TORQUE"
        End Select
    End Function

    ''' <summary>
    ''' Used to convert description as stored in database into VspdRotDir Enum
    ''' </summary>
    ''' <param name="strRot">rot dir used to set VSpd Rot Dir Enum</param>
    ''' <returns>Enum value for memory map vspd rot dir property</returns>
    ''' <remarks></remarks>
    Private Function VspdRotationDirection(ByVal strRot As String) As Int16
        ' The comparison is case-sensitive. Only "CW" (0) and "CCW" (1) are accepted, and any
        ' other text throws InvalidEnumArgumentException.
        Select Case strRot
            Case "CW" : Return CType(0, Int16)
            Case "CCW" : Return CType(1, Int16)
            Case Else
                Throw New InvalidEnumArgumentException
        End Select
    End Function

    ''' <summary>
    ''' Sets the EE Demand Units property based on settings selected in UI
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub WriteDemandUnitsToEE()
        ' Matching is case-sensitive against the enum names. Text that matches none of them leaves
        ' DemandUnits as set at the start of WriteToEE.
        Select Case DemandUnits
            Case UnitsType.Percent.ToString
                m_EE.DemandUnits = UnitsType.Percent
            Case UnitsType.English.ToString
                m_EE.DemandUnits = UnitsType.English
            Case UnitsType.Metric.ToString
                m_EE.DemandUnits = UnitsType.Metric
        End Select

    End Sub


#End Region

#Region "Serialization Methods"


    Private Function NewElementNode(ByVal pName As String, ByVal pValue As String, Optional schemaVersion As Int32 = 1) As Xml.Linq.XElement
        ' schemaVersion defaults to 1, so nodes written without SchemaVer are never encoded. The
        ' loader reads those same nodes (notes, editedBy, horsepower, guid, pgmvolts and so on) as
        ' raw InnerText, so adding SchemaVer here also needs DecodeText there.
        Return New Xml.Linq.XElement(pName, EncodeXMLValue(pValue, schemaVersion))
    End Function


    Private Function EncodeXMLValue(ByVal Value As String, Optional schemaVersion As Int32 = 1) As String
        Dim Result As String
        ' Encoding starts at schema 7. This must match LoadProgramNode, which passes DriveMotor
        ' True to DecodeText from version 7 on. Moving only one of the two thresholds breaks the
        ' round trip for every value written with SchemaVer.
        If schemaVersion > 6 Then
            Result = UserMemory.Encode(Value)
        Else
            Result = Value
        End If

        Return Result
    End Function


    ''' <summary>
    ''' Serializes the object into the proper XML for saving to the xml file.  
    ''' </summary>
    ''' <param name="ID">the ID number of the motor as found in the XML file.</param>
    ''' <param name="SchemaVer">the version of the XML Schema that is being saved to.</param>
    ''' <param name="MotorProgramName">the name of the motor that is being saved.</param>
    ''' <param name="IndentSpaces">the amount of indentation needed for the text to be saved.</param>
    ''' <returns>XML string representing this object.</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetXML(ByVal ID As Short, ByVal SchemaVer As Integer, Optional ByVal MotorProgramName As String = "", Optional ByVal IndentSpaces As Short = 0) As String
        Dim XMLstring As String = String.Empty

        'Instantiate a new XElement that has a name of "motorProgram" with the attribute of "id" with value ID
        Dim program As Xml.Linq.XElement = New Xml.Linq.XDocument(New Xml.Linq.XElement("motorProgram", New Xml.Linq.XAttribute("id", ID), New Xml.Linq.XAttribute("name", MdlName))).Root
        Dim o As Xml.Linq.XElement
        'Select statement that adds publication status as it needs to be added and switched 
        Select Case PublicationStatus
            Case ECM_Model.PubState.Undefined
                program.Add(NewElementNode("publicationStatus", "Undefined"))
            Case ECM_Model.PubState.Deleted
                program.Add(NewElementNode("publicationStatus", "Deleted"))
            Case ECM_Model.PubState.Published
                program.Add(NewElementNode("publicationStatus", "Published"))
            Case ECM_Model.PubState.Current
                program.Add(NewElementNode("publicationStatus", "Current"))
            Case ECM_Model.PubState.Archived
                program.Add(NewElementNode("publicationStatus", "Archived"))
        End Select
        ' If Environment.UserName throws or returns empty text, the editor is written as
        ' "Unknown".
        Try
            XMLstring = ""
            XMLstring = Environment.UserName()
        Catch ex As Exception

        Finally
            If XMLstring = "" Then
                XMLstring = "Unknown"
            End If
        End Try
        'Needed to differentiate from what the program does and what the user does
        If String.IsNullOrEmpty(MotorProgramName) And MdlName = MotorProgramName Then
            program.Add(NewElementNode("editedBy", XMLstring))
            program.Add(NewElementNode("lastEdited", DateTime.Now.ToString(cultureInvariant)))
        Else
            program.Add(NewElementNode("editedBy", Me.Editor))
            If String.IsNullOrEmpty(Me.LastEdited) Then
                program.Add(NewElementNode("lastEdited", DateTime.Now.ToString(cultureInvariant)))
            Else
                ' LastEdited is a string with nothing specific about its format; 
                ' Attempt to reformat it with invariant culture format so that all date & time strings 
                ' inserted into file xml's are standardized to indepent of current machine & locale settings to be readble across entire system
                Dim parsedDateValue As DateTime = DateTime.MinValue

                ' A LastEdited value that does not parse is written back unchanged rather than
                ' dropped.
                If ParseToDateTime(Me.LastEdited, parsedDateValue) Then
                    program.Add(NewElementNode("lastEdited", parsedDateValue.ToString(cultureInvariant)))
                Else
                    program.Add(NewElementNode("lastEdited", Me.LastEdited))
                End If
            End If

        End If
        program.Add(NewElementNode("notes", Me.Notes))
        program.Add(NewElementNode("oemprtnbr", Me.OEMPartNumber))
        program.Add(NewElementNode("rpnbr", Me.RPartNumber))
        ' The checksum is always written as "0". The value loaded into Checksum is not written
        ' back.
        program.Add(NewElementNode("checksum", "0"))
        program.Add(NewElementNode("horsepower", Me.HorsePower))
        ' From here on SchemaVer is passed, so these values are encoded at schema 7 and above. The
        ' nodes above are not.
        program.Add(NewElementNode("operatingMode", Me.OpMode, SchemaVer))
        program.Add(NewElementNode("controlMode", Me.ContMode, SchemaVer))
        program.Add(NewElementNode("guid", EE.GUID_ee.ToString))
        program.Add(NewElementNode("pgmvolts", EE.ProgramExpectedVoltage(True, "")))
        program.Add(NewElementNode("speedRange", Me.SpeedRange, SchemaVer))
        program.Add(NewElementNode("input", Me.Input, SchemaVer))
        program.Add(NewElementNode("inputVoltage", Me.InputVoltage, SchemaVer))
        program.Add(NewElementNode("output", Me.Output, SchemaVer))
        program.Add(NewElementNode("t0Demand", Me.Tap0_Demand, SchemaVer))
        program.Add(NewElementNode("t1Demand", Me.Tap1_Demand, SchemaVer))
        program.Add(NewElementNode("t2Demand", Me.Tap2_Demand, SchemaVer))
        program.Add(NewElementNode("t3Demand", Me.Tap3_Demand, SchemaVer))
        program.Add(NewElementNode("t4Demand", Me.Tap4_Demand, SchemaVer))
        program.Add(NewElementNode("t0RotDir", Me.Tap0_RotDir, SchemaVer))
        program.Add(NewElementNode("t1RotDir", Me.Tap1_RotDir, SchemaVer))
        program.Add(NewElementNode("t2RotDir", Me.Tap2_RotDir, SchemaVer))
        program.Add(NewElementNode("t3RotDir", Me.Tap3_RotDir, SchemaVer))
        program.Add(NewElementNode("t4RotDir", Me.Tap4_RotDir, SchemaVer))
        program.Add(NewElementNode("t0OffDelay", Me.Tap0_OffDelay, SchemaVer))
        program.Add(NewElementNode("t1OffDelay", Me.Tap1_OffDelay, SchemaVer))
        program.Add(NewElementNode("t2OffDelay", Me.Tap2_OffDelay, SchemaVer))
        program.Add(NewElementNode("t3OffDelay", Me.Tap3_OffDelay, SchemaVer))
        program.Add(NewElementNode("t4OffDelay", Me.Tap4_OffDelay, SchemaVer))
        program.Add(NewElementNode("t0LowerLimit", Me.Tap0_LowerLimit, SchemaVer))
        program.Add(NewElementNode("t1LowerLimit", Me.Tap1_LowerLimit, SchemaVer))
        program.Add(NewElementNode("t2LowerLimit", Me.Tap2_LowerLimit, SchemaVer))
        program.Add(NewElementNode("t3LowerLimit", Me.Tap3_LowerLimit, SchemaVer))
        program.Add(NewElementNode("t0UpperLimit", Me.Tap0_UpperLimit, SchemaVer))
        program.Add(NewElementNode("t1UpperLimit", Me.Tap1_UpperLimit, SchemaVer))
        program.Add(NewElementNode("t2UpperLimit", Me.Tap2_UpperLimit, SchemaVer))
        program.Add(NewElementNode("t3UpperLimit", Me.Tap3_UpperLimit, SchemaVer))
        program.Add(NewElementNode("tapsadjustable", Me.TapsFieldAdjustable, SchemaVer))
        program.Add(NewElementNode("VSpdMinDemand", Me.VSpdMinDemand, SchemaVer))
        program.Add(NewElementNode("VSpdMaxDemand", Me.VSpdMaxDemand, SchemaVer))
        program.Add(NewElementNode("VSpdRotDir", Me.VSpdRotDir, SchemaVer))
        program.Add(NewElementNode("PWMSignalRange", Me.PWMSignalRange, SchemaVer))
        program.Add(NewElementNode("VSpdOn", Me.VSpdOn, SchemaVer))
        program.Add(NewElementNode("VSpdOff", Me.VSpdOff, SchemaVer))
        program.Add(NewElementNode("HiLimitSpeed", Me.HighLimitSpeed, SchemaVer))
        program.Add(NewElementNode("HiLimitRate", Me.HighLimitRate, SchemaVer))
        program.Add(NewElementNode("AuxOutBlink", Me.AuxOutBlink, SchemaVer))
        program.Add(NewElementNode("DemandUnits", Me.DemandUnits, SchemaVer))
        program.Add(NewElementNode("AirflowDemandMax", Me.AirflowDemandMax, SchemaVer))
        program.Add(NewElementNode("A1", Me.A1, SchemaVer))
        program.Add(NewElementNode("A2", Me.A2, SchemaVer))
        program.Add(NewElementNode("A3", Me.A3, SchemaVer))
        program.Add(NewElementNode("A4", Me.A4, SchemaVer))
        ' Passes 1 so the label definition, already taken from EncodedReportDefinition, is never
        ' encoded a second time. From version 12 the loader puts the text straight back into
        ' EncodedReportDefinition.
        program.Add(NewElementNode("labelDesign", EE.Label.EncodedReportDefinition, 1))
        program.Add(NewElementNode("labelDistDesign", EE.LabelDistributor.EncodedReportDefinition, 1))

        o = New Xml.Linq.XElement("overrides")
        ' Nothing entries are skipped. Each remaining override is written as one override element,
        ' in list order.
        For Each ov As Override In mOverrides
            If ov Is Nothing Then Continue For
            ' The override XML is built as text and parsed back. From schema 7 the encoded name
            ' and value are spliced in. At schema 6 or below the raw text goes in, so a name or
            ' value holding markup characters such as "<" or "&" makes XElement.Parse throw
            ' XmlException.
            Dim oXMLstring As String = "<override>" &
                        "<attribName>" & EncodeXMLValue(ov.AttribName, SchemaVer) & "</attribName>" &
                        "<attribValue>" & EncodeXMLValue(ov.AttribValue, SchemaVer) & "</attribValue>" &
                        "</override>"

            o.Add(Xml.Linq.XElement.Parse(oXMLstring))
        Next
        program.Add(o)
        'This turns everything into a string format that is more easily readable
        Return program.ToString & vbCrLf

    End Function


#End Region

#Region "Deserialization"


    ''' <summary>
    ''' Defaults for older schema versions are set before the nodes are read. A node present in the
    ''' file replaces its default, and a node missing from the file keeps it.
    ''' </summary>
    Public Overrides Sub LoadProgramNode(ByVal element As Xml.XmlElement, ByVal schemaVersion As Integer)

        Dim DriveMotor As Boolean = False
        'compatibility support for different schema versions
        If schemaVersion < 2 Then  'Guid did not exist until 2
            ' Files before version 2 have no guid node, so each load of such a file gets a new
            ' GUID.
            EE.GUID_ee = Guid.NewGuid
        End If
        If schemaVersion < 3 Then  'ee(true, "") did not exist until 3
            EE.ProgramExpectedVoltage(True, "") = "any"
            EE.Label.ReportDefinition = ""
        End If

        ' Files before version 5 have no PWM demand nodes. The maximum starts at "255" and the
        ' minimum and rotation start empty.
        If schemaVersion < 5 Then
            VSpdMinDemand = ""
            VSpdMaxDemand = "255"
            VSpdRotDir = ""
        End If

        ' DriveMotor selects decoding in DecodeText. It is True from version 7 on, matching the
        ' versions GetXML encodes.
        If schemaVersion < 7 Then
            DriveMotor = False
        Else
            DriveMotor = True
        End If

        ' Files before version 8 get Low for both PWMSignalRange and SpeedRange unless their own
        ' nodes say otherwise.
        If schemaVersion < 8 Then
            Me.InputVoltage = ""
            Me.PWMSignalRange = "Low"
            Me.SpeedRange = "Low"
        End If

        If schemaVersion < 10 Then
            Me.EE.LabelDistributor.ReportDefinition = ""
        End If

        If schemaVersion < 11 Then
            Me.OEMPartNumber = ""
        End If

        ' Node names are matched in lower case, so the mixed-case names written by GetXML match.
        ' Unknown nodes are ignored, and a repeated node overwrites the earlier one.
        For Each node As Xml.XmlNode In element.ChildNodes
            Select Case node.Name.ToLower
                'Standard Needed information from the XMl
                Case "publicationstatus" : Me.PublicationStatus = GetPublicationStatus(node.InnerText)
                Case "editedby" : Editor = node.InnerText
                Case "lastedited" : LastEdited = node.InnerText
                Case "notes" : Notes = node.InnerText
                Case "oemprtnbr" : Me.OEMPartNumber = node.InnerText
                Case "rpnbr" : RPartNumber = node.InnerText
                Case "checksum" : Checksum = node.InnerText
                    'Running object needed information from XMl
                Case "horsepower" : HorsePower = node.InnerText
                Case "operatingmode" : OpMode = DecodeText(node.InnerText, DriveMotor)
                Case "controlmode" : ContMode = DecodeText(node.InnerText, DriveMotor)
                ' New Guid throws FormatException on malformed text.
                Case "guid" : EE.GUID_ee = New Guid(node.InnerText)
                Case "pgmvolts" : EE.ProgramExpectedVoltage(True, "") = node.InnerText
                Case "speedrange" : SpeedRange = DecodeText(node.InnerText, DriveMotor)
                Case "input" : Me.Input = DecodeText(node.InnerText, DriveMotor)
                Case "inputvoltage" : Me.InputVoltage = DecodeText(node.InnerText, DriveMotor)
                Case "output" : Me.Output = DecodeText(node.InnerText, DriveMotor)
                Case "tapsadjustable" : Me.TapsFieldAdjustable = DecodeText(node.InnerText, DriveMotor)
                Case "t0demand" : Me.Tap0_Demand = DecodeText(node.InnerText, DriveMotor)
                Case "t0rotdir" : Me.Tap0_RotDir = DecodeText(node.InnerText, DriveMotor)
                Case "t0offdelay" : Me.Tap0_OffDelay = DecodeText(node.InnerText, DriveMotor)
                Case "t1demand" : Me.Tap1_Demand = DecodeText(node.InnerText, DriveMotor)
                Case "t1rotdir" : Me.Tap1_RotDir = DecodeText(node.InnerText, DriveMotor)
                Case "t1offdelay" : Me.Tap1_OffDelay = DecodeText(node.InnerText, DriveMotor)
                Case "t2demand" : Me.Tap2_Demand = DecodeText(node.InnerText, DriveMotor)
                Case "t2rotdir" : Me.Tap2_RotDir = DecodeText(node.InnerText, DriveMotor)
                Case "t2offdelay" : Me.Tap2_OffDelay = DecodeText(node.InnerText, DriveMotor)
                Case "t3demand" : Me.Tap3_Demand = DecodeText(node.InnerText, DriveMotor)
                Case "t3rotdir" : Me.Tap3_RotDir = DecodeText(node.InnerText, DriveMotor)
                Case "t3offdelay" : Me.Tap3_OffDelay = DecodeText(node.InnerText, DriveMotor)
                Case "t4demand" : Me.Tap4_Demand = DecodeText(node.InnerText, DriveMotor)
                Case "t4rotdir" : Me.Tap4_RotDir = DecodeText(node.InnerText, DriveMotor)
                Case "t4offdelay" : Me.Tap4_OffDelay = DecodeText(node.InnerText, DriveMotor)
                Case "t0lowerlimit" : Me.Tap0_LowerLimit = DecodeText(node.InnerText, DriveMotor)
                Case "t1lowerlimit" : Me.Tap1_LowerLimit = DecodeText(node.InnerText, DriveMotor)
                Case "t2lowerlimit" : Me.Tap2_LowerLimit = DecodeText(node.InnerText, DriveMotor)
                Case "t3lowerlimit" : Me.Tap3_LowerLimit = DecodeText(node.InnerText, DriveMotor)
                Case "t0upperlimit" : Me.Tap0_UpperLimit = DecodeText(node.InnerText, DriveMotor)
                Case "t1upperlimit" : Me.Tap1_UpperLimit = DecodeText(node.InnerText, DriveMotor)
                Case "t2upperlimit" : Me.Tap2_UpperLimit = DecodeText(node.InnerText, DriveMotor)
                Case "t3upperlimit" : Me.Tap3_UpperLimit = DecodeText(node.InnerText, DriveMotor)
                Case "vspdmindemand" : Me.VSpdMinDemand = DecodeText(node.InnerText, DriveMotor)
                Case "vspdmaxdemand" : Me.VSpdMaxDemand = DecodeText(node.InnerText, DriveMotor)
                Case "vspdrotdir" : VSpdRotDir = DecodeText(node.InnerText, DriveMotor)
                Case "pwmsignalrange" : PWMSignalRange = DecodeText(node.InnerText, DriveMotor)
                Case "airflowdemandmax" : AirflowDemandMax = DecodeText(node.InnerText, DriveMotor)
                Case "a1" : Me.A1 = DecodeText(node.InnerText, DriveMotor)
                Case "a2" : Me.A2 = DecodeText(node.InnerText, DriveMotor)
                Case "a3" : Me.A3 = DecodeText(node.InnerText, DriveMotor)
                Case "a4" : Me.A4 = DecodeText(node.InnerText, DriveMotor)

                    'Labeling
                Case "labeldesign"
                    ' Files older than version 12 hold the decoded label XML. Those files are
                    ' upgraded on load. Files from 12 on are taken as they are.
                    If schemaVersion < 12 Then
                        Dim sDesign As String = DecodeText(node.InnerText, DriveMotor)
                        If sDesign = "" Then
                            EE.Label.EncodedReportDefinition = ""
                        Else 'upgraded to add padding to barcodes- otherwise they get too smudged and unreadable
                            Dim xmlDoc As New XmlDocument
                            ' LoadXml throws XmlException if the decoded design is not well-formed
                            ' XML, which ends the whole load at this node.
                            xmlDoc.LoadXml(sDesign)
                            ' Only the document's top-level nodes are scanned. A drawablepicture
                            ' element nested any deeper is not upgraded, and only its direct
                            ' drawablebarcode children get padding.
                            For Each node1 As XmlNode In xmlDoc.ChildNodes
                                If node1.Name.ToLower = "drawablepicture" Then
                                    For Each node2 As XmlNode In node1
                                        If node2.Name.ToLower = "drawablebarcode" Then 'found one
                                            ' A barcode whose text names datamatrix or qrcode (in
                                            ' any case) gets no padding. Every other barcode gets
                                            ' PaddingLeft and PaddingRight of 10.
                                            If Not node2.InnerText.ToLower().Contains("datamatrix") Then
                                                If Not node2.InnerText.ToLower().Contains("qrcode") Then
                                                    Dim newNode As XmlNode = xmlDoc.CreateElement("PaddingLeft")
                                                    ' InnerText receives the number 10 as the text "10".
                                                    newNode.InnerText = 10
                                                    node2.AppendChild(newNode)

                                                    newNode = xmlDoc.CreateElement("PaddingRight")
                                                    newNode.InnerText = 10
                                                    node2.AppendChild(newNode)
                                                End If
                                            End If
                                        End If
                                    Next
                                End If
                            Next
                            ' The upgraded XML goes into ReportDefinition, the plain form. The
                            ' version 12 path and the empty case use EncodedReportDefinition.
                            EE.Label.ReportDefinition = xmlDoc.OuterXml
                        End If
                    Else
                        EE.Label.EncodedReportDefinition = node.InnerText
                    End If

                ' The distributor label is stored in encoded form for every version, with no
                ' upgrade or decoding.
                Case "labeldistdesign" : EE.LabelDistributor.EncodedReportDefinition = node.InnerText

                Case "vspdon" : VSpdOn = (DecodeText(node.InnerText, DriveMotor))
                Case "vspdoff" : VSpdOff = (DecodeText(node.InnerText, DriveMotor))
                Case "hilimitspeed" : HighLimitSpeed = (DecodeText(node.InnerText, DriveMotor))
                Case "hilimitrate" : HighLimitRate = (DecodeText(node.InnerText, DriveMotor))
                Case "auxoutblink" : AuxOutBlink = (DecodeText(node.InnerText, DriveMotor))
                Case "demandunits" : DemandUnits = (DecodeText(node.InnerText, DriveMotor))

                ' Overrides are appended to mOverrides. The list is not cleared here, and
                ' duplicate names are kept as separate entries.
                Case "overrides"
                    ' Parse any override nodes stored by the subclass implementation model
                    For Each onode As XmlNode In node.ChildNodes
                        Select Case onode.Name.ToLower

                            Case "override"
                                ' Every override element adds an entry, even one without an
                                ' attribName or attribValue child. A missing part keeps the
                                ' default of a new Override.
                                Dim o As New Override
                                For Each pnode As XmlNode In onode.ChildNodes
                                    Select Case pnode.Name.ToLower
                                        Case "attribname" : o.AttribName = DecodeText(pnode.InnerText, DriveMotor)
                                        Case "attribvalue" : o.AttribValue = DecodeText(pnode.InnerText, DriveMotor)
                                    End Select
                                Next
                                mOverrides.Add(o)
                                ' Continues the loop over the children of overrides, not the outer
                                ' node loop.
                                Continue For
                        End Select
                    Next
            End Select
        Next
    End Sub
#End Region
End Class
