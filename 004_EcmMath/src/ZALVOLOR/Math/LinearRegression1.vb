' Holds a test curve for torque regression: the point list, seed constants, airflow limit and
' calculation mode, plus two lists of A2 values paired with residuals or errors. DoTest fills
' CurvePoints through Load4248_2 and only then calls Regress. The scaling constants match figures
' in the Kfix curve formula, where speed is multiplied by 22 and the estimate is capped at 65535.
Imports System.Math

Namespace ZALVOLOR.Math
    Partial Public Class LinearRegression1

#Region "Inner Classes and Enums"


        ''' <summary>
        ''' Chooses whether the fit is judged on torque or on airflow; both the field default and
        ''' Load4248_2 pick Torque.
        ''' </summary>
        Public Enum CalcModeOptions
            Torque
            Airflow
        End Enum

        ''' <summary>
        ''' Pairs one A2 value with a residual; both fields are public and can still be written
        ''' after construction.
        ''' </summary>
        Public Class A2ResidualError
            Public A2 As Double
            Public Residual As Double

            Public Sub New(ByVal a2 As Double, ByVal residual As Double)
                Me.A2 = a2
                Me.Residual = residual
            End Sub
        End Class


#End Region

#Region "Constants"
        ''' <summary>
        ''' Equals the 255 steps that ClipKs in Kfix uses to quantize K(2), storing round(K2 * 255)
        ''' and reading it back as n / 255.
        ''' </summary>
        Private Const A2STEPRESOLUTION As Integer = 255
        Private Const MINSOLUTIONDETERMINANT As Single = 1.0
        ' Original code TorqueMult = 22
        Private Const SPEEDMULTIPLIER As Integer = 22
        'Assumed torque in16 basis
        Private Const TORQUEMULTIPLIER As Integer = 65535
        ''' <summary>
        ''' 65535 is the largest unsigned 16-bit value; Kfix scales airflow by 655.35, which is this
        ''' value divided by 100.
        ''' </summary>
        Private Const AIRFLOWMULTIPLIER As Integer = 65535

#End Region

#Region "Public Statics"

        ''' <summary>
        ''' Same signature as the Progress events of Kfix and KfixImproved: completed units, total
        ''' units and a unit label.
        ''' </summary>
        Public Event Progress(ByVal sender As LinearRegression1, ByVal completeUnits As Integer, ByVal totalUnits As Integer, ByVal progressUnit As String)
        ''' <summary>
        ''' Untyped list; Load4248_2 adds CurvePoint objects, so readers must cast each item back.
        ''' </summary>
        Public CurvePoints As New ArrayList()

#End Region

#Region "Private Variables"
        Private _a2Residuals As New ArrayList()
        Private _a2Errors As New ArrayList()
        Private _constants As CurveConstants
        Private _maxAirflow As Single = 0
        Private _calcMode As CalcModeOptions = CalcModeOptions.Torque
#End Region

#Region "Public Properties"
        ''' <summary>
        ''' Returns the live list rather than a copy, so a caller that adds or removes items changes
        ''' what this object holds; ReadOnly only stops the list itself from being replaced.
        ''' </summary>
        Public ReadOnly Property A2Residuals() As ArrayList
            Get
                Return Me._a2Residuals
            End Get
        End Property

        Public ReadOnly Property A2Errors() As ArrayList
            Get
                Return Me._a2Errors
            End Get
        End Property

        ''' <summary>
        ''' Nothing until assigned, because the constructor leaves it unset.
        ''' </summary>
        Public Property Constants() As CurveConstants
            Get
                Return Me._constants
            End Get
            Set(ByVal Value As CurveConstants)
                Me._constants = Value
            End Set
        End Property

        ''' <summary>
        ''' Zero by default; Load4248_2 sets it to 1750, the same figure KfixTest copies into
        ''' MaxCFM.
        ''' </summary>
        Public Property MaxAirflow() As Single
            Get
                Return Me._maxAirflow
            End Get
            Set(ByVal Value As Single)
                Me._maxAirflow = Value
            End Set
        End Property

        Public Property CalcMode() As CalcModeOptions
            Get
                Return Me._calcMode
            End Get
            Set(ByVal Value As CalcModeOptions)
                Me._calcMode = Value
            End Set
        End Property

#End Region

#Region "Constructors"
        ''' <summary>
        ''' Empty: every field takes its value from its initializer, which leaves CurvePoints empty
        ''' and Constants unset.
        ''' </summary>
        Public Sub New()

        End Sub

#End Region

