' Hosts an interactive report canvas on which shapes, text, images and barcodes are drawn,
' selected, moved, resized, aligned, rotated and exchanged through the clipboard, with
' snapshot-based undo and redo. Mouse events on the canvas panel drive everything: the current
' ToolMode decides whether a press begins a new drawable or selects, drags and lassoes existing
' ones. A drawable being created is held in _NewDrawable until EndDrawing commits or discards it,
' and text goes through a floating TextEditor box that CompleteTextEditing turns into a
' DrawableText. Each committed change serializes the whole Drawing into a bounded history list
' that Undo and Redo deserialize back. The canvas must be attached during Load before anything
' that repaints it runs.
Imports System.IO

<CLSCompliant(True)> Public Class ReportEditor

    ''' <summary>
    ''' Simulates the Win32 call from the form's ModifierKeys: a code of 16 tests Shift and every
    ''' other code tests Control, and a pressed key yields &amp;H8000S (high bit set) while a
    ''' released one yields 0. Callers treat any nonzero result as pressed.
    ''' </summary>
    Public Shared Function GetAsyncKeyState(ByVal vKey As Int32) As Short
        Return If((ModifierKeys And If(vKey = KeyboardCode.VK_SHIFT, Keys.Shift, Keys.Control)) <> 0, &H8000S, 0S)
    End Function
    ''' <summary>
    ''' These values are the standard Windows virtual-key codes for Shift and Control, and
    ''' GetAsyncKeyState recognizes only the Shift value explicitly.
    ''' </summary>
    Private Enum KeyboardCode
        VK_SHIFT = 16
        VK_CONTROL = 17
    End Enum

    ''' <summary>
    ''' The panel is assigned and its mouse handlers are added in AttachCanvas, so any member that
    ''' touches Canvas needs Load to have run first.
    ''' </summary>
    Private WithEvents Canvas As System.Windows.Forms.Panel
    Public ScreenId As Integer = 0
    Public ScreenType As Report.ReportModeOption = Report.ReportModeOption.AnyScreen

#Region "Constructors"

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' Both tool-mode events carry the old mode and the requested mode; see ToolMode for when the
    ''' requested mode is not actually applied.
    ''' </summary>
    Public Event BeforeChangedToolMode(ByVal OldToolMode As ToolModeOptions, ByVal NewToolMode As ToolModeOptions)
    Public Event AfterChangedToolMode(ByVal OldToolMode As ToolModeOptions, ByVal NewToolMode As ToolModeOptions)
    Public Event SelectionChanged(ByVal SelectedDrawable As DrawableCollection)
    ''' <summary>
    ''' Raised after every history append, undo, redo or reset, so a host can enable its undo and
    ''' redo controls from the two flags.
    ''' </summary>
    Public Event HistoryChanged(ByVal AllowUndo As Boolean, ByVal AllowRedo As Boolean)
    Public Event AfterClipboardPaste()
    ''' <summary>
    ''' The ByRef argument lets a handler supply the rotation step that the rotate menu commands
    ''' apply; with no handler it stays zero.
    ''' </summary>
    Public Event GetRotation(ByRef rotation As Decimal)

#End Region

#Region "Properties"
    Public Enum ToolModeOptions
        Pointer
        Ellipse
        Text
        Image
        Line
        Rectangle
        BarCode
    End Enum

    Private _ToolMode As ToolModeOptions = ToolModeOptions.Pointer
    ''' <summary>
    ''' BeforeChangedToolMode fires before the change. AfterChangedToolMode always receives the
    ''' requested mode, even when ChangeToolMode returned False and _ToolMode was not changed.
    ''' </summary>
    Public Property ToolMode() As ToolModeOptions
        Get
            Return _ToolMode
        End Get
        Set(ByVal Value As ToolModeOptions)
            Dim OldToolMode As ToolModeOptions = _ToolMode
            If Value <> OldToolMode Then
                RaiseEvent BeforeChangedToolMode(OldToolMode, Value)
                ' _ToolMode still holds the old value while ChangeToolMode runs, so EndDrawing
                ' finishes a drawable in progress under the tool that drew it.
                If ChangeToolMode(OldToolMode, Value) Then
                    _ToolMode = Value
                End If
                ' After the inner ChangeToolMode, EndDrawing may itself set ToolMode to Pointer
                ' for Image, Text or BarCode modes; the assignment above then overwrites that with
                ' Value, so the requested mode wins.
                RaiseEvent AfterChangedToolMode(OldToolMode, Value)
            End If
        End Set
    End Property

    Private DefaultCursor As System.Windows.Forms.Cursor = System.Windows.Forms.Cursors.Default
    Private CurrentCursor As System.Windows.Forms.Cursor = DefaultCursor
    Private Enum SpecialCursorType
        ObjectCopy
        TextEditor
        ImageInsertion
        ImsPhotoInsertion
    End Enum

    ''' <summary>
    ''' A new Cursor is built from resource bytes on every read. ImageInsertion, ImsPhotoInsertion
    ''' and ObjectCopy all load the same resource, so only the text cursor looks different; an
    ''' unmatched value returns Nothing.
    ''' </summary>
    Private ReadOnly Property SpecialCursor(ByVal Cursor As SpecialCursorType) As System.Windows.Forms.Cursor
        Get
            Dim TheCursor As System.Windows.Forms.Cursor = Nothing
            Select Case Cursor
                Case SpecialCursorType.TextEditor
                    Using ms As New MemoryStream(My.Resources.textCursor)
                        TheCursor = New System.Windows.Forms.Cursor(ms)
                    End Using
                Case SpecialCursorType.ImageInsertion
                    Using ms As New MemoryStream(My.Resources.DRAGCOPYCursor)
                        TheCursor = New System.Windows.Forms.Cursor(ms)
                    End Using
                Case SpecialCursorType.ImsPhotoInsertion
                    Using ms As New MemoryStream(My.Resources.DRAGCOPYCursor)
                        TheCursor = New System.Windows.Forms.Cursor(ms)
                    End Using
                Case SpecialCursorType.ObjectCopy
                    Using ms As New MemoryStream(My.Resources.DRAGCOPYCursor)
                        TheCursor = New System.Windows.Forms.Cursor(ms)
                    End Using
            End Select

            Return TheCursor
        End Get
    End Property

    Private _CurrentLineWidth As Integer = 1
    ''' <summary>
    ''' A new width is pushed both to a drawable still being drawn and to every selected drawable,
    ''' repainting after each so the change shows at once.
    ''' </summary>
    Public Property CurrentLineWidth() As Integer
        Get
            Return _CurrentLineWidth
        End Get
        Set(ByVal Value As Integer)
            _CurrentLineWidth = Value
            If Not _NewDrawable Is Nothing Then
                _NewDrawable.LineWidth = _CurrentLineWidth
                RefreshCanvas()
            End If
            If _SelectedDrawable.Count > 0 Then
                _SelectedDrawable.LineWidth = _CurrentLineWidth
                RefreshCanvas()
            End If
        End Set
    End Property

    Private _CurrentForeColor As Color = Color.Black
    ''' <summary>
    ''' Only non-text drawables in progress receive the fore color; text color comes from
    ''' CurrentFontColor instead. The selected drawables always receive it.
    ''' </summary>
    Public Property CurrentForeColor() As Color
        Get
            Return _CurrentForeColor
        End Get
        Set(ByVal Value As Color)
            _CurrentForeColor = Value
            If Not _NewDrawable Is Nothing Then
                If Not TypeOf (_NewDrawable) Is DrawableText Then
                    If TypeOf (_NewDrawable) Is DrawableText Then TextEditor.ForeColor = Value
                    _NewDrawable.ForeColor = _CurrentForeColor
                    RefreshCanvas()
                End If
            End If
            If _SelectedDrawable.Count > 0 Then
                _SelectedDrawable.ForeColor = _CurrentForeColor
                RefreshCanvas()
            End If
        End Set
    End Property

    Private _CurrentFillColor As Color = Color.White
    Public Property CurrentFillColor() As Color
        Get
            Return _CurrentFillColor
        End Get
        Set(ByVal Value As Color)
            ' The in-progress drawable gets the fill without a repaint, so it shows on the next
            ' mouse move; a non-empty selection is repainted immediately.
            _CurrentFillColor = Value
            If Not _NewDrawable Is Nothing Then
                _NewDrawable.FillColor = _CurrentFillColor
            End If
            If _SelectedDrawable.Count > 0 Then
                _SelectedDrawable.FillColor = _CurrentFillColor
                RefreshCanvas()
            End If
        End Set
    End Property

    Private _CurrentFontColor As Color = Color.Black
    ''' <summary>
    ''' Only a DrawableText in progress takes the font color directly; the selection collection
    ''' receives it as a whole.
    ''' </summary>
    Public Property CurrentFontColor() As Color
        Get
            Return _CurrentFontColor
        End Get
        Set(ByVal Value As Color)
            _CurrentFontColor = Value
            If Not _NewDrawable Is Nothing AndAlso TypeOf (_NewDrawable) Is DrawableText Then
                CType(_NewDrawable, DrawableText).FontColor = _CurrentFontColor
            End If

            If _SelectedDrawable.Count > 0 Then
                _SelectedDrawable.FontColor = _CurrentFontColor
                RefreshCanvas()
            End If
        End Set
    End Property

    Private _CurrentFont As Font = Me.Font
    ''' <summary>
    ''' While text is being typed, the new font goes to the editor and its sizer and the editor is
    ''' resized; the DrawableText itself takes its font from the editor in CompleteTextEditing.
    ''' </summary>
    Public Property CurrentFont() As Font
        Get
            Return _CurrentFont
        End Get
        Set(ByVal Value As Font)
            _CurrentFont = Value
            If Not _NewDrawable Is Nothing AndAlso TypeOf (_NewDrawable) Is DrawableText Then
                TextEditor.Font = Value
                TextEditorSizer.Font = Value
                SizeTextEditor()
            End If
            If _SelectedDrawable.Count > 0 Then
                _SelectedDrawable.Font = _CurrentFont
                RefreshCanvas()
            End If
        End Set
    End Property

    Private _BackColor As Color = Color.White
    ''' <summary>
    ''' The color is kept in a field and pushed to the canvas panel, which needs AttachCanvas to
    ''' have run. BeginTextEditing also uses it as the editor background so the box blends into the
    ''' page.
    ''' </summary>
    Public Overrides Property BackColor() As Color
        Get
            Return _BackColor
        End Get
        Set(ByVal Value As Color)
            _BackColor = Value
            Canvas.BackColor = _BackColor
            RefreshCanvas()
        End Set
    End Property

    Private _NewDrawable As Drawable
    Public ReadOnly Property NewDrawable() As Drawable
        Get
            Return _NewDrawable
        End Get
    End Property

    ''' <summary>
    ''' The selection lives on the Drawing, not in this control. With no Drawing loaded the getter
    ''' returns a fresh empty collection, so anything added to it then is lost; the setter needs a
    ''' Drawing.
    ''' </summary>
    Private Property _SelectedDrawable() As DrawableCollection
        Get
            If Me.Drawing Is Nothing Then
                Return New DrawableCollection
            Else
                Return Me.Drawing.SelectedDrawable
            End If

        End Get
        Set(ByVal Value As DrawableCollection)
            Me.Drawing.SelectedDrawable = Value
            RaiseEvent SelectionChanged(Value)
            RefreshCanvas()
        End Set
    End Property

    Public ReadOnly Property SelectedDrawable() As DrawableCollection
        Get
            Return _SelectedDrawable
        End Get
    End Property

    ''' <summary>
    ''' Each entry is one serialized snapshot of the whole Drawing. The position is one-based: entry
    ''' position-1 is the state shown, so undo needs a position above 1 and redo needs entries
    ''' beyond the position.
    ''' </summary>
    Private _DrawableHistory As New ArrayList
    Private _DrawableHistoryPosition As Integer = 0
    Public ReadOnly Property AllowUndo() As Boolean
        Get
            Return (_DrawableHistoryPosition > 1)
        End Get
    End Property
    Public ReadOnly Property AllowRedo() As Boolean
        Get
            Return (_DrawableHistoryPosition < _DrawableHistory.Count)
        End Get
    End Property
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' The order matters: the tool mode is reset before the canvas is attached, and the canvas must
    ''' exist before LoadDrawing repaints it. The blank picture also becomes the first history
    ''' entry.
    ''' </summary>
    Private Sub ReportEditor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitToolMode()
        AttachCanvas()
        LoadDrawing(New DrawablePicture(_BackColor, True))
    End Sub

    ''' <summary>
    ''' A page size change is recorded as its own undo step.
    ''' </summary>
    Private Sub ReportEditor_PageSizedChanged(ByVal WidthInches As Single, ByVal HeightInches As Single, ByVal WidthPixels As Integer, ByVal HeightPixels As Integer, ByVal IsLandscape As Boolean) Handles Me.PageSizedChanged
        Me.AppendHistory()
    End Sub

    ''' <summary>
    ''' Keeps the floating text editor over the same spot of the page when the zoom changes.
    ''' ScaleCorrection is old/new; for example, going from scale 1 to 2 gives 0.5, so an editor 200
    ''' pixels right of the canvas origin moves to 100 and a 12 point editor font becomes 6 points.
    ''' Both scales must be nonzero or nothing changes.
    ''' </summary>
    Private Sub ReportEditor_PageScaleChanged(ByVal NewPageScale As Single, ByVal OldPageScale As Single) Handles Me.PageScaleChanged
        If OldPageScale <> 0 And NewPageScale <> 0 Then
            Dim ScaleCorrection As Single = OldPageScale / NewPageScale

            Dim TextEdOrigin As Point = TextEditor.Location
            Dim CanvasOrigin As Point = Canvas.Location
            Dim NewTextEdOrigin As New Point
            NewTextEdOrigin.X = CInt((TextEdOrigin.X - CanvasOrigin.X) * ScaleCorrection + CanvasOrigin.X)
            NewTextEdOrigin.Y = CInt((TextEdOrigin.Y - CanvasOrigin.Y) * ScaleCorrection + CanvasOrigin.Y)
            TextEditor.Location = NewTextEdOrigin
            TextEditorSizer.Location = NewTextEdOrigin

            Dim NewSize As Single = TextEditor.Font.Size * ScaleCorrection
            Dim OldFont As Font = TextEditor.Font
            Dim NewFont = New Font(OldFont.FontFamily, NewSize, OldFont.Style, OldFont.Unit)

            TextEditor.Font = NewFont
            TextEditorSizer.Font = NewFont
            SizeTextEditor()
        End If
    End Sub
#End Region

#Region "ToolMode (Drawable Type) Methods"
    Private Sub AttachCanvas()
        Canvas = Me.pbCanvas
        Canvas.Cursor = DefaultCursor
        AddHandler Canvas.MouseDown, AddressOf Canvas_MouseDown
        AddHandler Canvas.MouseMove, AddressOf Canvas_MouseMove
        AddHandler Canvas.MouseUp, AddressOf Canvas_MouseUp
        AddHandler Canvas.DoubleClick, AddressOf Canvas_DoubleClick
    End Sub

    ''' <summary>
    ''' Edit mode is switched on and the page size and orientation are copied from the picture. The
    ''' loaded state is appended to whatever history exists; call KillHistory first to start with an
    ''' empty history.
    ''' </summary>
    Public Sub LoadDrawing(ByVal Drawing As DrawablePicture)
        Me.Drawing = Drawing
        Me.Drawing.EditMode = True
        Me.PageSize = New System.Drawing.SizeF(Drawing.DrawingSize.Width, Drawing.DrawingSize.Height)
        Me.IsLandscape = Drawing.PageSettings_Landscape
        AppendHistory()
        RefreshCanvas()
    End Sub

