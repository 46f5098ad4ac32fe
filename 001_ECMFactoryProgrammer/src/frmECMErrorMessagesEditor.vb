' Edits a set of error messages stored under a folder path taken from settings, one message at a
' time. Initialize fills the category and icon lists from two enums, builds a message object from
' that path, and then shows it. Each navigation, selection and restore handler replaces
' _DisplayedError and redraws every field through LoadErrorMessageOnScreen. Save and preview go
' the other way: they first copy the fields back into that same object through
' PrepareErrorMessage. FilePath and _DisplayedError are the state all handlers share, so
' Initialize must run before any other handler. A separate button writes a fixed two-row seed
' table to the document folder as an XML dataset.
Imports SyvaRa

Public Class frmECMErrorMessagesEditor

    ''' <summary>
    ''' Supplies every user-visible string, both message box texts and the seeded row texts, by key
    ''' from the named resource set in frmMain's assembly.
    ''' </summary>
    Private resManager As New Resources.ResourceManager("ECM_FactoryProgrammer.strRosettaStone", GetType(frmMain).Assembly)

#Region "Private Members"

    ''' <summary>
    ''' Set only by Initialize, and after it always ends with a backslash, so each
    ''' MELVAVELErrorMessage call receives the folder with a trailing separator.
    ''' </summary>
    Private FilePath As String
    ''' <summary>
    ''' The message the screen reflects. Navigation handlers replace it, while preview and save
    ''' overwrite its fields in place from the controls.
    ''' </summary>
    Private _DisplayedError As MELVAVELErrorMessage

