' Holds an ordered list of drawable report items together with page settings, and handles
' selection, stacking order, alignment, painting and XML round-tripping for them. List order is
' paint order: Draw walks Drawables from first to last, so later items cover earlier ones, and
' SelectObjectAt searches from the end, so the topmost hit wins. Page width, height and
' orientation set each text item's MaxWidth, and Add, the page setters and Deserialize keep that
' value in step. Only members not marked XmlIgnore survive Serialize, Deserialize and Clone, so
' edit state, report data and selection start fresh on every copy.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' Drawables lists each concrete subtype in an XmlElement attribute so XmlSerializer can write and
''' read the mixed list. A new Drawable subtype needs its own entry there to round-trip.
''' </summary>
<Serializable()> _
<CLSCompliant(True)> _
Public Class DrawablePicture


    'Public properties for user interaction
    <XmlElement(GetType(Drawable))> _
    <XmlElement(GetType(DrawableLine))> _
    <XmlElement(GetType(DrawableRectangle))> _
    <XmlElement(GetType(DrawableEllipse))> _
    <XmlElement(GetType(DrawableImage))> _
    <XmlElement(GetType(DrawableText))> _
    <XmlElement(GetType(DrawableBarcode))> _
    Public Drawables As New List(Of Drawable)

    ''' <summary>
    ''' The setter pushes the value onto each drawable in the list at that moment. Items added later
    ''' keep their own flag until PrintMode is set again.
    ''' </summary>
    <XmlIgnore()> _
    Public Property PrintMode() As Boolean
        Get
            Return _PrintMode
        End Get
        Set(value As Boolean)
            _PrintMode = value
            For Each DrawableInstance As Drawable In Drawables
                DrawableInstance.PrintMode = value
            Next
        End Set
    End Property
    ''' <summary>
    ''' Draw copies this flag onto every drawable before painting it.
    ''' </summary>
    <XmlIgnore()> _
    Public EditMode As Boolean = False

    ''' <summary>
    ''' Draw hands this row to each drawable only while EditMode is False. XmlIgnore keeps it out of
    ''' the XML.
    ''' </summary>
    <XmlIgnore()> _
    Public ReportData As DataRow

    <XmlIgnore()> _
    Private _PrintMode As Boolean = False

    <XmlIgnore()> _
    Public BackColor As Color = Color.White


    ''' <summary>
    ''' BackColor is XmlIgnore, so this property carries it as one ARGB integer attribute. For
    ''' example, opaque white is stored as -1 and read back through Color.FromArgb.
    ''' </summary>
    <XmlAttribute("BackColor")> _
    Public Property BackColorArgb() As Integer
        Get
            Return BackColor.ToArgb
        End Get
        Set(ByVal value As Integer)
            BackColor = Color.FromArgb(value)
        End Set
    End Property

#Region "Properties needed for page settings"
    ''' <summary>
    ''' Not serialized, so a clone or a freshly deserialized picture starts at 1.0.
    ''' </summary>
    Private _DrawingScale As Single = 1.0F
    <XmlIgnore()> _
    Public Property DrawingScale() As Single
        Get
            Return _DrawingScale
        End Get
        Set(ByVal value As Single)
            _DrawingScale = value
        End Set
    End Property
    ''' <summary>
    ''' Setting orientation recomputes MaxWidth for every text item from the dimension that runs
    ''' across the page, as that dimension times 96 plus 25. With the defaults, portrait gives 5.5 *
    ''' 96 + 25 = 553 and landscape gives 1.5 * 96 + 25 = 169. This setter ignores ResetSize.
    ''' </summary>
    Private _landscape As Boolean = False
    <XmlAttribute()> _
    Public Property PageSettings_Landscape() As Boolean
        Get
            Return _landscape
        End Get
        Set(ByVal value As Boolean)
            Me._landscape = value
            For Each DrawableInstance As Drawable In Drawables
                If TypeOf DrawableInstance Is DrawableText Then
                    If value Then
                        CType(DrawableInstance, DrawableText).MaxWidth = (PageSettings_Height * 96) + 25
                    Else
                        CType(DrawableInstance, DrawableText).MaxWidth = (PageSettings_Width * 96) + 25
                    End If
                End If
            Next
        End Set
    End Property
    <XmlAttribute()> _
    Public PageSettings_MarginRight As Single = 0.0F
    <XmlAttribute()> _
    Public PageSettings_MarginLeft As Single = 0.0F
    <XmlAttribute()> _
    Public PageSettings_MarginTop As Single = 0.0F
    <XmlAttribute()> _
    Public PageSettings_MarginBottom As Single = 0.0F
    <XmlAttribute()> _
    Public PageSettings_Kind As Printing.PaperKind = Printing.PaperKind.Custom
    ''' <summary>
    ''' Text MaxWidth follows a height change only when ResetSize is True and the page is landscape,
    ''' since only then is height the across-page dimension. Deserialize recomputes MaxWidth after
    ''' loading, so the result does not depend on the order in which the serializer sets these
    ''' properties.
    ''' </summary>
    Private _height As Single = 1.5F
    <XmlAttribute()> _
    Public Property PageSettings_Height() As Single
        Get
            Return _height
        End Get
        Set(ByVal value As Single)
            _height = value
            If ResetSize Then
                For Each DrawableInstance As Drawable In Drawables
                    If TypeOf DrawableInstance Is DrawableText Then
                        If PageSettings_Landscape Then
                            CType(DrawableInstance, DrawableText).MaxWidth = (value * 96) + 25
                        End If
                    End If
                Next
            End If
        End Set
    End Property
    ''' <summary>
    ''' This mirrors the height setter for portrait pages: with ResetSize True, a width of 4 gives
    ''' text items a MaxWidth of 4 * 96 + 25 = 409.
    ''' </summary>
    Private _width As Single = 5.5F
    <XmlAttribute()> _
    Public Property PageSettings_Width() As Single
        Get
            Return _width
        End Get
        Set(ByVal value As Single)
            _width = value
            If ResetSize Then
                For Each DrawableInstance As Drawable In Drawables
                    If TypeOf DrawableInstance Is DrawableText Then
                        If Not PageSettings_Landscape Then
                            CType(DrawableInstance, DrawableText).MaxWidth = (value * 96) + 25
                        End If
                    End If
                Next
            End If
        End Set
    End Property
    ''' <summary>
    ''' Lets a caller change width or height without touching text MaxWidth. It defaults to True.
    ''' </summary>
    Private _resetSize As Boolean = True
    Property ResetSize() As Boolean
        Get
            Return _resetSize
        End Get
        Set(value As Boolean)
            _resetSize = value
        End Set
    End Property
    <XmlAttribute()> _
    Public PageSettings_CustomName As String = "Contoso Custom Label"
    ''' <summary>
    ''' The Single page dimensions become Integers through VB's round-half-to-even conversion, so
    ''' the default 5.5 x 1.5 reads back as 6 x 2. Setting this property forces the Custom paper
    ''' kind, then assigns width before height, and each setter runs its own MaxWidth update.
    ''' </summary>
    <XmlIgnore()> _
    Public Property DrawingSize() As Size
        Get
            Return New Size(PageSettings_Width, PageSettings_Height)
        End Get
        Set(ByVal value As Size)
            PageSettings_Kind = Printing.PaperKind.Custom
            PageSettings_Width = value.Width
            PageSettings_Height = value.Height
        End Set
    End Property
#End Region

    Private _SelectedDrawable As New DrawableCollection

    ''' <summary>
    ''' Assigning Nothing empties the current collection instead of storing Nothing, so the getter
    ''' never returns Nothing.
    ''' </summary>
    <XmlIgnore()> _
    Public Property SelectedDrawable() As DrawableCollection

        Get
            Return Me._SelectedDrawable
        End Get
        Set(ByVal value As DrawableCollection)
            If value Is Nothing Then
                Me._SelectedDrawable.Clear()
            Else
                Me._SelectedDrawable = value
            End If
        End Set

    End Property
    Private _isFromPrintPreview As Boolean = False
    Public Property IsFromPrintPreview() As Boolean

        Get
            Return Me._isFromPrintPreview
        End Get
        Set(ByVal value As Boolean)
            Me._isFromPrintPreview = value
        End Set

    End Property
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal backColor As Color)
        MyBase.New()
        Me.BackColor = backColor
    End Sub
    Public Sub New(ByVal backColor As Color, ByVal editMode As Boolean)
        MyBase.New()
        Me.BackColor = backColor
        Me.EditMode = editMode
    End Sub
    ''' <summary>
    ''' Makes a deep copy by serializing to memory and reading it back, so only XML-visible members
    ''' carry over. EditMode, ReportData, PrintMode, DrawingScale and the selection return to their
    ''' defaults. It does not run the post-load pass for text items that Deserialize runs.
    ''' </summary>
    Public Function Clone() As DrawablePicture

        Dim ms As New MemoryStream
        Dim xs As New XmlSerializer(GetType(DrawablePicture))

        xs.Serialize(ms, Me)

        ' Serialize leaves the stream positioned at its end. Without rewinding, Deserialize would
        ' find no data to read.
        ms.Position = 0

        Return CType(xs.Deserialize(ms), DrawablePicture)

    End Function
    'Public methods for user interaction
    Public Sub Add(ByVal newDrawable As Drawable)
        ' A text item gets its MaxWidth from the current orientation (553 with the default
        ' portrait page), and its WordWrap is switched off as it is added.
        If TypeOf newDrawable Is DrawableText Then
            If Not Me.PageSettings_Landscape Then
                CType(newDrawable, DrawableText).MaxWidth = (PageSettings_Width * 96) + 25
            Else
                CType(newDrawable, DrawableText).MaxWidth = (PageSettings_Height * 96) + 25
            End If
            CType(newDrawable, DrawableText).WordWrap = False
        End If
        ' Appending puts the new item on top, both for painting and for hit testing.
        Drawables.Add(newDrawable)
    End Sub
    Public Sub Remove(ByVal removeDrawable As Drawable)
        ' Remove also drops the item from the selection. Delete only takes it out of Drawables.
        SelectedDrawable.Remove(removeDrawable)
        Drawables.Remove(removeDrawable)
    End Sub
    ''' <summary>
    ''' Sets IsReadOnly on each item present now. Nothing in this class clears the flag.
    ''' </summary>
    Public Sub LockDrawing()
        For Each drawableItem As Drawable In Drawables
            drawableItem.IsReadOnly = True
        Next
    End Sub
    Public Function SelectObjectAt(ByVal X As Integer, ByVal Y As Integer, Optional ByVal AdditiveSelection As Boolean = False) As Boolean
        Dim topObject As Drawable = Nothing
        Dim currentDrawable As Drawable
        Dim i As Integer = Drawables.Count - 1
        ' The scan runs from the end because later items are painted over earlier ones. The first
        ' hit returns at once, so items underneath are never picked.
        While i >= 0
            currentDrawable = Drawables(i)

            If currentDrawable.IsAt(X, Y) Then

                topObject = currentDrawable

                ' Hitting an item that is already selected leaves the whole selection as it is and
                ' still returns True.
                If Not SelectedDrawable.Contains(topObject) Then

                    ' A non-additive hit clears both the collection and the flags. The newly added
                    ' item's IsSelected flag stays False, as SyncSelected left it, until
                    ' SyncSelected runs again.
                    If AdditiveSelection = False Then
                        SelectedDrawable.Clear()
                        SyncSelected()
                    End If

                    SelectedDrawable.Add(topObject)

                End If

                Return True

            End If

            i -= 1

        End While
        ' A miss clears the selection only in non-additive mode. An additive miss leaves the
        ' selection alone and still returns False.
        If AdditiveSelection = False Then
            SelectedDrawable.Clear()
            SyncSelected()
        End If
        Return False
    End Function
    Public Sub InitCanvas(ByVal g As Graphics)
        g.Clear(BackColor)
    End Sub
    ''' <summary>
    ''' Makes each IsSelected flag match SelectedDrawable. SelectAll and SelectNone change only the
    ''' flags, never the collection.
    ''' </summary>
    Public Sub SyncSelected()
        For Each drawableItem As Drawable In Drawables
            drawableItem.IsSelected = SelectedDrawable.Contains(drawableItem)
        Next
    End Sub
    Public Sub SelectAll()
        For Each drawableItem As Drawable In Drawables
            drawableItem.IsSelected = True
        Next
    End Sub
    Public Sub SelectNone()
        For Each drawableItem As Drawable In Drawables
            drawableItem.IsSelected = False
        Next
    End Sub
    ''' <summary>
    ''' Each item takes the picture's EditMode and is painted at scale 1.0 in list order. ReportData
    ''' is pushed only outside edit mode, so it is not overwritten while editing.
    ''' </summary>
    Public Sub Draw(ByVal g As Graphics, ByVal OverrideXScale As Single, ByVal OverrideYScale As Single)
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        For Each drawableItem As Drawable In Drawables
            drawableItem.EditMode = EditMode
            If Not EditMode Then
                drawableItem.ReportData = ReportData
            End If
            drawableItem.Draw(g, 1.0F)
        Next
    End Sub
    ''' <summary>
    ''' The plain values line up the targets against each other in Align. The To values align
    ''' against a page edge in Align, or against a given coordinate in AlignToEdge.
    ''' </summary>
    Public Enum AlignmentDirection
        Top = 0
        Bottom = 1
        Left = 2
        Right = 3
        HCenter = 4
        VCenter = 5
        ToTop = 6
        ToBottom = 7
        ToLeft = 8
        ToRight = 9
        ToHCenter = 10
        ToVCenter = 11
    End Enum
    ''' <summary>
    ''' The target moves to index 0, the backmost position. An item that was not in the list is
    ''' inserted there anyway.
    ''' </summary>
    Public Sub SendToBack(ByVal Target As Drawable)
        If Target IsNot Nothing Then
            Drawables.Remove(Target)
            Drawables.Insert(0, Target)
        End If
    End Sub
    ''' <summary>
    ''' Each target is moved to index 0 in turn, so the last one ends up backmost and the group's
    ''' order reverses. For example, targets [A, B] leave B first, then A.
    ''' </summary>
    Public Sub SendToBack(ByVal TargetList As DrawableCollection)
        If TargetList IsNot Nothing Then
            For Each d As Drawable In TargetList
                SendToBack(d)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Moves the target one step back. An item already at index 0 stays there, and an item not in
    ''' the list is ignored.
    ''' </summary>
    Public Sub SendBackwards(ByVal Target As Drawable)
        If Target IsNot Nothing Then
            Dim idx As Integer = Drawables.IndexOf(Target)
            If idx > -1 Then
                Drawables.Remove(Target)
                Drawables.Insert(Math.Max(idx - 1, 0), Target)
            End If
        End If
    End Sub
    Public Sub SendBackwards(ByVal TargetList As DrawableCollection)
        If TargetList IsNot Nothing Then
            For Each d As Drawable In TargetList
                SendBackwards(d)
            Next
        End If
    End Sub
    ''' <summary>
    ''' After Remove, Drawables.Count is one past the last index, so Insert appends the item. An
    ''' item not already present is appended too.
    ''' </summary>
    Public Sub BringToFront(ByVal Target As Drawable)
        If Target IsNot Nothing Then
            Drawables.Remove(Target)
            Drawables.Insert(Drawables.Count, Target)
        End If
    End Sub
    Public Sub BringToFront(ByVal TargetList As DrawableCollection)
        If TargetList IsNot Nothing Then
            For Each d As Drawable In TargetList
                BringToFront(d)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Count is read after the removal, so the last item goes back to the last slot. For example,
    ''' with 4 items and idx 3, Count is 3 and Min(4, 3) gives 3.
    ''' </summary>
    Public Sub BringForward(ByVal Target As Drawable)
        If Target IsNot Nothing Then
            Dim idx As Integer = Drawables.IndexOf(Target)
            If idx > -1 Then
                Drawables.Remove(Target)
                Drawables.Insert(Math.Min(idx + 1, Drawables.Count), Target)
            End If
        End If
    End Sub
    Public Sub BringForward(ByVal TargetList As DrawableCollection)
        If TargetList IsNot Nothing Then
            For Each d As Drawable In TargetList
                BringForward(d)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Unlike Remove, this leaves SelectedDrawable untouched.
    ''' </summary>
    Public Sub Delete(ByVal Target As Drawable)
        If Target IsNot Nothing Then
            Drawables.Remove(Target)
        End If
    End Sub
    Public Sub Delete(ByVal TargetList As DrawableCollection)
        If TargetList IsNot Nothing Then
            For Each d As Drawable In TargetList
                Delete(d)
            Next
        End If
    End Sub
    ''' <summary>
    ''' With fewer than two targets nothing happens, the To cases included. Each case keeps an
    ''' item's size by setting the far edge from the old extent before overwriting the near edge.
    ''' For example, under Top, items at Y 10 to 30 and 20 to 50 give firstPos 10, and the second
    ''' item becomes Y 10 to 40.
    ''' </summary>
    Public Sub Align(ByVal TargetList As DrawableCollection, ByVal Direction As AlignmentDirection)
        If TargetList IsNot Nothing Then
            If TargetList.Count >= 2 Then
                Select Case Direction
                    Case AlignmentDirection.Top
                        Dim firstPos As Integer = Integer.MaxValue
                        For Each d As Drawable In TargetList
                            firstPos = Math.Min(firstPos, d.Y1)
                        Next
                        For Each d As Drawable In TargetList
                            d.Y2 = firstPos + (d.Y2 - d.Y1)
                            d.Y1 = firstPos
                        Next
                    ' Moves each target to Y 0 while keeping its height.
                    Case AlignmentDirection.ToTop
                        For Each d As Drawable In TargetList
                            d.Y2 = 0 + (d.Y2 - d.Y1)
                            d.Y1 = 0
                        Next
                    ' Uses the largest Y2 among the targets as the shared bottom edge. The height
                    ' is kept by setting Y1 before Y2 changes.
                    Case AlignmentDirection.Bottom
                        Dim firstPos As Integer = Integer.MinValue
                        For Each d As Drawable In TargetList
                            firstPos = Math.Max(firstPos, d.Y2)
                        Next
                        For Each d As Drawable In TargetList
                            d.Y1 = firstPos - (d.Y2 - d.Y1)
                            d.Y2 = firstPos
                        Next
                    Case AlignmentDirection.ToBottom
                        ' This is the bottom of the page in drawing units, taken from the page
                        ' height: a 1.5 height gives 1.5 * 96 = 144.
                        Dim firstPos As Integer = PageSettings_Height * 96
                        For Each d As Drawable In TargetList
                            d.Y1 = firstPos - (d.Y2 - d.Y1)
                            d.Y2 = firstPos
                        Next
                    ' Does the same as Top but on X, using the smallest X1.
                    Case AlignmentDirection.Left
                        Dim firstPos As Integer = Integer.MaxValue
                        For Each d As Drawable In TargetList
                            firstPos = Math.Min(firstPos, d.X1)
                        Next
                        For Each d As Drawable In TargetList
                            d.X2 = firstPos + (d.X2 - d.X1)
                            d.X1 = firstPos
                        Next
                    Case AlignmentDirection.ToLeft
                        For Each d As Drawable In TargetList
                            d.X2 = 0 + (d.X2 - d.X1)
                            d.X1 = 0
                        Next
                    ' Uses the largest X2 as the shared right edge, so items at X 0 to 10 and 5 to
                    ' 40 both end at 40.
                    Case AlignmentDirection.Right
                        Dim firstPos As Integer = Integer.MinValue
                        For Each d As Drawable In TargetList
                            firstPos = Math.Max(firstPos, d.X2)
                        Next
                        For Each d As Drawable In TargetList
                            d.X1 = firstPos - (d.X2 - d.X1)
                            d.X2 = firstPos
                        Next
                    ' The right page edge is the page width times 96, so the default width of 5.5
                    ' gives 528.
                    Case AlignmentDirection.ToRight
                        Dim firstPos As Integer = PageSettings_Width * 96
                        For Each d As Drawable In TargetList
                            d.X1 = firstPos - (d.X2 - d.X1)
                            d.X2 = firstPos
                        Next
                    ' This case works on X coordinates: it averages the horizontal centres and
                    ' centres each item on that mean. The / operator yields a Double, and each
                    ' assignment to an Integer rounds half to even. For example, items at 0 to 10
                    ' and 20 to 40 have centres 5 and 30, so the mean 17.5 becomes 18, and the
                    ' items move to 13 to 23 and 8 to 28.
                    Case AlignmentDirection.VCenter
                        Dim firstPos As Integer = 0
                        For Each d As Drawable In TargetList
                            firstPos += d.X1 + ((d.X2 - d.X1) / 2)
                        Next
                        firstPos = firstPos / TargetList.Count
                        For Each d As Drawable In TargetList
                            Dim Pos As Integer = firstPos - ((d.X2 - d.X1) / 2)
                            d.X2 = Pos + (d.X2 - d.X1)
                            d.X1 = Pos
                        Next
                    ' This case does the same as the one above, but on Y coordinates.
                    Case AlignmentDirection.HCenter
                        Dim firstPos As Integer = 0
                        For Each d As Drawable In TargetList
                            firstPos += d.Y1 + ((d.Y2 - d.Y1) / 2)
                        Next
                        firstPos = firstPos / TargetList.Count
                        For Each d As Drawable In TargetList
                            Dim Pos As Integer = firstPos - ((d.Y2 - d.Y1) / 2)
                            d.Y2 = Pos + (d.Y2 - d.Y1)
                            d.Y1 = Pos
                        Next
                End Select
            End If
        End If
    End Sub
    ''' <summary>
    ''' One target is enough here. ReferenceEdge is a coordinate in drawing units, and the plain
    ''' directions match no case, so they do nothing.
    ''' </summary>
    Public Sub AlignToEdge(ByVal TargetList As DrawableCollection, ByVal Direction As AlignmentDirection, ByVal ReferenceEdge As Integer)
        If TargetList IsNot Nothing Then
            If TargetList.Count <> 0 Then
                Select Case Direction
                    Case AlignmentDirection.ToTop
                        Dim firstPos As Integer = ReferenceEdge
                        For Each d As Drawable In TargetList
                            d.Y2 = firstPos + (d.Y2 - d.Y1)
                            d.Y1 = firstPos
                        Next
                    Case AlignmentDirection.ToBottom
                        Dim firstPos As Integer = ReferenceEdge
                        For Each d As Drawable In TargetList
                            d.Y1 = firstPos - (d.Y2 - d.Y1)
                            d.Y2 = firstPos
                        Next
                    Case AlignmentDirection.ToLeft
                        Dim firstPos As Integer = ReferenceEdge
                        For Each d As Drawable In TargetList
                            d.X2 = firstPos + (d.X2 - d.X1)
                            d.X1 = firstPos
                        Next
                    Case AlignmentDirection.ToRight
                        Dim firstPos As Integer = ReferenceEdge
                        For Each d As Drawable In TargetList
                            d.X1 = firstPos - (d.X2 - d.X1)
                            d.X2 = firstPos
                        Next
                    ' Centres each target horizontally on ReferenceEdge. An odd width rounds half
                    ' to even: a reference of 100 with width 7 gives 96.5, which becomes 96, so
                    ' the item spans 96 to 103.
                    Case AlignmentDirection.ToVCenter
                        Dim firstPos As Integer = ReferenceEdge
                        For Each d As Drawable In TargetList
                            Dim Pos As Integer = firstPos - ((d.X2 - d.X1) / 2)
                            d.X2 = Pos + (d.X2 - d.X1)
                            d.X1 = Pos
                        Next
                    ' Centres each target vertically on ReferenceEdge, with the same rounding as
                    ' the horizontal case.
                    Case AlignmentDirection.ToHCenter
                        Dim firstPos As Integer = ReferenceEdge
                        For Each d As Drawable In TargetList
                            Dim Pos As Integer = firstPos - ((d.Y2 - d.Y1) / 2)
                            d.Y2 = Pos + (d.Y2 - d.Y1)
                            d.Y1 = Pos
                        Next
                End Select
            End If
        End If
    End Sub
    ''' <summary>
    ''' StringWriter reports UTF-16, so the XML declaration names utf-16. Only members without
    ''' XmlIgnore are written.
    ''' </summary>
    Public Function Serialize() As String
        Dim serialized As String = String.Empty
        Dim serializer As XmlSerializer = New XmlSerializer(GetType(DrawablePicture))
        Dim myWriter As New StringWriter
        serializer.Serialize(myWriter, Me)
        serialized = myWriter.ToString
        myWriter.Close()
        Return serialized
    End Function
    ''' <summary>
    ''' The reader prohibits DTDs and has no resolver, so input that carries a DTD fails instead of
    ''' being processed. Any failure is rethrown as a plain Exception whose message is the full text
    ''' of the original exception, with the original kept as the inner exception.
    ''' </summary>
    Public Shared Function Deserialize(ByVal SerializedInput As String) As DrawablePicture
        Dim ds As DrawablePicture = Nothing
        Try
            Dim deserializer As XmlSerializer = New XmlSerializer(GetType(DrawablePicture))
            Dim myreader As StringReader = New StringReader(SerializedInput)
            Dim readerSettings As New XmlReaderSettings()
            readerSettings.DtdProcessing = DtdProcessing.Prohibit
            readerSettings.XmlResolver = Nothing
            Dim safeReader As XmlReader = XmlReader.Create(myreader, readerSettings)
            ds = CType(deserializer.Deserialize(safeReader), DrawablePicture)

            ' After loading, each text item with WordWrap set is flagged with
            ' EvaluateNeedForWordWrap, and its MaxWidth is recomputed from the loaded orientation
            ' using the same formula as Add.
            For Each drawable As Drawable In ds.Drawables
                If TypeOf drawable Is DrawableText Then
                    If CType(drawable, DrawableText).WordWrap Then
                        CType(drawable, DrawableText).EvaluateNeedForWordWrap = True
                    End If
                    If Not ds.PageSettings_Landscape Then
                        CType(drawable, DrawableText).MaxWidth = (ds.PageSettings_Width * 96) + 25
                    Else
                        CType(drawable, DrawableText).MaxWidth = (ds.PageSettings_Height * 96) + 25
                    End If
                End If
            Next


            myreader.Close()
        Catch ex As Exception
            Throw New Exception(ex.ToString, ex)
        End Try
        Return ds
    End Function


End Class
