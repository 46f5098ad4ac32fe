''' <summary>
''' Prompts for a password and closes with DialogResult.OK only when the typed text equals
''' Settings.PASSWORD. On a mismatch it shows a localized error, clears the box and stays open for
''' another try. Cancel closes with DialogResult.Cancel, so callers should check DialogResult.
''' </summary>
Public Class dlgPassword
    ''' <summary>
    ''' Localized message texts are looked up in the strRosettaStone resource, inside the assembly
    ''' that contains frmMain.
    ''' </summary>
    Private resManager As Resources.ResourceManager = New Resources.ResourceManager("ECM_FactoryProgrammer.strRosettaStone", GetType(frmMain).Assembly)

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        If ValidPassword(txtPassword.Text) = False Then
            MessageBox.Show(resManager.GetString("strPasswordIsInvalidPleaseTryAgain"), resManager.GetString("strInvalidPassword"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtPassword.Text = ""
            txtPassword.Focus()

            ' Leaving before DialogResult is set keeps the dialog open.
            Exit Sub
        End If


        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Function ValidPassword(ByVal Password As String) As Boolean
        If Password = Settings.PASSWORD Then Return True
        Return False
    End Function

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub dlgPassword_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtPassword.Focus()
    End Sub
End Class