#End Region

    
#Region "Private Methods"

    ''' <summary>
    ''' Rebuilds the number combo from the pipe-joined string that GetErrorNumbers returns. Empty
    ''' pieces are skipped, so "10|20|" yields the items 10 and 20. The item order matters because
    ''' btnAddMessage_Click reads the last item.
    ''' </summary>
    Private Sub LoadErrorNumbers()
        Dim ErrorNumbers() As String = Split(_DisplayedError.GetErrorNumbers, "|")

        cboErrorNumber.Items.Clear()
        For Each value As String In ErrorNumbers
            If value <> "" Then cboErrorNumber.Items.Add(value)
        Next
        cboErrorNumber.Text = CStr(_DisplayedError.ErrorNumber)
    End Sub

    Private Sub LoadErrorCategories()
        ' The combo index is used directly as the category value, in LoadErrorMessageOnScreen and
        ' in PrepareErrorMessage. The names must therefore sit at positions equal to their numeric
        ' values.
        Dim arrCategories() As String = [Enum].GetNames(GetType(MELVAVELErrorMessage.ErrorMessageCategory))

        cboErrorCategory.Items.Clear()
        For Each strCategory As String In arrCategories
            cboErrorCategory.Items.Add(strCategory)
        Next
    End Sub

    Private Sub LoadErrorIcons()
        ' GetNames and GetValues list the enum in the same order. PrepareErrorMessage relies on
        ' this to turn the selected position back into an icon value.
        Dim arrIcons() As String = [Enum].GetNames(GetType(MELVAVELErrorMessage.ErrorMessageIcon))

        cboErrorIcon.Items.Clear()
        For Each strIcon As String In arrIcons
            cboErrorIcon.Items.Add(strIcon)
        Next
    End Sub

    ''' <summary>
    ''' Field-for-field inverse of PrepareErrorMessage, copying every property of the given message
    ''' into its control. It reads only the object and never touches the file.
    ''' </summary>
    Private Sub LoadErrorMessageOnScreen(ByVal ErrorMessage As MELVAVELErrorMessage)
        With ErrorMessage
            txtErrorNumber.Text = CStr(.ErrorNumber)
            ' Setting the combo text can select the matching item and so raise
            ' cboErrorNumber_SelectedIndexChanged, which rebuilds _DisplayedError for that number.
            cboErrorNumber.Text = CStr(.ErrorNumber)
            ' The category is converted to its integer value and used as a list position. A value
            ' outside the list's range makes SelectedIndex throw.
            cboErrorCategory.SelectedIndex = .Category
            ' The icon is chosen by name, not by index. Selecting it raises
            ' cboErrorIcon_SelectedIndexChanged, which updates the picture box.
            cboErrorIcon.Text = [Enum].GetName(GetType(MELVAVELErrorMessage.ErrorMessageIcon), .Icon)
            txtMMTitle.Text = .ManualModeTitle
            txtMMDesc.Text = .ManualModeDescription
            txtLMTitle.Text = .LinkModeTitle
            txtLMDesc.Text = .LinkModeDescription
            txtCause1.Text = .Cause1
            txtCause2.Text = .Cause2
            txtCause3.Text = .Cause3
            txtCause4.Text = .Cause4
            txtCause5.Text = .Cause5
            txtCause6.Text = .Cause6
            txtCause7.Text = .Cause7
            txtCause8.Text = .Cause8
            txtCause9.Text = .Cause9
            txtCause10.Text = .Cause10
            txtStep1.Text = .Step1
            txtStep2.Text = .Step2
            txtStep3.Text = .Step3
            txtStep4.Text = .Step4
            txtStep5.Text = .Step5
            txtStep6.Text = .Step6
            txtStep7.Text = .Step7
            txtStep8.Text = .Step8
            txtStep9.Text = .Step9
            txtStep10.Text = .Step10
        End With
    End Sub

    ''' <summary>
    ''' Writes the control contents into the passed object without saving anything. Callers decide
    ''' whether to save it or only preview it.
    ''' </summary>
    Private Sub PrepareErrorMessage(ByVal ErrorMessage As MELVAVELErrorMessage)
        With ErrorMessage
            ' CInt throws on empty or non-numeric text, so save and preview need a number in this
            ' box.
            .ErrorNumber = CInt(txtErrorNumber.Text)
            .Category = CType(cboErrorCategory.SelectedIndex, MELVAVELErrorMessage.ErrorMessageCategory)
            ' The selected position picks the enum value at the same place in GetValues, matching
            ' the order LoadErrorIcons used.
            .Icon = [Enum].GetValues(GetType(MELVAVELErrorMessage.ErrorMessageIcon))(cboErrorIcon.SelectedIndex)
            .ManualModeTitle = txtMMTitle.Text
            .ManualModeDescription = txtMMDesc.Text
            .LinkModeTitle = txtLMTitle.Text
            .LinkModeDescription = txtLMDesc.Text
            .Cause1 = txtCause1.Text
            .Cause2 = txtCause2.Text
            .Cause3 = txtCause3.Text
            .Cause4 = txtCause4.Text
            .Cause5 = txtCause5.Text
            .Cause6 = txtCause6.Text
            .Cause7 = txtCause7.Text
            .Cause8 = txtCause8.Text
            .Cause9 = txtCause9.Text
            .Cause10 = txtCause10.Text
            .Step1 = txtStep1.Text
            .Step2 = txtStep2.Text
            .Step3 = txtStep3.Text
            .Step4 = txtStep4.Text
            .Step5 = txtStep5.Text
            .Step6 = txtStep6.Text
            .Step7 = txtStep7.Text
            .Step8 = txtStep8.Text
            .Step9 = txtStep9.Text
            .Step10 = txtStep10.Text
        End With
    End Sub

    ''' <summary>
    ''' Both enum lists are filled before any message is shown, because LoadErrorMessageOnScreen
    ''' selects into them by index and by name.
    ''' </summary>
    Private Sub Initialize()
        FilePath = Globals.Settings.ERROR_DATA_FILE_PATH
        ' A settings value such as "Data" becomes "Data\" here, while a value already ending in a
        ' backslash is left unchanged.
        If FilePath.EndsWith("\") = False Then
            FilePath &= "\"
        End If
        LoadErrorCategories()
        LoadErrorIcons()
        _DisplayedError = New MELVAVELErrorMessage(FilePath)
        ' UpdateErrorData is given the same folder the object was built from.
        _DisplayedError.UpdateErrorData(FilePath)

        ' A fresh object is built after the update, so the screen shows the data as it stands
        ' after UpdateErrorData.
        _DisplayedError = New MELVAVELErrorMessage(FilePath)
        ' The number list is loaded before the message, so the combo already holds the number that
        ' LoadErrorMessageOnScreen writes into it.
        LoadErrorNumbers()
        LoadErrorMessageOnScreen(_DisplayedError)
    End Sub

    ''' <summary>
    ''' Resets every field for a new entry. Selecting icon index 0 hides the picture through the
    ''' icon handler. Both lists must already be filled, or index 0 throws.
    ''' </summary>
    Private Sub ClearScreen()
        txtErrorNumber.Text = ""
        cboErrorCategory.SelectedIndex = 0
        cboErrorIcon.SelectedIndex = 0
        txtMMTitle.Text = ""
        txtMMDesc.Text = ""
        txtLMTitle.Text = ""
        txtLMDesc.Text = ""
        txtCause1.Text = ""
        txtCause2.Text = ""
        txtCause3.Text = ""
        txtCause4.Text = ""
        txtCause5.Text = ""
        txtCause6.Text = ""
        txtCause7.Text = ""
        txtCause8.Text = ""
        txtCause9.Text = ""
        txtCause10.Text = ""
        txtStep1.Text = ""
        txtStep2.Text = ""
        txtStep3.Text = ""
        txtStep4.Text = ""
        txtStep5.Text = ""
        txtStep6.Text = ""
        txtStep7.Text = ""
        txtStep8.Text = ""
        txtStep9.Text = ""
        txtStep10.Text = ""
    End Sub

#End Region

#Region "Form Events"

    Private Sub frmECMErrorMessagesEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Initialize()
    End Sub

    Private Sub btnCloseForm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCloseForm.Click
        ' The reference is dropped before closing, so the form keeps no message object after
        ' Close.
        _DisplayedError = Nothing
        Me.Close()
    End Sub

    ''' <summary>
    ''' Writes the hard-coded seed rows only. Nothing on screen and nothing in FilePath is included.
    ''' </summary>
    Private Sub btnCreateDataSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateDataSet.Click
        BuildAndSaveDataset()
        MessageBox.Show(resManager.GetString("strXMLFileCreated"))
    End Sub

