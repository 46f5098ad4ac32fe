<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgEnterGroupAndSerialNumber
    Inherits System.Windows.Forms.Form
    '''<summary>
    '''Required designer variable.
    '''</summary>
    Private components As System.ComponentModel.IContainer

    '''<summary>
    '''Clean up any resources being used.
    '''</summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents lblInstructions As System.Windows.Forms.Label
    Friend WithEvents lblGroup As System.Windows.Forms.Label
    Friend WithEvents lblSerialNumber As System.Windows.Forms.Label
    Friend WithEvents txtGroup As System.Windows.Forms.TextBox
    Friend WithEvents txtSerialNumber As System.Windows.Forms.TextBox
    Friend WithEvents pbxMotorLabel As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox

    '''<summary>
    '''Required method for Designer support - do not modify
    '''the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(dlgEnterGroupAndSerialNumber))
        Me.cmdOk = New System.Windows.Forms.Button
        Me.lblInstructions = New System.Windows.Forms.Label
        Me.lblGroup = New System.Windows.Forms.Label
        Me.lblSerialNumber = New System.Windows.Forms.Label
        Me.txtGroup = New System.Windows.Forms.TextBox
        Me.txtSerialNumber = New System.Windows.Forms.TextBox
        Me.pbxMotorLabel = New System.Windows.Forms.PictureBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        CType(Me.pbxMotorLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdOk
        '
        resources.ApplyResources(Me.cmdOk, "cmdOk")
        Me.cmdOk.Name = "cmdOk"
        '
        'lblInstructions
        '
        resources.ApplyResources(Me.lblInstructions, "lblInstructions")
        Me.lblInstructions.Name = "lblInstructions"
        '
        'lblGroup
        '
        resources.ApplyResources(Me.lblGroup, "lblGroup")
        Me.lblGroup.Name = "lblGroup"
        '
        'lblSerialNumber
        '
        resources.ApplyResources(Me.lblSerialNumber, "lblSerialNumber")
        Me.lblSerialNumber.Name = "lblSerialNumber"
        '
        'txtGroup
        '
        resources.ApplyResources(Me.txtGroup, "txtGroup")
        Me.txtGroup.Name = "txtGroup"
        '
        'txtSerialNumber
        '
        resources.ApplyResources(Me.txtSerialNumber, "txtSerialNumber")
        Me.txtSerialNumber.Name = "txtSerialNumber"
        '
        'pbxMotorLabel
        '
        resources.ApplyResources(Me.pbxMotorLabel, "pbxMotorLabel")
        Me.pbxMotorLabel.Name = "pbxMotorLabel"
        Me.pbxMotorLabel.TabStop = False
        '
        'PictureBox1
        '
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'dlgEnterGroupAndSerialNumber
        '
        resources.ApplyResources(Me, "$this")
        Me.ControlBox = False
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.pbxMotorLabel)
        Me.Controls.Add(Me.txtSerialNumber)
        Me.Controls.Add(Me.txtGroup)
        Me.Controls.Add(Me.lblSerialNumber)
        Me.Controls.Add(Me.lblGroup)
        Me.Controls.Add(Me.lblInstructions)
        Me.Controls.Add(Me.cmdOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "dlgEnterGroupAndSerialNumber"
        CType(Me.pbxMotorLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
