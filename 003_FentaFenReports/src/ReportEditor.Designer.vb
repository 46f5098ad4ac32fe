<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReportEditor
    Inherits FentaFen.Reports.ReportBase

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents TextEditor As System.Windows.Forms.TextBox
    Friend WithEvents TextEditorSizer As System.Windows.Forms.Label
    Friend WithEvents FileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents DrawableContextMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDrawCopy As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDrawCut As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDrawSendBack As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDrawBringFront As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDrawPaste As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDrawDelete As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDrawProperties As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDrawBringForward As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDrawSendBackward As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.TextEditor = New System.Windows.Forms.TextBox()
        Me.TextEditorSizer = New System.Windows.Forms.Label()
        Me.FileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.DrawableContextMenu = New System.Windows.Forms.ContextMenu()
        Me.mnuDrawBringFront = New System.Windows.Forms.MenuItem()
        Me.mnuDrawBringForward = New System.Windows.Forms.MenuItem()
        Me.mnuDrawSendBackward = New System.Windows.Forms.MenuItem()
        Me.mnuDrawSendBack = New System.Windows.Forms.MenuItem()
        Me.MenuItem9 = New System.Windows.Forms.MenuItem()
        Me.mnuDrawCut = New System.Windows.Forms.MenuItem()
        Me.mnuDrawCopy = New System.Windows.Forms.MenuItem()
        Me.mnuDrawPaste = New System.Windows.Forms.MenuItem()
        Me.mnuDrawDelete = New System.Windows.Forms.MenuItem()
        Me.MenuItem5 = New System.Windows.Forms.MenuItem()
        Me.mnuDrawProperties = New System.Windows.Forms.MenuItem()
        Me.mnu_rtReset = New System.Windows.Forms.MenuItem()
        Me.mnu_rtClock = New System.Windows.Forms.MenuItem()
        Me.mnu_rtAntiClock = New System.Windows.Forms.MenuItem()
        Me.SuspendLayout()
        '
        'TextEditor
        '
        Me.TextEditor.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.TextEditor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextEditor.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextEditor.Location = New System.Drawing.Point(64, 48)
        Me.TextEditor.Multiline = True
        Me.TextEditor.Name = "TextEditor"
        Me.TextEditor.Size = New System.Drawing.Size(96, 24)
        Me.TextEditor.TabIndex = 6
        Me.TextEditor.Text = "TextEditor"
        Me.TextEditor.Visible = False
        Me.TextEditor.WordWrap = False
        '
        'TextEditorSizer
        '
        Me.TextEditorSizer.AutoSize = True
        Me.TextEditorSizer.BackColor = System.Drawing.SystemColors.ControlDark
        Me.TextEditorSizer.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextEditorSizer.ForeColor = System.Drawing.Color.Black
        Me.TextEditorSizer.Location = New System.Drawing.Point(32, 64)
        Me.TextEditorSizer.Name = "TextEditorSizer"
        Me.TextEditorSizer.Size = New System.Drawing.Size(94, 13)
        Me.TextEditorSizer.TabIndex = 8
        Me.TextEditorSizer.Text = "TextEditorSizer"
        Me.TextEditorSizer.Visible = False
        '
        'FileDialog1
        '
        Me.FileDialog1.Filter = "Image Files (*.jpg)|*.jpg"
        Me.FileDialog1.Title = "Insert Image File"
        '
        'DrawableContextMenu
        '
        Me.DrawableContextMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuDrawBringFront, Me.mnuDrawBringForward, Me.mnuDrawSendBackward, Me.mnuDrawSendBack, Me.MenuItem9, Me.mnuDrawCut, Me.mnuDrawCopy, Me.mnuDrawPaste, Me.mnuDrawDelete, Me.MenuItem5, Me.mnuDrawProperties, Me.mnu_rtReset, Me.mnu_rtClock, Me.mnu_rtAntiClock})
        '
        'mnuDrawBringFront
        '
        Me.mnuDrawBringFront.Index = 0
        Me.mnuDrawBringFront.Text = "Bring to Front"
        '
        'mnuDrawBringForward
        '
        Me.mnuDrawBringForward.Index = 1
        Me.mnuDrawBringForward.Text = "Bring Forward"
        '
        'mnuDrawSendBackward
        '
        Me.mnuDrawSendBackward.Index = 2
        Me.mnuDrawSendBackward.Text = "Send Backward"
        '
        'mnuDrawSendBack
        '
        Me.mnuDrawSendBack.Index = 3
        Me.mnuDrawSendBack.Text = "Send to Back"
        '
        'MenuItem9
        '
        Me.MenuItem9.Index = 4
        Me.MenuItem9.Text = "-"
        '
        'mnuDrawCut
        '
        Me.mnuDrawCut.Index = 5
        Me.mnuDrawCut.Text = "Cut"
        '
        'mnuDrawCopy
        '
        Me.mnuDrawCopy.Index = 6
        Me.mnuDrawCopy.Text = "Copy"
        '
        'mnuDrawPaste
        '
        Me.mnuDrawPaste.Index = 7
        Me.mnuDrawPaste.Text = "Paste"
        '
        'mnuDrawDelete
        '
        Me.mnuDrawDelete.Index = 8
        Me.mnuDrawDelete.Text = "Delete"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 9
        Me.MenuItem5.Text = "-"
        '
        'mnuDrawProperties
        '
        Me.mnuDrawProperties.Enabled = False
        Me.mnuDrawProperties.Index = 10
        Me.mnuDrawProperties.Text = "Properties"
        '
        'mnu_rtReset
        '
        Me.mnu_rtReset.Enabled = False
        Me.mnu_rtReset.Index = 11
        Me.mnu_rtReset.Text = "Reset Rotation"
        '
        'mnu_rtClock
        '
        Me.mnu_rtClock.Enabled = False
        Me.mnu_rtClock.Index = 12
        Me.mnu_rtClock.Text = "Rotate CW"
        '
        'mnu_rtAntiClock
        '
        Me.mnu_rtAntiClock.Enabled = False
        Me.mnu_rtAntiClock.Index = 13
        Me.mnu_rtAntiClock.Text = "Rotate CCW"
        '
        'ReportEditor
        '
        Me.Controls.Add(Me.TextEditor)
        Me.Controls.Add(Me.TextEditorSizer)
        Me.Name = "ReportEditor"
        Me.Size = New System.Drawing.Size(376, 224)
        Me.Controls.SetChildIndex(Me.TextEditorSizer, 0)
        Me.Controls.SetChildIndex(Me.TextEditor, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents mnu_rtClock As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_rtAntiClock As System.Windows.Forms.MenuItem
    Friend WithEvents mnu_rtReset As System.Windows.Forms.MenuItem

End Class
