''' <summary>
''' Reads a line-oriented configuration file into private fields, then checks and packs those fields
''' into masked byte writes, and also builds a fixed metadata header line. LoadFile23 must run
''' first. It parses required lines in a fixed order with StringSplit, fills defaults for optional
''' trailing lines, and derives combined flags. Cnfg2ByteStream23 then range-checks the loaded
''' values, scales them into bytes and bit fields, queues them as ModStruct entries, and writes them
''' out as hex text. HeaderLine and the read-only properties expose the loaded header text, labels,
''' horsepower and customer letters; the other header fields are constants.
''' </summary>
Public Class ECM_2P3_DISTRIBUTOR
    ''' <summary>
    ''' These separators are shared by HeaderLine and the stream output: "|" goes between fields or
    ''' stream entries, "," between items inside one field, and ";" before each item's error code.
    ''' </summary>
    Const m_DelimCharMain As Char = CType("|", Char)
    Const m_DelimCharSet As Char = CType(",", Char)
    Const m_DelimCharErrorCode As Char = CType(";", Char)

    ''' <summary>
    ''' Assigned before any line is parsed, so it is non-empty after any call to LoadFile23,
    ''' including one that returned False. Cnfg2ByteStream23 only tests that it is set.
    ''' </summary>
    Private m_sFile As String = ""
    Private m_sModel As String
    Private m_sPart As String
    Private m_sDescribe As String
    Private m_sDesigner As String
    Private m_sDesignDate As String
    Private m_sGENum As String
    Private m_dblMasterCal As Double
    Private m_dblKspeed As Double
    Private m_dblHpwr As Double
    Private m_wMaxTq As Integer
    ''' <summary>
    ''' Airflow table used 1-based. Slots 1 to 20 are filled from five file lines of four values
    ''' each, and element 0 is never read. Cnfg2ByteStream23 scales each slot into one byte.
    ''' </summary>
    Private m_dblMcfm(20) As Double
    Private m_wFlag1 As Integer
    Private m_wFlag2 As Integer
    Private m_wConstSpd As Integer
    Private m_wConstAF As Integer
    Private m_wConstTq As Integer
    Private m_wFlag6 As Integer
    Private m_wFlag7 As Integer
    Private m_wFlag8 As Integer
    Private m_wFlag9 As Integer
    Private m_wFlag10 As Integer
    Private m_wFlag11 As Integer
    Private m_wFlag12 As Integer
    Private m_wFlag13 As Integer
    Private m_wFlag14 As Integer
    Private m_wFlag15 As Integer
    Private m_wFlag16 As Integer
    Private m_wFlag17 As Integer
    Private m_wFlag18 As Integer
    Private m_wFlag19 As Integer
    Private m_wFlag20 As Integer
    Private m_wFlag21 As Integer
    Private m_wFlag22 As Integer
    Private m_wFlag23 As Integer
    Private m_wFlag24 As Integer
    Private m_wFlag25 As Integer
    ''' <summary>
    ''' Set to 4 for constant airflow or 5 for constant torque by LoadFile23. When both modes are
    ''' set, torque wins because it is assigned second.
    ''' </summary>
    Private m_wFlag345 As Integer
    ''' <summary>
    ''' Combined code chosen from Flag8 and Flag21 according to the micro revision, at the end of
    ''' LoadFile23.
    ''' </summary>
    Private m_wFlag821 As Integer
    ''' <summary>
    ''' Raw value from the min-speed line. Only 0, 16, 32 or 48 survive, and its bits 5 and 4 become
    ''' m_wFlag20 and m_wFlag21.
    ''' </summary>
    Private m_wFlag2021 As Integer
    Private m_wOvsClev As Integer
    Private m_wOvsCslope As Integer
    Private m_wMinSpd As Integer
    Private m_wMicroRev As Integer
    ''' <summary>
    ''' Multipliers 1 to 6, packed in 1/128 steps by Cnfg2ByteStream23. That method first clamps
    ''' each one to 1.992 so the scaled value (at most 254) fits in a byte.
    ''' </summary>
    Private m_dblMult(6) As Double
    ''' <summary>
    ''' Eighteen adjustment factors, 1-based, each mapped to a 2-bit phase-delay step during
    ''' conversion.
    ''' </summary>
    Private m_dblAdjust(18) As Double
    ''' <summary>
    ''' Run times for six entries, 1-based. Each length and time must lie in 0 to 15 so that a pair
    ''' packs into one byte as length*16+time.
    ''' </summary>
    Private m_wPreRunT(6) As Integer
    Private m_wPreRunL(6) As Integer
    Private m_wShRunT(6) As Integer
    Private m_wShRunL(6) As Integer
    Private m_wOffDeT(6) As Integer
    Private m_wOffDeL(6) As Integer
    ''' <summary>
    ''' Slew times 1 to 4. Conversion accepts only 0, 15, 30 or 60.
    ''' </summary>
    Private m_wSlewT(4) As Integer
    Private m_dblCalib(4) As Double
    Private m_wAuxCal As Integer
    Private m_wMaxAF As Integer
    Private m_sLbl2Prt(4) As String
    Private m_sDistLbl2Prt(4) As String
    Private m_sMenu As String
    Private m_sMenuText As String
    Private m_sPlantCode As String
    ''' <summary>
    ''' Two customer letters taken from the file extension; element 2 is never assigned.
    ''' </summary>
    Private m_sCustLtrs(2) As String
    Private m_wFloor As Integer
    ''' <summary>
    ''' Zone factors, each packed as a nibble holding the value minus one, so 1 to 16 fit. All four
    ''' default to 8 when the file lacks them.
    ''' </summary>
    Private m_wZoneCool As Integer
    Private m_wZoneHeat As Integer
    Private m_wZoneHp As Integer
    Private m_wZoneEm As Integer


    ''' <summary>
    ''' One masked byte write. Offset is a word offset and HiLo picks the byte within it, so the
    ''' byte address is Offset*2+HiLo. Mask and Value are written out as they are. Because this is a
    ''' Structure, each asFram.Add(x) boxes a copy, so a single x can be refilled and added again.
    ''' </summary>
    Private Structure ModStruct
        Dim Offset As Integer
        Dim HiLo As Integer
        Dim Mask As Integer
        Dim Value As Integer
    End Structure

    ''' <summary>
    ''' Parses the file line by line in a fixed order. The header text, Kspeed, horsepower, airflow,
    ''' flags, limits, multipliers, adjustments, six run-time lines, slews and calibration are
    ''' required. Every later line is optional and tested with Peek. Any read or parse error is
    ''' caught: its message goes into sErrMsg and False is returned, while fields set before the
    ''' failure keep their new values. On success sErrMsg is left as passed.
    ''' </summary>
    Public Function LoadFile23(ByVal sFile As String, ByRef sErrMsg As String) As Boolean

        Dim fin As System.IO.StreamReader = Nothing
        Dim sLine As String = ""
        Dim sVals() As String
        Dim nx As Integer

        Try
            ' Assigning the function name sets the default result; only the Catch replaces it with
            ' False.
            LoadFile23 = True
            m_sFile = sFile

            ' Takes the two characters after the last dot, uppercased: for "X.ab3" they are "A"
            ' and "B". With no dot, LastIndexOf gives -1, so the first two characters of the path
            ' are used. An extension shorter than two characters makes Substring throw, ending the
            ' load in the Catch.
            m_sCustLtrs(0) = sFile.Substring(sFile.LastIndexOf(".") + 1, 1).ToUpper
            m_sCustLtrs(1) = sFile.Substring(sFile.LastIndexOf(".") + 2, 1).ToUpper

            ' Opened only after the letters are taken, so a Substring failure leaves fin as
            ' Nothing and the Finally block skips closing it.
            fin = System.IO.File.OpenText(sFile)

            ' Header message
            m_sModel = fin.ReadLine()
            m_sPart = fin.ReadLine()
            m_sDescribe = fin.ReadLine()
            m_sDesigner = fin.ReadLine()

            m_sDesignDate = fin.ReadLine()
            ' Len of Nothing is 0, so a missing or short date line is replaced by today's date
            ' formatted as month, day and four-digit year joined by dashes.
            If Len(m_sDesignDate) < 10 Then m_sDesignDate = Format(Date.Today, "MM-dd-yyyy")

            m_sGENum = fin.ReadLine()
            ' A file whose name ends in GEM, in any letter case, gets the fixed non-production
            ' text instead of the line just read.
            If UCase(Right(sFile, 3)) = "GEM" Then m_sGENum = "NON PRODUCTION MODEL"

            ' Get Master Cal & Kspeed
            sLine = fin.ReadLine()
            ' The line needs at least two space-separated numbers. A missing second value throws
            ' IndexOutOfRangeException and fails the load.
            sVals = StringSplit(sLine)
            m_dblMasterCal = Double.Parse(sVals(0))
            m_dblKspeed = Double.Parse(sVals(1))
            ' Set default value due to user stops complaining
            m_dblMasterCal = 1
            ' Get Horse power
            sLine = fin.ReadLine()
            m_dblHpwr = Double.Parse(sLine)
            ' Select Case on a Double matches exact values only. Any other horsepower leaves
            ' m_wMaxTq at its previous value, which is 0 on a new instance. The same five values
            ' choose the default m_wMaxAF and the CtrlType header digit.
            Select Case m_dblHpwr
                Case 0.2
                    m_wMaxTq = 18
                Case 0.33
                    m_wMaxTq = 28
                Case 0.5
                    m_wMaxTq = 42

                Case 0.75
                    m_wMaxTq = 66
                Case 1.0
                    m_wMaxTq = 80
            End Select

            ' for KEM size 6 / ULP size 4 we needed
            ' 16 entries in our m_dblMcfm array

            sLine = fin.ReadLine()
            sVals = StringSplit(sLine)
            ' Each airflow line must carry at least four values; any extra values are ignored.
            m_dblMcfm(1) = Double.Parse(sVals(0))
            m_dblMcfm(2) = Double.Parse(sVals(1))
            m_dblMcfm(3) = Double.Parse(sVals(2))
            m_dblMcfm(4) = Double.Parse(sVals(3))
            sLine = fin.ReadLine()
            sVals = StringSplit(sLine)
            m_dblMcfm(5) = Double.Parse(sVals(0))
            m_dblMcfm(6) = Double.Parse(sVals(1))
            m_dblMcfm(7) = Double.Parse(sVals(2))
            m_dblMcfm(8) = Double.Parse(sVals(3))

            ' Get other head percentage flag
            sLine = fin.ReadLine()
            sVals = StringSplit(sLine)
            m_dblMcfm(9) = Double.Parse(sVals(0))
            m_dblMcfm(10) = Double.Parse(sVals(1))
            m_dblMcfm(11) = Double.Parse(sVals(2))
            m_dblMcfm(12) = Double.Parse(sVals(3))

            sLine = fin.ReadLine()
            sVals = StringSplit(sLine)
            m_dblMcfm(13) = Double.Parse(sVals(0))
            m_dblMcfm(14) = Double.Parse(sVals(1))
            m_dblMcfm(15) = Double.Parse(sVals(2))
            m_dblMcfm(16) = Double.Parse(sVals(3))

            ' HEATING and COOLING ON/OFF multipliers
            sLine = fin.ReadLine()
            sVals = StringSplit(sLine)
            m_dblMcfm(17) = Double.Parse(sVals(0))
            m_dblMcfm(18) = Double.Parse(sVals(1))
            m_dblMcfm(19) = Double.Parse(sVals(2))
            m_dblMcfm(20) = Double.Parse(sVals(3))

            ' Get Flag1, Flag2
            sLine = fin.ReadLine()
            sVals = StringSplit(sLine)
            m_wFlag1 = Integer.Parse(sVals(0))
            m_wFlag2 = Integer.Parse(sVals(1))
            m_wConstSpd = Integer.Parse(sVals(2))
            m_wConstAF = Integer.Parse(sVals(3))
            m_wConstTq = Integer.Parse(sVals(4))
            m_wFlag6 = Integer.Parse(sVals(5))

            ' A constant-speed value of 1 is turned into constant torque, so the speed branch in
            ' Cnfg2ByteStream23 is not reached from a file holding 1. A file that sets both
            ' constant speed and constant airflow ends up with two modes set, which the conversion
            ' rejects.
            If m_wConstSpd = 1 Then
                m_wConstSpd = 0
                m_wConstTq = 1
            End If

            ' m_wFlag345 is left unchanged when neither flag is 1. With both set, the torque line
            ' runs last and gives 5.
            If m_wConstAF = 1 Then m_wFlag345 = 4
            If m_wConstTq = 1 Then m_wFlag345 = 5

            ' Get Flag7, Flag8, Flag9, Flag10, Flag11, Flag12
            sLine = fin.ReadLine()
            sVals = StringSplit(sLine)
            m_wFlag7 = Integer.Parse(sVals(0))
            m_wFlag8 = Integer.Parse(sVals(1))
            m_wFlag9 = Integer.Parse(sVals(2))
            m_wFlag10 = Integer.Parse(sVals(3))
            m_wFlag11 = Integer.Parse(sVals(4))
            m_wFlag12 = Integer.Parse(sVals(5))

            ' Get Flag 13 thru 19
            sLine = fin.ReadLine()
            sVals = StringSplit(sLine)
            m_wFlag13 = Integer.Parse(sVals(0))
            m_wFlag14 = Integer.Parse(sVals(1))
            m_wFlag15 = Integer.Parse(sVals(2))
            m_wFlag16 = Integer.Parse(sVals(3))
            m_wFlag17 = Integer.Parse(sVals(4))
            m_wFlag18 = Integer.Parse(sVals(5))
            m_wFlag19 = Integer.Parse(sVals(6))

            ' Get ovschoke turn flag
            sLine = fin.ReadLine()
            sVals = StringSplit(sLine)
            m_wOvsClev = Integer.Parse(sVals(0))
            m_wOvsCslope = Integer.Parse(sVals(1))
            ' Clamps the slope into 1 to 14 (20 becomes 14, 0 becomes 1), below the limit of 15
            ' checked later. The level is capped at 2000 so that level*22/256, at most 171, fits
            ' one byte. Negative values pass through unchanged.
            If m_wOvsCslope > 15 Then m_wOvsCslope = 14
            If m_wOvsCslope = 0 Then m_wOvsCslope = 1
            If m_wOvsClev > 2000 Then m_wOvsClev = 2000

            ' Get min speed, flag20
            sLine = fin.ReadLine()
            sVals = StringSplit(sLine)
            m_wMinSpd = Integer.Parse(sVals(0))
            m_wFlag2021 = Integer.Parse(sVals(1))
            ' A minimum speed above 15 falls back to 7. It must fit four bits, which are split
            ' across two fields of one byte during conversion.
            If m_wMinSpd > 15 Then m_wMinSpd = 7

            ' Only 16, 32 and 48 are kept; any other value becomes 0. Bit 32 sets Flag20 and bit
            ' 16 sets Flag21, so 48 sets both. Any nonzero value sets micro revision 1 until an
            ' optional later line replaces it.
            If (m_wFlag2021 <> 16) And (m_wFlag2021 <> 32) And (m_wFlag2021 <> 48) Then m_wFlag2021 = 0
            If (m_wFlag2021 And 32) <> 0 Then m_wFlag20 = 1 Else m_wFlag20 = 0
            If (m_wFlag2021 And 16) <> 0 Then m_wFlag21 = 1 Else m_wFlag21 = 0
            If m_wFlag2021 > 0 Then m_wMicroRev = 1 Else m_wMicroRev = 0

            ' Get multipliers
            sLine = fin.ReadLine()
            sVals = StringSplit(sLine)
            m_dblMult(1) = Double.Parse(sVals(0))
            m_dblMult(2) = Double.Parse(sVals(1))
            m_dblMult(3) = Double.Parse(sVals(2))
            m_dblMult(4) = Double.Parse(sVals(3))
            m_dblMult(5) = Double.Parse(sVals(4))
            m_dblMult(6) = Double.Parse(sVals(5))

            ' Get adjusts
            sLine = fin.ReadLine()
            ' Each adjust line supplies every third factor: this line fills 1, 4, 7, 10, 13 and
            ' 16, the next fills 3, 6, 9, 12, 15 and 18, and the positions between are fixed at 1.
            sVals = StringSplit(sLine)
            ' 1BF
            m_dblAdjust(1) = Double.Parse(sVals(0))
            m_dblAdjust(4) = Double.Parse(sVals(1))
            m_dblAdjust(7) = Double.Parse(sVals(2))
            m_dblAdjust(10) = Double.Parse(sVals(3))
            m_dblAdjust(13) = Double.Parse(sVals(4))
            m_dblAdjust(16) = Double.Parse(sVals(5))

            m_dblAdjust(2) = 1
            m_dblAdjust(5) = 1
            m_dblAdjust(8) = 1
            m_dblAdjust(11) = 1
            m_dblAdjust(14) = 1
            m_dblAdjust(17) = 1

            ' 23
            sLine = fin.ReadLine()
            sVals = StringSplit(sLine)
            m_dblAdjust(3) = Double.Parse(sVals(0))
            m_dblAdjust(6) = Double.Parse(sVals(1))
            m_dblAdjust(9) = Double.Parse(sVals(2))
            m_dblAdjust(12) = Double.Parse(sVals(3))
            m_dblAdjust(15) = Double.Parse(sVals(4))
            m_dblAdjust(18) = Double.Parse(sVals(5))

            ' Exact matches of 1.12 and 0.88 become 1.125 and 0.875. Both still fall in the step-2
            ' ranges of the phase-delay mapping, 1.112 to 1.137 and 0.8625 to 0.8875.
            For nx = 1 To 18
                If m_dblAdjust(nx) = 1.12 Then
                    m_dblAdjust(nx) = 1.125
                End If
                If m_dblAdjust(nx) = 0.88 Then
                    m_dblAdjust(nx) = 0.875
                End If
            Next

            ' Six required lines, one per run entry, each with six values in the order PreRunT,
            ' PreRunL, ShRunT, ShRunL, OffDeT, OffDeL.
            For nx = 1 To 6
                ' Get run on times
                ' run off times
                sLine = fin.ReadLine()
                sVals = StringSplit(sLine)
                m_wPreRunT(nx) = Integer.Parse(sVals(0))
                m_wPreRunL(nx) = Integer.Parse(sVals(1))
                m_wShRunT(nx) = Integer.Parse(sVals(2))
                m_wShRunL(nx) = Integer.Parse(sVals(3))
                m_wOffDeT(nx) = Integer.Parse(sVals(4))
                m_wOffDeL(nx) = Integer.Parse(sVals(5))
            Next

            ' Get Slew times
            sLine = fin.ReadLine()
            sVals = StringSplit(sLine)
            m_wSlewT(1) = Integer.Parse(sVals(0))
            m_wSlewT(2) = Integer.Parse(sVals(1))
            m_wSlewT(3) = Integer.Parse(sVals(2))
            m_wSlewT(4) = Integer.Parse(sVals(3))

            ' Get Calibration values
            sLine = fin.ReadLine()
            sVals = StringSplit(sLine)
            m_dblCalib(1) = Double.Parse(sVals(0))
            m_dblCalib(2) = Double.Parse(sVals(1))
            m_dblCalib(3) = Double.Parse(sVals(2))
            m_dblCalib(4) = Double.Parse(sVals(3))

            ' The fifth value on the calibration line is the auxiliary calibration, later used as
            ' a divisor when computing Calwm1.
            m_wAuxCal = Integer.Parse(sVals(4))

            ' Caps calibration 4 at 1.08, the top of the range the conversion accepts.
            If m_dblCalib(4) > 1.08 Then m_dblCalib(4) = 1.08


            ' From here on each line is optional and positional. Peek returns -1 at end of stream,
            ' and once a line is missing every later field takes its default. Without a max
            ' airflow line the value is chosen from horsepower, for example 0.5 gives 1400.
            If fin.Peek >= 0 Then
                ' Get max airflow
                sLine = fin.ReadLine()
                m_wMaxAF = Integer.Parse(sLine)
            Else
                If m_dblHpwr = 0.2 Then m_wMaxAF = 1000
                If m_dblHpwr = 0.33 Then m_wMaxAF = 1200
                If m_dblHpwr = 0.5 Then m_wMaxAF = 1400
                If m_dblHpwr = 0.75 Then m_wMaxAF = 2200
                If m_dblHpwr = 1.0 Then m_wMaxAF = 2400
            End If

            ' Just read it in and throw away so that we stay synced with header
            If fin.Peek >= 0 Then
                sLine = fin.ReadLine()

            End If

            ' If the first label line is present, all four are read. ReadLine returns Nothing at
            ' end of stream, so a file that ends inside this block leaves the later labels as
            ' Nothing.
            If fin.Peek >= 0 Then
                ' Get label called to print
                For nx = 1 To 4
                    m_sLbl2Prt(nx) = fin.ReadLine()
                Next
            Else
                For nx = 1 To 4
                    m_sLbl2Prt(nx) = ""
                Next
            End If

            If fin.Peek >= 0 Then
                ' Get Menu number to print
                m_sMenu = fin.ReadLine()
            Else
                m_sMenu = ""
            End If

            If fin.Peek >= 0 Then
                ' Get Menu text to print
                m_sMenuText = fin.ReadLine()
            Else

                m_sMenuText = ""
            End If

            If fin.Peek >= 0 Then
                ' Get plant code
                m_sPlantCode = fin.ReadLine()
            Else
                ' Default plant code used when the file has no such line.
                m_sPlantCode = "A"
            End If

            ' The micro revision in the file supersedes the value computed above
            If fin.Peek >= 0 Then m_wMicroRev = Integer.Parse(fin.ReadLine())

            ' Get Variable heat flag
            If fin.Peek >= 0 Then
                ' Conversion turns this flag into the normal bit by (value+1) Mod 2, so 0 gives 1
                ' and 1 gives 0, from micro revision 2 upward.
                m_wFlag22 = Integer.Parse(fin.ReadLine())


            Else
                ' Default value
                m_wFlag22 = 0
            End If

            ' Get Floor humidity flag
            If fin.Peek >= 0 Then
                ' Becomes the low nibble of word 9's high byte, from micro revision 2 upward.
                m_wFloor = Integer.Parse(fin.ReadLine())
            Else
                ' Default value
                m_wFloor = 0
            End If

            ' Get zone factors
            If fin.Peek >= 0 Then
                ' Needs four values in the order ZoneCool, ZoneHeat, ZoneHp, ZoneEm. The defaults
                ' of 8 pack to 0x77 (119) for both zone bytes.
                sLine = fin.ReadLine()
                sVals = StringSplit(sLine)
                m_wZoneCool = Integer.Parse(sVals(0))
                m_wZoneHeat = Integer.Parse(sVals(1))
                m_wZoneHp = Integer.Parse(sVals(2))
                m_wZoneEm = Integer.Parse(sVals(3))
            Else
                ' Default values
                m_wZoneCool = 8
                m_wZoneHeat = 8
                m_wZoneHp = 8
                m_wZoneEm = 8
            End If

            ' New Flag Flag 23, Flag 24, Flag 25
            m_wFlag23 = 0
            m_wFlag24 = 0
            m_wFlag25 = 0
            ' The flag line may carry one to three values. StringSplit always returns at least one
            ' element, so UBound is at least 0, and absent positions keep the 0 set above.
            If fin.Peek >= 0 Then
                sLine = fin.ReadLine()
                sVals = StringSplit(sLine)
                If UBound(sVals) >= 0 Then
                    m_wFlag23 = Integer.Parse(sVals(0))
                End If
                If UBound(sVals) >= 1 Then
                    m_wFlag24 = Integer.Parse(sVals(1))
                End If
                ' WARNING: Flag 24 > 0 and wMicroRev < 60 imply an IQ 6 Drive with 4 KEN's
                If (m_wFlag24 = 1) And (m_wMicroRev < 60) Then
                    For nx = 5 To 8
                        m_dblMcfm(nx) = Double.Parse(CStr(m_dblMult(6)))
                    Next
                End If

                If UBound(sVals) >= 2 Then
                    m_wFlag25 = Integer.Parse(sVals(2))
                End If

            End If

            ' Get Distributor label to print
            If fin.Peek >= 0 Then
                ' Read in distributor label lines
                For nx = 1 To 4
                    ' Each distributor label line is checked on its own, so a block cut short is
                    ' padded with empty strings.
                    If fin.Peek >= 0 Then
                        m_sDistLbl2Prt(nx) = fin.ReadLine()
                    Else
                        m_sDistLbl2Prt(nx) = ""
                    End If
                Next
            Else
                ' If no distributor labels found, use the normal ULP label
                For nx = 1 To 4
                    m_sDistLbl2Prt(nx) = m_sLbl2Prt(nx)
                Next
            End If

            fin.Close()


            ' At micro revision 0 the code follows Flag8 alone. At revisions 1 and 2, Flag21 alone
            ' gives 3. Above 2, both flags together give 2. For example, revision 5 with Flag8 = 1
            ' and Flag21 = 1 gives 2. A Flag8 other than 0 or 1, or a negative revision, matches
            ' nothing and leaves the previous value.
            Select Case m_wMicroRev
                Case 0
                    If m_wFlag8 = 0 And m_wFlag21 = 0 Then m_wFlag821 = 0
                    If m_wFlag8 = 1 And m_wFlag21 = 0 Then m_wFlag821 = 1
                    If m_wFlag8 = 0 And m_wFlag21 = 1 Then m_wFlag821 = 0
                    If m_wFlag8 = 1 And m_wFlag21 = 1 Then m_wFlag821 = 1
                Case 1, 2
                    If m_wFlag8 = 0 And m_wFlag21 = 0 Then m_wFlag821 = 0
                    If m_wFlag8 = 1 And m_wFlag21 = 0 Then m_wFlag821 = 1
                    If m_wFlag8 = 0 And m_wFlag21 = 1 Then m_wFlag821 = 3
                    If m_wFlag8 = 1 And m_wFlag21 = 1 Then m_wFlag821 = 1
                Case Is > 2
                    If m_wFlag8 = 0 And m_wFlag21 = 0 Then m_wFlag821 = 0
                    If m_wFlag8 = 1 And m_wFlag21 = 0 Then m_wFlag821 = 1
                    If m_wFlag8 = 0 And m_wFlag21 = 1 Then m_wFlag821 = 3
                    If m_wFlag8 = 1 And m_wFlag21 = 1 Then m_wFlag821 = 2
            End Select

            ' Whatever the file held, a load that gets this far ends with Flag19 = 1 and Flag2 =
            ' 0.
            m_wFlag19 = 1
            m_wFlag2 = 0

        Catch ex As Exception
            sErrMsg = String.Format("Unable to import file {0}: {1}", sFile, ex.Message)
            LoadFile23 = False
        Finally
            If Not fin Is Nothing Then fin.Close()
        End Try
    End Function

    ''' <summary>
    ''' Validates the loaded fields, turns them into a list of masked byte writes, and serialises
    ''' the list into sStream23 as "HH:LL:MM:VV" entries joined by "|". Returns True only on
    ''' reaching the end. Each validation failure sets sErrMsg and exits with the default False, and
    ''' exceptions are caught into sErrMsg. The call changes loaded state: it clamps m_dblMult and
    ''' may reset m_dblCalib(3) and m_wFlag12. sErrMsg must be passed empty, because the run-time
    ''' and slew checks treat any text already there as an error.
    ''' </summary>
    Public Function Cnfg2ByteStream23(ByRef sStream23 As String, ByRef sErrMsg As String) As Boolean


        Dim nx As Integer
        Dim x As ModStruct
        Dim nKdH As Integer
        Dim nKdL As Integer
        Dim nAuxCool As Integer = -1
        Dim nAuxHeat As Integer = -1
        Dim nHiByte As Integer
        Dim nLoByte As Integer
        Dim nSlewRt(4) As Integer

        Try
            Dim asFram As New ArrayList

            ' PhaseDelay is 1-based; index 0 is not used.
            Dim PhaseDelay(18) As Integer

            If m_sFile = "" Then
                sErrMsg = "No file loaded."
                Exit Function
            End If

            Dim nFlag1 As Integer = -1
            Dim nFlag4 As Integer = -1
            Dim nFlag3 As Integer = -1
            Dim nFlag8 As Integer = -1
            Dim nPhaseDelay_1 As Integer = -1
            Dim nPhaseDelay_2 As Integer = -1
            Dim nPhaseDelay_3 As Integer = -1
            Dim nTempData As Single = -1
            Dim nCordance As Integer = -1
            Dim nFlag21 As Integer = -1
            Dim nCalwh1 As Integer = -1
            Dim nCalwh4 As Integer = -1
            Dim nCalwh2 As Integer = -1
            Dim nCutoffslope As Integer = -1
            Dim nPump As Integer = -1
            Dim nFloor As Integer = -1
            Dim nFlag18 As Integer = -1
            Dim nNormal As Integer = -1
            Dim nFlag20 As Integer = -1
            Dim nMultType As Integer

            Dim bitsPerUnit As Single

            Dim nCustLtrs_1 As Integer
            Dim nCustLtrs_2 As Integer


            ' nLoByte of 1 sets bit 7 on the first customer letter, and nHiByte of 0 leaves the
            ' second letter's bit 7 clear, after each code is cut to seven bits. So "A" (65)
            ' becomes 0xC1 and "B" stays 0x42. Word 0x26 gives byte addresses 0x4C and 0x4D.
            nHiByte = 0
            nLoByte = 1

            nCustLtrs_1 = AscW(m_sCustLtrs(0))
            nCustLtrs_2 = AscW(m_sCustLtrs(1))

            ' Customer letters
            x.Offset = &H26
            x.HiLo = 0
            x.Mask = &HFF
            x.Value = (nCustLtrs_1 And &H7F) Or (nLoByte * 128)
            asFram.Add(x)


            x.Offset = &H26
            x.HiLo = 1
            x.Mask = &HFF
            x.Value = (nCustLtrs_2 And &H7F) Or (nHiByte * 128)
            asFram.Add(x)


            ' Make sure one and only one of Const Speed, Const AF, Const Torque is set
            If (m_wConstSpd + m_wConstAF + m_wConstTq) <> 1 Then
                sErrMsg = " Reg flag error."
                Exit Function
            Else
                If m_wConstTq = 1 Then
                    nFlag4 = &H0
                    ' bitsPerUnit maps one unit onto bits so that the maximum reaches 255. At 0.5 HP,
                    ' 255/42 is about 6.07 per unit of torque. With max airflow 1400, it is about
                    ' 0.182 per unit.
                    bitsPerUnit = CType(255 / m_wMaxTq, Single)
                End If

                If m_wConstAF = 1 Then
                    nFlag4 = &H1
                    bitsPerUnit = 255 / m_wMaxAF
                End If

                If m_wConstSpd = 1 Then
                    nFlag4 = 0
                    bitsPerUnit = 0.1719 ' 0.1719 RPM/BIT
                End If
            End If

            ' Compute Kspeed Kd value (Kspeed integer)
            nKdH = Int(m_dblKspeed)

            ' Compute Kspeed Ki value (Kspeed mantissa)
            nKdL = CType((m_dblKspeed - nKdH) * 1000, Integer)

            ' Kspeed splits into its integer part and the thousandths of its fraction, and each
            ' must fit a byte. 2.125 gives 2 and 125, while 2.3 gives 300 and is rejected. CType
            ' rounds the thousandths to the nearest integer.
            If nKdH > 255 Or nKdH < 0 Then
                sErrMsg = " Bad Kspeed Kd. "
                Exit Function
            End If

            If nKdL > 255 Or nKdL < 0 Then
                sErrMsg = " Bad Kspeed Ki. "
                Exit Function
            End If

            ' Zone factors
            nAuxCool = (((m_wZoneCool - 1) * 16) + m_wZoneHp) - 1
            nAuxHeat = (((m_wZoneEm - 1) * 16) + m_wZoneHeat) - 1

            ' Each zone byte holds two factors minus one, one per nibble: cooling high and ZoneHp
            ' low, ZoneEm high and heating low. With all four at 8, 7*16+7 = 119. Only the upper
            ' bound is checked.
            If nAuxCool > 255 Or nAuxHeat > 255 Then
                sErrMsg = " Bad Zone Factor. "
                Exit Function
            End If

            ' Keeps multiplier*128 at most 254 (1.992*128 = 254.976, truncated to 254), whereas
            ' 2.0 would give 256. The clamp is written back to the field.
            For nx = 1 To 6
                If m_dblMult(nx) > 1.992 Then
                    m_dblMult(nx) = 1.992
                End If
            Next

            '11 - Calculate  Group 14
            nPump = ((Int(m_dblMult(1) * 128) And &HF0))
            ' The pump and floor nibbles start from multiplier 1 in 1/128 steps, but both revision
            ' branches below replace them.
            nFloor = ((Int(m_dblMult(1) * 128) And &HF))
            ' Rounds multiplier 1, capped at 1.0, to the nearest sixteenth, with a minimum of one
            ' sixteenth. The loop stops at the first count where value <= count/16 + 1/32. For 0.4
            ' the count reaches 6 (limit 0.40625), so nFloorT = 0.375 and nPump = Int(95.625) And
            ' 0xF0 = 0x50. For 1.0 the count stops at 16.
            Dim nFloorT As Single = CType(m_dblMult(1), Single)
            If m_dblMult(1) > 1.0 Then nFloorT = 1.0
            Dim nFCnt As Single = 1
            Do
                If nFloorT > (nFCnt / 16) + 0.03125 Then
                    nFCnt = nFCnt + 1
                Else
                    Exit Do
                End If
            Loop Until nFCnt > 16
            nFloorT = nFCnt / 16

            ' Bit 0 of multiplier 5 in 1/128 steps. The revision branches below overwrite it.
            nMultType = ((Int(m_dblMult(5) * 128) And &H1))

            '2 - Calculate  Group 13
            ' FLAG 19
            x.Offset = &H3D
            ' The bit at word 0x3D's high byte is written as 0, whatever m_wFlag19 holds.
            x.HiLo = 1
            x.Mask = &H80
            x.Value = 0 * &H80
            asFram.Add(x)

            Dim ns As String
            Dim i As Integer
            Dim nFact As Double
            ' nHeatNib is fixed at 12, so every later test on it resolves the same way: "> 2" and
            ' "> 6" hold, while "< 6" and "> 18" do not.
            Dim nHeatNib As Integer = 12
            Dim nByteLo, nByteHi As Integer

            ' Logic based on Rev Flag at 2f bit 4 and 5
            Select Case m_wMicroRev
                ' Revisions 0 and 1 use fixed values: zone bytes 119, floor 0, multiplier type 1,
                ' and nFlag1, nFlag3, nFlag20 and nFlag21 all 0. A negative revision falls through
                ' to Case Else and fails.
                Case 0, 1 'both byte same value default is 0
                    nFlag20 = 0
                    nFlag21 = 0
                    If nHeatNib > 2 Then
                        nFlag1 = 0
                        nNormal = 1
                        nFlag3 = 0
                        nAuxCool = 119
                        nAuxHeat = 119
                        nPump = (Int(nFloorT * 255) And &HF0)
                        nFloor = 0
                        nMultType = 1
                        If (m_dblHpwr = 0.5) Or (m_dblHpwr = 0.2) Then nFlag18 = 1 Else nFlag18 = 0
                    End If
                ' From revision 2, bit 1 of Flag9 gives nFlag1, Flag22 is inverted into nNormal,
                ' and Flag23 to Flag25 feed nFlag3, nFlag20 and nFlag21. A Flag12 of 2 selects
                ' multiplier type 0 and is cleared, so it packs as 0 in word 2. A second call on
                ' the same load therefore takes the Else branch.
                Case Is >= 2
                    If nHeatNib > 2 Then
                        nFlag1 = Int((m_wFlag9 And &H2) / 2)
                        If (m_dblHpwr = 0.5) Or (m_dblHpwr = 0.2) Then nFlag18 = 1 Else nFlag18 = 0
                        nNormal = (m_wFlag22 + 1) Mod 2
                        nPump = (Int(nFloorT * 255) And &HF0)
                        nFloor = m_wFloor
                        If m_wFlag12 = 2 Then
                            nMultType = 0
                            m_wFlag12 = 0
                        Else
                            nMultType = 1
                        End If
                        nFlag3 = m_wFlag23
                        nFlag20 = m_wFlag24
                        nFlag21 = m_wFlag25

                    End If

                    ' Revisions 2 to 60 with Flag24 = 1 are rejected here.
                    If (m_wMicroRev <= 60) Then
                        If (nHeatNib > 6) And (m_wFlag24 = 1) Then
                            sErrMsg = "Old Flag24 not supported - Not four Kem's"
                            Exit Function
                        End If
                    End If

                Case Else
                    sErrMsg = "Bad File Rev"
                    Exit Function
            End Select

            If nHeatNib > 18 Then
                sErrMsg = "Bad Rev number, "
                Exit Function
            End If

            '3 - Calculate  Group 13
            ' FLAG 8
            nFlag8 = (m_wFlag9 And &H1)


            ' A3 must lie between 2.34E-10 and 1, compared against Single conversions; when it is
            ' out of range it is reset but the call still fails. These limits keep the log formula
            ' within 16 bits. A3 = 1 gives 0, A3 = 0.25 gives log2(4)/2*4096 = 4096 (0x1000), and
            ' the lower limit gives about 65500.
            If m_dblCalib(3) < Convert.ToSingle(2.34E-10) Then
                m_dblCalib(3) = 2.34E-10
                sErrMsg = "Range error, A3."
                Exit Function
            End If

            If m_dblCalib(3) > Convert.ToSingle(1) Then
                m_dblCalib(3) = 1
                sErrMsg = "Range error, A3."
                Exit Function
            End If

            ' 4 - Calculate Group 3
            ' A3 = INTEGER((LOG10(1/M3)/LOG10(2)/2)*4096)
            nTempData = Int((Math.Log(1 / m_dblCalib(3)) / Math.Log(2) / 2) * 4096)

            ' A1 in 1 to 2 maps to 0 to 255 with rounding: 1.5 gives Int(127.5+0.5) = 128.
            If m_dblCalib(1) > Convert.ToSingle(2) Or m_dblCalib(1) < Convert.ToSingle(1) Then
                sErrMsg = "Range error, A1."
                Exit Function
            End If
            nCalwh1 = Int((m_dblCalib(1) - 1) * 255 + 0.5)

            ' A4 in 0 to 1.08 maps to 0 to 138 in half-scale steps: 1.0 gives Int(127.5+0.5) =
            ' 128.
            If m_dblCalib(4) > Convert.ToSingle(1.08) Or m_dblCalib(4) < Convert.ToSingle(0) Then
                sErrMsg = "Range error, A4."
                Exit Function
            End If
            nCalwh4 = Int((m_dblCalib(4) * 255 / 2) + 0.5)

            ' A2 in 0 to 1 maps to 0 to 255 with rounding: 0.5 gives 128.
            If m_dblCalib(2) > Convert.ToSingle(1) Or m_dblCalib(2) < Convert.ToSingle(0) Then
                sErrMsg = "Range error, A2."
                Exit Function
            End If
            nCalwh2 = Int((m_dblCalib(2) * 255) + 0.5)

            ' end of calwh test



            ' 5 - Calculate Group 16
            x.Offset = &H3C
            x.HiLo = 0
            x.Mask = &HFF
            x.Value = 0
            asFram.Add(x)

            ' Map each adjustment factor to its phase delay step
            For nx = 1 To 18
                ' Each factor maps to a 2-bit step by its distance from 1. The Case ranges share
                ' their end points and the first match wins, so 0.8625 gives 3 and 1.05 gives 1. A
                ' factor outside 0.84 to 1.16 fails the call, and the fixed factors of 1 give 0.
                Select Case m_dblAdjust(nx)
                    Case 0.84 To 0.8625
                        PhaseDelay(nx) = 3
                    Case 1.137 To 1.16
                        PhaseDelay(nx) = 3
                    Case 0.8625 To 0.8875
                        PhaseDelay(nx) = 2
                    Case 1.112 To 1.137
                        PhaseDelay(nx) = 2
                    Case 0.8875 To 0.95
                        PhaseDelay(nx) = 1
                    Case 1.05 To 1.112
                        PhaseDelay(nx) = 1
                    Case 0.95 To 1.05
                        PhaseDelay(nx) = 0
                    Case Else
                        PhaseDelay(nx) = 0
                        ns = Str(nx)
                        sErrMsg = "Bad Adjust factor #" & ns & "."
                        Exit Function
                End Select

            Next

            ' FLAG 11 determines how Govs is handled on startup.
            ' Group 22
            Select Case m_wFlag7
                ' Flag7 values 0 to 4 pick a 3-bit code, which is placed at bits 1 to 3 of word
                ' 3's low byte by multiplying by 2.
                Case 0
                    nCordance = 0
                Case 1
                    nCordance = &H2
                Case 2
                    nCordance = &H6
                Case 3
                    nCordance = &H1
                Case 4
                    nCordance = &H4
            End Select


            ' Group 21
            ' Compute and Load nCutoffslope for RPM cut-off slope
            nCutoffslope = m_wOvsCslope
            ' The slope takes four bits, bits 2 to 5 of word 8's low byte (multiplied by 4): 14
            ' gives 0x38.
            If nCutoffslope > 15 Then
                sErrMsg = "Bad Cutoff slope."
                Exit Function
            End If

            ' Check Minimum Speed
            If (m_wMinSpd > 15) Or (m_wMinSpd < 0) Then
                sErrMsg = "Bad MinSpd."
                Exit Function
            End If

            ' Check PreRunL, PreRunT, ShRunL, ShRunT, OffDeL and OffDeT
            For nx = 1 To 6

                ' All six entries are checked and each failure is appended, so a single message
                ' lists every bad value before the exit below.
                ns = nx.ToString()

                If m_wPreRunL(nx) > 15 Or m_wPreRunL(nx) < 0 Then

                    sErrMsg = sErrMsg & " Bad PreRunL(" & ns & "). "
                End If
                If m_wPreRunT(nx) > 15 Or m_wPreRunT(nx) < 0 Then
                    sErrMsg = sErrMsg & " Bad PreRunT(" & ns & "). "
                End If

                If m_wShRunL(nx) > 15 Or m_wShRunL(nx) < 0 Then
                    sErrMsg = sErrMsg & " Bad ShRunL(" & ns & "). "
                End If

                If m_wShRunT(nx) > 15 Or m_wShRunT(nx) < 0 Then
                    sErrMsg = sErrMsg & " Bad ShRunT(" & ns & "). "
                End If


                If m_wOffDeL(nx) > 15 Or m_wOffDeL(nx) < 0 Then
                    sErrMsg = sErrMsg & " Bad OffDeL(" & ns & "). "
                End If
                If m_wOffDeT(nx) > 15 Or m_wOffDeT(nx) < 0 Then
                    sErrMsg = sErrMsg & " Bad OffDeT(" & ns & "). "
                End If
            Next
            If sErrMsg <> "" Then
                Exit Function
            End If

            ' Group 23

            For nx = 1 To 4
                ' Only 0, 15, 30 and 60 are accepted, mapped to codes 0 to 3. Each bad slot is
                ' appended to sErrMsg before the check below ends the call.
                Select Case m_wSlewT(nx)
                    Case 60
                        nSlewRt(nx) = 3
                    Case 30
                        nSlewRt(nx) = 2
                    Case 15
                        nSlewRt(nx) = 1
                    Case 0
                        nSlewRt(nx) = 0

                    Case Else
                        ns = nx.ToString()
                        nSlewRt(nx) = 0
                        sErrMsg = sErrMsg & " Bad SlewRate #" & ns & ". "
                End Select
            Next
            If sErrMsg <> "" Then
                Exit Function
            End If


            ' Determine the phase delay bits
            If m_wFlag13 = 1 Then nPhaseDelay_1 = &H0 Else nPhaseDelay_1 = &H1
            ' As for Flag13, a value of 1 clears the phase-delay bit and any other value sets it.
            If m_wFlag14 = 1 Then nPhaseDelay_2 = &H0 Else nPhaseDelay_2 = &H1
            If m_wFlag15 = 1 Then nPhaseDelay_3 = &H0 Else nPhaseDelay_3 = &H1

            ' Word 2 low byte: Flag1 in bit 7, nFlag1 in bit 6, nFlag4 (1 only for constant
            ' airflow) in bit 5, Flag18 in bit 4, Flag17 in bit 1 and Flag6 in bit 0. Mask 0xF3
            ' covers exactly those bits. Each flag must be 0 or 1, since a larger value spills
            ' into neighbouring bits.
            x.Offset = &H2
            x.HiLo = 0
            x.Mask = &HF3
            x.Value = (m_wFlag1 * &H80) + (nFlag1 * &H40) + (nFlag4 * &H20) + (m_wFlag18 * &H10) + (m_wFlag17 * &H2) + m_wFlag6
            asFram.Add(x)

            ' Word 2 high byte: nFlag3, nFlag8, Flag10 and Flag11 in bits 7 to 4, the three
            ' inverted phase-delay bits in bits 3 to 1, and Flag12 in bit 0.
            x.Offset = &H2
            x.HiLo = 1
            x.Mask = &HFF
            x.Value = (nFlag3 * &H80) + (nFlag8 * &H40) + (m_wFlag10 * &H20) + (m_wFlag11 * &H10) + (nPhaseDelay_1 * &H8) + (nPhaseDelay_2 * &H4) + (nPhaseDelay_3 * &H2) + m_wFlag12
            asFram.Add(x)



            ' Word 3 low byte takes bits 4 to 7 of nTempData, nCordance in bits 1 to 3 and Flag8
            ' in bit 0, so the low four bits of nTempData are dropped. The high byte takes bits 8
            ' to 15; for 4096 that gives 0 in the low part and 0x10 high.
            x.Offset = &H3
            x.HiLo = 0
            x.Mask = &HFF
            x.Value = (nTempData And &HF0) + (nCordance * 2) + (m_wFlag8)
            asFram.Add(x)

            x.Offset = &H3
            x.HiLo = 1
            x.Mask = &HFF
            x.Value = Int((nTempData And &HFF00&) / 256)
            asFram.Add(x)

            ' Word 4 low byte, mask 0xC0: nFlag21 in bit 7 and Flag16 in bit 6.
            x.Offset = &H4
            x.HiLo = 0
            x.Mask = &HC0
            x.Value = (nFlag21 * &H80) + (m_wFlag16 * &H40)
            asFram.Add(x)

            ' Zone factors
            x.Offset = &H5
            x.HiLo = 0
            x.Mask = &HFF
            x.Value = nAuxCool
            asFram.Add(x)

            x.Offset = &H5
            x.HiLo = 1
            x.Mask = &HFF
            x.Value = nAuxHeat
            asFram.Add(x)

            ' Calibration values
            x.Offset = &H6
            x.HiLo = 0
            x.Mask = &HFF
            x.Value = nCalwh1
            asFram.Add(x)

            x.Offset = &H6
            x.HiLo = 1
            x.Mask = &HFF
            x.Value = nCalwh4
            asFram.Add(x)

            x.Offset = &H7
            x.HiLo = 0
            x.Mask = &HFF
            x.Value = nCalwh2
            asFram.Add(x)

            ' Cutoff slope
            x.Offset = &H8
            x.HiLo = 0
            x.Mask = &H3C
            x.Value = (nCutoffslope * 4)
            asFram.Add(x)

            '  ovsclev
            x.Offset = &H8
            ' The level is stored in units of 256/22: 2000 gives Int(171.875) = 171.
            x.HiLo = 1
            x.Mask = &HFF
            x.Value = Int((m_wOvsClev * 22) / 256)
            asFram.Add(x)

            ' Multipliers are written as Int(value*128), truncated: 1.5 gives 192 and 1.992 gives
            ' 254. Word 9's high byte is the pump nibble plus the floor nibble.
            x.Offset = &H9
            x.HiLo = 0
            x.Mask = &HFF
            x.Value = Int(m_dblMult(4) * 128)
            asFram.Add(x)

            x.Offset = &H9
            x.HiLo = 1
            x.Mask = &HFF
            x.Value = nPump + nFloor
            asFram.Add(x)

            x.Offset = &HA
            x.HiLo = 0
            x.Mask = &HFF
            x.Value = Int(m_dblMult(2) * 128)
            asFram.Add(x)

            x.Offset = &HA
            x.HiLo = 1
            x.Mask = &HFF
            x.Value = Int(m_dblMult(3) * 128)
            asFram.Add(x)

            ' Bit 0 of multiplier 5 is replaced by nMultType.
            x.Offset = &HB
            x.HiLo = 0
            x.Mask = &HFF
            x.Value = (Int(m_dblMult(5) * 128) And &HFE) + nMultType
            asFram.Add(x)

            x.Offset = &HB
            x.HiLo = 1
            x.Mask = &HFF
            x.Value = Int(m_dblMult(6) * 128)
            asFram.Add(x)

            ' Group 12 - phase delays
            x.Offset = &HC
            ' Three bytes each hold four 2-bit phase-delay steps, with the first named factor in
            ' bits 7 and 6: steps 2, 0, 1 and 3 give 0x87. Only factors 1, 3, 4, 6, 7, 9, 10, 12,
            ' 13, 15, 16 and 18 are packed.
            x.HiLo = 0
            x.Mask = &HFF
            x.Value = (PhaseDelay(4) * &H40) + (PhaseDelay(7) * &H10) + (PhaseDelay(6) * &H4) + PhaseDelay(9)
            asFram.Add(x)

            x.Offset = &HC
            x.HiLo = 1
            x.Mask = &HFF
            x.Value = (PhaseDelay(10) * &H40) + (PhaseDelay(13) * &H10) + (PhaseDelay(12) * &H4) + PhaseDelay(15)
            asFram.Add(x)

            x.Offset = &HD
            x.HiLo = 0
            x.Mask = &HFF
            x.Value = (PhaseDelay(1) * &H40) + (PhaseDelay(16) * &H10) + (PhaseDelay(3) * &H4) + PhaseDelay(18)
            asFram.Add(x)

            ' FLAG 18
            x.Offset = &HE
            ' nFlag18 is 1 only for 0.5 or 0.2 horsepower, at every revision.
            x.HiLo = 0
            x.Mask = &H80
            x.Value = nFlag18 * &H80
            asFram.Add(x)


            ' Group 11 , Calwm1
            x.Offset = &HE
            x.HiLo = 1
            x.Mask = &HFF

            ' Calwm1 = 2560/(AuxCal*bitsPerUnit). At 0.5 HP in constant torque, bitsPerUnit is 255/42, about
            ' 6.071, and AuxCal 10 gives 2560/60.71, so 42.
            nFact = 2560 / (m_wAuxCal * bitsPerUnit)
            ' Int truncates the quotient. An AuxCal of 0 gives an infinite quotient, and storing
            ' it in the Integer Value raises an exception that the Catch turns into sErrMsg.
            x.Value = Int(nFact)
            asFram.Add(x)

            ' Group 9, Group 10, & Group 13
            x.Offset = &HF
            x.HiLo = 0
            x.Mask = &HFF
            ' Run entry 1 fills word 0xF and word 0x10's low byte as length*16+time per byte, so
            ' length 3 with time 5 gives 0x35. Entry 6 follows in word 0x10's high byte and word
            ' 0x11.
            x.Value = (m_wPreRunL(1) * 16) + m_wPreRunT(1)
            asFram.Add(x)

            x.Offset = &HF
            x.HiLo = 1
            x.Mask = &HFF
            x.Value = (m_wShRunL(1) * 16) + m_wShRunT(1)
            asFram.Add(x)

            x.Offset = &H10
            x.HiLo = 0
            x.Mask = &HFF
            x.Value = (m_wOffDeL(1) * 16) + m_wOffDeT(1)
            asFram.Add(x)

            ' Group 15
            x.Offset = &H10
            x.HiLo = 1
            x.Mask = &HFF
            x.Value = (m_wPreRunL(6) * 16) + m_wPreRunT(6)
            asFram.Add(x)

            x.Offset = &H11
            x.HiLo = 0
            x.Mask = &HFF
            x.Value = (m_wShRunL(6) * 16) + m_wShRunT(6)
            asFram.Add(x)

            x.Offset = &H11
            x.HiLo = 1
            x.Mask = &HFF
            x.Value = (m_wOffDeL(6) * 16) + m_wOffDeT(6)
            asFram.Add(x)


            ' Slew rates
            x.Offset = &H12
            ' Slew codes: slot 2 in bits 7 to 6, slot 3 in bits 5 to 4, slot 1 in bits 3 to 2 and
            ' slot 4 in bits 1 to 0. Slews of 60, 30, 15 and 0 give 0x9C.
            x.HiLo = 0
            x.Mask = &HFF
            x.Value = (nSlewRt(2) * &H40) + (nSlewRt(3) * &H10) + (nSlewRt(1) * 4) + nSlewRt(4)
            asFram.Add(x)

            ' Group 18
            x.Offset = &H12
            x.HiLo = 1
            x.Mask = &HFF
            ' Minimum speed is split around the flags: its low two bits go to bits 7 to 6 and its
            ' bits 2 to 3 to bits 1 to 0. Speed 7 with all flags 0 gives 192+1 = 0xC1. Bits 5 and
            ' 4 come from the loaded Flag20 and Flag21, while nFlag20 comes from Flag24 or is 0.
            x.Value = ((m_wMinSpd And &H3) * &H40) + (m_wFlag20 * &H20) + (m_wFlag21 * &H10) + (nNormal * 8) + (nFlag20 * 4) + ((m_wMinSpd And &HC) / 4)
            asFram.Add(x)

            ' Groups 4 through 8
            nx = 1
            ' Four airflow blocks at words 20, 24, 28 and 32, for slots 1 to 4. Word i takes slots
            ' nx+16 (low byte) and nx+8 (high byte). Word i+1 takes nx and nx+12, and word i+2's
            ' low byte takes nx+4. Each value is rounded from value*bitsPerUnit and capped at 255.
            ' At 0.5 HP constant torque, 20 gives Int(121.93) = 121 and 50 gives 255.
            For i = 20 To 32 Step 4
                ' High 
                x.Offset = i
                x.HiLo = 0
                x.Mask = &HFF
                nFact = (m_dblMcfm(nx + 16) * bitsPerUnit) + 0.5
                x.Value = Int(nFact)
                ' Limit to one byte
                If x.Value > 255 Then x.Value = 255
                asFram.Add(x)


                ' High 
                x.Offset = i
                x.HiLo = 1
                x.Mask = &HFF
                nFact = (m_dblMcfm(nx + 8) * bitsPerUnit) + 0.5
                x.Value = Int(nFact)
                ' Limit to one byte
                If x.Value > 255 Then x.Value = 255

                asFram.Add(x)

                ' Low
                x.Offset = i + 1
                x.HiLo = 0
                x.Mask = &HFF
                ' When nFlag20 is set, slots 1 to 8 are scaled by 128 instead of bitsPerUnit, so they
                ' hold multipliers in 1/128 steps: 1.5 gives 192. Slots 5 to 8 may have been
                ' replaced by multiplier 6 during load.
                If nFlag20 = 0 Then
                    nFact = (m_dblMcfm(nx) * bitsPerUnit) + 0.5
                    x.Value = Int(nFact)
                Else
                    nFact = (m_dblMcfm(nx) * 128) + 0.5
                    x.Value = Int(nFact)
                End If
                ' Limit to one byte
                If x.Value > 255 Then x.Value = 255


                asFram.Add(x)

                ' High 
                x.Offset = i + 1
                x.HiLo = 1
                x.Mask = &HFF
                nFact = (m_dblMcfm(nx + 12) * bitsPerUnit) + 0.5
                x.Value = Int(nFact)
                ' Limit to one byte
                If x.Value > 255 Then x.Value = 255
                asFram.Add(x)

                ' Low
                x.Offset = i + 2
                x.HiLo = 0
                x.Mask = &HFF
                ' Since nHeatNib is 12, this choice depends only on nFlag20, as for slot nx above.
                If (nHeatNib < 6) Or (nFlag20 = 0) Then
                    nFact = (m_dblMcfm(nx + 4) * bitsPerUnit) + 0.5
                    x.Value = Int(nFact)
                Else
                    x.Value = Int((m_dblMcfm(nx + 4) * 128) + 0.5)
                End If

                ' Limit to one byte
                If x.Value > 255 Then x.Value = 255
                asFram.Add(x)

                nx = nx + 1
            Next


            ' Run entries 2 to 5 fill the bytes of each block that the airflow loop leaves empty:
            ' word i+2's high byte and both bytes of word i+3, where i is 20, 24, 28 or 32. Each
            ' 8-byte block thus holds airflow slot k and run entry k+1.
            nx = 2
            For i = 22 To 34 Step 4
                ' High 
                x.Offset = i
                x.HiLo = 1
                x.Mask = &HFF
                x.Value = (m_wPreRunL(nx) * 16) + m_wPreRunT(nx)
                asFram.Add(x)

                ' Low
                x.Offset = i + 1
                x.HiLo = 0
                x.Mask = &HFF
                x.Value = m_wShRunL(nx) * 16 + m_wShRunT(nx)
                asFram.Add(x)

                ' High 
                x.Offset = i + 1
                x.HiLo = 1
                x.Mask = &HFF
                x.Value = (m_wOffDeL(nx) * 16) + m_wOffDeT(nx)
                asFram.Add(x)

                nx = nx + 1
            Next

            ' Each entry becomes the address high byte, address low byte, mask and value in hex,
            ' taken from byte address Offset*2+HiLo. Word 0x26's high byte gives "00:4D". Entries
            ' keep the order in which they were added.
            sStream23 = ""
            For nx = 0 To asFram.Count - 1
                x = asFram(nx)
                nByteLo = ((x.Offset * 2) + x.HiLo) Mod 256
                nByteHi = Int(((x.Offset * 2) + x.HiLo) / 256)
                If nx <> 0 Then sStream23 += m_DelimCharMain
                sStream23 += Dec2HexPad(nByteHi) & CType(":", String) & Dec2HexPad(nByteLo) & CType(":", String) & Dec2HexPad(x.Mask) & ":" & Dec2HexPad(x.Value)

            Next

            Cnfg2ByteStream23 = True
        Catch ex As Exception
            sErrMsg = String.Format("Unable to create byte stream: {0}", ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Hex gives uppercase digits, and a leading zero is added when the digit count is odd. So 5
    ''' gives "05" and 0x1AB gives "01AB", which means values above 255 widen the field.
    ''' </summary>
    Private Function Dec2HexPad(ByVal wValue As Integer) As String
        Dim sHexVal As String
        sHexVal = Hex(wValue)
        If sHexVal.Length Mod 2 <> 0 Then
            sHexVal = "0" & sHexVal
        End If
        Return sHexVal
    End Function


    ''' <summary>
    ''' Trims the line, collapses each run of spaces to one, and splits on the space. Only the space
    ''' character is collapsed, so a tab stays inside a field. A blank line yields one empty element
    ''' that the later Parse calls reject. A Nothing line at end of file throws on Trim; LoadFile23
    ''' catches both cases.
    ''' </summary>
    Private Function StringSplit(ByVal sString As String) As String()
        ' The extra spaces really throw off the splitting
        Dim sTempString As String
        Dim bSpace As Boolean
        Dim i As Integer

        sString = sString.Trim()
        sTempString = ""
        bSpace = False
        For i = 0 To sString.Length - 1
            ' If this is a blank space, count it only once
            ' The system wants to insert multiple blank spaces for
            ' some strange reason.
            If sString.Substring(i, 1) = " " Then
                If Not bSpace Then
                    sTempString &= " "
                    bSpace = True
                End If
            Else
                ' Just add the line into the string
                sTempString &= sString.Substring(i, 1)
                bSpace = False
            End If
        Next

        Return sTempString.Split(" ")

    End Function

#Region "Biz Rule Support"

    ''' <summary>
    ''' Joins 26 fields with "|" in a fixed order, so readers locate fields by position, and empty
    ''' fields leave adjacent separators. Only CtrlType and CustLetters depend on loaded data,
    ''' namely horsepower and the customer letters, so a load should come first. With
    ''' IncludeCustLtrs False the letter field is empty. Exceptions are rethrown to the caller.
    ''' </summary>
    Public Function HeaderLine(Optional IncludeCustLtrs As Boolean = False) As String
        HeaderLine = String.Empty
        Try
            'ECM 2P3
            HeaderLine = ECM2P3Flag(True) & "|"

            'Cable Test Result
            HeaderLine = HeaderLine & CableTestResult() & "|"
            'Firmware Rev
            HeaderLine = HeaderLine & FirmwareRev() & "|"
            'MPT      (NOT USED)
            HeaderLine = HeaderLine & MPT() & "|"
            'CtrlRev
            HeaderLine = HeaderLine & CtrlRev() & "|"
            'CtrlType
            HeaderLine = HeaderLine & CtrlType() & "|"
            'VoltageBits  (NOT USED)
            HeaderLine = HeaderLine & VoltageBits() & "|"
            'Mechanical Type  (NOT USED)
            HeaderLine = HeaderLine & MechanicalType() & "|"
            'Tool Rev Limit  (NOT USED)
            HeaderLine = HeaderLine & ToolRevLimit() & "|"
            'Feature Set 1  (NOT USED)
            HeaderLine = HeaderLine & FeatureSet1() & "|"
            'Feature Set 2  (NOT USED)
            HeaderLine = HeaderLine & FeatureSet2() & "|"
            'CustLetters
            HeaderLine = HeaderLine & CustLetters(IncludeCustLtrs) & "|"
            'EEBaseAddress  (VEE LOCATIONS TO WRITE TO)
            HeaderLine = HeaderLine & vEEBaseAddress() & "|"
            'EELength  (VEE LOCATIONS TO WRITE TO)
            HeaderLine = HeaderLine & vEELength() & "|"
            'MPTAddress  (NOT USED)
            HeaderLine = HeaderLine & MPTAddress() & "|"
            'CtrlRevAddress  (VEE LOCATIONS TO READ FROM/WRITE TO)
            HeaderLine = HeaderLine & CtrlRevAddress() & "|"
            'CtrlTypeAddress  (VEE LOCATIONS TO READ FROM/WRITE TO)
            HeaderLine = HeaderLine & CtrlTypeAddress() & "|"
            'VoltageAddress  (NOT USED)
            HeaderLine = HeaderLine & VoltageAddress() & "|"
            'MechanicalTypeAddress  (NOT USED)
            HeaderLine = HeaderLine & MechanicalTypeAddress() & "|"
            'ToolRevLimitAddress  (NOT USED)
            HeaderLine = HeaderLine & ToolRevLimitAddress() & "|"
            'FeatureSet1Address  (NOT USED)
            HeaderLine = HeaderLine & FeatureSet1Address() & "|"
            'FeatureSet2Address  (NOT USED)
            HeaderLine = HeaderLine & FeatureSet2Address() & "|"
            'CustLettersAddress  (VEE LOCATIONS TO WRITE TO)
            HeaderLine = HeaderLine & CustLettersAddress() & "|"
            'ChecksumsAddress  (NOT USED)
            HeaderLine = HeaderLine & ChecksumsAddress() & "|"
            'SerialNumberAddress  (HARDWARE LOCATION)
            HeaderLine = HeaderLine & SerialNumberAddress() & "|"
            'ProgrammedByAddress  (NOT USED)
            HeaderLine = HeaderLine & ProgrammedByAddress()
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function ECM2P3Flag(Is2P3 As Boolean) As String
        ' IIf returns Object, which is converted to String on return.
        Return IIf(Is2P3, "Y", "N")
    End Function

    Private Function CableTestResult() As String
        Dim contents As String = String.Empty
        Dim errorCode As String = "230"
        ' Gives four "1" items and four empty items separated by colons, followed by ";230".
        Return "1:1:1:1::::" & m_DelimCharErrorCode & errorCode
    End Function

    Private Function FirmwareRev() As String
        Return String.Empty
    End Function

    Private Function MPT() As String

        Return String.Empty
    End Function

    Private Function CtrlRev() As String
        Dim contents As String = String.Empty
        Dim cdata As String = String.Empty
        Dim errorCode As String = "250"
        Dim i As Int16
        ' Each fixed number is tagged with code 250 and joined by commas, giving "12;250,13;250"
        ' and so on up to "17;250".
        Dim numbers As String() = {"12", "13", "14", "15", "16", "17"}


        For i = 0 To numbers.Length - 1
            cdata = numbers(i) & m_DelimCharErrorCode & errorCode
            If contents <> String.Empty Then
                contents = contents & m_DelimCharSet & cdata
            Else
                contents = cdata
            End If
        Next

        Return contents

    End Function

    Private Function CtrlType() As String
        Dim contents As String = String.Empty

        ''##HP
        ' 2,3,4,5,6
        ' 0,1,2,3,4
        '##END HP


        Dim str As String = String.Empty
        Dim errorCode As String = "260"
        ' The five horsepower values 0.2 to 1.0 map to "2" to "6" by exact Double match, as in
        ' LoadFile23. Any other value also gives "6". The result is followed by ";260".
        Select Case m_dblHpwr
            Case 0.2
                str = "2"
            Case 0.33
                str = "3"
            Case 0.5
                str = "4"
            Case 0.75
                str = "5"
            Case 1.0
                str = "6"
            Case Else
                str = "6"

        End Select

        Return str & m_DelimCharErrorCode & errorCode

    End Function

    Private Function VoltageBits() As String
        Return String.Empty
    End Function

    Private Function MechanicalType() As String
        Return String.Empty
    End Function

    Private Function ToolRevLimit() As String
        Return String.Empty
    End Function

    Private Function FeatureSet1() As String
        Return String.Empty
    End Function

    Private Function FeatureSet2() As String
        Return String.Empty
    End Function

    Private Function CustLetters(IncludeCustLtrs As Boolean) As String
        Dim contents As String = String.Empty
        Dim cdata As String = String.Empty
        Dim errorCode As String = "300"

        ' With letters A and B the field is "A;300,B;300"; without the flag it is empty.
        If IncludeCustLtrs Then
            cdata = m_sCustLtrs(0) & m_DelimCharErrorCode & errorCode
            contents = cdata & m_DelimCharSet

            cdata = m_sCustLtrs(1) & m_DelimCharErrorCode & errorCode
            contents = contents & cdata
        End If

        Return contents
    End Function

    Private Function vEEBaseAddress() As String
        Dim contents As String = String.Empty
        ' Addresses use the same "HH:LL" hex form as the entries in the byte stream.
        Return "00:00"
    End Function

    Private Function vEELength() As String
        Dim contents As String = String.Empty
        Return "128"
    End Function

    Private Function MPTAddress() As String
        Return String.Empty
    End Function

    Private Function CtrlRevAddress() As String
        Dim contents As String = String.Empty
        Return "00:4B"
    End Function

    Private Function CtrlTypeAddress() As String
        Dim contents As String = String.Empty
        Return "00:7A"
    End Function

    Private Function VoltageAddress() As String
        Return String.Empty
    End Function

    Private Function MechanicalTypeAddress() As String
        Return String.Empty
    End Function

    Private Function ToolRevLimitAddress() As String
        Return String.Empty
    End Function

    Private Function FeatureSet1Address() As String
        Return String.Empty
    End Function

    Private Function FeatureSet2Address() As String
        Return String.Empty
    End Function

    Private Function CustLettersAddress() As String
        Dim content As String = String.Empty
        ' Matches the byte address of the first customer-letter entry: word 0x26 times 2 is 0x4C.
        Return "00:4C"
    End Function

    Private Function ChecksumsAddress() As String
        Dim content As String = String.Empty
        ' Three addresses in one field, separated by commas.
        content = "00:26" & "," ' study 
        content = content & "00:4E" & "," ' operational
        content = content & "00:76" ' configuration
        Return content
    End Function

    Private Function SerialNumberAddress() As String
        Dim content As String = String.Empty
        Return "00:7C"
    End Function

    Private Function ProgrammedByAddress() As String
        Dim content As String = String.Empty
        ' Returns the same address as CustLettersAddress.
        Return "00:4C"
    End Function

#End Region


#Region "Properties"

    ''' <summary>
    ''' Returns whatever path was last passed to LoadFile23, whether or not that load succeeded.
    ''' </summary>
    ReadOnly Property File As String
        Get
            Return m_sFile
        End Get
    End Property


    ReadOnly Property CustAppModelNumber() As String
        Get
            CustAppModelNumber = m_sModel
        End Get
    End Property

    ReadOnly Property CustPartNumber() As String
        Get
            CustPartNumber = m_sPart
        End Get
    End Property

    ReadOnly Property CustDescription() As String
        Get
            CustDescription = m_sDescribe
        End Get
    End Property

    ReadOnly Property CustDesigner() As String
        Get
            CustDesigner = m_sDesigner
        End Get
    End Property

    ReadOnly Property CustDesignDate() As String
        Get
            CustDesignDate = m_sDesignDate
        End Get
    End Property

    ReadOnly Property GEModelNum() As String
        Get
            GEModelNum = m_sGENum
        End Get
    End Property

    ''' <summary>
    ''' Default property, so obj(row) returns a factory label. Rows 1 to 4 are filled by a load, row
    ''' 0 is never assigned, and other rows throw IndexOutOfRangeException.
    ''' </summary>
    Default ReadOnly Property FactLbl2Prt(ByVal row As Integer) As String
        Get
            FactLbl2Prt = m_sLbl2Prt(row)
        End Get
    End Property

    ''' <summary>
    ''' Rows 1 to 4. When the file has no distributor labels, these hold copies of the factory
    ''' labels.
    ''' </summary>
    ReadOnly Property DistLbl2Prt(ByVal row As Integer) As String
        Get
            DistLbl2Prt = m_sDistLbl2Prt(row)
        End Get
    End Property

    ReadOnly Property Menu() As String
        Get
            Menu = m_sMenu
        End Get
    End Property

    ReadOnly Property MenuText() As String
        Get
            MenuText = m_sMenuText
        End Get
    End Property

    ReadOnly Property PlantCode() As String
        Get
            PlantCode = m_sPlantCode
        End Get
    End Property

    ReadOnly Property HP() As Double
        Get
            HP = m_dblHpwr
        End Get
    End Property

    ''' <summary>
    ''' Valid indexes are 0 and 1; index 2 is never assigned.
    ''' </summary>
    ReadOnly Property CustLtr(ByVal ltr As Integer) As String
        Get
            CustLtr = m_sCustLtrs(ltr)
        End Get
    End Property

    ''' <summary>
    ''' The OEM (customer) code of a 2.3 model file: its two customer letters, e.g. "AB" for
    ''' "X.ab3". Empty before a load.
    ''' </summary>
    ReadOnly Property DistributorOEMCode2p3() As String
        Get
            DistributorOEMCode2p3 = m_sCustLtrs(0) & m_sCustLtrs(1)
        End Get
    End Property

#End Region


End Class
