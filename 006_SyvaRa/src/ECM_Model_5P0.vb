' Holds one 5.0 motor program as a set of named text fields and moves it between three forms: the
' XML program element, those fields, and a UserMemory5P0 memory image reached through EE.
' LoadProgramNode fills the fields from a program element, and GetXML writes them back out as
' text. ReadFromEE turns the memory image into field text, and WriteToEE parses that text back
' into the image. The fields live in the inherited m_fields collection, seeded by InitFields, and
' most properties wrap one key each; the profile and demand tables are flattened into dotted keys
' such as "profile.a.pr.time" and "demand.ta.cool". Schema version 7 is the switch between plain
' element text and text passed through UserMemory.Encode and Decode.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.Reflection
Imports System.Xml
Imports C1.C1Report
Imports ECM_Toolbox_Exception_Lib
Imports SyvaRa.ECM_Model
Imports SyvaRa.UserMemory

''' <summary>
''' Builds on ECM_Model and uses its members m_fields, m_EE and EE, mOverrides, the m_mptsLoaded and
''' m_groupsLoaded flags, and helpers such as DecodeText and LoadMPTsAndGroups. EE is cast to
''' UserMemory5P0 throughout, so every constructor that takes a memory image supplies one of that
''' type.
''' </summary>
Public Class ECM_Model_5P0

    Inherits ECM_Model

#Region "Private Members"
    ''' <summary>
    ''' Profile collection kept alongside the "profile.*" field keys. It stays Nothing until
    ''' ReadFromEE, the "profiles" branch of LoadProgramNode or the Profiles setter assigns it.
    ''' GetXML calls Profiles.GetXML with no check, so one of those must run before a program is
    ''' written out.
    ''' </summary>
    Private m_Profiles As ProfileCollection

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Runs only the base constructor. InitFields is not called here, so none of the keys this
    ''' class reads are added by this constructor itself.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal MapPath As String)
        ' Chains to the UserMemory5P0 constructor below, which already loads with an empty map
        ' path when neither load flag is set, assigns m_EE and seeds the fields.
        MyClass.New(New SyvaRa.UserMemory5P0(MapPath))

        ' The check is repeated with the real MapPath. It only loads if both flags are still false
        ' after the chained constructor ran; if either flag is already set, nothing is reloaded.
        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then
            LoadMPTsAndGroups(MapPath)
        End If
        ' Clears and reseeds every field a second time, so whatever the chained constructor put
        ' into m_fields is reset to the InitFields defaults.
        InitFields()
    End Sub
    ''' <summary>
    ''' Loads the MPT and group data with an empty map path, but only when neither load flag is set
    ''' yet. It then adopts the given memory image and seeds the fields. Nothing is read from the
    ''' image here; ReadFromEE must be called to fill the fields from it.
    ''' </summary>
    Public Sub New(ByVal EE As UserMemory5P0)
        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then
            LoadMPTsAndGroups("")
        End If
        ' m_EE is assigned after the load step, so LoadMPTsAndGroups runs before this instance has
        ' a memory image.
        m_EE = EE
        InitFields()
    End Sub
    Public Sub New(ByVal model As ECM_Model)
        ' Starts from a fresh memory image with an empty map path, so the copy and read steps
        ' below work on a new UserMemory5P0 rather than on the source model's object.
        Me.New(New UserMemory5P0(""))
        ' Resets the fields once more after the chained constructor, so ReadFromEE starts from the
        ' InitFields defaults.
        InitFields()
        ' The 2.3 model keeps its demand table outside the fields this model writes, so the fields
        ' are first read from the 2.3 image, which has this model's layout.
        EE.CopyMemoryProperties(model.EE)
        ' Fills every field from the copied image, including ImportedFrom2P3, which is set from
        ' the memory flag at this point.
        ReadFromEE()
        ' Runs after ReadFromEE, so any property copied from the source model wins over the value
        ' just read from memory.
        Me.CopyProperties(model)
        ' DirectCast throws InvalidCastException when the model passed in is not an ECM_Model_2P3,
        ' so this constructor accepts only that kind of model even though its parameter type is
        ' the base class.
        Me.MapProperties(DirectCast(model, ECM_Model_2P3))
        ' Set last because ReadFromEE above assigned ImportedFrom2P3 from the memory image.
        ' Setting it earlier would let that read overwrite it.
        Me.ImportedFrom2P3 = True
    End Sub

    ''' <summary>
    ''' The model argument is not read. The only effect is to reset the inherited ID to zero.
    ''' </summary>
    Public Sub MapProperties(ByVal model As ECM_Model_2P3)
        ' CShort("0") converts the text to the Short value 0.
        Me.ID = CShort("0")
    End Sub

    ''' <summary>
    ''' Seeds every key that the properties, the XML loader, ReadFromEE and WriteToEE look up, each
    ''' with a default value. The collection is cleared first, so the Add calls always start from an
    ''' empty set even though the constructors call this method more than once on the same instance.
    ''' </summary>
    Protected Sub InitFields()
        m_fields.Clear()
        m_fields.Add("operatingmode", String.Empty)
        m_fields.Add("poles", String.Empty)
        m_fields.Add("controlmode", String.Empty)
        m_fields.Add("pulses", String.Empty)
        m_fields.Add("inputfrequency", String.Empty)
        m_fields.Add("outputstate", String.Empty)
        m_fields.Add("testmode", String.Empty)
        m_fields.Add("t1rotdir", String.Empty)
        m_fields.Add("vspdrotdir", String.Empty)
        m_fields.Add("vspdmindemand", String.Empty)
        m_fields.Add("vspdmaxdemand", String.Empty)
        m_fields.Add("vspdon", String.Empty)
        m_fields.Add("vspdoff", String.Empty)
        ' Defaults to "False", which Boolean.TryParse in WriteToEE reads as False, so a program
        ' that never sets this flag writes False to memory.
        m_fields.Add("emulate2p3airflow", "False")
        m_fields.Add("importedfrom2p3", String.Empty)
        m_fields.Add("airflowdemandmax", String.Empty)
        m_fields.Add("demandunits", String.Empty)
        m_fields.Add("demandfloor", String.Empty)
        m_fields.Add("lineg", String.Empty)
        m_fields.Add("lineo", String.Empty)
        m_fields.Add("forcedem", String.Empty)
        m_fields.Add("altkmultipliers", String.Empty)
        m_fields.Add("vspdslewrate", String.Empty)
        m_fields.Add("vspdalternatew", String.Empty)
        m_fields.Add("hpauxheat", String.Empty)
        m_fields.Add("vspdinstantoff", String.Empty)

        m_fields.Add("a1", String.Empty)
        m_fields.Add("a2", String.Empty)
        m_fields.Add("a3", String.Empty)
        m_fields.Add("a4", String.Empty)
        ' The original A constants default to "1.0". GetXML writes OrigA1 to OrigA4 only when
        ' ImportedFrom2P3 is true, so a reloaded file without those elements falls back to these
        ' defaults.
        m_fields.Add("origa1", "1.0")
        m_fields.Add("origa2", "1.0")
        m_fields.Add("origa3", "1.0")
        m_fields.Add("origa4", "1.0")
        m_fields.Add("k0", String.Empty)
        m_fields.Add("k1", String.Empty)
        m_fields.Add("k2", String.Empty)
        m_fields.Add("k3", String.Empty)
        m_fields.Add("k4", String.Empty)
        m_fields.Add("k5", String.Empty)
        m_fields.Add("k6", String.Empty)
        m_fields.Add("cfm_algo_ver", String.Empty)
        m_fields.Add("ki", String.Empty)
        m_fields.Add("kp", String.Empty)
        m_fields.Add("kd", String.Empty)
        m_fields.Add("hilimitspeed", String.Empty)
        m_fields.Add("hilimitrate", String.Empty)
        m_fields.Add("hilimitosc", String.Empty)
        m_fields.Add("auxoutlospeed", String.Empty)
        m_fields.Add("auxoutblink", String.Empty)
        m_fields.Add("mult_k_fan", String.Empty)
        m_fields.Add("mult_k_dehum", String.Empty)
        m_fields.Add("mult_k_2speedhi", String.Empty)
        m_fields.Add("mult_k_2speedlo", String.Empty)
        m_fields.Add("mult_k_comb", String.Empty)
        m_fields.Add("mult_k_emergency", String.Empty)
        m_fields.Add("mult_k_zone_cool", String.Empty)
        m_fields.Add("mult_k_zone_heat", String.Empty)
        m_fields.Add("mult_k_zone_heatpump", String.Empty)
        m_fields.Add("mult_k_zone_emergency", String.Empty)
        m_fields.Add("adjfctr_vspd_hi", String.Empty)
        m_fields.Add("adjfctr_vspd_lo", String.Empty)
        m_fields.Add("adjfctr_fan_hi", String.Empty)
        m_fields.Add("adjfctr_fan_lo", String.Empty)
        m_fields.Add("adjfctr_humnorm_hi", String.Empty)
        m_fields.Add("adjfctr_humnorm_lo", String.Empty)
        m_fields.Add("adjfctr_humhi_hi", String.Empty)
        m_fields.Add("adjfctr_humhi_lo", String.Empty)
        m_fields.Add("adjfctr_hpmp_hi", String.Empty)
        m_fields.Add("adjfctr_hpmp_lo", String.Empty)
        m_fields.Add("adjfctr_back_hi", String.Empty)
        m_fields.Add("adjfctr_back_lo", String.Empty)
        m_fields.Add("field_select_taps", String.Empty)
        m_fields.Add("pwmsignalrange", String.Empty)

        ' Boolean.FalseString is "False", so the OnDemandInterpolation getter's CBool succeeds on
        ' a fresh instance. An empty default here would make that getter throw.
        m_fields.Add("ondemandinterpolation", Boolean.FalseString)

        ' Profile keys hold enum member names or numbers as text. WriteProfilesToEE parses all of
        ' them, so they must be filled by ReadFromEE, ProfilesToFields or the XML loader before
        ' WriteToEE runs.
        m_fields.Add("profile.selectfieldmode", String.Empty)

        m_fields.Add("profile.hprm.prerun", String.Empty)
        m_fields.Add("profile.hprm.shortrun", String.Empty)
        m_fields.Add("profile.hprm.offdelay", String.Empty)

        m_fields.Add("profile.sr.cool", String.Empty)
        m_fields.Add("profile.sr.emergency", String.Empty)
        m_fields.Add("profile.sr.heat", String.Empty)
        m_fields.Add("profile.sr.heat_pump", String.Empty)
        m_fields.Add("profile.sr.off", String.Empty)

        ' Profile letters a to f map to Profiles(0) to Profiles(5). Each letter has pr, sr and od
        ' entries (pre-run, short run, off delay), and each entry has a time and a demand.
        m_fields.Add("profile.a.pr.time", String.Empty)
        m_fields.Add("profile.a.pr.demand", String.Empty)
        m_fields.Add("profile.a.sr.time", String.Empty)
        m_fields.Add("profile.a.sr.demand", String.Empty)
        m_fields.Add("profile.a.od.time", String.Empty)
        m_fields.Add("profile.a.od.demand", String.Empty)

        m_fields.Add("profile.b.pr.time", String.Empty)
        m_fields.Add("profile.b.pr.demand", String.Empty)
        m_fields.Add("profile.b.sr.time", String.Empty)
        m_fields.Add("profile.b.sr.demand", String.Empty)
        m_fields.Add("profile.b.od.time", String.Empty)
        m_fields.Add("profile.b.od.demand", String.Empty)

        m_fields.Add("profile.c.pr.time", String.Empty)
        m_fields.Add("profile.c.pr.demand", String.Empty)
        m_fields.Add("profile.c.sr.time", String.Empty)
        m_fields.Add("profile.c.sr.demand", String.Empty)
        m_fields.Add("profile.c.od.time", String.Empty)
        m_fields.Add("profile.c.od.demand", String.Empty)

        m_fields.Add("profile.d.pr.time", String.Empty)
        m_fields.Add("profile.d.pr.demand", String.Empty)
        m_fields.Add("profile.d.sr.time", String.Empty)
        m_fields.Add("profile.d.sr.demand", String.Empty)
        m_fields.Add("profile.d.od.time", String.Empty)
        m_fields.Add("profile.d.od.demand", String.Empty)

        m_fields.Add("profile.e.pr.time", String.Empty)
        m_fields.Add("profile.e.pr.demand", String.Empty)
        m_fields.Add("profile.e.sr.time", String.Empty)
        m_fields.Add("profile.e.sr.demand", String.Empty)
        m_fields.Add("profile.e.od.time", String.Empty)
        m_fields.Add("profile.e.od.demand", String.Empty)

        m_fields.Add("profile.f.pr.time", String.Empty)
        m_fields.Add("profile.f.pr.demand", String.Empty)
        m_fields.Add("profile.f.sr.time", String.Empty)
        m_fields.Add("profile.f.sr.demand", String.Empty)
        m_fields.Add("profile.f.od.time", String.Empty)
        m_fields.Add("profile.f.od.demand", String.Empty)

        ' Demand keys follow "demand.<tap>.<mode>", built from the lowercased Tap and Demand_Mode
        ' member names; for example, Tap.TB with Demand_Mode.Heat_Pump gives
        ' "demand.tb.heat_pump". Renaming an enum member without renaming its key here breaks
        ' AppendDemandTableToXML and LoadDemandTableFromXML.
        m_fields.Add("demand.ta.min_altk2spdlo", String.Empty)
        m_fields.Add("demand.ta.max_altkem", String.Empty)
        m_fields.Add("demand.ta.cool", String.Empty)
        m_fields.Add("demand.ta.heat_pump", String.Empty)
        m_fields.Add("demand.ta.back_up", String.Empty)
        m_fields.Add("demand.tb.min_altk2spdlo", String.Empty)
        m_fields.Add("demand.tb.max_altkem", String.Empty)
        m_fields.Add("demand.tb.cool", String.Empty)
        m_fields.Add("demand.tb.heat_pump", String.Empty)
        m_fields.Add("demand.tb.back_up", String.Empty)
        m_fields.Add("demand.tc.min_altk2spdlo", String.Empty)
        m_fields.Add("demand.tc.max_altkem", String.Empty)
        m_fields.Add("demand.tc.cool", String.Empty)
        m_fields.Add("demand.tc.heat_pump", String.Empty)
        m_fields.Add("demand.tc.back_up", String.Empty)
        m_fields.Add("demand.td.min_altk2spdlo", String.Empty)
        m_fields.Add("demand.td.max_altkem", String.Empty)
        m_fields.Add("demand.td.cool", String.Empty)
        m_fields.Add("demand.td.heat_pump", String.Empty)
        m_fields.Add("demand.td.back_up", String.Empty)
    End Sub
#End Region



