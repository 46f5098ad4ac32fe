' Holds the readings for one point of an airflow map (torque, speed, actual and objective airflow,
' static pressure, input watts) together with display data: color, weight, enabled flag, notes and
' row number. A point can also carry a linked calculated Point and a PointRegressionError.
' PointCollection keeps Points in CollectionBase's InnerList and pairs them with one
' AirflowConstants object. Both Point and PointCollection clone by writing themselves through a
' BinaryFormatter into memory and reading the copy back, so every object reachable from them must
' be marked Serializable. The XmlIgnore attributes keep Color, CalculatedPoint and RegressionError
' out of XML, so color reaches XML only through Color_ARGB.
Imports EcmMath.ZALVOLOR.Math
Imports System.Drawing
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Namespace ZALVOLOR.Airflow

    ''' <summary>
    ''' This class holds on to the information for a single point of an
    ''' Airflow mapping of an ECM
    ''' </summary>
    ''' <remarks>
    ''' Colors are also available as Argb ints, since the Point is used in
    ''' parsing the static pressure data.  The Static Pressure file does not
    ''' contain color info.
    ''' </remarks>
    <Serializable()> Public Class Point
        Implements ICloneable

        ''' <summary>
        ''' Torque is stored as a fraction, and TorquePercent converts it to and from a percentage
        ''' on each access; for example, setting TorquePercent to 75 stores 0.75.
        ''' </summary>
        Private _torque As Double
        Private _speed As Double
        Private _actualAirflow As Double
        Private _objectiveAirflow As Double
        Private _staticPressure As Double
        Private _inputWatts As Double
        ''' <summary>
        ''' New points start enabled unless a caller clears this flag.
        ''' </summary>
        Private _enabled As Boolean = True
        Private _color As Color
        ''' <summary>
        ''' New points start at Normal weight.
        ''' </summary>
        Private _weight As WeightOptions = WeightOptions.Normal
        Private _motorCommand As String
        Private _notes1 As String
        Private _notes2 As String
        Private _notes3 As String
        Private _rowNum As String

        ''' <summary>
        ''' This is a separate Point instance. Cloning copies it deeply along with this point, and
        ''' XML serialization skips it because its property carries XmlIgnore.
        ''' </summary>
        Private _calculatedPoint As Point

        Private _regressionError As PointRegressionError

        Public Property ActualAirflow() As Double
            Get
                Return _actualAirflow
            End Get
            Set(ByVal Value As Double)
                _actualAirflow = Value
            End Set
        End Property

        Public Property Torque() As Double
            Get
                Return _torque
            End Get
            Set(ByVal Value As Double)
                _torque = Value
            End Set
        End Property

        ''' <summary>
        ''' Torque expressed as a percentage.
        ''' </summary>
        Public Property TorquePercent() As Double
            Get
                ' For example, a stored torque of 0.42 reads back as 42.
                Return _torque * 100
            End Get
            Set(ByVal Value As Double)
                _torque = Value / 100
            End Set
        End Property

        Public Property Speed() As Double
            Get
                Return _speed
            End Get
            Set(ByVal Value As Double)
                _speed = Value
            End Set
        End Property

        Public Property ObjectiveAirflow() As Double
            Get
                Return _objectiveAirflow
            End Get
            Set(ByVal Value As Double)
                _objectiveAirflow = Value
            End Set
        End Property

        Public Property StaticPressure() As Double
            Get
                Return _staticPressure
            End Get
            Set(ByVal Value As Double)
                _staticPressure = Value
            End Set
        End Property

        Public Property InputWatts() As Double
            Get
                Return _inputWatts
            End Get
            Set(ByVal Value As Double)
                _inputWatts = Value
            End Set
        End Property

        Public Property Enabled() As Boolean
            Get
                Return _enabled
            End Get
            Set(ByVal Value As Boolean)
                _enabled = Value
            End Set
        End Property

        ''' <summary>
        ''' This is the integer form of the color, so color can survive XML serialization and
        ''' parsing where Color itself is ignored. A round trip through ToArgb and FromArgb keeps
        ''' the ARGB value but gives an unnamed Color, so it will not compare equal to a named color
        ''' such as Color.Red.
        ''' </summary>
        Public Property Color_ARGB() As Integer
            Get
                Return _color.ToArgb
            End Get
            Set(ByVal Value As Integer)
                _color = Color.FromArgb(Value)
            End Set
        End Property

        Public Property Weight() As WeightOptions
            Get
                Return _weight
            End Get
            Set(ByVal Value As WeightOptions)
                _weight = Value
            End Set
        End Property


        ''' <summary>
        ''' XmlIgnore leaves this out of XML, which means serialized points carry their color only
        ''' through Color_ARGB.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> Public Property Color() As Color
            Get
                Return _color
            End Get
            Set(ByVal Value As Color)
                _color = Value
            End Set
        End Property

        Public Property MotorCommand() As String
            Get
                Return _motorCommand
            End Get
            Set(ByVal Value As String)
                _motorCommand = Value
            End Set
        End Property

        Public Property Notes1() As String
            Get
                Return _notes1
            End Get
            Set(ByVal Value As String)
                _notes1 = Value
            End Set
        End Property

        Public Property Notes2() As String
            Get
                Return _notes2
            End Get
            Set(ByVal Value As String)
                _notes2 = Value
            End Set
        End Property

        Public Property Notes3() As String
            Get
                Return _notes3
            End Get
            Set(ByVal Value As String)
                _notes3 = Value
            End Set
        End Property

        Public Property RowNum() As String
            Get
                Return _rowNum
            End Get
            Set(ByVal Value As String)
                _rowNum = Value
            End Set
        End Property

        <Xml.Serialization.XmlIgnore()> Public Property CalculatedPoint() As Point
            Get
                Return _calculatedPoint
            End Get
            Set(ByVal Value As Point)
                _calculatedPoint = Value
            End Set
        End Property

        <Xml.Serialization.XmlIgnore()> Public Property RegressionError() As PointRegressionError
            Get
                Return _regressionError
            End Get
            Set(ByVal Value As PointRegressionError)
                _regressionError = Value
            End Set
        End Property

        ''' <summary>
        ''' XmlSerializer needs this parameterless constructor. It leaves the field defaults in
        ''' place: enabled, Normal weight, zero numbers and Nothing strings.
        ''' </summary>
        Public Sub New()

        End Sub


        ''' <summary>
        ''' This is an ordinary method, not a constructor, and it overwrites readings on an existing
        ''' instance. Objective airflow, static pressure and input watts fall back to 0 when
        ''' omitted. Enabled, weight, notes, motor command, row number and the linked objects are
        ''' left unchanged.
        ''' </summary>
        Public Sub NewTorque(ByVal torque As Double, _
                             ByVal speed As Double, _
                             ByVal actualAirflow As Double, _
                             ByVal color As Color, _
                    Optional ByVal objectiveAirflow As Double = 0, _
                    Optional ByVal staticPressure As Double = 0, _
                    Optional ByVal inputWatts As Double = 0)
            _torque = torque
            _speed = speed
            _actualAirflow = actualAirflow
            _color = color
            _objectiveAirflow = objectiveAirflow
            _staticPressure = staticPressure
            _inputWatts = inputWatts
        End Sub

        ''' <summary>
        ''' NewAirflow sets the same fields as NewTorque but makes objective airflow required and
        ''' torque optional. Its positional order is speed, actual airflow, objective airflow,
        ''' color, so callers must not swap it with NewTorque's order.
        ''' </summary>
        Public Sub NewAirflow(ByVal speed As Double, _
                              ByVal actualAirflow As Double, _
                              ByVal objectiveAirflow As Double, _
                              ByVal color As Color, _
                     Optional ByVal torque As Double = 0, _
                     Optional ByVal staticPressure As Double = 0, _
                     Optional ByVal inputWatts As Double = 0)
            _speed = speed
            _actualAirflow = actualAirflow
            _objectiveAirflow = objectiveAirflow
            _color = color
            _torque = torque
            _staticPressure = staticPressure
            _inputWatts = inputWatts
        End Sub

        Public Function ToCurvePoint() As CurvePoint
            ' This passes torque as the stored fraction, not the percentage, and always passes 1
            ' as the fifth argument whatever Weight or Enabled hold.
            Return New CurvePoint(Me.Speed, Me.Torque, Me.ActualAirflow, Me.ObjectiveAirflow, 1)
        End Function

        Public Overridable Function Clone() As Object Implements ICloneable.Clone
            ' Serializing the whole object graph gives the copy its own CalculatedPoint and
            ' RegressionError instead of shared references. If any reachable type is not
            ' serializable, Serialize throws.
            Dim ms As New MemoryStream()
            Dim bf As New BinaryFormatter()
            bf.Serialize(ms, Me)

            ' The stream must be rewound first, because after Serialize the position sits at the
            ' end and Deserialize would have nothing to read.
            ms.Seek(0, SeekOrigin.Begin)
            Dim clonedPoint As Point = DirectCast( _
                bf.Deserialize(ms), Point)
            ms.Close()

            Return clonedPoint
        End Function

        ''' <summary>
        '''     Weighting options for a point.
        ''' </summary>
        Public Enum WeightOptions
            Normal = 0
            Low = 1
            High = 2
        End Enum

    End Class


    ''' <summary>
    '''     Holds on to the linear and r2 errors for each point.
    '''     DisplayError represents one of the errors used to determine
    '''     which points to display.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> Public Class PointRegressionError

        ''' <summary>
        ''' These three values are set together by the constructor, and each can be changed
        ''' separately through its property.
        ''' </summary>
        Private _linearError As Single
        Private _r2Error As Single
        Private _displayError As Single


        Public Property LinearError() As Single
            Get
                Return _linearError
            End Get
            Set(ByVal Value As Single)
                _linearError = Value
            End Set
        End Property

        Public Property R2Error() As Single
            Get
                Return _r2Error
            End Get
            Set(ByVal Value As Single)
                _r2Error = Value
            End Set
        End Property

        ''' <summary>
        '''     One of the two errors defined above.  The choice to display
        '''         is held in RegressionInfo.RegressionAlgorithm enumeration.
        ''' </summary>
        Public Property DisplayError() As Single
            Get
                Return _displayError
            End Get
            Set(ByVal Value As Single)
                _displayError = Value
            End Set
        End Property

        ''' <summary>
        ''' If displayError is omitted it starts at 0. All three values are assigned through the
        ''' public properties.
        ''' </summary>
        Public Sub New(ByVal linearError As Single, _
                       ByVal r2Error As Single, _
              Optional ByVal displayError As Single = 0)
            Me.LinearError = linearError
            Me.R2Error = r2Error
            Me.DisplayError = displayError
        End Sub

    End Class


    ''' <summary>
    ''' Holding collection for the Points objects.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> Public Class PointCollection
        Inherits CollectionBase
        Implements ICloneable
        ''' <summary>
        ''' This initializer runs on both constructors, so a newly built collection always has
        ''' constants. When BinaryFormatter deserializes a collection, the field instead takes the
        ''' value written in the stream.
        ''' </summary>
        Private _airFlowConstants As New AirflowConstants

        Sub New()
            'get the default constants -- so, the constants are never null
        End Sub

        ''' <summary>
        ''' Each point is cloned, so the new collection shares no Point instances with the source.
        ''' The constants are not copied, though: they are replaced with a fresh default
        ''' AirflowConstants.
        ''' </summary>
        Sub New(ByVal Points As PointCollection)

            For Each point As Point In Points
                Me.Add(DirectCast(point.Clone, Point))
            Next

            'get the default constants -- so, the constants are never null
            Me.AirFlowConstants = New AirflowConstants
        End Sub

        Public Function Add(ByVal point As Point) As Integer
            ' This returns the zero-based position of the newly appended point.
            Return Me.InnerList.Add(point)
        End Function

        Public Sub Remove(ByVal point As Point)
            ' ArrayList.Remove matches with Equals. Point does not override Equals, so this
            ' removes the first entry that is this very instance and does nothing if the point is
            ' absent.
            Me.InnerList.Remove(point)
        End Sub

        <Xml.Serialization.XmlElement("Points")> Default Public Overloads Property Item(ByVal index As Integer) As Point
            Get
                ' An index outside 0 to Count - 1 makes the InnerList lookup throw.
                Return DirectCast(Me.InnerList(index), Point)
            End Get
            Set(ByVal Value As Point)

            End Set
        End Property

        ''' <summary>
        ''' Matching uses Is (reference identity), so a cloned copy of a listed point returns -1.
        ''' When there is a match, the first position found is returned.
        ''' </summary>
        Public Function IndexOf(ByVal point As Point) As Integer
            Dim index As Integer = -1
            For i As Integer = 0 To Me.InnerList.Count - 1
                If Me.InnerList(i) Is point Then
                    index = i
                    Exit For
                End If
            Next
            Return index
        End Function

        Public Overridable Function Clone() As Object Implements ICloneable.Clone
            'this is probably not the most efficient way to clone this object,
            'but it works
            Dim ms As New MemoryStream()
            Dim bf As New BinaryFormatter()
            ' This serializes the points and the AirflowConstants together, so unlike the copy
            ' constructor, Clone carries the constants over instead of resetting them to defaults.
            bf.Serialize(ms, Me)

            ms.Seek(0, SeekOrigin.Begin)
            Dim clonedPoints As PointCollection = DirectCast( _
                bf.Deserialize(ms), PointCollection)
            ms.Close()

            Return clonedPoints
        End Function

        ''' <summary>
        ''' This is written to XML as an AirflowConstants element next to the Points elements.
        ''' </summary>
        <Xml.Serialization.XmlElement("AirflowConstants")> Public Property AirFlowConstants() As AirflowConstants
            Get
                Return _airFlowConstants
            End Get
            Set(ByVal Value As AirflowConstants)
                _airFlowConstants = Value
            End Set
        End Property

    End Class

End Namespace