#Region " Drawing Menu "
    Private Sub mnuDrawBringFront_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDrawBringFront.Click
        SelectedBringToFront()
    End Sub
    Private Sub mnuDrawBringForward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDrawBringForward.Click
        SelectedBringForwards()
    End Sub
    Private Sub mnuDrawSendBackward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDrawSendBackward.Click
        SelectedSendBackwards()
    End Sub
    Private Sub mnuDrawSendBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDrawSendBack.Click
        SelectedSendToBack()
    End Sub
    Private Sub mnuDrawCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDrawCopy.Click
        SelectedClipboardCopy()
    End Sub

    Private Sub mnuDrawCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDrawCut.Click
        SelectedClipboardCut()
    End Sub

    Private Sub mnuDrawPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDrawPaste.Click
        SelectedClipboardPaste()
    End Sub

    Private Sub mnuDrawDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDrawDelete.Click
        SelectedDelete()
    End Sub

    Private Sub mnuDrawProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDrawProperties.Click
        SelectedShowProperties()
    End Sub
#End Region

    Private Sub InitToolMode()
        _ToolMode = ToolModeOptions.Pointer
    End Sub

    ''' <summary>
    ''' Any drawable in progress is finished first, under the old mode. The new cursor is set before
    ''' InitDrawing; on a False result the cursor goes back to the old mode and False is returned so
    ''' the setter keeps _ToolMode. InitDrawing as written returns True, so the selection is cleared
    ''' on each change.
    ''' </summary>
    Private Function ChangeToolMode(ByVal OldToolMode As ToolModeOptions, ByVal NewToolMode As ToolModeOptions) As Boolean
        Dim Cancel As Boolean = True

        If Not _NewDrawable Is Nothing Then
            EndDrawing()
        End If

        SetCursor(NewToolMode)
        If Not InitDrawing(NewToolMode) Then
            NewToolMode = OldToolMode
            SetCursor(OldToolMode)
            Cancel = False
        Else
            _SelectedDrawable.Clear()
        End If

        RaiseEvent SelectionChanged(_SelectedDrawable)

        Return (Cancel)
    End Function

    ''' <summary>
    ''' Pointer uses the default cursor, Text the text cursor, Image and BarCode the insertion
    ''' cursor, and the remaining shape modes a crosshair.
    ''' </summary>
    Private Sub SetCursor(ByVal Mode As ToolModeOptions)
        Select Case Mode
            Case ToolModeOptions.Pointer
                CurrentCursor = DefaultCursor
            Case ToolModeOptions.Text
                CurrentCursor = SpecialCursor(SpecialCursorType.TextEditor)
            Case ToolModeOptions.Image, ToolModeOptions.BarCode
                CurrentCursor = SpecialCursor(SpecialCursorType.ImageInsertion)
            Case Else
                CurrentCursor = System.Windows.Forms.Cursors.Cross
        End Select

        Canvas.Cursor = CurrentCursor
    End Sub