#Region "Properties"

    ''' <summary>
    ''' WriteToEE passes non-empty text to Short.Parse with the en-US format, so text such as "4" is
    ''' accepted and non-numeric text throws FormatException.
    ''' </summary>
    Public Property Poles() As String
        Get
            Return m_fields.Item("poles")
        End Get
        Set(ByVal Value As String)
            m_fields.Item("poles") = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the constant 1 for this model.
    ''' </summary>
    Public Overrides ReadOnly Property BlakBoxType() As Integer
        Get
            Return 1
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether or not to emulate the 2.3 hu_lookup airflow algrithm on 5.0 boards, Flag stored in EE.
    ''' </summary>
    Public Property Emulate2P3Airflow() As String
        Get
            Return m_fields.Item("emulate2p3airflow")
        End Get
        Set(ByVal Value As String)
            m_fields.Item("emulate2p3airflow") = Value
        End Set
    End Property


    '  This boolean property indicates whether this motor program file was ever opened in 2.3 at some point.

    Public Property ImportedFrom2P3() As Boolean
        Get
            Return ("True" = m_fields("importedfrom2p3"))
        End Get
        Set(ByVal Value As Boolean)
            m_fields("importedfrom2p3") = Value.ToString
        End Set
    End Property


    ''' <summary>
    ''' The getter always returns an empty string and the setter discards its value. GetXML writes
    ''' the literal "0" as the checksum element instead of reading this property.
    ''' </summary>
    Public Overrides Property Checksum() As String
        Get
            Return ""
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    ''' <summary>
    ''' Stored as text only. The memory image is touched when WriteToEE passes this text to
    ''' GetContMode, and ReadFromEE fills it from EE.RegMode.ToString.
    ''' </summary>
    Public Overrides Property ContMode() As String
        Get
            Return m_fields.Item("controlmode")
        End Get
        Set(ByVal Value As String)
            m_fields.Item("controlmode") = Value
        End Set
    End Property

    ''' <summary>
    ''' WriteToEE parses non-empty text with Short.Parse using the en-US format and throws on
    ''' anything that is not a number in Short range.
    ''' </summary>
    Public Property Pulses() As String
        Get
            Return m_fields.Item("pulses")
        End Get
        Set(ByVal Value As String)
            m_fields.Item("pulses") = Value
        End Set
    End Property

    ''' <summary>
    ''' Passes only between the XML file and the fields. Neither ReadFromEE nor WriteToEE reads or
    ''' writes it, so it never reaches the memory image.
    ''' </summary>
    Public Property InputFrequency() As String
        Get
            Return m_fields.Item("inputfrequency")
        End Get
        Set(ByVal Value As String)
            m_fields.Item("inputfrequency") = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be exactly one of the Output_Mode member names as ToString produces them;
    ''' WriteOutputStateToEE ignores any other text.
    ''' </summary>
    Public Property OutputState() As String
        Get
            Return m_fields.Item("outputstate")
        End Get
        Set(ByVal Value As String)
            m_fields.Item("outputstate") = Value
        End Set
    End Property

    ''' <summary>
    ''' Matched against Test_Mode member names by WriteTestModeToEE; unmatched text leaves the
    ''' memory value as it was.
    ''' </summary>
    Public Property TestMode() As String
        Get
            Return m_fields.Item("testmode")
        End Get
        Set(ByVal Value As String)
            m_fields.Item("testmode") = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting this replaces the collection that WriteToEE clones into memory. It does not refresh
    ''' the "profile.*" keys; only ProfilesToFields does that.
    ''' </summary>
    Public Property Profiles() As ProfileCollection
        Get
            Return m_Profiles
        End Get
        Set(ByVal Value As ProfileCollection)
            m_Profiles = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be "ICM1" or "ICM2" as the Field_Select_Tap names print, or WriteFieldSelectTapsToEE
    ''' leaves the memory value unchanged.
    ''' </summary>
    Public Property FieldSelectTaps() As String
        Get
            Return m_fields.Item("field_select_taps")
        End Get
        Set(ByVal value As String)
            m_fields("field_select_taps") = value
        End Set
    End Property

    ''' <summary>
    ''' WriteToEE hands this text to Short.TryParse with the memory property as the result. On
    ''' failure TryParse produces 0, and Visual Basic copies that back into a writable property
    ''' passed ByRef, so empty text writes 0.
    ''' </summary>
    Public Property AirflowDemandMax() As String ' Short
        Get
            Return m_fields("airflowdemandmax")
        End Get
        Set(ByVal Value As String)
            m_fields("airflowdemandmax") = Value
        End Set
    End Property
    Public Property DemandUnits() As String
        Get
            Return m_fields("demandunits")
        End Get
        Set(ByVal Value As String)
            m_fields("demandunits") = Value
        End Set
    End Property

    ''' <summary>
    ''' Parsed as a Short but stored into DemandFloorInByte, and read back from that same byte field
    ''' by ReadFromEE.
    ''' </summary>
    Public Property DemandFloor() As String ' Percent of Max Demand, Short
        Get
            Return m_fields("demandfloor")
        End Get
        Set(ByVal Value As String)
            m_fields("demandfloor") = Value
        End Set
    End Property

    Public Property LineG() As String
        Get
            Return m_fields("lineg")
        End Get
        Set(ByVal Value As String)
            m_fields("lineg") = Value
        End Set
    End Property

    Public Property LineO() As String
        Get
            Return m_fields("lineo")
        End Get
        Set(ByVal Value As String)
            m_fields("lineo") = Value
        End Set
    End Property

    ''' <summary>
    ''' Boolean text. WriteToEE writes False to EE5.ForcedEMMode when this text does not parse, for
    ''' example when it is empty.
    ''' </summary>
    Public Property ForcedEM() As String ' Use or Ignore the ForcedEMMode from EE
        Get
            Return m_fields("forcedem")
        End Get
        Set(ByVal Value As String)
            m_fields("forcedem") = Value
        End Set
    End Property

    ''' <summary>
    ''' Boolean text parsed into EE5.AltKMultipliers; text that does not parse writes False.
    ''' </summary>
    Public Property AltKMultipliers() As String ' Indicates whether the EE values for AltKMultipliers will be ignored or used to modify demand
        Get
            Return m_fields("altkmultipliers")
        End Get
        Set(ByVal Value As String)
            m_fields("altkmultipliers") = Value
        End Set
    End Property

    ''' <summary>
    ''' Boolean text written to EE5.VSpdSlewRateOn and read back from that property by ReadFromEE.
    ''' </summary>
    Public Property VSpdSlewRate() As String
        Get
            Return m_fields("vspdslewrate")
        End Get
        Set(ByVal Value As String)
            m_fields("vspdslewrate") = Value
        End Set
    End Property

    ''' <summary>
    ''' Matched against the Alternate_W_Mode names Normal, HP_Cool_Delay and Back; other text leaves
    ''' memory unchanged.
    ''' </summary>
    Public Property VSpdAlternateW() As String
        Get
            Return m_fields("vspdalternatew")
        End Get
        Set(ByVal Value As String)
            m_fields("vspdalternatew") = Value
        End Set
    End Property

    ''' <summary>
    ''' Boolean text for EE5.HeatPumpAuxiliaryHeat; text that does not parse writes False.
    ''' </summary>
    Public Property HPAuxHeat() As String
        Get
            Return m_fields("hpauxheat")
        End Get
        Set(ByVal Value As String)
            m_fields("hpauxheat") = Value
        End Set
    End Property

    ''' <summary>
    ''' Boolean text for EE5.VSpdInstantOff, parsed the same way as the other flags in WriteToEE.
    ''' </summary>
    Public Property VSpdInstantOff() As String
        Get
            Return m_fields("vspdinstantoff")
        End Get
        Set(ByVal value As String)
            m_fields("vspdinstantoff") = value

        End Set
    End Property

    ''' <summary>
    ''' Unlike most numeric fields, WriteToEE writes this only when it is non-empty and parses as a
    ''' Short, so bad text keeps the memory value.
    ''' </summary>
    Public Property VSpdOn() As String
        Get
            Return m_fields("vspdon")
        End Get
        Set(ByVal Value As String)
            m_fields("vspdon") = Value
        End Set
    End Property
    ''' <summary>
    ''' Same guarded write as VSpdOn, going to EE.PWMTurnOffPoint.
    ''' </summary>
    Public Property VSpdOff() As String
        Get
            Return m_fields("vspdoff")
        End Get
        Set(ByVal Value As String)
            m_fields("vspdoff") = Value
        End Set
    End Property

    ''' <summary>
    ''' Parsed by ECM_Model.ParseToDouble into EE5.DemandConstant_Airflow(A1, False). ReadFromEE
    ''' uses the same False argument, so both directions address the same constant.
    ''' </summary>
    Public Property A1() As String
        Get
            Return m_fields("a1")
        End Get
        Set(ByVal Value As String)
            m_fields("a1") = Value
        End Set
    End Property
    Public Property A2() As String
        Get
            Return m_fields("a2")
        End Get
        Set(ByVal Value As String)
            m_fields("a2") = Value
        End Set
    End Property
    Public Property A3() As String
        Get
            Return m_fields("a3")
        End Get
        Set(ByVal Value As String)
            m_fields("a3") = Value
        End Set
    End Property
    Public Property A4() As String
        Get
            Return m_fields("a4")
        End Get
        Set(ByVal Value As String)
            m_fields("a4") = Value
        End Set
    End Property

    '2P3
    Public Property OrigA1() As String
        Get
            Return m_fields.Item("origa1")
        End Get
        Set(ByVal Value As String)
            m_fields.Item("origa1") = Value
        End Set
    End Property
    Public Property OrigA2() As String
        Get
            Return m_fields.Item("origa2")
        End Get
        Set(ByVal Value As String)
            m_fields.Item("origa2") = Value
        End Set
    End Property
    Public Property OrigA3() As String
        Get
            Return m_fields.Item("origa3")
        End Get
        Set(ByVal Value As String)
            m_fields.Item("origa3") = Value
        End Set
    End Property
    Public Property OrigA4() As String
        Get
            Return m_fields.Item("origa4")
        End Get
        Set(ByVal Value As String)
            m_fields.Item("origa4") = Value
        End Set
    End Property


    ''' <summary>
    ''' CCFM Constant K0
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>K0 value as string</returns>
    Public Property K0() As String
        Get
            Return m_fields.Item("k0")
        End Get
        Set(ByVal value As String)
            m_fields.Item("k0") = value
        End Set
    End Property


    ''' <summary>
    ''' CCFM Constant K1
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>K1 value as string</returns>
    Public Property K1() As String
        Get
            Return m_fields.Item("k1")
        End Get
        Set(ByVal value As String)
            m_fields.Item("k1") = value
        End Set
    End Property


    ''' <summary>
    ''' CCFM Constant K2
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>K2 value as string</returns>
    Public Property K2() As String
        Get
            Return m_fields.Item("k2")
        End Get
        Set(ByVal value As String)
            m_fields.Item("k2") = value
        End Set
    End Property


    ''' <summary>
    ''' CCFM Constant K3
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>K3 value as string</returns>
    Public Property K3() As String
        Get
            Return m_fields.Item("k3")
        End Get
        Set(ByVal value As String)
            m_fields.Item("k3") = value
        End Set
    End Property


    ''' <summary>
    ''' CCFM Constant K4
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>K4 value as string</returns>
    Public Property K4() As String
        Get
            Return m_fields.Item("k4")
        End Get
        Set(ByVal value As String)
            m_fields.Item("k4") = value
        End Set
    End Property


    ''' <summary>
    ''' CCFM Constant K5
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>K5 value as string</returns>
    Public Property K5() As String
        Get
            Return m_fields.Item("k5")
        End Get
        Set(ByVal value As String)
            m_fields.Item("k5") = value
        End Set
    End Property


    ''' <summary>
    ''' CCFM Constant K6
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>K6 value as string</returns>
    Public Property K6() As String
        Get
            Return m_fields.Item("k6")
        End Get
        Set(ByVal value As String)
            m_fields.Item("k6") = value
        End Set
    End Property


    ''' <summary>
    ''' CCFM algorithm version.
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>cfm_algorithm_version value as string</returns>
    Public Property CFM_Algo_Ver() As String
        Get
            Return m_fields.Item("cfm_algo_ver")
        End Get
        Set(ByVal value As String)
            m_fields.Item("cfm_algo_ver") = value
        End Set
    End Property

    ''' <summary>
    ''' Ki, Kp and Kd are Short text for EE5.FeedbackConstant. They are parsed with the en-US format
    ''' and any number style.
    ''' </summary>
    Public Property Ki() As String
        Get
            Return m_fields("ki")
        End Get
        Set(ByVal Value As String)
            m_fields("ki") = Value
        End Set
    End Property
    Public Property Kp() As String
        Get
            Return m_fields("kp")
        End Get
        Set(ByVal Value As String)
            m_fields("kp") = Value
        End Set
    End Property
    Public Property Kd() As String
        Get
            Return m_fields("kd")
        End Get
        Set(ByVal Value As String)
            m_fields("kd") = Value
        End Set
    End Property

    ''' <summary>
    ''' Read from and written to MultHiLimitSpeed(False); both directions pass the same False
    ''' argument.
    ''' </summary>
    Public Property HiLimitSpeed() As String 'Percent of Max RPM, Short
        Get
            Return m_fields("hilimitspeed")
        End Get
        Set(ByVal Value As String)
            m_fields("hilimitspeed") = Value
        End Set
    End Property

    Public Property HiLimitRate() As String
        Get
            Return m_fields("hilimitrate")
        End Get
        Set(ByVal Value As String)
            m_fields("hilimitrate") = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds Boolean text despite sitting with the numeric limits; WriteToEE uses Boolean.TryParse
    ''' for it.
    ''' </summary>
    Public Property HiLimitOsc() As String
        Get
            Return m_fields("hilimitosc")
        End Get
        Set(ByVal Value As String)
            m_fields("hilimitosc") = Value
        End Set
    End Property

    Public Property AuxOutLoSpeed() As String 'Percent of Max RPM, Short
        Get
            Return m_fields("auxoutlospeed")
        End Get
        Set(ByVal Value As String)
            m_fields("auxoutlospeed") = Value
        End Set
    End Property
    ''' <summary>
    ''' Parsed with Double.TryParse, unlike AuxOutLoSpeed, which is a Short.
    ''' </summary>
    Public Property AuxOutBlink() As String
        Get
            Return m_fields("auxoutblink")
        End Get
        Set(ByVal Value As String)
            m_fields("auxoutblink") = Value
        End Set
    End Property

    ''' <summary>
    ''' The six Mult_K values go through ECM_Model.ParseToSingle into EE5.MultK(factor, False).
    ''' </summary>
    Public Property Mult_K_Fan() As String
        Get
            Return m_fields("mult_k_fan")
        End Get
        Set(ByVal Value As String)
            m_fields("mult_k_fan") = Value
        End Set
    End Property
    Public Property Mult_K_DeHum() As String
        Get
            Return m_fields("mult_k_dehum")
        End Get
        Set(ByVal Value As String)
            m_fields("mult_k_dehum") = Value
        End Set
    End Property
    Public Property Mult_K_2SpeedHi() As String
        Get
            Return m_fields("mult_k_2speedhi")
        End Get
        Set(ByVal Value As String)
            m_fields("mult_k_2speedhi") = Value
        End Set
    End Property
    Public Property Mult_K_2SpeedLo() As String
        Get
            Return m_fields("mult_k_2speedlo")
        End Get
        Set(ByVal Value As String)
            m_fields("mult_k_2speedlo") = Value
        End Set
    End Property
    Public Property Mult_K_Comb() As String
        Get
            Return m_fields("mult_k_comb")
        End Get
        Set(ByVal Value As String)
            m_fields("mult_k_comb") = Value
        End Set
    End Property
    Public Property Mult_K_Emergency() As String
        Get
            Return m_fields("mult_k_emergency")
        End Get
        Set(ByVal Value As String)
            m_fields("mult_k_emergency") = Value
        End Set
    End Property

    ''' <summary>
    ''' The four zone multipliers are Short text, not Single like the Mult_K factors above.
    ''' </summary>
    Public Property Mult_K_Zone_Cool() As String
        Get
            Return m_fields("mult_k_zone_cool")
        End Get
        Set(ByVal Value As String)
            m_fields("mult_k_zone_cool") = Value
        End Set
    End Property
    Public Property Mult_K_Zone_Heat() As String
        Get
            Return m_fields("mult_k_zone_heat")
        End Get
        Set(ByVal Value As String)
            m_fields("mult_k_zone_heat") = Value
        End Set
    End Property
    Public Property Mult_K_Zone_HeatPump() As String
        Get
            Return m_fields("mult_k_zone_heatpump")
        End Get
        Set(ByVal Value As String)
            m_fields("mult_k_zone_heatpump") = Value
        End Set
    End Property
    Public Property Mult_K_Zone_Emergency() As String
        Get
            Return m_fields("mult_k_zone_emergency")
        End Get
        Set(ByVal Value As String)
            m_fields("mult_k_zone_emergency") = Value
        End Set
    End Property


    ''' <summary>
    ''' The adjustment factors are parsed with Byte.TryParse, so only 0 to 255 are accepted; "256"
    ''' fails and writes 0 to the memory property.
    ''' </summary>
    Public Property AdjFctr_VSpd_Hi() As String
        Get
            Return m_fields("adjfctr_vspd_hi")
        End Get
        Set(ByVal value As String)
            m_fields("adjfctr_vspd_hi") = value
        End Set
    End Property
    Public Property AdjFctr_VSpd_Lo() As String
        Get
            Return m_fields("adjfctr_vspd_lo")
        End Get
        Set(ByVal value As String)
            m_fields("adjfctr_vspd_lo") = value
        End Set
    End Property

    Public Property AdjFctr_Fan_Hi() As String
        Get
            Return m_fields("adjfctr_fan_hi")
        End Get
        Set(ByVal value As String)
            m_fields("adjfctr_fan_hi") = value
        End Set
    End Property
    Public Property AdjFctr_Fan_Lo() As String
        Get
            Return m_fields("adjfctr_fan_lo")
        End Get
        Set(ByVal value As String)
            m_fields("adjfctr_fan_lo") = value
        End Set
    End Property

    Public Property AdjFctr_HumNorm_Hi() As String
        Get
            Return m_fields("adjfctr_humnorm_hi")
        End Get
        Set(ByVal value As String)
            m_fields("adjfctr_humnorm_hi") = value
        End Set
    End Property
    Public Property AdjFctr_HumNorm_Lo() As String
        Get
            Return m_fields("adjfctr_humnorm_lo")
        End Get
        Set(ByVal value As String)
            m_fields("adjfctr_humnorm_lo") = value
        End Set
    End Property

    Public Property AdjFctr_HumHi_Hi() As String
        Get
            Return m_fields("adjfctr_humhi_hi")
        End Get
        Set(ByVal value As String)
            m_fields("adjfctr_humhi_hi") = value
        End Set
    End Property
    Public Property AdjFctr_HumHi_Lo() As String
        Get
            Return m_fields("adjfctr_humhi_lo")
        End Get
        Set(ByVal value As String)
            m_fields("adjfctr_humhi_lo") = value
        End Set
    End Property

    Public Property AdjFctr_HPmp_Hi() As String
        Get
            Return m_fields("adjfctr_hpmp_hi")
        End Get
        Set(ByVal value As String)
            m_fields("adjfctr_hpmp_hi") = value
        End Set
    End Property
    Public Property AdjFctr_HPmp_Lo() As String
        Get
            Return m_fields("adjfctr_hpmp_lo")
        End Get
        Set(ByVal value As String)
            m_fields("adjfctr_hpmp_lo") = value
        End Set
    End Property

    Public Property AdjFctr_Back_Hi() As String
        Get
            Return m_fields("adjfctr_back_hi")
        End Get
        Set(ByVal value As String)
            m_fields("adjfctr_back_hi") = value
        End Set
    End Property
    Public Property AdjFctr_Back_Lo() As String
        Get
            Return m_fields("adjfctr_back_lo")
        End Get
        Set(ByVal value As String)
            m_fields("adjfctr_back_lo") = value
        End Set
    End Property

    ''' <summary>
    ''' Compared case-insensitively with "low" and "high" in WriteToEE; any other value leaves
    ''' EE5.PWMFrequencyRange unchanged.
    ''' </summary>
    Public Property PWMSignalRange() As String
        Get
            Return m_fields("pwmsignalrange")
        End Get
        Set(ByVal value As String)
            m_fields("pwmsignalrange") = value
        End Set
    End Property

    ''' <summary>
    ''' CBool throws InvalidCastException when the stored text is not Boolean-like. The "False"
    ''' default from InitFields keeps this getter working on a fresh instance.
    ''' </summary>
    Public Property OnDemandInterpolation() As Boolean
        Get
            Return CBool(m_fields("ondemandinterpolation"))
        End Get
        Set(ByVal value As Boolean)
            m_fields("ondemandinterpolation") = CStr(value)
        End Set
    End Property

#End Region


#Region "Methods"
#End Region

#Region ".1xml File Helpers"
    ''' <summary>
    ''' Turns the control-mode text into a numeric RegulationMode code. The match is case-sensitive,
    ''' and anything other than "CFM", including empty or lowercase text, gives 2, the same as
    ''' "SPEED".
    ''' </summary>
    Private Function GetContMode(ByVal strContMode As String) As Short
        Select Case strContMode
            Case "SPEED"
                Return 2
            Case "CFM"
                Return 1
            Case Else
                Return 2
        End Select
    End Function

    ''' <summary>
    ''' Case-sensitive mapping from operating-mode text to OperatingMode. "PWM_5P0" lands on the
    ''' same value as "PWM", and unknown or empty text falls back to TSTAT, so this method never
    ''' throws.
    ''' </summary>
    Private Function GetOpMode(ByVal strOpMode As String) As Short
        Select Case strOpMode
            Case "TSTAT"
                Return UserMemory.OperatingMode.TSTAT
            Case "PWM"
                Return UserMemory.OperatingMode.PWM
            Case "SERIAL"
                Return UserMemory.OperatingMode.SERIAL
            Case "AUTOSWITCH"
                Return UserMemory.OperatingMode.AUTOSWITCH
            Case "PWM_3P0"
                Return UserMemory.OperatingMode.PWM_3P0
            Case "PWM_5P0"
                Return UserMemory.OperatingMode.PWM
            Case "NORUN"
                Return UserMemory.OperatingMode.NORUN
            Case Else
                Return UserMemory.OperatingMode.TSTAT
        End Select
    End Function

    ''' <summary>
    ''' Compares the uppercased text, so "OneHalf" and "ONEHALF" both match. Any name outside the
    ''' list throws, which stops WriteToEE before the remaining values reach memory.
    ''' </summary>
    Public Overridable Function GetHorsePower(ByVal strHP As String) As Short
        Select Case strHP.ToUpper
            Case "ONETHIRD"
                Return UserMemory.HP.OneThird
            Case "ONETHIRDSPECIAL"
                Return UserMemory.HP.OneThirdSpecial
            Case "ONEHALF"
                Return UserMemory.HP.OneHalf
            Case "THREEQUARTER"
                Return UserMemory.HP.ThreeQuarter
            Case "THREEQUARTERSPECIAL"
                Return UserMemory.HP.ThreeQuarterSpecial
            Case "ONE"
                Return UserMemory.HP.One
            Case "ONEEXTRASPECIAL"
                Return UserMemory.HP.OneExtraSpecial
            Case "ONESPECIAL"
                Return UserMemory.HP.OneSpecial
            Case Else

                ' The message includes the text that failed to match, to show which value in the
                ' file was rejected.
                Throw New InvalidEnumArgumentException("Invalid Horsepower (" & strHP.ToString & ") on file.")
        End Select
    End Function

    ''' <summary>
    ''' Case-sensitive, and only "CW" or "CCW" are accepted. WriteToEE calls this for t1RotDir and
    ''' for a non-empty VSpdRotDir.
    ''' </summary>
    Private Function RotDir(ByVal strRot As String) As Short
        Select Case strRot
            Case "CW"
                Return UserMemory.Rotation_Direction.CW
            Case "CCW"
                Return UserMemory.Rotation_Direction.CCW
            Case Else
                Throw New InvalidEnumArgumentException
        End Select
    End Function
#End Region

#Region ".mpt file Helpers"

    ''' <summary>
    ''' OpMode is inherited text. Because GetOpMode always returns a value, this write never fails;
    ''' unknown text becomes TSTAT.
    ''' </summary>
    Private Sub WriteOpModeToEE()
        m_EE.OpMode = GetOpMode(OpMode)
    End Sub

    ''' <summary>
    ''' Control Mode
    ''' </summary>
    Private Sub WriteContModeToEE()
        Dim tempRegMode As UserMemory.RegulationMode
        ' The Short code from GetContMode is converted to RegulationMode. Only the comparison with
        ' RegulationMode.CFM below matters here; no regulation mode is written to memory in this
        ' method.
        tempRegMode = GetContMode(ContMode)
        ' The CFM branch sets Constant_CFM_Mode true only when Constant_CFM_Mode_Allowed is
        ' true. Any other mode clears the flag.
        If tempRegMode = UserMemory.RegulationMode.CFM Then
            If m_EE.Constant_CFM_Mode_Allowed = True Then
                m_EE.Constant_CFM_Mode = True
            Else
                m_EE.Constant_CFM_Mode = False
            End If
        Else
            m_EE.Constant_CFM_Mode = False
        End If
    End Sub

    ''' <summary>
    ''' Compares the text with each Output_Mode name as ToString gives it, which is the same form
    ''' ReadFromEE stores. With no Case Else, empty or unmatched text leaves EE.OutputState
    ''' unchanged.
    ''' </summary>
    Private Sub WriteOutputStateToEE()
        Select Case OutputState
            Case UserMemory.Output_Mode.Output_OFF.ToString
                Me.EE.OutputState = UserMemory.Output_Mode.Output_OFF
            Case UserMemory.Output_Mode.Output_Tach.ToString
                Me.EE.OutputState = UserMemory.Output_Mode.Output_Tach
            Case UserMemory.Output_Mode.Output_Blink.ToString
                Me.EE.OutputState = UserMemory.Output_Mode.Output_Blink
            Case UserMemory.Output_Mode.Output_Blink_Special.ToString
                Me.EE.OutputState = UserMemory.Output_Mode.Output_Blink_Special
            Case UserMemory.Output_Mode.Output_Limit_Over_Speed.ToString
                Me.EE.OutputState = UserMemory.Output_Mode.Output_Limit_Over_Speed
            Case UserMemory.Output_Mode.Output_Limit_Over_Under_Speed.ToString
                Me.EE.OutputState = UserMemory.Output_Mode.Output_Limit_Over_Under_Speed
            Case UserMemory.Output_Mode.Output_Limit_Under_Speed.ToString
                Me.EE.OutputState = UserMemory.Output_Mode.Output_Limit_Under_Speed
        End Select
    End Sub

    ''' <summary>
    ''' Writes through the UserMemory5P0 cast, so EE must be that type. Unmatched text, including
    ''' the empty default, skips the write.
    ''' </summary>
    Private Sub WriteTestModeToEE()
        Select Case TestMode
            Case UserMemory.Test_Mode.Un_Used.ToString
                DirectCast(Me.EE, UserMemory5P0).TestMode = UserMemory.Test_Mode.Un_Used
            Case UserMemory.Test_Mode.Freeze.ToString
                DirectCast(Me.EE, UserMemory5P0).TestMode = UserMemory.Test_Mode.Freeze
            Case UserMemory.Test_Mode.Force_Blink.ToString
                DirectCast(Me.EE, UserMemory5P0).TestMode = UserMemory.Test_Mode.Force_Blink
            Case UserMemory.Test_Mode.Torque_70pct.ToString
                DirectCast(Me.EE, UserMemory5P0).TestMode = UserMemory.Test_Mode.Torque_70pct
        End Select
    End Sub

    ''' <summary>
    ''' Same name-matching pattern for the two field-select taps; other text leaves memory
    ''' untouched.
    ''' </summary>
    Private Sub WriteFieldSelectTapsToEE()
        Select Case FieldSelectTaps
            Case UserMemory.Field_Select_Tap.ICM1.ToString
                DirectCast(Me.EE, UserMemory5P0).FieldSelectTaps = UserMemory.Field_Select_Tap.ICM1
            Case UserMemory.Field_Select_Tap.ICM2.ToString
                DirectCast(Me.EE, UserMemory5P0).FieldSelectTaps = UserMemory.Field_Select_Tap.ICM2
        End Select
    End Sub

    ''' <summary>
    ''' Accepts only the UnitsType names Percent, English and Metric.
    ''' </summary>
    Private Sub WriteDemandUnitsToEE()
        Select Case DemandUnits
            Case UserMemory.UnitsType.Percent.ToString
                Me.EE.DemandUnits = UserMemory.UnitsType.Percent
            Case UserMemory.UnitsType.English.ToString
                Me.EE.DemandUnits = UserMemory.UnitsType.English
            Case UserMemory.UnitsType.Metric.ToString
                Me.EE.DemandUnits = UserMemory.UnitsType.Metric
        End Select
    End Sub

    ''' <summary>
    ''' LineG accepts the Line_Master_Mode names Master and Non_Master; nothing else changes memory.
    ''' </summary>
    Private Sub WriteLineGToEE()
        Select Case LineG
            Case UserMemory.Line_Master_Mode.Master.ToString
                DirectCast(Me.EE, UserMemory5P0).LineG = UserMemory.Line_Master_Mode.Master
            Case UserMemory.Line_Master_Mode.Non_Master.ToString
                DirectCast(Me.EE, UserMemory5P0).LineG = UserMemory.Line_Master_Mode.Non_Master
        End Select
    End Sub

    ''' <summary>
    ''' LineO accepts the Function_Mode names Cool and Heat only; other Function_Mode names are not
    ''' written here.
    ''' </summary>
    Private Sub WriteLineOToEE()
        Select Case LineO
            Case UserMemory.Function_Mode.Cool.ToString
                DirectCast(Me.EE, UserMemory5P0).LineO = UserMemory.Function_Mode.Cool
            Case UserMemory.Function_Mode.Heat.ToString
                DirectCast(Me.EE, UserMemory5P0).LineO = UserMemory.Function_Mode.Heat

        End Select

    End Sub


    ''' <summary>
    ''' Matches the three Alternate_W_Mode names; text that fits none of them keeps the current
    ''' memory value.
    ''' </summary>
    Private Sub WriteVSpdAlternateWToEE()
        Select Case VSpdAlternateW
            Case UserMemory.Alternate_W_Mode.Normal.ToString
                DirectCast(Me.EE, UserMemory5P0).VSpdAlternateW = UserMemory.Alternate_W_Mode.Normal
            Case UserMemory.Alternate_W_Mode.HP_Cool_Delay.ToString
                DirectCast(Me.EE, UserMemory5P0).VSpdAlternateW = UserMemory.Alternate_W_Mode.HP_Cool_Delay
            Case UserMemory.Alternate_W_Mode.Back.ToString
                DirectCast(Me.EE, UserMemory5P0).VSpdAlternateW = UserMemory.Alternate_W_Mode.Back
        End Select
    End Sub
#End Region

#Region ".1xml file helpers - Profiles"
    ''' <summary>
    ''' Load the Profiles from EE into the .1xml file...
    ''' </summary>
    Private Sub ReadProfilesFromEE()
        ProfilesToFields(CType(EE, UserMemory5P0).Profiles)
    End Sub

    ''' <summary>
    ''' Write the Profiles from the .1xml file to the EE
    ''' </summary>
    Private Sub WriteProfilesToEE()
        'Common
        DirectCast(Me.EE, UserMemory5P0).Profiles.ProfileSelectFieldMode = CType([Enum].Parse(GetType(UserMemory.Function_Mode), m_fields("profile.selectfieldmode")), UserMemory.Function_Mode)

        'Heat Pump Run Mode
        DirectCast(Me.EE, UserMemory5P0).Profiles.HeatPumpRunMode(Profile.Profile_Run.PreRun) = CType([Enum].Parse(GetType(Profile.Profile_Heat_Pump_Run_Mode), m_fields("profile.hprm.prerun")), Profile.Profile_Heat_Pump_Run_Mode)
        DirectCast(Me.EE, UserMemory5P0).Profiles.HeatPumpRunMode(Profile.Profile_Run.ShortRun) = CType([Enum].Parse(GetType(Profile.Profile_Heat_Pump_Run_Mode), m_fields("profile.hprm.shortrun")), Profile.Profile_Heat_Pump_Run_Mode)
        DirectCast(Me.EE, UserMemory5P0).Profiles.HeatPumpRunMode(Profile.Profile_Run.OffDelay) = CType([Enum].Parse(GetType(Profile.Profile_Heat_Pump_Run_Mode), m_fields("profile.hprm.offdelay")), Profile.Profile_Heat_Pump_Run_Mode)

        'Slew Rate
        DirectCast(Me.EE, UserMemory5P0).Profiles.SlewRates(Profile.Profile_Slew_Rate_Mode.Cool) = CType([Enum].Parse(GetType(UserMemory.Slew_Rate), m_fields("profile.sr.cool")), UserMemory.Slew_Rate)
        ' Slew rates are written per mode from names such as the ones ProfilesToFields stores.
        ' Enum.Parse is case-sensitive here because no ignore-case flag is passed.
        DirectCast(Me.EE, UserMemory5P0).Profiles.SlewRates(Profile.Profile_Slew_Rate_Mode.Emergency) = CType([Enum].Parse(GetType(UserMemory.Slew_Rate), m_fields("profile.sr.emergency")), UserMemory.Slew_Rate)
        DirectCast(Me.EE, UserMemory5P0).Profiles.SlewRates(Profile.Profile_Slew_Rate_Mode.Heat) = CType([Enum].Parse(GetType(UserMemory.Slew_Rate), m_fields("profile.sr.heat")), UserMemory.Slew_Rate)
        DirectCast(Me.EE, UserMemory5P0).Profiles.SlewRates(Profile.Profile_Slew_Rate_Mode.Heat_Pump) = CType([Enum].Parse(GetType(UserMemory.Slew_Rate), m_fields("profile.sr.heat_pump")), UserMemory.Slew_Rate)
        DirectCast(Me.EE, UserMemory5P0).Profiles.SlewRates(Profile.Profile_Slew_Rate_Mode.Off) = CType([Enum].Parse(GetType(UserMemory.Slew_Rate), m_fields("profile.sr.off")), UserMemory.Slew_Rate)

        'Profile A
        'Pre-run
        DirectCast(Me.EE, UserMemory5P0).Profiles(0)(Profile.Profile_Run.PreRun).Time = Single.Parse(m_fields("profile.a.pr.time"), ECM_Model.numberFormatEnUS)
        ' Times use the en-US format, but demands are parsed with Byte.Parse under the current
        ' culture. Demands must be whole numbers from 0 to 255; "300" throws OverflowException.
        DirectCast(Me.EE, UserMemory5P0).Profiles(0)(Profile.Profile_Run.PreRun).Demand = Byte.Parse(m_fields("profile.a.pr.demand"))
        'Short Run
        DirectCast(Me.EE, UserMemory5P0).Profiles(0)(Profile.Profile_Run.ShortRun).Time = Single.Parse(m_fields("profile.a.sr.time"), ECM_Model.numberFormatEnUS)
        DirectCast(Me.EE, UserMemory5P0).Profiles(0)(Profile.Profile_Run.ShortRun).Demand = Byte.Parse(m_fields("profile.a.sr.demand"))
        'Off Delay
        DirectCast(Me.EE, UserMemory5P0).Profiles(0)(Profile.Profile_Run.OffDelay).Time = Single.Parse(m_fields("profile.a.od.time"), ECM_Model.numberFormatEnUS)
        DirectCast(Me.EE, UserMemory5P0).Profiles(0)(Profile.Profile_Run.OffDelay).Demand = Byte.Parse(m_fields("profile.a.od.demand"))

        'Profile B
        'Pre-run
        DirectCast(Me.EE, UserMemory5P0).Profiles(1)(Profile.Profile_Run.PreRun).Time = Single.Parse(m_fields("profile.b.pr.time"), ECM_Model.numberFormatEnUS)
        DirectCast(Me.EE, UserMemory5P0).Profiles(1)(Profile.Profile_Run.PreRun).Demand = Byte.Parse(m_fields("profile.b.pr.demand"))
        'Short Run
        DirectCast(Me.EE, UserMemory5P0).Profiles(1)(Profile.Profile_Run.ShortRun).Time = Single.Parse(m_fields("profile.b.sr.time"), ECM_Model.numberFormatEnUS)
        DirectCast(Me.EE, UserMemory5P0).Profiles(1)(Profile.Profile_Run.ShortRun).Demand = Byte.Parse(m_fields("profile.b.sr.demand"))
        'Off Delay
        DirectCast(Me.EE, UserMemory5P0).Profiles(1)(Profile.Profile_Run.OffDelay).Time = Single.Parse(m_fields("profile.b.od.time"), ECM_Model.numberFormatEnUS)
        DirectCast(Me.EE, UserMemory5P0).Profiles(1)(Profile.Profile_Run.OffDelay).Demand = Byte.Parse(m_fields("profile.b.od.demand"))

        'Profile C
        'Pre-run
        DirectCast(Me.EE, UserMemory5P0).Profiles(2)(Profile.Profile_Run.PreRun).Time = Single.Parse(m_fields("profile.c.pr.time"), ECM_Model.numberFormatEnUS)
        DirectCast(Me.EE, UserMemory5P0).Profiles(2)(Profile.Profile_Run.PreRun).Demand = Byte.Parse(m_fields("profile.c.pr.demand"))
        'Short Run
        DirectCast(Me.EE, UserMemory5P0).Profiles(2)(Profile.Profile_Run.ShortRun).Time = Single.Parse(m_fields("profile.c.sr.time"), ECM_Model.numberFormatEnUS)
        DirectCast(Me.EE, UserMemory5P0).Profiles(2)(Profile.Profile_Run.ShortRun).Demand = Byte.Parse(m_fields("profile.c.sr.demand"))
        'Off Delay
        DirectCast(Me.EE, UserMemory5P0).Profiles(2)(Profile.Profile_Run.OffDelay).Time = Single.Parse(m_fields("profile.c.od.time"), ECM_Model.numberFormatEnUS)
        DirectCast(Me.EE, UserMemory5P0).Profiles(2)(Profile.Profile_Run.OffDelay).Demand = Byte.Parse(m_fields("profile.c.od.demand"))

        'Profile D
        'Pre-run
        DirectCast(Me.EE, UserMemory5P0).Profiles(3)(Profile.Profile_Run.PreRun).Time = Single.Parse(m_fields("profile.d.pr.time"), ECM_Model.numberFormatEnUS)
        DirectCast(Me.EE, UserMemory5P0).Profiles(3)(Profile.Profile_Run.PreRun).Demand = Byte.Parse(m_fields("profile.d.pr.demand"))
        'Short Run
        DirectCast(Me.EE, UserMemory5P0).Profiles(3)(Profile.Profile_Run.ShortRun).Time = Single.Parse(m_fields("profile.d.sr.time"), ECM_Model.numberFormatEnUS)
        DirectCast(Me.EE, UserMemory5P0).Profiles(3)(Profile.Profile_Run.ShortRun).Demand = Byte.Parse(m_fields("profile.d.sr.demand"))
        'Off Delay
        DirectCast(Me.EE, UserMemory5P0).Profiles(3)(Profile.Profile_Run.OffDelay).Time = Single.Parse(m_fields("profile.d.od.time"), ECM_Model.numberFormatEnUS)
        DirectCast(Me.EE, UserMemory5P0).Profiles(3)(Profile.Profile_Run.OffDelay).Demand = Byte.Parse(m_fields("profile.d.od.demand"))

        'Profile E
        'Pre-run
        DirectCast(Me.EE, UserMemory5P0).Profiles(4)(Profile.Profile_Run.PreRun).Time = Single.Parse(m_fields("profile.e.pr.time"), ECM_Model.numberFormatEnUS)
        DirectCast(Me.EE, UserMemory5P0).Profiles(4)(Profile.Profile_Run.PreRun).Demand = Byte.Parse(m_fields("profile.e.pr.demand"))
        'Short Run
        DirectCast(Me.EE, UserMemory5P0).Profiles(4)(Profile.Profile_Run.ShortRun).Time = Single.Parse(m_fields("profile.e.sr.time"), ECM_Model.numberFormatEnUS)
        DirectCast(Me.EE, UserMemory5P0).Profiles(4)(Profile.Profile_Run.ShortRun).Demand = Byte.Parse(m_fields("profile.e.sr.demand"))
        'Off Delay
        DirectCast(Me.EE, UserMemory5P0).Profiles(4)(Profile.Profile_Run.OffDelay).Time = Single.Parse(m_fields("profile.e.od.time"), ECM_Model.numberFormatEnUS)
        DirectCast(Me.EE, UserMemory5P0).Profiles(4)(Profile.Profile_Run.OffDelay).Demand = Byte.Parse(m_fields("profile.e.od.demand"))

        'Profile F
        'Pre-run
        DirectCast(Me.EE, UserMemory5P0).Profiles(5)(Profile.Profile_Run.PreRun).Time = Single.Parse(m_fields("profile.f.pr.time"), ECM_Model.numberFormatEnUS)
        DirectCast(Me.EE, UserMemory5P0).Profiles(5)(Profile.Profile_Run.PreRun).Demand = Byte.Parse(m_fields("profile.f.pr.demand"))
        'Short Run
        DirectCast(Me.EE, UserMemory5P0).Profiles(5)(Profile.Profile_Run.ShortRun).Time = Single.Parse(m_fields("profile.f.sr.time"), ECM_Model.numberFormatEnUS)
        DirectCast(Me.EE, UserMemory5P0).Profiles(5)(Profile.Profile_Run.ShortRun).Demand = Byte.Parse(m_fields("profile.f.sr.demand"))
        'Off Delay
        DirectCast(Me.EE, UserMemory5P0).Profiles(5)(Profile.Profile_Run.OffDelay).Time = Single.Parse(m_fields("profile.f.od.time"), ECM_Model.numberFormatEnUS)
        DirectCast(Me.EE, UserMemory5P0).Profiles(5)(Profile.Profile_Run.OffDelay).Demand = Byte.Parse(m_fields("profile.f.od.demand"))
    End Sub

    ''' <summary>
    ''' Copy Demands from EE to .1xml file...
    ''' </summary>
    Private Sub ReadDemandsFromEE()
        m_fields("demand.ta.min_altk2spdlo") = CType(EE, UserMemory5P0)(Tap.TA, Demand_Mode.Min_AltK2SpdLo).ToString(ECM_Model.numberFormatEnUS)
        m_fields("demand.ta.max_altkem") = CType(EE, UserMemory5P0)(Tap.TA, Demand_Mode.Max_AltKEm).ToString(ECM_Model.numberFormatEnUS)
        m_fields("demand.ta.cool") = CType(EE, UserMemory5P0)(Tap.TA, Demand_Mode.Cool).ToString(ECM_Model.numberFormatEnUS)
        m_fields("demand.ta.heat_pump") = CType(EE, UserMemory5P0)(Tap.TA, Demand_Mode.Heat_Pump).ToString(ECM_Model.numberFormatEnUS)
        m_fields("demand.ta.back_up") = CType(EE, UserMemory5P0)(Tap.TA, Demand_Mode.Back_Up).ToString(ECM_Model.numberFormatEnUS)
        m_fields("demand.tb.min_altk2spdlo") = CType(EE, UserMemory5P0)(Tap.TB, Demand_Mode.Min_AltK2SpdLo).ToString(ECM_Model.numberFormatEnUS)
        m_fields("demand.tb.max_altkem") = CType(EE, UserMemory5P0)(Tap.TB, Demand_Mode.Max_AltKEm).ToString(ECM_Model.numberFormatEnUS)
        m_fields("demand.tb.cool") = CType(EE, UserMemory5P0)(Tap.TB, Demand_Mode.Cool).ToString(ECM_Model.numberFormatEnUS)
        m_fields("demand.tb.heat_pump") = CType(EE, UserMemory5P0)(Tap.TB, Demand_Mode.Heat_Pump).ToString(ECM_Model.numberFormatEnUS)
        m_fields("demand.tb.back_up") = CType(EE, UserMemory5P0)(Tap.TB, Demand_Mode.Back_Up).ToString(ECM_Model.numberFormatEnUS)
        m_fields("demand.tc.min_altk2spdlo") = CType(EE, UserMemory5P0)(Tap.TC, Demand_Mode.Min_AltK2SpdLo).ToString(ECM_Model.numberFormatEnUS)
        m_fields("demand.tc.max_altkem") = CType(EE, UserMemory5P0)(Tap.TC, Demand_Mode.Max_AltKEm).ToString(ECM_Model.numberFormatEnUS)
        m_fields("demand.tc.cool") = CType(EE, UserMemory5P0)(Tap.TC, Demand_Mode.Cool).ToString(ECM_Model.numberFormatEnUS)
        m_fields("demand.tc.heat_pump") = CType(EE, UserMemory5P0)(Tap.TC, Demand_Mode.Heat_Pump).ToString(ECM_Model.numberFormatEnUS)
        m_fields("demand.tc.back_up") = CType(EE, UserMemory5P0)(Tap.TC, Demand_Mode.Back_Up).ToString(ECM_Model.numberFormatEnUS)
        m_fields("demand.td.min_altk2spdlo") = CType(EE, UserMemory5P0)(Tap.TD, Demand_Mode.Min_AltK2SpdLo).ToString(ECM_Model.numberFormatEnUS)
        m_fields("demand.td.max_altkem") = CType(EE, UserMemory5P0)(Tap.TD, Demand_Mode.Max_AltKEm).ToString(ECM_Model.numberFormatEnUS)
        m_fields("demand.td.cool") = CType(EE, UserMemory5P0)(Tap.TD, Demand_Mode.Cool).ToString(ECM_Model.numberFormatEnUS)
        m_fields("demand.td.heat_pump") = CType(EE, UserMemory5P0)(Tap.TD, Demand_Mode.Heat_Pump).ToString(ECM_Model.numberFormatEnUS)
        m_fields("demand.td.back_up") = CType(EE, UserMemory5P0)(Tap.TD, Demand_Mode.Back_Up).ToString(ECM_Model.numberFormatEnUS)
    End Sub

    ''' <summary>
    ''' Copy the Demand Values from .1xml file into EE
    ''' </summary>
    Private Sub WriteDemandsToEE()
        ' Values must fit a Short (-32768 to 32767). The first one out of range throws, and the
        ' cells before it are already stored.
        CType(EE, UserMemory5P0)(Tap.TA, Demand_Mode.Min_AltK2SpdLo) = Short.Parse(m_fields("demand.ta.min_altk2spdlo"), ECM_Model.numberFormatEnUS)
        CType(EE, UserMemory5P0)(Tap.TA, Demand_Mode.Max_AltKEm) = Short.Parse(m_fields("demand.ta.max_altkem"), ECM_Model.numberFormatEnUS)
        CType(EE, UserMemory5P0)(Tap.TA, Demand_Mode.Cool) = Short.Parse(m_fields("demand.ta.cool"), ECM_Model.numberFormatEnUS)
        CType(EE, UserMemory5P0)(Tap.TA, Demand_Mode.Heat_Pump) = Short.Parse(m_fields("demand.ta.heat_pump"), ECM_Model.numberFormatEnUS)
        CType(EE, UserMemory5P0)(Tap.TA, Demand_Mode.Back_Up) = Short.Parse(m_fields("demand.ta.back_up"), ECM_Model.numberFormatEnUS)
        CType(EE, UserMemory5P0)(Tap.TB, Demand_Mode.Min_AltK2SpdLo) = Short.Parse(m_fields("demand.tb.min_altk2spdlo"), ECM_Model.numberFormatEnUS)
        CType(EE, UserMemory5P0)(Tap.TB, Demand_Mode.Max_AltKEm) = Short.Parse(m_fields("demand.tb.max_altkem"), ECM_Model.numberFormatEnUS)
        CType(EE, UserMemory5P0)(Tap.TB, Demand_Mode.Cool) = Short.Parse(m_fields("demand.tb.cool"), ECM_Model.numberFormatEnUS)
        CType(EE, UserMemory5P0)(Tap.TB, Demand_Mode.Heat_Pump) = Short.Parse(m_fields("demand.tb.heat_pump"), ECM_Model.numberFormatEnUS)
        CType(EE, UserMemory5P0)(Tap.TB, Demand_Mode.Back_Up) = Short.Parse(m_fields("demand.tb.back_up"), ECM_Model.numberFormatEnUS)
        CType(EE, UserMemory5P0)(Tap.TC, Demand_Mode.Min_AltK2SpdLo) = Short.Parse(m_fields("demand.tc.min_altk2spdlo"), ECM_Model.numberFormatEnUS)
        CType(EE, UserMemory5P0)(Tap.TC, Demand_Mode.Max_AltKEm) = Short.Parse(m_fields("demand.tc.max_altkem"), ECM_Model.numberFormatEnUS)
        CType(EE, UserMemory5P0)(Tap.TC, Demand_Mode.Cool) = Short.Parse(m_fields("demand.tc.cool"), ECM_Model.numberFormatEnUS)
        CType(EE, UserMemory5P0)(Tap.TC, Demand_Mode.Heat_Pump) = Short.Parse(m_fields("demand.tc.heat_pump"), ECM_Model.numberFormatEnUS)
        CType(EE, UserMemory5P0)(Tap.TC, Demand_Mode.Back_Up) = Short.Parse(m_fields("demand.tc.back_up"), ECM_Model.numberFormatEnUS)
        CType(EE, UserMemory5P0)(Tap.TD, Demand_Mode.Min_AltK2SpdLo) = Short.Parse(m_fields("demand.td.min_altk2spdlo"), ECM_Model.numberFormatEnUS)
        CType(EE, UserMemory5P0)(Tap.TD, Demand_Mode.Max_AltKEm) = Short.Parse(m_fields("demand.td.max_altkem"), ECM_Model.numberFormatEnUS)
        CType(EE, UserMemory5P0)(Tap.TD, Demand_Mode.Cool) = Short.Parse(m_fields("demand.td.cool"), ECM_Model.numberFormatEnUS)
        CType(EE, UserMemory5P0)(Tap.TD, Demand_Mode.Heat_Pump) = Short.Parse(m_fields("demand.td.heat_pump"), ECM_Model.numberFormatEnUS)
        CType(EE, UserMemory5P0)(Tap.TD, Demand_Mode.Back_Up) = Short.Parse(m_fields("demand.td.back_up"), ECM_Model.numberFormatEnUS)
    End Sub

    ''' <summary>
    ''' Copy the given profiles to the .1xml file
    ''' </summary>
    Private Sub ProfilesToFields(ByVal profiles As ProfileCollection)
        'Common
        m_fields("profile.selectfieldmode") = profiles.ProfileSelectFieldMode.ToString

        'Run Mode Table
        m_fields("profile.hprm.prerun") = profiles.HeatPumpRunMode(Profile.Profile_Run.PreRun).ToString
        ' Run-mode and slew-rate entries are stored as enum member names, the form Enum.Parse
        ' reads back in WriteProfilesToEE.
        m_fields("profile.hprm.shortrun") = profiles.HeatPumpRunMode(Profile.Profile_Run.ShortRun).ToString
        m_fields("profile.hprm.offdelay") = profiles.HeatPumpRunMode(Profile.Profile_Run.OffDelay).ToString

        'Slew Rates
        m_fields("profile.sr.cool") = profiles.SlewRates(Profile.Profile_Slew_Rate_Mode.Cool).ToString
        m_fields("profile.sr.emergency") = profiles.SlewRates(Profile.Profile_Slew_Rate_Mode.Emergency).ToString
        m_fields("profile.sr.heat") = profiles.SlewRates(Profile.Profile_Slew_Rate_Mode.Heat).ToString
        m_fields("profile.sr.heat_pump") = profiles.SlewRates(Profile.Profile_Slew_Rate_Mode.Heat_Pump).ToString
        m_fields("profile.sr.off") = profiles.SlewRates(Profile.Profile_Slew_Rate_Mode.Off).ToString

        'Profile A
        'Pre-run
        m_fields("profile.a.pr.time") = profiles(0)(Profile.Profile_Run.PreRun).Time.ToString(ECM_Model.numberFormatEnUS)
        ' Times are formatted with the en-US format so a value like 1.5 is written as "1.5" on any
        ' machine. Demands use the default ToString, matching the culture-dependent Byte.Parse on
        ' the way back.
        m_fields("profile.a.pr.demand") = profiles(0)(Profile.Profile_Run.PreRun).Demand.ToString
        'Short Run
        m_fields("profile.a.sr.time") = profiles(0)(Profile.Profile_Run.ShortRun).Time.ToString(ECM_Model.numberFormatEnUS)
        m_fields("profile.a.sr.demand") = profiles(0)(Profile.Profile_Run.ShortRun).Demand.ToString
        'Off Delay
        m_fields("profile.a.od.time") = profiles(0)(Profile.Profile_Run.OffDelay).Time.ToString(ECM_Model.numberFormatEnUS)
        m_fields("profile.a.od.demand") = profiles(0)(Profile.Profile_Run.OffDelay).Demand.ToString

        'Profile B
        'Pre-run
        m_fields("profile.b.pr.time") = profiles(1)(Profile.Profile_Run.PreRun).Time.ToString(ECM_Model.numberFormatEnUS)
        m_fields("profile.b.pr.demand") = profiles(1)(Profile.Profile_Run.PreRun).Demand.ToString
        'Short Run
        m_fields("profile.b.sr.time") = profiles(1)(Profile.Profile_Run.ShortRun).Time.ToString(ECM_Model.numberFormatEnUS)
        m_fields("profile.b.sr.demand") = profiles(1)(Profile.Profile_Run.ShortRun).Demand.ToString
        'Off Delay
        m_fields("profile.b.od.time") = profiles(1)(Profile.Profile_Run.OffDelay).Time.ToString(ECM_Model.numberFormatEnUS)
        m_fields("profile.b.od.demand") = profiles(1)(Profile.Profile_Run.OffDelay).Demand.ToString

        'Profile C
        'Pre-run
        m_fields("profile.c.pr.time") = profiles(2)(Profile.Profile_Run.PreRun).Time.ToString(ECM_Model.numberFormatEnUS)
        m_fields("profile.c.pr.demand") = profiles(2)(Profile.Profile_Run.PreRun).Demand.ToString
        'Short Run
        m_fields("profile.c.sr.time") = profiles(2)(Profile.Profile_Run.ShortRun).Time.ToString(ECM_Model.numberFormatEnUS)
        m_fields("profile.c.sr.demand") = profiles(2)(Profile.Profile_Run.ShortRun).Demand.ToString
        'Off Delay
        m_fields("profile.c.od.time") = profiles(2)(Profile.Profile_Run.OffDelay).Time.ToString(ECM_Model.numberFormatEnUS)
        m_fields("profile.c.od.demand") = profiles(2)(Profile.Profile_Run.OffDelay).Demand.ToString

        'Profile D
        'Pre-run
        m_fields("profile.d.pr.time") = profiles(3)(Profile.Profile_Run.PreRun).Time.ToString(ECM_Model.numberFormatEnUS)
        m_fields("profile.d.pr.demand") = profiles(3)(Profile.Profile_Run.PreRun).Demand.ToString
        'Short Run
        m_fields("profile.d.sr.time") = profiles(3)(Profile.Profile_Run.ShortRun).Time.ToString(ECM_Model.numberFormatEnUS)
        m_fields("profile.d.sr.demand") = profiles(3)(Profile.Profile_Run.ShortRun).Demand.ToString
        'Off Delay
        m_fields("profile.d.od.time") = profiles(3)(Profile.Profile_Run.OffDelay).Time.ToString(ECM_Model.numberFormatEnUS)
        m_fields("profile.d.od.demand") = profiles(3)(Profile.Profile_Run.OffDelay).Demand.ToString

        'Profile E
        'Pre-run
        m_fields("profile.e.pr.time") = profiles(4)(Profile.Profile_Run.PreRun).Time.ToString(ECM_Model.numberFormatEnUS)
        m_fields("profile.e.pr.demand") = profiles(4)(Profile.Profile_Run.PreRun).Demand.ToString
        'Short Run
        m_fields("profile.e.sr.time") = profiles(4)(Profile.Profile_Run.ShortRun).Time.ToString(ECM_Model.numberFormatEnUS)
        m_fields("profile.e.sr.demand") = profiles(4)(Profile.Profile_Run.ShortRun).Demand.ToString
        'Off Delay
        m_fields("profile.e.od.time") = profiles(4)(Profile.Profile_Run.OffDelay).Time.ToString(ECM_Model.numberFormatEnUS)
        m_fields("profile.e.od.demand") = profiles(4)(Profile.Profile_Run.OffDelay).Demand.ToString

        'Profile F
        'Pre-run
        m_fields("profile.f.pr.time") = profiles(5)(Profile.Profile_Run.PreRun).Time.ToString(ECM_Model.numberFormatEnUS)
        m_fields("profile.f.pr.demand") = profiles(5)(Profile.Profile_Run.PreRun).Demand.ToString
        'Short Run
        m_fields("profile.f.sr.time") = profiles(5)(Profile.Profile_Run.ShortRun).Time.ToString(ECM_Model.numberFormatEnUS)
        m_fields("profile.f.sr.demand") = profiles(5)(Profile.Profile_Run.ShortRun).Demand.ToString
        'Off Delay
        m_fields("profile.f.od.time") = profiles(5)(Profile.Profile_Run.OffDelay).Time.ToString(ECM_Model.numberFormatEnUS)
        m_fields("profile.f.od.demand") = profiles(5)(Profile.Profile_Run.OffDelay).Demand.ToString
    End Sub
