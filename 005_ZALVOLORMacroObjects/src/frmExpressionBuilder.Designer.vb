<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExpressionBuilder
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmExpressionBuilder))
        Me.pnlTop = New System.Windows.Forms.Panel
        Me.listFunctions = New System.Windows.Forms.ListView
        Me.colFunctionName = New System.Windows.Forms.ColumnHeader
        Me.colFunctionValue = New System.Windows.Forms.ColumnHeader
        Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.dgArgs = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.listOperators = New System.Windows.Forms.ListView
        Me.colOperatorName = New System.Windows.Forms.ColumnHeader
        Me.colOperatorValue = New System.Windows.Forms.ColumnHeader
        Me.pnlToolbar = New System.Windows.Forms.Panel
        Me.btnClose = New System.Windows.Forms.Button
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnVerify = New System.Windows.Forms.Button
        Me.pnlBottom = New System.Windows.Forms.Panel
        Me.txtExpression = New System.Windows.Forms.RichTextBox
        Me.pnlTop.SuspendLayout()
        CType(Me.dgArgs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlToolbar.SuspendLayout()
        Me.pnlBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlTop
        '
        Me.pnlTop.Controls.Add(Me.listFunctions)
        Me.pnlTop.Controls.Add(Me.dgArgs)
        Me.pnlTop.Controls.Add(Me.listOperators)
        Me.pnlTop.Controls.Add(Me.pnlToolbar)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlTop.Location = New System.Drawing.Point(0, 0)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Size = New System.Drawing.Size(945, 269)
        Me.pnlTop.TabIndex = 0
        '
        'listFunctions
        '
        Me.listFunctions.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colFunctionName, Me.colFunctionValue})
        Me.listFunctions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.listFunctions.Location = New System.Drawing.Point(305, 47)
        Me.listFunctions.Name = "listFunctions"
        Me.listFunctions.Size = New System.Drawing.Size(333, 222)
        Me.listFunctions.SmallImageList = Me.ImageList
        Me.listFunctions.TabIndex = 2
        Me.listFunctions.View = System.Windows.Forms.View.Details
        '
        'colFunctionName
        '
        Me.colFunctionName.Text = "Functions"
        Me.colFunctionName.Width = 274
        '
        'colFunctionValue
        '
        Me.colFunctionValue.Text = "Value"
        Me.colFunctionValue.Width = 0
        '
        'ImageList
        '
        Me.ImageList.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList.ImageStream = CType(resources.GetObject("ImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList.TransparentColor = System.Drawing.Color.Transparent
        '
        'dgArgs
        '
        Me.dgArgs.ColumnInfo = "10,1,0,0,0,85,Columns:"
        Me.dgArgs.Dock = System.Windows.Forms.DockStyle.Left
        Me.dgArgs.Location = New System.Drawing.Point(0, 47)
        Me.dgArgs.Name = "dgArgs"
        Me.dgArgs.Rows.DefaultSize = 17
        Me.dgArgs.Size = New System.Drawing.Size(305, 222)
        Me.dgArgs.TabIndex = 4
        '
        'listOperators
        '
        Me.listOperators.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colOperatorName, Me.colOperatorValue})
        Me.listOperators.Dock = System.Windows.Forms.DockStyle.Right
        Me.listOperators.Location = New System.Drawing.Point(638, 47)
        Me.listOperators.MultiSelect = False
        Me.listOperators.Name = "listOperators"
        Me.listOperators.Size = New System.Drawing.Size(307, 222)
        Me.listOperators.SmallImageList = Me.ImageList
        Me.listOperators.TabIndex = 3
        Me.listOperators.View = System.Windows.Forms.View.Details
        '
        'colOperatorName
        '
        Me.colOperatorName.Text = "Operators"
        Me.colOperatorName.Width = 200
        '
        'colOperatorValue
        '
        Me.colOperatorValue.Text = "Value"
        '
        'pnlToolbar
        '
        Me.pnlToolbar.Controls.Add(Me.btnClose)
        Me.pnlToolbar.Controls.Add(Me.btnSave)
        Me.pnlToolbar.Controls.Add(Me.btnVerify)
        Me.pnlToolbar.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlToolbar.Location = New System.Drawing.Point(0, 0)
        Me.pnlToolbar.Name = "pnlToolbar"
        Me.pnlToolbar.Size = New System.Drawing.Size(945, 47)
        Me.pnlToolbar.TabIndex = 0
        '
        'btnClose
        '
        Me.btnClose.Image = CType(resources.GetObject("btnClose.Image"), System.Drawing.Image)
        Me.btnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnClose.Location = New System.Drawing.Point(226, 10)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(69, 27)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "Cancel"
        Me.btnClose.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnSave
        '
        Me.btnSave.Image = CType(resources.GetObject("btnSave.Image"), System.Drawing.Image)
        Me.btnSave.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSave.Location = New System.Drawing.Point(106, 10)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(105, 27)
        Me.btnSave.TabIndex = 1
        Me.btnSave.Text = "Save && Close"
        Me.btnSave.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnVerify
        '
        Me.btnVerify.Image = CType(resources.GetObject("btnVerify.Image"), System.Drawing.Image)
        Me.btnVerify.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnVerify.Location = New System.Drawing.Point(23, 10)
        Me.btnVerify.Name = "btnVerify"
        Me.btnVerify.Size = New System.Drawing.Size(68, 27)
        Me.btnVerify.TabIndex = 0
        Me.btnVerify.Text = "Verify "
        Me.btnVerify.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.txtExpression)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBottom.Location = New System.Drawing.Point(0, 269)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(945, 124)
        Me.pnlBottom.TabIndex = 1
        '
        'txtExpression
        '
        Me.txtExpression.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtExpression.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtExpression.Location = New System.Drawing.Point(0, 0)
        Me.txtExpression.Name = "txtExpression"
        Me.txtExpression.Size = New System.Drawing.Size(945, 124)
        Me.txtExpression.TabIndex = 0
        Me.txtExpression.Text = ""
        '
        'frmExpressionBuilder
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(945, 393)
        Me.ControlBox = False
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.pnlTop)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmExpressionBuilder"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Expression Builder"
        Me.pnlTop.ResumeLayout(False)
        CType(Me.dgArgs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlToolbar.ResumeLayout(False)
        Me.pnlBottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents txtExpression As System.Windows.Forms.RichTextBox
    Friend WithEvents pnlToolbar As System.Windows.Forms.Panel
    Friend WithEvents colFunctionName As System.Windows.Forms.ColumnHeader
    Friend WithEvents colFunctionValue As System.Windows.Forms.ColumnHeader
    Friend WithEvents ImageList As System.Windows.Forms.ImageList
    Friend WithEvents listFunctions As System.Windows.Forms.ListView
    Friend WithEvents listOperators As System.Windows.Forms.ListView
    Friend WithEvents colOperatorName As System.Windows.Forms.ColumnHeader
    Friend WithEvents colOperatorValue As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnVerify As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents dgArgs As C1.Win.C1FlexGrid.C1FlexGrid
#End Region
End Class