#End Region

#Region "Drawable Methods"
    Private Function InitDrawing(ByVal ToolMode As ToolModeOptions) As Boolean
        Dim Cancel As Boolean = True
        Return (Cancel)
    End Function

    ''' <summary>
    ''' Every shape starts as a zero-size drawable at the press point, with both corners equal;
    ''' NewDrawable_MouseMove then moves its second corner. Text creates no shape here and instead
    ''' opens the editor, which adds the drawable only when editing completes.
    ''' </summary>
    Private Sub BeginDrawing(ByVal X As Integer, ByVal Y As Integer)
        Select Case _ToolMode
            Case ToolModeOptions.Line
                _NewDrawable = New DrawableLine(_CurrentForeColor, _CurrentLineWidth, X, Y, X, Y)
            Case ToolModeOptions.Rectangle
                _NewDrawable = New DrawableRectangle(_CurrentForeColor, _CurrentFillColor, _CurrentLineWidth, X, Y, X, Y)
            Case ToolModeOptions.Ellipse
                _NewDrawable = New DrawableEllipse(_CurrentForeColor, _CurrentFillColor, _CurrentLineWidth, X, Y, X, Y)
            Case ToolModeOptions.Text
                Canvas.Cursor = System.Windows.Forms.Cursors.Default
                BeginTextEditing(X, Y)
            Case ToolModeOptions.Image
                _NewDrawable = New DrawableImage(Nothing, _CurrentForeColor, _CurrentLineWidth, X, Y, X, Y)
            Case ToolModeOptions.BarCode
                _NewDrawable = New DrawableBarcode(Color.Black, 0, X, Y, X, Y)
                _NewDrawable.IsSelected = True
        End Select
        If _ToolMode <> ToolModeOptions.Text Then
            ' The drawable is in the Drawing during the drag, so it repaints with the rest;
            ' EndDrawing removes it again if it ends up empty or is discarded.
            Drawing.Add(_NewDrawable)  ''Add invisible drawable to use as a drag holder
            ' These run in addition to the permanent canvas handlers from AttachCanvas and are
            ' removed in EndDrawing, so a second BeginDrawing before EndDrawing would attach them
            ' twice.
            AddHandler Canvas.MouseMove, AddressOf NewDrawable_MouseMove
            AddHandler Canvas.MouseUp, AddressOf NewDrawable_MouseUp
        End If

        RefreshCanvas()
    End Sub

    ''' <summary>
    ''' Does nothing when no drawable is in progress, so it is safe to call on every pointer press.
    ''' KeepDrawable False discards the drawable; text is committed or dropped by
    ''' CompleteTextEditing before the empty check.
    ''' </summary>
    Private Sub EndDrawing(Optional ByVal KeepDrawable As Boolean = True)
        If Not _NewDrawable Is Nothing Then
            ' Lines keep their point order because their direction matters; other shapes are
            ' normalized so that X1/Y1 is the top-left corner, which ResizeDrawable's corner
            ' handles rely on.
            If Not TypeOf (_NewDrawable) Is DrawableLine Then
                _NewDrawable.NormalizePoints()
            End If
            If TypeOf (_NewDrawable) Is DrawableText Then
                CompleteTextEditing(KeepDrawable)
            End If
            RemoveHandler Canvas.MouseMove, AddressOf NewDrawable_MouseMove
            RemoveHandler Canvas.MouseUp, AddressOf NewDrawable_MouseUp
            If _NewDrawable.IsEmpty OrElse KeepDrawable = False Then Drawing.Remove(_NewDrawable)
            ' Cleared before the tool mode switch below, so the nested ChangeToolMode finds no
            ' drawable in progress and does not call back into EndDrawing.
            _NewDrawable = Nothing
            RefreshCanvas()

            If _ToolMode = ToolModeOptions.Image Then Me.FileDialog1.FileName = ""
            ' Image, text and barcode are one-shot tools that return to Pointer after each
            ' placement; line, rectangle and ellipse stay active for repeated drawing.
            If _ToolMode = ToolModeOptions.Image Or _ToolMode = ToolModeOptions.Text Or _ToolMode = ToolModeOptions.BarCode Then
                Me.ToolMode = ToolModeOptions.Pointer
            End If
            ' History is appended even when the drawable was discarded, which records an unchanged
            ' snapshot.
            AppendHistory()
        End If
    End Sub

    Public Sub RefreshCanvas()
        ' Invalidate followed by Update repaints synchronously, so the canvas is current when this
        ' returns, even in the middle of a drag.
        Canvas.Invalidate()
        Canvas.Update()
    End Sub
#End Region

#Region "Selecting Drawable Methods"
    Public Sub SelectAll()
        _SelectedDrawable.Clear()
        For Each candidate In Me.Drawing.Drawables
            _SelectedDrawable.Add(candidate)
        Next
        RaiseEvent SelectionChanged(_SelectedDrawable)
        RefreshCanvas()
    End Sub

    Public Sub ClearSelection()
        _SelectedDrawable.Clear()
        RaiseEvent SelectionChanged(_SelectedDrawable)
        RefreshCanvas()
    End Sub

    ''' <summary>
    ''' A drawable is selected only when its bounds lie entirely inside the rectangle; one that
    ''' merely overlaps it is left out. Any earlier selection is replaced.
    ''' </summary>
    Public Sub SelectAll(ByVal WithinRect As Rectangle)
        _SelectedDrawable.Clear()
        For Each candidate In Me.Drawing.Drawables
            If WithinRect.Contains(candidate.GetBounds()) Then
                _SelectedDrawable.Add(candidate)
            End If
        Next
        RaiseEvent SelectionChanged(_SelectedDrawable)
        RefreshCanvas()
    End Sub
#End Region

