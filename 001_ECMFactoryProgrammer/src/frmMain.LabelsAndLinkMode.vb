' Prints product labels, writes their text to a file instead when settings ask for it, and reports
' link-mode results and COM port checks for the main form. PrintLabel decides between the
' configured printer, reached through ReportPrinter, and PrintLabelToFile, which fills the label's
' XML definition from the first row of its calculated values and writes every text item as a line
' of plain text. GenerateErrorLabelXML builds a complete two-line label definition in code, so an
' error message and serial number can go through PrintLabel without a stored layout.
' WriteLinkModeResults replaces a single result file with the outcome of a run.
' CheckForCorrectTIBVersion and SecondaryMemoryIsSmall each talk to the hardware through the
' shared App.ComPort object, so its connection and error text carry over from one call to the
' next.
Imports System.Xml
Imports System.IO
Imports SyvaRa

Imports ECM_ComPort_IO_Lib
Imports System.Data.SqlClient
Imports System.Text
Imports FentaFen.Reports
Imports ECM_ToolBox

Partial Public Class frmMain
  Inherits System.Windows.Forms.Form

  'Form level variable flags:

  Private Sub PrintLabel(ByVal labelInfo As LabelInfo, Optional ByVal preview As Boolean = False, Optional ByVal copies As Integer = 1)
    ' Sends one label either to the printer or to a text file. The file name and path are
    ' refreshed from settings first, because the LabelInfo may have been built before those
    ' settings changed.
    Dim rptPrinter As New ReportPrinter
    Dim lblStr As String
    Dim printerStr As String

    ' make sure this is up to date before printing
    labelInfo.LabelInfoFileName = Globals.Settings.LABEL_INFO_FILE_NAME
    labelInfo.LabelInfoFilePath = Globals.Settings.LABEL_INFO_FILE_PATH

    'If PRINT_TO_FILE = true, print the report to a file, not the printer:
    If Globals.Settings.PRINT_TO_FILE Then
      ' In preview mode the user confirms before anything is written, and answering No prints
      ' nothing at all. Outside preview the file is written without asking.
      If preview Then
        lblStr = resManager.GetString("strLabelWrittenToFile")
        printerStr = resManager.GetString("strPrintToFile")
        If MsgBox(lblStr, MsgBoxStyle.YesNo, printerStr) = MsgBoxResult.Yes Then
          Call PrintLabelToFile(labelInfo)
        End If
      Else
        Call PrintLabelToFile(labelInfo)
      End If
    Else
      ' The definition and value table go to the printer named in settings, using the given copy
      ' count. The last two flags are converted from settings with Convert.ToBoolean, so those
      ' settings must hold values that convert to Boolean.
      rptPrinter.PrintReport(labelInfo.ReportDefinition, labelInfo.CalcValuesTable, preview, copies, Globals.Settings.PRINTER, False, _
                           System.Convert.ToBoolean(Globals.Settings.PERFORM_ADDITIONAL_BARCODE_PROCESSING), System.Convert.ToBoolean(Globals.Settings.PRINT_ORIGIN_AT_MARGINS))
    End If

  End Sub

  ''' <summary>
  ''' Substitutes values into the label's XML by content type, then collects the text of every item
  ''' into one plain file at PRINT_TO_FILE_PATH.
  ''' </summary>
  Private Sub PrintLabelToFile(ByVal labelInfo As LabelInfo)
    Dim xmlDoc As New XmlDocument
    Dim xmlText As New StringBuilder
    Dim dataTable As DataTable = labelInfo.CalcValuesTable

    ' ReportDefinition must be well-formed XML. LoadXml throws otherwise, and nothing in this
    ' method catches that.
    xmlDoc.LoadXml(labelInfo.ReportDefinition)

    'Get all the "DrawablePicture" elements.
    For Each objectNode As XmlNode In xmlDoc.GetElementsByTagName("DrawablePicture")
      'Loop through each child node of each "DrawablePicture" element to get the sub items (pictures, text boxes, barcodes, etc.)
      For Each childNode As XmlNode In objectNode.ChildNodes
        'Select Case on the Content Type to get values to write out:
        If Not IsNothing(childNode.Attributes("ContentType")) Then
          Dim strKey As String

          ' Upper-casing makes the match case-insensitive, so "serialNumber" and "SERIALNUMBER"
          ' both select the first case. Content types not listed below, such as Fixed, keep their
          ' text unchanged.
          strKey = childNode.Attributes("ContentType").Value.ToUpper
          ' Only the first row of CalcValuesTable is read. Any failure in a lookup is caught and
          ' logged as a missing key, and the node keeps its existing text; this covers a missing
          ' column, an empty table or a node with no Text attribute.
          Try
            Select Case strKey
              Case "SERIALNUMBER"
                ' This column is named SerialNumber. The other cases use the upper-case content
                ' type itself as the column name.
                childNode.Attributes("Text").Value = dataTable.Rows(0).Item("SerialNumber")
              Case "TEXTFROMFILE1"
                childNode.Attributes("Text").Value = dataTable.Rows(0).Item("TEXTFROMFILE1")
              Case "TEXTFROMFILE2"
                childNode.Attributes("Text").Value = dataTable.Rows(0).Item("TEXTFROMFILE2")
              Case "TEXTFROMFILE3"
                childNode.Attributes("Text").Value = dataTable.Rows(0).Item("TEXTFROMFILE3")
              Case "TEXTFROMFILE4"
                childNode.Attributes("Text").Value = dataTable.Rows(0).Item("TEXTFROMFILE4")
              Case "TEXTFROMFILE5"
                childNode.Attributes("Text").Value = dataTable.Rows(0).Item("TEXTFROMFILE5")
              Case "TEXTFROMFILE6"
                childNode.Attributes("Text").Value = dataTable.Rows(0).Item("TEXTFROMFILE6")
              Case "IMAGEFROMFILE1"
                childNode.Attributes("Text").Value = dataTable.Rows(0).Item("IMAGEFROMFILE1")
              Case "IMAGEFROMFILE2"
                childNode.Attributes("Text").Value = dataTable.Rows(0).Item("IMAGEFROMFILE2")
              Case "IMAGEFROMFILE3"
                childNode.Attributes("Text").Value = dataTable.Rows(0).Item("IMAGEFROMFILE3")
              Case "IMAGEFROMFILE4"
                childNode.Attributes("Text").Value = dataTable.Rows(0).Item("IMAGEFROMFILE4")
              Case "TRANSACTIONINFO"
                childNode.Attributes("Text").Value = dataTable.Rows(0).Item("TRANSACTIONINFO")
            End Select
          Catch ex As Exception
            Globals.Logger.LogEvent(cLogger.EventCategory.GeneralEntry, cLogger.ErrorCategory.UserError, "", "", "", String.Format("Missing key ""{0}"" from LabelInfo.txt", strKey))
          End Try
        End If
        ' Every child with a Text attribute adds one line, whether or not it was filled above, so
        ' fixed text also appears in the output.
        If Not IsNothing(childNode.Attributes("Text")) Then
          xmlText.AppendLine(childNode.Attributes("Text").Value)
        End If
      Next
    Next

    'Get the "Report" items
    If Not IsNothing(xmlDoc("Report")) Then
      ' Report layouts keep their items under Report/Fields. Only fields that have a Text child
      ' element contribute a line, taken from its inner text.
      For Each objectNode As XmlNode In xmlDoc("Report")("Fields")
        'Make sure element isn't empty
        If Not IsNothing(objectNode.Item("Text")) Then
          xmlText.AppendLine(objectNode.Item("Text").InnerText)
        End If
      Next
    End If

    Try
      ' This StreamWriter constructor overwrites any existing file. A write error is shown in a
      ' message box and is not rethrown to PrintLabel.
      Using oFile As New StreamWriter(Globals.Settings.PRINT_TO_FILE_PATH)
        'Write out the file:
        oFile.Write(xmlText.ToString)
      End Using
    Catch ex As Exception
      MsgBox(ex.Message)
    End Try

  End Sub

  ''' <summary>
  ''' Builds a label definition with a 3.5 by 1.1 page and zero margins, holding two fixed text
  ''' items: the error message on the upper line and the serial number below it. Only
  ''' ReportDefinition is set on the returned LabelInfo.
  ''' </summary>
  Private Function GenerateErrorLabelXML(ByVal strErrorMessage As String, ByVal strSerialNumber As String) As LabelInfo
    Dim errorLabelInfo As New LabelInfo(False)
    Dim newDocument As New System.Xml.XmlDocument

    Dim newDeclaration As XmlDeclaration = newDocument.CreateXmlDeclaration("1.0", "utf-8", "")

    Dim drawablePictureNode As XmlElement = newDocument.CreateElement("DrawablePicture")
    Dim errorLabelNode As XmlElement = newDocument.CreateElement("DrawableText")
    Dim serialNumberNode As XmlElement = newDocument.CreateElement("DrawableText")
    Dim maxWidthNode As XmlElement = newDocument.CreateElement("MaxWidth")
    Dim evaluateNfwwNode As XmlElement = newDocument.CreateElement("EvaluateNeedForWordWrap")
    Dim resetSizeNode As XmlElement = newDocument.CreateElement("ResetSize")
    Dim isFromPrintPreviewNode As XmlElement = newDocument.CreateElement("IsFromPrintPreview")


    ' The right edge of each text box is its left edge plus the character count times this factor,
    ' rounded. For example, a 10-character message gives Round(127.83) = 128, so X2 = 128 + 15 =
    ' 143.
    Dim fontSizeToScreen As Double = 12.782608695652174
    Dim ERROR_LABEL_X1 As Integer = 0
    Dim ERROR_LABEL_X2 As Integer = 0


    'Set up some basic interaction with the label, as it cannot edit this text box once it is created
    maxWidthNode.AppendChild(newDocument.CreateTextNode("361"))
    evaluateNfwwNode.AppendChild(newDocument.CreateTextNode("false"))

    'Set up some basic header information for the document.
    drawablePictureNode.SetAttribute("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
    drawablePictureNode.SetAttribute("xmlns:xsd", "http://www.w3.org/2001/XMLSchema")
    drawablePictureNode.SetAttribute("PageSettings_MarginRight", "0")
    drawablePictureNode.SetAttribute("PageSettings_MarginLeft", "0")
    drawablePictureNode.SetAttribute("PageSettings_MarginTop", "0")
    drawablePictureNode.SetAttribute("PageSettings_MarginBottom", "0")
    drawablePictureNode.SetAttribute("PageSettings_Kind", "Custom")
    drawablePictureNode.SetAttribute("PageSettings_CustomName", "ZALVOLOR Error Label")
    drawablePictureNode.SetAttribute("BackColor", "-1")
    drawablePictureNode.SetAttribute("PageSettings_Landscape", "false")
    drawablePictureNode.SetAttribute("PageSettings_Height", "1.1")
    drawablePictureNode.SetAttribute("PageSettings_Width", "3.5")

    'Set the error label's position and other design aspects
    ERROR_LABEL_X1 = 15
    ERROR_LABEL_X2 = CInt(Math.Round(strErrorMessage.Length * fontSizeToScreen) + ERROR_LABEL_X1)
    errorLabelNode.SetAttribute("LineWidth", "0")
    errorLabelNode.SetAttribute("X1", ERROR_LABEL_X1.ToString)
    ' Both text boxes start at X 15 and are stacked vertically. This one spans Y 21 to 49 and the
    ' serial number spans Y 51 to 79, so the two never overlap.
    errorLabelNode.SetAttribute("Y1", "21")
    errorLabelNode.SetAttribute("X2", ERROR_LABEL_X2.ToString)
    errorLabelNode.SetAttribute("Y2", "49")
    errorLabelNode.SetAttribute("Rotation", "0")
    errorLabelNode.SetAttribute("BarcodeRotation", "0")
    errorLabelNode.SetAttribute("IsSelected", "false")
    errorLabelNode.SetAttribute("IsReadOnly", "false")
    errorLabelNode.SetAttribute("ForeColor", "-16777216")
    errorLabelNode.SetAttribute("BackColor", "0")
    errorLabelNode.SetAttribute("ContentType", "Fixed")
    errorLabelNode.SetAttribute("Text", strErrorMessage)
    errorLabelNode.SetAttribute("FontColor", "-16777216")
    ' Both text items store the same serialized font value, copied unchanged into each node.
    errorLabelNode.SetAttribute("Font", "AAEAAAD/////AQAAAAAAAAAMAgAAAFFTeXN0ZW0uRHJhd2luZywgVmVyc2lvbj00LjAuMC4wLCBDdWx0dXJlPW5ldXRyYWwsIFB1YmxpY0tleVRva2VuPWIwM2Y1ZjdmMTFkNTBhM2EFAQAAABNTeXN0ZW0uRHJhd2luZy5Gb250BAAAAAROYW1lBFNpemUFU3R5bGUEVW5pdAEABAQLGFN5c3RlbS5EcmF3aW5nLkZvbnRTdHlsZQIAAAAbU3lzdGVtLkRyYXdpbmcuR3JhcGhpY3NVbml0AgAAAAIAAAAGAwAAAAdWZXJkYW5hAAB8QQX8////GFN5c3RlbS5EcmF3aW5nLkZvbnRTdHlsZQEAAAAHdmFsdWVfXwAIAgAAAAEAAAAF+////xtTeXN0ZW0uRHJhd2luZy5HcmFwaGljc1VuaXQBAAAAB3ZhbHVlX18ACAIAAAADAAAACw==")
    errorLabelNode.SetAttribute("WordWrap", "false")

    ERROR_LABEL_X1 = 15
    ' X2 is computed from the serial number as it was passed in, before any replacement text is
    ' put in its place below.
    ERROR_LABEL_X2 = CInt(Math.Round(strSerialNumber.Length * fontSizeToScreen) + ERROR_LABEL_X1)
    ' An empty serial number, or one equal to this literal, is shown as the localized
    ' invalid-serial text from resources.
    If (strSerialNumber = "ZIK0ZJ") OrElse (strSerialNumber = "") Then
      strSerialNumber = resManager.GetString("strInvalidSerialNumber") ' Need to reset this serial number on the motor in order to print on the label
    End If

    serialNumberNode.SetAttribute("LineWidth", "0")
    serialNumberNode.SetAttribute("X1", ERROR_LABEL_X1.ToString)
    serialNumberNode.SetAttribute("Y1", "51")
    serialNumberNode.SetAttribute("X2", ERROR_LABEL_X2.ToString)
    serialNumberNode.SetAttribute("Y2", "79")
    serialNumberNode.SetAttribute("Rotation", "0")
    serialNumberNode.SetAttribute("BarcodeRotation", "0")
    serialNumberNode.SetAttribute("IsSelected", "false")
    serialNumberNode.SetAttribute("IsReadOnly", "false")
    serialNumberNode.SetAttribute("ForeColor", "-16777216")
    serialNumberNode.SetAttribute("BackColor", "0")
    serialNumberNode.SetAttribute("ContentType", "Fixed")
    serialNumberNode.SetAttribute("Text", strSerialNumber)
    serialNumberNode.SetAttribute("FontColor", "-16777216")
    serialNumberNode.SetAttribute("Font", "AAEAAAD/////AQAAAAAAAAAMAgAAAFFTeXN0ZW0uRHJhd2luZywgVmVyc2lvbj00LjAuMC4wLCBDdWx0dXJlPW5ldXRyYWwsIFB1YmxpY0tleVRva2VuPWIwM2Y1ZjdmMTFkNTBhM2EFAQAAABNTeXN0ZW0uRHJhd2luZy5Gb250BAAAAAROYW1lBFNpemUFU3R5bGUEVW5pdAEABAQLGFN5c3RlbS5EcmF3aW5nLkZvbnRTdHlsZQIAAAAbU3lzdGVtLkRyYXdpbmcuR3JhcGhpY3NVbml0AgAAAAIAAAAGAwAAAAdWZXJkYW5hAAB8QQX8////GFN5c3RlbS5EcmF3aW5nLkZvbnRTdHlsZQEAAAAHdmFsdWVfXwAIAgAAAAEAAAAF+////xtTeXN0ZW0uRHJhd2luZy5HcmFwaGljc1VuaXQBAAAAB3ZhbHVlX18ACAIAAAADAAAACw==")
    serialNumberNode.SetAttribute("WordWrap", "false")

    'Make sure each property of these nodes are correctly assigned.
    resetSizeNode.AppendChild(newDocument.CreateTextNode("true"))
    isFromPrintPreviewNode.AppendChild(newDocument.CreateTextNode("false"))

    'Add elements in order to bottom level "DrawablePicture" element.
    drawablePictureNode.AppendChild(errorLabelNode)
    drawablePictureNode.AppendChild(serialNumberNode)
    drawablePictureNode.AppendChild(resetSizeNode)
    drawablePictureNode.AppendChild(isFromPrintPreviewNode)

    'Add declaration to document
    newDocument.InsertBefore(newDeclaration, newDocument.DocumentElement)

    'Add final element "DrawablePicture" to XML document:
    newDocument.AppendChild(drawablePictureNode)

    ' OuterXml includes the declaration. When InsertBefore ran, the document had no root element
    ' yet, so a Nothing reference node made the declaration its first child, and the root was
    ' appended after it.
    errorLabelInfo.ReportDefinition = newDocument.OuterXml

    Return errorLabelInfo

  End Function

  ''' <summary>
  ''' Replaces the link-mode result file with a comma-separated line: time, success or failure text,
  ''' base-36 serial number, motor family and message. For example, a failed run with no motor read
  ''' gives time,Failure,Unknown,Unknown,message, with each word taken from localized resources.
  ''' </summary>
  Private Sub WriteLinkModeResults(ByVal Success As Boolean, ByVal Message As String, Optional ByVal ErrorMessageObject As SyvaRa.MELVAVELErrorMessage = Nothing)

    ' NormalizePath supplies the separating backslash. An empty setting leaves just the file name,
    ' which then resolves against the current directory.
    Dim linkErrorXmlPath As String = NormalizePath(Globals.Settings.LINK_MODE_FILE_PATH) & Globals.Settings.LINK_MODE_OUTPUT_FILE_NAME
    Dim fi As New FileInfo(linkErrorXmlPath)

    If fi.Exists Then
      Call fi.Delete()
    End If
    Dim bldLine As String

    ' Now() is converted with the current culture's date format, so the first field changes with
    ' regional settings.
    bldLine = Now() & ","

    If Success Then
      bldLine &= resManager.GetString("strSuccess") & ","
    Else
      bldLine &= resManager.GetString("strFailure") & ","
    End If

    Dim canParse As Boolean = False

    If UserMemoryMotor IsNot Nothing Then
      ' Group reports through canParse whether the family could be determined. If it cannot, the
      ' serial number is still written and the family field gets the unknown text.
      Dim family As String = UserMemoryMotor.Group(canParse, Application.StartupPath)

      If canParse Then
        bldLine &= UserMemoryMotor.SerialNumberAsBase36 & "," & family & "," & Message
      Else
        bldLine &= UserMemoryMotor.SerialNumberAsBase36 & "," & resManager.GetString("strUnknown") & "," & Message
      End If
    Else
      bldLine &= resManager.GetString("strUnknown") & "," & resManager.GetString("strUnknown") & "," & Message
    End If

    'Append error message to message if one is given
    If ErrorMessageObject IsNot Nothing Then
      With ErrorMessageObject
        ' Error details follow the summary as name=value lines, one per field, so the file then
        ' holds more than one line.
        bldLine &= vbCrLf
        bldLine &= resManager.GetString("strERROR_NUMBER") & "=" & .ErrorNumber & vbCrLf
        bldLine &= resManager.GetString("strERROR_CATEGORY") & "=" & .Category & vbCrLf
        bldLine &= resManager.GetString("strERROR_CAUSES") & "=" & .Causes & vbCrLf
        bldLine &= resManager.GetString("strERROR_TROUBLESHOOT") & "=" & .Steps
      End With
    End If

    Dim objWriter As StreamWriter
    objWriter = File.CreateText(linkErrorXmlPath)
    objWriter.WriteLine(bldLine)
    objWriter.Close()
  End Sub

  ''' <summary>
  ''' Trims surrounding spaces and makes sure the path ends in a backslash: " C:\Link " becomes
  ''' "C:\Link\", and "C:\Link\" stays as it is. Blank input returns an empty string, and that guard
  ''' is what keeps the Length - 1 substring from failing.
  ''' </summary>
  Private Function NormalizePath(ByVal myPath As String) As String
    Dim str As String

    str = myPath.Trim
    If str <> "" Then
      If str.Substring(str.Length - 1) <> "\" Then
        str += "\"
      End If
    End If

    Return str

  End Function

  ''' <summary>
  ''' Confirms that the programming interface answers and reports version 5 or higher. A failed
  ''' connection and a low version each log an entry, warn the user and return False. The success
  ''' branch disconnects and clears the error text before returning True.
  ''' </summary>
  Private Function CheckForCorrectTIBVersion() As Boolean
    Dim pibPresent As Boolean

    ' Clearing first means the error text shown if the connection fails comes from this attempt
    ' alone.
    App.ComPort.ClearErrorMessage()

    App.ComPort.ConnectToPI(True)
    pibPresent = App.ComPort.Connected

    If Not pibPresent Then
      Logger.LogEvent(cLogger.EventCategory.GeneralEntry, cLogger.ErrorCategory.UserError, "", "", "", resManager.GetString("strUnableToConnectToTIB"))
      MsgBox(resManager.GetString("strUnableToCommunicateWithPIM") + vbCrLf + vbCrLf + App.ComPort.ErrorMessage + vbCrLf + vbCrLf + resManager.GetString("strPleaseCheckConnections"), MsgBoxStyle.Exclamation, resManager.GetString("strConnectionWarning"))
      Return (False)
    ElseIf (App.ComPort.ReportTIBVersion < 5) Then   'Only PIBs that are at version 5 and higher shall use this software:
      Logger.LogEvent(cLogger.EventCategory.GeneralEntry, cLogger.ErrorCategory.TIBVersionError, "", "", "", resManager.GetString("strTIBVersionWarning"))
      MsgBox(resManager.GetString("strPIBDoesntFullySupportLatestECMProducts") + vbCrLf + resManager.GetString("strPleaseContactZALVOLORForUpdate"), MsgBoxStyle.Exclamation, resManager.GetString("strProgrammingModuleWarning"))
      Return (False)
    Else
      App.ComPort.Disconnect()
      App.ComPort.ClearErrorMessage()
      Return (True)
    End If

  End Function

  ''' <summary>
  ''' Probes memory size by writing one test byte at the offsets supplied by the secondary memory
  ''' object for this product type. It returns True only when that write fails. Every other outcome
  ''' returns False after showing a message: a setup error, a Nothing memory object or an exception.
  ''' </summary>
  Private Function SecondaryMemoryIsSmall(ByVal MotorProductType As UserMemory.ProductTypes) As Boolean
    'COMMENTS: 1) Opens a test transaction with the
    '             motor and secondary memory and tries
    '             to write a single byte to the secondary
    '             byte's higher 1-bit location.
    '          2) If ERROR, returns TRUE if the secondary
    '             memory address that was written to is
    '             actually the motor's Primary User Memory
    '             location, else returns FALSE.
    '          3) If NO ERROR, returns FALSE
    '          4) Closes any open transactions

    Dim LocalSecondaryByteObject As SecondaryUserMemory
    Dim rVal As Boolean

    'Attempt to write a byte to the higher 2-byte
    LocalSecondaryByteObject = SyvaRa.Globals.NewSecondaryMemory(MotorProductType, SecondaryUserMemory.ReadType.DiagnosticInfo)

    Try
      ' When NewSecondaryMemory gives Nothing, there is no test offset to write to, so the Else
      ' branch reports a chip size error instead.
      If LocalSecondaryByteObject IsNot Nothing Then

        'DECLARATIONS AND INITIALIZATIONS:
        Dim CommPort As ECM_ComPort_IO_Lib.CommManager = Globals.App.ComPort
        Dim SndToSecondaryByteHigh As Byte
        Dim SndToSecondaryByteLow As Byte
        Me.Cursor = Cursors.WaitCursor

        SndToSecondaryByteLow = LocalSecondaryByteObject.TestByteStartingOffsetLow
        SndToSecondaryByteHigh = LocalSecondaryByteObject.TestByteStartingOffsetHigh


        'Clear the error message buffer in the ECM COM Port object:
        CommPort.ClearErrorMessage()

        'Connect to PI if not yet connected
        If (Not CommPort.Connected) Then
          ' Connecting and entering passthrough mode happen only when they are not already active,
          ' so the probe can reuse a session that is already open.
          CommPort.ConnectToPI(True)
        End If

        'Enter Passthrough Mode if not in this mode already
        If (Not CommPort.PassthroughModeActive) Then
          CommPort.EnterPIPassthroughMode(True, True)
        End If

        'Verify the COM Port Communications was successfully established with the PI:
        If (CommPort.ErrorMessage.Length > 0) Then
          ' Any error text left by connecting or by passthrough ends the probe before the write
          ' and returns False, the same result as a large memory.
          Me.Cursor = Cursors.Default
          MessageBox.Show(resManager.GetString("strUnableToEstablishCommunicationsWithTheMotor") + Chr(10) + _
          CommPort.ErrorMessage, resManager.GetString("strReadFromMotor"), MessageBoxButtons.OK, MessageBoxIcon.Error)
          LocalSecondaryByteObject = Nothing
          Return (False)
        End If

        '******************************************************************
        'LOCAL VARIABLES:
        Dim rc As Boolean

        rc = CommPort.WriteSingleByteSecMem(SndToSecondaryByteLow, SndToSecondaryByteHigh)

        ' A successful write means the test location accepted the byte, so the memory is reported
        ' as not small. A failed write reports it as small.
        rVal = Not rc
        LocalSecondaryByteObject = Nothing
        Return rVal

        'End of code to write single byte of data to PROM
        '******************************************************************
      Else
        Me.Cursor = Cursors.Default
        Globals.App.ComPort.Disconnect()
        MessageBox.Show(resManager.GetString("strErrorDeterminingSecondaryMemoryChipSize"), resManager.GetString("strSecondaryMemoryChipSize"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return (False)
      End If
    Catch ex As Exception
      Me.Cursor = Cursors.Default
      ' After an exception the port is disconnected, so the next hardware operation has to
      ' reconnect. The message shows the port's own error text together with the exception text.
      Globals.App.ComPort.Disconnect()
      LocalSecondaryByteObject = Nothing
      MessageBox.Show(resManager.GetString("strErrorReadingDataFromMotor") + Chr(10) + _
      Globals.App.ComPort.ErrorMessage + Chr(10) + ex.Message, resManager.GetString("strReadFromMotor"), _
      MessageBoxButtons.OK, MessageBoxIcon.Error)
      Return (False)
    End Try

  End Function

End Class
