' Reads and writes airflow session files, which are XML files with the ECM_AFSession extension,
' and builds a new Session from a plain-text import file. GetSessionInfos lists the matching files
' through ListFileNames and reads only each file's Session/Info element in GetSessionInfoFromFile,
' turning enum text into values through GetHorsepower, DirectionOfRotation and CutbackSlope. Save
' writes a whole Session with XmlSerializer under Info.Name plus the extension. Load and
' Deserialize take the name without the extension and add it back. Import_KFixFile reads its input
' strictly line by line, with its own helpers for the constants and the data columns.
Imports System.IO
Imports System.Xml
Imports System.Runtime
Imports System.Runtime.Serialization.Formatters.Binary
Imports System
Imports System.Collections
Imports System.Drawing
Imports System.Xml.Serialization
Imports ECM_Toolbox_Exception_Lib
Imports EcmMath
Imports EcmMath.EcmMethods
Imports ECM_Logger.LogWriter
Imports C1.C1Report
Imports SyvaRa.ZALVOLOR.Airflow
Imports System.Text.RegularExpressions


Namespace ZALVOLOR.Airflow
''' <summary>
''' Holds no instance state; every member works only from its arguments and the FileExt constant.
''' </summary>
Public Class SessionFileManager

    ''' <summary>
    ''' Returns one SessionInfo per matching file, in the order GetFiles returns them, and an empty
    ''' list for an empty directory. A file that cannot be loaded throws, which ends the whole
    ''' listing rather than skipping that file.
    ''' </summary>
    Public Function GetSessionInfos(ByVal directory As String) As ArrayList
        Dim FileList As ArrayList
        Dim SessionInfos As ArrayList = New ArrayList()
        Dim si As SessionInfo

        FileList = ListFileNames(directory)

        For ct As Integer = 0 To FileList.Count - 1
            si = GetSessionInfoFromFile(CType(FileList(ct), String))
            SessionInfos.Add(si)
        Next
        Return SessionInfos

    End Function

    ''' <summary>
    ''' Starts from a default SessionInfo and copies in the child elements of each Session/Info
    ''' node. If a file holds several Info nodes, later ones overwrite earlier values. If it holds
    ''' none, the defaults are returned. A missing element makes info_node("X") return Nothing, and
    ''' the caught NullReferenceException leaves that field at its default.
    ''' </summary>
    Private Function GetSessionInfoFromFile(ByVal filename As String) As SessionInfo

        Dim Info As SessionInfo = New SessionInfo()
        Dim xmlDoc As XmlDocument = New XmlDocument
        Dim info_nodes As XmlNodeList
        Dim info_node As XmlNode

        ' With no resolver, external resources that the file refers to are not fetched while
        ' loading.
        xmlDoc.XmlResolver = Nothing
        Try
            xmlDoc.Load(filename)
        Catch ex As Exception
            ' Only the message carries over; callers see an ApplicationException without the
            ' original exception type.
            Throw New ApplicationException(ex.Message)
        End Try

        info_nodes = xmlDoc.SelectNodes("Session/Info")

        For Each info_node In info_nodes
            Try
                Info.Name = info_node("Name").InnerText
            Catch ex As NullReferenceException
            End Try
            Try
                ' Text that matches no horsepower name gives the enum's zero value rather than an
                ' error.
                Info.Horsepower = GetHorsepower(info_node("Horsepower").InnerText)
            Catch ex As NullReferenceException
            End Try
            Try
                Info.SerialNumber = info_node("SerialNumber").InnerText
            Catch ex As NullReferenceException
            End Try
            Try
                Info.SystemID = info_node("SystemID").InnerText
            Catch ex As NullReferenceException
            End Try
            Try
                Info.DirectionOfRotation = DirectionOfRotation(info_node("DirectionOfRotation").InnerText)
            Catch ex As NullReferenceException
            End Try
            Try
                Info.LastEdited = info_node("LastEdited").InnerText
            Catch ex As NullReferenceException
            End Try
            Try
                Info.EditedBy = info_node("EditedBy").InnerText
            Catch ex As NullReferenceException
            End Try
            Try
                Info.Workstation = info_node("Workstation").InnerText
            Catch ex As NullReferenceException
            End Try
            Try
                ' From here the optional elements are tested for Nothing first, so a file without
                ' them keeps the defaults.
                If Not (info_node("WheelSize") Is Nothing) Then
                    Info.WheelSize = info_node("WheelSize").InnerText
                End If
            Catch ex As NullReferenceException
            End Try
            Try
                If Not (info_node("GeneralDescription") Is Nothing) Then
                    Info.GeneralDescription = info_node("GeneralDescription").InnerText
                End If
            Catch ex As NullReferenceException
            End Try
            Try
                If Not (info_node("OutletDuctDims") Is Nothing) Then
                    Info.OutletDuctDims = info_node("OutletDuctDims").InnerText
                End If
            Catch ex As NullReferenceException
            End Try
            Try
                If Not (info_node("BlowerScrollDesc") Is Nothing) Then
                    Info.BlowerScrollDesc = info_node("BlowerScrollDesc").InnerText
                End If
            Catch ex As NullReferenceException
            End Try
            Try
                If Not (info_node("MotorModelNumber") Is Nothing) Then
                    Info.MotorModelNumber = info_node("MotorModelNumber").InnerText
                End If
            Catch ex As NullReferenceException
            End Try
            Try
                If Not (info_node("Voltage") Is Nothing) Then
                    Info.Voltage = info_node("Voltage").InnerText
                End If
            Catch ex As NullReferenceException
            End Try
            Try
                If Not (info_node("BlowerCharData") Is Nothing) Then
                    Info.BlowerCharData = info_node("BlowerCharData").InnerText
                End If
            Catch ex As NullReferenceException
            End Try
            Try
                Info.BlowerID = info_node("BlowerID").InnerText
            Catch ex As NullReferenceException
            End Try
            Try
                Info.CutbackSpeed = info_node("CutbackSpeed").InnerText
            Catch ex As NullReferenceException
            End Try
            Try
                Info.CutbackSlope = CutbackSlope(info_node("CutbackSlope").InnerText)
            Catch ex As NullReferenceException
            End Try
        Next

        Return Info

    End Function

    ''' <summary>
    ''' Matches the exact, case-sensitive member names as written by the serializer. Any other text,
    ''' including an empty element, returns the enum's zero value.
    ''' </summary>
    Private Function GetHorsepower(ByVal value As String) As SessionInfo.HorsepowerOptions
        Dim ho As SessionInfo.HorsepowerOptions

        Select Case value
            Case "One"
                ho = SessionInfo.HorsepowerOptions.One
            Case "OneHalf"
                ho = SessionInfo.HorsepowerOptions.OneHalf
            Case "OneThird"
                ho = SessionInfo.HorsepowerOptions.OneThird
            Case "ThreeQuarter"
                ho = SessionInfo.HorsepowerOptions.ThreeQuarter
            Case "OneExtraSpecial"
                ho = SessionInfo.HorsepowerOptions.OneExtraSpecial
            Case Else
                ho = Nothing
        End Select
        Return ho
    End Function
    ''' <summary>
    ''' Only "CW" and "CCW" are recognised. Anything else, such as "cw", falls back to CW.
    ''' </summary>
    Private Function DirectionOfRotation(ByVal value As String) As SessionInfo.DirectionOfRotationOptions
        Dim enum_value As SessionInfo.DirectionOfRotationOptions
        Select Case value
            Case "CW"
                enum_value = SessionInfo.DirectionOfRotationOptions.CW
            Case "CCW"
                enum_value = SessionInfo.DirectionOfRotationOptions.CCW
            Case Else
                enum_value = SessionInfo.DirectionOfRotationOptions.CW
        End Select
        Return enum_value
    End Function
    ''' <summary>
    ''' The file text must match these names exactly as spelled here. An unknown slope falls back to
    ''' FiveHundredths instead of failing.
    ''' </summary>
    Private Function CutbackSlope(ByVal value As String) As SessionInfo.CutbackSlopeOptions
        Dim enum_value As SessionInfo.CutbackSlopeOptions

        Select Case value
            Case "FiveHundredths"
                enum_value = SessionInfo.CutbackSlopeOptions.FiveHundredths
            Case "OneTenth"
                enum_value = SessionInfo.CutbackSlopeOptions.OneTenth
            Case "FifteenHundredths"
                enum_value = SessionInfo.CutbackSlopeOptions.FifteenHundredths
            Case "TwoTenths"
                enum_value = SessionInfo.CutbackSlopeOptions.TwoTenths
            Case "TwentyFiveHundredths"
                enum_value = SessionInfo.CutbackSlopeOptions.TwentyFiveHundredths
            Case "ThreeTenths"
                enum_value = SessionInfo.CutbackSlopeOptions.ThreeTenths
            Case "ThirtyFiveHundredths"
                enum_value = SessionInfo.CutbackSlopeOptions.ThirtyFiveHundredths
            Case "FourTenths"
                enum_value = SessionInfo.CutbackSlopeOptions.FourTenths
            Case "FourtyFiveHundredths"
                enum_value = SessionInfo.CutbackSlopeOptions.FourtyFiveHundredths
            Case "FiveTenths"
                enum_value = SessionInfo.CutbackSlopeOptions.FiveTenths
            Case "FiftyFiveHundredths"
                enum_value = SessionInfo.CutbackSlopeOptions.FiftyFiveHundredths
            Case "SixTenths"
                enum_value = SessionInfo.CutbackSlopeOptions.SixTenths
            Case "EightTenths"
                enum_value = SessionInfo.CutbackSlopeOptions.EightTenths
            Case "OnePercent"
                enum_value = SessionInfo.CutbackSlopeOptions.OnePercent
            Case "OnePointTwo"
                enum_value = SessionInfo.CutbackSlopeOptions.OnePointTwo
            Case "OnePointFour"
                enum_value = SessionInfo.CutbackSlopeOptions.OnePointFour
            Case "OnePointSix"
                enum_value = SessionInfo.CutbackSlopeOptions.OnePointSix
            Case "OnePointEight"
                enum_value = SessionInfo.CutbackSlopeOptions.OnePointEight
            Case "TwoPercent"
                enum_value = SessionInfo.CutbackSlopeOptions.TwoPercent
            Case "TwoPointTwo"
                enum_value = SessionInfo.CutbackSlopeOptions.TwoPointTwo
            Case "TwoPointFour"
                enum_value = SessionInfo.CutbackSlopeOptions.TwoPointFour
            Case "TwoPointSix"
                enum_value = SessionInfo.CutbackSlopeOptions.TwoPointSix
            Case "TwoPointEight"
                enum_value = SessionInfo.CutbackSlopeOptions.TwoPointEight
            Case "OneHundred"
                enum_value = SessionInfo.CutbackSlopeOptions.OneHundred
            Case Else
                enum_value = SessionInfo.CutbackSlopeOptions.FiveHundredths
        End Select

        Return enum_value

    End Function
    ''' <summary>
    ''' Returns full paths of files in the given directory only, without subdirectories. A missing
    ''' or unreadable directory is rethrown as an ApplicationException carrying the original
    ''' message.
    ''' </summary>
    Private Function ListFileNames(ByVal directory As String) As ArrayList
        Dim FileNames As ArrayList = New ArrayList()
        Try
            Dim DirectoryInfo As DirectoryInfo = New DirectoryInfo(directory)
            For Each s As FileInfo In DirectoryInfo.GetFiles("*." & FileExt)
                FileNames.Add(s.FullName)
            Next
            Return FileNames
        Catch ex As Exception
            Throw New ApplicationException(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Save and Deserialize spell the extension out literally, so changing this value alone would
    ''' stop the listing from finding saved sessions.
    ''' </summary>
    Public Const FileExt As String = "ECM_AFSession"
    ''' <summary>
    ''' The file name comes from Info.Name, so two sessions with the same name share one file. The
    ''' serializer is built from the runtime type, so the members of a derived Session are written
    ''' too.
    ''' </summary>
    Public Sub Save(ByVal oSession As Session, ByVal Path As String)

        Dim filename = System.IO.Path.Combine(Path, oSession.Info.Name + ".ECM_AFSession")

        ' CreateText truncates an existing file of the same name before writing.
        Dim outputFile As StreamWriter = File.CreateText(filename)
        Try
            Dim x As New XmlSerializer(oSession.GetType)
            x.Serialize(outputFile, oSession)
        Finally
            outputFile.Close()
        End Try

    End Sub
    ''' <summary>
    ''' Info.Name is passed without the extension because Deserialize appends it.
    ''' </summary>
    Public Function Load(Info As SessionInfo, path As String) As Session
        Return Deserialize(System.IO.Path.Combine(path, Info.Name))
    End Function
    ''' <summary>
    ''' Uses the same serialization as Save but into memory. Because the target is a StringWriter,
    ''' the XML declaration names UTF-16 as its encoding.
    ''' </summary>
    Public Function GetXMLString(ByVal oSession As Session) As String

        Dim output As New StringWriter
        Dim x As New XmlSerializer(oSession.GetType)
        x.Serialize(output, oSession)
        Return output.ToString()

    End Function
    ''' <summary>
    ''' Expects a path without the extension. The root element must deserialize as Session. The file
    ''' is closed in the Finally block even when the XML is invalid.
    ''' </summary>
    Public Function Deserialize(ByVal filename As String) As Session
        Dim s As XmlSerializer = New XmlSerializer(GetType(Session))
        Dim file As FileStream = New FileStream(filename & ".ECM_AFSession", FileMode.Open)
        Dim oSession As Session
        Try
            file.Position = 0
            Dim reader As XmlTextReader = New XmlTextReader(file)
            reader.XmlResolver = Nothing
            oSession = CType(s.Deserialize(reader), Session)
            reader.Close()
        Finally
            file.Close()
        End Try
        ' Whatever value was saved, a loaded session always comes back with this flag cleared.
        oSession.Info.NewAirflowCalcflg = False
        Return oSession
    End Function
    Public Function Import_KFixFile(filePath As String) As Session

        Dim fs As New FileStream(filePath, FileMode.Open, FileAccess.Read)
        Dim sr As New StreamReader(fs)
        With sr
            .BaseStream.Seek(0, SeekOrigin.Begin)
        End With

        Dim nSession As New Session
        Dim nSessionStep As New SessionStep

        Try
            nSession.Info.Name = sr.ReadLine
            ' For example, "1200,abc" sets MaxAirFlow to 1200. Split always returns at least one
            ' field, so the length test passes whenever the line exists.
            Dim oneLine() As String = ParseCSV(sr.ReadLine)
            If oneLine.Length >= 1 Then
                nSessionStep.MaxAirFlow = CDbl(oneLine(0))
            End If

            '' ''Parse Line 3 of File
            Dim lines As String = sr.ReadLine
            Dim tempValue As Double
            ' All four constants are required, and the first one missing aborts the import.
            If GetAConstantValue(lines, "A1 =", tempValue) Then
                nSessionStep.OriginalConstants.A1 = tempValue
            Else
                Throw New ApplicationException("Error reading Line 3 constatant A1 =")
            End If
            If GetAConstantValue(lines, "A2 =", tempValue) Then
                nSessionStep.OriginalConstants.A2 = tempValue
            Else
                Throw New ApplicationException("Error reading Line 3 constatant A2 =")
            End If
            If GetAConstantValue(lines, "A3 =", tempValue) Then
                nSessionStep.OriginalConstants.A3 = tempValue
            Else
                Throw New ApplicationException("Error reading Line 3 constatant A3 =")
            End If
            If GetAConstantValue(lines, "A4 =", tempValue) Then
                nSessionStep.OriginalConstants.A4 = tempValue
            Else
                Throw New ApplicationException("Error reading Line 3 constatant A4 =")
            End If

            '' ''Parse Line 4
            lines = sr.ReadLine()
            ' Because the tests are joined with And, the line is rejected only when none of the
            ' three headings appears; any one of them is enough.
            If FindValueInString(lines, "RPM") = False And
                FindValueInString(lines, "CFM") = False And
                FindValueInString(lines, "Color") = False Then
                Throw New ApplicationException("Unable to read line 4 (column headings) properly")
            End If

            Do While sr.Peek > -1
                lines = sr.ReadLine
                ' Locals declared without an initializer inside a VB loop keep the previous pass's
                ' value, so each is given an initial value here.
                Dim colCount As Integer = 0
                Dim tempstr As String
                Dim CFM As Double = 0
                Dim RPM As Double = 0
                Dim Torque As Double = 0
                Dim ColumnColor As Double = 0

                Dim nPoint As New Point
                Dim pointColor As System.Drawing.Color
                ' Each run of digits and dots is one column, and every other character acts as a
                ' separator. The inner loop leaves i on the first character after the run, so the
                ' outer Next moves past it. For example, "1200 850 0.3 4" gives CFM 1200, RPM 850,
                ' Torque 0.3 and colour 4. A fifth or later column is ignored.
                For i As Integer = 0 To lines.Length - 1
                    tempstr = ""
                    If IsNumeric(lines.Substring(i, 1)) Or lines.Substring(i, 1) = "." Then
                        colCount += 1

                        For j As Integer = i To lines.Length - 1
                            If IsNumeric(lines.Substring(j, 1)) Or lines.Substring(j, 1) = "." Then
                                tempstr = tempstr & lines.Substring(j, 1)
                                i = j
                            Else
                                i = j
                                Exit For
                            End If
                        Next

                        Select Case colCount
                            Case 1
                                CFM = CDbl(tempstr)
                            Case 2
                                ' The mode is set from each row's second column: 850 gives Airflow
                                ' and 0.8 gives Torque. The step keeps whatever the last row
                                ' decided, while each point is built with the mode current for its
                                ' own row.
                                If CDbl(tempstr) > 1D Then
                                    nSessionStep.OperatingMode = SessionStep.OperatingModeOptions.Airflow
                                Else
                                    nSessionStep.OperatingMode = SessionStep.OperatingModeOptions.Torque
                                End If
                                RPM = CDbl(tempstr)
                            Case 3
                                Torque = CDbl(tempstr)
                            Case 4
                                ColumnColor = CDbl(tempstr)
                        End Select
                    End If
                Next
                ' QBColor packs the colour as blue*65536 + green*256 + red. For example, colour 4
                ' gives 128, which splits to r=128, g=0, b=0. A missing colour column leaves 0,
                ' which maps to black. Values outside 0..15 also fall to black.
                If ColumnColor >= 0 And ColumnColor <= 15 Then
                    Dim BGRColor As Integer = QBColor(CType(ColumnColor, Integer))
                    Dim r, g, b As Integer
                    b = Int(BGRColor / 65536)
                    g = Int((BGRColor - b * 65536) / 256)
                    r = Int((BGRColor - b * 65536 - g * 256))
                    pointColor = Drawing.Color.FromArgb(255, r, g, b)
                Else
                    pointColor = Drawing.Color.Black
                End If
                ''stores the point with its color into the session step
                If nSessionStep.OperatingMode = SessionStep.OperatingModeOptions.Torque Then
                    nPoint.NewTorque(RPM, CFM, Torque, pointColor, 0, 0, 0)
                Else
                    nPoint.NewAirflow(CFM, Torque, RPM, pointColor, 0, 0, 0)
                End If
                ' An empty row still adds a point with all values zero.
                nSessionStep.OriginalPoints.Add(nPoint)
            Loop

            ''Closes the csv file
            sr.Close()
            fs.Close()

            ''add original points to the session
            nSession.SessionSteps.Add(nSessionStep)
            Return nSession
        Catch ex As Exception
            ' Both readers are closed before rethrowing, because the success path closes them only
            ' after the loop.
            sr.Close()
            fs.Close()
            Throw New ApplicationException(ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Splits on commas that are followed by an even number of double quotes, so commas inside
    ''' quoted text do not split. For example, 1200,"a,b",3 gives the fields 1200, "a,b" (quotes
    ''' kept) and 3.
    ''' </summary>
    Private Function ParseCSV(ByVal oneLine As String) As String()

        Dim patternCSV As String = ",(?=(?:[^" & Chr(34) & "]*" & Chr(34) & "[^" & Chr(34) & "]*" & Chr(34) & ")*(?![^" & Chr(34) & "]*" & Chr(34) & "))"
        Dim rXCSV As New Regex(patternCSV)
        Return rXCSV.Split(oneLine)

    End Function
    ''' <summary>
    ''' findString is the line being searched and value is the label. The search ignores case, and
    ''' the label is assumed to be exactly four characters long. After the label, every character up
    ''' to the next "A" is kept. For example, in "A1 = 0.5 A2 = 1.2" the label "A1 =" yields " 0.5
    ''' ", which CDbl reads as 0.5. Any other letter in that span makes the conversion throw.
    ''' </summary>
    Private Function GetAConstantValue(ByVal findString As String, ByVal value As String, ByRef retValue As Double) As Boolean
        Dim temp As String = ""
        Dim position As Integer

        findString = UCase(findString)
        ' The search starts at index 0, so a label at the very start of the line is found.
        position = findString.IndexOf(UCase(value), 0)

        If position >= 0 Then
            ' Skips past the four characters of the label, such as "A1 =", to reach the value.
            position = position + 4
            For i As Integer = position To findString.Length - 1
                If IsNumeric(findString.Substring(i, 1)) Or findString.Substring(i, 1) = "." Or findString.Substring(i, 1) <> "A" Then
                    temp = temp & findString.Substring(i, 1)
                ElseIf findString.Substring(i, 1) = "A" Then
                    Exit For
                End If
            Next
            retValue = CDbl(temp)
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Case-insensitive substring test, so "cfm" in the line matches the heading "CFM".
    ''' </summary>
    Private Function FindValueInString(ByVal findString As String, ByVal value As String) As Boolean

        findString = UCase(findString)
        If findString.IndexOf(UCase(value), 0) >= 0 Then
            Return True
        Else
            Return False
        End If

    End Function

End Class
End Namespace