#End Region

#Region ".1xml file helpers - GetXML writes to .1xml file: Demands"

    ''' <summary>
    ''' Write the Overrides
    ''' </summary>
    ''' <param name="xmlBuilder"></param>
    Private Sub AppendOverrides(ByVal xmlBuilder As XMLBuilder, ByVal SchemaVer As Integer)
        xmlBuilder.AppendXMLOpenElement("overrides")
        Dim c As Integer
        Dim ov As Override
        For c = 0 To mOverrides.Count - 1
            xmlBuilder.AppendXMLOpenElement("override")
            ov = DirectCast(mOverrides.Item(c), Override)
            ' Below schema 7 the raw text is appended, so the loader must not decode it;
            ' LoadProgramNode decodes only when its b64 flag is set.
            If SchemaVer < 7 Then
                xmlBuilder.AppendXMLElement("attribName", ov.AttribName)
                xmlBuilder.AppendXMLElement("attribValue", ov.AttribValue)
            Else
                xmlBuilder.AppendXMLElement("attribName", UserMemory.Encode(ov.AttribName))
                xmlBuilder.AppendXMLElement("attribValue", UserMemory.Encode(ov.AttribValue))
            End If
            xmlBuilder.AppendXMLCloseElement("override")

        Next
        xmlBuilder.AppendXMLCloseElement("overrides")
    End Sub

    ''' <summary>
    ''' Write the Demands using the Demands fields 
    ''' </summary>
    ''' <param name="xmlBuilder"></param>
    Private Sub AppendDemandTableToXML(ByVal xmlBuilder As XMLBuilder, ByVal SchemaVer As Integer)
        Dim demand_key As String
        xmlBuilder.AppendXMLOpenElement("demands")

        ' Steps over the numeric range of each enum, so any member whose value lies between TA and
        ' TD, or between Min_AltK2SpdLo and Back_Up, is also written.
        For demand_tap As Tap = Tap.TA To Tap.TD
            xmlBuilder.AppendXMLOpenElement(demand_tap.ToString)
            For mode As Demand_Mode = Demand_Mode.Min_AltK2SpdLo To Demand_Mode.Back_Up
                ' For example, Tap.TC with Demand_Mode.Back_Up gives "demand.tc.back_up", the same
                ' key InitFields seeds and the loader rebuilds.
                demand_key = "demand." + demand_tap.ToString.ToLower + "." + mode.ToString.ToLower
                If SchemaVer < 7 Then
                    xmlBuilder.AppendXMLElement(GetModeString(mode), m_fields(demand_key))
                Else
                    xmlBuilder.AppendXMLElement(GetModeString(mode), UserMemory.Encode(m_fields(demand_key)))
                End If
            Next
            xmlBuilder.AppendXMLCloseElement(demand_tap.ToString)
        Next

        xmlBuilder.AppendXMLCloseElement("demands")
    End Sub

    ''' <summary>
    ''' Gives the short element names used in the file. The loader maps them back by lowercased
    ''' name; for example, "Min" becomes "min", which is read as Min_AltK2SpdLo.
    ''' </summary>
    Private Function GetModeString(ByVal mode As Demand_Mode) As String
        Select Case mode
            Case Demand_Mode.Min_AltK2SpdLo
                Return "Min"
            Case Demand_Mode.Max_AltKEm
                Return "Max"
            Case Demand_Mode.Cool
                Return "Cool"
            Case Demand_Mode.Heat_Pump
                Return "Heat_Pump"
            Case Demand_Mode.Back_Up
                Return "Back_Up"
            Case Else
                Return "Unknown"
        End Select
    End Function