#End Region

#Region "Preview Panel Functions"

    Private Sub btnPreviewMessage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPreviewMessage.Click
        ' Unsaved edits are copied into _DisplayedError first, so the preview shows them. They
        ' also stay in that object until it is replaced.
        PrepareErrorMessage(_DisplayedError)
        Dim dlgPreview As New dlgDisplayECMErrorMessage
        dlgPreview.DisplayMessage(_DisplayedError, "")
    End Sub

#End Region

#Region "Navigation Panel Functions"

    ''' <summary>
    ''' An editable number box means btnAddMessage_Click put the form in add mode. Saving locks and
    ''' hides the box again, returning control of the number to the combo.
    ''' </summary>
    Private Sub btnSaveMessage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveMessage.Click
        If txtErrorNumber.ReadOnly = False Then
            txtErrorNumber.ReadOnly = True
            txtErrorNumber.Visible = False
        End If
        PrepareErrorMessage(_DisplayedError)
        _DisplayedError.SaveMessage(FilePath)
        ' The number list is reloaded after saving, so a newly added number appears among the
        ' items.
        LoadErrorNumbers()
        LoadErrorMessageOnScreen(_DisplayedError)
        MessageBox.Show(resManager.GetString("strMessageSaved"))
    End Sub

    Private Sub btnNavFirst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNavFirst.Click
        ' Uses the same path-only constructor that Initialize uses. Edits that were not saved are
        ' discarded.
        _DisplayedError = New MELVAVELErrorMessage(FilePath)
        LoadErrorMessageOnScreen(_DisplayedError)
    End Sub

    Private Sub btnNavPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNavPrev.Click
        ' The returned object replaces the current one, and the redraw overwrites the controls, so
        ' unsaved edits are lost.
        _DisplayedError = _DisplayedError.PreviousErrorMessage(FilePath, _DisplayedError)
        LoadErrorMessageOnScreen(_DisplayedError)
    End Sub

    Private Sub btnNavNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNavNext.Click
        _DisplayedError = _DisplayedError.NextErrorMessage(FilePath, _DisplayedError)
        LoadErrorMessageOnScreen(_DisplayedError)
    End Sub

    Private Sub btnNavLast_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNavLast.Click
        _DisplayedError = _DisplayedError.LastErrorMessage(FilePath, _DisplayedError)
        LoadErrorMessageOnScreen(_DisplayedError)
    End Sub

