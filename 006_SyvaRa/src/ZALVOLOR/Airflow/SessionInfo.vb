Imports System.Xml.Serialization

Namespace ZALVOLOR.Airflow
''' <summary>
''' Session Info contains details about the unit under test
''' </summary>
<Serializable()> Public Class SessionInfo
    ''' <summary>
    ''' Returned by ToString, so a session made with the parameterless constructor shows Nothing
    ''' until Name is set.
    ''' </summary>
    Private _name As String 'name of this session (used for title bar and filenames)
    'workstation that the blower test is conducted on, currently changed to a freeform text during dealer meeting 
    '   keep as a seperate field in case the workstation model is re-introduced

    Private _horsepower As HorsepowerOptions
    Private _nameplateVoltage As VoltageOptions
    Private _serialNumber As String
    Private _blowerID As String
    Private _systemID As String
    Private _directionOfRotation As DirectionOfRotationOptions
    Private _lastEdited As String 'data from blower flash - Last edited:
    Private _editedBy As String 'data from blower flash - Edited by:
    Private _workstation As String
    'begin Blower Specifications
    Private _wheelSize As String '7.OD x 6.3W (inches)
    Private _generalDescription As String 'RFKC-B16 Silver Stone 07/2011
    Private _outletDuctDims As String '13.7x22.4T (inches)
    Private _blowerScrollDesc As String '15.7 OD, 6.3 W (inches) 
    'variables for Motor Specifications
    Private _motorModelNumber As String 'RSSC-6079
    ''' <summary>
    ''' Kept apart from _nameplateVoltage; setting one never updates the other, and both are saved
    ''' separately.
    ''' </summary>
    Private _voltage As String 'nameplate Voltage 115 or 230VAC only (height to narrow for 277 and 460)
    Private _blowerCharData As String 'BL873-A, BL09D-B
    Private _cutbackSpeed As String
    Private _cutbackSlope As CutbackSlopeOptions
    ''' <summary>
    ''' Starts as NONE so a session loaded without this element still holds a defined product type.
    ''' </summary>
    Private _motorProductType As UserMemory.ProductTypes = UserMemory.ProductTypes.NONE
    ''' <summary>
    ''' A session loaded from XML without this element keeps the value 1.
    ''' </summary>
    Private _algorithmVersion As Integer = 1 'default to the original algorithm; need to set to new version if adjusting motor
    ''' <summary>
    ''' Marked XmlIgnore below, so it is never written to XML and every session loaded from a file
    ''' starts with True from this initializer.
    ''' </summary>
    Private _NewAirflowCalcflg As Boolean = True

    ''' <summary>
    ''' Nameplate voltage is not set here and stays Unknown; product type stays NONE and algorithm
    ''' version stays 1.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal horsepower As HorsepowerOptions, ByVal serialNumber As String, ByVal blowerID As String, ByVal systemID As String, ByVal directionOfRotation As DirectionOfRotationOptions, ByVal cutbackSpeed As String, ByVal cutbackSlope As CutbackSlopeOptions)
        MyBase.New()
        _name = name
        _horsepower = horsepower
        _serialNumber = serialNumber
        _blowerID = blowerID
        _systemID = systemID
        _directionOfRotation = directionOfRotation
        _cutbackSpeed = cutbackSpeed
        _cutbackSlope = cutbackSlope
    End Sub

    ''' <summary>
    ''' XmlSerializer needs this parameterless constructor to load saved sessions. Enum fields then
    ''' start at their zero members (CW, FiveHundredths, Unknown) and strings start as Nothing.
    ''' </summary>
    Public Sub New()
    End Sub

    ' <summary>
    ' Is this the First Airflow command?
    ' </summary>
    <XmlIgnore()> _
    Public Property NewAirflowCalcflg() As Boolean
        Get
            Return _NewAirflowCalcflg
        End Get
        Set(ByVal Value As Boolean)
            Me._NewAirflowCalcflg = Value
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the name of this session 
    ''' </summary>
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Horsepower between 1/5 and 1 hp
    ''' </summary>
    <XmlElement(ElementName:="Horsepower", Type:=GetType(HorsepowerOptions))> _
    Public Property Horsepower() As HorsepowerOptions
        Get
            Return _horsepower
        End Get
        Set(ByVal Value As HorsepowerOptions)
            _horsepower = Value
        End Set
    End Property

    <XmlElement(ElementName:="NameplateVoltage", Type:=GetType(VoltageOptions))> _
    Public Property NameplateVoltage() As VoltageOptions
        Get
            Return _nameplateVoltage
        End Get
        Set(ByVal Value As VoltageOptions)
            _nameplateVoltage = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the serial number of the unit under test
    ''' </summary>
    Public Property SerialNumber() As String
        Get
            Return _serialNumber
        End Get
        Set(ByVal Value As String)
            _serialNumber = Value
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the system ID
    ''' </summary>
    Public Property SystemID() As String
        Get
            Return _systemID
        End Get
        Set(ByVal Value As String)
            _systemID = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the direction of rotation when viewing the face of the wheel
    ''' </summary>
    <XmlElement(ElementName:="DirectionOfRotation", Type:=GetType(DirectionOfRotationOptions))> _
    Public Property DirectionOfRotation() As DirectionOfRotationOptions
        Get
            Return _directionOfRotation
        End Get
        Set(ByVal Value As DirectionOfRotationOptions)
            _directionOfRotation = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets Last Edited from the blower specifications.xml file
    ''' </summary>
    Public Property LastEdited() As String
        Get
            Return _lastEdited
        End Get
        Set(ByVal Value As String)
            _lastEdited = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets Last Edited by from the blower specifications.xml file
    ''' </summary>
    Public Property EditedBy() As String
        Get
            Return _editedBy
        End Get
        Set(ByVal Value As String)
            _editedBy = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the workstation
    ''' </summary>
    Public Property Workstation() As String
        Get
            Return _workstation
        End Get
        Set(ByVal Value As String)
            _workstation = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets wheel size - from blower specification flash
    ''' </summary>
    Public Property WheelSize() As String
        Get
            Return _wheelSize
        End Get
        Set(ByVal Value As String)
            _wheelSize = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets general description - from blower specification flash
    ''' </summary>
    Public Property GeneralDescription() As String
        Get
            Return _generalDescription
        End Get
        Set(ByVal Value As String)
            _generalDescription = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets Outlet duct dimensions - from blower specification flash
    ''' </summary>
    Public Property OutletDuctDims() As String
        Get
            Return _outletDuctDims
        End Get
        Set(ByVal Value As String)
            _outletDuctDims = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets description of blower scroll - from blower specification flash
    ''' </summary>
    Public Property BlowerScrollDesc() As String
        Get
            Return _blowerScrollDesc
        End Get
        Set(ByVal Value As String)
            _blowerScrollDesc = Value
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the motor model number
    ''' </summary>
    Public Property MotorModelNumber() As String
        Get
            Return _motorModelNumber
        End Get
        Set(ByVal Value As String)
            _motorModelNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the input Voltage
    ''' </summary>
    Public Property Voltage() As String
        Get
            Return _voltage
        End Get
        Set(ByVal Value As String)
            _voltage = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the cutback speed used during cutback mode
    ''' </summary>
    Public Property CutbackSpeed() As String
        Get
            Return _cutbackSpeed
        End Get
        Set(ByVal Value As String)
            _cutbackSpeed = Value
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the slope used during calculated points when calculating airflow
    ''' </summary>
    <XmlElement(ElementName:="CutbackSlope", Type:=GetType(CutbackSlopeOptions))> _
    Public Property CutbackSlope() As CutbackSlopeOptions
        Get
            Return _cutbackSlope
        End Get
        Set(ByVal Value As CutbackSlopeOptions)
            _cutbackSlope = Value
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the symbol name of the blower fan that matches the fan curve data in the Blower_Fan data file
    ''' </summary>
    Public Property BlowerCharData() As String
        Get
            Return _blowerCharData
        End Get
        Set(ByVal Value As String)
            _blowerCharData = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the blower ID - similar to the blower fan name, but different - maybe replace one day with this
    ''' </summary>
    Public Property BlowerID() As String
        Get
            Return _blowerID
        End Get
        Set(ByVal Value As String)
            _blowerID = Value
        End Set
    End Property

    <XmlElement(ElementName:="MotorProductType", Type:=GetType(UserMemory.ProductTypes))> _
    Public Property MotorProductType() As UserMemory.ProductTypes
        Get
            Return _motorProductType
        End Get
        Set(ByVal Value As UserMemory.ProductTypes)
            _motorProductType = Value
        End Set
    End Property

    '   Cut 899-D, Version 1. Moved Ramp/Hold from level 1 into ECM. New algorithm. 
    '   Cut 8AN-A, Version 2
    Public Property AlgorithmVersion() As Integer
        Get
            Return _algorithmVersion
        End Get
        Set(ByVal Value As Integer)
            _algorithmVersion = Value
        End Set
    End Property

    ''' <summary>
    ''' show the sesssion name as a string rather than using the type name
    ''' </summary>
    Public Overrides Function ToString() As String
        Return _name
    End Function

    Public Enum DirectionOfRotationOptions
        CW
        CCW
    End Enum

    ''' <summary>
    ''' No member is zero, so Horsepower holds an undefined 0 until it is set, and XmlSerializer
    ''' will not write an undefined enum value. XML stores member names, so renaming a member breaks
    ''' older files. The explicit numbers are out of order, so keep each one as it is.
    ''' </summary>
    Public Enum HorsepowerOptions
        OneFifth = 1
        OneFifthSpecial = 17
        OneQuarter = 2
        OneThird = 3
        OneThirdSpecial = 19
        OneThirdExtraSpecial = 67
        OneHalf = 4
        OneHalfSpecial = 20 '20 = 1/2 hp special
        ThreeQuarter = 5
        ThreeQuarterSpecial = 21
        ThreeQuarterExtraSpecial = 69
        One = 6
        OneSpecial = 22 '22 = 1hp special 849 & 8A2.
        OneExtraSpecial = 70 '70 = 1.0 XS for 8AJ & 8AU
        OnePointEight = 7
        OneTwentieth = 37 '1/20th horsepower
        OneFifteenth = 38 '1/15th horsepower
        OneTenth = 39 '1/10th horsepower
        OneSixth = 40 '1/6th horsepower
        OneQuarterSpecial = 18
        OneEighth = 41 '1/8th horsepower
        OneEighthSpecial = 105 '105 = Special 1/8 hp for 84A
    End Enum

    ''' <summary>
    ''' Numbered implicitly from 0 in declared order, so inserting a member renumbers every later
    ''' one. XML keeps names, so renaming a member breaks loading of saved files.
    ''' </summary>
    Public Enum CutbackSlopeOptions
        ' for 4(.4 = 0 oz-in per-per-minute, , 5 = .5 oz-in per-per-minute, 6 = 1.5 oz-in per-per-minute, , 7 = 2 oz-in per-per-minute, , 8 = 3 oz-in per-per-minute) 
        ' use same option selection as CutbackSlope
        FiveHundredths
        OneTenth
        FifteenHundredths
        TwoTenths
        TwentyFiveHundredths
        ThreeTenths
        ThirtyFiveHundredths
        FourTenths
        FourtyFiveHundredths
        FiveTenths
        FiftyFiveHundredths
        SixTenths
        EightTenths
        OnePercent
        OnePointTwo
        OnePointFour
        OnePointSix
        OnePointEight
        TwoPercent
        TwoPointTwo
        TwoPointFour
        TwoPointSix
        TwoPointEight
        OneHundred
    End Enum

    ''' <summary>
    ''' Unknown is 0, the value _nameplateVoltage holds until it is set.
    ''' </summary>
    Public Enum VoltageOptions
        Unknown = 0
        V115 = 1
        V230 = 2
        V277 = 3
        V460 = 4
    End Enum
End Class
End Namespace
