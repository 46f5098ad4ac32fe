Option Strict Off
Option Explicit On

Imports System.IO

Public Module Mmap2cfg

    ''' <summary>
    ''' Map23 is filled in place, and as an array the caller sees the result despite ByVal. It needs
    ''' rows 0–61 and columns 0–1.
    ''' </summary>
    Public Sub CnvArry23(ByVal Map50 As Byte(), ByVal Map23 As Byte(,))
        ' Convert Map50 to Map23
        Dim MapA As Short() = {40, 41, 42, 43, 44, 45, 46, 47, 10, 11, _
             18, 19, 20, 21, 22, 23, 24, 25, 26, 30, 31, 32, 33, 34, 35, _
             36, 29, 37, 48, 49, 50, 51, 52, 53, 54, 55, 56, 57, 58, 59, _
             60, 61, 62, 63, 64, 65, 66, 67, 68, 69, 70, 71, 122}
        Dim MapB As Short() = {254, 258, 266, 262, 270, 274, 278, 282, 290, 291, _
             293, 289, 295, 292, 294, 296, 286, 287, 288, 297, 298, 299, 300, 301, _
             302, 303, 304, 305, 255, 259, 267, 263, 271, 275, 279, 283, 256, 260, _
             268, 264, 272, 276, 280, 284, 257, 261, 269, 265, 273, 277, 281, 285, 383}
        Dim Byte0, Byte1, Byte2, Byte3, Byte4, Byte5 As Byte
        Dim i, x, y As Integer
        Byte0 = Map50(306)
        Byte1 = Map50(307)
        Byte2 = Map50(308)
        Byte3 = Map50(309)
        Byte5 = Map50(339) And 7
        ' The mode code is re-encoded for bits 1–3 of Map23(3, 0), where Map2Config maps it to
        ' Flag7: torque 1 → 3, thermostat 2 → 1, RPM 4 → 4, on/off 6 → 2, and airflow or any other
        ' code 0 → 0.
        Select Case Byte5
            Case 2 ' 001 Torque control
                Byte5 = 1
            Case 3 ' 000 AF control
                Byte5 = 0
            Case 4 ' 100 RPM
                Byte5 = 4
            Case 6 ' 110 on/off
                Byte5 = 6
            Case 7 ' 111 Tstat
                Byte5 = 2
            Case Else
                Byte5 = 0
        End Select
        ' Sets bits 6, 4, 1 and 0. Map2Config reads bit 6 through Temp4, bit 4 as Flag18, bit 1 as
        ' Flag17 and bit 0 as Flag6.
        Map23(2, 0) = Bit(3, Byte2) * 64 + Bit(4, Byte0) * 16 + Bit(1, Byte0) * 2 + Bit(0, Byte0)
        Map23(2, 1) = Bit(7, Byte1) * 128 + Bit(2, Byte2) * 64 + Bit(5, Byte1) * 32 + Bit(4, Byte1) * 16 + Bit(3, Byte1) * 8 + Bit(2, Byte1) * 4 + Bit(1, Byte1) * 2 + Bit(0, Byte1)
        Map23(3, 0) = Bit(6, Byte2) * 8 + Byte5 * 2 + Bit(0, Byte2)
        ' Bits 7 and 6 are read back as Flag25 and Flag16.
        Map23(4, 0) = Bit(6, Byte1) * 128 + Bit(6, Byte3) * 64 ' On/Off Delay Offset
        ' MapA and MapB are paired by position and must keep the same length, because the bound
        ' comes from MapB. Map50 must reach index 383.
        For i = 0 To UBound(MapB)
            ' MapA holds linear positions in the two-column Map23, with row = index / 2 and column
            ' = index Mod 2. Example: 122 → (61, 0), the model code byte, and 37 → (18, 1).
            X = Int(MapA(i) / 2) : Y = MapA(i) Mod 2
            Map23(X, Y) = Map50(MapB(i))
        Next
        ' Must run after the copy loop, which writes Map23(18, 1) from Map50(305) (linear index
        ' 37).
        Byte4 = Map23(18, 1) And 60
        ' Moves bits 2–5 of the copied byte into bits 7, 6, 1 and 0, so Map2Config reads them back
        ' as MinSpd = (low two bits × 4) + (top two bits / 64). Example: copied byte &H34 gives
        ' &H43 (67), and MinSpd = 3 × 4 + 1 = 13, the value of bits 2–5 of the original byte.
        Map23(18, 1) = Bit(3, Byte4) * 128 + Bit(2, Byte4) * 64 + Bit(5, Byte4) * 2 + Bit(4, Byte4)
        ' Also after the loop, which writes Map23(11, 0). Only bit 0 is replaced, and Map2Config
        ' sets Flag12 to 2 when it is clear.
        Map23(11, 0) = (Map23(11, 0) And 254) Or Bit(2, Byte3) ' Adjust Aux.7
        ' Keeps bits 0, 1, 6 and 7 (mask 195) and fills bits 5, 4, 3 and 2, which Map2Config reads
        ' as Flag20, Flag21, the inverted Flag22 and Flag24.
        Map23(18, 1) = (Map23(18, 1) And 195) Or (Bit(3, Byte3) * 32) Or (Bit(1, Byte2) * 16) Or (Bit(1, Byte3) * 8) Or (Bit(0, Byte3) * 4)
    End Sub

    ' Retrieves bit from "Src" at "Bitpos".
    Public Function Bit(ByVal Bitpos As Integer, ByVal Src As Byte) As Integer
        Dim Ref As Integer
        ' For Bitpos 0–7 the division is exact, so the result is 0 or 1.
        Ref = System.Convert.ToInt32(2 ^ Bitpos)
        Bit = System.Convert.ToInt32((CDbl(Src And Ref)) / CDbl(Ref))
    End Function

    Public Function Hex_to_Base_36(ByVal MSbyte As Integer, ByVal M2byte As Integer, ByVal L2byte As Integer, ByVal LSbyte As Integer) As String
        'Converts a 32-bit binary number into a 6-digit base-36 format
        Dim Temp As Long() = New Long(5) {}
        Dim i, Y2, C2 As Integer
        Dim Y As String = ""
        'Determines the coefficients.
        Temp(4) = MSbyte * 9
        Temp(3) = MSbyte * 35 + M2byte * 1
        Temp(2) = MSbyte * 21 + M2byte * 14
        Temp(1) = MSbyte * 13 + M2byte * 20 + L2byte * 7
        Temp(0) = MSbyte * 28 + M2byte * 16 + L2byte * 4 + LSbyte

        'Decomposes the 32-bit integer into 6 base-36 digits.
        For i = 0 To 4
            ' Carries upward so digits 0–4 end in 0–35, while Temp(5) receives only carries.
            ' Example: bytes (0, 0, 1, 0) = 256 give Temp(1) = 7, Temp(0) = 4 and the result
            ' "000074".
            Y2 = System.Convert.ToInt32(Int(Temp(i) / 36))
            Temp(i) = Temp(i) Mod 36
            Temp(i + 1) += Y2
        Next

        'Converts the 6 base-36 digits to their ASCII values (0-9,A-Z).
        For i = 5 To 0 Step -1
            C2 = System.Convert.ToInt32(Temp(i) + 48)

            ' Skips the seven characters between "9" and "A", so 10 becomes "A" and 35 becomes
            ' "Z".
            If C2 > 57 Then C2 += 7

            Y = Y & Chr(C2)

        Next i

        Hex_to_Base_36 = Y
    End Function

    ' -----------------------------------------------------------------------------
    '  Module-level declarations for WriteModelFile method
    ' -----------------------------------------------------------------------------
