' Hosts a scrollable, zoomable page canvas for a DrawablePicture and prints, previews or saves
' that drawing as an image. Page size and margins live on the Drawing in inches. The page scale
' divides the screen DPI to size the backdrop panel, while margin and grid lines are precomputed
' in unscaled page pixels and the paint handler shrinks them with a 1/scale transform. Changes to
' scale, orientation or page size pass through SetPageSize, which resizes the backdrop, rebuilds
' margins and grids, resets scrollbars and rulers, and repaints. The print, setup, save and drop
' methods dereference Drawing directly, so it must be assigned before they run.
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Windows.Forms.Form
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
<CLSCompliant(True)>
Partial Public Class ReportBase

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "Class structures"
    ''' <summary>
    ''' Holds a line segment by its endpoints. Margin and grid lines are stored this way in page
    ''' pixels at DefaultDpiX, before the paint-time scale transform is applied.
    ''' </summary>
    Private Class Line
        Public X1 As Integer
        Public Y1 As Integer
        Public X2 As Integer
        Public Y2 As Integer
        Public Sub New(ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer)
            Me.X1 = X1
            Me.Y1 = Y1
            Me.X2 = X2
            Me.Y2 = Y2
        End Sub
    End Class
#End Region

    ''' <summary>
    ''' Raised from the Drawing setter on every assignment, including an assignment of Nothing.
    ''' </summary>
    Public Delegate Sub DrawingChangedEventHandler()
    Public Event DrawingChanged As DrawingChangedEventHandler

    ''' <summary>
    ''' Raised by the PageSize and IsLandscape setters after relayout. The inch values come from the
    ''' Drawing and the pixel values are the backdrop panel's size, which includes the surface
    ''' margin on both sides.
    ''' </summary>
    Public Delegate Sub PageSizedChangedEventHandler(ByVal WidthInches As Single, ByVal HeightInches As Single, ByVal WidthPixels As Integer, ByVal HeightPixels As Integer, ByVal IsLandscape As Boolean)
    Public Event PageSizedChanged As PageSizedChangedEventHandler

    ''' <summary>
    ''' Raised by PageScaleFactor only when the clamped scale actually differs from the previous
    ''' one.
    ''' </summary>
    Public Delegate Sub PageScaleChangedEventHandler(ByVal NewPageScale As Single, ByVal OldPageScale As Single)
    Public Event PageScaleChanged As PageScaleChangedEventHandler

    ''' <summary>
    ''' Raised by ShowRulers only when the flag changes.
    ''' </summary>
    Public Delegate Sub RulersChangedEventHandler(ByVal ShowingRulers As Boolean)
    Public Event RulersChanged As RulersChangedEventHandler

    ''' <summary>
    ''' Carries the coordinate readout that pbCanvas_MouseMove builds on each mouse move.
    ''' </summary>
    Public Delegate Sub NewStatusEventHandler(ByVal Message As String)
    Public Event NewStatus As NewStatusEventHandler

    Public Delegate Sub OnPopulateEventHandler(ByVal sender As ReportBase)
    Public Event OnPopulate As OnPopulateEventHandler

    Private _IsPopulated As Boolean = False

    Public ReadOnly Property IsPopulated() As Boolean
        Get
            Return _IsPopulated
        End Get
    End Property


    ''' <summary>
    ''' Thickness in pixels that a visible ruler gets across its narrow dimension.
    ''' </summary>
    Private _ShowRulers As Boolean = True
    Private _RulerDepth As Integer = 20
    Public Property ShowRulers() As Boolean
        Get
            Return _ShowRulers
        End Get
        Set(ByVal Value As Boolean)
            ' A hidden ruler is shrunk to 1x1 rather than made invisible. A shown ruler gets
            ' _RulerDepth (20) as its height when horizontal or its width when vertical.
            If _ShowRulers <> Value Then
                _ShowRulers = Value
                If _ShowRulers Then
                    RulerH.Size = New Size(1, _RulerDepth)
                    RulerV.Size = New Size(_RulerDepth, 1)
                Else
                    RulerH.Size = New Size(1, 1)
                    RulerV.Size = New Size(1, 1)
                End If
                RaiseEvent RulersChanged(_ShowRulers)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Records which fitting rule SetScale reapplies on resize: Custom keeps the current scale,
    ''' ScreenWidth fits the page width, and Window fits the whole page.
    ''' </summary>
    Public Enum ScaleModeOptions
        Custom
        ScreenWidth
        Window
    End Enum
    Public ScaleMode As ScaleModeOptions = ScaleModeOptions.Custom
    ''' <summary>
    ''' Page pixels per screen pixel. Map multiplies by it and DrawCanvas divides by it, so 2.0
    ''' shows the page at half size and 0.5 at double size.
    ''' </summary>
    Private _PageScale As Single = 1.0!
    Public ReadOnly Property PageScale() As Single
        Get
            Return _PageScale
        End Get
    End Property
    ''' <summary>
    ''' Lower clamp on the scale. 1/6 gives at most a sixfold zoom in; MaxScaleFactor of 6 gives at
    ''' most a sixfold zoom out.
    ''' </summary>
    Private Const MinScaleFactor As Single = (1 / 6.0!)
    Private Const MaxScaleFactor As Single = 6.0!
    ''' <summary>
    ''' Every scale change goes through this setter. The value is clamped, and only a real change
    ''' pushes the scale to Drawing, recomputes DPI, rebuilds the canvas and raises
    ''' PageScaleChanged. Because of this, reapplying the same scale does nothing.
    ''' </summary>
    Private Property PageScaleFactor() As Single
        Get
            Return _PageScale
        End Get
        Set(ByVal Value As Single)
            Dim OldScale As Single = _PageScale
            ' Clamp example: a requested 10 becomes 6, and a requested 0.1 becomes about 0.1667.
            _PageScale = Math.Min(Math.Max(Value, MinScaleFactor), MaxScaleFactor)
            If _PageScale <> OldScale Then
                If Not Drawing Is Nothing Then
                    Drawing.DrawingScale = _PageScale
                End If
                DetermineRelativeDpi()
                InitDrawing()
                RaiseEvent PageScaleChanged(_PageScale, OldScale)

            End If
        End Set
    End Property


    ''' <summary>
    ''' Reads width and height in inches from the Drawing, or 0x0 when no Drawing is set. The setter
    ''' does not store Value; it relays out from the Drawing's current page settings, so callers
    ''' update the Drawing first.
    ''' </summary>
    Public Property PageSize() As SizeF
        Get
            Dim szPageSize As New SizeF(0.0, 0.0)
            If Not Drawing Is Nothing Then
                szPageSize = New SizeF(Drawing.PageSettings_Width, Drawing.PageSettings_Height)
            End If
            Return szPageSize
        End Get

        Set(ByVal Value As SizeF)
            SetPageSize()
            RaiseEvent PageSizedChanged(PageSize.Width, PageSize.Height, pnlCanvasBackdrop.Width, pnlCanvasBackdrop.Height, IsLandscape)

        End Set
    End Property
    ''' <summary>
    ''' Converts the page to screen pixels at the current scale. Example: 8.5 in at DpiX 48 (scale
    ''' 2) gives 408. Width and height are not swapped for landscape here.
    ''' </summary>
    Public ReadOnly Property PageSizeScreenPixels() As Size
        Get
            Return New Size(PageSize.Width * DpiX, PageSize.Height * DpiY)
        End Get
    End Property
    ''' <summary>
    ''' Gives the page size in unscaled device pixels. Example: 8.5 x 11 in at 96 DPI gives 816 x
    ''' 1056. Margin, grid and bitmap sizing use this size, swapping the two values themselves when
    ''' the page is landscape.
    ''' </summary>
    Public ReadOnly Property PageSizeActualPixels() As Size
        Get
            Return New Size(CInt(PageSize.Width * DefaultDpiX), CInt(PageSize.Height * DefaultDpiY))
        End Get
    End Property

    Private _ShowGridlines As Boolean = True
    Private _GridsBrush As New SolidBrush(Color.LightGray)
    Private _GridsPen As New Pen(_GridsBrush, 1.0!)
    ''' <summary>
    ''' Spacing between grid lines in inches. The default 0.125 places eight lines per inch.
    ''' SetMarginsAndGrids multiplies it by DefaultDpiX, and DrawCanvas uses its reciprocal to
    ''' darken whole-inch lines.
    ''' </summary>
    Private _GridLineInterval As Single = 0.125
    ''' <summary>
    ''' Despite its name, this list holds lines of constant X that run top to bottom between the
    ''' margins. _GridLinesVertical holds the lines of constant Y.
    ''' </summary>
    Private _GridLinesHorizontal As New List(Of Line)
    Private _GridLinesVertical As New List(Of Line)
    Public Property ShowGridlines() As Boolean
        Get
            Return _ShowGridlines
        End Get
        Set(ByVal Value As Boolean)
            If _ShowGridlines <> Value Then
                _ShowGridlines = Value
                pbCanvas.Invalidate()
            End If
        End Set
    End Property
    ' This is expected to be pixels but differs from everything else.
    ' You not only don't get them in pixels, but you don't even see them
    '  in inches.  You get them in a percent of pages width, or a percent
    '  of a pages length.
    Public Property GridLineInterval(Optional ByVal Scale As Single = 1.0!) As Integer
        Get
            ' With the default 0.125 and Scale 1, CInt returns 0. The getter is only meaningful
            ' with a Scale large enough to turn the fraction into whole units.
            Return CInt(_GridLineInterval * Scale)
        End Get
        Set(ByVal Value As Integer)
            ' Stores Value divided by Scale, so setting 1 with Scale 8 stores 0.125. The grid is
            ' rebuilt only when a Drawing exists, and the canvas repaints only when gridlines are
            ' shown.
            _GridLineInterval = Value / Scale
            If Drawing IsNot Nothing Then SetMarginsAndGrids()
            If _ShowGridlines Then pbCanvas.Invalidate()
        End Set
    End Property
    Private _ShowMargins As Boolean = False
    ''' <summary>
    ''' Holds the four margin lines (top, bottom, left, right) that SetMarginsAndGrids rebuilds and
    ''' DrawCanvas paints with the hatched pen when ShowMargins is on.
    ''' </summary>
    Private _Margins As New ArrayList
    Private _MarginsBrush As New HatchBrush(System.Drawing.Drawing2D.HatchStyle.OutlinedDiamond, Color.Gray, Color.White)
    Private _MarginsPen As New Pen(_MarginsBrush, 1.0!)
    Public Property ShowMargins() As Boolean
        Get
            Return _ShowMargins
        End Get
        Set(ByVal Value As Boolean)
            If _ShowMargins <> Value Then
                _ShowMargins = Value
                pbCanvas.Invalidate()
            End If
        End Set
    End Property
    ''' <summary>
    ''' The parameter shadows the DpiX field, so callers choose the resolution. Example: a 0.25 in
    ''' margin at 96 gives 24 pixels. The setter divides back to inches. All four margin properties
    ''' require a Drawing.
    ''' </summary>
    Public Overloads Property LeftMarginPixels(ByVal DpiX As Single) As Double
        Get
            Return Drawing.PageSettings_MarginLeft * DpiX
        End Get
        Set(ByVal Value As Double)
            Drawing.PageSettings_MarginLeft = Value / DpiX
        End Set
    End Property
    Public Overloads Property RightMarginPixels(ByVal DpiX As Single) As Double
        Get
            Return Drawing.PageSettings_MarginRight * DpiX
        End Get
        Set(ByVal Value As Double)
            Drawing.PageSettings_MarginRight = Value / DpiX
        End Set
    End Property
    Public Overloads Property TopMarginPixels(ByVal DpiX As Single) As Double
        Get
            Return Drawing.PageSettings_MarginTop * DpiX
        End Get
        Set(ByVal Value As Double)
            Drawing.PageSettings_MarginTop = Value / DpiX
        End Set
    End Property
    Public Overloads Property BottomMarginPixels(ByVal DpiX As Single) As Double
        Get
            Return Drawing.PageSettings_MarginBottom * DpiX
        End Get
        Set(ByVal Value As Double)
            Drawing.PageSettings_MarginBottom = Value / DpiX
        End Set
    End Property
    ''' <summary>
    ''' Reports False when no Drawing is assigned. The setter ignores the value in that case, but it
    ''' still relays out and raises PageSizedChanged.
    ''' </summary>
    Public Property IsLandscape() As Boolean
        Get
            Dim bReturn As Boolean = False
            If Not Drawing Is Nothing Then
                bReturn = Drawing.PageSettings_Landscape
            End If
            Return bReturn
        End Get
        Set(ByVal Value As Boolean)
            If Drawing Is Nothing = False Then
                Drawing.PageSettings_Landscape = Value
            End If
            SetPageSize()
            RaiseEvent PageSizedChanged(PageSize.Width, PageSize.Height, pnlCanvasBackdrop.Width, pnlCanvasBackdrop.Height, IsLandscape)

        End Set
    End Property
    ''' <summary>
    ''' Padding in screen pixels around the page inside the backdrop panel. It is added twice to
    ''' each backdrop dimension and subtracted twice from the available area in the fit-to-screen
    ''' calculations.
    ''' </summary>
    Private _DrawSurfaceMarginWidth As Integer = 5

    Public Property DrawSurfaceMarginWidth() As Integer
        Get
            Return _DrawSurfaceMarginWidth
        End Get
        Set(ByVal Value As Integer)
            Dim OldMargin As Integer = _DrawSurfaceMarginWidth
            _DrawSurfaceMarginWidth = Value
            ' Relayout happens only on a real change. Assigning the current value, as InitCanvas
            ' does, therefore leaves the layout alone.
            If OldMargin <> _DrawSurfaceMarginWidth Then
                SetPageSize()
            End If
        End Set
    End Property
    Private _DisplayGrid As Boolean
    Public Property DisplayGrid() As Boolean
        Get
            Return _DisplayGrid
        End Get
        Set(ByVal Value As Boolean)
            _DisplayGrid = Value
        End Set
    End Property
    ''' <summary>
    ''' Screen pixels per page inch at the current scale, that is DefaultDpi divided by _PageScale.
    ''' SetPageSize sizes the backdrop with it, and the mouse readout uses it to convert to inches.
    ''' </summary>
    Private DpiX As Integer = 96
    Private DpiY As Integer = 96
    ''' <summary>
    ''' Device resolution read from the form's Graphics in DetermineRelativeDpi. It converts inches
    ''' to unscaled page pixels for margins, grids, bitmaps and scale fitting.
    ''' </summary>
    Private _DefaultDpiX As Integer = 96
    Private _DefaultDpiY As Integer = 96
    Protected Property DefaultDpiX() As Integer
        Get
            Return _DefaultDpiX
        End Get
        Set(ByVal Value As Integer)
            _DefaultDpiX = Value
        End Set
    End Property
    Protected Property DefaultDpiY() As Integer
        Get
            Return _DefaultDpiY
        End Get
        Set(ByVal Value As Integer)
            _DefaultDpiY = Value
        End Set
    End Property
    Protected Enum MapDirectionOption
        ToCanvas
        FromCanvas
    End Enum

    Private _AllowImsPhotoDrop As Boolean = True
    ''' <summary>
    ''' Each assignment recomputes pbCanvas.AllowDrop through SetDragDrop, so the canvas accepts
    ''' drops while either flag is on.
    ''' </summary>
    Public Property AllowImsPhotoDrop() As Boolean
        Get
            Return _AllowImsPhotoDrop
        End Get
        Set(ByVal Value As Boolean)
            _AllowImsPhotoDrop = Value
            SetDragDrop()
        End Set
    End Property
    Private _AllowImageDrop As Boolean = True
    Public Property AllowImageDrop() As Boolean
        Get
            Return _AllowImageDrop
        End Get
        Set(ByVal Value As Boolean)
            _AllowImageDrop = Value
            SetDragDrop()
        End Set
    End Property
    ''' <summary>
    ''' Lasso state is left for derived code to set. DrawCanvas paints LassoRect with the
    ''' checkerboard pen in page pixel coordinates while LassoInProgress is True.
    ''' </summary>
    Protected LassoInProgress As Boolean = False
    Protected LassoRect As New Rectangle()
    Private _LassoBrush As New HatchBrush(System.Drawing.Drawing2D.HatchStyle.SmallCheckerBoard, Color.Black, Color.White)
    Private _LassoPen As New Pen(_LassoBrush, 2.0!)
    Private _Drawing As DrawablePicture
    Public Shadows Property Drawing() As DrawablePicture
        Get
            Return _Drawing
        End Get
        Set(ByVal Value As DrawablePicture)
            ' Pushes the current scale into a newly assigned drawing so it paints at the same zoom
            ' as the canvas. DrawingChanged is raised even when Nothing is assigned.
            _Drawing = Value
            If _Drawing Is Nothing = False Then
                Drawing.DrawingScale = _PageScale
                pbCanvas.Invalidate()
            End If
            RaiseEvent DrawingChanged()
        End Set
    End Property

    Private Sub ReportBase_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' DPI must be known before InitDrawing sizes the backdrop from DpiX.
        DetermineRelativeDpi()
        InitDrawing()
    End Sub
    ''' <summary>
    ''' Converts canvas pixels to page pixels by multiplying by the scale. Example: at scale 2, 100
    ''' becomes 200.
    ''' </summary>
    Protected Function Map(ByVal Loc As Integer) As Integer
        Return CInt(Loc * _PageScale)
    End Function
    Protected Function Map(ByVal Loc As Point) As Point
        Return New Point((Map(Loc.X)), Map(Loc.Y))
    End Function
    ''' <summary>
    ''' Adds the offsets of the canvas within the backdrop, the backdrop within the scroller, and
    ''' the scroller within the form. Because the backdrop's Left and Top go negative while
    ''' scrolled, the result follows the scroll position. WindowToCanvasPoint subtracts the same
    ''' three offsets.
    ''' </summary>
    Protected Function CanvasToWindowPoint(ByVal CanvasPoint As Point) As Point
        Dim CanvasToWindow As New Point(0, 0)
        CanvasToWindow.X = CanvasPoint.X + pbCanvas.Left + pnlCanvasBackdrop.Left + pnlCanvasScroller.Left
        CanvasToWindow.Y = CanvasPoint.Y + pbCanvas.Top + pnlCanvasBackdrop.Top + pnlCanvasScroller.Top
        Return CanvasToWindow
    End Function
    Protected Function WindowToCanvasPoint(ByVal WindowPoint As Point) As Point
        Dim WindowToCanvas As New Point(0, 0)
        WindowToCanvas.X = WindowPoint.X - pbCanvas.Left - pnlCanvasBackdrop.Left - pnlCanvasScroller.Left
        WindowToCanvas.Y = WindowPoint.Y - pbCanvas.Top - pnlCanvasBackdrop.Top - pnlCanvasScroller.Top
        Return WindowToCanvas
    End Function
    Private Sub DetermineRelativeDpi()
        ' Guards the divisions below against a zero scale by falling back to 1.
        If _PageScale = 0.0 Then _PageScale = 1.0!
        Dim G As Graphics = Me.CreateGraphics()
        DefaultDpiX = CInt(G.DpiX)
        DefaultDpiY = CInt(G.DpiY)
        ' Example: with 96 DPI and scale 2, DpiX becomes 48, so one page inch spans 48 screen
        ' pixels.
        DpiX = DefaultDpiX / _PageScale
        DpiY = DefaultDpiY / _PageScale
        G.Dispose()
    End Sub
    Public Sub ScaleToScreenWidth()
        ' Available width is the control width minus the vertical scrollbar, the vertical ruler
        ' and the surface padding on both sides.
        Dim iWidth As Integer = (Me.Width - ScrollerV.Width) - RulerV.Width - (2 * _DrawSurfaceMarginWidth)
        Dim fScale As Single
        Dim iInches As Integer
        If IsLandscape() Then
            ' In landscape the page's height setting is its on-screen width. CInt rounds to whole
            ' inches with banker's rounding, so 8.5 becomes 8.
            iInches = CInt(PageSize.Height)
        Else
            iInches = CInt(PageSize.Width)
        End If
        ' Scale is page pixels divided by available pixels. Example: 96 x 8 = 768 over 384
        ' available gives 2.0, which shows the page at half size.
        fScale = (DefaultDpiX * iInches) / iWidth
        ScaleMode = ScaleModeOptions.ScreenWidth
        PageScaleFactor = fScale
    End Sub
    Public Sub ScaleToWindow()
        Dim iWidth As Integer = (Me.Width - ScrollerV.Width) - RulerV.Width - (2 * _DrawSurfaceMarginWidth)
        Dim iHeight As Integer = (Me.Height - ScrollerH.Height) - RulerH.Height - (2 * _DrawSurfaceMarginWidth)
        Dim fScale As Single
        Dim fPageWidth As Single = If(IsLandscape, PageSize.Height, PageSize.Width)
        Dim fPageHeight As Single = If(IsLandscape, PageSize.Width, PageSize.Height)
        ' If the window is relatively shorter than the page, height limits the fit and the page
        ' height is matched to the available height; otherwise width is matched. Example: a
        ' 400x400 area and an 8.5 x 11 page compare 1 < 1.29, so the scale is 96 x 11 / 400 =
        ' 2.64.
        If iHeight / iWidth < fPageHeight / fPageWidth Then
            fScale = (DefaultDpiY * fPageHeight) / iHeight
        Else
            fScale = DefaultDpiX * fPageWidth / iWidth
        End If
        ScaleMode = ScaleModeOptions.Window
        PageScaleFactor = fScale
    End Sub
    Public Sub ScaleCustom(ByVal Scale As Single)
        ScaleMode = ScaleModeOptions.Custom
        PageScaleFactor = Scale
    End Sub
    Private Sub InitDrawing()
        ' Double buffering and all-painting-in-WM_PAINT reduce flicker when the canvas repaints
        ' during scrolling and zooming.
        Me.SetStyle(ControlStyles.DoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint, True)
        Me.UpdateStyles()
        InitCanvas()
        DrawGrid()
        SetDragDrop()
    End Sub
    Private Sub InitCanvas()
        ' The self-assignment does not trigger the margin setter's relayout because the value is
        ' unchanged, so SetPageSize is called explicitly next.
        DrawSurfaceMarginWidth = DrawSurfaceMarginWidth
        SetPageSize()
    End Sub
    Private Sub SetPageSize()
        ' Both backdrop dimensions are computed with DpiX. Orientation swaps which page setting
        ' feeds width and height. Example: portrait 8.5 x 11 at DpiX 96 with padding 5 gives 826 x
        ' 1066.
        pnlCanvasBackdrop.DockPadding.All = _DrawSurfaceMarginWidth
        If IsLandscape Then
            pnlCanvasBackdrop.Width = DpiX * PageSize.Height + (2 * _DrawSurfaceMarginWidth)
            pnlCanvasBackdrop.Height = DpiX * PageSize.Width + (2 * _DrawSurfaceMarginWidth)
        Else
            pnlCanvasBackdrop.Width = DpiX * PageSize.Width + (2 * _DrawSurfaceMarginWidth)
            pnlCanvasBackdrop.Height = DpiX * PageSize.Height + (2 * _DrawSurfaceMarginWidth)
        End If
        ' Margins and grids read the Drawing's page settings, so they are skipped until a Drawing
        ' exists. Scrollbars, rulers and repaint still follow the new backdrop size.
        If Drawing IsNot Nothing Then
            SetMarginsAndGrids()
        End If
        SetScroll()
        DrawRulers()
        pbCanvas.Invalidate()

    End Sub
    Private Sub SetScale()
        ' Called on resize and refresh. The two fit modes recompute their scale for the new
        ' control size. Custom reapplies the current scale, which PageScaleFactor treats as no
        ' change.
        If ScaleMode = ScaleModeOptions.ScreenWidth Then
            ScaleToScreenWidth()
        ElseIf ScaleMode = ScaleModeOptions.Window Then
            ScaleToWindow()
        Else
            ScaleCustom(_PageScale)
        End If
    End Sub
    Private Sub SetMarginsAndGrids()
        ' Lines are built in unscaled page pixels at DefaultDpiX, because DrawCanvas applies a
        ' 1/scale transform before painting them.
        Dim iDpiX As Integer = DefaultDpiX
        Dim iWidth As Integer = IIf(IsLandscape, PageSizeActualPixels.Height, PageSizeActualPixels.Width)
        Dim iHeight As Integer = IIf(IsLandscape, PageSizeActualPixels.Width, PageSizeActualPixels.Height)

        Dim iLeftMargin As Integer = LeftMarginPixels(iDpiX)
        Dim iRightMargin As Integer = RightMarginPixels(iDpiX)
        Dim iTopMargin As Integer = TopMarginPixels(iDpiX)
        Dim iBottomMargin As Integer = BottomMarginPixels(iDpiX)
        _Margins.Clear()
        ' Example: an 816 x 1056 page with 0.25 in margins at 96 DPI gives top y=24, bottom
        ' y=1032, left x=24, right x=792.
        _Margins.Add(New Line(0, iTopMargin, iWidth, iTopMargin))
        _Margins.Add(New Line(0, iHeight - iBottomMargin, iWidth, iHeight - iBottomMargin))
        _Margins.Add(New Line(iLeftMargin, 0, iLeftMargin, iHeight))
        _Margins.Add(New Line(iWidth - iRightMargin, 0, iWidth - iRightMargin, iHeight))

        _GridLinesHorizontal.Clear()
        _GridLinesVertical.Clear()

        Dim SX As Single = iLeftMargin
        Dim EX As Single = iWidth - iRightMargin
        Dim SY As Single = iTopMargin
        Dim EY As Single = iHeight - iBottomMargin
        ' The interval is at least 1 pixel so the Step loops below always advance. The default
        ' 0.125 in at 96 DPI gives 12.
        Dim iInterval As Integer = Math.Max(1, CInt(_GridLineInterval * iDpiX))
        Dim X As Integer
        ' Example: from 24 to 792 in steps of 12 gives 65 lines at x=24, 36, ... 792.
        For X = SX To EX Step iInterval
            _GridLinesHorizontal.Add(New Line(X, SY, X, EY))
        Next
        ' After the loop X has stepped past EX, so this appends a line exactly at the right
        ' margin, which the step may not land on. The next block does the same for the bottom
        ' margin.
        If X > EX Then _GridLinesHorizontal.Add(New Line(EX, SY, EX, EY))
        Dim Y As Integer
        For Y = SY To EY Step iInterval
            _GridLinesVertical.Add(New Line(SX, Y, EX, Y))
        Next
        If Y > EY Then _GridLinesVertical.Add(New Line(SX, EY, EX, EY))

    End Sub
    Private Sub SetScroll()
        Dim s As HScrollBar = ScrollerH
        ' The scrollbar appears only when the backdrop is wider than the viewport. Its Maximum is
        ' the overflow plus 10. Example: backdrop 826 in a 600 viewport gives Maximum 236,
        ' SmallChange 6 (5.9 rounded) and LargeChange 24 (23.6 rounded).
        If pnlCanvasScroller.Width < pnlCanvasBackdrop.Width Then
            s.Minimum = 0
            s.Maximum = pnlCanvasBackdrop.Width - pnlCanvasScroller.Width + 10
            s.SmallChange = s.Maximum / 40
            s.LargeChange = s.Maximum / 10
            s.Visible = True
            ' Keeps the backdrop aligned with the scrollbar's existing value after a relayout.
            ' When no scrollbar is needed, the backdrop snaps back to 0.
            pnlCanvasBackdrop.Left = -1 * s.Value
        Else
            pnlCanvasBackdrop.Left = 0
            s.Visible = False
        End If
        s = Nothing
        Dim v As VScrollBar = ScrollerV
        If pnlCanvasScroller.Height < pnlCanvasBackdrop.Height Then
            v.Minimum = 0
            v.Maximum = pnlCanvasBackdrop.Height - pnlCanvasScroller.Height + 10
            v.SmallChange = v.Maximum / 40
            v.LargeChange = v.Maximum / 10
            v.Visible = True
            pnlCanvasBackdrop.Top = -1 * v.Value
        Else
            pnlCanvasBackdrop.Top = 0
            v.Visible = False
        End If
        v = Nothing

    End Sub

    ''' <summary>
    ''' Rulers take the current scale and scroll offsets first, so the redraw matches the visible
    ''' page.
    ''' </summary>
    Private Sub DrawRulers()
        SetRulers()
        RulerH.Draw()
        RulerV.Draw()
    End Sub
    Private Sub SetRulers()
        ' The horizontal origin includes the scroller's Left; the vertical origin uses only the
        ' backdrop and canvas offsets. Both follow the negative backdrop position while scrolled.
        Dim X As Integer = pnlCanvasScroller.Left + pnlCanvasBackdrop.Left + pbCanvas.Left
        Dim Y As Integer = pnlCanvasBackdrop.Top + pbCanvas.Top
        RulerH.RulerScale = _PageScale
        RulerV.RulerScale = _PageScale
        RulerH.StartOffset = New Point(X, 0)
        RulerV.StartOffset = New Point(0, Y)
    End Sub
    Private Sub DrawGrid()

    End Sub
    Private Sub ScrollerV_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs) Handles ScrollerV.Scroll
        ' A scrollbar can only reach Maximum - LargeChange + 1. Multiplying by Maximum / (Maximum
        ' - LargeChange) stretches that reachable range over the full overflow. Example: Maximum
        ' 236 and LargeChange 24 give a factor of about 1.113, so value 212 moves the backdrop up
        ' about 236.
        pnlCanvasBackdrop.Top = -1 * e.NewValue * (ScrollerV.Maximum / (ScrollerV.Maximum - ScrollerV.LargeChange))
        SetRulers()
    End Sub
    Private Sub ScrollerH_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs) Handles ScrollerH.Scroll
        pnlCanvasBackdrop.Left = -1 * e.NewValue * (ScrollerH.Maximum / (ScrollerH.Maximum - ScrollerH.LargeChange))
        SetRulers()
    End Sub
    ''' <summary>
    ''' Fits the scale first, because a scale change rebuilds the backdrop size that SetScroll and
    ''' SetRulers then depend on.
    ''' </summary>
    Private Sub ReportBase_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Calculate the scale at which to fit to window
        SetScale()
        SetScroll()
        SetRulers()
    End Sub
    Private Sub pbCanvas_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles pbCanvas.KeyDown
        'Implement next/previous page scrolling.
        If e.KeyData = Keys.PageDown Then
            If ScrollerV.Enabled Then
                ' Moves by one LargeChange, clamped to the highest reachable value. The key is
                ' marked handled even when the scrollbar is disabled.
                ScrollerV.Value = Math.Min(ScrollerV.Maximum - ScrollerV.LargeChange, ScrollerV.Value + ScrollerV.LargeChange)
                UpdateScrollPositionFromScroller()
            End If
            e.Handled = True
        ElseIf e.KeyData = Keys.PageUp Then
            If ScrollerV.Enabled Then
                ScrollerV.Value = Math.Max(ScrollerV.Value - ScrollerV.LargeChange, 0)
                UpdateScrollPositionFromScroller()
            End If
            e.Handled = True
        End If
    End Sub
    Private Sub pbCanvas_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbCanvas.MouseDown
        ' Taking focus on click lets pbCanvas receive the KeyDown and MouseWheel events handled
        ' here.
        pbCanvas.Focus()
    End Sub

    Private Sub pbCanvas_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbCanvas.MouseWheel
        If ScrollerV.Visible Then
            ' One wheel notch is 120 delta units, so a notch up with 3 scroll lines gives -3 steps
            ' of SmallChange. The result is clamped between 0 and Maximum - LargeChange.
            Dim NumScrolls As Integer = -e.Delta * SystemInformation.MouseWheelScrollLines / 120
            If NumScrolls <> 0 Then
                ScrollerV.Value = Math.Min(Math.Max(0, ScrollerV.Value + (ScrollerV.SmallChange * NumScrolls)), ScrollerV.Maximum - ScrollerV.LargeChange)
                UpdateScrollPositionFromScroller()
            End If
        End If
    End Sub
    Private Sub UpdateScrollPositionFromScroller()
        ' Applies the same stretch factor as ScrollerV_Scroll, so key and wheel moves land where
        ' dragging the thumb to the same value would.
        pnlCanvasBackdrop.Top = -1 * ScrollerV.Value * (ScrollerV.Maximum / (ScrollerV.Maximum - ScrollerV.LargeChange))
        SetRulers()
    End Sub

    ''' <summary>
    ''' Repaints, then recomputes the fit. In the fit modes this can change the scale and rebuild
    ''' the layout.
    ''' </summary>
    Public Sub RefreshDrawing()
        pbCanvas.Invalidate()
        SetScale()
    End Sub

    Private Sub pbCanvas_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pbCanvas.Paint
        DrawCanvas(e.Graphics)
    End Sub
    Private Sub DrawCanvas(ByVal g As Graphics)
        If Drawing IsNot Nothing Then
            ' Shrinking by 1/scale lets the margin, grid and drawing coordinates stay in unscaled
            ' page pixels. Example: at scale 2, page x=816 paints at screen x=408.
            g.ScaleTransform(1 / _PageScale, 1 / _PageScale)
            Drawing.InitCanvas(g)  ' It doesn't make sense to call this when drawing. It should be 
            'called somewhere else.

            If _ShowMargins Then
                For Each marginLine As Line In _Margins
                    g.DrawLine(_MarginsPen, marginLine.X1, marginLine.Y1, marginLine.X2, marginLine.Y2)
                Next
            End If

            If _ShowGridlines Then
                _GridsPen.DashStyle = DashStyle.Dash
                Dim iLinesDrawnv As Integer = 0
                Dim iLinesDrawnh As Integer = 0

                For Each L As Line In _GridLinesHorizontal
                    ' This is how to combine integer and decimal so we don't get a decimal difference
                    '  in our dots. You want them at full inches.
                    If iLinesDrawnh Mod 1 / _GridLineInterval = 0 Or iLinesDrawnh = _GridLinesHorizontal.Count - 1 Then
                        _GridsPen.Color = Color.Gray
                    Else
                        _GridsPen.Color = Color.LightGray
                    End If
                    g.DrawLine(_GridsPen, L.X1, L.Y1, L.X2, L.Y2)
                    iLinesDrawnh += 1
                Next
                For Each L As Line In _GridLinesVertical
                    If iLinesDrawnv Mod 1 / _GridLineInterval = 0 Or iLinesDrawnv = _GridLinesVertical.Count - 1 Then
                        _GridsPen.Color = Color.Gray
                    Else
                        _GridsPen.Color = Color.LightGray
                    End If
                    g.DrawLine(_GridsPen, L.X1, L.Y1, L.X2, L.Y2)
                    iLinesDrawnv += 1
                Next
            End If
            ' The drawing is painted after the grid so its content sits on top; the lasso
            ' rectangle is painted last so it overlays everything.
            If Not Drawing Is Nothing Then Drawing.Draw(g, 1, 1)

            If LassoInProgress Then g.DrawRectangle(_LassoPen, LassoRect)
        End If
    End Sub

    ''' <summary>
    ''' Handlers receive the printer name and the origin flag ByRef and may replace them before
    ''' printing. Without handlers, the current printer and False are kept.
    ''' </summary>
    Public Event GetPrinterName(ByRef printerName As String)
    Public Event GetPrintOriginAtMargins(ByRef printOriginAtMargins As Boolean)
    Public Sub PrintDocument(Optional ShowDialog As Boolean = True)
        Drawing.SelectNone()
        ' Determine the printer and paper to use
        Dim printerName As String = PrintDocument1.PrinterSettings.PrinterName
        Dim originAtMargins As Boolean = False

        RaiseEvent GetPrinterName(printerName)
        RaiseEvent GetPrintOriginAtMargins(originAtMargins)

        PrintDocument1.PrinterSettings.PrinterName = printerName
        PrintDocument1.OriginAtMargins = originAtMargins


        ' Size the page as appropriate and then print
        Dim paperWidth As Double = PrintDocument1.PrinterSettings.DefaultPageSettings.PaperSize.Width
        Dim paperHeight As Double = PrintDocument1.PrinterSettings.DefaultPageSettings.PaperSize.Height

        ' dr ends up referring to the same object as Drawing. The size changes below therefore act
        ' on Drawing itself, which is why its page height and width are saved first and restored
        ' at the end.
        Dim dr As New DrawablePicture()
        dr = Drawing

        Dim pageLength As Double = Drawing.PageSettings_Height
        Dim pageWidth As Double = Drawing.PageSettings_Width

        ' When no printer paper size is within 5 percent of the drawing's page in either
        ' orientation, the drawing is resized to the printer's default paper, converted from
        ' hundredths to inches. ResetSize is cleared during that print.
        Dim blnFoundSize As Boolean = FindSize(PrintDocument1.PrinterSettings, PrintDocument1.DefaultPageSettings, dr)
        If Not blnFoundSize Then
            'Using default setting to print
            dr.ResetSize = False
            dr.PageSettings_Height = CSng(paperHeight / 100)
            dr.PageSettings_Width = CSng(paperWidth / 100)
        End If

        SetPrinterSettings(PrintDocument1.PrinterSettings, PrintDocument1.DefaultPageSettings, dr, False)

        PrintDialog1.Document = PrintDocument1
        ' With ShowDialog False the dialog is skipped and printing starts immediately. A Cancel
        ' result skips printing but still reaches the restore below.
        If (Not ShowDialog OrElse PrintDialog1.ShowDialog() = DialogResult.OK) Then
            Try

                PrintDocument1.Print()
            Catch ex As Exception

                MessageBox.Show("There was a problem printing to the selected printer." & (vbCrLf & "Please check your printer or your connection and try again."), "Printing Alert", MessageBoxButtons.OK)
            End Try
        End If



        ' Restores the page size saved before printing and sets ResetSize back to True, on every
        ' path that passes through the print step.
        Drawing.PageSettings_Height = CSng(pageLength)
        Drawing.PageSettings_Width = CSng(pageWidth)
        Drawing.ResetSize = True

    End Sub


    Public Sub PrintPreview()
        ' Set up the preview dialog and give it a page to work with so that it doesn't
        '  throw NullReferenceExceptions.

        Try
            Drawing.SelectNone()
            ' A fresh PrintDocument is created per preview, with the drawing's paper, margins and
            ' orientation. Its pages are rendered by the same PrintPage handler as real printing,
            ' and OnPrintPage routes them to the preview path.
            Dim PreviewDialog1 As New PrintPreviewDialog
            PreviewDialog1.Document = New PrintDocument
            SetPrinterSettings(PreviewDialog1.Document.PrinterSettings, PreviewDialog1.Document.DefaultPageSettings, Drawing, True)
            AddHandler PreviewDialog1.Document.PrintPage, AddressOf PrintDocument1_PrintPage
            PreviewDialog1.WindowState = FormWindowState.Maximized
            Try
                PreviewDialog1.ShowDialog()
            Catch ex As Exception
                MessageBox.Show("There was a problem viewing the print preview.", "Printing Alert", MessageBoxButtons.OK)
            End Try

            ' Disposes the document and the dialog after ShowDialog returns, whether or not the
            ' preview itself failed.
            PreviewDialog1.Document.Dispose()
            PreviewDialog1.Dispose()
            PreviewDialog1 = Nothing
        Catch ex As Exception
            MessageBox.Show("Print Preview could not be opened due to the following problem:" & vbCrLf & ex.Message, "Print Preview Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
    ''' <summary>
    ''' Two sizes match when each dimension is equal or both values are positive and within 5
    ''' percent of each other. Example: 850 and 827 give 1 - 827/850 = 0.027, a match. A zero or
    ''' negative value matches only an identical value.
    ''' </summary>
    Public Shared Function IsPaperSizeMatch(ByVal width1 As Double, ByVal width2 As Double, ByVal height1 As Double, ByVal height2 As Double) As Boolean
        Dim widthMatch As Boolean = False
        Dim heightMatch As Boolean = False

        If width1 = width2 Then
            widthMatch = True
        Else
            If width1 > 0 AndAlso width2 > 0 Then
                If (1 - (Math.Min(width1, width2) / Math.Max(width1, width2))) <= 0.05 Then
                    widthMatch = True
                End If
            Else
                widthMatch = False
            End If
        End If

        If height1 = height2 Then
            heightMatch = True
        Else
            If height1 > 0 AndAlso height2 > 0 Then
                If (1 - (Math.Min(height1, height2) / Math.Max(height1, height2))) <= 0.05 Then
                    heightMatch = True
                End If
            Else
                heightMatch = False
            End If
        End If

        Return widthMatch And heightMatch
    End Function
    ''' <summary>
    ''' Paper sizes are in hundredths of an inch, so the drawing's inches are multiplied by 100.
    ''' Each size is tried as-is and rotated, and the first match is written to PageSettings before
    ''' the search stops.
    ''' </summary>
    Private Function FindSize(ByVal PrinterSettings As PrinterSettings, ByVal PageSettings As PageSettings, ByVal drawingPicture As DrawablePicture) As Boolean
        Dim blnFoundSize As Boolean = False

        For Each choosePaperSize As PaperSize In PrinterSettings.PaperSizes
            If IsPaperSizeMatch(choosePaperSize.Width, drawingPicture.PageSettings_Width * 100, choosePaperSize.Height, drawingPicture.PageSettings_Height * 100) Then
                PageSettings.PaperSize = choosePaperSize
                blnFoundSize = True
                Exit For
            End If
            If IsPaperSizeMatch(choosePaperSize.Width, drawingPicture.PageSettings_Height * 100, choosePaperSize.Height, drawingPicture.PageSettings_Width * 100) Then
                PageSettings.PaperSize = choosePaperSize
                blnFoundSize = True
                Exit For
            End If
        Next

        Return blnFoundSize
    End Function


    ''' <summary>
    ''' Uses the same first-match paper search as FindSize but does not report whether it found one.
    ''' If nothing matches, PageSettings keeps its current paper. Margins are converted from inches
    ''' to hundredths, and orientation is copied from the drawing.
    ''' </summary>
    Public Shared Sub SetPrinterSettings(ByVal PrinterSettings As PrinterSettings, ByVal PageSettings As PageSettings, ByVal drawing As DrawablePicture, ByVal preview As Boolean)
        For Each choosePaperSize As PaperSize In PrinterSettings.PaperSizes
            If IsPaperSizeMatch(choosePaperSize.Width, drawing.PageSettings_Width * 100, choosePaperSize.Height, drawing.PageSettings_Height * 100) Then
                PageSettings.PaperSize = choosePaperSize
                Exit For
            End If
            If IsPaperSizeMatch(choosePaperSize.Width, drawing.PageSettings_Height * 100, choosePaperSize.Height, drawing.PageSettings_Width * 100) Then
                PageSettings.PaperSize = choosePaperSize
                Exit For
            End If
        Next

        PageSettings.Margins.Left = drawing.PageSettings_MarginLeft * 100
        PageSettings.Margins.Right = drawing.PageSettings_MarginRight * 100
        PageSettings.Margins.Top = drawing.PageSettings_MarginTop * 100
        PageSettings.Margins.Bottom = drawing.PageSettings_MarginBottom * 100
        PageSettings.Landscape = drawing.PageSettings_Landscape
    End Sub


    Public Shared Sub CalculatePrinterSettings(ByVal PrinterSettings As PrinterSettings, ByVal PageSettings As PageSettings, ByVal values() As String)

        ' Copies the printer's default margins and sets the orientation opposite to the printer's
        ' default. The values parameter does not affect the result.
        PageSettings.Margins.Left = PrinterSettings.DefaultPageSettings.Margins.Left
        PageSettings.Margins.Right = PrinterSettings.DefaultPageSettings.Margins.Right
        PageSettings.Margins.Top = PrinterSettings.DefaultPageSettings.Margins.Top
        PageSettings.Margins.Bottom = PrinterSettings.DefaultPageSettings.Margins.Bottom
        PageSettings.Landscape = Not PrinterSettings.DefaultPageSettings.Landscape
    End Sub
    Public Sub PrintSetup()
        Try
            ' Fills the setup dialog from the drawing so it opens on the current page. Any result
            ' other than Cancel copies the chosen paper, margins and orientation back, converting
            ' hundredths of an inch to inches.
            SetPrinterSettings(PageSetupDialog1.PrinterSettings, PageSetupDialog1.PageSettings, Drawing, False)
            If PageSetupDialog1.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
                Drawing.PageSettings_Kind = PageSetupDialog1.PageSettings.PaperSize.Kind
                Drawing.PageSettings_CustomName = PageSetupDialog1.PageSettings.PaperSize.PaperName
                Drawing.PageSettings_Height = PageSetupDialog1.PageSettings.PaperSize.Height / 100
                Drawing.PageSettings_Width = PageSetupDialog1.PageSettings.PaperSize.Width / 100
                Drawing.PageSettings_MarginLeft = PageSetupDialog1.PageSettings.Margins.Left / 100
                Drawing.PageSettings_MarginRight = PageSetupDialog1.PageSettings.Margins.Right / 100
                Drawing.PageSettings_MarginTop = PageSetupDialog1.PageSettings.Margins.Top / 100
                Drawing.PageSettings_MarginBottom = PageSetupDialog1.PageSettings.Margins.Bottom / 100
                Drawing.PageSettings_Landscape = PageSetupDialog1.PageSettings.Landscape

                Dim pageHeight As Single = CSng(PageSetupDialog1.PageSettings.PaperSize.Height / 100)
                Dim pageWidth As Single = CSng(PageSetupDialog1.PageSettings.PaperSize.Width / 100)
                ' Assigning PageSize runs the relayout from the Drawing settings just updated,
                ' then raises PageSizedChanged. The SizeF passed in is not stored.
                PageSize = New SizeF(pageWidth, pageHeight)
            End If
        Catch ex As Exception
            MessageBox.Show("Print Setup could not be opened due to the following problem:" & vbCrLf & ex.Message, "Print Setup Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
    ''' <summary>
    ''' Sets the drawing and the page setup dialog to the same custom paper, so a later PrintSetup
    ''' opens on it. Inches are converted to hundredths with CInt rounding, for example 2.125 in
    ''' becomes 212.
    ''' </summary>
    Public Sub ApplyPageSettingsCustom(ByVal width As Single, ByVal height As Single, ByVal marginLeft As Single, ByVal marginRight As Single, ByVal marginTop As Single, ByVal marginBottom As Single, ByVal isLandscape As Boolean)
        Drawing.PageSettings_Kind = PaperKind.Custom
        Drawing.PageSettings_CustomName = "ZALVOLOR Custom Label"
        Drawing.PageSettings_Height = height
        Drawing.PageSettings_Width = width
        Drawing.PageSettings_MarginLeft = marginLeft
        Drawing.PageSettings_MarginRight = marginRight
        Drawing.PageSettings_MarginTop = marginTop
        Drawing.PageSettings_MarginBottom = marginBottom
        Drawing.PageSettings_Landscape = isLandscape
        PageSetupDialog1.PageSettings.PaperSize = New PaperSize("ZALVOLOR Custom Label", CInt(width * 100), CInt(height * 100))
        PageSetupDialog1.PageSettings.Margins.Left = CInt(marginLeft * 100)
        PageSetupDialog1.PageSettings.Margins.Right = CInt(marginRight * 100)
        PageSetupDialog1.PageSettings.Margins.Top = CInt(marginTop * 100)
        PageSetupDialog1.PageSettings.Margins.Bottom = CInt(marginBottom * 100)
        PageSetupDialog1.PageSettings.Landscape = isLandscape

        PageSize = New SizeF(width, height)

    End Sub

    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        OnPrintPage(sender, e, Drawing)
    End Sub

    Friend Shared Sub OnPrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByVal dwg As DrawablePicture, Optional ByVal bolPeformAdditionalBarcodeProcessing As Boolean = False)
        ' Preview pages skip the bitmap path and draw directly onto the preview graphics.
        If TypeOf sender Is PrintDocument AndAlso CType(sender, PrintDocument).PrintController.IsPreview Then
            'Invoke OnPrintPreviewPage method and then return
            OnPrintPreviewPage(sender, e, dwg)
            Return
        End If

        Dim g As Graphics = e.Graphics

        ' Create the resized image to be printed. A printer graphics under Mono has an empty
        ' visible clip; the page bounds (also in hundredths of an inch) stand in for it there.
        Dim printArea As RectangleF = If(g.VisibleClipBounds.IsEmpty, e.PageBounds, g.VisibleClipBounds)
        ' printArea is in hundredths of an inch, so multiplying by DPI/100 gives device pixels.
        ' Example: 850 wide at 600 DPI gives a 5100-pixel-wide bitmap.
        Dim rImg As New Bitmap(CInt(printArea.Width * (g.DpiX / 100)), CInt(printArea.Height * (g.DpiY / 100)), g)

        ' Create a Graphics object based on the resized image. 
        ' This allows to draw on the resized image.
        Dim g2 As Graphics = Graphics.FromImage(rImg)

        Dim hFact As Single = 1.0!
        Dim vFact As Single = 1.0!

        ' Clear the resized image and then draw the desired _
        '   graphic onto it.
        g2.Clear(Color.White)

        ' If the original graphic is larger than the page, we need
        '   to shrink it down to fit in case we're not in landscape mode.
        If (e.PageBounds.Width > g2.VisibleClipBounds.Width OrElse _
            e.PageBounds.Height > g2.VisibleClipBounds.Height) Then

            ' Factors differ from 1 only when the page bounds in hundredths exceed the bitmap's
            ' pixel extent, which happens below 100 DPI. Example: at 72 DPI, 850 / 612 is about
            ' 1.389. A zero-sized clip falls back to 1.
            hFact = IIf(g2.VisibleClipBounds.Width = 0, 1, Convert.ToSingle(e.PageBounds.Width) / g2.VisibleClipBounds.Width)

            vFact = IIf(g2.VisibleClipBounds.Height = 0, 1, Convert.ToSingle(e.PageBounds.Height) / g2.VisibleClipBounds.Height)
        End If

        'ADDING OBJECT TO DrawablePicture IF PrintMode = True
        If Not dwg Is Nothing Then
            ' When the drawing comes from a print preview, a fixed text drawable is added to its
            ' Drawables before rendering. It stays in the drawing after this page.
            If dwg.IsFromPrintPreview Then

                Dim pdHeight As Double = CType(sender, PrintDocument).PrinterSettings.DefaultPageSettings.PaperSize.Height
                Dim pdWidth As Double = CType(sender, PrintDocument).PrinterSettings.DefaultPageSettings.PaperSize.Width

                Dim sf As New StringFormat()
                sf.Alignment = StringAlignment.Near
                sf.LineAlignment = StringAlignment.Near
                sf.Trimming = StringTrimming.Character

                Dim measureFont As New Font("Tahoma", 18)
                Dim szTxt As SizeF = g2.MeasureString("TEST LABEL PRINT", measureFont, New PointF(0, 0), sf)
                measureFont.Dispose()
                Dim textSize As Size = szTxt.ToSize()

                Dim textDrawable As DrawableText

                ' The text is centred horizontally along the longer paper side and vertically
                ' along the shorter one, using paper size and the measured text size.
                If (pdWidth > pdHeight) Then
                    textDrawable = New DrawableText(DrawableText.TextContentType.Fixed, "TEST LABEL PRINT", Color.Gray, ((pdWidth - CInt(textSize.Width)) / 2), ((pdHeight - CInt(textSize.Height)) / 2), 1, 1)
                Else
                    textDrawable = New DrawableText(DrawableText.TextContentType.Fixed, "TEST LABEL PRINT", Color.Gray, ((pdHeight - CInt(textSize.Width)) / 2), ((pdWidth - CInt(textSize.Height)) / 2), 1, 1)
                End If

                textDrawable.Font = New Font("Tahoma", 18)
                textDrawable.FontColor = Color.Black
                textDrawable.EditMode = True
                dwg.Drawables.Add(textDrawable)
                pdHeight = Nothing
                pdWidth = Nothing
                sf.Dispose()
                szTxt = Nothing
                textSize = Nothing
                textDrawable = Nothing
            End If


        End If


        ' A drawing with no drawables cancels the page instead of printing a blank sheet.
        ' PrintMode is set only around the Draw call.
        If (Not dwg Is Nothing) AndAlso dwg.Drawables.Count > 0 Then

            dwg.PrintMode = True


            ' Draw the rescaled graphic on the resized image.
            dwg.Draw(g2, hFact, vFact)

            dwg.PrintMode = False

            ' The optional threshold pass turns every pixel pure black or white before the bitmap
            ' is sent to the printer.
            If bolPeformAdditionalBarcodeProcessing Then
                ConvertImageToBlackAndWhite(rImg)
            End If


            ' Finally, draw the resized image on the printer.
            g.DrawImageUnscaled(rImg, 0, 0, rImg.Width, rImg.Height)
        Else
            ' Each call produces at most one page, because HasMorePages is set False below on both
            ' paths.
            e.Cancel = True
        End If


        ' Indicate that this is the last page
        e.HasMorePages = False

        ' Dispose of the Graphics added resources
        rImg.Dispose()
        ' Clearing the factors has no effect outside this method, since they are locals.
        g2.Dispose()
        hFact = 0.0!
        vFact = 0.0!

    End Sub

    Friend Shared Sub OnPrintPreviewPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByVal dwg As DrawablePicture)
        Dim g As Graphics = e.Graphics

        ' Draws at factor 1 on the preview graphics. An empty drawing cancels the page, as in
        ' OnPrintPage.
        If Not dwg Is Nothing AndAlso dwg.Drawables.Count > 0 Then
            dwg.PrintMode = True
            dwg.Draw(g, 1, 1)
            dwg.PrintMode = False

        Else
            e.Cancel = True
        End If


        e.HasMorePages = False
    End Sub
    Public Enum SaveToFileTypeOptions
        JPG
        TIF
        BMP
    End Enum
    Public Sub PersistToFile(ByVal Filename As String, ByVal MakeReadonly As String, Optional ByVal SaveToFileType As SaveToFileTypeOptions = SaveToFileTypeOptions.JPG)
        '  ADDING OBJECT TO DrawablePicture IF PrintMode = True
        Drawing.PrintMode = True

        ' The String parameter is converted to Boolean, so it must read as True, False or a
        ' number; any other text throws before anything is saved.
        If (MakeReadonly) Then
            Drawing.LockDrawing()
        End If
        ' Each format renders a fresh bitmap from GetReportBitmap and disposes it after saving.
        ' PrintMode stays True during rendering and is reset at the end.
        Select Case (SaveToFileType)
            Case SaveToFileTypeOptions.JPG
                Dim srcImage As System.Drawing.Bitmap = GetReportBitmap()
                srcImage.Save(Filename, System.Drawing.Imaging.ImageFormat.Jpeg)
                srcImage.Dispose()
                Exit Select
            Case SaveToFileTypeOptions.TIF
                Dim srcImage As System.Drawing.Bitmap = GetReportBitmap()
                srcImage.Save(Filename, System.Drawing.Imaging.ImageFormat.Tiff)
                srcImage.Dispose()
                Exit Select
            Case SaveToFileTypeOptions.BMP
                Dim srcImage As System.Drawing.Bitmap = GetReportBitmap()
                srcImage.Save(Filename, System.Drawing.Imaging.ImageFormat.Bmp)
                srcImage.Dispose()
                Exit Select
        End Select

        Drawing.PrintMode = False

    End Sub
    Private Function GetReportBitmap() As Bitmap

        Dim iWidth As Integer
        Dim iHeight As Integer
        ' Sizes the bitmap in unscaled device pixels, swapping width and height in landscape.
        ' Example: portrait 8.5 x 11 at 96 DPI gives 816 x 1056.
        If Me.IsLandscape Then
            iWidth = PageSizeActualPixels.Height
            iHeight = PageSizeActualPixels.Width
        Else
            iWidth = PageSizeActualPixels.Width
            iHeight = PageSizeActualPixels.Height
        End If
        'Create bitmap, sized in pixels, to DefaultDpi
        Dim bmp As New Bitmap(iWidth, iHeight, PixelFormat.Format24bppRgb)


        Dim g As Graphics = Graphics.FromImage(bmp)
        ' The bitmap is 24-bit with no alpha channel, so it is filled white to give the drawing a
        ' paper background.
        g.FillRectangle(New SolidBrush(Color.White), New Rectangle(0, 0, bmp.Width, bmp.Height))


        Drawing.Draw(g, 0, 0)
        g.Dispose()
        Return bmp

    End Function

    ' Handle dropping items into the label content area
    Private Sub SetDragDrop()
        ' The canvas accepts drops while either the photo flag or the image flag is on.
        pbCanvas.AllowDrop = _AllowImsPhotoDrop Or _AllowImageDrop
    End Sub
    Private Sub pbCanvas_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pbCanvas.DragOver
        If AllowImageDrop Or AllowImsPhotoDrop Then
            Dim CanvasPoint As Point = pbCanvas.PointToClient(New Point(e.X, e.Y))
            Dim CanvasLoc As Point = Map(CanvasPoint)
            Dim X As Integer = Map(CanvasPoint.X)
            Dim Y As Integer = Map(CanvasPoint.Y)
            Dim WindowPoint As Point = WindowToCanvasPoint(CanvasLoc)
            Dim CanvasToWindow As Point = CanvasToWindowPoint(CanvasLoc)

            ' Only Bitmap data gets the Copy effect, and only when AllowImageDrop is on. Every
            ' other payload is refused.
            If e.Data.GetDataPresent(GetType(Bitmap)) Then
                If AllowImageDrop Then
                    e.Effect = DragDropEffects.Copy
                Else
                    e.Effect = DragDropEffects.None
                End If
            Else
                e.Effect = DragDropEffects.None
            End If
        End If
    End Sub
    Private Sub pbCanvas_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbCanvas.DragLeave

    End Sub
    Private Sub pbCanvas_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pbCanvas.DragDrop
        If AllowImageDrop Or AllowImsPhotoDrop Then
            Dim CanvasPoint As Point = pbCanvas.PointToClient(New Point(e.X, e.Y))
            ' Converts the drop point from canvas pixels to page pixels so the image lands under
            ' the cursor at any zoom.
            Dim X As Integer = Map(CanvasPoint.X)
            Dim Y As Integer = Map(CanvasPoint.Y)
            If e.Data.GetDataPresent(GetType(Bitmap)) Then
                If AllowImageDrop Then
                    Dim B As Bitmap = CType(e.Data.GetData(GetType(Bitmap)), Bitmap)
                    DropImage(B, X, Y)
                    ' The drop bitmap is disposed right after DropImage returns.
                    B.Dispose()
                End If
            End If
        End If
    End Sub
    Private Sub pbCanvas_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbCanvas.MouseMove
        Dim CanvasPoint As Point = Me.PointToClient(New Point(e.X, e.Y))
        ' Reports the raw canvas point, the point in page pixels, and inches at the current scale.
        ' Example: x=96 at scale 2 gives scaled 192 and 96 / 48 = 2 inches.
        RaiseEvent NewStatus(" Event=(" & e.X & "," & e.Y & ")" & _
        " Scaled=(" & CInt(e.X * _PageScale) & "," & CInt(e.Y * _PageScale) & ")" & _
        " Inches=(" & Math.Round(e.X / DpiX, 2) & "," & Math.Round(e.Y / DpiY, 2) & ")" & _
        " at PageScale=" & _PageScale)
    End Sub

    ' Actually drops an image onto the content area
    Public Sub DropImage(ByVal DropBitmap As Bitmap, ByVal MousePosition As Point)
        ' MousePosition is in screen coordinates. It is made relative to the canvas, then mapped
        ' to page pixels.
        Dim CanvasPoint As Point = pbCanvas.PointToClient(MousePosition)
        Dim X As Integer = Map(CanvasPoint.X)
        Dim Y As Integer = Map(CanvasPoint.Y)
        DropImage(DropBitmap, X, Y)

    End Sub
    Public Sub DropImage(ByVal DropBitmap As Bitmap, ByVal CanvasX As Integer, ByVal CanvasY As Integer)
        ' Places the image with its top-left corner at the page point, sized to the bitmap's pixel
        ' dimensions, in the drawing's coordinates.
        Dim DrawImage As DrawableImage = New DrawableImage(DropBitmap, Color.Black, 0, CanvasX, CanvasY, CanvasX + DropBitmap.Width, CanvasY + DropBitmap.Height)
        Drawing.Drawables.Add(DrawImage)
        pbCanvas.Invalidate()
    End Sub

    Protected Friend Shared Sub ConvertImageToBlackAndWhite(ByRef bmpImage As Bitmap)
        Dim rBox As New Rectangle(0, 0, bmpImage.Width, bmpImage.Height)

        Dim bmData As BitmapData = bmpImage.LockBits(rBox, ImageLockMode.ReadWrite, bmpImage.PixelFormat)

        Dim iPtr As IntPtr = bmData.Scan0 '//Get the address of the first line

        ' Stride can be negative for bottom-up bitmaps, so its absolute value times the height
        ' gives the buffer length.
        Dim numBytes As Integer = Math.Abs(bmData.Stride) * bmpImage.Height
        Dim imageBytes(numBytes - 1) As Byte

        '//Copy original pixel data
        Marshal.Copy(iPtr, imageBytes, 0, numBytes)

        ' Steps four bytes per pixel and thresholds the first three. The fourth byte is left
        ' unchanged. Example: 200, 150, 100 averages 150, over 128, so the pixel becomes white.
        For cnt As Integer = 0 To imageBytes.Length - 1 Step 4

            If (Convert.ToInt32(imageBytes(cnt)) + Convert.ToInt32(imageBytes(cnt + 1)) + Convert.ToInt32(imageBytes(cnt + 2))) \ 3 > 128 Then
                imageBytes(cnt) = 255
                imageBytes(cnt + 1) = 255
                imageBytes(cnt + 2) = 255
            Else
                imageBytes(cnt) = 0
                imageBytes(cnt + 1) = 0
                imageBytes(cnt + 2) = 0
            End If

        Next

        '//Copy the imageBytes back to the image
        Marshal.Copy(imageBytes, 0, iPtr, numBytes)

        '//Unlock the original bits and dispose

        bmpImage.UnlockBits(bmData)


        ' Clearing these locals has no effect outside this method, since the bits were already
        ' unlocked above.
        imageBytes = Nothing
        iPtr = Nothing
        bmData = Nothing
        rBox = Nothing
    End Sub


End Class
