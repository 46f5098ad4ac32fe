''' <summary>
''' Modal licence notice: shows Message and closes on OK.
''' </summary>
Public Class frmLicenseNag
    Inherits System.Windows.Forms.Form

    Private lblMessage As System.Windows.Forms.Label
    Private cmdOk As System.Windows.Forms.Button

    Public Sub New()
        lblMessage = New System.Windows.Forms.Label
        cmdOk = New System.Windows.Forms.Button

        lblMessage.Location = New System.Drawing.Point(12, 12)
        ' The label keeps this fixed 360 by 96 pixel box inside the 384 by 151 client area, and
        ' the OK button sits below it, so Message text beyond the box is not shown.
        lblMessage.Size = New System.Drawing.Size(360, 96)

        cmdOk.Text = "OK"
        cmdOk.Location = New System.Drawing.Point(297, 116)
        cmdOk.Size = New System.Drawing.Size(75, 23)
        ' With DialogResult set, a click closes a form shown by ShowDialog and returns OK without
        ' any Click handler, and AcceptButton below makes Enter do the same.
        cmdOk.DialogResult = DialogResult.OK

        Me.Text = "License"
        Me.ClientSize = New System.Drawing.Size(384, 151)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.AcceptButton = cmdOk
        Me.Controls.Add(lblMessage)
        Me.Controls.Add(cmdOk)
    End Sub

    ''' <summary>
    ''' Message is stored only in the label's Text, so setting it before ShowDialog is enough.
    ''' </summary>
    Public Property Message() As String
        Get
            Return lblMessage.Text
        End Get
        Set(ByVal value As String)
            lblMessage.Text = value
        End Set
    End Property

End Class