#Region " Module-Level Declarations for WriteModelFile "
    Public Mcfm(20) As Single   ' Build table(11)/meas table
    Public Mtable(20) As Single ' Per Air Table(24, 12)/Inverse meas table

    Public Modl2(23) As Integer
    Public Modl3(23) As Integer
    Public Modl4(23) As Integer
    Public Modl5(23) As Integer
    Public Modl6(23) As Integer

    Public McfmOld(20) As Single    ' Temp file for cfm values (for recalibration mode)
    Public CFM As Single        'Multiplication factor
    Public GENum As String
    Public Suffix As String
    Public Suffix2 As String
    Public StdColr As Integer
    Public HelpColr As Integer
    Public Botlin As Integer
    Public Ncount As Integer
    Public NormColor As Integer
    Public NedColor As Integer
    Public Nscncode As Integer
    Public Model As String
    Public Part As String
    Public Describe As String
    Public Name As String
    Public SerNum() As String 'The currently selected serial number
    Public LevelTable(15) As Integer  ' Output staging table (air %)
    Public Adjust(18) As Single 'Adjustment factors for way-out-of-calibration conditions
    Public FileInUse As String 'The filename for the selected model
    Public Customer As String
    Public DesignDate As String 'Date the current file was created
    Public Calib(4) As Single   'Calibration numbers
    Public Labels(4) As String    ' The labels to the left of Slew Rate. "Power Fail", "Clean Furnace", etc.
    Public Herc As Integer 'Factor that determines number of ticks of overshoot.
    Public OvsClev As Single 'Factor that determines number of ticks of overshoot.
    Public OvsCslope As Integer 'Factor that determines degrees of overshoot.
    Public MinSpd As Integer 'AF programmable min speed limit
    Public MinsTq As Single 'Min spd lmt for constant Tq
    Public MasterCal As Single 'Master calibration defined by user for the module.
    Public MasterCalNew As Single
    Public Kspeed As Single 'Speed input when entering manual speed corrections.
    Public timex As Single
    Public lev As Single 'Wiggle room
    Public codeIndex As Single
    Public RdKey As Integer 'Which "read password" are we supposed to authorize after pre-selecting a model
    '                          that has no REPORTED password? Should not have to use this anymore!!!
    Public TableCheck As Integer 'Check if all of the tables are complete in the calibration file
    Public MaxAF As Integer
    Public MaxTq As Integer
    Public Hpwr As Single
    Public Flag1 As Integer    ' MINIMUM SPEED LIMIT (1 = constant torque)
    Public Flag2 As Integer    ' VARIABLE (1=FIXED INDEX, 2, 3)/CONSTANT AIR FLOW (TORQUE CONTROL) (0, 1)
    Public Flag821 As Integer
    Public ConstSpd As Integer
    Public ConstAF As Integer
    Public ConstTq As Integer
    Public GELab As Integer    '   = 0 or 1
    Public Qty As Integer '    PUMP SPEED ' MODEL SELECTION NUMBER USING 36-BASE NUMBERING SYSTEM
    Public Flag345 As Integer  ' DELAY  = 3(sec), AIR FLOW  = 4(%), Torque  = 5 (%) CONTROL
    Public Flag6 As Integer    '   (0 = Constant RPM, 1 = Constant CFM)
    Public Flag7 As Integer '  HEAT PUMP  ' 0=I   1=II
    Public Flag8 As Integer    '   (1 = Heat Pump Loop "Closed")
    Public Flag9 As Integer    ' Proportional Scheme
    Public Flag10 As Integer   ' High altitude
    Public Flag11 As Integer   ' Boosted discharge => 1=Increase the discharge pressure range up to 1.00 in of wg="4" (25.4 mm of wg)
    Public Flag12 As Integer   ' Spare   '0 = yes, 1 = not yet functional (but should be), 2=nonexisting 
    Public Flag13 As Integer
    Public Flag14 As Integer
    Public Flag15 As Integer
    Public Flag16 As Integer   '    Oversize Correction
    Public TStat As Integer 'Temporary variable into which Thermostat information is stored
    Public Flag17 As Integer   ' CLEAN FURNACE MODE -- (1 = earlier than version 9.26.04)
    Public Flag18 As Integer   ' SPEED CONTROL TYPE= 0(improved), 1(conventional)
    Public Flag19 As Integer   ' HEAT PUMP (1 = NO Lag recovery init) (1=Shut Down)
    Public Flag20 As Integer   ' DEAD FEED CODE ( 0 = OLD--AF Ramp slower than Tq ramp, 1 = AF and Tq have same ramp)
    Public Flag21 As Integer   ' MINIMUM SPEED LIMIT = 1 ( 0= New Temp-Based MinSpdLmt, 1 = Old constant MinSpdLmt)
    Public Flag22 As Integer   '    (0 = spd/air flow dependent of each other - fuzzy logic, 1 = Air flow is reference, define airflow, spds cont variably - AF-dependent control)
    Public Flag23 As Integer   ' Air filter pressure response setting
    Public Flag24 As Integer   ' TORQUE RESPONSE COMPENSATION; either 0=nonreverse tracking or 1=reverse tracking
    Public Flag25 As Integer   ' I/O UNDERVOLT RESPONSE (0 = First time Normal,1 =First time during comm 425).      
    Public AuxCal As Single    ' P-RPM-(CAL) / Static-Press - Auxout Calibration Constant
    Public AuxCalMem As Integer
    Public MScale(6) As Single ' MULTIPLEX SCALING (RETAIN THIS EVEN IN CFM MODE)
    Public Adjf(20) As String  '(IGNORED ADJUSTED) Pump Map title.  Adjf(20)
    Public Flag2021 As Integer 'Concatenate Flags 20 and 21 to save to EEPROM
    Public Fac1 As Integer 'Keeps the Facility codes for System/Zone 1 and 2.
    Public Fac2 As Integer
    Public FileRev As Integer
    Public ZoneCool As Integer 'Zones[1,2] are [Heat,Cool] zones
    Public ZoneHeat As Integer 'Zones[1,2] are [Heat,Cool] zones
    Public ZoneHp As Integer 'additional zones for more programming space
    Public ZoneEm As Integer 'additional zones for more programming space
    Public Floor As Integer
    Public Done(7) As Single
    Public Prof(6) As String
    Public PreRunT(6) As Single '1
    Public PreRunL(6) As Single '2
    Public ShRunT(6) As Single '3
    Public ShRunL(6) As Single '4
    Public OffDeT(6) As Single '5
    Public OffDeL(6) As Single '6
    Public SlewT(4) As Single '7
    Public PRT(6) As Single '1
    Public PRL(6) As Single '2
    Public SRT(6) As Single '3
    Public SRL(6) As Single '4
    Public ODT(6) As Single '5
    Public ODL(6) As Single '6
    Public MicroRev As Integer
    Public ActualRev As Integer
    Public Rev As String   ' param $
