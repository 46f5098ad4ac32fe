<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ReportBase
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents pnlCanvasScroller As System.Windows.Forms.Panel
    Friend WithEvents pnlCanvasBackdrop As System.Windows.Forms.Panel
    Friend WithEvents ScrollerH As System.Windows.Forms.HScrollBar
    Friend WithEvents ScrollerV As System.Windows.Forms.VScrollBar
    Friend WithEvents RulerH As Ruler
    Friend WithEvents RulerV As Ruler
    Friend WithEvents PrintDocument1 As System.Drawing.Printing.PrintDocument
    Friend WithEvents PrintPreviewDialog1 As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents PageSetupDialog1 As System.Windows.Forms.PageSetupDialog
    Friend WithEvents PrintDialog1 As System.Windows.Forms.PrintDialog
    Friend WithEvents pbCanvas As BufferedPanel
    <DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.pnlCanvasScroller = New System.Windows.Forms.Panel()
        Me.pnlCanvasBackdrop = New System.Windows.Forms.Panel()
        Me.ScrollerH = New System.Windows.Forms.HScrollBar()
        Me.ScrollerV = New System.Windows.Forms.VScrollBar()
        Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument()
        Me.PrintPreviewDialog1 = New System.Windows.Forms.PrintPreviewDialog()
        Me.PageSetupDialog1 = New System.Windows.Forms.PageSetupDialog()
        Me.PrintDialog1 = New System.Windows.Forms.PrintDialog()
        Me.pbCanvas = New FentaFen.Reports.BufferedPanel()
        Me.RulerV = New FentaFen.Reports.Ruler()
        Me.RulerH = New FentaFen.Reports.Ruler()
        Me.pnlCanvasScroller.SuspendLayout()
        Me.pnlCanvasBackdrop.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlCanvasScroller
        '
        Me.pnlCanvasScroller.BackColor = System.Drawing.SystemColors.ControlDark
        Me.pnlCanvasScroller.Controls.Add(Me.pnlCanvasBackdrop)
        Me.pnlCanvasScroller.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlCanvasScroller.Location = New System.Drawing.Point(20, 20)
        Me.pnlCanvasScroller.Name = "pnlCanvasScroller"
        Me.pnlCanvasScroller.Size = New System.Drawing.Size(524, 212)
        Me.pnlCanvasScroller.TabIndex = 2
        '
        'pnlCanvasBackdrop
        '
        Me.pnlCanvasBackdrop.BackColor = System.Drawing.SystemColors.ControlDark
        Me.pnlCanvasBackdrop.Controls.Add(Me.pbCanvas)
        Me.pnlCanvasBackdrop.Location = New System.Drawing.Point(0, 0)
        Me.pnlCanvasBackdrop.Name = "pnlCanvasBackdrop"
        Me.pnlCanvasBackdrop.Padding = New System.Windows.Forms.Padding(5)
        Me.pnlCanvasBackdrop.Size = New System.Drawing.Size(500, 500)
        Me.pnlCanvasBackdrop.TabIndex = 0
        '
        'ScrollerH
        '
        Me.ScrollerH.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ScrollerH.Location = New System.Drawing.Point(20, 232)
        Me.ScrollerH.Name = "ScrollerH"
        Me.ScrollerH.Size = New System.Drawing.Size(540, 16)
        Me.ScrollerH.TabIndex = 1
        '
        'ScrollerV
        '
        Me.ScrollerV.Dock = System.Windows.Forms.DockStyle.Right
        Me.ScrollerV.Location = New System.Drawing.Point(544, 20)
        Me.ScrollerV.Name = "ScrollerV"
        Me.ScrollerV.Size = New System.Drawing.Size(16, 212)
        Me.ScrollerV.TabIndex = 3
        '
        'PrintDocument1
        '
        Me.PrintDocument1.DocumentName = "Label"
        Me.PrintDocument1.OriginAtMargins = True
        '
        'PrintPreviewDialog1
        '
        Me.PrintPreviewDialog1.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog1.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog1.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrintPreviewDialog1.Document = Me.PrintDocument1
        Me.PrintPreviewDialog1.Enabled = True
        Me.PrintPreviewDialog1.Icon = My.Resources.Resources.document_view
        Me.PrintPreviewDialog1.Name = "PrintPreviewDialog1"
        Me.PrintPreviewDialog1.UseAntiAlias = True
        Me.PrintPreviewDialog1.Visible = False
        '
        'PageSetupDialog1
        '
        Me.PageSetupDialog1.Document = Me.PrintDocument1
        '
        'PrintDialog1
        '
        Me.PrintDialog1.Document = Me.PrintDocument1
        '
        'pbCanvas
        '
        Me.pbCanvas.BackColor = System.Drawing.Color.White
        Me.pbCanvas.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pbCanvas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pbCanvas.Location = New System.Drawing.Point(5, 5)
        Me.pbCanvas.Name = "pbCanvas"
        Me.pbCanvas.Size = New System.Drawing.Size(490, 490)
        Me.pbCanvas.TabIndex = 1
        '
        'RulerV
        '
        Me.RulerV.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.RulerV.DecorationColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.RulerV.DecorationFont = New System.Drawing.Font("Tahoma", 8.0!)
        Me.RulerV.DecorationHieght = 20
        Me.RulerV.Dock = System.Windows.Forms.DockStyle.Left
        Me.RulerV.Location = New System.Drawing.Point(0, 20)
        Me.RulerV.Name = "RulerV"
        Me.RulerV.RulerDirection = Ruler.RulerDirectionMode.Vertical
        Me.RulerV.RulerScale = 1.0!
        Me.RulerV.Size = New System.Drawing.Size(20, 228)
        Me.RulerV.StartOffset = New System.Drawing.Point(0, 0)
        Me.RulerV.TabIndex = 5
        '
        'RulerH
        '
        Me.RulerH.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.RulerH.DecorationColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.RulerH.DecorationFont = New System.Drawing.Font("Tahoma", 8.0!)
        Me.RulerH.DecorationHieght = 20
        Me.RulerH.Dock = System.Windows.Forms.DockStyle.Top
        Me.RulerH.Location = New System.Drawing.Point(0, 0)
        Me.RulerH.Name = "RulerH"
        Me.RulerH.RulerDirection = Ruler.RulerDirectionMode.Horizontal
        Me.RulerH.RulerScale = 1.0!
        Me.RulerH.Size = New System.Drawing.Size(560, 20)
        Me.RulerH.StartOffset = New System.Drawing.Point(0, 0)
        Me.RulerH.TabIndex = 4
        '
        'ReportBase
        '
        Me.Controls.Add(Me.pnlCanvasScroller)
        Me.Controls.Add(Me.ScrollerV)
        Me.Controls.Add(Me.ScrollerH)
        Me.Controls.Add(Me.RulerV)
        Me.Controls.Add(Me.RulerH)
        Me.Name = "ReportBase"
        Me.Size = New System.Drawing.Size(560, 248)
        Me.pnlCanvasScroller.ResumeLayout(False)
        Me.pnlCanvasBackdrop.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
