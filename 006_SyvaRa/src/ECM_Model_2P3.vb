''' <summary>
''' Model for 2P3 motors, backed by a UserMemory5P0 memory image. It imports the legacy text file,
''' loads and stores saved program nodes, and writes every setting to memory.
''' </summary>
Public Class ECM_Model_2P3
    Inherits ECM_Model

    ''' <summary>
    ''' Set only by a failing import step. It holds that step's message.
    ''' </summary>
    Private _importErrorMsg As String = String.Empty
    ''' <summary>
    ''' Converts a legacy 2P3 motor text file, or saved XML program nodes, into string-valued
    ''' settings, and writes those settings into a UserMemory5P0 image. ImportModel splits the file
    ''' into one token array per line. ProcessLines then runs a fixed chain of Import steps; each
    ''' checks one row or field and sets a property or an entry of Profiles. WriteToEE parses every
    ''' property back into typed memory fields. The constructors and ReadFromEE fill the same
    ''' properties from memory, and LoadProgramNode fills them from XML. The string properties are
    ''' the state all these paths share, so each value must stay in text that WriteToEE can parse
    ''' back.
    ''' </summary>
    Private m_InputFreq As String
    ''' <summary>
    ''' Holds an Output_Mode member name. WriteOutputStateToEE matches it against six names and
    ''' leaves memory unchanged for any other text.
    ''' </summary>
    Private m_Output As String
    ''' <summary>
    ''' Holds a Test_Mode member name. ImportTestMode chooses it from flag 8 on row 14, the aux
    ''' value on row 17 and the optional row 38.
    ''' </summary>
    Private m_TestMode As String
    ''' <summary>
    ''' After import this holds the row 16 speed exactly as parsed, with no scaling or clamping.
    ''' WriteToEE reads it back as a Short.
    ''' </summary>
    Private m_HiLimitSpeed As String
    ''' <summary>
    ''' After import this is the file's rate times four, with rates above 15 first clamped to 14.
    ''' For example, a file rate of 10 is stored as "40".
    ''' </summary>
    Private m_HiLimitRate As String
    ''' <summary>
    ''' After import this holds one of sixteen fixed values, from "0" to "698", picked by the
    ''' low-speed code on row 17.
    ''' </summary>
    Private m_AuxOutLoSpeed As String
    Private m_AuxOutBlink As String
    Private m_DemandMax As String
    Private m_AirflowDemandMax As String
    ''' <summary>
    ''' After import this is a whole number from 0 to 15, or "0" when the file has no row 40.
    ''' </summary>
    Private m_DemandFloor As String
    Private m_LineG As String
    Private m_LineO As String
    Private m_ForcedEM As String
    Private m_AltKMultipliers As String
    ''' <summary>
    ''' Import sets this to "True" only when the row 17 aux value is 32 or 48. Every other value
    ''' gives "False".
    ''' </summary>
    Private m_VSpdSlewRate As String
    Private m_VSpdAlternateW As String
    Private m_HPAuxHeat As String
    Private m_VSpdInstOff As String
    Private m_A1 As String
    Private m_A2 As String
    Private m_A3 As String
    Private m_A4 As String
    ''' <summary>
    ''' Holds "CW" or "CCW". RotDir turns these into 0 and 1 when memory is written and throws for
    ''' any other text.
    ''' </summary>
    Private m_RotDir As String
    ''' <summary>
    ''' Holds "ICM1" or "ICM2" after import. The mapping runs opposite to the file's 0/1 flag.
    ''' </summary>
    Private _fieldSelectTaps As String
    ''' <summary>
    ''' Several import steps write into this collection rather than creating one, so ImportModel
    ''' must assign it before ProcessLines runs.
    ''' </summary>
    Private m_Profiles As ProfileCollection
    Private m_K_Fan As String
    Private m_K_DHum As String
    Private m_K_2SpdHi As String
    Private m_K_2SpdLo As String
    Private m_K_Comb As String
    Private m_K_EM As String
    ''' <summary>
    ''' Zone values are kept one below the file's value, as ImportMultKZones writes them, and are
    ''' stored as "7" when the file has no zone row.
    ''' </summary>
    Private m_K_Zone_Cool As String
    Private m_K_Zone_Heat As String
    Private m_K_Zone_HPmp As String
    Private m_K_Zone_EM As String
    ''' <summary>
    ''' Every adjust factor field holds the step code 0 to 3 from TryParseAdjustFactorMax or
    ''' TryParseAdjustFactorMin, not the ratio. WriteToEE writes that code with Byte.TryParse.
    ''' </summary>
    Private m_AF_VSpd_Hi As String
    Private m_AF_VSpd_Lo As String
    Private m_AF_Fan_Hi As String
    Private m_AF_Fan_Lo As String
    Private m_AF_HumNor_Hi As String
    Private m_AF_HumNor_Lo As String
    Private m_AF_HumHi_Hi As String
    Private m_AF_HumHi_Lo As String
    Private m_AF_HPmp_Hi As String
    Private m_AF_HPmp_Lo As String
    Private m_AF_Back_Hi As String
    Private m_AF_Back_Lo As String

    'Variables for Label
    Private m_Label(3) As String
    ''' <summary>
    ''' As with m_Label, an upper bound of 3 gives four elements. Here they are for rows 43-46,
    ''' which ImportLabelDist joins. Elements start as Nothing, and concatenating onto Nothing
    ''' yields just the appended text.
    ''' </summary>
    Private m_LabelDist(3) As String
    ''' <summary>
    ''' Only the LabelReplacement property reads or replaces this array. No import step or memory
    ''' write in this class touches it.
    ''' </summary>
    Private m_LabelReplace(3) As String

    ''' <summary>
    ''' Holds 4 rows (taps TA..TD) by 5 columns (the demand modes). Every cell starts as an empty
    ''' string, so a read before any import returns "" rather than Nothing.
    ''' </summary>
    Private _demands(,) As String = {{String.Empty, String.Empty, String.Empty, String.Empty, String.Empty}, {String.Empty, String.Empty, String.Empty, String.Empty, String.Empty}, {String.Empty, String.Empty, String.Empty, String.Empty, String.Empty}, {String.Empty, String.Empty, String.Empty, String.Empty, String.Empty}}

    ''' <summary>
    ''' Returns the message from the most recent failing import step or caught exception. A later
    ''' successful import does not clear it, so read it only after ImportModel returns False.
    ''' </summary>
    Public ReadOnly Property ImportErrorMsg() As String
        Get
            Return _importErrorMsg
        End Get
    End Property
    ''' <summary>
    ''' Returns True only when every ProcessLines step passes and the memory write ends without an
    ''' exception. On False, properties may mix imported and earlier values, because each step
    ''' assigns as it goes and nothing is rolled back.
    ''' </summary>
    Public Function ImportModel(ByVal fileName As String) As Boolean
        Dim successful As Boolean = True
        ' The reader is declared outside Try so that Finally can close it, even when a later step
        ' throws after the file was opened.
        Dim fileIn As IO.StreamReader = Nothing

        ' Each element is the token array of one file line, indexed from 0. So lines(7) is the
        ' eighth line of the file, and every Import step addresses rows by these indexes.
        Dim linesIn As List(Of String()) = New List(Of String())()
        Try
            ' File.OpenText reads the file as UTF-8 text. A missing or locked file throws here,
            ' and the Catch below reports it with the file name.
            fileIn = IO.File.OpenText(fileName)
            Dim nextLine As String = fileIn.ReadLine()
            Dim lineNum As Integer = 0
            Dim lineSplit As String()
            ' ReadLine returns Nothing at end of file, which ends the loop. An empty line returns
            ' an empty string and is still stored, so row indexes never shift.
            While Not nextLine Is Nothing
                Select Case lineNum
                    ' Indexes 0-5 (title and version text) and 31-37 (label text) are kept whole
                    ' as one-element arrays, so their spacing survives and a blank line still
                    ' counts as one element. Every other line is tokenised, and there a blank line
                    ' becomes an empty array.
                    Case 0 To 5, 31 To 37
                        lineSplit = New String() {nextLine}
                        linesIn.Add(lineSplit)
                    Case Else
                        ' An empty separator array makes Split break on any whitespace, and
                        ' RemoveEmptyEntries collapses runs of spaces. For example, "1 0  2"
                        ' becomes {"1", "0", "2"}.
                        lineSplit = nextLine.Split(New [Char]() {}, StringSplitOptions.RemoveEmptyEntries)
                        ' Each tokenised row is stored as-is. The Import steps then check the
                        ' token count, such as six for the flag rows, before reading fields.
                        linesIn.Add(lineSplit)
                End Select
                nextLine = fileIn.ReadLine()
                ' lineNum is the 0-based index of the line just read, so it always matches that
                ' line's position in linesIn.
                lineNum += 1
            End While

            ' Profiles must exist before ProcessLines runs, because the run-mode, profile and
            ' slew-rate steps write into this collection instead of creating one.
            Profiles = New ProfileCollection5P0()

            ' ProcessLines sets _importErrorMsg itself when a value is rejected. Only thrown
            ' exceptions reach the Catch below, so there are two paths that return False.
            successful = ProcessLines(linesIn)
            If (successful) Then
                ' The extension is passed through so that WriteToEE leaves 2P3 airflow emulation
                ' off for ".gem" files. Path.GetExtension returns an empty string when the file
                ' has no extension, so ToLower is always called on a value.
                WriteToEE(IO.Path.GetExtension(fileName))
            End If
        Catch ex As Exception
            ' Any exception ends the import with this message and returns False. That includes an
            ' index error from a short file, an unsupported horsepower, or a failed memory write.
            _importErrorMsg = String.Format("Unable to import file {0}: {1}", fileName, ex.Message)
            successful = False
        Finally
            If Not fileIn Is Nothing Then
                ' Closing in Finally releases the file handle in all three outcomes: success, a
                ' rejected value, or an exception.
                fileIn.Close()
            End If

        End Try

        Return successful
    End Function


    ''' <summary>
    ''' Each step reads fixed indexes of lines and writes properties of this model or entries of
    ''' Profiles. None of them writes memory; that happens afterwards in ImportModel, and only if
    ''' every step returned True.
    ''' </summary>
    Private Function ProcessLines(ByVal lines As List(Of String())) As Boolean
        ' Only two lines are checked here. A file shorter than the fixed indexes used below fails
        ' with an index exception, which ImportModel catches and reports.
        If (lines.Count < 2) Then
            _importErrorMsg = "File is not a valid ICM2 model file."
            Return False
        End If

        ' Notes is built from the raw info and label rows before any value is checked, so Notes is
        ' replaced even when a later step rejects the file.
        CopyInfoLinesToNotes(lines)     'this should be done directly after the version check
        ' ImportFileProperties never fails the import, so it has no return value to check, unlike
        ' the steps that follow.
        ImportFileProperties(lines)

        ' Steps stop at the first failure and leave that step's message in _importErrorMsg.
        ' Properties set by earlier steps keep their new values. ImportHorsepower must run before
        ' ImportConstantAirflowValues, because the default airflow maximum is chosen from
        ' HorsePower.
        If (Not ImportHorsepower(lines)) Then Return False
        ' The demand table is read second. A bad horsepower therefore stops the import before any
        ' demand cell changes, and the demand cells themselves are only text until
        ' WriteDemandTableToEE.
        If (Not ImportVSpdDemandTable(lines)) Then Return False
        If (Not ImportLineFrequency(lines)) Then Return False
        If (Not ImportRegulationMode(lines)) Then Return False
        If (Not ImportVSpdInstantOff(lines)) Then Return False
        If (Not ImportOperatingMode(lines)) Then Return False
        If (Not ImportFieldSelectTaps(lines)) Then Return False
        If (Not ImportLineG(lines)) Then Return False
        If (Not ImportAlternateWMode(lines)) Then Return False
        If (Not ImportOutputState(lines)) Then Return False
        If (Not ImportTestMode(lines)) Then Return False
        ' Heat-pump run modes are written into the new Profiles collection here. ImportProfiles
        ' later fills the times and demands of the same collection.
        If (Not ImportProfileHPRunModes(lines)) Then Return False
        If (Not ImportRotation(lines)) Then Return False
        If (Not ImportHPAuxHeat(lines)) Then Return False
        If (Not ImportLineO(lines)) Then Return False
        If (Not ImportHiSpeedLimits(lines)) Then Return False
        If (Not ImportVSpdSlewRateOn(lines)) Then Return False
        If (Not ImportMultK(lines)) Then Return False
        If (Not ImportAdjustFactors(lines)) Then Return False
        ' ImportProfiles and ImportProfileSlewRates both write into Profiles. WriteToEE later
        ' hands memory a clone of that collection and calls CopyProfilesToEE.
        If (Not ImportProfiles(lines)) Then Return False
        If (Not ImportProfileSlewRates(lines)) Then Return False
        If (Not ImportConstantAirflowValues(lines)) Then Return False
        If (Not ImportProfileSelectFieldMode(lines)) Then Return False
        If (Not ImportDemandFloor(lines)) Then Return False
        If (Not ImportMultKZones(lines)) Then Return False
        If (Not ImportAltMultipliers(lines)) Then Return False
        If (Not ImportForceEMMode(lines)) Then Return False
        ' The two label steps run last. Both succeed when their rows are missing, so a short file
        ' that passed every setting row is not rejected for lacking a label.
        If (Not ImportLabel(lines)) Then Return False
        If (Not ImportLabelDist(lines)) Then Return False

        Return True
    End Function

    ''' <summary>
    ''' The Do loop reads indexes 0-5 without a bound check, so it needs at least six lines. The
    ''' label loop stops at the end of the list instead, because label rows may be absent.
    ''' </summary>
    Private Sub CopyInfoLinesToNotes(ByVal lines As List(Of String()))
        ' lines 1 to 6 (file title and version info) should all be copied to the notes field
        ' these lines must be in the notes section
        ' lines 31 to 38 are the label fields (3 on top, 1 in bottom) and must also be copied to the notes section
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder()
        Dim lineNum As Integer = 0
        Dim infoLine As String()

        'info lines section
        Do
            infoLine = lines(lineNum)
            ' Rows 0-5 are always one-element arrays from ImportModel, so each is trimmed and
            ' appended with a line break, and a blank row adds an empty line.
            If infoLine.Count = 1 Then
                sb.AppendLine(infoLine(0).Trim())
            End If

            lineNum += 1
        Loop While lineNum <= 5

        'label section
        For lineNum = 31 To 37
            ' Files may end before or inside the label rows. The loop stops at the first index
            ' past the end, keeping whatever label rows were present.
            If lineNum >= lines.Count Then
                Exit For
            End If

            infoLine = lines(lineNum)
            If infoLine.Count = 1 Then
                ' Label rows are appended untrimmed. Their leading and trailing spaces reach
                ' RemoveInvalidNotesChars, which reduces each whitespace run to one space.
                sb.AppendLine(infoLine(0))
            End If
        Next

        ' Notes receives the filtered text, with line breaks turned into single spaces and
        ' punctuation into underscores.
        Notes = RemoveInvalidNotesChars(sb.ToString())
    End Sub

    ''' <summary>
    ''' Keeps letters, digits, '_' and '-'. Each whitespace run, including the line breaks from
    ''' AppendLine, becomes one space; other punctuation becomes '_'; symbols and control characters
    ''' are dropped. For example, "Rev: 1.2" + CRLF + "A+B" + CRLF gives "Rev_ 1_2 AB ".
    ''' </summary>
    Private Function RemoveInvalidNotesChars(ByVal notesStr As String) As String
        Dim builder As System.Text.StringBuilder = New System.Text.StringBuilder()
        ' lastChar starts as the null character, which is not whitespace, so leading whitespace
        ' still yields one space.
        Dim lastChar As Char
        ' Characters are checked in order. Char.IsLetterOrDigit is Unicode-aware, so letters
        ' outside ASCII, such as accented letters, are kept.
        For Each thisChar As Char In notesStr
            If Char.IsLetterOrDigit(thisChar) Then              'always allow letters and numbers
                builder.Append(thisChar)
            ElseIf Char.IsWhiteSpace(thisChar) And Not Char.IsWhiteSpace(lastChar) Then     'only allow whitespaces when the last character was not whitespace (no consecutive whitespaces)
                builder.Append(" "c)
            ElseIf thisChar = "_"c Then
                builder.Append(thisChar)
            ElseIf thisChar = "-"c Then
                builder.Append(thisChar)
            ElseIf Char.IsPunctuation(thisChar) Then
                builder.Append("_"c)
            End If

            ' lastChar tracks the input, not the output, so whitespace after a dropped character
            ' is compared with that dropped character.
            lastChar = thisChar
        Next

        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Reads the editor and last-edited date. Missing or unparsable values are skipped and never
    ''' fail the import. The date is parsed in the current culture and stored with cultureInvariant.
    ''' </summary>
    Private Sub ImportFileProperties(ByVal lines As List(Of String()))
        ' Row 3 holds the editor name as a whole line. A blank row leaves Editor unchanged, since
        ' the one element is an empty string.
        Dim linesSplit As String() = lines(3)
        If linesSplit.Count = 1 AndAlso Not String.IsNullOrEmpty(linesSplit(0)) Then
            Editor = linesSplit(0)
        End If

        linesSplit = lines(4)
        Dim parsedDateTime As DateTime
        ' Row 4 is parsed as a date. A row that DateTime.TryParse cannot read leaves LastEdited
        ' untouched, and the import goes on.
        If linesSplit.Count = 1 AndAlso Not String.IsNullOrEmpty(linesSplit(0)) AndAlso DateTime.TryParse(linesSplit(0), parsedDateTime) Then
            LastEdited = parsedDateTime.ToString(cultureInvariant)
        End If
    End Sub

    ''' <summary>
    ''' Row 7 must hold exactly one token. Two tokens, or a blank row (an empty array), fail with
    ''' the horsepower message and stop ProcessLines at its first step.
    ''' </summary>
    Private Function ImportHorsepower(ByVal lines As List(Of String())) As Boolean
        Dim successful As Boolean = False

        Dim linesSplit As String() = lines(7)
        Dim parsedFloat As Single
        If linesSplit.Count = 1 AndAlso ParseToSingle(linesSplit(0), parsedFloat) Then
            ' The parsed value must equal one of these Single literals exactly. For example,
            ' "0.33" matches, but "0.333" does not.
            Select Case parsedFloat
                Case 0.2F
                    ' Each case stores the enum member name, such as "OneThird". GetHorsePower and
                    ' GetDefaultAirflowMax later turn that name back into the enum.
                    HorsePower = UserMemory.HP.OneFifth.ToString()
                    successful = True
                Case 0.33F
                    HorsePower = UserMemory.HP.OneThird.ToString()
                    successful = True
                Case 0.5F
                    HorsePower = UserMemory.HP.OneHalf.ToString()
                    successful = True
                Case 0.75F
                    HorsePower = UserMemory.HP.ThreeQuarter.ToString()
                    successful = True
                Case 1.0F
                    HorsePower = UserMemory.HP.One.ToString()
                    successful = True
                Case Else
                    successful = False
            End Select
        End If

        If Not successful Then
            _importErrorMsg = "Invalid value for Horsepower"
        End If

        Return successful
    End Function

    ''' <summary>
    ''' Row 13 holds flags 1 to 6 by position and must have exactly six tokens. This step reads flag
    ''' 1 at index 0.
    ''' </summary>
    Private Function ImportLineFrequency(ByVal lines As List(Of String())) As Boolean
        Dim successful As Boolean = False

        Dim linesSplit As String() = lines(13)
        If linesSplit.Count = 6 Then
            Select Case linesSplit(0)
                Case "0"
                    ' "0" stores "High" and "1" stores "Low". Neither WriteToEE overload in this
                    ' class writes InputFrequency to memory.
                    InputFrequency = "High"
                    successful = True
                Case "1"
                    InputFrequency = "Low"
                    successful = True
            End Select
        End If

        If Not successful Then
            _importErrorMsg = "Invalid value for Flag 1 (Line Frequency)"
        End If

        Return successful
    End Function

    ''' <summary>
    ''' ContMode gets "TORQUE" or "CFM". WriteContModeToEE later sets the constant-CFM memory flag
    ''' only for "CFM", and only when memory allows it.
    ''' </summary>
    Private Function ImportRegulationMode(ByVal lines As List(Of String())) As Boolean
        Dim successful As Boolean = False

        Dim linesSplit As String() = lines(13)
        If linesSplit.Count = 6 Then
            ' Flags 4 and 5 are read as a pair. Only 0/1 and 1/0 are accepted; 0/0 and 1/1 fail.
            If (linesSplit(3) = "0" AndAlso linesSplit(4) = "1") Then           'by default, set values to 0 and 1 for torque mode
                ContMode = UserMemory.RegulationMode.TORQUE.ToString()
                successful = True
            ElseIf (linesSplit(3) = "1" AndAlso linesSplit(4) = "0") Then       'set values to 1 and 0 for CFM mode
                ContMode = UserMemory.RegulationMode.CFM.ToString()
                successful = True
            End If
        End If

        If Not successful Then
            _importErrorMsg = "Invalid value for Flag 4 (Regulation Mode)"
        End If

        Return successful
    End Function

    ''' <summary>
    ''' Flag 6 sits at index 5 of row 13. The text "True" or "False" stored here is what
    ''' Boolean.TryParse in WriteToEE expects.
    ''' </summary>
    Private Function ImportVSpdInstantOff(ByVal lines As List(Of String())) As Boolean
        Dim successful As Boolean = False

        Dim linesSplit As String() = lines(13)
        If linesSplit.Count = 6 Then
            Select Case linesSplit(5)
                Case "0"
                    VSpdInstantOff = "False"
                    successful = True
                Case "1"
                    VSpdInstantOff = "True"
                    successful = True
            End Select
        End If

        If Not successful Then
            _importErrorMsg = "Invalid value for Flag 6 (VSpd Instant Off)"
        End If

        Return successful
    End Function

    ''' <summary>
    ''' Row 14 holds flags 7 to 12 and needs exactly six tokens. Flag 10, at index 3, selects the
    ''' field select taps.
    ''' </summary>
    Private Function ImportFieldSelectTaps(ByVal lines As List(Of String())) As Boolean
        Dim successful As Boolean = False

        Dim linesSplit As String() = lines(14)
        If linesSplit.Count = 6 Then
            ' The flag 10 values run opposite to the tap names: 0 gives ICM2 and 1 gives ICM1.
            Select Case linesSplit(3)
                Case "0"
                    FieldSelectTaps = UserMemory.Field_Select_Tap.ICM2.ToString()
                    successful = True
                Case "1"
                    FieldSelectTaps = UserMemory.Field_Select_Tap.ICM1.ToString()
                    successful = True
            End Select
        End If

        If Not successful Then
            _importErrorMsg = "Invalid value for Flag 10 (Field Select Taps)"
        End If

        Return successful
    End Function

    ''' <summary>
    ''' Three rows are covered here: flag 7 on row 14, the low-speed code on row 17, and the blink
    ''' value at index 4 of row 28. The method returns at the first row that fails, so later
    ''' properties keep their earlier values.
    ''' </summary>
    Private Function ImportOutputState(ByVal lines As List(Of String())) As Boolean
        Dim successful As Boolean = False

        Dim linesSplit As String() = lines(14)
        If linesSplit.Count = 6 Then
            ' Flag 7 values 0 to 4 map to five output modes. No file code maps to Output_OFF, so
            ' an imported file never selects it.
            Select Case linesSplit(0)
                Case "0"
                    OutputState = UserMemory.Output_Mode.Output_Tach.ToString()
                    successful = True
                Case "1"
                    OutputState = UserMemory.Output_Mode.Output_Limit_Over_Speed.ToString()
                    successful = True
                Case "2"
                    OutputState = UserMemory.Output_Mode.Output_Limit_Over_Under_Speed.ToString()
                    successful = True
                Case "3"
                    OutputState = UserMemory.Output_Mode.Output_Blink.ToString()
                    successful = True
                Case "4"
                    OutputState = UserMemory.Output_Mode.Output_Limit_Under_Speed.ToString()
                    successful = True
            End Select
        End If

        If Not successful Then
            _importErrorMsg = "Invalid value for Flag 7 (Auxiliary Output State)"
            Return successful
        End If


        ' Row 17 holds two tokens. This step reads the low-speed code at index 0; ImportTestMode
        ' and ImportVSpdSlewRateOn read the aux-state value at index 1.
        linesSplit = lines(17)
        If linesSplit.Count = 2 Then
            ' The codes "0" to "15" each select a fixed table value; for example, "5" gives "233".
            ' Because the match is on text, "16", "05" or "5.0" fail.
            Select Case linesSplit(0)
                Case "0"
                    AuxOutLoSpeed = "0"
                    successful = True
                Case "1"
                    AuxOutLoSpeed = "47"
                    successful = True
                Case "2"
                    AuxOutLoSpeed = "93"
                    successful = True
                Case "3"
                    AuxOutLoSpeed = "140"
                    successful = True
                Case "4"
                    AuxOutLoSpeed = "186"
                    successful = True
                Case "5"
                    AuxOutLoSpeed = "233"
                    successful = True
                Case "6"
                    AuxOutLoSpeed = "279"
                    successful = True
                Case "7"
                    AuxOutLoSpeed = "326"
                    successful = True
                Case "8"
                    AuxOutLoSpeed = "372"
                    successful = True
                Case "9"
                    AuxOutLoSpeed = "419"
                    successful = True
                Case "10"
                    AuxOutLoSpeed = "465"
                    successful = True
                Case "11"
                    AuxOutLoSpeed = "512"
                    successful = True
                Case "12"
                    AuxOutLoSpeed = "559"
                    successful = True
                Case "13"
                    AuxOutLoSpeed = "605"
                    successful = True
                Case "14"
                    AuxOutLoSpeed = "652"
                    successful = True
                Case "15"
                    AuxOutLoSpeed = "698"
                    successful = True
            End Select
        End If

        If Not successful Then
            _importErrorMsg = "Invalid value for Auxiliary Output LoSpeed"
            Return successful
        End If

        ' Row 28 has five tokens. A1-A4 at indexes 0-3 are read later by
        ' ImportConstantAirflowValues; the blink value is index 4.
        linesSplit = lines(28)
        If linesSplit.Count = 5 Then
            Dim valOut As Integer
            ' Integer.TryParse rejects decimals, so "2.5" fails. A signed value such as "-3" is
            ' accepted and stored as "-3".
            If Integer.TryParse(linesSplit(4), valOut) Then
                AuxOutBlink = valOut.ToString()
                successful = True
            End If
        End If

        If Not successful Then
            _importErrorMsg = "Invalid value for Auxiliary Output Blink"
        End If

        Return successful
    End Function

    ''' <summary>
    ''' Flag 8 (row 14, index 1), the aux-state value (row 17, index 1) and an optional flag 21 (row
    ''' 38) are combined into one Test_Mode name.
    ''' </summary>
    Private Function ImportTestMode(ByVal lines As List(Of String())) As Boolean
        Dim successful As Boolean = False

        ' lines 15 and 18 have info regarding the file's test mode/slew mode
        Dim linesSplit14 As String() = lines(14)
        Dim linesSplit17 As String() = lines(17)

        ' tempTestMode stays 0 when flag 8 is neither "0" nor "1", so that field alone never fails
        ' the import.
        Dim tempTestMode As Integer = 0     'default value (0)
        Dim tempAuxOutState As Integer = 0  'default value (0)
        Dim tempSlewMode As Integer = 0
        Dim tempVSpdFlag21 As Integer = 0
        If (linesSplit14.Count = 6) Then
            Select Case linesSplit14(1)     'get test mode from first line
                Case "0"
                    tempTestMode = 0
                Case "1"
                    tempTestMode = 1
            End Select
        End If

        If (linesSplit17.Count = 2) Then    'get alternate output state and slew mode from bottom line
            ' Integer.TryParse sets tempAuxOutState to 0 when the token does not parse, so text
            ' such as "x" behaves like 0.
            Integer.TryParse(linesSplit17(1), tempAuxOutState)
        End If

        'in ICM2 it's possible to have Test Mode selected and Aux Output OFF at the same time
        'in ICM, when Test Mode is ON, Aux Output is always OFF
        'to handle this situation, assume test mode will always take precedence
        Select Case tempAuxOutState
            ' A value of 16, 32 or 48 sets flag 21 to 1. Any other value, such as 64 or 17, is
            ' treated as 0 for everything below.
            Case 16, 32, 48
                tempVSpdFlag21 = 1
            Case Else
                tempAuxOutState = 0
        End Select

        If (lines.Count > 38) AndAlso lines(38).Length > 0 Then
            ' When row 38 is present and not blank, it overrides the flag 21 derived above.
            ' Integer.TryParse writes 0 on failure, so an unparsable first token forces flag 21 to
            ' 0. For example, aux "16" with row 38 "0" and test "0" gives Torque_70pct.
            Integer.TryParse(lines(38)(0), tempVSpdFlag21)
        End If

        ' Only bit 16 decides slew mode here: 16 or 48 gives 1, and 0 or 32 gives 0. Bit 32 is
        ' read separately by ImportVSpdSlewRateOn.
        Select Case tempAuxOutState
            Case 0, 32
                tempSlewMode = 0
            Case 16, 48
                tempSlewMode = 1
            Case Else
                tempSlewMode = 0
        End Select

        ' With flag 21 = 0, test flag 0 gives Torque_70pct and 1 gives Force_Blink. With flag 21 =
        ' 1, test 0 plus bit 16 gives Freeze; otherwise the result is as for 0. With flag 21 >= 2,
        ' test 1 plus bit 16 gives Un_Used. A negative flag 21 matches no branch and fails.
        If tempVSpdFlag21 = 0 Then
            If (tempTestMode = 0) Then
                successful = True
                TestMode = UserMemory.Test_Mode.Torque_70pct.ToString()
            ElseIf (tempTestMode = 1) Then
                TestMode = UserMemory.Test_Mode.Force_Blink.ToString()
                successful = True
            End If
        ElseIf tempVSpdFlag21 = 1 Then
            ' Example: test "0", aux "16" and no row 38 give flag 21 = 1 and slew = 1, so Freeze
            ' is chosen.
            If (tempTestMode = 0) Then
                If (tempSlewMode = 0) Then
                    TestMode = UserMemory.Test_Mode.Torque_70pct.ToString()
                    successful = True
                ElseIf (tempSlewMode = 1) Then
                    TestMode = UserMemory.Test_Mode.Freeze.ToString()
                    successful = True
                End If
            ElseIf (tempTestMode = 1) Then
                TestMode = UserMemory.Test_Mode.Force_Blink.ToString()
                successful = True
            End If
        ElseIf tempVSpdFlag21 > 1 Then
            If (tempTestMode = 0) Then          'test not 1
                If (tempSlewMode = 0) Then
                    TestMode = UserMemory.Test_Mode.Torque_70pct.ToString()
                    successful = True
                ElseIf (tempSlewMode = 1) Then
                    TestMode = UserMemory.Test_Mode.Freeze.ToString()
                    successful = True
                End If
            ElseIf (tempTestMode = 1) Then      'test == 1
                If (tempSlewMode = 0) Then
                    TestMode = UserMemory.Test_Mode.Force_Blink.ToString()
                    successful = True
                ElseIf (tempSlewMode = 1) Then
                    ' Example: test "1", aux "48" and a row 38 starting with "2" give flag 21 = 2
                    ' and slew = 1, so the result is Un_Used.
                    TestMode = UserMemory.Test_Mode.Un_Used.ToString()
                    successful = True
                End If
            End If

        End If

        If Not successful Then
            _importErrorMsg = "Invalid value for Flag8 and/or Flag21 (Test Mode)"
        End If

        Return successful
    End Function

    Private Function ImportVSpdSlewRateOn(ByVal lines As List(Of String())) As Boolean
        Dim successful As Boolean = False

        Dim linesSplit As String() = lines(17)
        Dim slewMode As Integer = 0
        If (linesSplit.Count = 2) Then
            ' A failed parse sets slewMode to 0. A missing second token leaves it at its initial
            ' 0, and both cases end in "False" below.
            Integer.TryParse(linesSplit(1), slewMode)
        End If

        ' Values with bit 32 set (32, 48) turn the slew rate on. Everything else gives False,
        ' including a missing or unparsable field, so this step always succeeds.
        Select Case slewMode
            Case 32, 48
                VSpdSlewRate = "True"
                successful = True
            Case 0, 16
                VSpdSlewRate = "False"
                successful = True
            Case Else
                VSpdSlewRate = "False"
                successful = True
        End Select

        If Not successful Then
            _importErrorMsg = "Invalid value for Flag20 (VSpd Slew Rate On)"
        End If

        Return successful
    End Function

    Private Function ImportOperatingMode(ByVal lines As List(Of String())) As Boolean
        Dim successful As Boolean = False

        Dim linesSplit As String() = lines(14)
        If linesSplit.Count = 6 Then
            ' Flag 9: 0 gives AUTOSWITCH, 1 gives PWM_5P0 and 2 gives TSTAT. GetOpMode later turns
            ' these names into 3, 4 and 1.
            Select Case linesSplit(2)
                Case "0"
                    OpMode = UserMemory.OperatingMode.AUTOSWITCH.ToString()
                    successful = True
                Case "1"
                    OpMode = UserMemory.OperatingMode.PWM_5P0.ToString()
                    successful = True
                Case "2"
                    OpMode = UserMemory.OperatingMode.TSTAT.ToString()
                    successful = True
            End Select
        End If

        If Not successful Then
            _importErrorMsg = "Invalid value for Flag9 (Operating Mode)"
        End If

        Return successful
    End Function

    ''' <summary>
    ''' Flag 11 sits at index 4 of row 14: "0" gives Master and "1" gives Non_Master. WriteLineGToEE
    ''' matches those names.
    ''' </summary>
    Private Function ImportLineG(ByVal lines As List(Of String())) As Boolean
        Dim successful As Boolean = False

        Dim linesSplit As String() = lines(14)
        If linesSplit.Count = 6 Then
            Select Case linesSplit(4)
                Case "0"
                    LineG = UserMemory.Line_Master_Mode.Master.ToString()
                    successful = True
                Case "1"
                    LineG = UserMemory.Line_Master_Mode.Non_Master.ToString()
                    successful = True
            End Select
        End If

        If Not successful Then
            _importErrorMsg = "Invalid value for Flag11 (Line G)"
        End If

        Return successful
    End Function

    ''' <summary>
    ''' Flag 12 sits at index 5 of row 14. It takes three values, 0 to 2, unlike the two-valued
    ''' flags beside it.
    ''' </summary>
    Private Function ImportAlternateWMode(ByVal lines As List(Of String())) As Boolean
        Dim successful As Boolean = False

        Dim linesSplit As String() = lines(14)
        If linesSplit.Count = 6 Then
            Select Case linesSplit(5)
                Case "0"
                    VSpdAlternateW = UserMemory.Alternate_W_Mode.Normal.ToString()
                    successful = True
                Case "1"
                    VSpdAlternateW = UserMemory.Alternate_W_Mode.HP_Cool_Delay.ToString()
                    successful = True
                Case "2"
                    VSpdAlternateW = UserMemory.Alternate_W_Mode.Back.ToString()
                    successful = True
            End Select
        End If

        If Not successful Then
            _importErrorMsg = "Invalid value for Flag12 (Alternate W Mode)"
        End If

        Return successful
    End Function

    ''' <summary>
    ''' Row 15 needs exactly seven tokens. Flag 16 sits at index 3, after the three heat-pump
    ''' run-mode flags.
    ''' </summary>
    Private Function ImportRotation(ByVal lines As List(Of String())) As Boolean
        Dim successful As Boolean = False

        Dim linesSplit As String() = lines(15)
        If linesSplit.Count = 7 Then
            Select Case linesSplit(3)
                ' The file's 0 means CCW and 1 means CW. RotDir then stores CW as 0 and CCW as 1,
                ' so a file value of 0 reaches memory as 1.
                Case "0"
                    t1RotDir = UserMemory.Rotation_Direction.CCW.ToString()
                    successful = True
                Case "1"
                    t1RotDir = UserMemory.Rotation_Direction.CW.ToString()
                    successful = True
            End Select
        End If

        If Not successful Then
            _importErrorMsg = "Invalid value for Flag16 (Rotation Direction)"
        End If

        Return successful
    End Function

    ''' <summary>
    ''' Flag 17 sits at index 4 of row 15, which must hold seven tokens.
    ''' </summary>
    Private Function ImportHPAuxHeat(ByVal lines As List(Of String())) As Boolean
        Dim successful As Boolean = False

        Dim linesSplit As String() = lines(15)
        If linesSplit.Count = 7 Then
            Select Case linesSplit(4)
                Case "0"
                    ' Stored as "True" or "False" because WriteToEE reads it back with
                    ' Boolean.TryParse.
                    HPAuxHeat = "False"
                    successful = True
                Case "1"
                    HPAuxHeat = "True"
                    successful = True
            End Select
        End If

        If Not successful Then
            _importErrorMsg = "Invalid value for Flag17 (Heat Pump plus Auxiliary Heat)"
        End If

        Return successful
    End Function

    ''' <summary>
    ''' Flag 18 sits at index 5 of row 15. "0" gives Cool and "1" gives Heat, the names
    ''' WriteLineOToEE matches.
    ''' </summary>
    Private Function ImportLineO(ByVal lines As List(Of String())) As Boolean
        Dim successful As Boolean = False

        Dim linesSplit As String() = lines(15)
        If linesSplit.Count = 7 Then
            Select Case linesSplit(5)
                Case "0"
                    LineO = UserMemory.Function_Mode.Cool.ToString()
                    successful = True
                Case "1"
                    LineO = UserMemory.Function_Mode.Heat.ToString()
                    successful = True
            End Select
        End If

        If Not successful Then
            _importErrorMsg = "Invalid value for Flag18 (Line O)"
        End If

        Return successful
    End Function

    ''' <summary>
    ''' Flags 13-15, at indexes 0-2 of row 15, set the heat-pump run mode of pre-run, short-run and
    ''' off-delay. They are checked in order, so a bad short-run flag leaves the pre-run mode
    ''' already written.
    ''' </summary>
    Private Function ImportProfileHPRunModes(ByVal lines As List(Of String())) As Boolean
        Dim successful As Boolean = False

        Dim linesSplit As String() = lines(15)
        If linesSplit.Count = 7 Then
            Select Case linesSplit(0)
                Case "0"
                    Profiles.HeatPumpRunMode(Profile.Profile_Run.PreRun) = Profile.Profile_Heat_Pump_Run_Mode.Skip
                Case "1"
                    Profiles.HeatPumpRunMode(Profile.Profile_Run.PreRun) = Profile.Profile_Heat_Pump_Run_Mode.Same_As_Cool
                Case Else
                    _importErrorMsg = "Invalid value for Flag13 (Pre-Run Heat Pump Mode)"
                    Return False
            End Select

            Select Case linesSplit(1)
                Case "0"
                    Profiles.HeatPumpRunMode(Profile.Profile_Run.ShortRun) = Profile.Profile_Heat_Pump_Run_Mode.Skip
                Case "1"
                    Profiles.HeatPumpRunMode(Profile.Profile_Run.ShortRun) = Profile.Profile_Heat_Pump_Run_Mode.Same_As_Cool
                Case Else
                    _importErrorMsg = "Invalid value for Flag14 (Short-Run Heat Pump Mode)"
                    Return False
            End Select

            Select Case linesSplit(2)
                Case "0"
                    Profiles.HeatPumpRunMode(Profile.Profile_Run.OffDelay) = Profile.Profile_Heat_Pump_Run_Mode.Skip
                Case "1"
                    Profiles.HeatPumpRunMode(Profile.Profile_Run.OffDelay) = Profile.Profile_Heat_Pump_Run_Mode.Same_As_Cool
                Case Else
                    _importErrorMsg = "Invalid value for Flag15 (Off-Delay Heat Pump Mode)"
                    Return False
            End Select

            successful = True
        End If

        Return successful
    End Function

    ''' <summary>
    ''' Row 39 is optional: files with fewer than 40 lines default to Cool. A row that is present
    ''' must be a single "0" or "1".
    ''' </summary>
    Private Function ImportProfileSelectFieldMode(ByVal lines As List(Of String())) As Boolean
        Dim successful As Boolean = False

        If lines.Count() < 40 Then
            Profiles.ProfileSelectFieldMode = UserMemory.Function_Mode.Cool     'default to COOL
            successful = True
        Else
            Dim linesSplit As String() = lines(39)
            If linesSplit.Count = 1 Then
                Select Case linesSplit(0)
                    Case "0"
                        Profiles.ProfileSelectFieldMode = UserMemory.Function_Mode.Cool
                        successful = True
                    Case "1"
                        Profiles.ProfileSelectFieldMode = UserMemory.Function_Mode.Heat
                        successful = True
                End Select
            End If
        End If

        Return successful
    End Function

    Private Function ImportProfileSlewRates(ByVal lines As List(Of String())) As Boolean
        Dim slewRate As UserMemory.Slew_Rate
        Dim successful As Boolean = True

        ' Row 27 lists the heat, cool, heat-pump and emergency slew rates as the literal values 0,
        ' 15, 30 or 60. Each field is tried even after one fails, so valid fields are still
        ' written and only the return value records the failure.
        Dim linesSplit As String() = lines(27)          'load 'CONFIGURABLE' profile's slew rates
        If (linesSplit.Count = 4) Then
            If TryParseProfileSlewRate(linesSplit(0), slewRate) Then    'Heat - first row
                Profiles.SlewRates(Profile.Profile_Slew_Rate_Mode.Heat) = slewRate
            Else
                successful = False
            End If

            If TryParseProfileSlewRate(linesSplit(1), slewRate) Then    'Cool - second row
                Profiles.SlewRates(Profile.Profile_Slew_Rate_Mode.Cool) = slewRate
            Else
                successful = False
            End If

            If TryParseProfileSlewRate(linesSplit(2), slewRate) Then    'Heat Pump - third row
                Profiles.SlewRates(Profile.Profile_Slew_Rate_Mode.Heat_Pump) = slewRate
            Else
                successful = False
            End If

            If TryParseProfileSlewRate(linesSplit(3), slewRate) Then    'Emergency - fourth row
                Profiles.SlewRates(Profile.Profile_Slew_Rate_Mode.Emergency) = slewRate
            Else
                successful = False
            End If
        Else
            successful = False
        End If

        If lines.Count() > 42 Then
            ' Row 42 holds three tokens: the off slew rate here at index 0, the alternate-K flag
            ' at index 1 and the forced-EM flag at index 2. The same row is read again by two
            ' later steps.
            linesSplit = lines(42)          'load 'OFF' profile's slew rates
            If (linesSplit.Count = 3) Then
                Select Case linesSplit(0)   'get slew rate mode
                    Case "0"
                        Profiles.SlewRates(Profile.Profile_Slew_Rate_Mode.Off) = UserMemory.Slew_Rate.S0
                    Case "1"
                        Profiles.SlewRates(Profile.Profile_Slew_Rate_Mode.Off) = UserMemory.Slew_Rate.S1
                    Case Else
                        successful = False
                End Select
            Else
                successful = False
            End If
        Else
            'if line 42 doesn't exist, set the OFF RR to S0 by default
            Profiles.SlewRates(Profile.Profile_Slew_Rate_Mode.Off) = UserMemory.Slew_Rate.S0
            'do not set successful to false in this situation
            'it is possible for line 42 to not read and the state of the model to still be valid
        End If


        Return successful
    End Function

    Private Function ImportAltMultipliers(ByVal lines As List(Of String())) As Boolean
        Dim successful As Boolean = False

        ' A count below 43 means index 42 is absent, so AltKMultipliers defaults to False.
        If lines.Count() < 43 Then      '42 is last line in old file format - set to false for backwards compatibility
            AltKMultipliers = "False"
            successful = True
        Else
            Dim linesSplit As String() = lines(42)
            If linesSplit.Count = 3 Then
                Select Case linesSplit(1)
                    Case "0"
                        AltKMultipliers = "False"
                        successful = True
                    Case "1"
                        AltKMultipliers = "True"
                        successful = True
                End Select
            End If

            If Not successful Then
                _importErrorMsg = "Invalid value for AltKMultipliers value"
            End If
        End If

        Return successful
    End Function

    ''' <summary>
    ''' The forced-EM flag is index 2 of row 42. As with the alternate-K flag, a file without row 42
    ''' stores "False".
    ''' </summary>
    Private Function ImportForceEMMode(ByVal lines As List(Of String())) As Boolean
        Dim successful As Boolean = False

        If lines.Count() < 43 Then      '42 is last line in old file format - set to false for backwards compatibility
            ForcedEM = "False"
            successful = True
        Else
            Dim linesSplit As String() = lines(42)
            If linesSplit.Count = 3 Then
                Select Case linesSplit(2)
                    Case "0"
                        ForcedEM = "False"
                        successful = True
                    Case "1"
                        ForcedEM = "True"
                        successful = True
                End Select
            End If

            If Not successful Then
                _importErrorMsg = "Invalid value for Forced EM value"
            End If

        End If

        Return successful
    End Function

    ''' <summary>
    ''' Copies up to four label rows, 31-34, into m_Label. ImportModel kept these rows whole, so
    ''' each is a one-element array and its text is appended unsplit, with the inner loop adding no
    ''' separator.
    ''' </summary>
    Private Function ImportLabel(ByVal lines As List(Of String())) As Boolean
        Dim successful As Boolean = False

        'The label not entered does not raise an error. Therefore, if the point of origin is not there, then do not go further ahead.
        If lines.Count() < 32 Then
            successful = True
            Return successful
        End If

        'After checking the point of origin, if next four lines for label are blank then return with successful = True
        Dim index() As Integer = {31, 32, 33, 34}
        For n As Integer = 0 To index.Count() - 1
            ' A row past the end of the list ends the loop, and the later label entries keep their
            ' values. For example, a 33-line file copies rows 31 and 32 only.
            If index(n) >= lines.Count OrElse lines(index(n)).Length = 0 Then
                successful = True
                Exit For
            End If

            Dim linesSplit As String() = lines(index(n))    'The next four line from original HEX file will be split by spaces
            For Each splitSegment As String In linesSplit
                ' Segments are added to the end of the existing m_Label entry rather than
                ' replacing it.
                m_Label(n) = m_Label(n) & splitSegment
                If Array.IndexOf(linesSplit, splitSegment) <> linesSplit.Count() - 1 Then 'The last splited text shoudn't have any space so it is compared against the total count of splited segment minus one
                    m_Label(n) = m_Label(n) & " "
                End If
            Next

            successful = True
            If Not successful Then
                _importErrorMsg = "Invalid value for label"
                Exit For
            End If
        Next

        Return successful
    End Function

    Private Function ImportLabelDist(ByVal lines As List(Of String())) As Boolean
        Dim successful As Boolean = False

        ' Files with fewer than 44 lines have no distributor label, and the import succeeds
        ' without one.
        If lines.Count < 44 Then
            successful = True
            Return successful
        End If

        ' The distributor rows 43-46 were split on whitespace. Rejoining the segments with single
        ' spaces therefore collapses runs of spaces.
        Dim index() As Integer = {43, 44, 45, 46}
        ' These rows were tokenised, so a blank line is an empty array and ends the loop, like a
        ' missing row. For example, rows 43 and 44 filled and row 45 blank copy two rows and leave
        ' entries 2 and 3 unchanged.
        For n As Integer = 0 To index.Count() - 1
            If index(n) >= lines.Count OrElse lines(index(n)).Length = 0 Then
                successful = True
                Exit For
            End If

            Dim linesSplit As String() = lines(index(n))
            For Each splitSegment As String In linesSplit
                m_LabelDist(n) = m_LabelDist(n) & splitSegment
                If Array.IndexOf(linesSplit, splitSegment) <> linesSplit.Count() - 1 Then
                    m_LabelDist(n) = m_LabelDist(n) & " "
                End If
            Next
            successful = True
            If Not successful Then
                _importErrorMsg = "Invalid value for label"
                Exit For
            End If
        Next

        Return successful
    End Function

    ''' <summary>
    ''' Row 16 holds exactly two numbers: the high-limit speed and the rate, which is stored times
    ''' four. Both fields are tried, so a bad rate still lets the speed be stored.
    ''' </summary>
    Private Function ImportHiSpeedLimits(ByVal lines As List(Of String())) As Boolean
        Dim successful As Boolean = True

        Dim floatVal1 As Single = 0.0F
        Dim floatVal2 As Single = 0.0F

        Dim linesSplit As String() = lines(16)
        If linesSplit.Count = 2 Then
            If ParseToSingle(linesSplit(0), floatVal1) Then
                HiLimitSpeed = floatVal1.ToString()
            Else
                successful = False
            End If

            If ParseToSingle(linesSplit(1), floatVal2) Then
                ' Rates above 15 are clamped to 14, not 15, before scaling by 4. For example, 10
                ' gives "40", 15 gives "60" and 16 gives "56".
                If (floatVal2 > 15.0F) Then floatVal2 = 14.0F
                HiLimitRate = (floatVal2 * 4.0F).ToString()
            Else
                successful = False
            End If
        Else
            successful = False
        End If

        If Not successful Then
            _importErrorMsg = "Invalid value for Hi Speed Limit values"
        End If

        Return successful
    End Function

    ''' <summary>
    ''' Row 18 holds six K multipliers in this order: fan, dehumidify, two-speed high, two-speed
    ''' low, combination and emergency. All six are tried, and any failure sets the shared message
    ''' once at the end.
    ''' </summary>
    Private Function ImportMultK(ByVal lines As List(Of String())) As Boolean
        Dim successful As Boolean = True
        Dim nextVal As Single

        Dim linesSplit As String() = lines(18)
        If linesSplit.Count = 6 Then
            If ParseToSingle(linesSplit(0), nextVal) Then
                Mult_K_Fan = nextVal.ToString
            Else
                successful = False
            End If

            If ParseToSingle(linesSplit(1), nextVal) Then
                Mult_K_DeHum = nextVal.ToString
            Else
                successful = False
            End If

            If ParseToSingle(linesSplit(2), nextVal) Then
                Mult_K_2SpeedHi = nextVal.ToString
            Else
                successful = False
            End If

            If ParseToSingle(linesSplit(3), nextVal) Then
                Mult_K_2SpeedLo = nextVal.ToString
            Else
                successful = False
            End If

            If ParseToSingle(linesSplit(4), nextVal) Then
                Mult_K_Comb = nextVal.ToString
            Else
                successful = False
            End If

            If ParseToSingle(linesSplit(5), nextVal) Then
                Mult_K_Emergency = nextVal.ToString
            Else
                successful = False
            End If
        End If

        If Not successful Then
            _importErrorMsg = "Invalid value for Multiplier K Values"
        End If

        Return successful
    End Function

    ''' <summary>
    ''' Row 29 supplies the airflow maximum when the file reaches it; shorter files use the
    ''' horsepower default. That default is why ImportHorsepower must already have run.
    ''' </summary>
    Private Function ImportConstantAirflowValues(ByVal lines As List(Of String())) As Boolean
        Dim successful As Boolean = True

        Dim linesSplit As String()
        Dim nextFloatVal As Single = 0.0F

        If lines.Count > 29 Then
            linesSplit = lines(29)
            ' A blank row 29 is an empty token array and fails, unlike a file that ends before row
            ' 29.
            If linesSplit.Count = 1 Then
                If ParseToSingle(linesSplit(0), nextFloatVal) Then
                    AirflowDemandMax = nextFloatVal.ToString()
                Else
                    successful = False
                End If
            Else
                successful = False
            End If
        Else
            ' For example, HorsePower "OneHalf" gives "1400" and "One" gives "2400".
            AirflowDemandMax = GetDefaultAirflowMax().ToString()
        End If

        ' A1-A4 come from indexes 0-3 of row 28. Index 4 of the same row was already taken as the
        ' blink value by ImportOutputState.
        linesSplit = lines(28)                    'CFM Constants
        Dim nextSingle As Single
        If linesSplit.Count = 5 Then
            If ParseToSingle(linesSplit(0), nextSingle) Then
                A1 = nextSingle.ToString()
            Else
                successful = False
            End If

            If ParseToSingle(linesSplit(1), nextSingle) Then
                A2 = nextSingle.ToString()
            Else
                successful = False
            End If

            If ParseToSingle(linesSplit(2), nextSingle) Then
                A3 = nextSingle.ToString()
            Else
                successful = False
            End If

            If ParseToSingle(linesSplit(3), nextSingle) Then
                A4 = nextSingle.ToString()
            Else
                successful = False
            End If
        Else
            successful = False
        End If

        If Not successful Then
            _importErrorMsg = "Invalid value for a Constant Airflow value"
        End If

        Return successful
    End Function

    ''' <summary>
    ''' Returns the default airflow maximum per horsepower. Enum.Parse throws if HorsePower is empty
    ''' or not a member name, and unmapped members throw below. ImportModel catches both.
    ''' </summary>
    Private Function GetDefaultAirflowMax() As Short
        Select Case CType([Enum].Parse(GetType(UserMemory.HP), HorsePower), UserMemory.HP)
            Case UserMemory.HP.One
                Return 2400
            Case UserMemory.HP.ThreeQuarter
                Return 2200
            Case UserMemory.HP.OneHalf
                Return 1400
            Case UserMemory.HP.OneThird
                Return 1200
            Case UserMemory.HP.OneFifth
                Return 1000
            Case Else
                Throw New Exception("Horsepower value is not supported")
        End Select
    End Function

    ''' <summary>
    ''' Row 40 is optional: files with fewer than 41 lines store "0". A present row must be one
    ''' number within the range below.
    ''' </summary>
    Private Function ImportDemandFloor(ByVal lines As List(Of String())) As Boolean
        Dim successful As Boolean = True

        Dim linesSplit As String()
        Dim nextFloatVal As Single

        If lines.Count < 41 Then
            DemandFloor = "0"
            successful = True
        Else
            linesSplit = lines(40)              'Demand Floor
            If linesSplit.Count = 1 Then
                If ParseToSingle(linesSplit(0), nextFloatVal) Then
                    ' The range is inclusive at both ends: 0 and 15 pass, while -0.1 and 15.5
                    ' fail.
                    If (0 <= nextFloatVal) AndAlso (nextFloatVal <= 15) Then        'Demand Floor should be between 0 and 15
                        ' Math.Round rounds halves to even, so 2.5 gives "2", 3.5 gives "4" and
                        ' 14.5 gives "14".
                        DemandFloor = Math.Round(nextFloatVal).ToString()
                    Else
                        successful = False
                    End If
                Else
                    successful = False
                End If

            Else
                successful = False
            End If
        End If

        If Not successful Then
            _importErrorMsg = "Invalid value for a Demand Floor value"

        End If

        Return successful
    End Function

    ''' <summary>
    ''' Row 41 holds the cool, heat, heat-pump and emergency zone values. Files with fewer than 42
    ''' lines store "7" for all four, the same result as a file value of 8 after the subtraction
    ''' below.
    ''' </summary>
    Private Function ImportMultKZones(ByVal lines As List(Of String())) As Boolean
        Dim successful As Boolean = True

        Dim linesSplit As String()
        Dim nextFloatVal As Single

        If lines.Count() < 42 Then
            Mult_K_Zone_Cool = "7"
            Mult_K_Zone_Emergency = "7"
            Mult_K_Zone_Heat = "7"
            Mult_K_Zone_HeatPump = "7"
            successful = True
        Else
            linesSplit = lines(41)              'Multiplier K Zone
            If linesSplit.Count = 4 Then
                If ParseToSingle(linesSplit(0), nextFloatVal) Then
                    ' File zone values are one higher than the stored value; a file value of 8 is
                    ' stored as "7".
                    Mult_K_Zone_Cool = (nextFloatVal - 1).ToString
                Else
                    successful = False
                End If
                If ParseToSingle(linesSplit(1), nextFloatVal) Then
                    Mult_K_Zone_Heat = (nextFloatVal - 1).ToString
                Else
                    successful = False
                End If
                If ParseToSingle(linesSplit(2), nextFloatVal) Then
                    Mult_K_Zone_HeatPump = (nextFloatVal - 1).ToString
                Else
                    successful = False
                End If
                If ParseToSingle(linesSplit(3), nextFloatVal) Then
                    Mult_K_Zone_Emergency = (nextFloatVal - 1).ToString
                Else
                    successful = False
                End If
            End If
            If Not successful Then
                _importErrorMsg = "Invalid value for Multiplier K Zone Values"
            End If
        End If

        Return successful
    End Function

    ''' <summary>
    ''' Rows 21-26 hold one profile each, but not in order. A-D come from rows 22-25, E from row 21
    ''' and F from row 26.
    ''' </summary>
    Private Function ImportProfiles(ByVal lines As List(Of String())) As Boolean
        Dim linesSplit As String()
        Dim lineNumbers() As Integer = {22, 23, 24, 25, 21, 26}    'Import Profile Data - lines 22 to 26 of the profile
        Dim profileTypes() As Profile.Profile_Type = {Profile.Profile_Type.A, Profile.Profile_Type.B, Profile.Profile_Type.C, Profile.Profile_Type.D, Profile.Profile_Type.E, Profile.Profile_Type.F}

        Dim demand As Byte
        Dim time As Single
        ' Each line holds pre-run time, pre-run demand, short-run time, short-run demand,
        ' off-delay time and off-delay demand. A field that fails to parse stops the loop, and
        ' values already written to earlier profiles and fields remain.
        Dim j As Integer
        ' The two arrays have six entries, so this loop relies on Profiles holding six profiles.
        For j = 0 To Profiles.Count - 1    'Profile A to F are in line 21 to 26 in .hex file
            linesSplit = lines(lineNumbers(j))
            ' A row without exactly six tokens is skipped, and that profile keeps its current
            ' values.
            If (linesSplit.Count = 6) Then
                Dim currentProfile As Profile = Profiles(profileTypes(j))
                ' Times must be whole numbers from 0 to 15, and demands whole numbers from 0 to
                ' 255. The first invalid field exits the loop with j still pointing at this
                ' profile.
                If Not TryParseDelayTime(linesSplit(0), time) Then Exit For
                currentProfile(Profile.Profile_Run.PreRun).Time = time
                If Not TryParseDemandLevel(linesSplit(1), demand) Then Exit For
                currentProfile(Profile.Profile_Run.PreRun).Demand = demand
                If Not TryParseDelayTime(linesSplit(2), time) Then Exit For
                currentProfile(Profile.Profile_Run.ShortRun).Time = time
                If Not TryParseDemandLevel(linesSplit(3), demand) Then Exit For
                currentProfile(Profile.Profile_Run.ShortRun).Demand = demand
                If Not TryParseDelayTime(linesSplit(4), time) Then Exit For
                currentProfile(Profile.Profile_Run.OffDelay).Time = time
                If Not TryParseDemandLevel(linesSplit(5), demand) Then Exit For
                currentProfile(Profile.Profile_Run.OffDelay).Demand = demand
            End If
        Next

        ' A For loop that finishes normally leaves j at Profiles.Count, one past the last index,
        ' so a smaller j means Exit For was taken. For example, a bad field in profile C leaves j
        ' = 2.
        If j < Profiles.Count Then
            _importErrorMsg = "Invalid value for Profile data"
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Rows 8-12 give the five demand modes in order, each with four tap values, TA to TD. Values
    ''' are formatted to two decimals in the current culture, so 1.234 becomes 1.23.
    ''' </summary>
    Private Function ImportVSpdDemandTable(ByVal lines As List(Of String())) As Boolean
        Dim successful As Boolean = True
        Dim linesSplit As String()
        Dim lineNumbers() As Integer = {8, 9, 10, 11, 12}
        Dim modes() As UserMemory.Demand_Mode = {UserMemory.Demand_Mode.Min_AltK2SpdLo, UserMemory.Demand_Mode.Max_AltKEm, UserMemory.Demand_Mode.Cool, UserMemory.Demand_Mode.Heat_Pump, UserMemory.Demand_Mode.Back_Up}

        Dim demandVal As Single
        For i As Integer = 0 To modes.Count() - 1
            linesSplit = lines(lineNumbers(i))
            ' A row without exactly four tokens is skipped, and its cells keep their previous
            ' text.
            If (linesSplit.Count = 4) Then
                ' The first unparsable value stops the whole table. Cells already written keep
                ' their new text.
                If ParseToSingle(linesSplit(0), demandVal) Then
                    Demand(UserMemory.Tap.TA, modes(i)) = demandVal.ToString("F2")
                Else
                    successful = False
                    Exit For
                End If

                If ParseToSingle(linesSplit(1), demandVal) Then
                    Demand(UserMemory.Tap.TB, modes(i)) = demandVal.ToString("F2")
                Else
                    successful = False
                    Exit For
                End If

                If ParseToSingle(linesSplit(2), demandVal) Then
                    Demand(UserMemory.Tap.TC, modes(i)) = demandVal.ToString("F2")
                Else
                    successful = False
                    Exit For
                End If

                If ParseToSingle(linesSplit(3), demandVal) Then
                    Demand(UserMemory.Tap.TD, modes(i)) = demandVal.ToString("F2")
                Else
                    successful = False
                    Exit For
                End If


            End If
        Next

        Return successful
    End Function

    ''' <summary>
    ''' Row 19 holds six maximum ratios and row 20 six minimum ratios. Both follow the same order:
    ''' variable speed, fan, normal humidity, high humidity, heat pump and backup.
    ''' </summary>
    Private Function ImportAdjustFactors(ByVal lines As List(Of String())) As Boolean
        Dim successful As Boolean = True
        Dim linesSplit As String()

        'Line 20 in 2P3 .hex file is Adjust Factor Max values
        linesSplit = lines(19)
        ' Adjust factors are kept as the step code 0-3, not the ratio. WriteToEE writes that code
        ' back with Byte.TryParse.
        Dim nextAdjFactor As Short
        ' When a row lacks six tokens, none of its six factors is changed.
        If (linesSplit.Count = 6) Then
            If TryParseAdjustFactorMax(linesSplit(0), nextAdjFactor) Then
                AdjFctr_VSpd_Hi = nextAdjFactor.ToString()
            Else
                successful = False
            End If

            If TryParseAdjustFactorMax(linesSplit(1), nextAdjFactor) Then
                AdjFctr_Fan_Hi = nextAdjFactor.ToString()
            Else
                successful = False
            End If

            If TryParseAdjustFactorMax(linesSplit(2), nextAdjFactor) Then
                AdjFctr_HumNorm_Hi = nextAdjFactor.ToString()
            Else
                successful = False
            End If

            If TryParseAdjustFactorMax(linesSplit(3), nextAdjFactor) Then
                AdjFctr_HumHi_Hi = nextAdjFactor.ToString()
            Else
                successful = False
            End If

            If TryParseAdjustFactorMax(linesSplit(4), nextAdjFactor) Then
                AdjFctr_HPmp_Hi = nextAdjFactor.ToString()
            Else
                successful = False
            End If

            If TryParseAdjustFactorMax(linesSplit(5), nextAdjFactor) Then
                AdjFctr_Back_Hi = nextAdjFactor.ToString()
            Else
                successful = False
            End If
        End If

        ' Minimum ratios use the mirrored table, so 0.9 gives code 1 and 0.85 gives code 3.
        linesSplit = lines(20)           'Adjust Factor Min
        If (linesSplit.Count = 6) Then
            If TryParseAdjustFactorMin(linesSplit(0), nextAdjFactor) Then
                AdjFctr_VSpd_Lo = nextAdjFactor.ToString()
            Else
                successful = False
            End If

            If TryParseAdjustFactorMin(linesSplit(1), nextAdjFactor) Then
                AdjFctr_Fan_Lo = nextAdjFactor.ToString()
            Else
                successful = False
            End If

            If TryParseAdjustFactorMin(linesSplit(2), nextAdjFactor) Then
                AdjFctr_HumNorm_Lo = nextAdjFactor.ToString()
            Else
                successful = False
            End If

            If TryParseAdjustFactorMin(linesSplit(3), nextAdjFactor) Then
                AdjFctr_HumHi_Lo = nextAdjFactor.ToString()
            Else
                successful = False
            End If

            If TryParseAdjustFactorMin(linesSplit(4), nextAdjFactor) Then
                AdjFctr_HPmp_Lo = nextAdjFactor.ToString()
            Else
                successful = False
            End If

            If TryParseAdjustFactorMin(linesSplit(5), nextAdjFactor) Then
                AdjFctr_Back_Lo = nextAdjFactor.ToString()
            Else
                successful = False
            End If
        End If

        If Not successful Then
            _importErrorMsg = "Invalid value for Adjust Factor values"
        End If

        Return successful
    End Function

    ''' <summary>
    ''' Byte.TryParse accepts whole numbers 0-255. On failure demandVal keeps whatever value it had.
    ''' </summary>
    Private Function TryParseDemandLevel(ByVal demandStr As String, ByRef demandVal As Byte) As Boolean
        Dim successful As Boolean = False

        Dim outVal As Byte
        If Byte.TryParse(demandStr, outVal) Then
            demandVal = outVal
            successful = True
        End If

        Return successful
    End Function

    ''' <summary>
    ''' Accepts whole numbers 0 to 15 inclusive; "1.5" and "16" fail.
    ''' </summary>
    Private Function TryParseDelayTime(ByVal timeStr As String, ByRef timeVal As Single) As Boolean
        Dim successful As Boolean = False

        Dim outVal As Integer
        If Integer.TryParse(timeStr, outVal) Then
            If (outVal >= 0) And (outVal <= 15) Then
                ' The integer is widened to Single, so "12" gives 12.0. The profile's Time takes
                ' the Single value.
                timeVal = outVal
                successful = True
            End If
        End If

        Return successful
    End Function

    ''' <summary>
    ''' Only the exact strings "0", "15", "30" and "60" are accepted, mapped to S0 to S3. Text such
    ''' as "015" or "60.0" fails and leaves slewRateVal unchanged.
    ''' </summary>
    Private Function TryParseProfileSlewRate(ByVal slewRateStr As String, ByRef slewRateVal As UserMemory.Slew_Rate) As Boolean
        Dim successful As Boolean = False

        Select Case slewRateStr
            Case "0"
                slewRateVal = UserMemory.Slew_Rate.S0
                successful = True
            Case "15"
                slewRateVal = UserMemory.Slew_Rate.S1
                successful = True
            Case "30"
                slewRateVal = UserMemory.Slew_Rate.S2
                successful = True
            Case "60"
                slewRateVal = UserMemory.Slew_Rate.S3
                successful = True
        End Select

        Return successful

    End Function

    ''' <summary>
    ''' Maps the ratio to a code: up to 1.0 gives 0, 1.1 gives 1, 1.125 gives 2 and 1.15 gives 3.
    ''' Each threshold sits 0.001 above its nominal value so that single-precision rounding still
    ''' lands in the intended step. Anything below 1.001, including 0.9 or a negative value, gives
    ''' 0; 1.151 and above fails.
    ''' </summary>
    Private Function TryParseAdjustFactorMax(ByVal adjFactorStr As String, ByRef adjFactorVal As Short) As Boolean
        Dim successful As Boolean = False

        'allow different formatting for 1.125 and .875
        If adjFactorStr = "1.12" Then
            adjFactorStr = "1.125"
        ElseIf adjFactorStr = ".88" Then
            adjFactorStr = ".875"
        End If

        Dim nextFloat As Single
        If ParseToSingle(adjFactorStr, nextFloat) Then
            Select Case nextFloat
                ' Select Case tests the cases in order, so each band runs from the previous
                ' threshold up to this one. For example, 1.1 is not below 1.001 but is below
                ' 1.101, so it gives code 1.
                Case Is < 1.001F        '1.0F
                    adjFactorVal = 0
                    successful = True
                Case Is < 1.101F        '1.1F
                    adjFactorVal = 1
                    successful = True
                Case Is < 1.126F        '1.125F
                    adjFactorVal = 2
                    successful = True
                Case Is < 1.151F        '1.15F
                    adjFactorVal = 3
                    successful = True
            End Select
        End If

        Return successful
    End Function

    ''' <summary>
    ''' Mirror of the max table: 1.0 or more gives 0, 0.9 gives 1, 0.875 gives 2 and 0.85 gives 3.
    ''' Thresholds sit 0.001 below each nominal value, and 0.849 or less fails.
    ''' </summary>
    Private Function TryParseAdjustFactorMin(ByVal adjFactorStr As String, ByRef adjFactorVal As Short) As Boolean
        Dim successful As Boolean = False

        'allow different formatting for 1.125 and .875
        If adjFactorStr = "1.12" Then
            adjFactorStr = "1.125"
        ElseIf adjFactorStr = ".88" Then
            adjFactorStr = ".875"
        End If

        Dim nextFloat As Single
        If ParseToSingle(adjFactorStr, nextFloat) Then
            Select Case nextFloat
                ' The bands are tested from the top down. For example, 0.875 is not above 0.899
                ' but is above 0.874, so it gives code 2.
                Case Is > 0.999F        '1.0F
                    adjFactorVal = 0
                    successful = True
                Case Is > 0.899F        '0.9F
                    adjFactorVal = 1
                    successful = True
                Case Is > 0.874F        '0.875F
                    adjFactorVal = 2
                    successful = True
                Case Is > 0.849F        '0.85F
                    adjFactorVal = 3
                    successful = True
            End Select
        End If

        Return successful
    End Function

    ''' <summary>
    ''' Me.New must be the first statement of a VB constructor. This load check therefore runs only
    ''' after the other constructor has finished, including its own LoadMPTsAndGroups("") call when
    ''' nothing was loaded.
    ''' </summary>
    Public Sub New(ByVal MapPath As String)
        Me.New(New UserMemory5P0(MapPath))
        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then
            LoadMPTsAndGroups(MapPath)
        End If
    End Sub

    ''' <summary>
    ''' The lookup tables are loaded only when the base class has loaded neither. Every property is
    ''' then filled from the supplied memory image, and the field table is rebuilt.
    ''' </summary>
    Public Sub New(ByVal ee As UserMemory5P0)
        If Not m_mptsLoaded AndAlso Not m_groupsLoaded Then
            LoadMPTsAndGroups("")
        End If
        ' m_EE must be assigned before ReadFromEE, which reads every property from it. ReadFromEE
        ' runs before InitFields resets m_fields.
        m_EE = ee
        ReadFromEE()
        InitFields()
    End Sub

    Private Sub InitFields()
        ' Cleared first so that the same keys can be added again. Only emulate2p3airflow,
        ' ondemandinterpolation and origa1-4 get non-empty defaults.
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
        m_fields.Add("origa1", "1.0")
        m_fields.Add("origa2", "1.0")
        m_fields.Add("origa3", "1.0")
        m_fields.Add("origa4", "1.0")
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
        m_fields.Add("ondemandinterpolation", Boolean.FalseString)
        m_fields.Add("profile.selectfieldmode", String.Empty)
        m_fields.Add("profile.hprm.prerun", String.Empty)
        m_fields.Add("profile.hprm.shortrun", String.Empty)
        m_fields.Add("profile.hprm.offdelay", String.Empty)
        m_fields.Add("profile.sr.cool", String.Empty)
        m_fields.Add("profile.sr.emergency", String.Empty)
        m_fields.Add("profile.sr.heat", String.Empty)
        m_fields.Add("profile.sr.heat_pump", String.Empty)
        m_fields.Add("profile.sr.off", String.Empty)
        ' Profile keys follow the pattern "profile.<letter>.<run>.<field>". Six profiles with
        ' three runs and two fields each give 36 keys.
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
        ' Demand keys follow the pattern "demand.<tap>.<mode>" in lower case, one for each of the
        ' 20 cells of _demands.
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

    ''' <summary>
    ''' The getter returns the backing array itself, so callers edit this instance's label rows
    ''' directly.
    ''' </summary>
    Public Property Label() As String()
        Get
            Return m_Label
        End Get
        Set(ByVal value As String())
            m_Label = value
        End Set
    End Property

    Public Property LabelDistributor() As String()
        Get
            Return m_LabelDist
        End Get
        Set(ByVal value As String())
            m_LabelDist = value
        End Set
    End Property

    Public Property LabelReplacement() As String()
        Get
            Return m_LabelReplace
        End Get
        Set(ByVal value As String())
            m_LabelReplace = value
        End Set
    End Property

    Public Property InputFrequency() As String
        Get
            Return m_InputFreq
        End Get
        Set(ByVal value As String)
            m_InputFreq = value
        End Set
    End Property

    Public Property OutputState() As String
        Get
            Return m_Output
        End Get
        Set(ByVal value As String)
            m_Output = value
        End Set
    End Property

    Public Property TestMode() As String
        Get
            Return m_TestMode
        End Get
        Set(ByVal value As String)
            m_TestMode = value
        End Set
    End Property

    ''' <summary>
    ''' ImportModel replaces this collection with a new ProfileCollection5P0, and ReadFromEE
    ''' replaces it with a clone taken from memory. WriteToEE gives memory a clone of it.
    ''' </summary>
    Public Property Profiles() As ProfileCollection
        Get
            Return m_Profiles
        End Get
        Set(ByVal value As ProfileCollection)
            m_Profiles = value
        End Set
    End Property

    ''' <summary>
    ''' Holds "CW" or "CCW" after import or ReadFromEE. RotDir converts it when memory is written.
    ''' </summary>
    Public Overrides Property t1RotDir() As String
        Get
            Return m_RotDir
        End Get
        Set(ByVal value As String)
            m_RotDir = value
        End Set
    End Property

    Public Property FieldSelectTaps() As String
        Get
            Return _fieldSelectTaps
        End Get
        Set(ByVal value As String)
            _fieldSelectTaps = value
        End Set
    End Property

    Default Public Property Demand(ByVal tapNo As UserMemory.Tap, ByVal mode As UserMemory.Demand_Mode) As String
        Get
            ' Taps are offset by 9 so that TA..TD land on rows 0..3 of the 4 x 5 table. Demand
            ' modes index the columns 0..4 directly. Any tap or mode outside those ranges throws
            ' IndexOutOfRangeException.
            Return _demands(CInt(tapNo) - 9, CInt(mode))
        End Get
        Set(ByVal value As String)
            _demands(CInt(tapNo) - 9, CInt(mode)) = value
        End Set
    End Property

    ''' <summary>
    ''' Only ReadFromEE fills this value. WriteToEE writes AirflowDemandMax to memory, not
    ''' DemandMax.
    ''' </summary>
    Public Property DemandMax() As String
        Get
            Return m_DemandMax
        End Get
        Set(ByVal value As String)
            m_DemandMax = value
        End Set
    End Property

    ''' <summary>
    ''' Import sets this to row 29 or the horsepower default. WriteToEE parses it back as a Short
    ''' with en-US number rules.
    ''' </summary>
    Public Property AirflowDemandMax() As String
        Get
            Return m_AirflowDemandMax
        End Get
        Set(ByVal value As String)
            m_AirflowDemandMax = value
        End Set
    End Property

    ''' <summary>
    ''' Import sets this to a whole number from 0 to 15. WriteToEE writes it to DemandFloorInByte.
    ''' </summary>
    Public Property DemandFloor() As String
        Get
            Return m_DemandFloor
        End Get
        Set(ByVal value As String)
            m_DemandFloor = value
        End Set
    End Property

    Public Property LineG() As String
        Get
            Return m_LineG
        End Get
        Set(ByVal value As String)
            m_LineG = value
        End Set
    End Property

    Public Property LineO() As String
        Get
            Return m_LineO
        End Get
        Set(ByVal value As String)
            m_LineO = value
        End Set
    End Property

    Public Property ForcedEM() As String
        Get
            Return m_ForcedEM
        End Get
        Set(ByVal value As String)
            m_ForcedEM = value
        End Set
    End Property

    Public Property AltKMultipliers() As String
        Get
            Return m_AltKMultipliers
        End Get
        Set(ByVal value As String)
            m_AltKMultipliers = value
        End Set
    End Property

    Public Property VSpdSlewRate() As String
        Get
            Return m_VSpdSlewRate
        End Get
        Set(ByVal value As String)
            m_VSpdSlewRate = value
        End Set
    End Property

    Public Property VSpdAlternateW() As String
        Get
            Return m_VSpdAlternateW
        End Get
        Set(ByVal value As String)
            m_VSpdAlternateW = value
        End Set
    End Property

    Public Property HPAuxHeat() As String
        Get
            Return m_HPAuxHeat
        End Get
        Set(ByVal value As String)
            m_HPAuxHeat = value
        End Set
    End Property

    Public Property VSpdInstantOff() As String
        Get
            Return m_VSpdInstOff
        End Get
        Set(ByVal value As String)
            m_VSpdInstOff = value
        End Set
    End Property

    Public Property A1() As String
        Get
            Return m_A1
        End Get
        Set(ByVal value As String)
            m_A1 = value
        End Set
    End Property

    Public Property A2() As String
        Get
            Return m_A2
        End Get
        Set(ByVal value As String)
            m_A2 = value
        End Set
    End Property

    Public Property A3() As String
        Get
            Return m_A3
        End Get
        Set(ByVal value As String)
            m_A3 = value
        End Set
    End Property

    Public Property A4() As String
        Get
            Return m_A4
        End Get
        Set(ByVal value As String)
            m_A4 = value
        End Set
    End Property

    Public Property HiLimitSpeed() As String
        Get
            Return m_HiLimitSpeed
        End Get
        Set(ByVal value As String)
            m_HiLimitSpeed = value
        End Set
    End Property

    ''' <summary>
    ''' Import stores the file rate times four, so "60" here came from a file rate of 15.
    ''' </summary>
    Public Property HiLimitRate() As String
        Get
            Return m_HiLimitRate
        End Get
        Set(ByVal value As String)
            m_HiLimitRate = value
        End Set
    End Property

    ''' <summary>
    ''' Import stores one of the sixteen table values. WriteToEE parses it back as a Short.
    ''' </summary>
    Public Property AuxOutLoSpeed() As String
        Get
            Return m_AuxOutLoSpeed
        End Get
        Set(ByVal value As String)
            m_AuxOutLoSpeed = value
        End Set
    End Property

    Public Property AuxOutBlink() As String
        Get
            Return m_AuxOutBlink
        End Get
        Set(ByVal value As String)
            m_AuxOutBlink = value
        End Set
    End Property

    ''' <summary>
    ''' Import stores the six K multipliers from row 18 as parsed Single text. WriteToEE writes them
    ''' through MultK.
    ''' </summary>
    Public Property Mult_K_Fan() As String
        Get
            Return m_K_Fan
        End Get
        Set(ByVal value As String)
            m_K_Fan = value
        End Set
    End Property

    Public Property Mult_K_DeHum() As String
        Get
            Return m_K_DHum
        End Get
        Set(ByVal value As String)
            m_K_DHum = value
        End Set
    End Property

    Public Property Mult_K_2SpeedHi() As String
        Get
            Return m_K_2SpdHi
        End Get
        Set(ByVal value As String)
            m_K_2SpdHi = value
        End Set
    End Property

    Public Property Mult_K_2SpeedLo() As String
        Get
            Return m_K_2SpdLo
        End Get
        Set(ByVal value As String)
            m_K_2SpdLo = value
        End Set
    End Property

    Public Property Mult_K_Comb() As String
        Get
            Return m_K_Comb
        End Get
        Set(ByVal value As String)
            m_K_Comb = value
        End Set
    End Property

    Public Property Mult_K_Emergency() As String
        Get
            Return m_K_EM
        End Get
        Set(ByVal value As String)
            m_K_EM = value
        End Set
    End Property

    ''' <summary>
    ''' Import stores the file's zone value minus one, so a file value of 8 reads back here as "7".
    ''' </summary>
    Public Property Mult_K_Zone_Cool() As String
        Get
            Return m_K_Zone_Cool
        End Get
        Set(ByVal value As String)
            m_K_Zone_Cool = value
        End Set
    End Property

    Public Property Mult_K_Zone_Heat() As String
        Get
            Return m_K_Zone_Heat
        End Get
        Set(ByVal value As String)
            m_K_Zone_Heat = value
        End Set
    End Property

    Public Property Mult_K_Zone_HeatPump() As String
        Get
            Return m_K_Zone_HPmp
        End Get
        Set(ByVal value As String)
            m_K_Zone_HPmp = value
        End Set
    End Property

    Public Property Mult_K_Zone_Emergency() As String
        Get
            Return m_K_Zone_EM
        End Get
        Set(ByVal value As String)
            m_K_Zone_EM = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the step code from 0 to 3 produced by TryParseAdjustFactorMax, not a ratio.
    ''' </summary>
    Public Property AdjFctr_VSpd_Hi() As String
        Get
            Return m_AF_VSpd_Hi
        End Get
        Set(ByVal value As String)
            m_AF_VSpd_Hi = value
        End Set
    End Property

    Public Property AdjFctr_VSpd_Lo() As String
        Get
            Return m_AF_VSpd_Lo
        End Get
        Set(ByVal value As String)
            m_AF_VSpd_Lo = value
        End Set
    End Property

    Public Property AdjFctr_Fan_Hi() As String
        Get
            Return m_AF_Fan_Hi
        End Get
        Set(ByVal value As String)
            m_AF_Fan_Hi = value
        End Set
    End Property

    Public Property AdjFctr_Fan_Lo() As String
        Get
            Return m_AF_Fan_Lo
        End Get
        Set(ByVal value As String)
            m_AF_Fan_Lo = value
        End Set
    End Property

    Public Property AdjFctr_HumNorm_Hi() As String
        Get
            Return m_AF_HumNor_Hi
        End Get
        Set(ByVal value As String)
            m_AF_HumNor_Hi = value
        End Set
    End Property

    Public Property AdjFctr_HumNorm_Lo() As String
        Get
            Return m_AF_HumNor_Lo
        End Get
        Set(ByVal value As String)
            m_AF_HumNor_Lo = value
        End Set
    End Property

    Public Property AdjFctr_HumHi_Hi() As String
        Get
            Return m_AF_HumHi_Hi
        End Get
        Set(ByVal value As String)
            m_AF_HumHi_Hi = value
        End Set
    End Property

    Public Property AdjFctr_HumHi_Lo() As String
        Get
            Return m_AF_HumHi_Lo
        End Get
        Set(ByVal value As String)
            m_AF_HumHi_Lo = value
        End Set
    End Property

    Public Property AdjFctr_HPmp_Hi() As String
        Get
            Return m_AF_HPmp_Hi
        End Get
        Set(ByVal value As String)
            m_AF_HPmp_Hi = value
        End Set
    End Property

    Public Property AdjFctr_HPmp_Lo() As String
        Get
            Return m_AF_HPmp_Lo
        End Get
        Set(ByVal value As String)
            m_AF_HPmp_Lo = value
        End Set
    End Property

    Public Property AdjFctr_Back_Hi() As String
        Get
            Return m_AF_Back_Hi
        End Get
        Set(ByVal value As String)
            m_AF_Back_Hi = value
        End Set
    End Property

    Public Property AdjFctr_Back_Lo() As String
        Get
            Return m_AF_Back_Lo
        End Get
        Set(ByVal value As String)
            m_AF_Back_Lo = value
        End Set
    End Property

    Private Function GetContMode(ByVal strContMode As String) As Short
        ' "TORQUE", "SPEED" and any unknown name all map to 2; only "CFM" gives 1.
        Select Case strContMode
            Case "SPEED"
                Return Convert.ToInt16(2)
            Case "CFM"
                Return Convert.ToInt16(1)
            Case Else
                Return Convert.ToInt16(2)
        End Select
    End Function 'GetContMode end

    Private Function GetOpMode(ByVal strOpMode As String) As Short
        ' Unknown names fall back to 1, the same value as TSTAT.
        Select Case strOpMode
            Case "TSTAT"
                Return Convert.ToInt16(1)
            Case "PWM"
                Return Convert.ToInt16(0)

            Case "PWM_5P0"
                Return Convert.ToInt16(4)
            Case "SERIAL"
                Return Convert.ToInt16(2)
            Case "AUTOSWITCH"
                Return Convert.ToInt16(3)
            Case Else
                Return Convert.ToInt16(1)
        End Select

    End Function 'GetOpMode

    Private Function GetHorsePower(ByVal strHP As String) As Short
        ' The name is upper-cased, so case does not matter. Any name not listed throws
        ' InvalidEnumArgumentException.
        Select Case strHP.ToUpper()
            Case "ONEFIFTH"
                Return CShort(UserMemory.HP.OneFifth)
            Case "ONETHIRD"
                Return CShort(UserMemory.HP.OneThird)
            Case "ONEHALF"
                Return CShort(UserMemory.HP.OneHalf)
            Case "THREEQUARTER"
                Return CShort(UserMemory.HP.ThreeQuarter)
            Case "ONE"
                Return CShort(UserMemory.HP.One)
            Case Else
                Throw New ComponentModel.InvalidEnumArgumentException()
        End Select

    End Function 'GetHorsePower

    Private Function RotDir(ByVal strRot As String) As Short
        ' The comparison is case-sensitive. Anything other than "CW" or "CCW" throws, including an
        ' empty rotation.
        Select Case strRot
            Case "CW"
                Return Convert.ToInt16(0)
            Case "CCW"
                Return Convert.ToInt16(1)
            Case Else
                Throw New ComponentModel.InvalidEnumArgumentException()
        End Select

    End Function 'RotDir end

    ''' <summary>
    ''' Writes all 20 demand cells. A cell whose text ParseToSingle rejects leaves its memory byte
    ''' unchanged.
    ''' </summary>
    Private Sub WriteDemandTableToEE()
        Dim fltValue As Single
        ' The loops assume TA to TD and the five demand modes are consecutive enum values,
        ' matching the rows and columns of _demands.
        For tap As UserMemory.Tap = UserMemory.Tap.TA To UserMemory.Tap.TD
            For mode As UserMemory.Demand_Mode = UserMemory.Demand_Mode.Min_AltK2SpdLo To UserMemory.Demand_Mode.Back_Up
                If ParseToSingle(Demand(tap, mode), fltValue) Then
                    ' This reads the AltKMultipliers flag already written to memory, so
                    ' WriteDemandTableToEE must stay after the AltKMultipliers write in both
                    ' WriteToEE versions.
                    If DirectCast(EE, UserMemory5P0).AltKMultipliers Then
                        If (mode = 0) OrElse (mode = UserMemory.Demand_Mode.Max_AltKEm) Then
                            ' With AltKMultipliers on, mode 0 and Max_AltKEm are stored as fixed
                            ' point with 128 per unit, rounded half up by adding 0.5 before Int.
                            ' For example, 1.0 gives Int(128.5) = 128 and 0.75 gives Int(96.5) =
                            ' 96.
                            Dim newVal As Short = Convert.ToInt16(Int(fltValue * 128 + 0.5))
                            ' A demand of 2.0 rounds to 256, one past the byte range, so it is
                            ' pulled down to 255. Only that exact result is adjusted here.
                            If newVal = 256 Then newVal = 255
                            DirectCast(EE, UserMemory5P0)(tap, mode) = newVal
                            Continue For
                        End If
                    End If

                    ' This handles every cell except the two fixed-point columns taken above, and
                    ' every cell when AltKMultipliers is off. ProperDemandInByte does the
                    ' conversion.
                    DirectCast(EE, UserMemory5P0)(tap, mode) = DirectCast(EE, UserMemory5P0).ProperDemandInByte(fltValue, False)
                End If
            Next
        Next
    End Sub

    Private Sub WriteOpModeToEE()
        ' GetOpMode maps the stored name to a number, which is cast to OperatingMode. An unknown
        ' name becomes 1.
        m_EE.OpMode = CType(GetOpMode(OpMode), UserMemory.OperatingMode)
    End Sub

    Private Sub WriteContModeToEE()
        ' ContMode "CFM" sets constant-CFM only when memory allows it. "TORQUE", "SPEED" or any
        ' other text clears it.
        If CType(GetContMode(ContMode), UserMemory.RegulationMode) = UserMemory.RegulationMode.CFM Then
            'only set pref to CFM if regulation mode was CFM
            'If it wasn't CFM, then clear it, as ECM_Model_5P0 does.
            If m_EE.Constant_CFM_Mode_Allowed Then
                m_EE.Constant_CFM_Mode = True
            Else
                m_EE.Constant_CFM_Mode = False
            End If
        Else
            m_EE.Constant_CFM_Mode = False
        End If
    End Sub

    ''' <summary>
    ''' A name that matches no case leaves the stored value unchanged. The other Write...ToEE
    ''' selectors below follow the same rule.
    ''' </summary>
    Private Sub WriteOutputStateToEE()
        'Aux OutState
        Select Case OutputState
            Case UserMemory.Output_Mode.Output_OFF.ToString()
                EE.OutputState = UserMemory.Output_Mode.Output_OFF
            Case UserMemory.Output_Mode.Output_Limit_Over_Speed.ToString()
                EE.OutputState = UserMemory.Output_Mode.Output_Limit_Over_Speed
            Case UserMemory.Output_Mode.Output_Limit_Over_Under_Speed.ToString()
                EE.OutputState = UserMemory.Output_Mode.Output_Limit_Over_Under_Speed
            Case UserMemory.Output_Mode.Output_Limit_Under_Speed.ToString()
                EE.OutputState = UserMemory.Output_Mode.Output_Limit_Under_Speed
            Case UserMemory.Output_Mode.Output_Blink.ToString()
                EE.OutputState = UserMemory.Output_Mode.Output_Blink
            Case UserMemory.Output_Mode.Output_Tach.ToString()
                EE.OutputState = UserMemory.Output_Mode.Output_Tach
        End Select
    End Sub

    Private Sub WriteTestModeToEE()
        'test mode
        Select Case TestMode
            Case UserMemory.Test_Mode.Un_Used.ToString()
                CType(EE, UserMemory5P0).TestMode = UserMemory.Test_Mode.Un_Used
            Case UserMemory.Test_Mode.Freeze.ToString()
                CType(EE, UserMemory5P0).TestMode = UserMemory.Test_Mode.Freeze
            Case UserMemory.Test_Mode.Force_Blink.ToString()
                CType(EE, UserMemory5P0).TestMode = UserMemory.Test_Mode.Force_Blink
            Case UserMemory.Test_Mode.Torque_70pct.ToString()
                CType(EE, UserMemory5P0).TestMode = UserMemory.Test_Mode.Torque_70pct
        End Select
    End Sub

    ''' <summary>
    ''' The names set by ImportFieldSelectTaps, "ICM1" and "ICM2", match these two cases.
    ''' </summary>
    Private Sub WriteFieldSelectTapsToEE()
        Select Case FieldSelectTaps
            Case UserMemory.Field_Select_Tap.ICM1.ToString()
                CType(EE, UserMemory5P0).FieldSelectTaps = UserMemory.Field_Select_Tap.ICM1
            Case UserMemory.Field_Select_Tap.ICM2.ToString()
                CType(EE, UserMemory5P0).FieldSelectTaps = UserMemory.Field_Select_Tap.ICM2
        End Select
    End Sub

    Private Sub WriteLineGToEE()
        'LineG
        Select Case LineG
            Case UserMemory.Line_Master_Mode.Master.ToString()
                CType(EE, UserMemory5P0).LineG = UserMemory.Line_Master_Mode.Master
            Case UserMemory.Line_Master_Mode.Non_Master.ToString()
                CType(EE, UserMemory5P0).LineG = UserMemory.Line_Master_Mode.Non_Master
        End Select
    End Sub

    Private Sub WriteLineOToEE()
        'LineO
        Select Case LineO
            Case UserMemory.Function_Mode.Cool.ToString()
                CType(EE, UserMemory5P0).LineO = UserMemory.Function_Mode.Cool
            Case UserMemory.Function_Mode.Heat.ToString()
                CType(EE, UserMemory5P0).LineO = UserMemory.Function_Mode.Heat

        End Select
    End Sub

    Private Sub WriteVSpdAlternateWToEE()
        Select Case VSpdAlternateW
            Case UserMemory.Alternate_W_Mode.Normal.ToString()
                CType(EE, UserMemory5P0).VSpdAlternateW = UserMemory.Alternate_W_Mode.Normal
            Case UserMemory.Alternate_W_Mode.HP_Cool_Delay.ToString()
                CType(EE, UserMemory5P0).VSpdAlternateW = UserMemory.Alternate_W_Mode.HP_Cool_Delay
            Case UserMemory.Alternate_W_Mode.Back.ToString()
                CType(EE, UserMemory5P0).VSpdAlternateW = UserMemory.Alternate_W_Mode.Back
        End Select
    End Sub

    Public Overrides ReadOnly Property MemoryMapType() As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overrides Function GetXML(ByVal ID As Short, ByVal SchemaVer As Integer,
                            Optional ByVal MotorProgramName As String = "", Optional ByVal IndentSpaces As Short = 0) As String
        ' Returns an empty string for every ID and schema version.
        Return ""
    End Function

    Public Overrides ReadOnly Property MotorProductType() As UserMemory.ProductTypes
        Get
            Return UserMemory.ProductTypes.ECM_2_3
        End Get
    End Property

    ''' <summary>
    ''' Legacy defaults are applied first, so any matching node read in the loop overrides them.
    ''' Node names are compared lower-cased, unknown names are ignored, and when a node repeats, the
    ''' last one wins.
    ''' </summary>
    Public Overrides Sub LoadProgramNode(ByVal element As Xml.XmlElement, ByVal schemaVersion As Integer)
        Dim lastEditedFound As Boolean = False

        'run legacy conversions
        If (schemaVersion < 1) Then
            ' all schema version 0 files are assumed to be TSTAT mode. 
            OpMode = UserMemory.OperatingMode.TSTAT.ToString()
        End If

        ' Programs saved before schema 2 get a newly generated GUID, so two loads of the same old
        ' file give different GUIDs unless a guid node follows in the loop.
        If (schemaVersion < 2) Then
            ' all schema version 1 files have an ICM EEPROM that does not support the GUID feature
            EE.GUID_ee = System.Guid.NewGuid()
        End If

        ' Programs before schema 3 get expected voltage "any" and a blank label design. A pgmvolts
        ' or labeldesign node read later still overrides these.
        If schemaVersion < 3 Then
            'schema version 3 added support for reading the LABELDESIGN as well as saving it
            EE.ProgramExpectedVoltage(True, "") = "any"
            'also, set EE Label's report design to blank to avoid corruption
            EE.Label.ReportDefinition = ""
        End If

        If schemaVersion < 4 Then
            'schema version 4 introduced the BRAKINGOPTION tag, so default all previous files ON
            EE.BrakingOption = True
        End If

        If schemaVersion < 5 Then
            ' Programs before schema 5 start with an empty variable-speed rotation. A vspdrotdir
            ' node in the loop still replaces it.
            VSpdRotDir = ""
        End If

        ' lastEditedFound follows the schema version, not the presence of a lastedited node. It is
        ' passed to every DecodeText call.
        If schemaVersion < 7 Then
            lastEditedFound = False
        Else
            lastEditedFound = True
        End If

        If schemaVersion < 11 Then
            'schema version 11 introduced the label distributor
            'default it to blank for all previous files
            EE.LabelDistributor.ReportDefinition = ""
        End If

        If schemaVersion < 12 Then
            'schema version 12 introduced the OEMPartNumber
            'default it to blank for all previous files
            OEMPartNumber = ""
        End If

        'ONLY READ LEGACY NODES ABOVE THIS LINE
        'read in from xml in a loop. If we do it any other way, we will need a thousand if-thens
        For Each node As Xml.XmlNode In element.ChildNodes
            Select Case node.Name.ToLower()
                Case "publicationstatus"
                    PublicationStatus = GetPublicationStatus(node.InnerText)
                Case "editedby"
                    Editor = node.InnerText
                Case "lastedited"
                    ' lastedited text is stored as-is, without the date parsing and reformatting
                    ' that ImportFileProperties applies.
                    LastEdited = node.InnerText
                Case "notes"
                    Notes = node.InnerText
                Case "oemprtnbr"
                    OEMPartNumber = node.InnerText
                Case "rpnbr"
                    RPartNumber = node.InnerText
                Case "horsepower"
                    ' Horsepower is taken as raw text, without DecodeText.
                    HorsePower = node.InnerText
                Case "operatingmode"
                    OpMode = DecodeText(node.InnerText, lastEditedFound)
                Case "controlmode"
                    ContMode = DecodeText(node.InnerText, lastEditedFound)
                Case "guid"
                    ' The Guid constructor throws FormatException on malformed text, and the
                    ' exception leaves LoadProgramNode.
                    EE.GUID_ee = New System.Guid(node.InnerText)
                Case "pgmvolts"
                    ' pgmvolts overrides the "any" default set above for schemas below 3.
                    EE.ProgramExpectedVoltage(True, "") = node.InnerText
                Case "inputfrequency"
                    InputFrequency = DecodeText(node.InnerText, lastEditedFound)
                Case "outputstate"
                    OutputState = DecodeText(node.InnerText, lastEditedFound)
                Case "testmode"
                    TestMode = DecodeText(node.InnerText, lastEditedFound)
                Case "t1rotdir"
                    t1RotDir = DecodeText(node.InnerText, lastEditedFound)
                Case "vspdrotdir"
                    VSpdRotDir = DecodeText(node.InnerText, lastEditedFound)
                Case "airflowdemandmax"
                    AirflowDemandMax = DecodeText(node.InnerText, lastEditedFound)
                Case "demandfloor"
                    DemandFloor = DecodeText(node.InnerText, lastEditedFound)
                Case "lineg"
                    LineG = DecodeText(node.InnerText, lastEditedFound)
                Case "lineo"
                    LineO = DecodeText(node.InnerText, lastEditedFound)
                Case "forcedem"
                    ForcedEM = DecodeText(node.InnerText, lastEditedFound)
                Case "altkmultipliers"
                    AltKMultipliers = DecodeText(node.InnerText, lastEditedFound)
                Case "vspdslewrate"
                    VSpdSlewRate = DecodeText(node.InnerText, lastEditedFound)
                Case "vspdalternatew"
                    VSpdAlternateW = DecodeText(node.InnerText, lastEditedFound)
                Case "field_select_taps"
                    FieldSelectTaps = DecodeText(node.InnerText, lastEditedFound)
                Case "hpauxheat"
                    HPAuxHeat = DecodeText(node.InnerText, lastEditedFound)
                Case "vspdinstantoff"
                    VSpdInstantOff = DecodeText(node.InnerText, lastEditedFound)
                Case "a1"
                    A1 = DecodeText(node.InnerText, lastEditedFound)
                Case "a2"
                    A2 = DecodeText(node.InnerText, lastEditedFound)
                Case "a3"
                    A3 = DecodeText(node.InnerText, lastEditedFound)
                Case "a4"
                    A4 = DecodeText(node.InnerText, lastEditedFound)
                Case "hilimitspeed"
                    HiLimitSpeed = DecodeText(node.InnerText, lastEditedFound)
                Case "hilimitrate"
                    HiLimitRate = DecodeText(node.InnerText, lastEditedFound)
                Case "auxoutlospeed"
                    AuxOutLoSpeed = DecodeText(node.InnerText, lastEditedFound)
                Case "auxoutblink"
                    AuxOutBlink = DecodeText(node.InnerText, lastEditedFound)
                Case "mult_k_fan"
                    Mult_K_Fan = DecodeText(node.InnerText, lastEditedFound)
                Case "mult_k_dehum"
                    Mult_K_DeHum = DecodeText(node.InnerText, lastEditedFound)
                Case "mult_k_2speedhi"
                    Mult_K_2SpeedHi = DecodeText(node.InnerText, lastEditedFound)
                Case "mult_k_2speedlo"
                    Mult_K_2SpeedLo = DecodeText(node.InnerText, lastEditedFound)
                Case "mult_k_comb"
                    Mult_K_Comb = DecodeText(node.InnerText, lastEditedFound)
                Case "mult_k_emergency"
                    Mult_K_Emergency = DecodeText(node.InnerText, lastEditedFound)
                Case "mult_k_zone_cool"
                    Mult_K_Zone_Cool = DecodeText(node.InnerText, lastEditedFound)
                Case "mult_k_zone_heat"
                    Mult_K_Zone_Heat = DecodeText(node.InnerText, lastEditedFound)
                Case "mult_k_zone_heatpump"
                    Mult_K_Zone_HeatPump = DecodeText(node.InnerText, lastEditedFound)
                Case "mult_k_zone_emergency"
                    Mult_K_Zone_Emergency = DecodeText(node.InnerText, lastEditedFound)
                Case "adjfctr_vspd_hi"
                    AdjFctr_VSpd_Hi = DecodeText(node.InnerText, lastEditedFound)
                Case "adjfctr_vspd_lo"
                    AdjFctr_VSpd_Lo = DecodeText(node.InnerText, lastEditedFound)
                Case "adjfctr_fan_hi"
                    AdjFctr_Fan_Hi = DecodeText(node.InnerText, lastEditedFound)
                Case "adjfctr_fan_lo"
                    AdjFctr_Fan_Lo = DecodeText(node.InnerText, lastEditedFound)
                Case "adjfctr_humnorm_hi"
                    AdjFctr_HumNorm_Hi = DecodeText(node.InnerText, lastEditedFound)
                Case "adjfctr_humnorm_lo"
                    AdjFctr_HumNorm_Lo = DecodeText(node.InnerText, lastEditedFound)
                Case "adjfctr_humhi_hi"
                    AdjFctr_HumHi_Hi = DecodeText(node.InnerText, lastEditedFound)
                Case "adjfctr_humhi_lo"
                    AdjFctr_HumHi_Lo = DecodeText(node.InnerText, lastEditedFound)
                Case "adjfctr_hpmp_hi"
                    AdjFctr_HPmp_Hi = DecodeText(node.InnerText, lastEditedFound)
                Case "adjfctr_hpmp_lo"
                    AdjFctr_HPmp_Lo = DecodeText(node.InnerText, lastEditedFound)
                Case "adjfctr_back_hi"
                    AdjFctr_Back_Hi = DecodeText(node.InnerText, lastEditedFound)
                Case "adjfctr_back_lo"
                    AdjFctr_Back_Lo = DecodeText(node.InnerText, lastEditedFound)
                Case "labeldesign"
                    'don't let the exceptions in XMLToObj propagate to the LoadProgramNode
                    'wait for error to be thrown only on WriteToEE
                    EE.Label.EncodedReportDefinition = node.InnerText
                Case "labeldistdesign"
                    'don't let the exceptions in XMLToObj propagate to the LoadProgramNode
                    'wait for error to be thrown only on WriteToEE
                    EE.LabelDistributor.EncodedReportDefinition = node.InnerText
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Numeric values are formatted with numberFormatEnUS so that WriteToEE can parse them back
    ''' with the same format. Enum values and adjust factors use plain ToString.
    ''' </summary>
    Public Overrides Sub ReadFromEE()
        ' HorsePower, OpMode, ContMode and OutputState receive enum member names, the same text
        ' the import steps store and the WriteToEE selectors match.
        HorsePower = EE.Horsepower.ToString()
        OpMode = EE.OpMode.ToString()
        ContMode = EE.RegMode.ToString()
        OutputState = EE.OutputState.ToString()
        TestMode = DirectCast(EE, UserMemory5P0).TestMode.ToString()
        ' CopyEEToProfiles runs before Profiles is read here; keep that order.
        DirectCast(EE, UserMemory5P0).CopyEEToProfiles()
        Profiles = DirectCast(EE, UserMemory5P0).Profiles.Clone()
        t1RotDir = DirectCast(EE, UserMemory5P0).Rotation.ToString()

        For t As UserMemory.Tap = UserMemory.Tap.TA To UserMemory.Tap.TD
            For m As UserMemory.Demand_Mode = UserMemory.Demand_Mode.Min_AltK2SpdLo To UserMemory.Demand_Mode.Back_Up
                ' Each stored byte is converted by ProperDemand before becoming text. Demand
                ' therefore holds the converted value rather than the raw byte, and
                ' WriteDemandTableToEE reverses this on write.
                Demand(t, m) = DirectCast(EE, UserMemory5P0).ProperDemand(DirectCast(EE, UserMemory5P0)(t, m)).ToString()
            Next
        Next

        DemandMax = DirectCast(EE, UserMemory5P0).DemandMax.ToString(numberFormatEnUS)              'HPMaxDemand
        DemandFloor = DirectCast(EE, UserMemory5P0).DemandFloorInByte.ToString(numberFormatEnUS)    'DemandFloor
        LineG = DirectCast(EE, UserMemory5P0).LineG.ToString()
        LineO = DirectCast(EE, UserMemory5P0).LineO.ToString()
        ForcedEM = DirectCast(EE, UserMemory5P0).ForcedEMMode.ToString()                        'Forced EM Mode
        AltKMultipliers = DirectCast(EE, UserMemory5P0).AltKMultipliers.ToString()              'AltKMultipliers
        VSpdSlewRate = DirectCast(EE, UserMemory5P0).VSpdSlewRateOn.ToString()                  'VspdSlewRateOn
        VSpdAlternateW = DirectCast(EE, UserMemory5P0).VSpdAlternateW.ToString()
        HPAuxHeat = DirectCast(EE, UserMemory5P0).HeatPumpAuxiliaryHeat.ToString()              'HeatPumpAuxiliaryHeat
        VSpdInstantOff = DirectCast(EE, UserMemory5P0).VSpdInstantOff.ToString()

        A1 = DirectCast(EE, UserMemory5P0).OriginalAirflowConstant(UserMemory.ConstantLetter.A1).ToString(numberFormatEnUS)
        A2 = DirectCast(EE, UserMemory5P0).OriginalAirflowConstant(UserMemory.ConstantLetter.A2).ToString(numberFormatEnUS)
        A3 = DirectCast(EE, UserMemory5P0).OriginalAirflowConstant(UserMemory.ConstantLetter.A3).ToString(numberFormatEnUS)
        A4 = DirectCast(EE, UserMemory5P0).OriginalAirflowConstant(UserMemory.ConstantLetter.A4).ToString(numberFormatEnUS)
        HiLimitSpeed = DirectCast(EE, UserMemory5P0).MultHiLimitSpeed(False).ToString(numberFormatEnUS)
        HiLimitRate = DirectCast(EE, UserMemory5P0).MultHiLimitRate.ToString(numberFormatEnUS)
        AuxOutLoSpeed = DirectCast(EE, UserMemory5P0).MultAuxOutLoSpeed.ToString(numberFormatEnUS)
        AuxOutBlink = DirectCast(EE, UserMemory5P0).MultAuxOutBlink(False).ToString(numberFormatEnUS)
        Mult_K_Fan = DirectCast(EE, UserMemory5P0).MultK(UserMemory.Multiplier_K_Factor.Fan, False).ToString(numberFormatEnUS)
        Mult_K_DeHum = DirectCast(EE, UserMemory5P0).MultK(UserMemory.Multiplier_K_Factor.De_Hum, False).ToString(numberFormatEnUS)
        Mult_K_2SpeedHi = DirectCast(EE, UserMemory5P0).MultK(UserMemory.Multiplier_K_Factor.Two_Spd_Hi, False).ToString(numberFormatEnUS)
        Mult_K_2SpeedLo = DirectCast(EE, UserMemory5P0).MultK(UserMemory.Multiplier_K_Factor.Two_Spd_Lo, False).ToString(numberFormatEnUS)
        Mult_K_Comb = DirectCast(EE, UserMemory5P0).MultK(UserMemory.Multiplier_K_Factor.Comb, False).ToString(numberFormatEnUS)
        Mult_K_Emergency = DirectCast(EE, UserMemory5P0).MultK(UserMemory.Multiplier_K_Factor.Emergency, False).ToString(numberFormatEnUS)
        Mult_K_Zone_Cool = DirectCast(EE, UserMemory5P0).MultKZone(UserMemory.Multiplier_K_Zone.Cool).ToString(numberFormatEnUS)
        Mult_K_Zone_Heat = DirectCast(EE, UserMemory5P0).MultKZone(UserMemory.Multiplier_K_Zone.Heat).ToString(numberFormatEnUS)
        Mult_K_Zone_HeatPump = DirectCast(EE, UserMemory5P0).MultKZone(UserMemory.Multiplier_K_Zone.Heat_Pump).ToString(numberFormatEnUS)
        Mult_K_Zone_Emergency = DirectCast(EE, UserMemory5P0).MultKZone(UserMemory.Multiplier_K_Zone.Emergency).ToString(numberFormatEnUS)

        ' Adjust factors are read as the stored codes, the same 0-3 form the import produces. So
        ' they round-trip without conversion.
        AdjFctr_VSpd_Hi = DirectCast(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Variable_Speed, UserMemory.Demand_Level.Max).ToString()
        AdjFctr_VSpd_Lo = DirectCast(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Variable_Speed, UserMemory.Demand_Level.Min).ToString()
        AdjFctr_Fan_Hi = DirectCast(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Fan_Only, UserMemory.Demand_Level.Max).ToString()
        AdjFctr_Fan_Lo = DirectCast(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Fan_Only, UserMemory.Demand_Level.Min).ToString()
        AdjFctr_HumNorm_Hi = DirectCast(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Humidity_Normal, UserMemory.Demand_Level.Max).ToString()
        AdjFctr_HumNorm_Lo = DirectCast(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Humidity_Normal, UserMemory.Demand_Level.Min).ToString()
        AdjFctr_HumHi_Hi = DirectCast(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Humidity_High, UserMemory.Demand_Level.Max).ToString()
        AdjFctr_HumHi_Lo = DirectCast(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Humidity_High, UserMemory.Demand_Level.Min).ToString()
        AdjFctr_HPmp_Hi = DirectCast(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Heat_Pump, UserMemory.Demand_Level.Max).ToString()
        AdjFctr_HPmp_Lo = DirectCast(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Heat_Pump, UserMemory.Demand_Level.Min).ToString()
        AdjFctr_Back_Hi = DirectCast(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Back_Up_Heat, UserMemory.Demand_Level.Max).ToString()
        AdjFctr_Back_Lo = DirectCast(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Back_Up_Heat, UserMemory.Demand_Level.Min).ToString()

    End Sub

    ''' <summary>
    ''' Must stay step-for-step in line with the overload below, which differs only in the ".gem"
    ''' emulation rule. The TryParse calls pass properties ByRef, and VB writes the result back even
    ''' on failure, so unparsable text stores 0 or False instead of keeping the previous value.
    ''' </summary>
    Public Overrides Sub WriteToEE()
        'HorsePower
        Dim strHorsePower = HorsePower
        ' An empty HorsePower leaves the stored horsepower unchanged.
        If (strHorsePower <> "") Then m_EE.Horsepower = GetHorsePower(strHorsePower)

        ' Marks the image as imported from 2P3 before any setting is written.
        CType(EE, UserMemory5P0).ImportedFrom2P3 = True
        WriteOpModeToEE()
        WriteContModeToEE()
        WriteOutputStateToEE()
        WriteTestModeToEE()

        ' Profiles are assigned before CopyProfilesToEE so that the copy uses the imported
        ' collection.
        CType(EE, UserMemory5P0).Profiles = DirectCast(Profiles.Clone, ProfileCollection)
        CType(EE, UserMemory5P0).CopyProfilesToEE()

        'T1RotDir
        CType(EE, UserMemory5P0).Rotation = RotDir(t1RotDir)

        ' If RotDir threw on the line above, this and every later write are skipped. The writes
        ' made before it stay in memory.
        WriteFieldSelectTapsToEE()

        '****************************************************************
        '****************************************************************
        '----------Import Electrical Adjust Factor and M.K.Z.V.--------
        '1) Max. Demand
        Short.TryParse(AirflowDemandMax, Globalization.NumberStyles.Any, numberFormatEnUS, CType(EE, UserMemory5P0).AirflowDemandMax)

        '2) DemandFloor
        Short.TryParse(DemandFloor, Globalization.NumberStyles.Any, numberFormatEnUS, CType(EE, UserMemory5P0).DemandFloorInByte)

        WriteLineGToEE()
        WriteLineOToEE()

        '3) ForcedEMMode
        Boolean.TryParse(ForcedEM, CType(EE, UserMemory5P0).ForcedEMMode)

        '4) AltKMultipliers
        Boolean.TryParse(AltKMultipliers, CType(EE, UserMemory5P0).AltKMultipliers)

        ' Boolean.TryParse accepts "True" or "False" in any case; other text writes False.
        Boolean.TryParse(VSpdSlewRate, CType(EE, UserMemory5P0).VSpdSlewRateOn)

        WriteVSpdAlternateWToEE()

        '5) HeatPumpAuxiliaryHeat
        Boolean.TryParse(HPAuxHeat, CType(EE, UserMemory5P0).HeatPumpAuxiliaryHeat)
        Boolean.TryParse(VSpdInstantOff, CType(EE, UserMemory5P0).VSpdInstantOff)

        '****************************************************************
        '****************************************************************
        '---------- Import Demand Data from file to EEPROM.
        'Write Demand Data to the Profile
        WriteDemandTableToEE()

        '-------Constant Air flow Data --------------
        '*****************************************************************
        '****************************************************************************************************
        'the A1-A4 values in CFM-mode include the 2P3 demand multiplier
        'in order to maintain the airflow demand between 2P3 and 5P0
        'add the demand multiplier when writing to EEPROM and remove when reading from EEPROM
        ParseToDouble(A1, CType(EE, UserMemory5P0).OriginalAirflowConstant(UserMemory.ConstantLetter.A1))
        ' Each ParseToDouble writes into an OriginalAirflowConstant entry. These must run before
        ' the DemandConstant_Airflow copies below, which read them.
        ParseToDouble(A2, CType(EE, UserMemory5P0).OriginalAirflowConstant(UserMemory.ConstantLetter.A2))
        ParseToDouble(A3, CType(EE, UserMemory5P0).OriginalAirflowConstant(UserMemory.ConstantLetter.A3))
        ParseToDouble(A4, CType(EE, UserMemory5P0).OriginalAirflowConstant(UserMemory.ConstantLetter.A4))

        'temporarily set to FALSE to avoid conversions to 5P0 heating values
        CType(EE, UserMemory5P0).Emulate2P3Airflow = False
        ' Each DemandConstant_Airflow entry is copied from the OriginalAirflowConstant just
        ' parsed. That is why ParseToDouble must run first and emulation must be off during the
        ' copy.
        CType(EE, UserMemory5P0).DemandConstant_Airflow(UserMemory.ConstantLetter.A1, False) = CType(EE, UserMemory5P0).OriginalAirflowConstant(UserMemory.ConstantLetter.A1)
        CType(EE, UserMemory5P0).DemandConstant_Airflow(UserMemory.ConstantLetter.A2, False) = CType(EE, UserMemory5P0).OriginalAirflowConstant(UserMemory.ConstantLetter.A2)
        CType(EE, UserMemory5P0).DemandConstant_Airflow(UserMemory.ConstantLetter.A3, False) = CType(EE, UserMemory5P0).OriginalAirflowConstant(UserMemory.ConstantLetter.A3)
        CType(EE, UserMemory5P0).DemandConstant_Airflow(UserMemory.ConstantLetter.A4, False) = CType(EE, UserMemory5P0).OriginalAirflowConstant(UserMemory.ConstantLetter.A4)
        'turn emulate back to TRUE so converions happen on write (cloning and compare in designer)
        CType(EE, UserMemory5P0).Emulate2P3Airflow = True

        '****************************************************************************************************
        'HiLimitSpeed
        Short.TryParse(HiLimitSpeed, Globalization.NumberStyles.Any, numberFormatEnUS, CType(EE, UserMemory5P0).MultHiLimitSpeed(True))

        'HiLimitRate
        Short.TryParse(HiLimitRate, Globalization.NumberStyles.Any, numberFormatEnUS, CType(EE, UserMemory5P0).MultHiLimitRate)

        ' Values such as "559" from the aux low speed table parse as Short without loss.
        Short.TryParse(AuxOutLoSpeed, Globalization.NumberStyles.Any, numberFormatEnUS, CType(EE, UserMemory5P0).MultAuxOutLoSpeed)
        ' AuxOutBlink is parsed as a Double, unlike the Short speed values above. It is written
        ' through MultAuxOutBlink(True), while ReadFromEE reads it with False.
        Double.TryParse(AuxOutBlink, Globalization.NumberStyles.Any, numberFormatEnUS, CType(EE, UserMemory5P0).MultAuxOutBlink(True))


        '****************************************************************************************************
        '---------- Load the values of K
        'K_FAN
        ParseToSingle(Mult_K_Fan, CType(EE, UserMemory5P0).MultK(UserMemory.Multiplier_K_Factor.Fan, False))

        'K_DEHUM
        ParseToSingle(Mult_K_DeHum, CType(EE, UserMemory5P0).MultK(UserMemory.Multiplier_K_Factor.De_Hum, True))

        'K_2SPEEDHI
        ParseToSingle(Mult_K_2SpeedHi, CType(EE, UserMemory5P0).MultK(UserMemory.Multiplier_K_Factor.Two_Spd_Hi, True))

        'K_2SPEEDLO
        ParseToSingle(Mult_K_2SpeedLo, CType(EE, UserMemory5P0).MultK(UserMemory.Multiplier_K_Factor.Two_Spd_Lo, True))

        'K_COMB
        ParseToSingle(Mult_K_Comb, CType(EE, UserMemory5P0).MultK(UserMemory.Multiplier_K_Factor.Comb, True))

        'K_EMERGENCY
        ParseToSingle(Mult_K_Emergency, CType(EE, UserMemory5P0).MultK(UserMemory.Multiplier_K_Factor.Emergency, True))


        '****************************************************************
        '**************start-Multiplier K Zone Values****************
        'K_ZONE_COOL
        Short.TryParse(Mult_K_Zone_Cool, Globalization.NumberStyles.Any, numberFormatEnUS, CType(EE, UserMemory5P0).MultKZone(UserMemory.Multiplier_K_Zone.Cool))

        'K_ZONE_HEAT
        Short.TryParse(Mult_K_Zone_Heat, Globalization.NumberStyles.Any, numberFormatEnUS, CType(EE, UserMemory5P0).MultKZone(UserMemory.Multiplier_K_Zone.Heat))

        'K_ZONE_HEAT_PUMP
        Short.TryParse(Mult_K_Zone_HeatPump, Globalization.NumberStyles.Any, numberFormatEnUS, CType(EE, UserMemory5P0).MultKZone(UserMemory.Multiplier_K_Zone.Heat_Pump))

        'K_ZONE_Emergency
        Short.TryParse(Mult_K_Zone_Emergency, Globalization.NumberStyles.Any, numberFormatEnUS, CType(EE, UserMemory5P0).MultKZone(UserMemory.Multiplier_K_Zone.Emergency))

        '****************************************************************
        '***********end-Multiplier K Zone Values*******************
        '****************************************************************
        '*******************start-Adjust Factors**********************
        '1)VSpdHi
        Byte.TryParse(AdjFctr_VSpd_Hi, CType(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Variable_Speed, UserMemory.Demand_Level.Max))

        '2)VSpdLo
        Byte.TryParse(AdjFctr_VSpd_Lo, CType(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Variable_Speed, UserMemory.Demand_Level.Min))

        '3)FanHi
        Byte.TryParse(AdjFctr_Fan_Hi, CType(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Fan_Only, UserMemory.Demand_Level.Max))

        '4)FanLo
        Byte.TryParse(AdjFctr_Fan_Lo, CType(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Fan_Only, UserMemory.Demand_Level.Min))

        '5)HumNormHi
        Byte.TryParse(AdjFctr_HumNorm_Hi, CType(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Humidity_Normal, UserMemory.Demand_Level.Max))

        '6)HumNormLo
        Byte.TryParse(AdjFctr_HumNorm_Lo, CType(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Humidity_Normal, UserMemory.Demand_Level.Min))

        '7)HumHiHi
        Byte.TryParse(AdjFctr_HumHi_Hi, CType(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Humidity_High, UserMemory.Demand_Level.Max))

        '8)HumHiLo
        Byte.TryParse(AdjFctr_HumHi_Lo, CType(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Humidity_High, UserMemory.Demand_Level.Min))

        '9)HPumpHi
        Byte.TryParse(AdjFctr_HPmp_Hi, CType(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Heat_Pump, UserMemory.Demand_Level.Max))

        '10)HPumpLo
        Byte.TryParse(AdjFctr_HPmp_Lo, CType(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Heat_Pump, UserMemory.Demand_Level.Min))

        '11) BackHi
        Byte.TryParse(AdjFctr_Back_Hi, CType(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Back_Up_Heat, UserMemory.Demand_Level.Max))

        '12) BackLo
        Byte.TryParse(AdjFctr_Back_Lo, CType(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Back_Up_Heat, UserMemory.Demand_Level.Min))

        '********************end-Adjust Factors*********************
    End Sub
    ''' <summary>
    ''' Called by ImportModel with the source file's extension.
    ''' </summary>
    Public Overloads Sub WriteToEE(ByVal [extension] As String)
        'HorsePower
        Dim strHorsePower = HorsePower
        If (strHorsePower <> "") Then
            m_EE.Horsepower = GetHorsePower(strHorsePower)
        End If
        ' From here to the adjust factors, every step matches the overload without an extension.
        ' Changes must be made to both.
        CType(EE, UserMemory5P0).ImportedFrom2P3 = True
        WriteOpModeToEE()
        WriteContModeToEE()
        WriteOutputStateToEE()
        WriteTestModeToEE()
        CType(EE, UserMemory5P0).Profiles = DirectCast(Profiles.Clone, ProfileCollection)
        CType(EE, UserMemory5P0).CopyProfilesToEE()

        'T1RotDir
        CType(EE, UserMemory5P0).Rotation = RotDir(t1RotDir)

        ' As in the other overload, this runs only if RotDir accepted the rotation name on the
        ' line above.
        WriteFieldSelectTapsToEE()

        '****************************************************************
        '****************************************************************
        '----------Import Electrical Adjust Factor and M.K.Z.V.--------
        '1) Max. Demand
        Short.TryParse(AirflowDemandMax, Globalization.NumberStyles.Any, numberFormatEnUS, CType(EE, UserMemory5P0).AirflowDemandMax)

        '2) DemandFloor
        Short.TryParse(DemandFloor, Globalization.NumberStyles.Any, numberFormatEnUS, CType(EE, UserMemory5P0).DemandFloorInByte)

        WriteLineGToEE()
        WriteLineOToEE()

        '3) ForcedEMMode
        Boolean.TryParse(ForcedEM, CType(EE, UserMemory5P0).ForcedEMMode)

        '4) AltKMultipliers
        Boolean.TryParse(AltKMultipliers, CType(EE, UserMemory5P0).AltKMultipliers)

        ' VSpdSlewRate holds "True" or "False" from ImportVSpdSlewRateOn. Other text writes False
        ' through the ByRef write-back.
        Boolean.TryParse(VSpdSlewRate, CType(EE, UserMemory5P0).VSpdSlewRateOn)

        'vspdalternatew
        WriteVSpdAlternateWToEE()

        '5) HeatPumpAuxiliaryHeat
        Boolean.TryParse(HPAuxHeat, CType(EE, UserMemory5P0).HeatPumpAuxiliaryHeat)
        ' VSpdInstantOff holds "True" or "False" from flag 6. Other text writes False.
        Boolean.TryParse(VSpdInstantOff, CType(EE, UserMemory5P0).VSpdInstantOff)

        '****************************************************************
        '****************************************************************
        '---------- Import Demand Data from file to EEPROM.
        'Write Demand Data to the Profile
        WriteDemandTableToEE()

        '-------Constant Air flow Data --------------
        '*****************************************************************
        '****************************************************************************************************
        'the A1-A4 values in CFM-mode include the 2P3 demand multiplier
        'in order to maintain the airflow demand between 2P3 and 5P0
        'add the demand multiplier when writing to EEPROM and remove when reading from EEPROM
        ParseToDouble(A1, CType(EE, UserMemory5P0).OriginalAirflowConstant(UserMemory.ConstantLetter.A1))
        ' As in the other overload, the A1-A4 parses must come before the DemandConstant_Airflow
        ' copies that read them.
        ParseToDouble(A2, CType(EE, UserMemory5P0).OriginalAirflowConstant(UserMemory.ConstantLetter.A2))
        ParseToDouble(A3, CType(EE, UserMemory5P0).OriginalAirflowConstant(UserMemory.ConstantLetter.A3))
        ParseToDouble(A4, CType(EE, UserMemory5P0).OriginalAirflowConstant(UserMemory.ConstantLetter.A4))


        'temporarily set to FALSE to avoid conversions to 5P0 heating values
        CType(EE, UserMemory5P0).Emulate2P3Airflow = False
        CType(EE, UserMemory5P0).DemandConstant_Airflow(UserMemory.ConstantLetter.A1, False) = CType(EE, UserMemory5P0).OriginalAirflowConstant(UserMemory.ConstantLetter.A1)
        CType(EE, UserMemory5P0).DemandConstant_Airflow(UserMemory.ConstantLetter.A2, False) = CType(EE, UserMemory5P0).OriginalAirflowConstant(UserMemory.ConstantLetter.A2)
        CType(EE, UserMemory5P0).DemandConstant_Airflow(UserMemory.ConstantLetter.A3, False) = CType(EE, UserMemory5P0).OriginalAirflowConstant(UserMemory.ConstantLetter.A3)
        ' The constants are written while emulation is off in both overloads. The overloads differ
        ' only in whether emulation is switched back on after this line.
        CType(EE, UserMemory5P0).DemandConstant_Airflow(UserMemory.ConstantLetter.A4, False) = CType(EE, UserMemory5P0).OriginalAirflowConstant(UserMemory.ConstantLetter.A4)

        'turn emulate back to TRUE so converions happen on write (cloning and compare in designer)
        If Not extension.ToLower() = ".gem" Then
            ' For ".gem" files, in any case, emulation stays off after the constant writes above.
            CType(EE, UserMemory5P0).Emulate2P3Airflow = True
        End If

        '****************************************************************************************************
        'HiLimitSpeed
        Short.TryParse(HiLimitSpeed, Globalization.NumberStyles.Any, numberFormatEnUS, CType(EE, UserMemory5P0).MultHiLimitSpeed(True))

        'HiLimitRate
        Short.TryParse(HiLimitRate, Globalization.NumberStyles.Any, numberFormatEnUS, CType(EE, UserMemory5P0).MultHiLimitRate)

        Short.TryParse(AuxOutLoSpeed, Globalization.NumberStyles.Any, numberFormatEnUS, CType(EE, UserMemory5P0).MultAuxOutLoSpeed)
        ' Only AuxOutBlink is parsed as a Double. The speed values beside it are parsed as Short
        ' with the same en-US format.
        Double.TryParse(AuxOutBlink, Globalization.NumberStyles.Any, numberFormatEnUS, CType(EE, UserMemory5P0).MultAuxOutBlink(True))


        '****************************************************************************************************
        '---------- Load the values of K
        'K_FAN
        ParseToSingle(Mult_K_Fan, CType(EE, UserMemory5P0).MultK(UserMemory.Multiplier_K_Factor.Fan, False))

        'K_DEHUM
        ParseToSingle(Mult_K_DeHum, CType(EE, UserMemory5P0).MultK(UserMemory.Multiplier_K_Factor.De_Hum, True))

        'K_2SPEEDHI
        ParseToSingle(Mult_K_2SpeedHi, CType(EE, UserMemory5P0).MultK(UserMemory.Multiplier_K_Factor.Two_Spd_Hi, True))

        'K_2SPEEDLO
        ParseToSingle(Mult_K_2SpeedLo, CType(EE, UserMemory5P0).MultK(UserMemory.Multiplier_K_Factor.Two_Spd_Lo, True))

        'K_COMB
        ParseToSingle(Mult_K_Comb, CType(EE, UserMemory5P0).MultK(UserMemory.Multiplier_K_Factor.Comb, True))

        'K_EMERGENCY
        ParseToSingle(Mult_K_Emergency, CType(EE, UserMemory5P0).MultK(UserMemory.Multiplier_K_Factor.Emergency, True))


        '****************************************************************
        '**************start-Multiplier K Zone Values****************
        'K_ZONE_COOL
        Short.TryParse(Mult_K_Zone_Cool, Globalization.NumberStyles.Any, numberFormatEnUS, CType(EE, UserMemory5P0).MultKZone(UserMemory.Multiplier_K_Zone.Cool))

        'K_ZONE_HEAT
        Short.TryParse(Mult_K_Zone_Heat, Globalization.NumberStyles.Any, numberFormatEnUS, CType(EE, UserMemory5P0).MultKZone(UserMemory.Multiplier_K_Zone.Heat))

        'K_ZONE_HEAT_PUMP
        Short.TryParse(Mult_K_Zone_HeatPump, Globalization.NumberStyles.Any, numberFormatEnUS, CType(EE, UserMemory5P0).MultKZone(UserMemory.Multiplier_K_Zone.Heat_Pump))

        'K_ZONE_Emergency
        Short.TryParse(Mult_K_Zone_Emergency, Globalization.NumberStyles.Any, numberFormatEnUS, CType(EE, UserMemory5P0).MultKZone(UserMemory.Multiplier_K_Zone.Emergency))

        '****************************************************************
        '***********end-Multiplier K Zone Values*******************
        '****************************************************************
        '*******************start-Adjust Factors**********************
        '1)VSpdHi
        Byte.TryParse(AdjFctr_VSpd_Hi, CType(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Variable_Speed, UserMemory.Demand_Level.Max))

        '2)VSpdLo
        Byte.TryParse(AdjFctr_VSpd_Lo, CType(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Variable_Speed, UserMemory.Demand_Level.Min))


        '3)FanHi
        Byte.TryParse(AdjFctr_Fan_Hi, CType(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Fan_Only, UserMemory.Demand_Level.Max))

        '4)FanLo
        Byte.TryParse(AdjFctr_Fan_Lo, CType(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Fan_Only, UserMemory.Demand_Level.Min))


        '5)HumNormHi
        Byte.TryParse(AdjFctr_HumNorm_Hi, CType(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Humidity_Normal, UserMemory.Demand_Level.Max))

        '6)HumNormLo
        Byte.TryParse(AdjFctr_HumNorm_Lo, CType(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Humidity_Normal, UserMemory.Demand_Level.Min))


        '7)HumHiHi
        Byte.TryParse(AdjFctr_HumHi_Hi, CType(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Humidity_High, UserMemory.Demand_Level.Max))

        '8)HumHiLo
        Byte.TryParse(AdjFctr_HumHi_Lo, CType(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Humidity_High, UserMemory.Demand_Level.Min))


        '9)HPumpHi
        Byte.TryParse(AdjFctr_HPmp_Hi, CType(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Heat_Pump, UserMemory.Demand_Level.Max))

        '10)HPumpLo
        Byte.TryParse(AdjFctr_HPmp_Lo, CType(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Heat_Pump, UserMemory.Demand_Level.Min))


        '11) BackHi
        Byte.TryParse(AdjFctr_Back_Hi, CType(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Back_Up_Heat, UserMemory.Demand_Level.Max))

        '12) BackLo
        Byte.TryParse(AdjFctr_Back_Lo, CType(EE, UserMemory5P0).AdjFactor(UserMemory.Demand_Adjust_Factor.Back_Up_Heat, UserMemory.Demand_Level.Min))

        '********************end-Adjust Factors*********************
    End Sub
End Class