#Region "Setup Kfix Objects and conditions"
        ''' <summary>
        ''' Loading comes first so the points and mode are in place when Regress is called.
        ''' </summary>
        Public Sub DoTest()

            Load4248_2()
            Regress()

        End Sub

        ''' <summary>
        ''' Appends to CurvePoints without clearing it. Each DoTest call adds another 35
        ''' points, so a second call leaves 70, with every point duplicated.
        ''' </summary>
        Public Sub Load4248_2()
            ' Mode and airflow limit are overwritten on every call, which discards any values a
            ' caller set through CalcMode or MaxAirflow.
            _calcMode = CalcModeOptions.Torque
            _maxAirflow = 1750
            Me.CurvePoints.Add(New CurvePoint(928.0, 1.0, 2185.0, 0.0, 1.0))
            Me.CurvePoints.Add(New CurvePoint(977.0, 1.0, 2125.0, 0.0, 1.0))
            Me.CurvePoints.Add(New CurvePoint(1054.0, 1.0, 2027.0, 0.0, 1.0))
            Me.CurvePoints.Add(New CurvePoint(1114.0, 1.0, 1919.0, 0.0, 1.0))
            Me.CurvePoints.Add(New CurvePoint(1159.0, 1.0, 1861.0, 0.0, 1.0))

            Me.CurvePoints.Add(New CurvePoint(870.0, 0.85, 2002.0, 0.0, 1.0))
            Me.CurvePoints.Add(New CurvePoint(923.0, 0.85, 1956.0, 0.0, 1.0))
            Me.CurvePoints.Add(New CurvePoint(1010.0, 0.85, 1815.0, 0.0, 1.0))
            Me.CurvePoints.Add(New CurvePoint(1070.0, 0.85, 1764.0, 0.0, 1.0))
            Me.CurvePoints.Add(New CurvePoint(1119.0, 0.85, 1679.0, 0.0, 1.0))

            Me.CurvePoints.Add(New CurvePoint(830.0, 0.75, 1865.0, 0.0, 1.0))
            Me.CurvePoints.Add(New CurvePoint(875.0, 0.75, 1815.0, 0.0, 1.0))
            Me.CurvePoints.Add(New CurvePoint(961.0, 0.75, 1705.0, 0.0, 1.0))
            Me.CurvePoints.Add(New CurvePoint(1030.0, 0.75, 1606.0, 0.0, 1.0))
            Me.CurvePoints.Add(New CurvePoint(1070.0, 0.75, 1533.0, 0.0, 1.0))

            Me.CurvePoints.Add(New CurvePoint(745.0, 0.6, 1641.0, 0.0, 1.0))
            Me.CurvePoints.Add(New CurvePoint(792.0, 0.6, 1580.0, 0.0, 1.0))
            Me.CurvePoints.Add(New CurvePoint(884.0, 0.6, 1432.0, 0.0, 1.0))
            Me.CurvePoints.Add(New CurvePoint(962.0, 0.6, 1348.0, 0.0, 1.0))
            Me.CurvePoints.Add(New CurvePoint(1018.0, 0.6, 1271.0, 0.0, 1.0))

            Me.CurvePoints.Add(New CurvePoint(670.0, 0.5, 1498.0, 0.0, 1.0))
            Me.CurvePoints.Add(New CurvePoint(730.0, 0.5, 1418.0, 0.0, 1.0))
            Me.CurvePoints.Add(New CurvePoint(830.0, 0.5, 1274.0, 0.0, 1.0))
            Me.CurvePoints.Add(New CurvePoint(908.0, 0.5, 1156.0, 0.0, 1.0))
            Me.CurvePoints.Add(New CurvePoint(980.0, 0.5, 1061.0, 0.0, 1.0))

            Me.CurvePoints.Add(New CurvePoint(578.0, 0.35, 1233.0, 0.0, 1.0))
            Me.CurvePoints.Add(New CurvePoint(660.0, 0.35, 1112.0, 0.0, 1.0))
            Me.CurvePoints.Add(New CurvePoint(757.0, 0.35, 959.0, 0.0, 1.0))
            Me.CurvePoints.Add(New CurvePoint(855.0, 0.35, 808.0, 0.0, 1.0))
            Me.CurvePoints.Add(New CurvePoint(922.0, 0.35, 720.0, 0.0, 1.0))

            Me.CurvePoints.Add(New CurvePoint(513.0, 0.25, 1000.0, 0.0, 1.0))
            Me.CurvePoints.Add(New CurvePoint(597.0, 0.25, 883.0, 0.0, 1.0))
            Me.CurvePoints.Add(New CurvePoint(715.0, 0.25, 687.0, 0.0, 1.0))
            Me.CurvePoints.Add(New CurvePoint(832.0, 0.25, 518.0, 0.0, 1.0))
            Me.CurvePoints.Add(New CurvePoint(894.0, 0.25, 430.0, 0.0, 1.0))
        End Sub


#End Region

    End Class
End Namespace
