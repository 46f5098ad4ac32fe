<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmECMErrorMessagesEditor
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnCreateDataSet As System.Windows.Forms.Button
    Friend WithEvents lblErrorNumber As System.Windows.Forms.Label
    Friend WithEvents lblMMDesc As System.Windows.Forms.Label
    Friend WithEvents lblMMTitle As System.Windows.Forms.Label
    Friend WithEvents lblErrorCategory As System.Windows.Forms.Label
    Friend WithEvents lblErrorIcon As System.Windows.Forms.Label
    Friend WithEvents lblLMTitle As System.Windows.Forms.Label
    Friend WithEvents lblLMDesc As System.Windows.Forms.Label
    Friend WithEvents txtErrorNumber As System.Windows.Forms.TextBox
    Friend WithEvents txtMMTitle As System.Windows.Forms.TextBox
    Friend WithEvents txtLMTitle As System.Windows.Forms.TextBox
    Friend WithEvents cboErrorCategory As System.Windows.Forms.ComboBox
    Friend WithEvents cboErrorIcon As System.Windows.Forms.ComboBox
    Friend WithEvents txtMMDesc As System.Windows.Forms.TextBox
    Friend WithEvents txtLMDesc As System.Windows.Forms.TextBox
    Friend WithEvents lblCause1 As System.Windows.Forms.Label
    Friend WithEvents txtCause1 As System.Windows.Forms.TextBox
    Friend WithEvents grpCauses As System.Windows.Forms.GroupBox
    Friend WithEvents txtCause2 As System.Windows.Forms.TextBox
    Friend WithEvents lblCause2 As System.Windows.Forms.Label
    Friend WithEvents txtCause3 As System.Windows.Forms.TextBox
    Friend WithEvents lblCause3 As System.Windows.Forms.Label
    Friend WithEvents txtCause6 As System.Windows.Forms.TextBox
    Friend WithEvents lblCause6 As System.Windows.Forms.Label
    Friend WithEvents txtCause5 As System.Windows.Forms.TextBox
    Friend WithEvents lblCause5 As System.Windows.Forms.Label
    Friend WithEvents txtCause4 As System.Windows.Forms.TextBox
    Friend WithEvents lblCause4 As System.Windows.Forms.Label
    Friend WithEvents txtCause9 As System.Windows.Forms.TextBox
    Friend WithEvents lblCause9 As System.Windows.Forms.Label
    Friend WithEvents txtCause8 As System.Windows.Forms.TextBox
    Friend WithEvents lblCause8 As System.Windows.Forms.Label
    Friend WithEvents txtCause7 As System.Windows.Forms.TextBox
    Friend WithEvents lblCause7 As System.Windows.Forms.Label
    Friend WithEvents txtCause10 As System.Windows.Forms.TextBox
    Friend WithEvents lblCause10 As System.Windows.Forms.Label
    Friend WithEvents grpSteps As System.Windows.Forms.GroupBox
    Friend WithEvents lblStep3 As System.Windows.Forms.Label
    Friend WithEvents txtStep9 As System.Windows.Forms.TextBox
    Friend WithEvents txtStep6 As System.Windows.Forms.TextBox
    Friend WithEvents lblStep6 As System.Windows.Forms.Label
    Friend WithEvents txtStep1 As System.Windows.Forms.TextBox
    Friend WithEvents lblStep2 As System.Windows.Forms.Label
    Friend WithEvents lblStep5 As System.Windows.Forms.Label
    Friend WithEvents txtStep5 As System.Windows.Forms.TextBox
    Friend WithEvents lblStep9 As System.Windows.Forms.Label
    Friend WithEvents txtStep8 As System.Windows.Forms.TextBox
    Friend WithEvents lblStep8 As System.Windows.Forms.Label
    Friend WithEvents txtStep7 As System.Windows.Forms.TextBox
    Friend WithEvents lblStep7 As System.Windows.Forms.Label
    Friend WithEvents lblStep4 As System.Windows.Forms.Label
    Friend WithEvents lblStep1 As System.Windows.Forms.Label
    Friend WithEvents txtStep2 As System.Windows.Forms.TextBox
    Friend WithEvents txtStep10 As System.Windows.Forms.TextBox
    Friend WithEvents lblStep10 As System.Windows.Forms.Label
    Friend WithEvents txtStep4 As System.Windows.Forms.TextBox
    Friend WithEvents txtStep3 As System.Windows.Forms.TextBox
    Friend WithEvents btnPreviewMessage As System.Windows.Forms.Button
    Friend WithEvents btnSaveMessage As System.Windows.Forms.Button
    Friend WithEvents btnCloseForm As System.Windows.Forms.Button
    Friend WithEvents btnNavLast As System.Windows.Forms.Button
    Friend WithEvents btnNavNext As System.Windows.Forms.Button
    Friend WithEvents btnNavPrev As System.Windows.Forms.Button
    Friend WithEvents btnNavFirst As System.Windows.Forms.Button
    Friend WithEvents btnAddMessage As System.Windows.Forms.Button
    Friend WithEvents pcbErrorIcon As System.Windows.Forms.PictureBox
    Friend WithEvents imgErrorIconsList As System.Windows.Forms.ImageList
    Friend WithEvents imgButtonIconsList As System.Windows.Forms.ImageList
    Friend WithEvents cboErrorNumber As System.Windows.Forms.ComboBox
    Friend WithEvents btnRestoreMessage As System.Windows.Forms.Button
    Friend WithEvents btnRestoreAllMessages As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmECMErrorMessagesEditor))
        Me.btnCreateDataSet = New System.Windows.Forms.Button()
        Me.imgButtonIconsList = New System.Windows.Forms.ImageList(Me.components)
        Me.lblErrorNumber = New System.Windows.Forms.Label()
        Me.lblMMDesc = New System.Windows.Forms.Label()
        Me.lblMMTitle = New System.Windows.Forms.Label()
        Me.lblErrorCategory = New System.Windows.Forms.Label()
        Me.lblErrorIcon = New System.Windows.Forms.Label()
        Me.lblLMTitle = New System.Windows.Forms.Label()
        Me.lblLMDesc = New System.Windows.Forms.Label()
        Me.txtErrorNumber = New System.Windows.Forms.TextBox()
        Me.txtMMTitle = New System.Windows.Forms.TextBox()
        Me.txtLMTitle = New System.Windows.Forms.TextBox()
        Me.cboErrorCategory = New System.Windows.Forms.ComboBox()
        Me.cboErrorIcon = New System.Windows.Forms.ComboBox()
        Me.txtMMDesc = New System.Windows.Forms.TextBox()
        Me.txtLMDesc = New System.Windows.Forms.TextBox()
        Me.lblCause1 = New System.Windows.Forms.Label()
        Me.txtCause1 = New System.Windows.Forms.TextBox()
        Me.txtCause2 = New System.Windows.Forms.TextBox()
        Me.lblCause2 = New System.Windows.Forms.Label()
        Me.txtCause3 = New System.Windows.Forms.TextBox()
        Me.lblCause3 = New System.Windows.Forms.Label()
        Me.txtCause6 = New System.Windows.Forms.TextBox()
        Me.lblCause6 = New System.Windows.Forms.Label()
        Me.txtCause5 = New System.Windows.Forms.TextBox()
        Me.lblCause5 = New System.Windows.Forms.Label()
        Me.txtCause4 = New System.Windows.Forms.TextBox()
        Me.lblCause4 = New System.Windows.Forms.Label()
        Me.txtCause9 = New System.Windows.Forms.TextBox()
        Me.lblCause9 = New System.Windows.Forms.Label()
        Me.txtCause8 = New System.Windows.Forms.TextBox()
        Me.lblCause8 = New System.Windows.Forms.Label()
        Me.txtCause7 = New System.Windows.Forms.TextBox()
        Me.lblCause7 = New System.Windows.Forms.Label()
        Me.txtCause10 = New System.Windows.Forms.TextBox()
        Me.lblCause10 = New System.Windows.Forms.Label()
        Me.grpCauses = New System.Windows.Forms.GroupBox()
        Me.grpSteps = New System.Windows.Forms.GroupBox()
        Me.lblStep3 = New System.Windows.Forms.Label()
        Me.txtStep9 = New System.Windows.Forms.TextBox()
        Me.txtStep6 = New System.Windows.Forms.TextBox()
        Me.lblStep6 = New System.Windows.Forms.Label()
        Me.txtStep1 = New System.Windows.Forms.TextBox()
        Me.lblStep2 = New System.Windows.Forms.Label()
        Me.lblStep5 = New System.Windows.Forms.Label()
        Me.txtStep5 = New System.Windows.Forms.TextBox()
        Me.lblStep9 = New System.Windows.Forms.Label()
        Me.txtStep8 = New System.Windows.Forms.TextBox()
        Me.lblStep8 = New System.Windows.Forms.Label()
        Me.txtStep7 = New System.Windows.Forms.TextBox()
        Me.lblStep7 = New System.Windows.Forms.Label()
        Me.lblStep4 = New System.Windows.Forms.Label()
        Me.lblStep1 = New System.Windows.Forms.Label()
        Me.txtStep2 = New System.Windows.Forms.TextBox()
        Me.txtStep10 = New System.Windows.Forms.TextBox()
        Me.lblStep10 = New System.Windows.Forms.Label()
        Me.txtStep4 = New System.Windows.Forms.TextBox()
        Me.txtStep3 = New System.Windows.Forms.TextBox()
        Me.btnPreviewMessage = New System.Windows.Forms.Button()
        Me.btnSaveMessage = New System.Windows.Forms.Button()
        Me.btnCloseForm = New System.Windows.Forms.Button()
        Me.btnNavLast = New System.Windows.Forms.Button()
        Me.btnNavNext = New System.Windows.Forms.Button()
        Me.btnNavPrev = New System.Windows.Forms.Button()
        Me.btnNavFirst = New System.Windows.Forms.Button()
        Me.btnAddMessage = New System.Windows.Forms.Button()
        Me.pcbErrorIcon = New System.Windows.Forms.PictureBox()
        Me.imgErrorIconsList = New System.Windows.Forms.ImageList(Me.components)
        Me.cboErrorNumber = New System.Windows.Forms.ComboBox()
        Me.btnRestoreMessage = New System.Windows.Forms.Button()
        Me.btnRestoreAllMessages = New System.Windows.Forms.Button()
        Me.grpCauses.SuspendLayout()
        Me.grpSteps.SuspendLayout()
        CType(Me.pcbErrorIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnCreateDataSet
        '
        resources.ApplyResources(Me.btnCreateDataSet, "btnCreateDataSet")
        Me.btnCreateDataSet.ImageList = Me.imgButtonIconsList
        Me.btnCreateDataSet.Name = "btnCreateDataSet"
        '
        'imgButtonIconsList
        '
        Me.imgButtonIconsList.ImageStream = CType(resources.GetObject("imgButtonIconsList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgButtonIconsList.TransparentColor = System.Drawing.Color.Transparent
        Me.imgButtonIconsList.Images.SetKeyName(0, "")
        Me.imgButtonIconsList.Images.SetKeyName(1, "")
        Me.imgButtonIconsList.Images.SetKeyName(2, "")
        Me.imgButtonIconsList.Images.SetKeyName(3, "")
        Me.imgButtonIconsList.Images.SetKeyName(4, "")
        Me.imgButtonIconsList.Images.SetKeyName(5, "")
        Me.imgButtonIconsList.Images.SetKeyName(6, "")
        Me.imgButtonIconsList.Images.SetKeyName(7, "")
        Me.imgButtonIconsList.Images.SetKeyName(8, "")
        '
        'lblErrorNumber
        '
        resources.ApplyResources(Me.lblErrorNumber, "lblErrorNumber")
        Me.lblErrorNumber.Name = "lblErrorNumber"
        '
        'lblMMDesc
        '
        resources.ApplyResources(Me.lblMMDesc, "lblMMDesc")
        Me.lblMMDesc.Name = "lblMMDesc"
        '
        'lblMMTitle
        '
        resources.ApplyResources(Me.lblMMTitle, "lblMMTitle")
        Me.lblMMTitle.Name = "lblMMTitle"
        '
        'lblErrorCategory
        '
        resources.ApplyResources(Me.lblErrorCategory, "lblErrorCategory")
        Me.lblErrorCategory.Name = "lblErrorCategory"
        '
        'lblErrorIcon
        '
        resources.ApplyResources(Me.lblErrorIcon, "lblErrorIcon")
        Me.lblErrorIcon.Name = "lblErrorIcon"
        '
        'lblLMTitle
        '
        resources.ApplyResources(Me.lblLMTitle, "lblLMTitle")
        Me.lblLMTitle.Name = "lblLMTitle"
        '
        'lblLMDesc
        '
        resources.ApplyResources(Me.lblLMDesc, "lblLMDesc")
        Me.lblLMDesc.Name = "lblLMDesc"
        '
        'txtErrorNumber
        '
        resources.ApplyResources(Me.txtErrorNumber, "txtErrorNumber")
        Me.txtErrorNumber.Name = "txtErrorNumber"
        Me.txtErrorNumber.ReadOnly = True
        '
        'txtMMTitle
        '
        resources.ApplyResources(Me.txtMMTitle, "txtMMTitle")
        Me.txtMMTitle.Name = "txtMMTitle"
        '
        'txtLMTitle
        '
        resources.ApplyResources(Me.txtLMTitle, "txtLMTitle")
        Me.txtLMTitle.Name = "txtLMTitle"
        '
        'cboErrorCategory
        '
        resources.ApplyResources(Me.cboErrorCategory, "cboErrorCategory")
        Me.cboErrorCategory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboErrorCategory.Name = "cboErrorCategory"
        '
        'cboErrorIcon
        '
        resources.ApplyResources(Me.cboErrorIcon, "cboErrorIcon")
        Me.cboErrorIcon.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboErrorIcon.Name = "cboErrorIcon"
        '
        'txtMMDesc
        '
        resources.ApplyResources(Me.txtMMDesc, "txtMMDesc")
        Me.txtMMDesc.Name = "txtMMDesc"
        '
        'txtLMDesc
        '
        resources.ApplyResources(Me.txtLMDesc, "txtLMDesc")
        Me.txtLMDesc.Name = "txtLMDesc"
        '
        'lblCause1
        '
        resources.ApplyResources(Me.lblCause1, "lblCause1")
        Me.lblCause1.Name = "lblCause1"
        '
        'txtCause1
        '
        resources.ApplyResources(Me.txtCause1, "txtCause1")
        Me.txtCause1.Name = "txtCause1"
        '
        'txtCause2
        '
        resources.ApplyResources(Me.txtCause2, "txtCause2")
        Me.txtCause2.Name = "txtCause2"
        '
        'lblCause2
        '
        resources.ApplyResources(Me.lblCause2, "lblCause2")
        Me.lblCause2.Name = "lblCause2"
        '
        'txtCause3
        '
        resources.ApplyResources(Me.txtCause3, "txtCause3")
        Me.txtCause3.Name = "txtCause3"
        '
        'lblCause3
        '
        resources.ApplyResources(Me.lblCause3, "lblCause3")
        Me.lblCause3.Name = "lblCause3"
        '
        'txtCause6
        '
        resources.ApplyResources(Me.txtCause6, "txtCause6")
        Me.txtCause6.Name = "txtCause6"
        '
        'lblCause6
        '
        resources.ApplyResources(Me.lblCause6, "lblCause6")
        Me.lblCause6.Name = "lblCause6"
        '
        'txtCause5
        '
        resources.ApplyResources(Me.txtCause5, "txtCause5")
        Me.txtCause5.Name = "txtCause5"
        '
        'lblCause5
        '
        resources.ApplyResources(Me.lblCause5, "lblCause5")
        Me.lblCause5.Name = "lblCause5"
        '
        'txtCause4
        '
        resources.ApplyResources(Me.txtCause4, "txtCause4")
        Me.txtCause4.Name = "txtCause4"
        '
        'lblCause4
        '
        resources.ApplyResources(Me.lblCause4, "lblCause4")
        Me.lblCause4.Name = "lblCause4"
        '
        'txtCause9
        '
        resources.ApplyResources(Me.txtCause9, "txtCause9")
        Me.txtCause9.Name = "txtCause9"
        '
        'lblCause9
        '
        resources.ApplyResources(Me.lblCause9, "lblCause9")
        Me.lblCause9.Name = "lblCause9"
        '
        'txtCause8
        '
        resources.ApplyResources(Me.txtCause8, "txtCause8")
        Me.txtCause8.Name = "txtCause8"
        '
        'lblCause8
        '
        resources.ApplyResources(Me.lblCause8, "lblCause8")
        Me.lblCause8.Name = "lblCause8"
        '
        'txtCause7
        '
        resources.ApplyResources(Me.txtCause7, "txtCause7")
        Me.txtCause7.Name = "txtCause7"
        '
        'lblCause7
        '
        resources.ApplyResources(Me.lblCause7, "lblCause7")
        Me.lblCause7.Name = "lblCause7"
        '
        'txtCause10
        '
        resources.ApplyResources(Me.txtCause10, "txtCause10")
        Me.txtCause10.Name = "txtCause10"
        '
        'lblCause10
        '
        resources.ApplyResources(Me.lblCause10, "lblCause10")
        Me.lblCause10.Name = "lblCause10"
        '
        'grpCauses
        '
        resources.ApplyResources(Me.grpCauses, "grpCauses")
        Me.grpCauses.Controls.Add(Me.lblCause3)
        Me.grpCauses.Controls.Add(Me.txtCause9)
        Me.grpCauses.Controls.Add(Me.txtCause6)
        Me.grpCauses.Controls.Add(Me.lblCause6)
        Me.grpCauses.Controls.Add(Me.txtCause1)
        Me.grpCauses.Controls.Add(Me.lblCause2)
        Me.grpCauses.Controls.Add(Me.lblCause5)
        Me.grpCauses.Controls.Add(Me.txtCause5)
        Me.grpCauses.Controls.Add(Me.lblCause9)
        Me.grpCauses.Controls.Add(Me.txtCause8)
        Me.grpCauses.Controls.Add(Me.lblCause8)
        Me.grpCauses.Controls.Add(Me.txtCause7)
        Me.grpCauses.Controls.Add(Me.lblCause7)
        Me.grpCauses.Controls.Add(Me.lblCause4)
        Me.grpCauses.Controls.Add(Me.lblCause1)
        Me.grpCauses.Controls.Add(Me.txtCause2)
        Me.grpCauses.Controls.Add(Me.txtCause10)
        Me.grpCauses.Controls.Add(Me.lblCause10)
        Me.grpCauses.Controls.Add(Me.txtCause4)
        Me.grpCauses.Controls.Add(Me.txtCause3)
        Me.grpCauses.Name = "grpCauses"
        Me.grpCauses.TabStop = False
        '
        'grpSteps
        '
        resources.ApplyResources(Me.grpSteps, "grpSteps")
        Me.grpSteps.Controls.Add(Me.lblStep3)
        Me.grpSteps.Controls.Add(Me.txtStep9)
        Me.grpSteps.Controls.Add(Me.txtStep6)
        Me.grpSteps.Controls.Add(Me.lblStep6)
        Me.grpSteps.Controls.Add(Me.txtStep1)
        Me.grpSteps.Controls.Add(Me.lblStep2)
        Me.grpSteps.Controls.Add(Me.lblStep5)
        Me.grpSteps.Controls.Add(Me.txtStep5)
        Me.grpSteps.Controls.Add(Me.lblStep9)
        Me.grpSteps.Controls.Add(Me.txtStep8)
        Me.grpSteps.Controls.Add(Me.lblStep8)
        Me.grpSteps.Controls.Add(Me.txtStep7)
        Me.grpSteps.Controls.Add(Me.lblStep7)
        Me.grpSteps.Controls.Add(Me.lblStep4)
        Me.grpSteps.Controls.Add(Me.lblStep1)
        Me.grpSteps.Controls.Add(Me.txtStep2)
        Me.grpSteps.Controls.Add(Me.txtStep10)
        Me.grpSteps.Controls.Add(Me.lblStep10)
        Me.grpSteps.Controls.Add(Me.txtStep4)
        Me.grpSteps.Controls.Add(Me.txtStep3)
        Me.grpSteps.Name = "grpSteps"
        Me.grpSteps.TabStop = False
        '
        'lblStep3
        '
        resources.ApplyResources(Me.lblStep3, "lblStep3")
        Me.lblStep3.Name = "lblStep3"
        '
        'txtStep9
        '
        resources.ApplyResources(Me.txtStep9, "txtStep9")
        Me.txtStep9.Name = "txtStep9"
        '
        'txtStep6
        '
        resources.ApplyResources(Me.txtStep6, "txtStep6")
        Me.txtStep6.Name = "txtStep6"
        '
        'lblStep6
        '
        resources.ApplyResources(Me.lblStep6, "lblStep6")
        Me.lblStep6.Name = "lblStep6"
        '
        'txtStep1
        '
        resources.ApplyResources(Me.txtStep1, "txtStep1")
        Me.txtStep1.Name = "txtStep1"
        '
        'lblStep2
        '
        resources.ApplyResources(Me.lblStep2, "lblStep2")
        Me.lblStep2.Name = "lblStep2"
        '
        'lblStep5
        '
        resources.ApplyResources(Me.lblStep5, "lblStep5")
        Me.lblStep5.Name = "lblStep5"
        '
        'txtStep5
        '
        resources.ApplyResources(Me.txtStep5, "txtStep5")
        Me.txtStep5.Name = "txtStep5"
        '
        'lblStep9
        '
        resources.ApplyResources(Me.lblStep9, "lblStep9")
        Me.lblStep9.Name = "lblStep9"
        '
        'txtStep8
        '
        resources.ApplyResources(Me.txtStep8, "txtStep8")
        Me.txtStep8.Name = "txtStep8"
        '
        'lblStep8
        '
        resources.ApplyResources(Me.lblStep8, "lblStep8")
        Me.lblStep8.Name = "lblStep8"
        '
        'txtStep7
        '
        resources.ApplyResources(Me.txtStep7, "txtStep7")
        Me.txtStep7.Name = "txtStep7"
        '
        'lblStep7
        '
        resources.ApplyResources(Me.lblStep7, "lblStep7")
        Me.lblStep7.Name = "lblStep7"
        '
        'lblStep4
        '
        resources.ApplyResources(Me.lblStep4, "lblStep4")
        Me.lblStep4.Name = "lblStep4"
        '
        'lblStep1
        '
        resources.ApplyResources(Me.lblStep1, "lblStep1")
        Me.lblStep1.Name = "lblStep1"
        '
        'txtStep2
        '
        resources.ApplyResources(Me.txtStep2, "txtStep2")
        Me.txtStep2.Name = "txtStep2"
        '
        'txtStep10
        '
        resources.ApplyResources(Me.txtStep10, "txtStep10")
        Me.txtStep10.Name = "txtStep10"
        '
        'lblStep10
        '
        resources.ApplyResources(Me.lblStep10, "lblStep10")
        Me.lblStep10.Name = "lblStep10"
        '
        'txtStep4
        '
        resources.ApplyResources(Me.txtStep4, "txtStep4")
        Me.txtStep4.Name = "txtStep4"
        '
        'txtStep3
        '
        resources.ApplyResources(Me.txtStep3, "txtStep3")
        Me.txtStep3.Name = "txtStep3"
        '
        'btnPreviewMessage
        '
        resources.ApplyResources(Me.btnPreviewMessage, "btnPreviewMessage")
        Me.btnPreviewMessage.ImageList = Me.imgButtonIconsList
        Me.btnPreviewMessage.Name = "btnPreviewMessage"
        '
        'btnSaveMessage
        '
        resources.ApplyResources(Me.btnSaveMessage, "btnSaveMessage")
        Me.btnSaveMessage.ImageList = Me.imgButtonIconsList
        Me.btnSaveMessage.Name = "btnSaveMessage"
        '
        'btnCloseForm
        '
        resources.ApplyResources(Me.btnCloseForm, "btnCloseForm")
        Me.btnCloseForm.ImageList = Me.imgButtonIconsList
        Me.btnCloseForm.Name = "btnCloseForm"
        '
        'btnNavLast
        '
        resources.ApplyResources(Me.btnNavLast, "btnNavLast")
        Me.btnNavLast.ImageList = Me.imgButtonIconsList
        Me.btnNavLast.Name = "btnNavLast"
        '
        'btnNavNext
        '
        resources.ApplyResources(Me.btnNavNext, "btnNavNext")
        Me.btnNavNext.ImageList = Me.imgButtonIconsList
        Me.btnNavNext.Name = "btnNavNext"
        '
        'btnNavPrev
        '
        resources.ApplyResources(Me.btnNavPrev, "btnNavPrev")
        Me.btnNavPrev.ImageList = Me.imgButtonIconsList
        Me.btnNavPrev.Name = "btnNavPrev"
        '
        'btnNavFirst
        '
        resources.ApplyResources(Me.btnNavFirst, "btnNavFirst")
        Me.btnNavFirst.ImageList = Me.imgButtonIconsList
        Me.btnNavFirst.Name = "btnNavFirst"
        '
        'btnAddMessage
        '
        resources.ApplyResources(Me.btnAddMessage, "btnAddMessage")
        Me.btnAddMessage.ImageList = Me.imgButtonIconsList
        Me.btnAddMessage.Name = "btnAddMessage"
        '
        'pcbErrorIcon
        '
        resources.ApplyResources(Me.pcbErrorIcon, "pcbErrorIcon")
        Me.pcbErrorIcon.Name = "pcbErrorIcon"
        Me.pcbErrorIcon.TabStop = False
        '
        'imgErrorIconsList
        '
        Me.imgErrorIconsList.ImageStream = CType(resources.GetObject("imgErrorIconsList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgErrorIconsList.TransparentColor = System.Drawing.Color.Transparent
        Me.imgErrorIconsList.Images.SetKeyName(0, "")
        Me.imgErrorIconsList.Images.SetKeyName(1, "")
        Me.imgErrorIconsList.Images.SetKeyName(2, "")
        Me.imgErrorIconsList.Images.SetKeyName(3, "")
        '
        'cboErrorNumber
        '
        resources.ApplyResources(Me.cboErrorNumber, "cboErrorNumber")
        Me.cboErrorNumber.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboErrorNumber.Name = "cboErrorNumber"
        '
        'btnRestoreMessage
        '
        resources.ApplyResources(Me.btnRestoreMessage, "btnRestoreMessage")
        Me.btnRestoreMessage.ImageList = Me.imgButtonIconsList
        Me.btnRestoreMessage.Name = "btnRestoreMessage"
        '
        'btnRestoreAllMessages
        '
        resources.ApplyResources(Me.btnRestoreAllMessages, "btnRestoreAllMessages")
        Me.btnRestoreAllMessages.ImageList = Me.imgButtonIconsList
        Me.btnRestoreAllMessages.Name = "btnRestoreAllMessages"
        '
        'frmECMErrorMessagesEditor
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.btnRestoreAllMessages)
        Me.Controls.Add(Me.btnRestoreMessage)
        Me.Controls.Add(Me.cboErrorNumber)
        Me.Controls.Add(Me.pcbErrorIcon)
        Me.Controls.Add(Me.btnAddMessage)
        Me.Controls.Add(Me.btnNavFirst)
        Me.Controls.Add(Me.btnNavPrev)
        Me.Controls.Add(Me.btnNavNext)
        Me.Controls.Add(Me.btnNavLast)
        Me.Controls.Add(Me.btnCloseForm)
        Me.Controls.Add(Me.btnSaveMessage)
        Me.Controls.Add(Me.btnPreviewMessage)
        Me.Controls.Add(Me.grpSteps)
        Me.Controls.Add(Me.grpCauses)
        Me.Controls.Add(Me.txtLMDesc)
        Me.Controls.Add(Me.txtMMDesc)
        Me.Controls.Add(Me.txtLMTitle)
        Me.Controls.Add(Me.txtMMTitle)
        Me.Controls.Add(Me.txtErrorNumber)
        Me.Controls.Add(Me.cboErrorIcon)
        Me.Controls.Add(Me.cboErrorCategory)
        Me.Controls.Add(Me.lblLMTitle)
        Me.Controls.Add(Me.lblLMDesc)
        Me.Controls.Add(Me.lblErrorIcon)
        Me.Controls.Add(Me.lblErrorCategory)
        Me.Controls.Add(Me.lblMMTitle)
        Me.Controls.Add(Me.lblMMDesc)
        Me.Controls.Add(Me.lblErrorNumber)
        Me.Controls.Add(Me.btnCreateDataSet)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "frmECMErrorMessagesEditor"
        Me.grpCauses.ResumeLayout(False)
        Me.grpCauses.PerformLayout()
        Me.grpSteps.ResumeLayout(False)
        Me.grpSteps.PerformLayout()
        CType(Me.pcbErrorIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
