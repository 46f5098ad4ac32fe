' Defines the abstract base for a profile: a name, a set of run settings and several enums used by
' its subclasses. Name is stored here. Most other properties throw NotSupportedException until a
' subclass overrides them. The MustOverride GetXML, SaveData and LoadData methods carry
' serialization. The nested ProfileRun5P0 writes and reads one run's time and demand. It encodes
' values through UserMemory only for schema 7 and above, but it always decodes them on load. The
' shared Get... functions turn strings into enum values and fall back to a fixed default when the
' text is not recognized.
Imports System.IO
Imports System.Xml

''' <summary>
''' The constructor is Protected and the class is MustInherit, so only subclasses can create an
''' instance.
''' </summary>
Public MustInherit Class Profile

    '********************************************************************************
    ' To Inherit from this class, and implement the abstract methods see:
    '  -ECMappVX.Runtime.Config.Profile_4P0      'order 4
    '  -ECMappV5.Runtime.Config.Profile_5P0      'order 5 and 6
    '********************************************************************************
#Region " Constructors "
    Protected Sub New()

    End Sub
#End Region

#Region " Profile Properties "

    ' Removed MustOverride 2007-08-27
    ' => Make sure that accessors have proper signature and ensure that classes have
    '    content for declared properties.

    Public Shared ProfileFileType As String = "ECM_Profile"

    ''' <summary>
    ''' Name starts empty, so NameAsByteArray returns an empty collection until a name is set.
    ''' </summary>
    Private m_nm As String = String.Empty
    Public Property Name() As String
        ' => first line MUST BE name at D in profile file
        Get
            Return m_nm
        End Get
        Set(ByVal Value As String)
            m_nm = Value
        End Set
    End Property

    ''' <summary>
    ''' Each character is converted by Convert.ToByte(Char), giving one byte per character: "AB"
    ''' gives {65, 66}. A character above code 255 makes Convert.ToByte throw.
    ''' </summary>
    Public ReadOnly Property NameAsByteArray() As ByteCollection
        Get
            Dim result As New ByteCollection
            For Each letter As Char In Name
                result.Add(Convert.ToByte(letter))
            Next
            Return result
        End Get
    End Property

    ''' <summary>
    ''' This and the following Overridable accessors throw in the base class. A subclass that
    ''' exposes one of them must override both the getter and the setter it needs.
    ''' </summary>
    Public Overridable Property Notes() As String
        Get
            Throw New NotSupportedException
        End Get
        Set(ByVal Value As String)
            Throw New NotSupportedException
        End Set
    End Property

    Public Overridable Property PreLoad() As Boolean
        Get
            Throw New NotSupportedException
        End Get
        Set(ByVal Value As Boolean)
            Throw New NotSupportedException
        End Set
    End Property

    Public Overridable Property Number() As Byte
        Get
            Throw New NotSupportedException
        End Get
        Set(ByVal Value As Byte)
            Throw New NotSupportedException
        End Set
    End Property

    Public Overridable Property CheckSumLow() As Byte
        Get
            Throw New NotSupportedException
        End Get
        Set(ByVal Value As Byte)
            Throw New NotSupportedException
        End Set
    End Property

    Public Overridable Property CheckSumHigh() As Byte
        Get
            Throw New NotSupportedException
        End Get
        Set(ByVal Value As Byte)
            Throw New NotSupportedException
        End Set
    End Property

    Public Overridable ReadOnly Property Commands() As ProfileCommandCollection
        Get
            Throw New NotSupportedException
        End Get
    End Property

    Public Overridable ReadOnly Property Size() As Long
        Get
            Throw New NotSupportedException
        End Get
    End Property

    Public Enum Profile_Type As Integer
        ' aka, class A, Class B...
        A = 0
        B = 1
        C = 2
        D = 3
        E = 4
        F = 5
    End Enum

    Public Enum Profile_Slew_Rate_Mode As Integer
        Cool = 0
        Heat = 1
        Heat_Pump = 2
        Emergency = 3
        Off = 4
    End Enum

    Public Enum Profile_Run As Integer
        PreRun = 0
        ShortRun = 1
        OffDelay = 2
    End Enum

    Public Enum Profile_Mode As Integer
        ' 2007-08-28 Changed to work with ECMSupport.xsd.
        Cool_Heat_Pump = 0
        Heat = 1
        Emergency = 2
    End Enum

    Public Enum Profile_Heat_Pump_Run_Mode As Integer
        '2007-11-12
        Same_As_Cool = 0
        Skip = 1
    End Enum

    ''' <summary>
    ''' SchemaVer defaults to 7, the version at which ProfileRun5P0.GetXML switches from raw values
    ''' to encoded ones.
    ''' </summary>
    Public MustOverride Function GetXML(Optional ByVal SchemaVer As Integer = 7, Optional ByVal IndentSpaces As Short = 0) As String

    Public MustOverride Sub SaveData(ByVal PathAndFileName As String)

    ''' <summary>
    ''' Returns a Boolean so the caller can tell whether the file was read into the profile.
    ''' </summary>
    Public MustOverride Function LoadData(ByVal PathAndFileName As String) As Boolean

    ''' <summary>
    ''' Holds one run's time (Single) and demand (Byte). Both are 0 until they are set or loaded.
    ''' </summary>
    Public Class ProfileRun5P0
        Private _time As Single = 0.0
        Property Time() As Single
            Get
                Return _time
            End Get
            Set(ByVal Value As Single)
                _time = Value
            End Set
        End Property

        Private _demand As Byte = 0
        Property Demand() As Byte
            Get
                Return _demand
            End Get
            Set(ByVal Value As Byte)
                _demand = Value
            End Set
        End Property

        Function GetXML(ByVal SchemaVer As Integer, Optional ByVal indentSpaces As Short = 0) As String
            Dim SB As New XMLBuilder(String.Empty, indentSpaces)
            ' Versions below 7 write ToString output directly. Version 7 and above pass each value
            ' through UserMemory.Encode first.
            If SchemaVer < 7 Then
                SB.AppendXMLElement("time", Time.ToString())
                SB.AppendXMLElement("demand", Demand.ToString)
            Else
                SB.AppendXMLElement("time", UserMemory.Encode(Time.ToString()))
                SB.AppendXMLElement("demand", UserMemory.Encode(Demand.ToString()))
            End If
            Return SB.ToString()
        End Function

        ''' <summary>
        ''' Child element names are lowercased before matching, so "Time" and "TIME" are both read,
        ''' and unknown elements are ignored. Values always go through UserMemory.Decode, whatever
        ''' schema the file was written with.
        ''' </summary>
        Sub Load(ByVal runSetting As XmlNode)

            For Each runSettingPart As XmlNode In runSetting.ChildNodes

                Select Case runSettingPart.Name.ToLower
                    Case "time"
                        Dim TimeValue As Single
                        ' When parsing fails, Time keeps its previous value, which is 0 on a new
                        ' instance.
                        If ECM_Model.ParseToSingle(UserMemory.Decode(runSettingPart.InnerText), TimeValue) Then
                            Me.Time = TimeValue
                        Else
                            'Parse failed!!!
                        End If

                    Case "demand"
                        Dim demandAsByte As Byte
                        ' Byte.TryParse accepts only 0 to 255. Text such as "256" or "-1" fails
                        ' and leaves Demand unchanged.
                        If Byte.TryParse(UserMemory.Decode(runSettingPart.InnerText), demandAsByte) Then
                            Me.Demand = demandAsByte
                        Else
                            'Parse failed!!!
                        End If
                End Select

            Next
        End Sub


    End Class

    ''' <summary>
    ''' The match is exact and case-sensitive: "heat" or " Heat" falls through to Cool_Heat_Pump, as
    ''' does any unknown text.
    ''' </summary>
    Public Shared Function GetMode(ByVal modeStr As String) As Profile_Mode
        '2007-11-12
        Select Case modeStr
            Case "Cool_Heat_Pump"
                Return Profile_Mode.Cool_Heat_Pump

            Case "Heat"
                Return Profile_Mode.Heat

            Case "Emergency"
                Return Profile_Mode.Emergency

            Case Else
                'There is an invalid mode
                ' => substitute Cool_Heat_Pump
                Return Profile_Mode.Cool_Heat_Pump
        End Select
    End Function

  ''' <summary>
  ''' The input is lowercased before matching, so "HEAT", "Heat" and "heat" all map to Heat. The
  ''' text is not trimmed, so "cool " returns Heat, the fallback.
  ''' </summary>
  Public Shared Function GetProfileSelectFieldMode(ByVal selectFieldModeStr As String) As UserMemory.Function_Mode

  ' => see ECM_Model.LoadSelectSpeeds
 
    '2007-12-06 Added support for reading files with version numbers below 7.
    Select Case selectFieldModeStr.ToLower
      Case "heat"
        Return UserMemory.Function_Mode.Heat

      Case "cool"
        Return UserMemory.Function_Mode.Cool

      Case Else
        'Invalid Function_Mode...
        ' => substitute HEAT
        Return UserMemory.Function_Mode.Heat
    End Select
  End Function