#Region "Actions on Selected Drawable Methods"
    Public Sub SelectedBringToFront()
        Me.Drawing.BringToFront(_SelectedDrawable)
        RefreshCanvas()
        AppendHistory()
    End Sub

    Public Sub SelectedBringForwards()
        Me.Drawing.BringForward(_SelectedDrawable)
        RefreshCanvas()
        AppendHistory()
    End Sub

    Public Sub SelectedSendToBack()
        Me.Drawing.SendToBack(_SelectedDrawable)
        RefreshCanvas()
        AppendHistory()
    End Sub

    Public Sub SelectedSendBackwards()
        Me.Drawing.SendBackwards(_SelectedDrawable)
        RefreshCanvas()
        AppendHistory()
    End Sub

    Public Sub SelectedDelete()
        Me.Drawing.Delete(_SelectedDrawable)
        _SelectedDrawable.Clear()
        RaiseEvent SelectionChanged(_SelectedDrawable)
        RefreshCanvas()
        AppendHistory()
    End Sub

    ''' <summary>
    ''' The page dimensions are swapped in landscape so that width is always the horizontal extent.
    ''' Edge targets are margins converted at the default horizontal DPI. For example, a portrait
    ''' page 850 pixels wide with a 50 pixel right margin aligns ToRight at 800. ToHCenter uses half
    ''' the height and ToVCenter half the width; other directions go to Drawing.Align with no page
    ''' target.
    ''' </summary>
    Public Sub SelectedAlign(ByVal Direction As DrawablePicture.AlignmentDirection)
        Dim dpi As Integer = DefaultDpiX
        Dim TruePagePixelsWidth As Integer = IIf(Me.IsLandscape, PageSizeActualPixels.Height, PageSizeActualPixels.Width)
        Dim TruePagePixelsHeight As Integer = IIf(Me.IsLandscape, PageSizeActualPixels.Width, PageSizeActualPixels.Height)

        Dim leftMargin As Integer = CInt(LeftMarginPixels(dpi))
        Dim rightMargin As Integer = CInt(RightMarginPixels(dpi))
        Dim topMargin As Integer = CInt(TopMarginPixels(dpi))
        Dim bottomMargin As Integer = CInt(BottomMarginPixels(dpi))

        Select Case Direction
            Case DrawablePicture.AlignmentDirection.ToLeft
                Drawing.AlignToEdge(_SelectedDrawable, Direction, leftMargin)
            Case DrawablePicture.AlignmentDirection.ToRight
                Drawing.AlignToEdge(_SelectedDrawable, Direction, TruePagePixelsWidth - rightMargin)
            Case DrawablePicture.AlignmentDirection.ToTop
                Drawing.AlignToEdge(_SelectedDrawable, Direction, topMargin)
            Case DrawablePicture.AlignmentDirection.ToBottom
                Drawing.AlignToEdge(_SelectedDrawable, Direction, TruePagePixelsHeight - bottomMargin)
            Case DrawablePicture.AlignmentDirection.ToHCenter
                Drawing.AlignToEdge(_SelectedDrawable, Direction, CInt(TruePagePixelsHeight / 2))
            Case DrawablePicture.AlignmentDirection.ToVCenter
                Drawing.AlignToEdge(_SelectedDrawable, Direction, CInt(TruePagePixelsWidth / 2))
            Case Else
                Drawing.Align(_SelectedDrawable, Direction)
        End Select
        RefreshCanvas()
        AppendHistory()
    End Sub

    Public Sub SelectedShowProperties()
        ' Needs a non-empty selection; only the first selected drawable is shown, and the context
        ' menu enables this command only for exactly one.
        Dim selected As Drawable = _SelectedDrawable.Item(0)
        DisplayDrawableProperties(selected)
    End Sub
#End Region

#Region "Clipboard Methods"
    Public Sub SelectedClipboardCopy()
        ' A clone of the selection is placed on the clipboard, so later edits to the canvas do not
        ' change what is pasted.
        Clipboard.SetDataObject(_SelectedDrawable.Clone)
    End Sub

    Public Sub SelectedClipboardCut()
        ' The clone is taken before the delete, so the clipboard holds copies of the removed
        ' drawables.
        Clipboard.SetDataObject(_SelectedDrawable.Clone)
        Me.Drawing.Delete(_SelectedDrawable)
        _SelectedDrawable.Clear()
        RefreshCanvas()
        RaiseEvent SelectionChanged(_SelectedDrawable)
        AppendHistory()
    End Sub

    ''' <summary>
    ''' Formats are tested in a fixed order and the first one present wins: image, text, collection,
    ''' plain string, bitmap, ellipse, line, rectangle. Single drawables are placed with their
    ''' top-left corner at the mouse; any exception is swallowed, and history and
    ''' AfterClipboardPaste follow in every case.
    ''' </summary>
    Public Sub SelectedClipboardPaste()
        Try
            Dim iData As IDataObject = Clipboard.GetDataObject()
            Dim paste As Drawable = Nothing
            ' The screen mouse position is turned into canvas client coordinates, then passed
            ' through Map and WindowToCanvasPoint to get the drop point in drawing coordinates.
            Dim MousePoint As Point = Canvas.PointToClient(MousePosition)
            Dim pt As Point = Me.Map(MousePoint)
            Dim where As Point = Me.WindowToCanvasPoint(pt)
            If iData.GetDataPresent(GetType(DrawableImage)) Then
                paste = DirectCast(iData.GetData(GetType(DrawableImage)), DrawableImage)
            ElseIf iData.GetDataPresent(GetType(DrawableText)) Then
                paste = DirectCast(iData.GetData(GetType(DrawableText)), DrawableText)
            ElseIf iData.GetDataPresent(GetType(DrawableCollection)) = True Then
                _SelectedDrawable.Clear()
                Dim pasteColl As DrawableCollection = CType(iData.GetData(GetType(DrawableCollection)), DrawableCollection)
                If Not pasteColl Is Nothing Then
                    ' Each pasted drawable is shifted by 20 units on both axes, so a paste onto
                    ' the source spot stays visible; for example, X1=100 becomes 120. The pasted
                    ' items become the new selection.
                    For Each d As Drawable In pasteColl
                        d.X1 += 20.0
                        d.X2 += 20.0
                        d.Y1 += 20.0
                        d.Y2 += 20.0
                        Me.Drawing.Add(d)
                        _SelectedDrawable.Add(d)

                    Next
                    RefreshCanvas()
                End If
            ElseIf iData.GetDataPresent(GetType(System.String)) = True Then
                Dim txt As String = CType(iData.GetData(GetType(System.String)), String)
                Me.TextEditor.Text = txt
                Me.TextEditor.Location = where
                Me._NewDrawable = New DrawableText(DrawableText.TextContentType.Fixed, "", Color.Black, 0, 0, 1, 1)
                Me.CompleteTextEditing()

            ElseIf iData.GetDataPresent(GetType(System.Drawing.Bitmap)) = True Then
                Dim Bmap As System.Drawing.Bitmap = CType(iData.GetData(GetType(System.Drawing.Bitmap)), System.Drawing.Bitmap)
                DropImage(Bmap, where.X, where.Y)
            ElseIf iData.GetDataPresent(GetType(DrawableEllipse)) Then
                paste = DirectCast(iData.GetData(GetType(DrawableEllipse)), DrawableEllipse)
            ElseIf iData.GetDataPresent(GetType(DrawableLine)) Then
                paste = DirectCast(iData.GetData(GetType(DrawableLine)), DrawableLine)
            ElseIf iData.GetDataPresent(GetType(DrawableRectangle)) Then
                paste = DirectCast(iData.GetData(GetType(DrawableRectangle)), DrawableRectangle)
            End If

            If Not paste Is Nothing Then
                paste.TopLeft = where
                Me.Drawing.Add(paste)
                RefreshCanvas()
            End If
        Catch ex As Exception
            'Do nothing
        End Try
        AppendHistory()
        RaiseEvent AfterClipboardPaste()
    End Sub
#End Region

#Region "Canvas Event Handel Methods"
    ''' <summary>
    ''' Coordinates are passed through Map before any hit test, and the press point is saved as the
    ''' origin for dragging, lasso and proportional drawing.
    ''' </summary>
    Private Sub Canvas_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim X As Integer = Map(e.X)
        Dim Y As Integer = Map(e.Y)
        _MouseDownStartPosition = New Point(X, Y)
        Me.LassoInProgress = False

        If e.Button = Windows.Forms.MouseButtons.Left Then
            Select Case (_ToolMode)
                Case ToolModeOptions.Pointer
                    ' Pressing with the pointer commits any drawable left unfinished before
                    ' selecting anything.
                    EndDrawing() 'Complete outstanding drawables left unfinished
                    Dim FoundFocus As Boolean = False

                    If _SelectedDrawable.Count > 0 Then
                        'look for and drag selected grab handles
                        For Each candidate In _SelectedDrawable
                            ' The first handle under the press, across the selected drawables,
                            ' becomes the active one and the search stops; if none is hit, every
                            ' active handle is cleared so the next drag moves the whole selection
                            ' instead of resizing.
                            For Each handle As GrabHandle In candidate.GrabHandles
                                If handle.IsAt(X, Y) Then
                                    candidate.SelectedGrabHandle = handle
                                    FoundFocus = True
                                    Exit For
                                End If
                            Next
                            If FoundFocus Then Exit For '  Go no further
                        Next
                        If Not FoundFocus Then 'clear all selected grab handles
                            For Each candidate In _SelectedDrawable
                                candidate.SelectedGrabHandle = Nothing
                            Next
                        End If
                    End If

                    If Not FoundFocus Then
                        ' Holding Shift or Control adds to the selection instead of replacing it.
                        Dim Enlarge As Boolean = (Control.ModifierKeys And Keys.Shift) <> 0 Or (Control.ModifierKeys And Keys.Control) <> 0
                        ' A False result starts a lasso at the press point with a 1x1 rectangle
                        ' that Canvas_MouseMove grows.
                        If Not Drawing.SelectObjectAt(X, Y, Enlarge) Then
                            Me.LassoInProgress = True
                            LassoRect = New Rectangle(X, Y, 1, 1)
                        End If
                    End If
                    RaiseEvent SelectionChanged(_SelectedDrawable)
                    RefreshCanvas()
                Case Else
                    ' In a drawing mode, a press either starts a new drawable or, while text is
                    ' being typed, commits the text.
                    If _NewDrawable Is Nothing Then
                        BeginDrawing(X, Y)
                    ElseIf TypeOf (_NewDrawable) Is DrawableText Then
                        EndDrawing()
                    End If
            End Select
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            ' A right press discards any drawable in progress and returns to Pointer before the
            ' menu opens.
            If Not _NewDrawable Is Nothing Then
                EndDrawing(False)
                Me.ToolMode = ToolModeOptions.Pointer
            End If
            Dim found As Boolean = (_SelectedDrawable.Count > 0)
            Dim Multiple As Boolean = (_SelectedDrawable.Count > 1)
            mnuDrawBringFront.Enabled = found
            mnuDrawSendBack.Enabled = found
            mnuDrawCopy.Enabled = found
            mnuDrawCut.Enabled = found
            mnuDrawDelete.Enabled = found
            ' Reordering, clipboard, delete and rotate items need at least one selected drawable;
            ' Properties needs exactly one.
            mnuDrawProperties.Enabled = (found And Not Multiple)
            mnu_rtReset.Enabled = found
            mnu_rtClock.Enabled = found
            mnu_rtAntiClock.Enabled = found
            DrawableContextMenu.Show(Canvas, New Point(e.X, e.Y))
        End If
    End Sub

    ''' <summary>
    ''' Forces a square drag box by cutting the longer axis down to the length of the shorter one,
    ''' keeping its direction. For example, origin (0,0) and cursor (30,10) give (10,10); cursor
    ''' (-5,20) gives (-5,5).
    ''' </summary>
    Private Function MapToProportional(ByVal originX As Integer, ByVal originY As Integer, ByVal eX As Integer, ByVal eY As Integer) As Point
        If Math.Abs(eX - originX) < Math.Abs(eY - originY) Then
            If eY < originY Then
                eY = originY - Math.Abs(eX - originX)
            Else
                eY = originY + Math.Abs(eX - originX)
            End If
        Else
            If eX < originX Then
                eX = originX - Math.Abs(eY - originY)
            Else
                eX = originX + Math.Abs(eY - originY)
            End If
        End If
        Return New Point(eX, eY)
    End Function

    Private Sub Canvas_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The flag swallows exactly one move event after a dialog closed over the canvas and then
        ' resets itself.
        If IsDialogOverCanvas Then
            IsDialogOverCanvas = False
            Exit Sub
        End If
        Dim X As Integer = Map(e.X)
        Dim Y As Integer = Map(e.Y)
        Dim IsShift As Boolean = False
        ' GetAsyncKeyState reads the key's state at the moment of the call. Any nonzero Short
        ' counts as True.
        If GetAsyncKeyState(KeyboardCode.VK_SHIFT) Then
            IsShift = True
        End If
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If _SelectedDrawable.Count > 0 Then
                Dim FoundDrawable As Drawable = Nothing
                Dim FoundGrabHandle As GrabHandle = Nothing
                ' Only the first selected drawable with an active grab handle is resized; the
                ' others keep their size.
                For Each candidate In Me.SelectedDrawable
                    If Not candidate.SelectedGrabHandle Is Nothing Then
                        FoundGrabHandle = candidate.SelectedGrabHandle
                        FoundDrawable = candidate
                        Exit For
                    End If
                Next

                If Not FoundGrabHandle Is Nothing Then
                    ResizeDrawable(FoundDrawable, FoundGrabHandle.DragMode, IsShift, X, Y)
                    FoundDrawable.WasDragged = True
                Else
                    If GetAsyncKeyState(KeyboardCode.VK_CONTROL) Then
                        Me.Cursor = Me.SpecialCursor(SpecialCursorType.ObjectCopy)
                    Else
                        Me.Cursor = System.Windows.Forms.Cursors.SizeAll
                    End If
                    ' The move is incremental: the offset is measured from the last handled
                    ' position, which is then updated. For example, a press at (100,100) and a
                    ' move to (105,98) shift the selection by (5,-2), and the next move is
                    ' measured from (105,98).
                    Dim Offset As New Point(X - _MouseDownStartPosition.X, Y - _MouseDownStartPosition.Y)
                    _SelectedDrawable.Move(Offset)
                    _SelectedDrawable.WasDragged = True
                    _MouseDownStartPosition = New Point(X, Y)
                End If
                RefreshCanvas()
            ElseIf LassoInProgress Then
                ' The lasso is rebuilt from the press point on every move and normalized, so
                ' dragging up or left still gives a positive width and height.
                Dim Lasso = New Rectangle(_MouseDownStartPosition.X, _MouseDownStartPosition.Y, X - _MouseDownStartPosition.X, Y - _MouseDownStartPosition.Y)
                LassoRect = Utility.NormalizeRectangle(Lasso)
                RefreshCanvas()
            End If
        Else ' Left Mouse IS NOT being dragged
            ' With no button held, the cursor shows what a press would do: a resize cursor over a
            ' handle of a selected drawable, a move cursor over any drawable in Pointer mode, or
            ' the tool's cursor otherwise.
            If _SelectedDrawable.Count > 0 Then
                For Each candidate In _SelectedDrawable
                    For Each handle As GrabHandle In candidate.GrabHandles
                        If handle.IsAt(X, Y) Then
                            Select Case handle.Cursor
                                Case GrabHandle.OrientationOption.EW
                                    Canvas.Cursor = System.Windows.Forms.Cursors.SizeWE
                                Case GrabHandle.OrientationOption.NESW
                                    Canvas.Cursor = System.Windows.Forms.Cursors.SizeNESW
                                Case GrabHandle.OrientationOption.NONE
                                    Canvas.Cursor = System.Windows.Forms.Cursors.NoMove2D
                                Case GrabHandle.OrientationOption.NS
                                    Canvas.Cursor = System.Windows.Forms.Cursors.SizeNS
                                Case GrabHandle.OrientationOption.NWSE
                                    Canvas.Cursor = System.Windows.Forms.Cursors.SizeNWSE
                                Case Else
                                    Canvas.Cursor = System.Windows.Forms.Cursors.SizeAll
                            End Select
                            Exit Sub
                        End If
                    Next
                Next
            End If
            If Me.ToolMode = ToolModeOptions.Pointer Then
                For Each candidate As Drawable In Drawing.Drawables
                    If candidate.IsAt(X, Y) Then
                        Canvas.Cursor = System.Windows.Forms.Cursors.SizeAll
                        Exit Sub
                    End If
                Next
            End If
            Canvas.Cursor = CurrentCursor
        End If

    End Sub

    ''' <summary>
    ''' Handles A, B, C, D move the corners X1/Y1, X2/Y1, X2/Y2 and X1/Y2; AB, BC, CD, DA move the
    ''' top, right, bottom and left edges. X1 and Y1 are kept at least 10 units left of and above X2
    ''' and Y2, while X2 and Y2 are set without that clamp.
    ''' </summary>
    Private Sub ResizeDrawable(ByVal thisDrawable As Drawable, ByVal drag_Mode As GrabHandle.DragModeHandle, ByVal isShift As Boolean, ByVal eX As Single, ByVal eY As Single)
        If TypeOf thisDrawable Is DrawableLine AndAlso isShift = True Then
            ResizeLineAt45Degrees(thisDrawable, eX, eY)
            Exit Sub
        End If
        'turn off width and height ratio maintainance unless specific drawables handle otherwise
        If Not (TypeOf thisDrawable Is DrawableRectangle Or TypeOf thisDrawable Is DrawableEllipse Or TypeOf thisDrawable Is DrawableImage) Then isShift = False
        Select Case drag_Mode
            Case GrabHandle.DragModeHandle.A
                If isShift Then
                    ' With Shift the corner is pulled in so both sides equal the smaller span. For
                    ' example, X2=100, Y2=80 and a cursor at (40,50) give z=min(30,60)=30, so the
                    ' corner goes to (70,50) and the box is 30 by 30.
                    Dim z = Math.Min(thisDrawable.Y2 - eY, thisDrawable.X2 - eX)
                    eX = thisDrawable.X2 - z
                    eY = thisDrawable.Y2 - z
                End If

                If eX < (thisDrawable.X2 - 10) Then
                    thisDrawable.X1 = eX
                Else
                    thisDrawable.X1 = thisDrawable.X2 - 10
                End If

                If eY < (thisDrawable.Y2 - 10) Then
                    thisDrawable.Y1 = eY
                Else
                    thisDrawable.Y1 = thisDrawable.Y2 - 10
                End If

            Case GrabHandle.DragModeHandle.B
                If isShift Then
                    Dim z = Math.Min((eX - thisDrawable.X1), (thisDrawable.Y2 - eY))
                    thisDrawable.X2 = thisDrawable.X1 + z
                    eY = thisDrawable.Y2 - z
                Else
                    thisDrawable.X2 = eX
                End If

                If eY < (thisDrawable.Y2 - 10) Then
                    thisDrawable.Y1 = eY
                Else
                    thisDrawable.Y1 = thisDrawable.Y2 - 10
                End If

            Case GrabHandle.DragModeHandle.C
                If isShift Then
                    Dim Z = Math.Min((eX - thisDrawable.X1), (eY - thisDrawable.Y1))
                    thisDrawable.X2 = thisDrawable.X1 + Z
                    thisDrawable.Y2 = thisDrawable.Y1 + Z
                Else
                    thisDrawable.X2 = eX
                    thisDrawable.Y2 = eY
                End If

            Case GrabHandle.DragModeHandle.D
                If isShift Then
                    Dim Z = Math.Min((eY - thisDrawable.Y1), (thisDrawable.X2 - eX))
                    eX = thisDrawable.X2 - Z

                    If eX < (thisDrawable.X2 - 10) Then
                        thisDrawable.X1 = eX
                    Else
                        thisDrawable.X1 = thisDrawable.X2 - 10
                    End If
                    thisDrawable.Y2 = thisDrawable.Y1 + Z
                Else
                    If eX < (thisDrawable.X2 - 10) Then
                        thisDrawable.X1 = eX
                    Else
                        thisDrawable.X1 = thisDrawable.X2 - 10
                    End If
                    thisDrawable.Y2 = eY
                End If

            Case GrabHandle.DragModeHandle.AB
                If isShift Then
                    If eY < (thisDrawable.Y2 - 10) Then
                        thisDrawable.Y1 = eY
                    Else
                        thisDrawable.Y1 = thisDrawable.Y2 - 10
                    End If
                    ' With Shift the width is set from the clamped height, so the edge being
                    ' dragged also drives the size of the other axis.
                    Dim Z = thisDrawable.Y2 - thisDrawable.Y1
                    thisDrawable.X2 = thisDrawable.X1 + Z
                Else
                    If eY < (thisDrawable.Y2 - 10) Then
                        thisDrawable.Y1 = eY
                    Else
                        thisDrawable.Y1 = thisDrawable.Y2 - 10
                    End If
                End If

            Case GrabHandle.DragModeHandle.CD
                If isShift Then
                    Dim Z = eY - thisDrawable.Y1
                    thisDrawable.Y2 = eY
                    thisDrawable.X2 = thisDrawable.X1 + Z
                Else
                    thisDrawable.Y2 = eY
                End If

            Case GrabHandle.DragModeHandle.BC
                If isShift Then
                    Dim Z = eX - thisDrawable.X1
                    thisDrawable.X2 = eX
                    thisDrawable.Y2 = thisDrawable.Y1 + Z
                Else
                    thisDrawable.X2 = eX
                End If

            Case GrabHandle.DragModeHandle.DA
                If isShift Then
                    If eX < (thisDrawable.X2 - 10) Then
                        thisDrawable.X1 = eX
                    Else
                        thisDrawable.X1 = thisDrawable.X2 - 10
                    End If
                    Dim Z = thisDrawable.X2 - thisDrawable.X1
                    thisDrawable.Y2 = thisDrawable.Y1 + Z
                Else
                    If eX < (thisDrawable.X2 - 10) Then
                        thisDrawable.X1 = eX
                    Else
                        thisDrawable.X1 = thisDrawable.X2 - 10
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' The end opposite the one being dragged stays fixed, and for a line still being drawn the
    ''' fixed end is X1/Y1. The moving end keeps the cursor's distance from it and is placed at 0,
    ''' 45 or 90 degrees toward the cursor. For example, fixed (0,0) and cursor (10,3) give an angle
    ''' of about 16.7 degrees, which snaps to 0, so the end goes to (10.44,0).
    ''' </summary>
    Private Sub ResizeLineAt45Degrees(ByVal line As DrawableLine, ByVal x As Integer, ByVal y As Integer)
        Dim StaticPoint As Point
        Dim IsPointOne As Boolean = False

        If line.SelectedGrabHandle IsNot Nothing OrElse (_NewDrawable IsNot Nothing And TypeOf _NewDrawable Is DrawableLine) Then
            If line.SelectedGrabHandle Is Nothing Then
                ' by implication _NewDrawable Is DrawableLine
                StaticPoint = New Point(CInt(line.X1), CInt(line.Y1))
                IsPointOne = False
            ElseIf line.SelectedGrabHandle.DragMode = GrabHandle.DragModeHandle.A Then
                StaticPoint = New Point(CInt(line.X2), CInt(line.Y2))
                IsPointOne = True
            ElseIf line.SelectedGrabHandle.DragMode = GrabHandle.DragModeHandle.C Then
                StaticPoint = New Point(CInt(line.X1), CInt(line.Y1))
                IsPointOne = False
            End If

            ' find right angle of two points in line
            Dim xSign As Double = 1
            Dim ySign As Double = 1
            Dim vX As Double = StaticPoint.X - x
            Dim vY As Double = StaticPoint.Y - y
            ' Atan gives an angle between -90 and 90 degrees and drops the quadrant; xSign and
            ' ySign restore it by sending the moving end toward the cursor's side of the fixed
            ' point.
            Dim angle = Math.Atan(vY / vX) * 180 / Math.PI
            Dim length = Math.Sqrt(vX * vX + vY * vY)
            Dim rightAngle As Double = 0.0
            If vX > 0 Then xSign = -1
            If vY > 0 Then ySign = -1

            ' find the closest mulltiple of 45 degrees
            Dim best = Math.Abs(0 - angle)
            ' Candidates are tried as 0, -45, 90 (up or down), 45 with a strict less-than, so a tie
            ' keeps the earlier one. For example, exactly 22.5 degrees stays at 0.
            If Math.Abs(-45 - angle) < best Then
                best = Math.Abs(-45 - angle)
                rightAngle = -45
            End If
            If Math.Abs(90 - Math.Abs(angle)) < best Then
                best = Math.Abs(90 - Math.Abs(angle))
                rightAngle = 90
            End If
            If Math.Abs(45 - angle) < best Then
                best = Math.Abs(45 - angle)
                rightAngle = 45
            End If

            ' set second point at proper angle
            If rightAngle = 0 Then
                If IsPointOne Then
                    line.Y1 = StaticPoint.Y
                    line.X1 = CSng(StaticPoint.X + length * xSign)
                Else
                    line.Y2 = StaticPoint.Y
                    line.X2 = CSng(StaticPoint.X + length * xSign)
                End If
            ElseIf rightAngle = 90 Then
                If IsPointOne Then
                    line.X1 = StaticPoint.X
                    line.Y1 = CSng(StaticPoint.Y + length * ySign)
                Else
                    line.X2 = StaticPoint.X
                    line.Y2 = CSng(StaticPoint.Y + length * ySign)
                End If
            Else
                ' Each axis gets length times sin 45, so the snapped diagonal keeps the original
                ' length; for example, a length of 10 puts the end about 7.07 units along each
                ' axis.
                Dim diagonalOffset = length * Math.Sin(45 * Math.PI / 180)
                If IsPointOne Then
                    line.X1 = CSng(StaticPoint.X + diagonalOffset * xSign)
                    line.Y1 = CSng(StaticPoint.Y + diagonalOffset * ySign)
                Else
                    line.X2 = CSng(StaticPoint.X + diagonalOffset * xSign)
                    line.Y2 = CSng(StaticPoint.Y + diagonalOffset * ySign)
                End If
            End If
        End If

    End Sub

    Private Sub Canvas_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim X As Integer = Map(e.X)
        Dim Y As Integer = Map(e.Y)
        ' A finished move or resize adds exactly one history entry and clears the drag flag,
        ' instead of one entry per mouse move.
        If _SelectedDrawable.Count > 0 Then
            If _SelectedDrawable.WasDragged Then
                _SelectedDrawable.WasDragged = False
                AppendHistory()
                Exit Sub
            End If
        Else
            ' A lasso is completed only when nothing is selected at release; the final rectangle
            ' is rebuilt from the press point and normalized, like the live lasso.
            If LassoInProgress Then
                Dim Selector = New Rectangle(_MouseDownStartPosition.X, _MouseDownStartPosition.Y, X - _MouseDownStartPosition.X, Y - _MouseDownStartPosition.Y)
                Selector = Utility.NormalizeRectangle(Selector)
                SelectAll(Selector)
                LassoInProgress = False
                RefreshCanvas()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the top drawable of the selection is edited, and only when it is text. The drawable
    ''' leaves the Drawing while the editor covers it and becomes _NewDrawable, so EndDrawing adds
    ''' it back through CompleteTextEditing.
    ''' </summary>
    Private Sub Canvas_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If _SelectedDrawable.Count > 0 Then
            Dim EditingText As Boolean = False
            Dim doubleClickDrawable As Drawable = _SelectedDrawable.Top
            If TypeOf (doubleClickDrawable) Is DrawableText Then
                EditingText = True
                ' The original text is kept in Tag so that Escape can restore it.
                TextEditor.Tag = CType(doubleClickDrawable, DrawableText).Text
                TextEditor.Text = CType(doubleClickDrawable, DrawableText).Text
                Dim sourceFont As System.Drawing.Font = CType(doubleClickDrawable, DrawableText).Font
                ' The font is divided by PageScale for on-screen editing; CompleteTextEditing
                ' multiplies it back when storing.
                TextEditor.Font = _
                    New System.Drawing.Font(sourceFont.FontFamily, sourceFont.Size / PageScale, sourceFont.Style)
            End If

            If EditingText Then
                TextEditor.ForeColor = doubleClickDrawable.ForeColor
                Dim c As New Point(CInt(doubleClickDrawable.X1 / PageScale), CInt(doubleClickDrawable.Y1 / PageScale))
                Dim EditorPoint As Point = Me.CanvasToWindowPoint(c)
                MoveTextEditor(EditorPoint.X, EditorPoint.Y)
                SizeTextEditor()

                Drawing.Remove(doubleClickDrawable)
                RefreshCanvas()
                TextEditor.WordWrap = CType(doubleClickDrawable, DrawableText).WordWrap
                TextEditor.Visible = True
                TextEditor.Focus()
                _NewDrawable = doubleClickDrawable
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs only while a new drawable is being dragged. Shift snaps lines to 45 degrees and squares
    ''' other shapes around the press point through MapToProportional; otherwise the second corner
    ''' simply follows the cursor.
    ''' </summary>
    Private Sub NewDrawable_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim X As Integer = Map(e.X)
        Dim Y As Integer = Map(e.Y)

        If GetAsyncKeyState(KeyboardCode.VK_SHIFT) Then
            If TypeOf _NewDrawable Is DrawableLine Then
                ResizeLineAt45Degrees(_NewDrawable, X, Y)
            Else
                Dim Proportional As Point = MapToProportional(_MouseDownStartPosition.X, _MouseDownStartPosition.Y, X, Y)
                X = Proportional.X
                Y = Proportional.Y
                _NewDrawable.NewPoint(X, Y)
            End If
        Else
            _NewDrawable.NewPoint(X, Y)
        End If
        RefreshCanvas()
    End Sub

    Private Sub NewDrawable_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        EndDrawing()
    End Sub

    Private Sub TextEditor_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextEditor.KeyPress
        If Not _NewDrawable Is Nothing AndAlso TypeOf (_NewDrawable) Is DrawableText Then
            Dim Refresh As Boolean = False
            Dim iChar As Integer = Asc(e.KeyChar)
            ' Character 27 is Escape: the text from before editing is restored, and the drawable
            ' is kept only when there was such text, so Escape on new text discards it while
            ' Escape on an existing text keeps the original.
            If iChar = 27 Then
                TextEditor.Text = CStr(TextEditor.Tag)
                EndDrawing(TextEditor.Tag <> "")
            Else
                ' KeyPress fires before the character is inserted, so it is passed in explicitly
                ' to size the box for the coming text.
                SizeTextEditor(e.KeyChar)
            End If

            If Refresh Then
                RefreshCanvas()
            End If
        End If
    End Sub
#End Region

#Region "TextEntry Methods"
    ''' <summary>
    ''' Appended when measuring so the editor always has room for the next typed character.
    ''' </summary>
    Private TextEditorEndFill As String = "O"
    Private _MouseDownStartPosition As Point = Nothing
    ''' <summary>
    ''' Set by the host when a dialog closes over the canvas; Canvas_MouseMove clears it and ignores
    ''' that one move.
    ''' </summary>
    Public IsDialogOverCanvas As Boolean = False

    Private Sub BeginTextEditing(ByVal X As Integer, ByVal Y As Integer)
        TextEditor.BorderStyle = BorderStyle.None
        TextEditor.BackColor = _BackColor
        TextEditor.Font = _CurrentFont
        ' Dividing by PageScale and multiplying back in CompleteTextEditing makes the stored size
        ' round-trip; for example, 12 points at PageScale 2 shows as 6 and is stored as 12.
        TextEditor.Font = New System.Drawing.Font(_CurrentFont.FontFamily, _CurrentFont.Size / PageScale, _CurrentFont.Style)
        TextEditor.ForeColor = _CurrentFontColor
        TextEditor.Tag = ""
        TextEditor.Text = ""

        Select Case _ToolMode
            Case ToolModeOptions.Text
                _NewDrawable = New DrawableText(DrawableText.TextContentType.Fixed, "", _CurrentFontColor, X, Y, X, Y)
                CType(_NewDrawable, DrawableText).Font = Me._CurrentFont
                CType(_NewDrawable, DrawableText).FontColor = _CurrentFontColor
        End Select

        ' The drawing coordinates are divided by PageScale before conversion to a window position,
        ' so the editor appears where the text will be drawn.
        Dim where As Point = Me.CanvasToWindowPoint(New Point(Convert.ToDouble(X) / PageScale, Convert.ToDouble(Y) / PageScale))
        MoveTextEditor(where.X, where.Y)
        SizeTextEditor()
        TextEditor.Visible = True
        TextEditor.Focus()
    End Sub

    Private Sub MoveTextEditor(ByVal X As Integer, ByVal Y As Integer)
        TextEditor.Left = X + 1
        TextEditor.Top = Y + 1
        TextEditor.Focus()
    End Sub

    ''' <summary>
    ''' The sizer control measures the text, and the width is capped so the box stays at least 10
    ''' pixels inside the canvas's right edge. Lines are counted by carriage returns, and one spare
    ''' line is added. For example, a sizer 40 pixels high with two lines gives 20 per line and an
    ''' editor 60 pixels high.
    ''' </summary>
    Private Function SizeTextEditor(Optional ByVal EndChar As String = "", Optional ByVal UseEndFill As Boolean = True) As Size
        Dim NewSize As New Size(0, 0)
        Dim Txt As String = TextEditor.Text & EndChar & IIf(UseEndFill, TextEditorEndFill, "")
        TextEditorSizer.Text = Txt
        TextEditorSizer.Font = TextEditor.Font
        NewSize.Width = TextEditorSizer.Width
        NewSize.Width = Math.Min(NewSize.Width, Canvas.Width - TextEditor.Left - 10)
        Dim LineCount As Integer
        Dim startat As Integer = InStr(1, Txt, vbCr)
        LineCount = 1
        While startat > 0
            LineCount += 1
            startat = InStr(startat + 1, Txt, vbCr)
        End While
        Dim SingleLineHeight As Integer = CInt(TextEditorSizer.Height / LineCount)
        NewSize.Height = SingleLineHeight * (LineCount + 1)
        TextEditor.Size = NewSize
        Return (NewSize)
    End Function

    ''' <summary>
    ''' With KeepDrawable the drawable takes the editor's text, its font scaled back up by PageScale
    ''' and the current font color, and is placed at the editor's spot in drawing coordinates with
    ''' the measured size; the end filler is left out of the final size. The editor is cleared and
    ''' hidden in either case.
    ''' </summary>
    Private Sub CompleteTextEditing(Optional ByVal KeepDrawable As Boolean = True)
        If KeepDrawable Then
            If TypeOf (_NewDrawable) Is DrawableText Then
                CType(_NewDrawable, DrawableText).Text = TextEditor.Text
                CType(_NewDrawable, DrawableText).Font = New System.Drawing.Font(TextEditor.Font.FontFamily, TextEditor.Font.Size * PageScale, TextEditor.Font.Style)
                CType(_NewDrawable, DrawableText).FontColor = CurrentFontColor
            End If

            With _NewDrawable
                Dim tb As Size = SizeTextEditor(, False)     'fetch final size
                ' The editor position is converted to canvas coordinates and multiplied by
                ' PageScale to undo the division used when the editor was placed.
                Dim Textorigin As Point = Me.WindowToCanvasPoint(New Point(TextEditor.Location.X, TextEditor.Location.Y))
                Textorigin.X = CInt(Textorigin.X * PageScale)
                Textorigin.Y = CInt(Textorigin.Y * PageScale)
                .X1 = Textorigin.X
                .Y1 = Textorigin.Y
                .X2 = .X1 + ((tb.Width))
                .Y2 = .Y1 + ((tb.Height))
            End With

            Drawing.Add(_NewDrawable)
            RefreshCanvas()
        End If
        TextEditor.Text = ""
        TextEditor.Visible = False
    End Sub

    Private Sub CancelTextEditor()
        CompleteTextEditing(False)
    End Sub
