Imports SyvaRa.Profile

Public Class Profile5P0
    Inherits Profile
#Region "Private Members"
    Private _runDictionary As New Dictionary(Of Profile_Run, ProfileRun5P0)
    ''' <summary>
    ''' New profiles default to Cool_Heat_Pump unless the constructor is given another mode.
    ''' </summary>
    Private _mode As Profile_Mode = Profile_Mode.Cool_Heat_Pump
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Initializes a new profile.
    ''' </summary>
    ''' <param name="name">The name of the profile, i.e., A to F</param>
    ''' <param name="mode">The mode (cool, heat, heat pump) in which the motor is run.</param>
    ''' <remarks></remarks>
    Public Sub New(Optional ByVal name As String = "", _
                   Optional ByVal mode As Profile_Mode = Profile_Mode.Cool_Heat_Pump)
        Me.Name = name
        Me.Mode = mode

        InitializeRunSettings()
    End Sub

    ''' <summary>
    ''' Run and LoadRunSettings index this dictionary directly, so every Profile_Run they use must
    ''' be added here.
    ''' </summary>
    Private Sub InitializeRunSettings()
        _runDictionary.Add(Profile_Run.PreRun, New ProfileRun5P0)
        _runDictionary.Add(Profile_Run.ShortRun, New ProfileRun5P0)
        _runDictionary.Add(Profile_Run.OffDelay, New ProfileRun5P0)
    End Sub
#End Region

#Region "XML"
    Public Overrides Function GetXML(Optional ByVal SchemaVer As Integer = 7, Optional ByVal IndentSpaces As Int16 = 0) As String

        Dim o As New XMLBuilder(String.Empty, IndentSpaces)

        o.AppendXMLOpenElement("profile")
        ' Schema versions below 7 write the name and mode as plain text. Versions 7 and above pass
        ' them through UserMemory.Encode, while loading always decodes.
        If SchemaVer < 7 Then
            o.AppendXMLElement("name", Me.Name)
            o.AppendXMLElement("mode", Me.Mode.ToString)
        Else
            o.AppendXMLElement("name", UserMemory.Encode(Me.Name))
            o.AppendXMLElement("mode", UserMemory.Encode(Me.Mode.ToString))
        End If

        ' open runSettings
        o.AppendXMLOpenElement("runSettings")

        ' for each enumeration in dictionary, write XML 
        For Each kvp As KeyValuePair(Of Profile_Run, ProfileRun5P0) In _runDictionary
            o.AppendXMLOpenElement(kvp.Key.ToString)
            o.AppendPlainText(kvp.Value.GetXML(SchemaVer, o.Indent))
            o.AppendXMLCloseElement(kvp.Key.ToString)
        Next kvp

        ' close runSettings
        o.AppendXMLCloseElement("runSettings")

        o.AppendXMLCloseElement("profile")

        Return o.XMLString
    End Function

    Public Overrides Function LoadData(ByVal PathAndFileName As String) As Boolean
        ' returns true if ECM 5.0

        If Not PathAndFileName.EndsWith("." & ProfileFileType) Then
            PathAndFileName &= "." & ProfileFileType
        End If

        Dim doc As New System.Xml.XmlDocument
        ' With no resolver, loading never fetches external DTDs or entities that the file refers
        ' to.
        doc.XmlResolver = Nothing

        doc.Load(PathAndFileName)

        Dim rootNode As System.Xml.XmlNode = doc.DocumentElement
        Dim isECM_5_0 As Boolean = False

        ' Order matters here. If motorProductType does not decode to ecm_5_0, the scan stops
        ' before any later profile node is loaded. A profile placed before it, or a file without
        ' it, still loads but returns False.
        For Each n As System.Xml.XmlNode In rootNode.ChildNodes
            ' Element names are compared lower-cased, so the mixed-case names written on save
            ' still match.
            Select Case n.Name.ToLower

                Case "motorproducttype"
                    If UserMemory.Decode(n.InnerText).ToLower = "ecm_5_0" Then
                        isECM_5_0 = True
                    Else
                        Exit For
                    End If

                Case "profile"
                    ' setNameAndMode defaults to False, so only run settings come from the file
                    ' and this profile keeps its own name and mode.
                    LoadData(n)

            End Select
        Next n

        LoadData = isECM_5_0
    End Function

    ''' <summary>
    ''' Overloaded method to read only this profile's data from from an XmlNode.
    ''' </summary>
    ''' <param name="profile"></param>
    ''' <remarks></remarks>
    Public Overloads Sub LoadData(ByVal profile As System.Xml.XmlNode, _
                                  Optional ByVal setNameAndMode As Boolean = False)

        For Each n As System.Xml.XmlNode In profile.ChildNodes
            Select Case n.Name.ToLower
                Case "name"
                    If setNameAndMode Then
                        Name = UserMemory.Decode(n.InnerText)
                    End If

                Case "mode"
                    If setNameAndMode Then
                        Mode = GetMode(UserMemory.Decode(n.InnerText))
                    End If

                Case "runsettings"
                    LoadRunSettings(n)
            End Select
        Next n
    End Sub

    Private Sub LoadRunSettings(ByVal runSettings As System.Xml.XmlNode)
        For Each n As System.Xml.XmlNode In runSettings.ChildNodes
            ' These names match the Profile_Run names that GetXML writes, lower-cased. Unknown
            ' elements are skipped, and a run missing from the file keeps its current settings.
            Select Case n.Name.ToLower
                Case "prerun"
                    _runDictionary(Profile_Run.PreRun).Load(n)

                Case "shortrun"
                    _runDictionary(Profile_Run.ShortRun).Load(n)

                Case "offdelay"
                    _runDictionary(Profile_Run.OffDelay).Load(n)
            End Select
        Next n
    End Sub

    Public Overrides Sub SaveData(ByVal PathAndFileName As String)
        Try

            Dim Doc As New XMLBuilder("", 0)

            ' EndsWith is case-sensitive, so a name ending in the extension with different casing
            ' gets the extension appended again.
            If Not PathAndFileName.EndsWith("." & ProfileFileType) Then
                PathAndFileName &= "." & ProfileFileType
            End If

            Using strm As New System.IO.StreamWriter(PathAndFileName)

            Doc.AppendPlainText("<?xml version=""1.0""?>")
            Doc.AppendLine()
            Doc.AppendXMLOpenElement("motorProfile")

            Doc.AppendXMLElement("motorProductType", UserMemory.Encode(UserMemory.ProductTypes.ECM_5_0.ToString))

            Doc.AppendPlainText(GetXML(IndentSpaces:=Doc.Indent))

            Doc.AppendXMLCloseElement("motorProfile")

            strm.Write(Doc)
            strm.Close()
            End Using
        Catch ex As Exception
            ' The original exception is not kept as InnerException. Only its message and stack
            ' trace survive, as text.
            Throw New Exception("Save failed. " & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Get/set the profile based on the run value.
    ''' </summary>
    ''' <param name="runValue"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public Overrides Property Run(ByVal runValue As Profile_Run) As ProfileRun5P0
        Get
            ' The constructor adds all three runs, so any other key throws KeyNotFoundException.
            ' The setter adds the entry or replaces it.
            Return _runDictionary(runValue)
        End Get
        Set(ByVal Value As ProfileRun5P0)
            _runDictionary(runValue) = Value
        End Set
    End Property

    Public Overrides Property Mode() As Profile_Mode
        Get
            Mode = _mode
        End Get
        Set(ByVal Value As Profile_Mode)
            _mode = Value
        End Set
    End Property

#End Region


End Class


Public MustInherit Class ProfileCollection
    Inherits CollectionBase
    Implements System.ICloneable

#Region "Private Members"
    Public Event DataChanged()


#End Region


#Region "Overrides"

    Public Overridable Overloads Function Add(ByVal profile As Profile) As Integer
        Return Me.InnerList.Add(profile)
    End Function

    ''' <summary>
    ''' Overrides the Remove() method of the base collection. This method raises the data changed event.
    ''' </summary>
    ''' <param name="profile">The profile to remove</param>
    ''' <remarks></remarks>
    Public Overridable Overloads Sub Remove(ByVal profile As Profile)
        ' DataChanged fires before the profile is removed, so handlers still see the old contents.
        ' Add raises no event at all.
        RaiseEvent DataChanged()
        Me.InnerList.Remove(profile)
    End Sub

    ''' <summary>
    ''' Overrides the Item() property of the base collection. The Set method raises the DataChanged
    ''' event.
    ''' </summary>
    ''' <param name="index">An int for the index of the item to get/set</param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public Overridable Overloads Property Item(ByVal index As Integer) As Profile
        Get
            Return CType(Me.InnerList(index), Profile)
        End Get
        Set(ByVal Value As Profile)
            ' Fires before the assignment, so handlers still read the previous item at this index.
            RaiseEvent DataChanged()
            Me.InnerList(index) = Value
        End Set
    End Property

#End Region

#Region "Public Interface"


    ''' <summary>
    ''' abstract method to Get the XML of the profile collection
    ''' </summary>
    ''' <param name="IndentSpaces">Number of spaces to indent the resultant lines.</param>
    ''' <returns>String of XML for this profile collection.</returns>
    ''' <remarks></remarks>
    Public Overridable Function GetXML(Optional ByVal indentSpaces As Int16 = 0) As String
        ' Derived collections must override this. The base throws NotSupportedException.
        Throw New System.NotSupportedException()
    End Function

    ''' <summary>
    ''' abstract method to Open a profile collection and all its profiles from an xml file and load data.
    ''' </summary>
    ''' <param name="PathAndFileName">String with complete pathname to the file.</param>
    ''' <returns>Boolean.  True if profiles were loaded successfully.</returns>
    ''' <remarks></remarks>
    Public Overridable Function LoadData(ByVal PathAndFileName As String) As Boolean
        Throw New System.NotSupportedException()
    End Function

    ''' <summary>
    ''' abstract method to Load the data from a XMLNode containing profile data.
    ''' </summary>
    ''' <param name="profiles"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function LoadData(ByVal profiles As System.Xml.XmlNode) As Boolean
        Throw New System.NotSupportedException()
    End Function

    ''' <summary>
    ''' abstract method to Save the profile collection and all its profiles to an xml file.
    ''' </summary>
    ''' <param name="PathAndFileName">String with complete pathname to the file</param>
    ''' <remarks></remarks>
    Public Overridable Sub SaveData(ByVal PathAndFileName As String)
        Throw New System.NotSupportedException()
    End Sub

    Public Overridable Function Clone() As Object Implements System.ICloneable.Clone
        Return Nothing
    End Function

#Region "Properties"
    Public Overridable Property ProfileSelectFieldMode() As UserMemory.Function_Mode
        Get
            Throw New System.NotSupportedException()
        End Get
        Set(ByVal Value As UserMemory.Function_Mode)
            Throw New System.NotSupportedException()
        End Set
    End Property

    Public Overridable Overloads Property HeatPumpRunMode(ByVal run As Profile_Run) As Profile_Heat_Pump_Run_Mode
        Get
            Throw New System.NotSupportedException()
        End Get
        Set(ByVal Value As Profile_Heat_Pump_Run_Mode)
            Throw New System.NotSupportedException()
        End Set
    End Property

    Public Overridable Property SlewRates(ByVal slewRateMode As Profile_Slew_Rate_Mode) As UserMemory.Slew_Rate
        Get
            Throw New System.NotSupportedException()
        End Get
        Set(ByVal Value As UserMemory.Slew_Rate)
            Throw New System.NotSupportedException()
        End Set
    End Property

#End Region

#End Region
End Class


Partial Public Class ProfileCollection5P0
    Inherits ProfileCollection

#Region "Private Members"
    Private _profileSelectFieldMode As UserMemory.Function_Mode = UserMemory.Function_Mode.Cool
    Private _hpRunModes As Dictionary(Of Profile_Run, Profile_Heat_Pump_Run_Mode) = New Dictionary(Of Profile_Run, Profile_Heat_Pump_Run_Mode)
    Private _slewRates As Dictionary(Of Profile_Slew_Rate_Mode, UserMemory.Slew_Rate) = New Dictionary(Of Profile_Slew_Rate_Mode, UserMemory.Slew_Rate)
#End Region


#Region "Constructor"
    Public Sub New()
        ' InitializeProfiles is overridable and is called from this constructor. An override
        ' therefore runs before the derived class's field initializers and constructor body, and
        ' must not depend on derived-class state.
        InitializeProfiles()
        InitializeSlewRates()
        InitializeHPRunModes()
    End Sub

    ''' <summary>
    ''' Initialize this collection with profiles A to F.  New ECM is DEC*.  Derived class 
    ''' DEC-based classes may alter the selection for themselves.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub InitializeProfiles()
        MyBase.Add(New Profile5P0("A", Profile_Mode.Cool_Heat_Pump))
        MyBase.Add(New Profile5P0("B", Profile_Mode.Cool_Heat_Pump))
        MyBase.Add(New Profile5P0("C", Profile_Mode.Cool_Heat_Pump))
        MyBase.Add(New Profile5P0("D", Profile_Mode.Cool_Heat_Pump))
        MyBase.Add(New Profile5P0("E", Profile_Mode.Heat))
        MyBase.Add(New Profile5P0("F", Profile_Mode.Emergency))
    End Sub

    Protected Sub InitializeSlewRates()
        ' GetXML reads all five modes through SlewRates, which indexes directly, so every mode
        ' must have an entry here or saving throws.
        _slewRates.Add(Profile_Slew_Rate_Mode.Cool, UserMemory.Slew_Rate.S0)
        _slewRates.Add(Profile_Slew_Rate_Mode.Emergency, UserMemory.Slew_Rate.S0)
        _slewRates.Add(Profile_Slew_Rate_Mode.Heat, UserMemory.Slew_Rate.S0)
        _slewRates.Add(Profile_Slew_Rate_Mode.Heat_Pump, UserMemory.Slew_Rate.S0)
        _slewRates.Add(Profile_Slew_Rate_Mode.Off, UserMemory.Slew_Rate.S0)
    End Sub

    Protected Sub InitializeHPRunModes()
        ' HeatPumpRunMode indexes directly, so every run must have an entry here. GetXML writes
        ' one element per entry, named after the Profile_Run value.
        _hpRunModes.Add(Profile_Run.PreRun, Profile_Heat_Pump_Run_Mode.Same_As_Cool)
        _hpRunModes.Add(Profile_Run.ShortRun, Profile_Heat_Pump_Run_Mode.Same_As_Cool)
        _hpRunModes.Add(Profile_Run.OffDelay, Profile_Heat_Pump_Run_Mode.Same_As_Cool)
    End Sub
#End Region

#Region "Public Interface"


#Region "Properties"


    ''' <summary>
    ''' Get/set the slew rate for a given mode.
    ''' </summary>
    ''' <param name="slewRateMode"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Overrides Property SlewRates(ByVal slewRateMode As Profile_Slew_Rate_Mode) _
    As UserMemory.Slew_Rate
        Get
            Return _slewRates(slewRateMode)
        End Get
        Set(ByVal Value As UserMemory.Slew_Rate)
            _slewRates(slewRateMode) = Value
        End Set
    End Property


#End Region


#End Region

#Region "XML"
    Public Overrides Function GetXML(Optional ByVal indentSpaces As Int16 = 0) As String
        Dim Doc As New XMLBuilder(String.Empty, indentSpaces)

        Doc.AppendXMLOpenElement("profiles")

        ' select field selectFieldMode
        Doc.AppendXMLElement("selectFieldMode", UserMemory.Encode(ProfileSelectFieldMode.ToString))

        ' heatPumpRunMode
        Doc.AppendXMLOpenElement("heatPumpRunMode")
        For Each hpRunEnum As KeyValuePair(Of Profile_Run, Profile_Heat_Pump_Run_Mode) In _hpRunModes
            Doc.AppendXMLElement(hpRunEnum.Key.ToString, UserMemory.Encode(hpRunEnum.Value.ToString))
        Next hpRunEnum
        Doc.AppendXMLCloseElement("heatPumpRunMode")

        ' slew rates
        Doc.AppendXMLOpenElement("slewRates")
        ' Each rate is written under its enum name, and LoadSlewRates matches these names
        ' lower-cased, including heat_pump.
        Doc.AppendXMLElement(Profile_Slew_Rate_Mode.Cool.ToString, UserMemory.Encode(SlewRates(Profile_Slew_Rate_Mode.Cool).ToString))
        Doc.AppendXMLElement(Profile_Slew_Rate_Mode.Emergency.ToString, UserMemory.Encode(SlewRates(Profile_Slew_Rate_Mode.Emergency).ToString))
        Doc.AppendXMLElement(Profile_Slew_Rate_Mode.Heat.ToString, UserMemory.Encode(SlewRates(Profile_Slew_Rate_Mode.Heat).ToString))
        Doc.AppendXMLElement(Profile_Slew_Rate_Mode.Heat_Pump.ToString, UserMemory.Encode(SlewRates(Profile_Slew_Rate_Mode.Heat_Pump).ToString))
        Doc.AppendXMLElement(Profile_Slew_Rate_Mode.Off.ToString, UserMemory.Encode(SlewRates(Profile_Slew_Rate_Mode.Off).ToString))
        Doc.AppendXMLCloseElement("slewRates")

        ' for each profile, write XML 
        For Each prof As Profile In Me
            Doc.AppendPlainText(prof.GetXML(IndentSpaces:=Doc.Indent))
        Next prof

        Doc.AppendXMLCloseElement("profiles")


        Return Doc.XMLString
    End Function

    ''' <summary>
    ''' Overload to load profile data from XML. Returns True if ECM 5.0
    ''' </summary>
    ''' <param name="PathAndFileName"></param>
    ''' <remarks>
    ''' Root XML node is profiles. The heirarchy is:
    ''' RootNode/MotorTypeProduct/Profiles/Profile/...
    ''' </remarks>
    Public Overrides Function LoadData(ByVal PathAndFileName As String) As Boolean

        If Not PathAndFileName.EndsWith("." & ProfileFileType) Then
            PathAndFileName &= "." & ProfileFileType
        End If

        Dim doc As New System.Xml.XmlDocument
        doc.XmlResolver = Nothing

        doc.Load(PathAndFileName)

        Dim rootNode As System.Xml.XmlNode = doc.DocumentElement
        Dim isECM_5_0 As Boolean = False

        ' Order matters here. If motorProductType does not decode to ecm_5_0, the scan stops, so
        ' profiles after it are not loaded and False is returned. Profiles placed before it still
        ' load, and so does a file with no product type at all, but both also return False.
        For Each n As System.Xml.XmlNode In rootNode.ChildNodes
            Select Case n.Name.ToLower

                Case "motorproducttype"
                    If UserMemory.Decode(n.InnerText).ToLower = "ecm_5_0" Then
                        isECM_5_0 = True
                    Else
                        Exit For
                    End If

                Case "profiles"
                    LoadData(n)

            End Select
        Next n

        LoadData = isECM_5_0
    End Function

    ''' <summary>
    ''' Overload to read only the profile data from an input node.
    ''' </summary>
    ''' <param name="profiles"></param>
    ''' <remarks></remarks>
    Public Overrides Function LoadData(ByVal profiles As System.Xml.XmlNode) As Boolean
        Dim ProfileSetIndex As Int16 = 0

        For Each n As System.Xml.XmlNode In profiles.ChildNodes
            Select Case n.Name.ToLower

                Case "selectfieldmode"
                    Me.ProfileSelectFieldMode = GetProfileSelectFieldMode(UserMemory.Decode(n.InnerText))

                Case "heatpumprunmode"
                    LoadHPRunModes(n)

                Case "slewrates"
                    LoadSlewRates(n)

                Case "profile"
                    ' Profile nodes are matched to existing profiles by position, not by name: the
                    ' first profile node fills item 0, the next item 1, and so on. A file with
                    ' more profile nodes than the collection holds (six after construction) makes
                    ' Item throw. Passing True lets the file overwrite each profile's name and
                    ' mode.
                    CType(Me.Item(ProfileSetIndex), Profile5P0).LoadData(n, True)
                    ProfileSetIndex += 1

            End Select
        Next n

        ' Always returns True. The product-type check happens only in the file overload.
        LoadData = True
    End Function

    Public Overrides Sub SaveData(ByVal PathAndFileName As String)

        Try
            Dim Doc As New XMLBuilder("", 0)

            If Not PathAndFileName.EndsWith("." & ProfileFileType) Then
                PathAndFileName &= "." & ProfileFileType
            End If

            Using strm As New System.IO.StreamWriter(PathAndFileName)

            Doc.AppendPlainText("<?xml version=""1.0""?>")
            Doc.AppendLine()
            Doc.AppendXMLOpenElement("motorProfileCollection")

            Doc.AppendXMLElement("motorProductType", UserMemory.Encode(UserMemory.ProductTypes.ECM_5_0.ToString))

            Doc.AppendPlainText(GetXML())

            Doc.AppendXMLCloseElement("motorProfileCollection")

            strm.Write(Doc)
            strm.Close()
            End Using

        Catch ex As Exception
            ' The original exception is not kept as InnerException. Only its message and stack
            ' trace survive, as text.
            Throw New Exception("Save failed. " & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Sub


    Public Overrides Property ProfileSelectFieldMode() As UserMemory.Function_Mode
        Get
            Return _profileSelectFieldMode
        End Get
        Set(ByVal Value As UserMemory.Function_Mode)
            _profileSelectFieldMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Get/set the heat pump run mode by run 
    ''' </summary>
    ''' <param name="run"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public Overrides Overloads Property HeatPumpRunMode(ByVal run As Profile_Run) As Profile_Heat_Pump_Run_Mode
        Get
            Return _hpRunModes(run)
        End Get
        Set(ByVal Value As Profile_Heat_Pump_Run_Mode)
            _hpRunModes(run) = Value
        End Set
    End Property
#End Region


    Private Sub LoadSlewRates(ByVal slewRatesNode As System.Xml.XmlNode)
        For Each n As System.Xml.XmlNode In slewRatesNode.ChildNodes
            Select Case n.Name.ToLower

                Case "cool"
                    Me.SlewRates(Profile_Slew_Rate_Mode.Cool) = GetSlewRate(UserMemory.Decode(n.InnerText))

                Case "emergency"
                    Me.SlewRates(Profile_Slew_Rate_Mode.Emergency) = GetSlewRate(UserMemory.Decode(n.InnerText))

                Case "heat"
                    Me.SlewRates(Profile_Slew_Rate_Mode.Heat) = GetSlewRate(UserMemory.Decode(n.InnerText))

                Case "heat_pump"
                    Me.SlewRates(Profile_Slew_Rate_Mode.Heat_Pump) = GetSlewRate(UserMemory.Decode(n.InnerText))

                Case "off"
                    Me.SlewRates(Profile_Slew_Rate_Mode.Off) = GetSlewRate(UserMemory.Decode(n.InnerText))
                
            End Select
        Next n
    End Sub

    Private Function GetSlewRate(ByVal slewRateStr As String) As UserMemory.Slew_Rate
        ' Drops the first character before lookup, so "S0", as written by GetXML, becomes "0". An
        ' empty string makes Substring throw ArgumentOutOfRangeException.
        Return UserMemory.GetSlewRate(slewRateStr.Substring(1, slewRateStr.Length - 1))
    End Function



End Class


Public Class ProfileCollectionDECStar
    Inherits ProfileCollection5P0

#Region "Constructor"
    ''' <summary>
    ''' The base constructor runs first and calls the overridden InitializeProfiles, so this
    ''' collection is filled with ProfileDECStar instances even though this body is empty.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Initialize this collection with profiles A to F.  
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub InitializeProfiles()
        MyBase.Add(New ProfileDECStar("A", Profile_Mode.Cool_Heat_Pump))
        MyBase.Add(New ProfileDECStar("B", Profile_Mode.Cool_Heat_Pump))
        MyBase.Add(New ProfileDECStar("C", Profile_Mode.Cool_Heat_Pump))
        MyBase.Add(New ProfileDECStar("D", Profile_Mode.Cool_Heat_Pump))
        MyBase.Add(New ProfileDECStar("E", Profile_Mode.Heat))
        MyBase.Add(New ProfileDECStar("F", Profile_Mode.Emergency))
    End Sub
#End Region

End Class

''' <summary>
''' Overrides none of the ProfileCollection members, so GetXML, LoadData, SaveData and the profile
''' properties throw NotSupportedException. It also starts with no profiles.
''' </summary>
Public Class ProfileCollectionSpa
    Inherits ProfileCollection

#Region "Constructor"
    Public Sub New()
        
    End Sub

#End Region

End Class


''' <summary>
''' Contains members and methods that describe the Profile Command Interface.
''' </summary>
''' <remarks></remarks>
Public Class ProfileCommand

#Region "Private Members"
    Dim m_cmd As Byte

    Private m_params As ByteCollection
    Private m_pre As Byte
    Private m_pver As Byte
    Private m_len As Byte
#End Region


#Region "Constructor"
    ''' <summary>
    ''' Initializes a new instance of the Profile Command class. This version has no command parameters.
    ''' </summary>
    ''' <remarks>
    ''' Use this constructor to create a new command, then use the Command and Parameters properties as 
    ''' well as the Command.Add() method to build the parameters and command.
    ''' </remarks>
    Public Sub New()
        m_params = New ByteCollection
        m_pre = 0
        m_len = 0
        m_pver = 0
        m_cmd = 0

        m_params = New ByteCollection
    End Sub


    ''' <summary>
    ''' Initializes a new instance of the Profile Command class.  This version gets its parameters from
    ''' a byte array containing the the parameters.  
    ''' </summary>
    ''' <param name="CommandBytes">A byte array representing the command parameters.</param>
    ''' <remarks>
    ''' Use this constructor when you already have the command parameters in a byte array, most likely 
    ''' from receipt of a response frame.
    ''' </remarks>
    Public Sub New(ByVal CommandBytes() As Byte)

        m_params = New ByteCollection

        ' Any non-empty array must hold at least five bytes, or indexing throws
        ' IndexOutOfRangeException. Byte 3 is never read, and the last three bytes are never added
        ' to the parameters.
        If CommandBytes.Length > 0 Then

            m_pre = CommandBytes(0)
            m_len = CommandBytes(1)
            m_pver = CommandBytes(2)
            m_cmd = CommandBytes(4)

            Dim i As Int16
            ' Parameters are bytes 5 through Length - 4. A 10-byte array gives bytes 5 and 6, so
            ' two parameters. An 8-byte array makes the loop run from 5 to 4, so it adds none.
            For i = 5 To Convert.ToInt16(CommandBytes.Length - 1 - 3)
                m_params.Add(CommandBytes(i))
            Next
        End If
    End Sub
#End Region

#Region "Public Properties"
    Public Property Command() As Byte
        Get
            Command = m_cmd
        End Get
        Set(ByVal Value As Byte)
            m_cmd = Value
        End Set
    End Property


    Public ReadOnly Property Parameters() As ByteCollection

        Get
            Parameters = m_params
        End Get
    End Property

    ''' <summary>
    ''' Counts two bytes plus one per parameter, so three parameters give a size of 5. Preamble,
    ''' serial length and protocol version are not counted.
    ''' </summary>
    ReadOnly Property Size() As Int16
        Get
            ' Return: Total of Parameter bytes.Length + Command.Size (should always be 2)
            ' bug 2188, must include command byte in receipt byte count
            Dim TotalLength As Int16 = 2
            Dim myByte As Byte

            For Each myByte In Me.Parameters
                TotalLength += 1
            Next

            Return TotalLength
        End Get
    End Property


    Public Property Preamble() As Byte
        Get
            Preamble = m_pre
        End Get
        Set(ByVal Value As Byte)
            m_pre = Value
        End Set
    End Property

    Public Property ProtocolVersion() As Byte
        Get
            ProtocolVersion = m_pver
        End Get
        Set(ByVal Value As Byte)
            m_pver = Value
        End Set
    End Property

    Public Property SerialLength() As Byte
        Get
            SerialLength = m_len
        End Get
        Set(ByVal Value As Byte)
            m_len = Value
        End Set
    End Property

#End Region

#Region "Public Methods"
    Public Function GetXML(ByVal SchemaVer As Integer, Optional ByVal IndentSpaces As Int16 = 0) As String
        Dim s As String = String.Empty
        Dim strIndent As String = String.Empty
        Dim strChildIndent As String = String.Empty
        Dim i As Int16

        ' build strIndent based on IndentSpaces
        For i = 0 To IndentSpaces - 1
            ' With IndentSpaces = 4, <command> sits at 4 spaces, cmd, pre, len and pv at 6, and
            ' each parameter at 8. Zero or a negative value gives no indent.
            strIndent &= " "
        Next i

        ' command
        s &= strIndent & "<command>" & vbCrLf

        ' child tags at strIndent + 2
        strChildIndent = strIndent & "  "

        ' cmd
        ' Bug 2712
        If SchemaVer < 7 Then
            ' Byte values are written in decimal, so a command byte of 255 becomes "255".
            UserMemory.XMLLine(s, "cmd", Me.Command.ToString, Convert.ToInt16(IndentSpaces + 2))
            UserMemory.XMLLine(s, "pre", Me.Preamble.ToString, Convert.ToInt16(IndentSpaces + 2))
            UserMemory.XMLLine(s, "len", Me.SerialLength.ToString, Convert.ToInt16(IndentSpaces + 2))
            UserMemory.XMLLine(s, "pv", Me.ProtocolVersion.ToString, Convert.ToInt16(IndentSpaces + 2))

            ' parameters
            s &= strChildIndent & "<parameters>" & vbCrLf
            For Each param As Byte In Me.Parameters
                UserMemory.XMLLine(s, "parameter", param.ToString, Convert.ToInt16(IndentSpaces + 4))
            Next
        Else
            UserMemory.XMLLine(s, "cmd", UserMemory.Encode(Me.Command.ToString), Convert.ToInt16(IndentSpaces + 2))
            UserMemory.XMLLine(s, "pre", UserMemory.Encode(Me.Preamble.ToString), Convert.ToInt16(IndentSpaces + 2))
            UserMemory.XMLLine(s, "len", UserMemory.Encode(Me.SerialLength.ToString), Convert.ToInt16(IndentSpaces + 2))
            UserMemory.XMLLine(s, "pv", UserMemory.Encode(Me.ProtocolVersion.ToString), Convert.ToInt16(IndentSpaces + 2))

            ' parameters
            s &= strChildIndent & "<parameters>" & vbCrLf
            For Each param As Byte In Me.Parameters
                UserMemory.XMLLine(s, "parameter", UserMemory.Encode(param.ToString), Convert.ToInt16(IndentSpaces + 4))
            Next
        End If

        ' Both branches open <parameters>, so it is closed once here for either schema.
        s &= strChildIndent & "</parameters>" & vbCrLf

        s &= strIndent & "</command>" & vbCrLf

        Return s
    End Function


#End Region
End Class
