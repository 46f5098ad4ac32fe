Public Class UserMemory_MPT_35
    Inherits UserMemory3P0

    Sub New(Optional Path As String = "")
        ' The base is built with an empty path. Path is used only for this product's map below.
        MyBase.New(Path:="")
        _spdShift = 2
        _spdScale = 3

        ' GUID updates stay blocked until the end of the constructor, so everything assigned in
        ' between runs with updates off.
        blnAllowGUIDUpdate = False ' The GUID from the map file should be used for this product
        'Clear all EEMapped bytes
        For i As Integer = m_vEE.GetLowerBound(0) To m_vEE.GetUpperBound(0)
            m_vEE(i) = 0
        Next

        Map = New MemoryMap(UserMemory.ProductTypes.MPT_35, Path)
        Call InitDefaults()

        GUID_ee = System.Guid.NewGuid

        m_PgmVolts = "277v"
        m_secondaryUserMemory = SyvaRa.Globals.NewSecondaryMemory(UserMemory.ProductTypes.MPT_35, SecondaryUserMemory.ReadType.Full)
        m_archiveInfo = New ECM_Archive_Info
        blnAllowGUIDUpdate = True
    End Sub

    'MPT_35 does not support Taps. Override the Demand property to prevent any tap access
    Default Overrides Property Demand(ByVal tapNo As UserMemory.Tap) As Short
        Get
            ' Every tap reads as 0, and writes are discarded.
            Return 0
        End Get
        Set(ByVal Value As Short)
            'See comments above.
        End Set
    End Property

    'MPT's stored the full-output-torque in the lookup table.
    'This function simulates the old table.
    Public Overrides Function GetFullOutputTorque() As Double
        Dim torque As Double

        ' An unlisted horsepower gives 0 torque.
        Select Case Horsepower
            Case UserMemory.HP.One
                torque = 80
            Case UserMemory.HP.ThreeQuarterSpecial
                torque = 60
            Case UserMemory.HP.OneHalf
                torque = 40
            Case UserMemory.HP.OneThird
                torque = 27
            Case Else
                torque = 0
        End Select
        Return torque
    End Function

    Overrides ReadOnly Property MotorProductType() As UserMemory.ProductTypes
        Get
            Return UserMemory.ProductTypes.MPT_35
        End Get
    End Property

    Overrides Function NumTapsAllowed(ByVal appInputVoltage As UserMemory.Ctl_Voltage_Level) As Short
        'Taps not supported for this product
        Return 0
    End Function
    Overrides Property OpMode() As UserMemory.OperatingMode
        Get
            Return UserMemory.OperatingMode.PWM
        End Get
        Set(ByVal Value As UserMemory.OperatingMode)
            'ignore - don't allow the user to change the operating mode on an MPT_35
            PWM_Mode = True
        End Set
    End Property
    Overrides Property ProgramExpectedVoltage(Optional ByVal ReInitialize As Boolean = True, Optional Path As String = "") As String
        Get
            Return m_PgmVolts
        End Get
        Set(ByVal Value As String)
            ' Any assigned voltage is replaced by 277v. SetMotorVoltage must follow so the voltage
            ' bit is written again.
            m_PgmVolts = "277v"

            'need to set motor voltage bit too - if smcp sends an hp command, the MPT_35
            'hp command resets the entire config command. This leaves it off, and smcp loses the control
            'voltage, even though it's written to the ee.
            SetMotorVoltage()
        End Set
    End Property

    Overrides ReadOnly Property RptHorsepower() As String
        Get
            Dim rpt As String = String.Empty

            ' An unlisted horsepower leaves the report empty.
            Select Case Horsepower
                Case UserMemory.HP.One
                    rpt = "1 (Up to 1200 RPM)"
                Case UserMemory.HP.ThreeQuarterSpecial
                    rpt = "3/4 (Up to 1200 RPM)"
                Case UserMemory.HP.OneHalf
                    rpt = "1/2 (Up to 1200 RPM)"
                Case UserMemory.HP.OneThird
                    rpt = "1/3 (Up to 1200 RPM)"
            End Select
            Return rpt
        End Get
    End Property

    ' convert speeds into counts - take into account 
    ' the demand scale factor and the demand speed factor which are 
    ' set somewhere else in the application
    Public Overrides Function SpeedInByte(ByVal SpeedInRPM As Integer) As Short
        ' Convert.ToInt32 rounds halves to even. The Int32 is then narrowed to Short, so a count
        ' outside the Short range raises an overflow.
        SpeedInByte = System.Convert.ToInt32(((SpeedInRPM / CDbl(DemandScaleFactor)) * DemandSpeedFactor * (2 ^ DemandShiftFactor)))
    End Function
    Public Overloads Overrides Function SpeedInByte(ByVal SpeedInRPM As Integer, ByVal SpdFactor As Short) As Short
        SpeedInByte = System.Convert.ToInt32(((SpeedInRPM / CDbl(DemandScaleFactor)) * DemandSpeedFactor * (2 ^ DemandShiftFactor)))
    End Function

    ' convert speed into rpm's - take into account 
    ' the demand scale factor and the demand speed factor which are 
    ' set somewhere else in the application
    Public Overrides Function SpeedInRPM(ByVal Speed As Short) As Integer
        ' With _spdScale 3 and _spdShift 2 this is Speed * 768 / 88; for example, Speed 100 gives
        ' 872.7, rounded to 873 RPM. It uses the fields set in the constructor, not the Demand
        ' factors used by SpeedInByte.
        SpeedInRPM = Math.Round(((Speed * 256 * _spdScale)) / ((2 ^ (_spdShift)) * 22))
    End Function
    Public Overloads Overrides Function SpeedInRPM(ByVal Speed As Short, ByVal SpdFactor As Short) As Integer
        SpeedInRPM = Me.SpeedInRPM(Speed)
    End Function

    Overrides ReadOnly Property Taps() As Short
        Get
            Return 0
        End Get
    End Property

    Overrides Function GetMotorInfo() As String
        Dim sb As New System.Text.StringBuilder
        Dim dt As DataTable = GetMotorInfoTable()
        For Each dr As DataRow In dt.Rows
            sb.AppendLine(String.Format("{0}  {1}", dr("Caption").ToString, dr("Value").ToString))
        Next
        Return sb.ToString
    End Function
    Overrides Function GetMotorInfoTable() As System.Data.DataTable
        Dim dataTable As New System.Data.DataTable("MotorInfo")
        dataTable.Columns.Add("Caption", GetType(String))
        dataTable.Columns.Add("Value", GetType(String))

        AddMotorInfoRow(dataTable, "Horsepower:", RptHorsepower)
        AddMotorInfoRow(dataTable, "Voltage:", ProgramExpectedVoltage)
        AddMotorInfoRow(dataTable, "Reg. Mode:", "Constant Torque")
        AddMotorInfoRow(dataTable, "Op. Mode:", "Variable Speed")
        AddMotorInfoRow(dataTable, "Rotation:", PWMRotation.ToString)

        ' Set to English before the ProperDemand calls below, so the values match the oz-ft
        ' labels.
        Dim savedDemandUnits As UserMemory.UnitsType = DemandUnits
        DemandUnits = UserMemory.UnitsType.English
        ' 255 is full scale; for example, a turn-off point of 51 gives 20.00%.
        Dim dcOff As Double = (PWMTurnOffPoint) / (255) * 100
        Dim lessThan As String = "<"
        ' A zero off point prints as "= 0.00%" rather than "< 0.00%".
        If dcOff = 0 Then
            lessThan = "="
        End If
        AddMotorInfoRow(dataTable, "DC Off:", String.Format("{0} {1:N2}%", lessThan, dcOff))

        ' The minimum duty cycle is always reported equal to DC Off.
        Dim dcMin As Double = dcOff
        AddMotorInfoRow(dataTable, "DC Min:", String.Format("{0:N2}%", dcMin))

        Dim dcOn As Double = (PWMTurnOnPoint) / (255) * 100
        AddMotorInfoRow(dataTable, "DC On:", String.Format("{0:N2}%", dcOn))

        Dim dcMax As Double = 100
        AddMotorInfoRow(dataTable, "DC Max:", String.Format("{0:N2}%", dcMax))

        AddMotorInfoRow(dataTable, "Demand Off:", "0 oz-ft")

        Dim demandMax As Double = ProperDemand(PWMDemand(UserMemory.PWMDemandLevel.Max))
        Dim demandMin As Double = ProperDemand(PWMDemand(UserMemory.PWMDemandLevel.Min))
        DemandUnits = savedDemandUnits
        ' Passes the two-point line from (0, Min demand) to (DC Max, Max demand), with DC Off as
        ' the x position.
        Dim demandMinCalculated As Double = Interpolate(x1:=0, y1:=demandMin, _
                x2:=dcMax, y2:=demandMax, pointOnXAxis:=dcOff)
        AddMotorInfoRow(dataTable, "Demand Min:", String.Format("{0:N2} {1}", demandMinCalculated, "oz-ft"))
        AddMotorInfoRow(dataTable, "Demand Max:", String.Format("{0:N2} {1}", demandMax, "oz-ft"))
        Return dataTable
    End Function
    Overrides ReadOnly Property DisplayExpectedVoltage() As String
        Get
            Return ProgramExpectedVoltage
        End Get
    End Property

    Private Sub AddMotorInfoRow(ByVal dt As DataTable, ByVal caption As String, ByVal val As String)
        Dim dr As DataRow = dt.NewRow
        dr("Caption") = caption
        dr("Value") = val
        dt.Rows.Add(dr)
    End Sub
End Class
