' Sets up the drawing surface, refreshes a group of charts, manages the item selection, builds
' animated GIFs and fills the chart with sample data. RefreshChart copies layout from the first
' chart in m_Charts to the others before redrawing. Move, resize and clear calls redraw the
' markers through SelectionRefresh only when m_blnAutoRefresh is set. SelectionGrow and
' SelectionReduce instead build a new list, recompute the selection bounds for each kept item and
' assign the list through ItemsSelected. CreateAnimatedGIF renders each frame with m_AnimateOne,
' quantizes Me.Image and splices the pieces into one GIF. The SampleData overloads assign random
' series, or for surface styles build them with SeriesFactory.
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization.Formatters.Binary

Imports CrossingChartsLibrary.CrossingCharts.APIManager

Namespace CrossingChartsLibrary
Partial Public Class CrossingCharts
    Inherits System.Windows.Forms.UserControl
    Implements ICloneable

    Public Sub PrepareGraphicsContext()
        Dim w, h As Integer
        ' Converts the surface size from pixels to points, so a 960-pixel-wide surface at 96 dpi
        ' gives 960 * 72 / 96 = 720 points. The Double result is rounded into the Integer.
        w = m_surface.Width * 72 / m_lngResolution
        h = m_surface.Height * 72 / m_lngResolution

        Dim objGraphics As Graphics
        objGraphics = Drawing.Graphics.FromImage(m_surface)
        ' The page unit is points so that drawing coordinates on this Graphics match the w and h
        ' passed to Prepare.
        objGraphics.PageUnit = Drawing.GraphicsUnit.Point
        Me._g.Prepare(objGraphics, w, h)

        ' Quality settings are applied after the new Graphics has been handed to _g.
        ToggleQuality(m_Quality)
    End Sub

