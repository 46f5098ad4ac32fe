Option Strict On
Imports SyvaRa.UserMemory
Imports System.IO

Public Module Globals

    ''' <summary>
    '''     Document Folder used in application.
    ''' </summary>
    ''' <remarks></remarks>
    Private _DocumentPath As String = ""

    ''' <summary>
    ''' Built on first use as the common documents folder, then the company name, then the assembly
    ''' name, and created on disk at that point.
    ''' </summary>
    Public ReadOnly Property DocumentPath() As String
        Get
            ' _DocumentPath must be set before InitFolder runs. InitFolder reads DocumentPath
            ' again, and with the field still empty it would come straight back here.
            If _DocumentPath = "" Then
                _DocumentPath = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonDocuments), My.Application.Info.CompanyName, My.Application.Info.AssemblyName)

                ' Create the folder if it doesn't exist yet.
                InitFolder("")
            End If
            Return _DocumentPath
        End Get
    End Property

    ''' <summary>
    ''' Make sure folder exists
    ''' </summary>
    ''' <param name="folderName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function InitFolder(ByVal folderName As String) As String

        ' With an empty folderName, Path.Combine returns DocumentPath itself, so the base folder
        ' is the one that gets created.
        Dim newPath As String = Path.Combine(DocumentPath, folderName)

        ' Make sure folder exists
        Dim info As New DirectoryInfo(newPath)
        If Not info.Exists Then
            info.Create()
        End If

        Return newPath
    End Function

    ''' <summary>
    ''' Returns 16 strings. Index 0 is "None", indexes 1 to 14 are the rates for 4 to 56 amps, and
    ''' index 15 is MaxTq itself. Each rate is Amp * MaxTq / 2000, so with MaxTq = 100 the 56 amp
    ''' entry is 2.8.
    ''' </summary>
    Public Function CalcHiLimRates(ByVal MaxTq As Integer) As String()
        ' The pulse amperage levels as integers.
        Dim AmpLevels() As Integer = {0, 4, 8, 12, 16, 20, 24, 28, 32, 36, 40, 44, 48, 52, 56}

        ' This string array holds the result of this function:  the calculated hi limit rates
        Dim arrHiLimRates() As String = {"None", "0.00", "0.00", "0.00", "0.00", "0.00", "0.00", "0.00", "0.00", "0.00", "0.00", "0.00", "0.00", "0.00", "0.00", "00"}

        ' AmpLevels has 15 entries, so Pulse ends at 15, which is the last slot of arrHiLimRates.
        ' Adding a level without growing the array would make the final assignment go out of
        ' range.
        Dim Pulse As Integer = 0
        For Each Amp As Integer In AmpLevels
            ' handle "None" case
            If Amp = 0 Then
                arrHiLimRates(Pulse) = "None"
            Else
                ' Amp * 0.04 is a Double, so the division keeps its fraction. CStr uses the
                ' current culture and drops trailing zeros, giving "0.2", not "0.20".
                arrHiLimRates(Pulse) = CStr(Math.Round(Amp * 0.04 * MaxTq / 80, 2))
            End If
            Pulse += 1
        Next

        ' Set the last string to the max torque value, letting users just input max torque value
        arrHiLimRates(Pulse) = CStr(MaxTq)

        Return arrHiLimRates

    End Function

    ''' <summary>
    '''     All the motors in 5P0 family
    ''' </summary>
    ''' <remarks></remarks>
    Public MotorFamily_5P0 As IEnumerable(Of UserMemory.ProductTypes) = New ProductTypes() _
        {ProductTypes.ECM_42fr, ProductTypes.ECM_5_0, ProductTypes.SAMM, ProductTypes.DEC_Star, ProductTypes.DEC_Star_DSI, ProductTypes.SYMAX_I56, ProductTypes.MPT_28, ProductTypes.MPT_29, ProductTypes.MPT_32, ProductTypes.EON_C}

    ''' <summary>
    '''     All the motors in 3P0 family
    ''' </summary>
    ''' <remarks></remarks>
    Public MotorFamily_3P0 As IEnumerable(Of UserMemory.ProductTypes) = New ProductTypes() _
        {
            ProductTypes.ECM_3_0, ProductTypes.X13, ProductTypes.X13HV, ProductTypes.ECM_59, ProductTypes.ECM_CR59_Lorrovex, _
            ProductTypes.ECM_CR59_ICE, ProductTypes.ECM_142R, ProductTypes.ECM_CR142_Lorrovex, ProductTypes.ECM_CR142_ICE,
            ProductTypes.ENDURA_PRO, ProductTypes.EVERGREEN_IM, ProductTypes.MPT_35}

    ''' <summary>
    ''' Endura is kept apart from ENDURA_PRO, which belongs to the 3P0 family.
    ''' </summary>
    Public MotorFamily_Endura As IEnumerable(Of UserMemory.ProductTypes) = New ProductTypes() _
        {ProductTypes.ENDURA}

    ''' <summary>
    ''' Types with no user memory class throw InvalidEnumArgumentException. These include ECM_2_3,
    ''' which NewModel does support, and MPT_32 and EON_C, which are listed in MotorFamily_5P0.
    ''' </summary>
    Public Function NewUserMemory(ByVal mpt As ProductTypes) As UserMemory
        Select Case mpt
            Case ProductTypes.ECM_1_0
                Throw New System.ComponentModel.InvalidEnumArgumentException()
            Case ProductTypes.ECM_142R
                Return New UserMemoryXterior("")
            Case ProductTypes.ECM_2_0
                Throw New System.ComponentModel.InvalidEnumArgumentException()
            Case ProductTypes.ECM_2_3
                Throw New System.ComponentModel.InvalidEnumArgumentException()
            Case ProductTypes.ECM_2_5
                Throw New System.ComponentModel.InvalidEnumArgumentException()
            Case ProductTypes.ECM_3_0
                Return New UserMemory3P0("")
            Case ProductTypes.ECM_5_0
                Return New UserMemory5P0("")
            Case ProductTypes.ECM_59
                Return New UserMemory59("")
            Case ProductTypes.ECM_CR142_Lorrovex
                Return New UserMemoryCR142Lorrovex("")
            Case ProductTypes.ECM_CR142_ICE
                Return New UserMemoryCR142ICE("")
            Case ProductTypes.ECM_CR59_ICE
                Return New UserMemoryCR59ICE("")
            Case ProductTypes.ECM_CR59_Lorrovex
                Return New UserMemoryCR59Lorrovex("")
            Case ProductTypes.ECM_WD
                Return New UserMemorySpa("")
            Case ProductTypes.SAMM
                Return New UserMemorySAMM("")
            Case ProductTypes.X13
                Return New UserMemoryX13("")
            Case ProductTypes.X13HV
                Return New UserMemoryX13_HV("")
            Case ProductTypes.ECM_42fr
                Return New UserMemory42fr("")
            Case ProductTypes.LEAPFROG
                Return New UserMemoryLeapfrog("")
            Case ProductTypes.ENDURA
                Return New UserMemoryEndura("")
            Case ProductTypes.ENDURA_PRO
                Return New UserMemoryEnduraPro("")
            Case ProductTypes.MPT_28
                Return New UserMemory_MPT_28("")
            Case ProductTypes.MPT_29
                Return New UserMemory_MPT_29("")
            Case ProductTypes.DEC_Star
                Return New UserMemoryDECStar("")
            Case ProductTypes.SYMAX_I56
                Return New UserMemorySyMAXi56("")
            Case ProductTypes.DEC_Star_DSI
                Return New UserMemoryDECStarDSI("")
            Case ProductTypes.MPT_35
                Return New UserMemory_MPT_35("")
            Case Else
                Throw New System.ComponentModel.InvalidEnumArgumentException()
        End Select
    End Function

    ''' <summary>
    ''' path is passed unchanged to the model constructor. Unsupported types throw
    ''' InvalidEnumArgumentException, as in NewUserMemory.
    ''' </summary>
    Public Function NewModel(ByVal mpt As ProductTypes, Optional path As String = "") As ECM_Model

        Select Case mpt
            Case ProductTypes.ECM_1_0
                Throw New System.ComponentModel.InvalidEnumArgumentException()
            Case ProductTypes.ECM_142R
                Return New ECM_Model_Xterior(path)
            Case ProductTypes.ECM_2_0
                Throw New System.ComponentModel.InvalidEnumArgumentException()
            Case ProductTypes.ECM_2_3
                Return New ECM_Model_2P3(path)
            Case ProductTypes.ECM_2_5
                Throw New System.ComponentModel.InvalidEnumArgumentException()
            Case ProductTypes.ECM_3_0
                Return New ECM_Model_3P0(path)
            Case ProductTypes.ECM_42fr
                Return New ECM_Model_42fr(path)
            Case ProductTypes.LEAPFROG
                Return New ECM_Model_Leapfrog(path)
            Case ProductTypes.ECM_5_0
                Return New ECM_Model_5P0(path)
            Case ProductTypes.ECM_59
                Return New ECM_Model_59(path)
            Case ProductTypes.ECM_CR142_Lorrovex
                Return New ECM_Model_CR142_Lorrovex(path)
            Case ProductTypes.ECM_CR142_ICE
                Return New ECM_Model_CR142_ICE(path)
            Case ProductTypes.ECM_CR59_ICE
                Return New ECM_Model_CR59_ICE(path)
            Case ProductTypes.ECM_CR59_Lorrovex
                Return New ECM_Model_CR59_Lorrovex(path)
            Case ProductTypes.ECM_WD
                Return New ECM_Model_SpaECM(path)
            Case ProductTypes.SAMM
                Return New ECM_Model_SAMM(path)
            Case ProductTypes.X13
                Return New ECM_Model_X13(path)
            Case ProductTypes.X13HV
                Return New ECM_Model_X13_HV(path)
            Case ProductTypes.ENDURA
                Return New ECM_Model_Endura(path)
            Case ProductTypes.ENDURA_PRO
                Return New ECM_Model_Endura_Pro(path)
            Case ProductTypes.MPT_28
                Return New ECM_Model_MPT_28(path)
            Case ProductTypes.MPT_29
                Return New ECM_Model_MPT_29(path)
            Case ProductTypes.DEC_Star
                Return New ECM_Model_DEC_Star(path)
            Case ProductTypes.SYMAX_I56
                Return New ECM_Model_SyMAX_i56(path)
            Case ProductTypes.DEC_Star_DSI
                Return New ECM_Model_DEC_Star_DSI(path)
            Case ProductTypes.MPT_35
                Return New ECM_Model_MPT_35(path)
            Case Else
                Throw New System.ComponentModel.InvalidEnumArgumentException()
        End Select

    End Function

    ''' <summary>
    '''     Creates new instance of SecondaryMemory base on MPT.
    ''' </summary>
    ''' <param name="mpt">MPT of motor</param>
    ''' <param name="readType"></param>
    ''' <returns>new SecondaryMemory instance base on MPT</returns>
    ''' <remarks></remarks>
    Public Function NewSecondaryMemory(ByVal mpt As ProductTypes, Optional readType As SecondaryUserMemory.ReadType = SecondaryUserMemory.ReadType.Full) As SecondaryUserMemory

        ' SYMAX_I56 must be tested first because it is also in MotorFamily_5P0 and would otherwise
        ' get the 5P0 secondary memory.
        If mpt = ProductTypes.SYMAX_I56 Then
            Return New SecondaryUserMemorySyMax(readType, "")
        ElseIf MotorFamily_5P0.Contains(mpt) Then
            Return New SecondaryUserMemory5P0(readType, "")
        ElseIf MotorFamily_3P0.Contains(mpt) Then
            Return New SecondaryUserMemory3P0(readType, "")
        ElseIf MotorFamily_Endura.Contains(mpt) Then
            Return New SecondaryUserMemoryEndura(readType, "")
        Else
            ' Types in no family, such as ECM_WD, LEAPFROG and ECM_2_3, get Nothing, so callers
            ' must test the result.
            Return Nothing
        End If
    End Function


    ''' <summary>
    '''     Determine pass/fail marks for ECM Diagnostic
    ''' </summary>
    ''' <param name="UserMemoryMotor">Pass/Fail mark influenced by MPT</param>
    ''' <remarks></remarks>
    Public Sub GlobalDeterminePassMarks(ByRef UserMemoryMotor As UserMemory)

        ' Types not listed here keep their pass marks unchanged. The CType casts throw
        ' InvalidCastException if the object's class does not match its MotorProductType.
        Select Case UserMemoryMotor.MotorProductType
            Case ProductTypes.ECM_5_0
                CType(UserMemoryMotor, UserMemory5P0).DeterminePassMarks()
            Case ProductTypes.SAMM
                CType(UserMemoryMotor, UserMemorySAMM).DeterminePassMarks()
            Case ProductTypes.DEC_Star
                CType(UserMemoryMotor, UserMemoryDECStar).DeterminePassMarks()
            Case ProductTypes.DEC_Star_DSI
                CType(UserMemoryMotor, UserMemoryDECStarDSI).DeterminePassMarks()
            Case ProductTypes.ECM_42fr
                CType(UserMemoryMotor, UserMemory42fr).DeterminePassMarks()
            Case ProductTypes.SYMAX_I56
                CType(UserMemoryMotor, UserMemorySyMAXi56).DeterminePassMarks()
            Case ProductTypes.LEAPFROG
                CType(UserMemoryMotor, UserMemoryLeapfrog).DeterminePassMarks()
        End Select
    End Sub

    ''' <summary>
    '''     Determine number of poles
    ''' </summary>
    ''' <param name="NumberOfPoles"></param>
    ''' <param name="MotorProductType"></param>
    ''' <param name="ConnectedMotor"></param>
    ''' <remarks></remarks>
    Public Sub DetermineNumberOfPoles(ByRef NumberOfPoles As Short, ByVal MotorProductType As ProductTypes,
                                      ByRef ConnectedMotor As UserMemory)

        ' Only the listed types read the pole count from the motor object, and those casts require
        ' the matching user memory class. ECM_CR59_Lorrovex falls to the default of 12.
        Select Case MotorProductType
            Case ProductTypes.ECM_3_0
                NumberOfPoles = 12
            Case ProductTypes.ECM_5_0
                NumberOfPoles = CType(ConnectedMotor, UserMemory5P0).NumPoles
            Case ProductTypes.ECM_59, ProductTypes.ECM_CR59_ICE
                NumberOfPoles = 4
            Case ProductTypes.SAMM
                NumberOfPoles = CType(ConnectedMotor, UserMemorySAMM).NumPoles
            Case ProductTypes.DEC_Star
                NumberOfPoles = CType(ConnectedMotor, UserMemoryDECStar).NumPoles
            Case ProductTypes.SYMAX_I56
                NumberOfPoles = CType(ConnectedMotor, UserMemorySyMAXi56).NumPoles
            Case Else
                NumberOfPoles = 12
        End Select
    End Sub

    ''' <summary>
    '''     Determine number of pulses
    ''' </summary>
    ''' <param name="NumberOfPulses"></param>
    ''' <param name="MotorProductType"></param>
    ''' <param name="ConnectedMotor"></param>
    ''' <remarks></remarks>
    Public Sub DetermineNumberOfPulses(ByRef NumberOfPulses As Short, ByVal MotorProductType As ProductTypes,
                                       ByRef ConnectedMotor As UserMemory)

        Select Case MotorProductType
            Case ProductTypes.ECM_3_0
                NumberOfPulses = 6
            Case ProductTypes.ECM_5_0
                NumberOfPulses = CType(ConnectedMotor, UserMemory5P0).NumPulses
            Case ProductTypes.SAMM
                NumberOfPulses = CType(ConnectedMotor, UserMemorySAMM).NumPulses
            Case ProductTypes.DEC_Star
                NumberOfPulses = CType(ConnectedMotor, UserMemoryDECStar).NumPulses
            Case ProductTypes.SYMAX_I56
                NumberOfPulses = CType(ConnectedMotor, UserMemorySyMAXi56).NumPulses
            ' For these types NumberOfPulses keeps the value the caller passed in.
            Case ProductTypes.ECM_59, ProductTypes.ECM_CR59_ICE
                'do nothing
            Case Else
                NumberOfPulses = 6
        End Select
    End Sub

    ''' <summary>
    '''     Determine output state
    ''' </summary>
    ''' <param name="Output_State"></param>
    ''' <param name="MotorProductType"></param>
    ''' <param name="ConnectedMotor"></param>
    ''' <remarks></remarks>
    Public Sub DetermineOutputState(ByRef Output_State As UserMemory.Output_Mode, ByVal MotorProductType As ProductTypes,
                                    ByRef ConnectedMotor As UserMemory)

        ' For every other type, Output_State keeps the value the caller passed in.
        Select Case MotorProductType
            Case ProductTypes.SAMM
                Output_State = ConnectedMotor.OutputState
            Case ProductTypes.SYMAX_I56
                Output_State = ConnectedMotor.OutputState

        End Select
    End Sub

    ''' <summary>
    '''     PWM and PWM_3P0 for ECM_3P0
    ''' </summary>
    ''' <param name="objmodel">Model object</param>
    ''' <param name="mpt">product type of motor</param>
    ''' <remarks>Fix task 5357</remarks>
    Public Sub FixOpMode(ByRef objmodel As ECM_Model, mpt As ProductTypes)
        ' LEAPFROG is tested through objmodel.MotorProductType, but the PWM choice below uses the
        ' mpt argument, so the two must agree.
        If objmodel.MotorProductType <> ProductTypes.LEAPFROG Then
            If objmodel.OpMode <> "PWM" Then
                ' "PWM_3P0" text is stored as plain PWM.
                If objmodel.OpMode = "PWM_3P0" Then
                    objmodel.EE.OpMode = OperatingMode.PWM
                Else
                    ' Enum.Parse throws ArgumentException when OpMode is not the name of an
                    ' OperatingMode member.
                    objmodel.EE.OpMode = CType([Enum].Parse(GetType(OperatingMode), objmodel.OpMode), OperatingMode)
                End If
            Else
                ' Plain "PWM" becomes PWM_5P0 only for ECM_5_0 and DEC_Star, and PWM for all other
                ' types.
                Select Case mpt
                    Case ProductTypes.ECM_5_0, ProductTypes.DEC_Star
                        objmodel.EE.OpMode = OperatingMode.PWM_5P0

                    Case Else
                        objmodel.EE.OpMode = OperatingMode.PWM
                End Select
            End If
        End If

    End Sub

    ''' <summary>
    ''' The program's version; a host with no entry assembly (a test runner's domain) gets this
    ''' library's.
    ''' </summary>
    Public Function GetApplicationVersion() As Version
        Return If(Reflection.Assembly.GetEntryAssembly, Reflection.Assembly.GetExecutingAssembly).GetName.Version
    End Function

    ''' <summary>
    '''     Formatting number string for ECM, Flash and SDTs
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    '''     '''     Major version will support X.Y where X is generation, Y is low volume version.
    '''     '''     Minor version will support first digit of build number of AssemblyVersion
    '''     '''     Revision will support remaining digits of build number of AssemblyVersion
    ''' </remarks>
    Public Function GetApplicationVersionDisplay() As String
        Dim version As Version = Reflection.Assembly.GetEntryAssembly.GetName.Version
        ' Build >> 8 keeps only the high bits of the build number, so build 1283 (5 * 256 + 3)
        ' shows as 5 and version 14.2.1283 displays as "14.2.5".
        Dim versionStr = $"{version.Major}.{version.Minor}.{version.Build >> 8}"

        ' A revision of 0 adds no tracking text.
        If version.Revision > 0 Then
            ' We are using tracking # to notate a beta version which could be a different
            ' number of consecutive versions having been released prior.
            ' Perhaps String$ with Format$ is better way to do this.  Said
            ' another way, currently 14.2 & 14.2.1 would both be represented
            ' by Revision = 1 until a release with Revision = 2 comes. Then
            ' 14.2.2 will represent Revision = 2  until a release with
            ' Revision = 3 comes
            versionStr += " Tracking #" + version.Revision.ToString
        End If
        Return versionStr
    End Function


    ''' <summary>
    ''' DEC_Star_DSI counts as serial while DEC_Star does not. Every type not listed returns False.
    ''' </summary>
    Public Function IsSerialMotor(ByVal mpt As ProductTypes) As Boolean
        Select Case mpt
            Case ProductTypes.ECM_3_0, ProductTypes.ECM_CR142_ICE, ProductTypes.ECM_CR142_Lorrovex, ProductTypes.ECM_142R,
                    ProductTypes.ECM_59, ProductTypes.ECM_CR59_ICE, ProductTypes.ECM_CR59_Lorrovex,
                    ProductTypes.DEC_Star_DSI
                Return True
            Case Else
                Return False
        End Select
    End Function

End Module