#End Region

    Public Function WriteModelFile(ByVal Filename As String, ByVal ECMmap50 As Byte()) As Boolean
        Dim r As Integer
        Dim timeValues As Double() = {0.0#, 0.5, 0.75, 1.0#, 1.25, 1.5, 2.0#, 2.5, 3.0#, 3.5, 4.0#, 5.0#, 7.5, 10.0#, 12.5, 15.0#}
        Dim levelValues As Integer() = {100, 6, 13, 19, 25, 31, 38, 44, 50, 56, 63, 69, 75, 82, 88, 94}
        If Map2Config(ECMmap50) = False Then
            MsgBox("Map2Config failed", MsgBoxStyle.Critical)
            Return False
        End If
        
        For r = 1 To 6 ' Test these times
            codeIndex = 0
            Do
                If PreRunT(r) = timeValues(codeIndex) Then PRT(r) = codeIndex
                If ShRunT(r) = timeValues(codeIndex) Then SRT(r) = codeIndex
                If OffDeT(r) = timeValues(codeIndex) Then ODT(r) = codeIndex
                If PreRunL(r) = levelValues(codeIndex) Then PRL(r) = codeIndex
                If ShRunL(r) = levelValues(codeIndex) Then SRL(r) = codeIndex
                If OffDeL(r) = levelValues(codeIndex) Then ODL(r) = codeIndex
                codeIndex = codeIndex + 1
            Loop While codeIndex <= 15
        Next

        'Reading the Aux Output Time to be set in EEPROM
        Select Case Flag345
            Case 4
                ' This is the inverse of AuxCal in Map2Config, where AFscale = 255 / MaxAF, so it
                ' recovers about the raw byte Map23(14, 1). Example: MaxAF 1000 and byte 50 give
                ' AuxCal 200, then Int(2560 / 51) = 50. Values outside 1–254 stop before any file
                ' is created.
                AuxCalMem = Int(1280 * 2 / (AuxCal * 255 / MaxAF))
                If AuxCalMem < 1 Or AuxCalMem > 254 Then
                    MsgBox("AuxOut/BLINK is out of range. Correct before file can be saved...", MsgBoxStyle.Critical)
                    Return False
                End If
            Case 5
                ' Same with the torque scale. Example: MaxTq 17 and byte 1 give AuxCal 170, then
                ' Int(2560 / 2550) = 1.
                AuxCalMem = Int(1280 * 2 / (AuxCal * 255 / MaxTq))
                If AuxCalMem < 1 Or AuxCalMem > 254 Then
                    MsgBox("AuxOut/BLINK is out of range. Correct before file can be saved...", MsgBoxStyle.Critical)
                    Return False
                End If
        End Select
        '======================================================
        Model = "Test program / ZALVOLOR lab"
        Part = System.IO.Path.GetFileName(Filename)
        Describe = "ECM2.3 validation"

        Name = "B.Velvatro"
        ' Only the date is forced to the invariant culture. The numbers below are formatted with
        ' the current culture.
        DesignDate = DateTime.Now.ToString(System.Globalization.CultureInfo.InvariantCulture)

        GENum = "5SME39xxxxxx"
        MasterCal = 1.0
        MasterCalNew = 1.0

        ' The model file is positional, so readers find each value by line and column. Order and
        ' the two-space separators must stay, and the letters mark the slots.
        Dim s As New System.Text.StringBuilder
        s.AppendLine(Model)         'a
        s.AppendLine(Part)          'b
        s.AppendLine(Describe)      'c
        s.AppendLine(Name)          'd
        s.AppendLine(DesignDate)    'e
        s.AppendLine(GENum)                                                         'g  
        s.AppendLine(String.Format("{0}  {1}", MasterCal * MasterCalNew, Kspeed))   ' f, h
        s.AppendLine(Hpwr.ToString())   ' i
        Dim x As Integer
        For x = 1 To 20
            ' For this file, entries 5–20 are written as 66 and Mcfm itself is changed as well.
            If x > 4 And FileInUse = "TQECAL3Q.GEM" Then Mcfm(x) = 66.0!
            Mtable(x) = Mcfm(x)
        Next

        ' Five lines of four values (1–4, 5–8, 9–12, 13–16, 17–20), the groups the pump map loop
        ' fills.
        For x = 1 To 20 Step 4
            s.AppendLine(String.Format("{0}  {1}  {2}  {3}", Mtable(x), Mtable(x + 1), Mtable(x + 2), Mtable(x + 3)))
        Next

        ' Forced to 0 regardless of what Map2Config decoded.
        Flag2 = 0
        ConstSpd = 0
        ' Flag821 is turned back into Flag8 and Flag21 using the table in Map2Config. This
        ' overrides the decoded bits, so Flag2021 must be computed afterwards.
        If Flag821 = 0 Then
            Flag8 = 0
            Flag21 = 0
        End If
        If Flag821 = 1 Then
            Flag8 = 1
            Flag21 = 0
        End If
        If Flag821 = 2 Then
            Flag8 = 1
            Flag21 = 1
        End If
        If Flag821 = 3 Then
            Flag8 = 0
            Flag21 = 1
        End If
        s.AppendLine(String.Format("{0}  {1}  {2}  {3}  {4}  {5}", Flag1, Flag2, ConstSpd, ConstAF, ConstTq, Flag6))
        s.AppendLine(String.Format("{0}  {1}  {2}  {3}  {4}  {5}", Flag7, Flag8, Flag9, Flag10, Flag11, Flag12))
        ' Written as 1 whatever the map held.
        Flag19 = 1
        s.AppendLine(String.Format("{0}  {1}  {2}  {3}  {4}  {5}  {6}", Flag13, Flag14, Flag15, Flag16, Flag17, Flag18, Flag19))
        s.AppendLine(String.Format("{0}  {1}", OvsClev, OvsCslope))
        ' Flag20 goes in bit 5 and Flag21 in bit 4, the same places as in Map23(18, 1). Example:
        ' Flag20 1 and Flag21 0 give 32.
        Flag2021 = Flag20 * 32 + Flag21 * 16
        s.AppendLine(String.Format("{0}  {1}", MinSpd, Flag2021))
        s.AppendLine(String.Format("{0}  {1}  {2}  {3}  {4}  {5}", MScale(1), MScale(2), MScale(3), MScale(4), MScale(5), MScale(6)))
        s.AppendLine(String.Format("{0}  {1}  {2}  {3}  {4}  {5}", Adjust(1), Adjust(4), Adjust(7), Adjust(10), Adjust(13), Adjust(16)))
        s.AppendLine(String.Format("{0}  {1}  {2}  {3}  {4}  {5}", Adjust(3), Adjust(6), Adjust(9), Adjust(12), Adjust(15), Adjust(18)))

        s.AppendLine(String.Format("{0}  {1}  {2}  {3}  {4}  {5}", PRT(1), PRL(1), SRT(1), SRL(1), ODT(1), ODL(1)))
        s.AppendLine(String.Format("{0}  {1}  {2}  {3}  {4}  {5}", PRT(2), PRL(2), SRT(2), SRL(2), ODT(2), ODL(2)))
        s.AppendLine(String.Format("{0}  {1}  {2}  {3}  {4}  {5}", PRT(3), PRL(3), SRT(3), SRL(3), ODT(3), ODL(3)))
        s.AppendLine(String.Format("{0}  {1}  {2}  {3}  {4}  {5}", PRT(4), PRL(4), SRT(4), SRL(4), ODT(4), ODL(4)))
        s.AppendLine(String.Format("{0}  {1}  {2}  {3}  {4}  {5}", PRT(5), PRL(5), SRT(5), SRL(5), ODT(5), ODL(5)))
        s.AppendLine(String.Format("{0}  {1}  {2}  {3}  {4}  {5}", PRT(6), PRL(6), SRT(6), SRL(6), ODT(6), ODL(6)))
        s.AppendLine(String.Format("{0}  {1}  {2}  {3}", SlewT(1), SlewT(2), SlewT(3), SlewT(4)))
        s.AppendLine(String.Format("{0}  {1}  {2}  {3}  {4}", Calib(1), Calib(2), Calib(3), Calib(4), AuxCal))

        s.AppendLine(MaxAF.ToString())  ' cn
        s.AppendLine(FileRev.ToString())    ' co
        For r = 1 To 4
            s.AppendLine(Labels(r))           ' p through t
        Next
        s.AppendLine("Menu$")       ' w
        s.AppendLine("MenuText$")   ' w cont
        s.AppendLine("A")       ' x
        ' Example: Rev "2.3" gives 23.
        MicroRev = System.Convert.ToInt32(10 * Val(Rev))
        s.AppendLine(MicroRev.ToString())       ' y
        s.AppendLine(Flag22.ToString())     ' z
        s.AppendLine(Floor.ToString())      ' aa
        s.AppendLine(String.Format("{0}  {1}  {2}  {3}", ZoneCool, ZoneHeat, ZoneHp, ZoneEm))   ' ab, ac, ad, ae
        s.AppendLine(String.Format("{0}  {1}  {2}", Flag23, Flag24, Flag25))    ' af, ag, ah

        ' Establish a file.
        Dim model_file = New IO.StreamWriter(New IO.FileStream(Filename, IO.FileMode.Create, IO.FileAccess.Write))

        ' These two lines precede the model data, so readers skip two lines first.
        model_file.WriteLine("This is an example of using file handling concepts in VB .NET.")
        model_file.WriteLine("This concept is interesting.")
        model_file.Write(s.ToString)

        model_file.Close()
        Return True
    End Function

    '----------------------------------------------------------------
    '
    '  Map2Config - Given a Map50 byte array, 
    '          sets all data.
    '
    '----------------------------------------------------------------

    Public Function Map2Config(ByVal Map50 As Byte()) As Boolean

        Dim AFamt As Integer ' control mode
        Dim OvsSpeed As Integer
        Dim AFscale As Single
        Dim i As Integer
        Dim k As Integer
        Dim EEPROM2, EEPROM3, EEPROM6, EEPROMb1 As Integer
        Dim ModlCode As Integer
        Dim Adjust34(18) As Single
        Dim Calib1(4) As Single
        Dim Map23(64, 2) As Byte
        Dim Temp4 As Integer
        Dim Temp5 As Integer
        Dim Temp13 As Integer
        Dim Temp14 As Integer
        Dim Temp15 As Integer
        Dim Temp16 As Integer
        Dim Temp17 As Integer
        Dim Temp18 As Integer

        ' Set Flags
        CnvArry23(Map50, Map23)
        ' The low seven bits of the model byte select the motor size, and unknown codes use the
        ' largest.
        ModlCode = Map23(61, 0) And &H7F
        Select Case ModlCode
            Case 2
                MaxAF = 1000
                MaxTq = 17
                Hpwr = 0.2
            Case 3
                MaxAF = 1200
                MaxTq = 28
                Hpwr = 0.33
            Case 4
                MaxAF = 1400
                MaxTq = 42
                Hpwr = 0.5
            Case 5
                MaxAF = 2000
                MaxTq = 60
                Hpwr = 0.75
            Case 6
                MaxAF = 2400
                MaxTq = 80
                Hpwr = 1.0
            Case Else
                MaxAF = 2400
                MaxTq = 80
                Hpwr = 1.0
        End Select
        ActualRev = Map23(37, 1)
        ConstAF = 0
        ConstTq = 0
        ConstSpd = 0
        ZoneCool = 8
        ZoneHp = 8
        ZoneEm = 8
        ZoneHeat = 8

        Temp4 = (Map23(2, 0) And &H60) / 32 : Flag2 = (Map23(2, 1) And &H80) / 128
        ' And binds tighter than Or, so bit 6 of Map23(2, 1) lands in bit 0 and Temp4 supplies bit
        ' 1. Flag9 can be 0–3.
        Flag9 = ((Map23(2, 1) And &H40) / 64) Or Temp4 And &H2      ' proportional control
        AFamt = Temp4 And &H1 : MScale(1) = (Map23(9, 1) Or &HF) / 255 : Floor = Map23(9, 1) And &HF
        ' Each nibble holds a zone minus one, so zones range 1–16.
        Fac1 = Map23(5, 0) : Fac2 = Map23(5, 1) : ZoneCool = (Fac1 And &HF0) / 16 + 1
        ZoneHp = (Fac1 And &HF) + 1 : ZoneEm = (Fac2 And &HF0) / 16 + 1 : ZoneHeat = (Fac2 And &HF) + 1
        ' A single-line If nests its Else. Bit 0 of Map23(11, 0) clear gives 2; otherwise bit 0 of
        ' Map23(2, 1) gives 1 or 0.
        If (Map23(11, 0) And &H1) = 0 Then Flag12 = 2 Else If (Map23(2, 1) And &H1) = 1 Then Flag12 = 1 Else Flag12 = 0
        Flag20 = (Map23(18, 1) And &H20) / 32
        Flag21 = (Map23(18, 1) And &H10) / 16
        ' Inverted: bit 3 clear gives 1, set gives 0.
        Flag22 = ((Map23(18, 1) And &H8) / 8 + 1) Mod 2
        Flag23 = ((Map23(2, 1) And &H80) / 128) 'Air filter pressure response setting
        Flag24 = (Map23(18, 1) And &H4) / 4 : Flag25 = (Map23(4, 0) And &H80) / 128

        Select Case AFamt
            Case 2
                ConstSpd = 1 : AFscale = 0.1719 : Flag345 = 3
            Case 1 'CONST AIR DEFINED AS % + CFM ALIGNMENT
                ConstAF = 1 : AFscale = 255 / MaxAF : Flag345 = 4
            Case 0
                ' Maps full scale to 255 counts. Example: MaxTq 17 gives 15 counts per unit.
                ConstTq = 1 : AFscale = 255 / MaxTq : Flag345 = 5
            Case Else
                AFscale = 1
        End Select
        Flag1 = (Map23(2, 0) And &H80) / 128
        Flag18 = (Map23(2, 0) And &H10) / 16    ' Speed control type = 0(improved), 1(conventional)
        Flag17 = (Map23(2, 0) And &H2) / 2
        Flag6 = Map23(2, 0) And &H1
        Flag10 = (Map23(2, 1) And &H20) / 32    ' high altitude
        Flag11 = (Map23(2, 1) And &H10) / 16    ' boosted discharge
        Temp13 = (Map23(2, 1) And &H8) / 8 : Temp14 = (Map23(2, 1) And &H4) / 4 : Temp15 = (Map23(2, 1) And &H2) / 2
        Flag8 = Map23(3, 0) And &H1   ' Heat Pump loop 'closed'
        Temp16 = Map23(3, 0) And &HF0 : Temp17 = Map23(3, 1)
        Flag16 = (Map23(4, 0) And &H40) / 64    ' OverSize Correction
        Temp5 = Map23(6, 0)
        EEPROM6 = Map23(6, 1) : EEPROMb1 = Map23(7, 0)
        OvsSpeed = (Map23(8, 0) And &H3C) / 4 : OvsClev = Int(Map23(8, 1) / 22 * 256)
        MScale(4) = Int((Map23(9, 0)) / 128)
        MScale(2) = Int(Map23(10, 0) / 128)
        MScale(3) = Int(Map23(10, 1) / 128)
        MScale(5) = (Map23(11, 0)) / 128
        MScale(6) = Int((Map23(11, 1)) / 128)
        Adjust34(4) = (Map23(12, 0) And &HC0) / 64
        Adjust34(7) = (Map23(12, 0) And &H30) / &H10
        Adjust34(6) = (Map23(12, 0) And &HC) / 4
        Adjust34(9) = (Map23(12, 0) And &H3)
        Adjust34(10) = (Map23(12, 1) And &HC0) / 64
        Adjust34(13) = (Map23(12, 1) And &H30) / &H10
        Adjust34(12) = (Map23(12, 1) And &HC) / 4
        Adjust34(15) = (Map23(12, 1) And &H3)
        Adjust34(1) = (Map23(13, 0) And &HC0) / 64
        Adjust34(16) = (Map23(13, 0) And &H30) / &H10
        Adjust34(3) = (Map23(13, 0) And &HC) / 4
        Adjust34(18) = (Map23(13, 0) And &H3)
        Flag19 = Int((Map23(14, 0) And &H80) / &H80)
        ' A zero byte is treated as 1 so the division below is never by zero.
        Temp18 = Map23(14, 1) : If Temp18 = 0 Then Temp18 = 1
        ' Example: byte 50 with MaxAF 1000 (AFscale 0.255) gives Int(2560 / 12.75) = 200.
        ' WriteModelFile inverts this.
        AuxCal = Int(2560 / (Temp18 * AFscale))
        Calib1(2) = Int((Map23(18, 0) And &HC0) / 64) : Calib1(3) = Int((Map23(18, 0) And &H30) / 16)
        Calib1(1) = Int((Map23(18, 0) And &HE) / 4)
        Calib1(4) = Map23(18, 0) And &H3
        MinSpd = ((Map23(18, 1) And &H3) * 4) + Int((Map23(18, 1) And &HC0) / 64)

        If Temp13 = 1 Then Flag13 = 0 Else Flag13 = 1
        If Temp14 = 1 Then Flag14 = 0 Else Flag14 = 1
        If Temp15 = 1 Then Flag15 = 0 Else Flag15 = 1

        '============================================================================
        Calib(3) = System.Convert.ToSingle(1 / Math.Exp((Temp17 / 16 + Temp16 / 4096) * 2 * Math.Log(2)))
        Calib(1) = Temp5 / 255 + 1
        ' Ranges 0–2. EEPROM6 is reused later for Map23(62, 1), so this must come first.
        Calib(4) = (EEPROM6 * 2) / 255
        Calib(2) = EEPROMb1 / 255
        Flag2021 = Flag20 * 32 + Flag21 * 16              ' Serial EEPROM

        ' Set Parameters for
        ' Flag821   AF Amount         Flag8        Flag21
        '0 flag analagous  0=variable, 1=fixed       0         0
        '1 flag analagous  1=variable, 1=fixed       1         0
        '2 flag analagous  1=variable, 1=fixed       1         1
        '3 flag analagous  0=variable, 1=fixed       0         1

        Select Case ActualRev
            ' Revision 0 ignores Flag21, revisions 1–2 give 3 only when Flag8 is 0, and later
            ' revisions keep all four combinations.
            Case 0
                If Flag8 = 0 And Flag21 = 0 Then Flag821 = 0
                If Flag8 = 1 And Flag21 = 0 Then Flag821 = 1
                If Flag8 = 0 And Flag21 = 1 Then Flag821 = 0
                If Flag8 = 1 And Flag21 = 1 Then Flag821 = 1
            Case 1, 2
                If Flag8 = 0 And Flag21 = 0 Then Flag821 = 0
                If Flag8 = 1 And Flag21 = 0 Then Flag821 = 1
                If Flag8 = 0 And Flag21 = 1 Then Flag821 = 3
                If Flag8 = 1 And Flag21 = 1 Then Flag821 = 1
            Case Is > 2
                If Flag8 = 0 And Flag21 = 0 Then Flag821 = 0
                If Flag8 = 1 And Flag21 = 0 Then Flag821 = 1
                If Flag8 = 0 And Flag21 = 1 Then Flag821 = 3
                If Flag8 = 1 And Flag21 = 1 Then Flag821 = 2
        End Select

        ' Two-bit codes become 0, 0.1, 0.125 or 0.15. Indexes 1, 4 … 16 become raise factors, 3, 6
        ' … 18 lower factors, and all others 1. Example: code 2 gives 1.125 at index 4 and 0.875
        ' at index 3.
        For k = 0 To 18
            Select Case Adjust34(k)
                Case 3 : Adjust(k) = 0.15
                Case 2 : Adjust(k) = 0.125
                Case 1 : Adjust(k) = 0.1
                Case 0 : Adjust(k) = 0.0
            End Select

            Select Case k
                Case 1, 4, 7, 10, 13, 16
                    Adjust(k) = 1 + Adjust(k)
                Case 3, 6, 9, 12, 15, 18
                    Adjust(k) = 1 - Adjust(k)
                Case Else
                    Adjust(k) = 1
            End Select
        Next

        OvsCslope = OvsSpeed
        ' This inverts the re-encoding in CnvArry23. Codes 3, 5 and 7 leave Flag7 at its previous
        ' value.
        Select Case Int((Map23(3, 0) And &HE) / 2)
            Case 0
                Flag7 = 0
            Case 1
                Flag7 = 3
            Case 2
                Flag7 = 1
            Case 4
                Flag7 = 4
            Case 6
                Flag7 = 2
        End Select

        ' Two-bit codes 0–3 become slew times 0, 15, 30 and 60.
        For k = 1 To 4
            Select Case Calib1(k)
                Case 3 : SlewT(k) = 60
                Case 2 : SlewT(k) = 30
                Case 1 : SlewT(k) = 15
                Case 0 : SlewT(k) = 0
            End Select
        Next

        ' LOAD THE PUMP MAP
        k = 1
        ' Rows 20–34 fill Mcfm in groups of four: (i+1, 0) → 1–4, (i+2, 0) → 5–8, (i, 1) → 9–12,
        ' (i+1, 1) → 13–16 and (i, 0) → 17–20. Dividing by AFscale turns counts into units, so
        ' byte 150 with AFscale 15 gives 10. Where Flag24 is set, some groups divide by 128
        ' instead.
        For i = 20 To 32 Step 4
            Mcfm(k + 16) = Map23(i, 0) / AFscale
            Mcfm(k + 8) = Map23(i, 1) / AFscale
            If Flag24 = 0 Then Mcfm(k) = Map23(i + 1, 0) / AFscale Else Mcfm(k) = Map23(i + 1, 0) / 128
            Mcfm(k + 12) = Map23(i + 1, 1) / AFscale
            If ActualRev < 6 Or Flag24 = 0 Then Mcfm(k + 4) = Map23(i + 2, 0) / AFscale Else Mcfm(k + 4) = Map23(i + 2, 0) / 128
            k = k + 1
        Next

        EEPROM2 = Map23(63, 1) : EEPROM3 = Map23(63, 0) : EEPROM6 = Map23(62, 1)
        Hex_to_Base_36(Map23(62, 0), EEPROM6, EEPROM3, EEPROM2)

        Suffix = ".GEM"


        Map2Config = True
    End Function

End Module