#End Region

#Region "Message Editing Panel"

    ''' <summary>
    ''' Clears the fields, then exposes an editable number box holding the proposed next number. A
    ''' later save writes the entered fields into the fresh object built below.
    ''' </summary>
    Private Sub btnAddMessage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddMessage.Click

        ClearScreen()

        txtErrorNumber.ReadOnly = False
        txtErrorNumber.Focus()
        txtErrorNumber.Visible = True
        ' Proposes the last listed number plus 10, so a last item of "20" gives "30". With an
        ' empty list, Items(-1) throws.
        txtErrorNumber.Text = Convert.ToString(Convert.ToSingle(cboErrorNumber.Items(cboErrorNumber.Items.Count - 1)) + 10)

        _DisplayedError = New MELVAVELErrorMessage(FilePath)
    End Sub

    Private Sub cboErrorIcon_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboErrorIcon.SelectedIndexChanged
        ' Index 0 hides the picture, and indexes 1 to 4 show images 0 to 3 of the image list. Any
        ' other index leaves the picture as it was.
        Select Case cboErrorIcon.SelectedIndex
            Case 0
                pcbErrorIcon.Visible = False
            Case 1
                pcbErrorIcon.Visible = True
                pcbErrorIcon.Image = imgErrorIconsList.Images(0)
            Case 2
                pcbErrorIcon.Visible = True
                pcbErrorIcon.Image = imgErrorIconsList.Images(1)
            Case 3
                pcbErrorIcon.Visible = True
                pcbErrorIcon.Image = imgErrorIconsList.Images(2)
            Case 4
                pcbErrorIcon.Visible = True
                pcbErrorIcon.Image = imgErrorIconsList.Images(3)
        End Select
    End Sub

    Private Sub cboErrorNumber_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboErrorNumber.SelectedIndexChanged
        ' Builds the message for the chosen number, passing category 0 cast to the enum.
        ' Non-numeric combo text makes Convert.ToSingle throw.
        _DisplayedError = New MELVAVELErrorMessage(FilePath, Convert.ToSingle(cboErrorNumber.Text), CType(0, MELVAVELErrorMessage.ErrorMessageCategory))
        LoadErrorMessageOnScreen(_DisplayedError)
    End Sub

    Private Sub btnRestoreMessage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestoreMessage.Click
        ' The object refreshes its own fields from the folder. The redraw then shows those values
        ' in place of any edits.
        _DisplayedError.RestoreErrorMessage(FilePath)
        LoadErrorMessageOnScreen(_DisplayedError)
    End Sub

    Private Sub btnRestoreAllMessages_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestoreAllMessages.Click
        _DisplayedError = New MELVAVELErrorMessage(FilePath)
        ' After the full restore, Initialize runs again so that both lists, the number combo and
        ' the displayed message are rebuilt from the restored data.
        _DisplayedError.RestoreErrorData(FilePath)
        Me.Initialize()
    End Sub

    ''' <summary>
    ''' Builds a table with non-null Int32 columns errNumber and errCategory, an Int32 errIcon
    ''' column, and string columns for the titles, descriptions, ten causes and ten steps.
    ''' </summary>
    Private Sub BuildAndSaveDataset()
        Dim tblECMError As New DataTable("ECMErrorMessage")
        Dim colErrorNumber As New DataColumn("errNumber", GetType(System.Int32))
        tblECMError.Columns.Add(colErrorNumber)
        tblECMError.Columns.Item(0).AllowDBNull = False

        Dim colErrorCategory As New DataColumn("errCategory", GetType(System.Int32))
        tblECMError.Columns.Add(colErrorCategory)
        tblECMError.Columns.Item(1).AllowDBNull = False

        Dim colErrorIcon As New DataColumn("errIcon", GetType(System.Int32))
        tblECMError.Columns.Add(colErrorIcon)

        Dim colMMTitle As New DataColumn("errManualModeTitle", GetType(System.String))
        tblECMError.Columns.Add(colMMTitle)

        Dim colMMDesc As New DataColumn("errManualModeDescription", GetType(System.String))
        tblECMError.Columns.Add(colMMDesc)

        Dim colLMTitle As New DataColumn("errLinkModeTitle", GetType(System.String))
        tblECMError.Columns.Add(colLMTitle)

        Dim colLMDesc As New DataColumn("errLinkModeDescription", GetType(System.String))
        tblECMError.Columns.Add(colLMDesc)

        Dim colCause1 As New DataColumn("errCause1", GetType(System.String))
        tblECMError.Columns.Add(colCause1)

        Dim colCause2 As New DataColumn("errCause2", GetType(System.String))
        tblECMError.Columns.Add(colCause2)

        Dim colCause3 As New DataColumn("errCause3", GetType(System.String))
        tblECMError.Columns.Add(colCause3)

        Dim colCause4 As New DataColumn("errCause4", GetType(System.String))
        tblECMError.Columns.Add(colCause4)

        Dim colCause5 As New DataColumn("errCause5", GetType(System.String))
        tblECMError.Columns.Add(colCause5)

        Dim colCause6 As New DataColumn("errCause6", GetType(System.String))
        tblECMError.Columns.Add(colCause6)

        Dim colCause7 As New DataColumn("errCause7", GetType(System.String))
        tblECMError.Columns.Add(colCause7)

        Dim colCause8 As New DataColumn("errCause8", GetType(System.String))
        tblECMError.Columns.Add(colCause8)

        Dim colCause9 As New DataColumn("errCause9", GetType(System.String))
        tblECMError.Columns.Add(colCause9)

        Dim colCause10 As New DataColumn("errCause10", GetType(System.String))
        tblECMError.Columns.Add(colCause10)

        Dim colStep1 As New DataColumn("errStep1", GetType(System.String))
        tblECMError.Columns.Add(colStep1)

        Dim colStep2 As New DataColumn("errStep2", GetType(System.String))
        tblECMError.Columns.Add(colStep2)

        Dim colStep3 As New DataColumn("errStep3", GetType(System.String))
        tblECMError.Columns.Add(colStep3)

        Dim colStep4 As New DataColumn("errStep4", GetType(System.String))
        tblECMError.Columns.Add(colStep4)

        Dim colStep5 As New DataColumn("errStep5", GetType(System.String))
        tblECMError.Columns.Add(colStep5)

        Dim colStep6 As New DataColumn("errStep6", GetType(System.String))
        tblECMError.Columns.Add(colStep6)

        Dim colStep7 As New DataColumn("errStep7", GetType(System.String))
        tblECMError.Columns.Add(colStep7)

        Dim colStep8 As New DataColumn("errStep8", GetType(System.String))
        tblECMError.Columns.Add(colStep8)

        Dim colStep9 As New DataColumn("errStep9", GetType(System.String))
        tblECMError.Columns.Add(colStep9)

        Dim colStep10 As New DataColumn("errStep10", GetType(System.String))
        tblECMError.Columns.Add(colStep10)

        ' Makes errNumber the key, so adding a second row with the same number throws a
        ' ConstraintException.
        Dim arrPKs(0) As DataColumn
        arrPKs(0) = colErrorNumber
        tblECMError.PrimaryKey = arrPKs

        Dim drECMError As DataRow
        drECMError = tblECMError.NewRow()
        ' Columns left unset in a row, such as the later causes and steps, stay DBNull.
        drECMError("errNumber") = 10
        drECMError("errCategory") = 0
        drECMError("errIcon") = 16
        drECMError("errManualModeTitle") = resManager.GetString("strCommunicationsError")
        drECMError("errManualModeDescription") = resManager.GetString("strUnableToGetConnectedMotorToEnterTestMode") & vbNewLine & resManager.GetString("strMotorFailedToRespondCorrectlyWhenAttemptingToEnterX13TestMode")
        drECMError("errLinkModeTitle") = resManager.GetString("strCommunicationsError")
        drECMError("errLinkModeDescription") = resManager.GetString("strUnableToGetConnectedMotorToEnterTestMode") & vbNewLine & resManager.GetString("strMotorFailedToRespondCorrectlyWhenAttemptingToEnterX13TestMode")
        drECMError("errCause1") = resManager.GetString("strInterruptedCommunicationsDuringProgrammingProcess")
        drECMError("errCause2") = resManager.GetString("strControlBiasSupplyUnableToPowerUp")
        drECMError("errStep1") = resManager.GetString("strClickOK")
        drECMError("errStep2") = resManager.GetString("strProgramTheMotorAgain")
        drECMError("errStep3") = resManager.GetString("strIfItFailsAgainTheMotorMayBeFaulty")
        tblECMError.Rows.Add(drECMError)

        drECMError = tblECMError.NewRow
        drECMError("errNumber") = 20
        drECMError("errCategory") = 2
        drECMError("errIcon") = 16
        drECMError("errManualModeTitle") = resManager.GetString("strChecksumError")
        drECMError("errManualModeDescription") = resManager.GetString("strChecksumErrorInDataFromMotor") & vbNewLine & resManager.GetString("strCannotContinueWithMotorProgrammingOperation")
        drECMError("errLinkModeTitle") = resManager.GetString("strCommunicationsError")
        drECMError("errLinkModeDescription") = resManager.GetString("strChecksumErrorInDataFromMotor") & vbNewLine & resManager.GetString("strCannotContinueWithMotorProgrammingOperation")
        drECMError("errCause1") = resManager.GetString("strTriedToProgramAMotorThatFailedTheAETesterPassmarkSetButChecksumsInvalid")
        drECMError("errCause2") = resManager.GetString("strInterruptedCommunicationsDuringProgrammingProcess")
        drECMError("errStep1") = resManager.GetString("strSetMotorAsideAndIdentify")
        tblECMError.Rows.Add(drECMError)

        Dim dsECMErrors As New DataSet("ECMErrorData")
        dsECMErrors.Tables.Add(tblECMError)

        ' FileMode.Create overwrites any existing file of this name in the document folder.
        Dim s As System.IO.Stream = New System.IO.FileStream(System.IO.Path.Combine(SyvaRa.Globals.DocumentPath, "ECMErrorData.xml"), System.IO.FileMode.Create)
        ' The schema is embedded in the file, so reading it back restores the column types and the
        ' primary key.
        dsECMErrors.WriteXml(s, XmlWriteMode.WriteSchema)
        s.Flush()
        s.Close()

    End Sub


#End Region

End Class