#End Region

#Region ".1xml File"

    ''' <summary>
    ''' Nodes are handled in document order, and each case overwrites its fields. Element names are
    ''' compared in lower case, so "operatingMode" from GetXML matches "operatingmode". Unknown
    ''' element names are skipped, and fields absent from the file keep their current values because
    ''' the fields are not reset here.
    ''' </summary>
    Public Overrides Sub LoadProgramNode(ByVal element As System.Xml.XmlElement, ByVal schemaVersion As Integer)
        'This sub is like a mini constructor. It has to set the initial values for any EE fields
        'that do not exist in any previous version. In addition, any changes in the way data
        'is expressed in an XML file are handled here by doing the appropriate parsing when settings
        'fields by reading data from the file.

        Dim b64 As Boolean = False

        ' Files older than schema 1 get TSTAT as the operating mode text; a later operatingmode
        ' element would still replace it.
        If schemaVersion < 1 Then
            OpMode = UserMemory.OperatingMode.TSTAT.ToString
        End If

        ' Pre-schema-2 files get a new GUID, so each such load produces a different identifier.
        If schemaVersion < 2 Then
            EE.GUID_ee = System.Guid.NewGuid
        End If

        If schemaVersion < 3 Then
            EE.ProgramExpectedVoltage(True, "") = "any"
            EE.Label.ReportDefinition = ""
        End If

        ' Schema 4 and later files keep the memory's braking option; older ones force it on.
        If schemaVersion < 4 Then
            EE.BrakingOption = True
        End If

        If schemaVersion < 5 Then
            VSpdRotDir = ""
        End If

        ' From schema 7 on, text elements are stored through UserMemory.Encode. The flag tells
        ' DecodeText whether to undo that.
        If schemaVersion < 7 Then
            b64 = False
        Else
            b64 = True
        End If

        If schemaVersion < 11 Then
            EE.LabelDistributor.ReportDefinition = ""
        End If

        If schemaVersion < 12 Then
            OEMPartNumber = ""
        End If

        ' Fields added in schema 13 are cleared for older files, so they do not carry values left
        ' over from an earlier load.
        If schemaVersion < 13 Then
            HiLimitOsc = ""
            VSpdMinDemand = ""
            VSpdMaxDemand = ""
            VSpdOn = ""
            VSpdOff = ""
        End If

        If schemaVersion < 14 Then
            EE.LabelReplacement.ReportDefinition = ""
        End If


        Dim node As XmlNode
        ' A repeated element is applied once per occurrence, so the last one in the file wins.
        For Each node In element.ChildNodes
            Select Case node.Name.ToLower
                'General (Publication Status, PartNumbers, Program Date, Editor, Horsepower)
                Case "publicationstatus"
                    PublicationStatus = GetPublicationStatus(node.InnerText)
                Case "editedby"
                    Editor = node.InnerText
                Case "lastedited"
                    LastEdited = node.InnerText
                Case "notes"
                    Notes = node.InnerText
                Case "oemprtnbr"
                    OEMPartNumber = node.InnerText
                Case "rpnbr"
                    RPartNumber = node.InnerText
                Case "horsepower"
                    HorsePower = node.InnerText

                    'New to 5.0  
                Case "poles"
                    Poles = node.InnerText

                Case "operatingmode"
                    ' GetXML writes operatingMode before controlMode, so files it produces reach
                    ' this case first.
                    OpMode = DecodeText(node.InnerText, b64)
                Case "controlmode"
                    'Load the Reg mode after operating mode to allow correct EE constraints to go into affect.
                    ContMode = DecodeText(node.InnerText, b64)
                Case "guid"
                    ' The GUID text is never encoded; New Guid throws FormatException if the text
                    ' is not a valid GUID.
                    EE.GUID_ee = New System.Guid(node.InnerText)
                Case "pgmvolts"
                    EE.ProgramExpectedVoltage(True, "") = node.InnerText
                Case "pulses"
                    Pulses = DecodeText(node.InnerText, b64)
                Case "inputfrequency"
                    InputFrequency = DecodeText(node.InnerText, b64)
                Case "outputstate"
                    OutputState = DecodeText(node.InnerText, b64)
                Case "testmode"
                    TestMode = DecodeText(node.InnerText, b64)
                Case "overrides"
                    ' Overrides are loaded raw, then decoded in place when the file uses the
                    ' encoded form.
                    LoadOverridesFromXML(node)
                    If b64 Then
                        For c As Integer = 0 To mOverrides.Count - 1
                            Dim ovDec As Override = DirectCast(mOverrides.Item(c), Override)
                            ovDec.AttribName = UserMemory.Decode(ovDec.AttribName)
                            ovDec.AttribValue = UserMemory.Decode(ovDec.AttribValue)
                        Next
                    End If
                Case "profiles"
                    ' A new collection is built from the element, and the profile keys are
                    ' refreshed from it so the two stay in step.
                    Profiles = New ProfileCollection5P0
                    Profiles.LoadData(node)
                    ProfilesToFields(Profiles)
                Case "t1rotdir"
                    t1RotDir = DecodeText(node.InnerText, b64)
                Case "vspdrotdir"
                    VSpdRotDir = DecodeText(node.InnerText, b64)
                Case "vspdmindemand"
                    ' These four values are passed through UserMemory.Decode whatever the schema
                    ' version, unlike the DecodeText calls around them, which honour the b64 flag.
                    VSpdMinDemand = UserMemory.Decode(node.InnerText)
                Case "vspdmaxdemand"
                    VSpdMaxDemand = UserMemory.Decode(node.InnerText)
                Case "vspdon"
                    VSpdOn = UserMemory.Decode(node.InnerText)
                Case "vspdoff"
                    VSpdOff = UserMemory.Decode(node.InnerText)
                Case "emulate2p3airflow"
                    Emulate2P3Airflow = DecodeText(node.InnerText, b64)
                Case "importedfrom2p3"
                    ' TryParse writes its result back into the property, so unparsable text sets
                    ' ImportedFrom2P3 to False rather than leaving it unchanged.
                    Boolean.TryParse(DecodeText(node.InnerText, b64), ImportedFrom2P3)
                Case "demands"
                    ' Only cells present in the element and parsable as Short are updated; missing
                    ' ones keep their previous text.
                    LoadDemandTableFromXML(node, b64)

                    'Airflow from 2.3  (5.0 only does CFM Demanded Control)
                Case "airflowdemandmax"
                    AirflowDemandMax = DecodeText(node.InnerText, b64)
                Case "demandunits"
                    DemandUnits = DecodeText(node.InnerText, b64)
                Case "demandfloor"
                    DemandFloor = DecodeText(node.InnerText, b64)
                Case "lineg"
                    LineG = DecodeText(node.InnerText, b64)
                Case "lineo"
                    LineO = DecodeText(node.InnerText, b64)
                Case "forcedem"
                    ForcedEM = DecodeText(node.InnerText, b64)
                Case "altkmultipliers"
                    AltKMultipliers = DecodeText(node.InnerText, b64)
                Case "vspdslewrate"
                    VSpdSlewRate = DecodeText(node.InnerText, b64)
                Case "vspdalternatew"
                    VSpdAlternateW = DecodeText(node.InnerText, b64)
                Case "field_select_taps"
                    FieldSelectTaps = DecodeText(node.InnerText, b64)
                Case "hpauxheat"
                    HPAuxHeat = DecodeText(node.InnerText, b64)
                Case "vspdinstantoff"
                    VSpdInstantOff = DecodeText(node.InnerText, b64)

                Case "a1"
                    A1 = DecodeText(node.InnerText, b64)
                Case "a2"
                    A2 = DecodeText(node.InnerText, b64)
                Case "a3"
                    A3 = DecodeText(node.InnerText, b64)
                Case "a4"
                    A4 = DecodeText(node.InnerText, b64)

                Case "origa1"
                    OrigA1 = DecodeText(node.InnerText, b64)
                Case "origa2"
                    OrigA2 = DecodeText(node.InnerText, b64)
                Case "origa3"
                    OrigA3 = DecodeText(node.InnerText, b64)
                Case "origa4"
                    OrigA4 = DecodeText(node.InnerText, b64)

                Case "k0"
                    K0 = DecodeText(node.InnerText, b64)
                Case "k1"
                    K1 = DecodeText(node.InnerText, b64)
                Case "k2"
                    K2 = DecodeText(node.InnerText, b64)
                Case "k3"
                    K3 = DecodeText(node.InnerText, b64)
                Case "k4"
                    K4 = DecodeText(node.InnerText, b64)
                Case "k5"
                    K5 = DecodeText(node.InnerText, b64)
                Case "k6"
                    K6 = DecodeText(node.InnerText, b64)
                Case "cfm_algo_ver"
                    CFM_Algo_Ver = DecodeText(node.InnerText, b64)

                Case "ki"
                    Ki = DecodeText(node.InnerText, b64)
                Case "kp"
                    Kp = DecodeText(node.InnerText, b64)
                Case "kd"
                    Kd = DecodeText(node.InnerText, b64)

                Case "hilimitspeed"
                    HiLimitSpeed = DecodeText(node.InnerText, b64)
                Case "hilimitrate"
                    HiLimitRate = DecodeText(node.InnerText, b64)
                Case "hilimitosc"
                    HiLimitOsc = DecodeText(node.InnerText, b64)

                Case "auxoutlospeed"
                    AuxOutLoSpeed = DecodeText(node.InnerText, b64)
                Case "auxoutblink"
                    AuxOutBlink = DecodeText(node.InnerText, b64)

                Case "mult_k_fan"
                    Mult_K_Fan = DecodeText(node.InnerText, b64)
                Case "mult_k_dehum"
                    Mult_K_DeHum = DecodeText(node.InnerText, b64)
                Case "mult_k_2speedhi"
                    Mult_K_2SpeedHi = DecodeText(node.InnerText, b64)
                Case "mult_k_2speedlo"
                    Mult_K_2SpeedLo = DecodeText(node.InnerText, b64)
                Case "mult_k_comb"
                    Mult_K_Comb = DecodeText(node.InnerText, b64)
                Case "mult_k_emergency"
                    Mult_K_Emergency = DecodeText(node.InnerText, b64)

                Case "mult_k_zone_cool"
                    Mult_K_Zone_Cool = DecodeText(node.InnerText, b64)
                Case "mult_k_zone_heat"
                    Mult_K_Zone_Heat = DecodeText(node.InnerText, b64)
                Case "mult_k_zone_heatpump"
                    Mult_K_Zone_HeatPump = DecodeText(node.InnerText, b64)
                Case "mult_k_zone_emergency"
                    Mult_K_Zone_Emergency = DecodeText(node.InnerText, b64)

                Case "adjfctr_vspd_hi"
                    AdjFctr_VSpd_Hi = DecodeText(node.InnerText, b64)
                Case "adjfctr_vspd_lo"
                    AdjFctr_VSpd_Lo = DecodeText(node.InnerText, b64)
                Case "adjfctr_fan_hi"
                    AdjFctr_Fan_Hi = DecodeText(node.InnerText, b64)
                Case "adjfctr_fan_lo"
                    AdjFctr_Fan_Lo = DecodeText(node.InnerText, b64)
                Case "adjfctr_humnorm_hi"
                    AdjFctr_HumNorm_Hi = DecodeText(node.InnerText, b64)
                Case "adjfctr_humnorm_lo"
                    AdjFctr_HumNorm_Lo = DecodeText(node.InnerText, b64)
                Case "adjfctr_humhi_hi"
                    AdjFctr_HumHi_Hi = DecodeText(node.InnerText, b64)
                Case "adjfctr_humhi_lo"
                    AdjFctr_HumHi_Lo = DecodeText(node.InnerText, b64)
                Case "adjfctr_hpmp_hi"
                    AdjFctr_HPmp_Hi = DecodeText(node.InnerText, b64)
                Case "adjfctr_hpmp_lo"
                    AdjFctr_HPmp_Lo = DecodeText(node.InnerText, b64)
                Case "adjfctr_back_hi"
                    AdjFctr_Back_Hi = DecodeText(node.InnerText, b64)
                Case "adjfctr_back_lo"
                    AdjFctr_Back_Lo = DecodeText(node.InnerText, b64)

                Case "labeldesign"

                    'This code is only needed to fix existing report templates that are missing the PaddingLeft and PaddingRight tags.
                    If schemaVersion < 12 Then
                        ' Old label designs are always decoded, with the flag forced to True
                        ' regardless of schema version, before being patched.
                        Dim strOtherReportDef As String = DecodeText(node.InnerText, True)
                        If strOtherReportDef = "" Then
                            EE.Label.EncodedReportDefinition = ""
                            Continue For
                        End If

                        Dim rptDef As New XmlDocument
                        ' Clearing the resolver stops the parser from resolving external entities
                        ' or DTDs while loading the stored report text.
                        rptDef.XmlResolver = Nothing
                        rptDef.LoadXml(strOtherReportDef)
                        ' Only the document's direct children are checked, so a drawablepicture
                        ' nested deeper in the report is not patched.
                        For Each rptFlds As XmlNode In rptDef.ChildNodes
                            If rptFlds.Name.ToLower = "drawablepicture" Then
                                For Each barcode As XmlNode In rptFlds
                                    If barcode.Name.ToLower = "drawablebarcode" Then
                                        If barcode.InnerText.ToLower.Contains("datamatrix") OrElse barcode.InnerText.ToLower.Contains("qrcode") Then
                                            ' This Continue For skips to the next barcode in the
                                            ' inner loop, leaving data matrix and QR code barcodes
                                            ' without padding.
                                            Continue For
                                        End If
                                        Dim padding As XmlNode = rptDef.CreateElement("PaddingLeft")
                                        ' The integer 10 is converted to the text "10" on
                                        ' assignment to InnerText.
                                        padding.InnerText = 10
                                        barcode.AppendChild(padding)
                                        padding = rptDef.CreateElement("PaddingRight")
                                        padding.InnerText = 10
                                        barcode.AppendChild(padding)
                                    End If
                                Next
                            End If
                        Next
                        ' The patched XML goes through ReportDefinition, not
                        ' EncodedReportDefinition, and Continue For then skips the assignment
                        ' below for this node.
                        EE.Label.ReportDefinition = rptDef.OuterXml
                        Continue For
                    End If


                    ' From schema 12 on, the element already holds the encoded definition, so it
                    ' is stored as-is without patching.
                    EE.Label.EncodedReportDefinition = node.InnerText


                Case "labeldistdesign"
                    EE.LabelDistributor.EncodedReportDefinition = node.InnerText

                Case "labelreplacedesign"
                    EE.LabelReplacement.EncodedReportDefinition = node.InnerText


                ' PWM Frequency Range
                'ONLY FOR 2.0 PWM OPERATING MODE
                Case "pwmsignalrange"
                    PWMSignalRange = DecodeText(node.InnerText, b64)
                Case "ondemandinterpolation"
                    ' CBool throws if the decoded text is not Boolean-like, which aborts the rest
                    ' of the load.
                    OnDemandInterpolation = CBool(DecodeText(node.InnerText, b64))

            End Select
        Next
    End Sub

    ''' <summary>
    ''' Loads the demand table from the given XMLNode.
    ''' </summary>
    ''' <param name="node"></param>
    Private Sub LoadDemandTableFromXML(ByVal node As XmlNode, ByVal b64Enc As Boolean)
        Dim tap As Tap
        Dim mode As Demand_Mode
        Dim key As String
        Dim val As Short = 0

        ' Decode each value and save it to the fields.
        For Each tap_tree As XmlNode In node.ChildNodes
            tap = GetTapFromXMLNode(tap_tree)

            For Each mode_tree As XmlNode In tap_tree.ChildNodes
                mode = GetModeFromXMLNode(mode_tree)
                ' For example, a plain-text TB element containing a Cool element with "450" sets
                ' "demand.tb.cool" to "450". Text that does not parse as a Short leaves the key
                ' unchanged.
                key = "demand." + tap.ToString.ToLower + "." + mode.ToString.ToLower
                '-- Decode and save the value
                If Short.TryParse(DecodeText(mode_tree.InnerText, b64Enc), val) Then m_fields(key) = val.ToString
            Next
        Next
    End Sub

    ''' <summary>
    ''' Parse the given Tap XMLNode for a Tap enumeration
    ''' </summary>
    ''' <param name="node"></param>
    Private Function GetTapFromXMLNode(ByVal node As XmlNode) As Tap
        Select Case node.Name.ToLower
            Case "ta"
                Return Tap.TA
            Case "tb"
                Return Tap.TB
            Case "tc"
                Return Tap.TC
            Case "td"
                Return Tap.TD
            Case Else
                Return Tap.TA
        End Select
    End Function

    ''' <summary>
    ''' Parse the given Demand Mode XMLNode for a Demand_Mode enumeration
    ''' </summary>
    ''' <param name="node"></param>
    Private Function GetModeFromXMLNode(ByVal node As XmlNode) As Demand_Mode
        Select Case node.Name.ToLower
            Case "min"
                Return Demand_Mode.Min_AltK2SpdLo
            Case "max"
                Return Demand_Mode.Max_AltKEm
            Case "cool"
                Return Demand_Mode.Cool
            Case "heat_pump"
                Return Demand_Mode.Heat_Pump
            Case "back_up"
                Return Demand_Mode.Back_Up
            Case Else
                Return Demand_Mode.Min_AltK2SpdLo
        End Select
    End Function

    ''' <summary>
    ''' Loads the overrides from the given XMLNode. Overrides are stored: overrides - override(atnt_name, attr_value)
    ''' </summary>
    ''' <param name="node"></param>
    Private Sub LoadOverridesFromXML(ByVal node As XmlNode)
        Dim ov As Override
        ' Clearing first means a file without overrides still leaves an empty list once this
        ' method runs.
        mOverrides.Clear()

        ' Add each override to to the Overrides collection.
        For Each override_node As XmlNode In node.ChildNodes
            ov = New Override()
            For Each override_attrib As XmlNode In override_node.ChildNodes
                Select Case override_attrib.Name.ToLower
                    Case "attribname"
                        ov.AttribName = override_attrib.InnerText
                    Case "attribvalue"
                        ov.AttribValue = override_attrib.InnerText
                End Select
            Next
            mOverrides.Add(ov)
        Next
    End Sub


