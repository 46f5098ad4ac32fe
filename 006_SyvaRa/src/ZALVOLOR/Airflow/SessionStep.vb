Imports System.Xml.Serialization

Namespace ZALVOLOR.Airflow
''' <summary>
''' A Session Step contains the information regarding a single comfort setting
''' </summary>
<Serializable()> _
Public Class SessionStep
    Implements ICloneable
    Private _operatingMode As OperatingModeOptions
    Private _maxAirflow As Double
    Private _originalPoints As New PointCollection()
    Private _calculatedPoints As New PointCollection()
    ''' <summary>
    ''' Name and CopyFrom start as empty strings, not Nothing.
    ''' </summary>
    Private _name As String = ""
    Private _copyFrom As String = ""
    Private _statErrorAmount As Double = 0.0

    ''' <summary>
    ''' maxAirflow arrives as a Single and is widened to Double, so 0.1F is stored as
    ''' 0.100000001490116, not 0.1.
    ''' </summary>
    Public Sub New(ByVal operatingMode As OperatingModeOptions, ByVal maxAirflow As Single)
        MyBase.New()
        _operatingMode = operatingMode
        _maxAirflow = maxAirflow
    End Sub

    Public Sub New()
    End Sub


    ''' <summary>
    ''' Deep copy through BinaryFormatter, so the copy shares no point collections with this step.
    ''' Every field type, including PointCollection, must be serializable, or Serialize throws.
    ''' </summary>
    Public Overridable Function Clone() As Object Implements ICloneable.Clone
        Dim ms As New System.IO.MemoryStream
        Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        'serialize the object
        bf.Serialize(ms, Me)
        'move the stream pointer to the beginning
        ms.Seek(0, IO.SeekOrigin.Begin)
        'deserialize the object and return the result
        Dim obj As SessionStep
        ' The stream has to be rewound first because Serialize leaves its position at the end,
        ' where Deserialize would find nothing to read.
        obj = DirectCast(bf.Deserialize(ms), SessionStep)
        'close the memory stream
        ms.Close()
        Return obj
    End Function

    ''' <summary>
    ''' Gets or sets the indicator on describing the selected operating mode (either torque or airflow)
    ''' </summary>
    <XmlElement(ElementName:="OperatingMode", Type:=GetType(OperatingModeOptions))> _
    Public Property OperatingMode() As OperatingModeOptions
        Get
            Return _operatingMode
        End Get
        Set(ByVal Value As OperatingModeOptions)
            _operatingMode = Value
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the Maximum Airflow for the selected geometry in CFM
    ''' </summary>
    Public Property MaxAirFlow() As Double
        Get
            Return _maxAirflow
        End Get
        Set(ByVal Value As Double)
            _maxAirflow = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a series of RPM-CFM data points that are measured.  When using torque mode, this will include the MRPM point.
    ''' </summary>
    Public Property OriginalPoints() As PointCollection
        Get
            Return _originalPoints
        End Get
        Set(ByVal Value As PointCollection)
            _originalPoints = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the RPM-CFM data points that are calculated by the program or received from the dealer
    ''' </summary>
    Public Property CalculatedPoints() As PointCollection
        Get
            Return _calculatedPoints
        End Get
        Set(ByVal Value As PointCollection)
            _calculatedPoints = Value
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the set of constants calculated from the original set of points
    ''' </summary>
    Public Property OriginalConstants() As AirflowConstants
        Get
            ' The constants live on the point collection, so assigning OriginalPoints replaces
            ' them too. If OriginalPoints is Nothing, both accessors throw.
            Return _originalPoints.AirFlowConstants
        End Get
        Set(ByVal Value As AirflowConstants)
            _originalPoints.AirFlowConstants = Value
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the set of constants calculated from the calculated set of points  
    ''' </summary>
    Public Property CalculatedConstants() As AirflowConstants
        Get
            ' Same rule as OriginalConstants, tied to whichever collection CalculatedPoints holds.
            Return _calculatedPoints.AirFlowConstants
        End Get
        Set(ByVal Value As AirflowConstants)
            _calculatedPoints.AirFlowConstants = Value
        End Set
    End Property

    ''' <summary>
    ''' the name of the comfort setting (A1/A2/A3/A4)
    ''' </summary>
    Public Property Name As String
        Get
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property

    ''' <summary>
    ''' The comfort setting this copied from (A1/A2/A3/A4)
    ''' </summary>
    Public Property CopyFrom As String
        Get
            Return _copyFrom
        End Get
        Set(ByVal Value As String)
            _copyFrom = Value
        End Set
    End Property

    Public Property StatErrorAmount() As Double
        Get
            Return _statErrorAmount
        End Get
        Set(ByVal Value As Double)
            _statErrorAmount = Value
        End Set
    End Property

    ''' <summary>
    ''' Torque is 0, so a step made with the parameterless constructor starts in torque mode.
    ''' </summary>
    Public Enum OperatingModeOptions
        Torque
        Airflow
    End Enum
End Class
End Namespace