#End Region

#Region "Undo and Redo History Methods"
    Private _MaxHistoryMemory As Integer = 10
    Private _HistoryMemoryElasticity As Integer = 2

    ' Drawing History is append by
    '   1.  Drawing changes
    '   2.  Property changes
    Public Sub ForceAppendHistory()
        AppendHistory()
    End Sub
    Private Sub AppendHistory()
        If _SelectedDrawable.Count > 0 Then
            ' Clearing the flag here stops Canvas_MouseUp from appending the same drag a second
            ' time.
            _SelectedDrawable.WasDragged = False '  In order to prevent append history more than once
        End If
        If _DrawableHistoryPosition < _DrawableHistory.Count Then
            ' Appending after one or more undos drops the redo entries beyond the current
            ' position, so the new state starts a fresh branch.
            _DrawableHistory.RemoveRange(_DrawableHistoryPosition, _DrawableHistory.Count - _DrawableHistoryPosition)
        End If

        If Not Drawing Is Nothing Then
            ' The list is trimmed only once it reaches 12 entries (10 plus 2), and then down to 11
            ' before the append. Once full, each append removes the oldest entry and adds one, so
            ' the list stays at 12.
            If _DrawableHistory.Count >= (_MaxHistoryMemory + _HistoryMemoryElasticity) Then
                _DrawableHistory.RemoveRange(0, _DrawableHistory.Count - _MaxHistoryMemory - 1)
            End If
            _DrawableHistory.Add(Drawing.Serialize())
            _DrawableHistoryPosition = _DrawableHistory.Count
            RaiseEvent HistoryChanged(AllowUndo, AllowRedo)

        End If
    End Sub

    Private Enum HistoryDirectionOption
        Undo
        Redo
    End Enum

    Public Sub Undo()
        GoHistory(HistoryDirectionOption.Undo)
    End Sub

    Public Sub Redo()
        GoHistory(HistoryDirectionOption.Redo)
    End Sub

    Private Sub GoHistory(Optional ByVal Direction As HistoryDirectionOption = HistoryDirectionOption.Undo)
        If Direction = HistoryDirectionOption.Undo Then
            If _DrawableHistory.Count > 0 AndAlso _DrawableHistoryPosition > 1 Then
                _DrawableHistoryPosition -= 1
                ' The position is decremented first and the entry before it is loaded. For
                ' example, with three entries at position 3, undo moves to 2 and loads the second
                ' entry.
                Drawing = DrawablePicture.Deserialize(CType(_DrawableHistory.Item(_DrawableHistoryPosition - 1), String))
                RefreshCanvas()
                RaiseEvent HistoryChanged(AllowUndo, AllowRedo)
            End If
        ElseIf Direction = HistoryDirectionOption.Redo Then
            If _DrawableHistory.Count > _DrawableHistoryPosition Then
                _DrawableHistoryPosition += 1
                Drawing = DrawablePicture.Deserialize(CType(_DrawableHistory.Item(_DrawableHistoryPosition - 1), String))
                RefreshCanvas()
                RaiseEvent HistoryChanged(AllowUndo, AllowRedo)
            End If
        End If
        ' Runs after either direction, even when nothing moved, so a Drawing must be loaded; the
        ' deserialized picture is put back into edit mode and its selection state is resynced.
        Drawing.EditMode = True
        Drawing.SyncSelected()  'Resets the L.A.S.S.O. tool
    End Sub

    ''' <summary>
    ''' Afterwards both AllowUndo and AllowRedo are False until the next append.
    ''' </summary>
    Public Sub KillHistory()
        _DrawableHistory = New ArrayList
        _DrawableHistoryPosition = 0
        RaiseEvent HistoryChanged(AllowUndo, AllowRedo)
    End Sub
#End Region

#Region "Report Drawable Properties Method"
    'This may be overrode or deleted
    Public Sub DisplayDrawableProperties(ByVal Selected As Drawable)
    End Sub
#End Region

#Region "Custom Solution Group Editing"
    Public ReadOnly Property Rotation() As Decimal
        Get
            ' The value comes from whichever handler answers GetRotation, and it stays zero when
            ' no handler sets it.
            Dim rot As Decimal = Nothing
            RaiseEvent GetRotation(rot)
            Return rot
        End Get
    End Property
#End Region

#Region "Report Clean Up Code"
    ''' <summary>
    ''' A general fix method for reports.  Even when the user saves as OFFER
    '''   the back end stores the report as FINAL.  Changing a drawable to
    '''   contain text from a file is a special use and we do not want it to survive
    '''   a save. The easiest way around it is to clean up the reports on load or upon save.
    ''' </summary>
    ''' <returns>If this returns a result it performed a conversion to a file based content into a fixed content
    '''   You do not need to save the drawing if these conversions did not take place.
    '''   This means we save less often and save a few seconds on each report load
    '''   or save unless we actually perform a conversion.</returns>
    Public Function FromFileContentToFixed() As Boolean
        ' Every text, image and barcode drawable whose content type name contains FROMFILE, in any
        ' case, is turned into fixed content with placeholder text, no image or a placeholder
        ' code. The result tells whether anything changed, and the canvas is repainted either way.
        Dim FoundConversion As Boolean = False
        For Each d In Drawing.Drawables
            If TypeOf d Is DrawableText Then
                Dim tx As DrawableText = CType(d, DrawableText)
                If tx.ContentType.ToString.ToUpper.Contains("FROMFILE") Then
                    tx.ContentType = DrawableText.TextContentType.Fixed
                    tx.Text = "Fixed"
                    FoundConversion = True
                End If
            ElseIf TypeOf d Is DrawableImage Then
                Dim img As DrawableImage = CType(d, DrawableImage)
                If img.ContentType.ToString.ToUpper.Contains("FROMFILE") Then
                    img.ContentType = DrawableImage.ImageContentType.Fixed
                    img.Image = Nothing
                    FoundConversion = True
                End If
            ElseIf TypeOf d Is DrawableBarcode Then
                Dim bc As DrawableBarcode = CType(d, DrawableBarcode)
                If bc.ContentType.ToString.ToUpper.Contains("FROMFILE") Then
                    bc.ContentType = DrawableBarcode.BarCodeContentType.Fixed
                    bc.Code = "ABC 123456789"
                    FoundConversion = True
                End If
            End If
        Next
        RefreshCanvas()
        Return FoundConversion
    End Function
#End Region

    ''' <summary>
    ''' Drawables are chosen by their IsSelected flag across the whole Drawing, with barcodes using
    ''' their own rotation field. A result above 359 is reset to 0 instead of wrapping; for example,
    ''' 350 plus 15 gives 0, not 5. No history entry is appended here.
    ''' </summary>
    Private Sub mnu_rtClock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_rtClock.Click
        Dim foundRot As Single = 0
        For Each d As Drawable In Drawing.Drawables
            If d.IsSelected Then
                If TypeOf d Is DrawableBarcode Then
                    foundRot = d.BarcodeRotation + CSng(Rotation)
                    If foundRot > 359 Then foundRot = 0
                    d.BarcodeRotation = foundRot
                Else
                    foundRot = d.Rotation + CSng(Rotation)
                    If foundRot > 359 Then foundRot = 0
                    d.Rotation = foundRot
                End If
            End If
        Next
        RefreshCanvas()
    End Sub

    ''' <summary>
    ''' A result below zero wraps by adding 360; for example, 10 minus 15 gives 355. As with the
    ''' clockwise command, no history entry is appended.
    ''' </summary>
    Private Sub mnu_rtAntiClock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_rtAntiClock.Click
        Dim foundRot As Single = 0
        For Each d As Drawable In Drawing.Drawables
            If d.IsSelected Then
                If TypeOf d Is DrawableBarcode Then
                    foundRot = d.BarcodeRotation - CSng(Rotation)
                    If foundRot < 0 Then foundRot += 360
                    d.BarcodeRotation = foundRot
                Else
                    foundRot = d.Rotation - CSng(Rotation)
                    If foundRot < 0 Then foundRot += 360
                    d.Rotation = foundRot
                End If
            End If
        Next
        RefreshCanvas()
    End Sub


    ''' <summary>
    ''' Barcodes reset their own rotation field and all other selected drawables reset Rotation,
    ''' both to 0.
    ''' </summary>
    Private Sub mnu_rtReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_rtReset.Click
        For Each d As Drawable In Drawing.Drawables
            If d.IsSelected Then
                If TypeOf d Is DrawableBarcode Then
                    d.BarcodeRotation = 0
                Else
                    d.Rotation = 0
                End If
            End If
        Next
        RefreshCanvas()
    End Sub
End Class