''' <summary>
''' Matching is case-insensitive, so "SKIP" gives Skip. Anything other than the two names gives
''' Same_As_Cool.
''' </summary>
Public Shared Function GetHPRunMode(ByVal hpRunMode As String) As Profile_Heat_Pump_Run_Mode
    '2007-11-12
    Select Case hpRunMode.ToLower
      Case "same_as_cool"
        Return Profile_Heat_Pump_Run_Mode.Same_As_Cool

      Case "skip"
        Return Profile_Heat_Pump_Run_Mode.Skip

      Case Else
        'There is an invalid mode
        ' => substitute Same_As_Cool
        Return Profile_Heat_Pump_Run_Mode.Same_As_Cool
    End Select
  End Function

#End Region

#Region " AsD Properties "

    'Removed MustOverride 2007-08-27
    ' => Make sure that accessors have proper signature and ensure that classes have
    '    content for declared properties.

    'return and set the Profile mode for our objects (example: heat, cool, emergency)
    Public Overridable Property Mode() As Profile_Mode
        Get
            ' The base Mode throws on both get and set, so reading it on a subclass that does not
            ' override it raises NotSupportedException.
            Throw New NotSupportedException
        End Get
        Set(ByVal Value As Profile_Mode)
            Throw New NotSupportedException
        End Set
    End Property


    '***Changed to allow for new order in 5P0 and 6P0.
    Public Overridable Default Property Run(ByVal runValue As Profile_Run) As ProfileRun5P0
        ' Allowed Run(s):
        '    Value: { PRERUN, SHORTRUN, OFFDELAY }
        Get
            ' Run is the default property indexed by Profile_Run, so callers can write
            ' profile(Profile_Run.PreRun). The base version throws until a subclass supplies
            ' storage for each run.
            Throw New NotSupportedException
        End Get
        Set(ByVal Value As ProfileRun5P0)
            Throw New NotSupportedException
        End Set
    End Property

#End Region


End Class
