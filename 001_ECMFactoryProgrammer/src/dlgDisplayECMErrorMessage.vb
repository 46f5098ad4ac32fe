Imports SyvaRa

''' <summary>
''' Shows one error message of the catalog to the operator: its number and title, the icon, the
''' description, any extra information, and the numbered causes and steps. Modal, closed by OK.
''' </summary>
Public Class dlgDisplayECMErrorMessage
    Inherits System.Windows.Forms.Form

    Private WithEvents cmdOk As New Button
    Private pcbIcon As New PictureBox
    Private txtMessage As New TextBox

    Public Sub New()
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(480, 360)
        pcbIcon.SetBounds(12, 12, 32, 32)
        txtMessage.SetBounds(56, 12, 412, 300)
        txtMessage.Multiline = True
        txtMessage.ReadOnly = True
        txtMessage.ScrollBars = ScrollBars.Vertical
        cmdOk.SetBounds(393, 324, 75, 25)
        cmdOk.Text = "OK"
        ' DialogResult.OK makes a click end ShowDialog, and AcceptButton makes Enter do the same.
        cmdOk.DialogResult = DialogResult.OK
        Me.AcceptButton = cmdOk
        Me.Controls.AddRange(New Control() {pcbIcon, txtMessage, cmdOk})
    End Sub

    Public Sub DisplayMessage(ByVal ErrorMessage As MELVAVELErrorMessage, ByVal ExtraInformation As String)
        Me.Text = CStr(ErrorMessage.ErrorNumber) & " - " & ErrorMessage.ManualModeTitle
        ' Any other icon value leaves the picture box empty.
        Select Case ErrorMessage.Icon
            Case MELVAVELErrorMessage.ErrorMessageIcon.ErrorIcon : pcbIcon.Image = SystemIcons.Error.ToBitmap()
            Case MELVAVELErrorMessage.ErrorMessageIcon.QuestionIcon : pcbIcon.Image = SystemIcons.Question.ToBitmap()
            Case MELVAVELErrorMessage.ErrorMessageIcon.WarningIcon : pcbIcon.Image = SystemIcons.Warning.ToBitmap()
            Case MELVAVELErrorMessage.ErrorMessageIcon.InformationIcon : pcbIcon.Image = SystemIcons.Information.ToBitmap()
        End Select
        ' Sections are split by blank lines; for example, no extra information and Causes "A" give
        ' the description, a blank line, "Causes:", then "A".
        Dim text As String = ErrorMessage.ManualModeDescription & vbNewLine
        If ExtraInformation <> "" Then text &= vbNewLine & ExtraInformation & vbNewLine
        If ErrorMessage.Causes <> "" Then text &= vbNewLine & "Causes:" & vbNewLine & ErrorMessage.Causes
        If ErrorMessage.Steps <> "" Then text &= vbNewLine & "Steps:" & vbNewLine & ErrorMessage.Steps
        txtMessage.Text = text
        Me.ShowDialog()
        ' The form disposes itself after closing, so each instance serves one DisplayMessage call
        ' only.
        Me.Dispose()
    End Sub

End Class