#Region "Events"
#End Region

    Public Sub RefreshChart()
        ' m_Charts is 1-based, and item 1 is the template. Every chart has its left Y-axis width
        ' reset, and each later chart takes its margins, legend alignment, size and resolution
        ' from chart 1.
        m_blnCompositing = False
        For wnd = 1 To m_Charts.Count
            m_Charts.Item(wnd).YAxisCurrentWidth(STYLEYAXISLOCATION.STYLEYAXISLOCATION_LEFT) = 0
            If wnd > 1 Then
                m_Charts.Item(wnd).MarginLeft = m_Charts.Item(1).MarginLeft
                m_Charts.Item(wnd).MarginRight = m_Charts.Item(1).MarginRight
                m_Charts.Item(wnd).MarginTop = m_Charts.Item(1).MarginTop
                m_Charts.Item(wnd).MarginBottom = m_Charts.Item(1).MarginBottom
                m_Charts.Item(wnd).LegendAlignment = m_Charts.Item(1).LegendAlignment
                m_Charts.Item(wnd).Width = m_Charts.Item(1).Width
                m_Charts.Item(wnd).height = m_Charts.Item(1).height
                m_Charts.Item(wnd).Resolution = m_Charts.Item(1).Resolution
            End If
        Next
        ' Zoom parameters are checked only after all charts share the same size and margins, and
        ' then the graph is redrawn.
        ValidateZoomScaleParameters()
        m_RefreshGraph(True)
    End Sub

    Public ReadOnly Property IsPie() As Boolean
        Get
            Return m_lngStyle = STYLE2D3D.STYLE2D_DOUGHNUT _
                Or m_lngStyle = STYLE2D3D.STYLE2D_PIE _
                Or m_lngStyle = STYLE2D3D.STYLE3D_DOUGHNUT _
                Or m_lngStyle = STYLE2D3D.STYLE3D_PIE
        End Get
    End Property

    Public Property EnableRectangularSelectionOnDrag() As Boolean
        Get
            Return m_EnableRectangularSelectionOnDrag
        End Get
        Set(ByVal values As Boolean)
            m_EnableRectangularSelectionOnDrag = values
        End Set
    End Property

    <System.ComponentModel.Description("Allows adding new items to selection while pressing SHIFT key and moving the mouse over the chart.")> _
    Public Property EnableSelectItemsWithSHIFTKey() As Boolean
        Get
            Return m_EnableSelectItemsWithSHIFTKey
        End Get
        Set(ByVal values As Boolean)
            m_EnableSelectItemsWithSHIFTKey = values
        End Set
    End Property

    <System.ComponentModel.Description("Allows dragging chart items using the mouse while pressing Control key.")> _
    Public Property EnableDragItemsWithControlKey() As Boolean
        Get
            Return m_EnableDragItemsWithControl
        End Get
        Set(ByVal values As Boolean)
            m_EnableDragItemsWithControl = values
        End Set
    End Property

    <System.ComponentModel.Description("Allows dragging chart items using the mouse.")> _
    Public Property EnableDragItems() As Boolean
        Get
            Return m_EnableDragItems
        End Get
        Set(ByVal values As Boolean)
            m_EnableDragItems = values
        End Set
    End Property

    <System.ComponentModel.Description("Allows dragging chart items without requiring them to be selected first.")> _
    Public Property EnableDragItemsWithoutSelection() As Boolean
        Get
            Return m_EnableDragItemsWithoutSelection
        End Get
        Set(ByVal values As Boolean)
            m_EnableDragItemsWithoutSelection = values
        End Set
    End Property

    <System.ComponentModel.Description("Returns an ArrayList of ValueCaption objects corresponding to the entire selection")> _
    Public ReadOnly Property SelectionItems() As ArrayList
        Get
            Return m_ItemsSelected
        End Get
    End Property

    <System.ComponentModel.Description("Returns the ValueCaption object corresponding to the active cursor")> _
    Public ReadOnly Property ActiveItem() As ValueCaption
        Get
            Return m_caption
        End Get
    End Property

    Public Sub SelectionClear()
        ' VB's And does not short-circuit, so m_SelectionClear runs even when auto-refresh is off.
        ' The redraw happens only when it returns True and auto-refresh is on.
        If m_SelectionClear() And m_blnAutoRefresh Then SelectionRefresh()
    End Sub

    <System.ComponentModel.Description("Maximum number of items allowed in a single selection.")> _
    Public Property SelectionMaxCount() As Integer
        Get
            Return m_SelectionMaxCount
        End Get
        Set(ByVal values As Integer)
            m_SelectionMaxCount = values
        End Set
    End Property

    Public Sub SelectionMoveLeft(ByVal offset As Integer, ByVal wrap As Boolean)
        ' Left and right change the series offset, with left negative.
        m_SelectionOffset(-offset, 0, wrap)
        If m_blnAutoRefresh Then SelectionRefresh()
    End Sub

    Public Sub SelectionMoveRight(ByVal offset As Integer, ByVal wrap As Boolean)
        m_SelectionOffset(offset, 0, wrap)
        If m_blnAutoRefresh Then SelectionRefresh()
    End Sub

    Public Sub SelectionMoveUp(ByVal offset As Integer, ByVal wrap As Boolean)
        ' Up adds to the item offset and down subtracts from it, so moving up raises the item
        ' index.
        m_SelectionOffset(0, offset, wrap)
        If m_blnAutoRefresh Then SelectionRefresh()
    End Sub

    Public Sub SelectionMoveDown(ByVal offset As Integer, ByVal wrap As Boolean)
        m_SelectionOffset(0, -offset, wrap)
        If m_blnAutoRefresh Then SelectionRefresh()
    End Sub

    Public Sub SelectionMove(ByVal serieOffset As Integer, ByVal itemOffset As Integer, ByVal wrap As Boolean)
        m_SelectionOffset(serieOffset, itemOffset, wrap)
        If m_blnAutoRefresh Then SelectionRefresh()
    End Sub

    Public Sub SelectionGrow(ByVal amount As Integer)
        ' GetByItemIndex below needs m_vcc, so the graph is built first if it has not been built
        ' yet.
        If m_vcc Is Nothing Then m_RefreshGraph(True)

        Dim arrL As New ArrayList

        ' Incrementing amount makes each side extend by amount / 2. For amount = 1 it becomes 2,
        ' so each selected item adds the 3 by 3 block from s-1..s+1 and i-1..i+1.
        amount = amount + 1

        m_SelectionBoundClear()
        For Each objValue As ValueCaption In m_ItemsSelected
            If Not objValue Is Nothing Then
                Dim s As Integer
                Dim i As Integer
                s = objValue.seriesIndex
                i = objValue.itemIndex

                Dim a, b As Integer

                ' The Double results are rounded into Integer loop bounds.
                a = s - amount / 2
                b = s + amount / 2
                For ss = a To b
                    For ii As Integer = i - amount / 2 To i + amount / 2
                        ' Positions outside the grid are skipped. Every series is bounded by the
                        ' item count of series 0.
                        If (ss >= 0) And (ss < m_arrSeries.Length) And (ii >= 0) And (ii < m_arrSeries(0).Count) Then
                            Dim c As ValueCaption
                            c = m_vcc.GetByItemIndex(ss, ii)
                            ' A position covered by two selected items is added once. The bounds
                            ' are widened only for newly added positions.
                            If Not arrL.Contains(c) Then
                                arrL.Add(c)
                                m_SelectionBoundCheck(ss, ii)
                            End If
                        End If
                    Next
                Next
            End If
        Next
        ' The active cursor is cleared, and the new list replaces the selection through the
        ' ItemsSelected setter.
        m_caption = Nothing
        ItemsSelected = arrL
    End Sub

    Public Sub SelectionResize(ByVal serieFromOffset As Integer, ByVal serieToOffset As Integer, ByVal itemFromOffset As Integer, ByVal itemToOffset As Integer)
        m_SelectionResize(serieFromOffset, serieToOffset, itemFromOffset, itemToOffset)
        If m_blnAutoRefresh Then SelectionRefresh()
    End Sub

    Public Function SelectionContains(ByVal serieIndex As Integer, ByVal itemIndex As Integer) As Boolean
        Dim index As Integer
        ' The key packs the series into the upper bits. Series 2, item 5 gives 2 * 65536 + 5 =
        ' 131077, and keys stay distinct only while itemIndex is below 65536.
        index = (serieIndex << 16) + itemIndex
        Return m_DictSelectedItems.ContainsKey(index)
    End Function

    Public Function SelectionContains(ByVal serieIndex As Integer, ByVal itemIndex As Integer, ByRef vc As ValueCaption) As Boolean
        Dim index As Integer
        index = (serieIndex << 16) + itemIndex
        If m_DictSelectedItems.ContainsKey(index) Then
            ' The same packed key is passed to the single-argument GetByItemIndex. vc is left
            ' unchanged when the position is not selected.
            vc = m_vcc.GetByItemIndex(index)
            Return True
        End If
        Return False
    End Function

    Public Sub SelectionReduce()
        If m_vcc Is Nothing Then m_RefreshGraph(True)

        Dim arrL As New ArrayList

        m_SelectionBoundClear()
        ' Keeps only items whose four neighbours (series ±1 and item ±1) are all selected, so a
        ' selected 3 by 3 block shrinks to its centre. The checks read m_DictSelectedItems, which
        ' still holds the old selection because the new list is assigned only at the end.
        For Each objValue As ValueCaption In m_ItemsSelected
            If Not objValue Is Nothing Then
                Dim s As Integer
                Dim i As Integer
                s = objValue.seriesIndex
                i = objValue.itemIndex

                Dim addValue As Boolean = True
                ' An item in the first or last series, or at the first or last item index, has a
                ' missing neighbour and is always dropped. Once addValue is False, every later
                ' branch leaves it False.
                If s > 0 Then
                    If Not SelectionContains(s - 1, i) Then addValue = False
                Else
                    addValue = False
                End If
                If (addValue) And (s < m_arrSeries.Length - 1) Then
                    If Not SelectionContains(s + 1, i) Then addValue = False
                Else
                    addValue = False
                End If
                If (addValue) And (i > 0) Then
                    If Not SelectionContains(s, i - 1) Then addValue = False
                Else
                    addValue = False
                End If
                If (addValue) And (i < m_arrSeries(0).Count - 1) Then
                    If Not SelectionContains(s, i + 1) Then addValue = False
                Else
                    addValue = False
                End If

                If addValue Then
                    arrL.Add(objValue)
                    m_SelectionBoundCheck(s, i)
                End If
            End If
        Next
        m_caption = Nothing
        ItemsSelected = arrL
    End Sub

    Public Sub SelectionRefresh()
        Me.AdditionalMarkersManager.QuickRefresh()
    End Sub

    ''' <summary>
    ''' Builds the GIF by hand. Each frame is quantized to its own GIF, and its pieces are
    ''' copied into one output stream. It renders intFrames + 1 frames; for intFrames =
    ''' 4, the animation steps are 0, 25, 50, 75 and 100.
    ''' </summary>
    Public Function CreateAnimatedGIF(ByVal intFrames As Integer, ByVal intSpeed As Integer, ByVal blnLoop As Boolean, ByVal style As STYLEANIMATION) As Image
        Dim oStream As IO.MemoryStream
        Dim tempStream As New IO.MemoryStream()
        Dim arrOutput() As Byte
        Dim arrLoop() As Byte
        Dim arrGCE() As Byte
        Dim inbXLocation As Integer = 0
        Dim bw As IO.BinaryWriter

        oStream = New IO.MemoryStream()

        ReDim arrLoop(19)
        arrLoop(0) = 33                 ' 21
        arrLoop(1) = 255                ' FF
        arrLoop(2) = 11                 ' 0B
        arrLoop(3) = 78                 ' 4E
        arrLoop(4) = 69                 ' 45
        arrLoop(5) = 84                 ' 54
        arrLoop(6) = 83                 ' 53
        arrLoop(7) = 67                 ' 43
        arrLoop(8) = 65                 ' 41
        arrLoop(9) = 80                 ' 50
        arrLoop(10) = 69                ' 45
        arrLoop(11) = 50                ' 32
        arrLoop(12) = 46                ' 2E
        arrLoop(13) = 48                ' 30
        arrLoop(14) = 3                 ' 03
        arrLoop(15) = 1                 ' 01
        arrLoop(16) = 0                 ' 00
        arrLoop(17) = 0                 ' 00
        arrLoop(18) = 0                 ' 00

        ReDim arrGCE(8)
        arrGCE(0) = 33              ' 21
        arrGCE(1) = 249             ' F9
        arrGCE(2) = 4               ' 04
        arrGCE(3) = 9               ' 09
        ' The frame delay is split into low and high bytes. intSpeed = 300 gives 300 And 255 = 44
        ' and (300 And 65280) \ 256 = 1.
        arrGCE(4) = intSpeed And 255
        arrGCE(5) = (intSpeed And 65280) \ 256
        arrGCE(6) = 255             ' FF
        arrGCE(7) = 0               ' 00

        bw = New IO.BinaryWriter(oStream)

        Dim blnShowValues As Boolean
        ' The caller's setting is saved so that only the last frame shows values. On the final
        ' pass the flag is set back to True, which restores the original setting.
        blnShowValues = m_blnShowValues

        Dim i As Double
        i = 0
        ' Runs intFrames + 1 times, and i advances by 100 / intFrames after each frame.
        For inbXLocation = 0 To intFrames Step 1
            If blnShowValues Then
                m_blnShowValues = Not (inbXLocation <> intFrames)
            End If

            ' The frame drawn at step i is then read from Me.Image.
            m_AnimateOne(i, i, style, 1, False)

            i = i + 100 / intFrames

            Dim quantizer As ImageQuantization.OctreeQuantizer
            quantizer = New ImageQuantization.OctreeQuantizer(255, 8)

            ' Each frame gets its own quantization and is saved as a complete GIF into tempStream.
            ' tempStream is emptied at the end of each pass, so ToArray holds only the current
            ' frame.
            quantizer.Quantize(Me.Image).Save(tempStream, Imaging.ImageFormat.Gif)

            arrOutput = tempStream.ToArray

            If inbXLocation = 0 Then
                ' First frame, write header
                arrOutput(10) -= 128 'changes scene trailer to single trailer

                ' The first 13 bytes are the GIF header and logical screen descriptor. They are
                ' written once, from the first frame, with the loop block after them when blnLoop
                ' is set.
                bw.Write(arrOutput, 0, 13)
                If blnLoop Then bw.Write(arrLoop, 0, 19)
            End If

            ' Write frame
            bw.Write(arrGCE, 0, 8)
            ' The image descriptor (10 bytes) goes before the 768-byte colour table, which becomes
            ' the frame's local table. GDI+ writes a graphic control extension at 781 and the
            ' descriptor at 789, with the table at 13; libgdiplus writes the descriptor at 781,
            ' followed by its own local table. The image data follows the descriptor's table.
            Dim intDescriptor As Integer = If(arrOutput(781) = 33, 789, 781)
            ' Traced offsets: for GDI+ the descriptor is at 789 without a local table, so the
            ' table is read from 13 and the data from 789 + 10 = 799. For libgdiplus the
            ' descriptor is at 781, the table at 791 and the data at 791 + 768 = 1559.
            Dim intTable As Integer = If((arrOutput(intDescriptor + 9) And 128) = 128, intDescriptor + 10, 13)
            Dim intData As Integer = If(intTable = 13, intDescriptor + 10, intTable + 768)
            ' The descriptor's last byte is overwritten before it is copied, so the written
            ' descriptor matches the 768-byte table written after it.
            arrOutput(intDescriptor + 9) = 135
            bw.Write(arrOutput, intDescriptor, 10)
            bw.Write(arrOutput, intTable, 768)
            ' Each frame's file is copied up to, but not including, its last byte. The single ';'
            ' trailer is written only after the final frame.
            bw.Write(arrOutput, intData, arrOutput.Length - intData - 1)

            ' Check if complete
            If inbXLocation = intFrames Then
                bw.Write(";"c)
            End If

            ' Next
            tempStream.SetLength(0)
        Next

        ' oStream is left open, as Image.FromStream needs the stream for the lifetime of the
        ' returned image.
        CreateAnimatedGIF = Drawing.Image.FromStream(oStream)
        bw.Flush()

        Return CreateAnimatedGIF
    End Function

    Public Sub SampleData()
        Randomize()
        ' Rnd() lies in [0, 1), so Int(Rnd() * 3) + 1 gives 1 to 3 series, each with 5 values from
        ' 0 to 200.
        SampleData(Int(Rnd() * 3) + 1, 5, 0, 200)
    End Sub

    Private Function y(x As Double, z As Double) As Double
        ' In VB, ^ binds tighter than unary minus, so this is x * e^(-(x²) - (z²)).
        Return x * Math.Exp(-x ^ 2 - z ^ 2)
    End Function

    Public Sub SampleData(ByVal seriesCount As Integer, ByVal serieLength As Integer, ByVal dblMinValue As Double, ByVal dblMaxValue As Double)
        Randomize()

        If m_lngStyle = STYLE2D3D.STYLE2D_ACUM_FIXED _
        Or m_lngStyle = STYLE2D3D.STYLE2D_CANDLESTICK _
        Or m_lngStyle = STYLE2D3D.STYLE2D_HIGHLOW _
        Or m_lngStyle = STYLE2D3D.STYLE2D_HIGHLOWCLOSE _
        Or m_lngStyle = STYLE2D3D.STYLE2D_RADAR _
        Or m_lngStyle = STYLE2D3D.STYLE2D_SPLINE_AREA _
        Or m_lngStyle = STYLE2D3D.STYLE2D_STACKED_AREA _
        Or m_lngStyle = STYLE2D3D.STYLE3D_SPLINE_AREA _
        Or m_lngStyle = STYLE2D3D.STYLE3D_SPLINE_STACKED_AREA _
        Or m_lngStyle = STYLE2D3D.STYLE3D_STACKED_AREA _
        Or m_lngStyle = STYLE2D3D.STYLE3D_STACKED_BAR _
        Or m_lngStyle = STYLE2D3D.STYLE3D_STACKED_COLUMN _
        Or m_lngStyle = STYLE2D3D.STYLE2D_TORNADO _
        Or m_lngStyle = STYLE2D3D.STYLE2D_PICTURES Then
            ' For these styles the lower bound is forced to 0, so generated values are never
            ' negative.
            dblMinValue = 0
        End If


        Select Case m_lngStyle
            Case STYLE2D3D.STYLE3D_XYZ_SURFACE
                m_blnDataTable = False
                m_blnLegend = False
                m_YAxisNumericFormat = "0.00"
                m_XAxisNumericFormat = "0.00"
                m_ZAxisNumericFormat = "0.00"
                Me.m_SurfaceBrushStyle = New System.Drawing.SolidBrush(Color.LightGreen)

                With New SeriesFactory
                    ' Samples the function y over x and z from -2 to 2 in steps of 0.2.
                    .AddPoints(-2, 2, 0.2, -2, 2, 0.2, AddressOf y)
                    .ApplyTo(Me)
                    Me.SetAllSeriesLineStyle(m_penBlack)
                    Me.WallsBackStyle = STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_SOLID
                    Me.WallsBackColorPrincipal = Color.White
                End With
            Case STYLE2D3D.STYLE3D_XYZ_SURFACE_TRIANGLE
                m_blnDataTable = False
                m_blnLegend = False
                m_YAxisNumericFormat = "0"
                m_XAxisNumericFormat = "0"
                m_ZAxisNumericFormat = "0"
                Me.m_SurfaceBrushStyle = New System.Drawing.SolidBrush(Color.LightGreen)
                Me.m_SurfaceBrushMinBrightness = 30

                With New SeriesFactory
                    Dim x, z As Integer
                    ' A 21 by 21 grid of 0 to 100 in steps of 5 gives 441 points.
                    For x = 0 To 100 Step 5
                        For z = 0 To 100 Step 5
                            Dim y As Integer
                            ' Builds a noisy cone 30 high centred at (50, 50). At (0, 0) the
                            ' distance is about 70.7, so y goes negative and is clipped to 0. The
                            ' local Integer y hides the function y inside this block.
                            y = 30 - System.Math.Sqrt((x - 50) * (x - 50) + (z - 50) * (z - 50)) + Rnd() * 5
                            If y < 0 Then y = 0
                            .AddPoint(x, y, z)
                        Next z
                    Next x
                    .GenerateMesh()
                    .ApplyTo(Me)
                    Me.SetAllSeriesLineStyle(m_penBlack)
                    Me.WallsBackStyle = STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_SOLID
                    Me.WallsBackColorPrincipal = Color.White
                End With
            Case Else
                If m_lngStyle = STYLE2D3D.STYLE3D_XYZ_MESH Then
                    m_blnDataTable = False
                    m_blnLegend = False
                End If

                Dim d = dblMaxValue - dblMinValue
                ' The number of values per point depends on the style. A dimension of 1 stores a
                ' plain Double, 2 to 4 store Double arrays, and any other dimension adds nothing
                ' for that point.
                Dim dimension = chartDimensions(Array.IndexOf(values, m_lngStyle))
                Dim tmpSer(seriesCount - 1) As ArrayList
                For leg As Integer = 0 To seriesCount - 1
                    tmpSer(leg) = New ArrayList
                    For serie = 1 To serieLength
                        If (m_lngStyle = STYLE2D3D.STYLE2D_XY_DATETIME) Or (m_lngStyle = STYLE2D3D.STYLE2D_XY_LINE_DATETIME) Then
                            ' Date styles store an Object pair: a date up to 100 days from now and
                            ' a value in range.
                            tmpSer(leg).Add(New Object() {DateTime.Now.AddDays(Rnd() * 100), Rnd() * d + dblMinValue})
                        ElseIf m_lngStyle = STYLE2D3D.STYLE2D_XY_SPLINE_DEV Then
                            ' Spline deviation points hold x and y in range plus a third value
                            ' from 5 to 15.
                            tmpSer(leg).Add(New Double() {Rnd() * d + dblMinValue, Rnd() * d + dblMinValue, Rnd() * 10 + 5})
                        Else
                            Select Case dimension
                                Case 1
                                    tmpSer(leg).Add(Rnd() * d + dblMinValue)
                                Case 2
                                    tmpSer(leg).Add(New Double() {Rnd() * d + dblMinValue, Rnd() * d + dblMinValue})
                                Case 3
                                    tmpSer(leg).Add(New Double() {Rnd() * d + dblMinValue, Rnd() * d + dblMinValue, Rnd() * d + dblMinValue})
                                Case 4
                                    tmpSer(leg).Add(New Double() {Rnd() * d + dblMinValue, Rnd() * d + dblMinValue, Rnd() * d + dblMinValue, Rnd() * d + dblMinValue})
                            End Select
                        End If
                    Next
                Next
                ' All series are built locally and assigned in a single step through Series.
                Series = tmpSer
        End Select
    End Sub

    Public Sub SampleData(ByVal seriesCount As Integer,
                          ByVal serieLength As Integer,
                          ByVal datMinDate As DateTime,
                          ByVal datMaxDate As DateTime,
                          ByVal dblMinValue As Double,
                          ByVal dblMaxValue As Double)

        Randomize()
        Dim d = dblMaxValue - dblMinValue
        ' Dates are spread evenly in ticks between the two bounds. For a 10-day span, Rnd() = 0.5
        ' gives a date 5 days after datMinDate, with the Double converted to Long for the DateTime
        ' constructor.
        Dim e As Double = datMaxDate.Ticks - datMinDate.Ticks
        Dim tmpSer(seriesCount - 1) As ArrayList
        For leg As Integer = 0 To seriesCount - 1
            tmpSer(leg) = New ArrayList
            For serie = 1 To serieLength
                tmpSer(leg).Add(New Object() {New DateTime(datMinDate.Ticks + Rnd() * e), Rnd() * d + dblMinValue})
            Next
        Next
        Series = tmpSer
    End Sub

    Public Sub SampleChart()
        ' Passes -1 to the overload, which decides what that value selects.
        SampleChart(-1)
    End Sub
End Class
End Namespace