#End Region

    ''' <summary>
    ''' Constant 5 identifies the memory map used by this model.
    ''' </summary>
    Public Overrides ReadOnly Property MemoryMapType As Integer
        Get
            Return 5
        End Get
    End Property

    ''' <summary>
    ''' Builds the motorProgram element as text. Elements are appended in a fixed order, and schema
    ''' 7 and above wrap most values in UserMemory.Encode. Profiles must be set before this runs,
    ''' because Profiles.GetXML is called in both branches.
    ''' </summary>
    Public Overrides Function GetXML(ByVal ID As Short, ByVal SchemaVer As Integer, Optional ByVal MotorProgramName As String = "", Optional ByVal IndentSpaces As Short = 0) As String
        Dim xmlBuilder As New XMLBuilder("", IndentSpaces)

        ' SecurityElement.Escape turns characters such as & and " in the model name into entities
        ' so the name is a valid attribute value.
        xmlBuilder.AppendPlainText(String.Format("<motorProgram id=""{0}"" name=""{1}"">", ID.ToString, System.Security.SecurityElement.Escape(MdlName)))
        xmlBuilder.AppendLine()
        xmlBuilder.AddIndentLevel()

        'General 
        xmlBuilder.AppendXMLElement("publicationStatus", PublicationStatus.ToString)

        'Get the current user name, set to Unknown if not accessible
        Dim strUser As String = String.Empty
        ' Any failure to read the user name, or an empty name, leaves "Unknown" as the editor.
        Try
            strUser = System.Environment.UserName
        Catch ex As Exception
        Finally
            If strUser = String.Empty Then
                strUser = "Unknown"
            End If
        End Try

        ' A program saved under its own name gets the current user and time. Any other save, or an
        ' empty name, keeps the stored editor. And evaluates both conditions, which has no side
        ' effect here.
        If Not String.IsNullOrEmpty(MotorProgramName) And MdlName = MotorProgramName Then
            xmlBuilder.AppendXMLElement("editedBy", strUser)
            xmlBuilder.AppendXMLElement("lastEdited", Now.ToString(cultureInvariant))
        Else
            xmlBuilder.AppendXMLElement("editedBy", Editor)
            ' Compared with Nothing; for String text this also treats an empty value as missing
            ' and stamps the current time.
            If LastEdited <> Nothing Then
                xmlBuilder.AppendXMLElement("lastEdited", LastEdited)
            Else
                xmlBuilder.AppendXMLElement("lastEdited", DateTime.Now.ToString(cultureInvariant))
            End If
        End If

        xmlBuilder.AppendXMLElement("notes", Notes)
        xmlBuilder.AppendXMLElement("oemprtnbr", OEMPartNumber)
        xmlBuilder.AppendXMLElement("rpnbr", RPartNumber)
        ' The checksum element is always "0", independent of the Checksum property.
        xmlBuilder.AppendXMLElement("checksum", "0")

        '  Motor Horse Power
        xmlBuilder.AppendXMLElement("horsepower", HorsePower)

        ' Horsepower, poles, notes and part numbers are written unencoded in both schema branches,
        ' matching the loader, which reads them without DecodeText.
        xmlBuilder.AppendXMLElement("poles", Poles)

        ' Only from schema 7 are the operating and control modes encoded; the loader decodes them
        ' under the same version test.
        If SchemaVer < 7 Then
            xmlBuilder.AppendXMLElement("operatingMode", OpMode)
            '  Motor Control Mode
            xmlBuilder.AppendXMLElement("controlMode", ContMode)
        Else
            xmlBuilder.AppendXMLElement("operatingMode", UserMemory.Encode(OpMode))
            '  Motor Control Mode
            xmlBuilder.AppendXMLElement("controlMode", UserMemory.Encode(ContMode))
        End If
        ' The GUID and program voltage are never encoded, matching the raw reads in
        ' LoadProgramNode.
        xmlBuilder.AppendXMLElement("guid", EE.GUID_ee.ToString)

        '  Motor Program Voltage
        xmlBuilder.AppendXMLElement("pgmvolts", EE.ProgramExpectedVoltage(True, ""))

        'I am embedding 2 schemas in one code loading branch, inline ifs are done, where the two diverge, then the code is collapsed for easy reading
        If SchemaVer < 7 Then
            ' The plain branch omits K0 to K6 and CFM_Algo_Ver, so a pre-schema-7 file cannot
            ' carry them; on reload they keep their current field values.
            xmlBuilder.AppendXMLElement("pulses", Pulses)
            xmlBuilder.AppendXMLElement("inputFrequency", InputFrequency)
            xmlBuilder.AppendXMLElement("outputState", OutputState)
            xmlBuilder.AppendXMLElement("testMode", TestMode)
            AppendOverrides(xmlBuilder, SchemaVer)
            ' The profile XML is produced by the collection at the current indent level rather
            ' than by this method.
            xmlBuilder.AppendPlainText(Profiles.GetXML(xmlBuilder.Indent))

            xmlBuilder.AppendXMLElement("t1RotDir", t1RotDir)
            xmlBuilder.AppendXMLElement("VSpdRotDir", VSpdRotDir)
            xmlBuilder.AppendXMLElement("VSpdMinDemand", VSpdMinDemand)
            xmlBuilder.AppendXMLElement("VSpdMaxDemand", VSpdMaxDemand)
            xmlBuilder.AppendXMLElement("VSpdOn", VSpdOn)
            xmlBuilder.AppendXMLElement("VSpdOff", VSpdOff)

            xmlBuilder.AppendXMLElement("Emulate2P3Airflow", Emulate2P3Airflow)
            xmlBuilder.AppendXMLElement("ImportedFrom2P3", ImportedFrom2P3.ToString)

            AppendDemandTableToXML(xmlBuilder, SchemaVer)
            xmlBuilder.AppendXMLElement("AirflowDemandMax", AirflowDemandMax)
            xmlBuilder.AppendXMLElement("DemandUnits", DemandUnits)
            xmlBuilder.AppendXMLElement("DemandFloor", DemandFloor)
            xmlBuilder.AppendXMLElement("LineG", LineG)
            xmlBuilder.AppendXMLElement("LineO", LineO)
            xmlBuilder.AppendXMLElement("ForcedEM", ForcedEM)
            xmlBuilder.AppendXMLElement("AltKMultipliers", AltKMultipliers)
            xmlBuilder.AppendXMLElement("VSpdSlewRate", VSpdSlewRate)
            xmlBuilder.AppendXMLElement("VSpdAlternateW", VSpdAlternateW)
            xmlBuilder.AppendXMLElement("HPAuxHeat", HPAuxHeat)
            xmlBuilder.AppendXMLElement("VSpdInstantOff", VSpdInstantOff)
            xmlBuilder.AppendXMLElement("field_select_taps", FieldSelectTaps)

            xmlBuilder.AppendXMLElement("A1", A1)
            xmlBuilder.AppendXMLElement("A2", A2)
            xmlBuilder.AppendXMLElement("A3", A3)
            xmlBuilder.AppendXMLElement("A4", A4)

            ' The OrigA elements appear only for programs flagged as imported, so reading a file
            ' without them keeps the InitFields default of "1.0".
            If ImportedFrom2P3 Then
                xmlBuilder.AppendXMLElement("OrigA1", OrigA1)
                xmlBuilder.AppendXMLElement("OrigA2", OrigA2)
                xmlBuilder.AppendXMLElement("OrigA3", OrigA3)
                xmlBuilder.AppendXMLElement("OrigA4", OrigA4)
            End If

            xmlBuilder.AppendXMLElement("Ki", Ki)
            xmlBuilder.AppendXMLElement("Kp", Kp)
            xmlBuilder.AppendXMLElement("Kd", Kd)

            xmlBuilder.AppendXMLElement("HiLimitSpeed", HiLimitSpeed)
            xmlBuilder.AppendXMLElement("HiLimitRate", HiLimitRate)
            xmlBuilder.AppendXMLElement("HiLimitOsc", HiLimitOsc)

            xmlBuilder.AppendXMLElement("AuxOutLoSpeed", AuxOutLoSpeed)
            xmlBuilder.AppendXMLElement("AuxOutBlink", AuxOutBlink)

            xmlBuilder.AppendXMLElement("Mult_K_Fan", Mult_K_Fan)
            xmlBuilder.AppendXMLElement("Mult_K_DeHum", Mult_K_DeHum)
            xmlBuilder.AppendXMLElement("Mult_K_2SpeedHi", Mult_K_2SpeedHi)
            xmlBuilder.AppendXMLElement("Mult_K_2SpeedLo", Mult_K_2SpeedLo)
            xmlBuilder.AppendXMLElement("Mult_K_Comb", Mult_K_Comb)
            xmlBuilder.AppendXMLElement("Mult_K_Emergency", Mult_K_Emergency)

            xmlBuilder.AppendXMLElement("Mult_K_Zone_Cool", Mult_K_Zone_Cool)
            xmlBuilder.AppendXMLElement("Mult_K_Zone_Heat", Mult_K_Zone_Heat)
            xmlBuilder.AppendXMLElement("Mult_K_Zone_HeatPump", Mult_K_Zone_HeatPump)
            xmlBuilder.AppendXMLElement("Mult_K_Zone_Emergency", Mult_K_Zone_Emergency)

            xmlBuilder.AppendXMLElement("AdjFctr_VSpd_Hi", AdjFctr_VSpd_Hi)
            xmlBuilder.AppendXMLElement("AdjFctr_VSpd_Lo", AdjFctr_VSpd_Lo)
            xmlBuilder.AppendXMLElement("AdjFctr_Fan_Hi", AdjFctr_Fan_Hi)
            xmlBuilder.AppendXMLElement("AdjFctr_Fan_Lo", AdjFctr_Fan_Lo)
            xmlBuilder.AppendXMLElement("AdjFctr_HumNorm_Hi", AdjFctr_HumNorm_Hi)
            xmlBuilder.AppendXMLElement("AdjFctr_HumNorm_Lo", AdjFctr_HumNorm_Lo)
            xmlBuilder.AppendXMLElement("AdjFctr_HumHi_Hi", AdjFctr_HumHi_Hi)
            xmlBuilder.AppendXMLElement("AdjFctr_HumHi_Lo", AdjFctr_HumHi_Lo)
            xmlBuilder.AppendXMLElement("AdjFctr_HPmp_Hi", AdjFctr_HPmp_Hi)
            xmlBuilder.AppendXMLElement("AdjFctr_HPmp_Lo", AdjFctr_HPmp_Lo)
            xmlBuilder.AppendXMLElement("AdjFctr_Back_Hi", AdjFctr_Back_Hi)
            xmlBuilder.AppendXMLElement("AdjFctr_Back_Lo", AdjFctr_Back_Lo)

            xmlBuilder.AppendXMLElement("PWMSignalRange", PWMSignalRange)
            xmlBuilder.AppendXMLElement("OnDemandInterpolation", CStr(OnDemandInterpolation))
        Else
            ' The encoded branch writes the same elements as the plain one plus CFM_Algo_Ver and
            ' K0 to K6, each passed through UserMemory.Encode.
            xmlBuilder.AppendXMLElement("pulses", UserMemory.Encode(Pulses))
            xmlBuilder.AppendXMLElement("inputFrequency", UserMemory.Encode(InputFrequency))
            xmlBuilder.AppendXMLElement("outputState", UserMemory.Encode(OutputState))
            xmlBuilder.AppendXMLElement("testMode", UserMemory.Encode(TestMode))
            AppendOverrides(xmlBuilder, SchemaVer)
            xmlBuilder.AppendPlainText(Profiles.GetXML(xmlBuilder.Indent))

            xmlBuilder.AppendXMLElement("t1RotDir", UserMemory.Encode(t1RotDir))
            xmlBuilder.AppendXMLElement("VSpdRotDir", UserMemory.Encode(VSpdRotDir))
            xmlBuilder.AppendXMLElement("VSpdMinDemand", UserMemory.Encode(VSpdMinDemand))
            xmlBuilder.AppendXMLElement("VSpdMaxDemand", UserMemory.Encode(VSpdMaxDemand))
            xmlBuilder.AppendXMLElement("VSpdOn", UserMemory.Encode(VSpdOn))
            xmlBuilder.AppendXMLElement("VSpdOff", UserMemory.Encode(VSpdOff))

            xmlBuilder.AppendXMLElement("Emulate2P3Airflow", UserMemory.Encode(Emulate2P3Airflow))
            xmlBuilder.AppendXMLElement("ImportedFrom2P3", UserMemory.Encode(ImportedFrom2P3.ToString))

            AppendDemandTableToXML(xmlBuilder, SchemaVer)
            xmlBuilder.AppendXMLElement("AirflowDemandMax", UserMemory.Encode(AirflowDemandMax))
            xmlBuilder.AppendXMLElement("DemandUnits", UserMemory.Encode(DemandUnits))
            xmlBuilder.AppendXMLElement("DemandFloor", UserMemory.Encode(DemandFloor))
            xmlBuilder.AppendXMLElement("LineG", UserMemory.Encode(LineG))
            xmlBuilder.AppendXMLElement("LineO", UserMemory.Encode(LineO))
            xmlBuilder.AppendXMLElement("ForcedEM", UserMemory.Encode(ForcedEM))
            xmlBuilder.AppendXMLElement("AltKMultipliers", UserMemory.Encode(AltKMultipliers))
            xmlBuilder.AppendXMLElement("VSpdSlewRate", UserMemory.Encode(VSpdSlewRate))
            xmlBuilder.AppendXMLElement("VSpdAlternateW", UserMemory.Encode(VSpdAlternateW))
            xmlBuilder.AppendXMLElement("HPAuxHeat", UserMemory.Encode(HPAuxHeat))
            xmlBuilder.AppendXMLElement("VSpdInstantOff", UserMemory.Encode(VSpdInstantOff))
            xmlBuilder.AppendXMLElement("field_select_taps", UserMemory.Encode(FieldSelectTaps))

            ' The algorithm version is written only in this branch, just before the A constants.
            xmlBuilder.AppendXMLElement("CFM_Algo_Ver", UserMemory.Encode(CFM_Algo_Ver))

            xmlBuilder.AppendXMLElement("A1", UserMemory.Encode(A1))
            xmlBuilder.AppendXMLElement("A2", UserMemory.Encode(A2))
            xmlBuilder.AppendXMLElement("A3", UserMemory.Encode(A3))
            xmlBuilder.AppendXMLElement("A4", UserMemory.Encode(A4))

            If ImportedFrom2P3 Then
                xmlBuilder.AppendXMLElement("OrigA1", UserMemory.Encode(OrigA1))
                xmlBuilder.AppendXMLElement("OrigA2", UserMemory.Encode(OrigA2))
                xmlBuilder.AppendXMLElement("OrigA3", UserMemory.Encode(OrigA3))
                xmlBuilder.AppendXMLElement("OrigA4", UserMemory.Encode(OrigA4))
            End If

            ' K0 to K6 follow the A and OrigA constants. The loader does not depend on this order
            ' because it matches by name.
            xmlBuilder.AppendXMLElement("K0", UserMemory.Encode(K0))
            xmlBuilder.AppendXMLElement("K1", UserMemory.Encode(K1))
            xmlBuilder.AppendXMLElement("K2", UserMemory.Encode(K2))
            xmlBuilder.AppendXMLElement("K3", UserMemory.Encode(K3))
            xmlBuilder.AppendXMLElement("K4", UserMemory.Encode(K4))
            xmlBuilder.AppendXMLElement("K5", UserMemory.Encode(K5))
            xmlBuilder.AppendXMLElement("K6", UserMemory.Encode(K6))

            xmlBuilder.AppendXMLElement("Ki", UserMemory.Encode(Ki))
            xmlBuilder.AppendXMLElement("Kp", UserMemory.Encode(Kp))
            xmlBuilder.AppendXMLElement("Kd", UserMemory.Encode(Kd))

            xmlBuilder.AppendXMLElement("HiLimitSpeed", UserMemory.Encode(HiLimitSpeed))
            xmlBuilder.AppendXMLElement("HiLimitRate", UserMemory.Encode(HiLimitRate))
            xmlBuilder.AppendXMLElement("HiLimitOsc", UserMemory.Encode(HiLimitOsc))

            xmlBuilder.AppendXMLElement("AuxOutLoSpeed", UserMemory.Encode(AuxOutLoSpeed))
            xmlBuilder.AppendXMLElement("AuxOutBlink", UserMemory.Encode(AuxOutBlink))

            xmlBuilder.AppendXMLElement("Mult_K_Fan", UserMemory.Encode(Mult_K_Fan))
            xmlBuilder.AppendXMLElement("Mult_K_DeHum", UserMemory.Encode(Mult_K_DeHum))
            xmlBuilder.AppendXMLElement("Mult_K_2SpeedHi", UserMemory.Encode(Mult_K_2SpeedHi))
            xmlBuilder.AppendXMLElement("Mult_K_2SpeedLo", UserMemory.Encode(Mult_K_2SpeedLo))
            xmlBuilder.AppendXMLElement("Mult_K_Comb", UserMemory.Encode(Mult_K_Comb))
            xmlBuilder.AppendXMLElement("Mult_K_Emergency", UserMemory.Encode(Mult_K_Emergency))

            xmlBuilder.AppendXMLElement("Mult_K_Zone_Cool", UserMemory.Encode(Mult_K_Zone_Cool))
            xmlBuilder.AppendXMLElement("Mult_K_Zone_Heat", UserMemory.Encode(Mult_K_Zone_Heat))
            xmlBuilder.AppendXMLElement("Mult_K_Zone_HeatPump", UserMemory.Encode(Mult_K_Zone_HeatPump))
            xmlBuilder.AppendXMLElement("Mult_K_Zone_Emergency", UserMemory.Encode(Mult_K_Zone_Emergency))

            xmlBuilder.AppendXMLElement("AdjFctr_VSpd_Hi", UserMemory.Encode(AdjFctr_VSpd_Hi))
            xmlBuilder.AppendXMLElement("AdjFctr_VSpd_Lo", UserMemory.Encode(AdjFctr_VSpd_Lo))
            xmlBuilder.AppendXMLElement("AdjFctr_Fan_Hi", UserMemory.Encode(AdjFctr_Fan_Hi))
            xmlBuilder.AppendXMLElement("AdjFctr_Fan_Lo", UserMemory.Encode(AdjFctr_Fan_Lo))
            xmlBuilder.AppendXMLElement("AdjFctr_HumNorm_Hi", UserMemory.Encode(AdjFctr_HumNorm_Hi))
            xmlBuilder.AppendXMLElement("AdjFctr_HumNorm_Lo", UserMemory.Encode(AdjFctr_HumNorm_Lo))
            xmlBuilder.AppendXMLElement("AdjFctr_HumHi_Hi", UserMemory.Encode(AdjFctr_HumHi_Hi))
            xmlBuilder.AppendXMLElement("AdjFctr_HumHi_Lo", UserMemory.Encode(AdjFctr_HumHi_Lo))
            xmlBuilder.AppendXMLElement("AdjFctr_HPmp_Hi", UserMemory.Encode(AdjFctr_HPmp_Hi))
            xmlBuilder.AppendXMLElement("AdjFctr_HPmp_Lo", UserMemory.Encode(AdjFctr_HPmp_Lo))
            xmlBuilder.AppendXMLElement("AdjFctr_Back_Hi", UserMemory.Encode(AdjFctr_Back_Hi))
            xmlBuilder.AppendXMLElement("AdjFctr_Back_Lo", UserMemory.Encode(AdjFctr_Back_Lo))

            xmlBuilder.AppendXMLElement("PWMSignalRange", UserMemory.Encode(PWMSignalRange))
            xmlBuilder.AppendXMLElement("OnDemandInterpolation", UserMemory.Encode(CStr(OnDemandInterpolation)))
        End If


        'Reporting
        xmlBuilder.AppendXMLElement("labelDesign", EE.Label.EncodedReportDefinition)
        ' All three label designs are written in their stored encoded form in both schema
        ' branches. The loader reads them back as EncodedReportDefinition, apart from the
        ' schema-12 label patch.
        xmlBuilder.AppendXMLElement("labelDistDesign", EE.LabelDistributor.EncodedReportDefinition)
        xmlBuilder.AppendXMLElement("labelReplaceDesign", EE.LabelReplacement.EncodedReportDefinition)


        ' The closing tag is written as plain text to match the opening tag, which was also
        ' appended as plain text.
        xmlBuilder.AppendPlainText("</motorProgram>")
        xmlBuilder.AppendLine()


        ' Returns the accumulated text; nothing is written to disk here.
        Return xmlBuilder.ToString

    End Function

    ''' <summary>
    ''' Identifies this model as the 5.0 product type.
    ''' </summary>
    Public Overrides ReadOnly Property MotorProductType() As UserMemory.ProductTypes
        Get
            Return UserMemory.ProductTypes.ECM_5_0
        End Get
    End Property

    ''' <summary>
    ''' Converts every memory value into field text, mostly with the en-US format, so WriteToEE can
    ''' parse it back. Overrides, the Profiles object and the profile and demand keys are refreshed
    ''' too. InputFrequency is not touched.
    ''' </summary>
    Public Overrides Sub ReadFromEE()
        Dim EE5 As UserMemory5P0 = DirectCast(EE, UserMemory5P0)
        HorsePower = EE.Horsepower.ToString
        Poles = EE5.NumPoles.ToString(ECM_Model.numberFormatEnUS)

        ' PWM_3P0 is stored as the literal text "PWM_3P0", which is the exact string GetOpMode
        ' matches on the way back.
        If EE.OpMode = UserMemory.OperatingMode.PWM_3P0 Then
            OpMode = ("PWM_3P0")
        Else
            OpMode = EE.OpMode.ToString
        End If
        ContMode = EE.RegMode.ToString

        Pulses = EE5.NumPulses.ToString(ECM_Model.numberFormatEnUS)
        OutputState = EE.OutputState.ToString
        TestMode = EE5.TestMode.ToString
        ReadOverridesFromEE()

        ' Refreshes the collection from the memory image before cloning, so Profiles and the
        ' profile keys set below reflect the current image.
        EE5.CopyEEToProfiles()
        Profiles = EE5.Profiles.Clone

        t1RotDir = EE5.Rotation.ToString
        VSpdRotDir = EE.PWMRotation.ToString

        FieldSelectTaps = EE5.FieldSelectTaps.ToString

        VSpdMinDemand = EE.PWMDemand(PWMDemandLevel.Min).ToString(ECM_Model.numberFormatEnUS)
        VSpdMaxDemand = EE.PWMDemand(PWMDemandLevel.Max).ToString(ECM_Model.numberFormatEnUS)
        VSpdOn = EE.PWMTurnOnPoint.ToString
        VSpdOff = EE.PWMTurnOffPoint.ToString

        ' This overwrites ImportedFrom2P3 with the memory flag, which is why the 2.3 conversion
        ' constructor sets it again afterwards.
        Emulate2P3Airflow = EE5.Emulate2P3Airflow.ToString
        ImportedFrom2P3 = EE5.ImportedFrom2P3

        OrigA1 = EE5.OriginalAirflowConstant(ConstantLetter.A1).ToString(ECM_Model.numberFormatEnUS)
        OrigA2 = EE5.OriginalAirflowConstant(ConstantLetter.A2).ToString(ECM_Model.numberFormatEnUS)
        OrigA3 = EE5.OriginalAirflowConstant(ConstantLetter.A3).ToString(ECM_Model.numberFormatEnUS)
        OrigA4 = EE5.OriginalAirflowConstant(ConstantLetter.A4).ToString(ECM_Model.numberFormatEnUS)

        AirflowDemandMax = EE5.AirflowDemandMax.ToString(ECM_Model.numberFormatEnUS)
        DemandUnits = EE.DemandUnits.ToString
        ' Read from the byte form of the demand floor, the same field WriteToEE fills.
        DemandFloor = EE5.DemandFloorInByte.ToString(ECM_Model.numberFormatEnUS)


        LineG = EE5.LineG.ToString
        LineO = EE5.LineO.ToString
        ForcedEM = EE5.ForcedEMMode.ToString
        AltKMultipliers = EE5.AltKMultipliers.ToString
        VSpdSlewRate = EE5.VSpdSlewRateOn.ToString
        VSpdAlternateW = EE5.VSpdAlternateW.ToString
        HPAuxHeat = EE5.HeatPumpAuxiliaryHeat.ToString
        VSpdInstantOff = EE5.VSpdInstantOff.ToString

        ' DemandConstant_Airflow is read with False as its second argument, the same argument
        ' WriteToEE passes when writing.
        A1 = EE5.DemandConstant_Airflow(ConstantLetter.A1, False).ToString(ECM_Model.numberFormatEnUS)
        A2 = EE5.DemandConstant_Airflow(ConstantLetter.A2, False).ToString(ECM_Model.numberFormatEnUS)
        A3 = EE5.DemandConstant_Airflow(ConstantLetter.A3, False).ToString(ECM_Model.numberFormatEnUS)
        A4 = EE5.DemandConstant_Airflow(ConstantLetter.A4, False).ToString(ECM_Model.numberFormatEnUS)

        Ki = EE5.FeedbackConstant(FeedbackConstantLetter.Ki).ToString(ECM_Model.numberFormatEnUS)
        Kp = EE5.FeedbackConstant(FeedbackConstantLetter.Kp).ToString(ECM_Model.numberFormatEnUS)
        Kd = EE5.FeedbackConstant(FeedbackConstantLetter.Kd).ToString(ECM_Model.numberFormatEnUS)


        HiLimitSpeed = EE5.MultHiLimitSpeed(False).ToString(ECM_Model.numberFormatEnUS)
        HiLimitRate = EE5.MultHiLimitRate.ToString(ECM_Model.numberFormatEnUS)
        HiLimitOsc = EE5.MultHiLimitOsc.ToString

        AuxOutLoSpeed = EE5.MultAuxOutLoSpeed.ToString(ECM_Model.numberFormatEnUS)
        AuxOutBlink = EE5.MultAuxOutBlink(False).ToString(ECM_Model.numberFormatEnUS)

        Mult_K_Fan = EE5.MultK(Multiplier_K_Factor.Fan, False).ToString(ECM_Model.numberFormatEnUS)
        Mult_K_DeHum = EE5.MultK(Multiplier_K_Factor.De_Hum, False).ToString(ECM_Model.numberFormatEnUS)
        Mult_K_2SpeedHi = EE5.MultK(Multiplier_K_Factor.Two_Spd_Hi, False).ToString(ECM_Model.numberFormatEnUS)
        Mult_K_2SpeedLo = EE5.MultK(Multiplier_K_Factor.Two_Spd_Lo, False).ToString(ECM_Model.numberFormatEnUS)
        Mult_K_Comb = EE5.MultK(Multiplier_K_Factor.Comb, False).ToString(ECM_Model.numberFormatEnUS)
        Mult_K_Emergency = EE5.MultK(Multiplier_K_Factor.Emergency, False).ToString(ECM_Model.numberFormatEnUS)

        Mult_K_Zone_Cool = EE5.MultKZone(Multiplier_K_Zone.Cool).ToString(ECM_Model.numberFormatEnUS)
        Mult_K_Zone_Heat = EE5.MultKZone(Multiplier_K_Zone.Heat).ToString(ECM_Model.numberFormatEnUS)
        Mult_K_Zone_HeatPump = EE5.MultKZone(Multiplier_K_Zone.Heat_Pump).ToString(ECM_Model.numberFormatEnUS)
        Mult_K_Zone_Emergency = EE5.MultKZone(Multiplier_K_Zone.Emergency).ToString(ECM_Model.numberFormatEnUS)

        ' The CCFM2 constants use ConstantLetter A0 to A6 and land in K0 to K6.
        K0 = EE5.AirflowConstant_CCFM2(ConstantLetter.A0).ToString(ECM_Model.numberFormatEnUS)
        K1 = EE5.AirflowConstant_CCFM2(ConstantLetter.A1).ToString(ECM_Model.numberFormatEnUS)
        K2 = EE5.AirflowConstant_CCFM2(ConstantLetter.A2).ToString(ECM_Model.numberFormatEnUS)
        K3 = EE5.AirflowConstant_CCFM2(ConstantLetter.A3).ToString(ECM_Model.numberFormatEnUS)
        K4 = EE5.AirflowConstant_CCFM2(ConstantLetter.A4).ToString(ECM_Model.numberFormatEnUS)
        K5 = EE5.AirflowConstant_CCFM2(ConstantLetter.A5).ToString(ECM_Model.numberFormatEnUS)
        K6 = EE5.AirflowConstant_CCFM2(ConstantLetter.A6).ToString(ECM_Model.numberFormatEnUS)
        CFM_Algo_Ver = EE5.CCFM_Version.ToString(ECM_Model.numberFormatEnUS)

        ' Adjustment factors use the default ToString, which pairs with the culture-dependent
        ' Byte.TryParse in WriteToEE.
        AdjFctr_VSpd_Hi = EE5.AdjFactor(Demand_Adjust_Factor.Variable_Speed, Demand_Level.Max).ToString
        AdjFctr_VSpd_Lo = EE5.AdjFactor(Demand_Adjust_Factor.Variable_Speed, Demand_Level.Min).ToString
        AdjFctr_Fan_Hi = EE5.AdjFactor(Demand_Adjust_Factor.Fan_Only, Demand_Level.Max).ToString
        AdjFctr_Fan_Lo = EE5.AdjFactor(Demand_Adjust_Factor.Fan_Only, Demand_Level.Min).ToString
        AdjFctr_HumNorm_Hi = EE5.AdjFactor(Demand_Adjust_Factor.Humidity_Normal, Demand_Level.Max).ToString
        AdjFctr_HumNorm_Lo = EE5.AdjFactor(Demand_Adjust_Factor.Humidity_Normal, Demand_Level.Min).ToString
        AdjFctr_HumHi_Hi = EE5.AdjFactor(Demand_Adjust_Factor.Humidity_High, Demand_Level.Max).ToString
        AdjFctr_HumHi_Lo = EE5.AdjFactor(Demand_Adjust_Factor.Humidity_High, Demand_Level.Min).ToString
        AdjFctr_HPmp_Hi = EE5.AdjFactor(Demand_Adjust_Factor.Heat_Pump, Demand_Level.Max).ToString
        AdjFctr_HPmp_Lo = EE5.AdjFactor(Demand_Adjust_Factor.Heat_Pump, Demand_Level.Min).ToString
        AdjFctr_Back_Hi = EE5.AdjFactor(Demand_Adjust_Factor.Back_Up_Heat, Demand_Level.Max).ToString
        AdjFctr_Back_Lo = EE5.AdjFactor(Demand_Adjust_Factor.Back_Up_Heat, Demand_Level.Min).ToString

        'PWM Frequency Range
        PWMSignalRange = System.Enum.GetName(GetType(PWM_Frequency_Range), EE5.PWMFrequencyRange)
        ' Enum.GetName on the line above returns Nothing for a range value that is not a defined
        ' member; WriteToEE then matches neither case and leaves the range unchanged.
        OnDemandInterpolation = EE5.OnDemandInterpolation

        ' The profile and demand keys are filled last, from the collection refreshed above and
        ' from the demand table.
        ReadProfilesFromEE()
        ReadDemandsFromEE()
    End Sub

    ''' <summary>
    ''' Parses each field and writes it into the memory image in a fixed order. Some steps throw:
    ''' unknown horsepower or rotation, non-numeric poles or pulses, and empty profile or demand
    ''' keys. Values written before a throw stay in memory. Many TryParse calls write 0 or False
    ''' when the text does not parse, while the guarded VSpd values keep memory unchanged.
    ''' </summary>
    Public Overrides Sub WriteToEE()
        Dim EE5 As UserMemory5P0 = DirectCast(EE, UserMemory5P0)
        Dim strVar As String

        'INT - Horsepower
        strVar = HorsePower
        ' Visual Basic treats Nothing as equal to "", so both empty and missing horsepower skip
        ' the write and keep the memory value.
        If strVar <> "" Then m_EE.Horsepower = GetHorsePower(strVar)
        'INT - Poles
        If Not String.IsNullOrEmpty(Poles) Then EE5.NumPoles = Short.Parse(Poles, ECM_Model.numberFormatEnUS)
        'INT - Pulses
        If Not String.IsNullOrEmpty(Pulses) Then EE5.NumPulses = Short.Parse(Pulses, ECM_Model.numberFormatEnUS)

        ' The operating mode is written first, so Constant_CFM_Mode_Allowed is read in
        ' WriteContModeToEE after the new mode is in memory.
        WriteOpModeToEE()
        WriteContModeToEE()

        WriteOutputStateToEE()
        WriteTestModeToEE()

        ' The inherited override list is written here, after the mode settings and before the
        ' rotation checks that may throw.
        WriteOverridesToEE()

        ' t1RotDir must be "CW" or "CCW", or RotDir throws InvalidEnumArgumentException.
        ' Everything written before this line stays in memory. VSpdRotDir is empty for files
        ' below schema 5 and for programs converted from 2.3; the memory value is then kept.
        EE5.Rotation = RotDir(t1RotDir)
        If VSpdRotDir <> "" Then EE.PWMRotation = RotDir(VSpdRotDir)

        ' The four VSpd values that follow are written only when they parse, so empty or
        ' non-numeric text keeps the memory value.
        WriteFieldSelectTapsToEE()
        ' Shared result variable for the four guarded parses below; a failed parse never reaches
        ' memory.
        Dim parsedValue As Short

        'INT - vspdmindemand
        If Not String.IsNullOrEmpty(VSpdMinDemand) AndAlso Short.TryParse(VSpdMinDemand, Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS, parsedValue) Then EE.PWMDemand(PWMDemandLevel.Min) = parsedValue
        'INT - vspdmaxdemand
        If Not String.IsNullOrEmpty(VSpdMaxDemand) AndAlso Short.TryParse(VSpdMaxDemand, Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS, parsedValue) Then EE.PWMDemand(PWMDemandLevel.Max) = parsedValue
        'INT - vspdon
        If Not String.IsNullOrEmpty(VSpdOn) AndAlso Short.TryParse(VSpdOn, Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS, parsedValue) Then EE.PWMTurnOnPoint = parsedValue
        'INT - vspdoff
        If Not String.IsNullOrEmpty(VSpdOff) AndAlso Short.TryParse(VSpdOff, Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS, parsedValue) Then EE.PWMTurnOffPoint = parsedValue

        ' The memory property receives TryParse's result through ByRef copy-back, so text other
        ' than "True" or "False" in any casing writes False.
        Boolean.TryParse(Emulate2P3Airflow, EE5.Emulate2P3Airflow)
        EE5.ImportedFrom2P3 = ImportedFrom2P3

        ' The OrigA values are always written to memory, whether or not the program was imported.
        ECM_Model.ParseToDouble(OrigA1, EE5.OriginalAirflowConstant(ConstantLetter.A1))
        ECM_Model.ParseToDouble(OrigA2, EE5.OriginalAirflowConstant(ConstantLetter.A2))
        ECM_Model.ParseToDouble(OrigA3, EE5.OriginalAirflowConstant(ConstantLetter.A3))
        ECM_Model.ParseToDouble(OrigA4, EE5.OriginalAirflowConstant(ConstantLetter.A4))

        'INT - AirflowDemandMax
        Short.TryParse(AirflowDemandMax, Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS, EE5.AirflowDemandMax)

        ' The demand units name is matched after the airflow maximum has been parsed; an unmatched
        ' name leaves the memory units unchanged.
        WriteDemandUnitsToEE()

        'INT - Demand Floor (5.0 uses a byte field)
        Short.TryParse(DemandFloor, Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS, EE5.DemandFloorInByte)

        'INT - LineG
        WriteLineGToEE()

        'INT - LineO
        WriteLineOToEE()

        'MISC
        Boolean.TryParse(ForcedEM, EE5.ForcedEMMode)
        ' These flags follow the same copy-back rule: empty or unparsable text stores False.
        Boolean.TryParse(AltKMultipliers, EE5.AltKMultipliers)
        Boolean.TryParse(VSpdSlewRate, EE5.VSpdSlewRateOn)

        WriteVSpdAlternateWToEE()

        Boolean.TryParse(HPAuxHeat, EE5.HeatPumpAuxiliaryHeat)
        Boolean.TryParse(VSpdInstantOff, EE5.VSpdInstantOff)

        ' The Boolean is converted to "True" or "False" first, so this parse always succeeds.
        Boolean.TryParse(CStr(OnDemandInterpolation), EE5.OnDemandInterpolation)

        ECM_Model.ParseToDouble(A1, EE5.DemandConstant_Airflow(ConstantLetter.A1, False))
        ECM_Model.ParseToDouble(A2, EE5.DemandConstant_Airflow(ConstantLetter.A2, False))
        ECM_Model.ParseToDouble(A3, EE5.DemandConstant_Airflow(ConstantLetter.A3, False))
        ECM_Model.ParseToDouble(A4, EE5.DemandConstant_Airflow(ConstantLetter.A4, False))

        ' Feedback constants use Short with the en-US format. A failed parse stores 0 in the
        ' indexed memory property.
        Short.TryParse(Ki, Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS, EE5.FeedbackConstant(FeedbackConstantLetter.Ki))
        Short.TryParse(Kp, Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS, EE5.FeedbackConstant(FeedbackConstantLetter.Kp))
        Short.TryParse(Kd, Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS, EE5.FeedbackConstant(FeedbackConstantLetter.Kd))

        Short.TryParse(HiLimitSpeed, Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS, EE5.MultHiLimitSpeed(False))
        Short.TryParse(HiLimitRate, Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS, EE5.MultHiLimitRate)
        Boolean.TryParse(HiLimitOsc, EE5.MultHiLimitOsc)

        Short.TryParse(AuxOutLoSpeed, Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS, EE5.MultAuxOutLoSpeed)
        ' Double.TryParse with any number style means text such as "1.5" is accepted here, unlike
        ' the Short-based limits above.
        Double.TryParse(AuxOutBlink, Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS, EE5.MultAuxOutBlink(False))

        ECM_Model.ParseToSingle(Mult_K_Fan, EE5.MultK(Multiplier_K_Factor.Fan, False))
        ECM_Model.ParseToSingle(Mult_K_DeHum, EE5.MultK(Multiplier_K_Factor.De_Hum, False))
        ECM_Model.ParseToSingle(Mult_K_2SpeedHi, EE5.MultK(Multiplier_K_Factor.Two_Spd_Hi, False))
        ECM_Model.ParseToSingle(Mult_K_2SpeedLo, EE5.MultK(Multiplier_K_Factor.Two_Spd_Lo, False))
        ECM_Model.ParseToSingle(Mult_K_Comb, EE5.MultK(Multiplier_K_Factor.Comb, False))
        ECM_Model.ParseToSingle(Mult_K_Emergency, EE5.MultK(Multiplier_K_Factor.Emergency, False))
        ' Zone multipliers are Short, so "1.5" fails to parse and writes 0.
        Short.TryParse(Mult_K_Zone_Cool, Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS, EE5.MultKZone(Multiplier_K_Zone.Cool))
        Short.TryParse(Mult_K_Zone_Heat, Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS, EE5.MultKZone(Multiplier_K_Zone.Heat))
        Short.TryParse(Mult_K_Zone_HeatPump, Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS, EE5.MultKZone(Multiplier_K_Zone.Heat_Pump))
        Short.TryParse(Mult_K_Zone_Emergency, Globalization.NumberStyles.Any, ECM_Model.numberFormatEnUS, EE5.MultKZone(Multiplier_K_Zone.Emergency))

        ECM_Model.ParseToDouble(K0, EE5.AirflowConstant_CCFM2(ConstantLetter.A0))
        ECM_Model.ParseToDouble(K1, EE5.AirflowConstant_CCFM2(ConstantLetter.A1))
        ECM_Model.ParseToDouble(K2, EE5.AirflowConstant_CCFM2(ConstantLetter.A2))
        ECM_Model.ParseToDouble(K3, EE5.AirflowConstant_CCFM2(ConstantLetter.A3))
        ECM_Model.ParseToDouble(K4, EE5.AirflowConstant_CCFM2(ConstantLetter.A4))
        ECM_Model.ParseToDouble(K5, EE5.AirflowConstant_CCFM2(ConstantLetter.A5))
        ECM_Model.ParseToDouble(K6, EE5.AirflowConstant_CCFM2(ConstantLetter.A6))

        ' Parsed under the current culture with default integer styles; an empty version writes 0.
        Integer.TryParse(CFM_Algo_Ver, EE5.CCFM_Version)


        ' Values over 255 or negative fail Byte.TryParse and write 0 to the factor.
        Byte.TryParse(AdjFctr_VSpd_Hi, EE5.AdjFactor(Demand_Adjust_Factor.Variable_Speed, Demand_Level.Max))
        Byte.TryParse(AdjFctr_VSpd_Lo, EE5.AdjFactor(Demand_Adjust_Factor.Variable_Speed, Demand_Level.Min))
        Byte.TryParse(AdjFctr_Fan_Hi, EE5.AdjFactor(Demand_Adjust_Factor.Fan_Only, Demand_Level.Max))
        Byte.TryParse(AdjFctr_Fan_Lo, EE5.AdjFactor(Demand_Adjust_Factor.Fan_Only, Demand_Level.Min))
        Byte.TryParse(AdjFctr_HumNorm_Hi, EE5.AdjFactor(Demand_Adjust_Factor.Humidity_Normal, Demand_Level.Max))
        Byte.TryParse(AdjFctr_HumNorm_Lo, EE5.AdjFactor(Demand_Adjust_Factor.Humidity_Normal, Demand_Level.Min))
        Byte.TryParse(AdjFctr_HumHi_Hi, EE5.AdjFactor(Demand_Adjust_Factor.Humidity_High, Demand_Level.Max))
        Byte.TryParse(AdjFctr_HumHi_Lo, EE5.AdjFactor(Demand_Adjust_Factor.Humidity_High, Demand_Level.Min))
        Byte.TryParse(AdjFctr_HPmp_Hi, EE5.AdjFactor(Demand_Adjust_Factor.Heat_Pump, Demand_Level.Max))
        Byte.TryParse(AdjFctr_HPmp_Lo, EE5.AdjFactor(Demand_Adjust_Factor.Heat_Pump, Demand_Level.Min))
        Byte.TryParse(AdjFctr_Back_Hi, EE5.AdjFactor(Demand_Adjust_Factor.Back_Up_Heat, Demand_Level.Max))
        Byte.TryParse(AdjFctr_Back_Lo, EE5.AdjFactor(Demand_Adjust_Factor.Back_Up_Heat, Demand_Level.Min))

        ' Demand cells go in before profiles. Both use throwing Parse calls, so a missing key
        ' stops the method before the profile and PWM range writes.
        WriteDemandsToEE()
        WriteProfilesToEE()

        ' When Profiles is set, EE5.Profiles is given a clone of it and CopyProfilesToEE then
        ' runs, after the field-based profile values were written by WriteProfilesToEE.
        If Not Profiles Is Nothing Then
            EE5.Profiles = Profiles.Clone
            EE5.CopyProfilesToEE()
        End If

        'PWM Frequency Range

        Select Case LCase(PWMSignalRange)
            ' LCase makes the match case-insensitive, so "Low" and "LOW" both select Low. Empty or
            ' unmatched text, including a missing name from Enum.GetName, matches neither case.
            Case "low"
                EE5.PWMFrequencyRange = PWM_Frequency_Range.Low
            Case "high"
                EE5.PWMFrequencyRange = PWM_Frequency_Range.High
        End Select

    End Sub

End Class
