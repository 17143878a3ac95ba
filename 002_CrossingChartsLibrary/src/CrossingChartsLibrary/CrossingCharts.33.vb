Imports System.Threading.Thread
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports System.ComponentModel.TypeDescriptor
Imports System.Runtime.CompilerServices
Imports Microsoft.Win32


Namespace CrossingChartsLibrary


Partial Public Class CrossingCharts : Inherits UserControl : Implements ICloneable


    Private Function m_SelectionAddValueCaption(ByVal hotSpot As ValueCaption, Optional ByVal blnOnlyAdd As Boolean = False) As Boolean

        Dim blnWasSelected As Boolean = False
        Dim blnUpdated As Boolean = False

        For Each vc As ValueCaption In m_ItemsSelected

            ' Items match on series and item index only. dictIndex is not compared.
            If vc.seriesIndex = hotSpot.seriesIndex And vc.itemIndex = hotSpot.itemIndex Then
                If Not blnOnlyAdd Then
                    ' Clicking an already selected item removes it. With blnOnlyAdd the item stays
                    ' selected and nothing changes.
                    m_ItemsSelected.Remove(vc)
                    ' m_ItemsSelected and m_DictSelectedItems are kept in step, so every add or
                    ' remove touches both.
                    m_DictSelectedItems.Remove(vc.dictIndex)
                    blnUpdated = True
                    ' datasource update 21 Mar 2008
                    If Not m_DataSource Is Nothing Then
                        Try
                            ' The flag is raised only around the grid write and lowered in
                            ' Finally. It is therefore cleared even when the row or cell index
                            ' does not exist in the grid, and such errors are ignored.
                            m_blnDataSourceUpdating = True
                            ' in any case deselect item
                            If m_DataSourceMode = DATASOURCE_SCHEME.XY Then
                                ' In XY mode one item is one grid row. Otherwise the series is the
                                ' row and the item is the cell.
                                m_DataSource.Rows(vc.itemIndex).Selected = False
                            Else
                                m_DataSource.Rows(vc.seriesIndex).Cells(vc.itemIndex).Selected = False
                            End If
                        Catch ex As System.Exception
                            ' do nothing
                        Finally
                            m_blnDataSourceUpdating = False
                        End Try
                    End If
                End If
                blnWasSelected = True
                ' Only the first match is handled. The loop is left straight after the Remove
                ' instead of stepping on over the changed list.
                Exit For
            End If

        Next

        ' Records whether the item was already selected, including when blnOnlyAdd kept it in
        ' place.
        m_blnValueCaptionClickedWasSelected = blnWasSelected
        ' An unselected item is refused once the count has reached m_SelectionMaxCount. In that
        ' case no grid cell changes and the return is False.
        If Not blnWasSelected And m_ItemsSelected.Count < m_SelectionMaxCount Then
            m_ItemsSelected.Add(hotSpot)
            m_DictSelectedItems.Add(hotSpot.dictIndex, hotSpot)
            ' finalcheck
            m_SelectionBoundCheck(hotSpot.seriesIndex, hotSpot.itemIndex)
            blnUpdated = True
            ' datasource update 21 Mar 2008
            If Not m_DataSource Is Nothing Then
                Try
                    m_blnDataSourceUpdating = True
                    If m_DataSourceMode = DATASOURCE_SCHEME.XY Then
                        m_DataSource.Rows(hotSpot.itemIndex).Selected = True
                    Else
                        m_DataSource.Rows(hotSpot.seriesIndex).Cells(hotSpot.itemIndex).Selected = True
                    End If
                Catch ex As System.Exception
                    ' do nothing
                Finally
                    m_blnDataSourceUpdating = False
                End Try
            End If
        End If

        ' True when an item was removed or added. False when the item was already selected with
        ' blnOnlyAdd, or when the count limit refused it.
        Return blnUpdated

    End Function


    ' kind of parameters free dialogs
    ' - moves selected points by specified parameters
    Private Sub m_ItemsSelected_MultiplyBy(ByVal dx As Double, ByVal dy As Double, ByVal xMinCap As Double, ByVal xMaxCap As Double, ByVal yMinCap As Double, ByVal yMaxCap As Double)

        ' Scales every unlocked selected point and passes each product through Clamp with the
        ' matching caps. For an XY point (4, 2) with dx 1.5 and dy 3, the values passed are 6 and
        ' 6. Locked items are left out and not sent to DataSourceUpdate.
        Try
            ' The flag stays raised over the whole loop, the recalculation, the redraw and
            ' DoEvents. Any exception ends the work silently: points already changed stay changed,
            ' and recalculation and redraw are skipped.
            m_blnDataSourceUpdating = True
            For Each vc As ValueCaption In m_ItemsSelected
                Dim n As Integer = vc.seriesIndex
                Dim m As Integer = vc.itemIndex
                If Not ItemIsLocked(n, m) Then
                    ' Array points are rebuilt as a new array, never changed in place. Bubble,
                    ' spline-dev and 3D scatter/line styles scale x and y and keep element 2.
                    ' Mesh, surface and datetime styles scale only y. XY styles keep only two
                    ' elements. Any other style leaves the point unchanged.
                    If IsArray(m_arrSeries(n)(m)) Then
                        Select Case m_lngStyle
                            Case STYLE2D3D.STYLE2D_BUBBLE, STYLE2D3D.STYLE2D_XY_SPLINE_DEV
                                Dim _dblX2 As Double
                                Dim _dblY2 As Double
                                _dblX2 = Clamp(m_arrSeries(n)(m)(0) * dx, xMinCap, xMaxCap)
                                _dblY2 = Clamp(m_arrSeries(n)(m)(1) * dy, yMinCap, yMaxCap)
                                m_arrSeries(n)(m) = New Object() {_dblX2, _dblY2, m_arrSeries(n)(m)(2)}
                            Case STYLE2D3D.STYLE2D_XY, STYLE2D3D.STYLE2D_XY_SPLINE, STYLE2D3D.STYLE2D_XY_LINE
                                Dim _dblX, _dblY As Double
                                _dblX = Clamp(m_arrSeries(n)(m)(0) * dx, xMinCap, xMaxCap)
                                _dblY = Clamp(m_arrSeries(n)(m)(1) * dy, yMinCap, yMaxCap)
                                m_arrSeries(n)(m) = New Object() {_dblX, _dblY}
                            Case STYLE2D3D.STYLE3D_XYZ_MESH, STYLE2D3D.STYLE3D_XYZ_SURFACE
                                Dim _dblY As Double
                                _dblY = Clamp(m_arrSeries(n)(m)(1) * dy, yMinCap, yMaxCap)
                                m_arrSeries(n)(m) = New Object() {m_arrSeries(n)(m)(0), _dblY, m_arrSeries(n)(m)(2)}
                            Case STYLE2D3D.STYLE2D_XY_DATETIME, STYLE2D3D.STYLE2D_XY_LINE_DATETIME
                                Dim _dblY As Double
                                _dblY = Clamp(m_arrSeries(n)(m)(1) * dy, yMinCap, yMaxCap)
                                m_arrSeries(n)(m) = New Object() {m_arrSeries(n)(m)(0), _dblY}
                            Case STYLE2D3D.STYLE3D_XYZ_SCATTER, STYLE2D3D.STYLE3D_XYZ_LINE
                                Dim _dblX, _dblY As Double
                                _dblX = Clamp(m_arrSeries(n)(m)(0) * dx, xMinCap, xMaxCap)
                                _dblY = Clamp(m_arrSeries(n)(m)(1) * dy, yMinCap, yMaxCap)
                                m_arrSeries(n)(m) = New Object() {_dblX, _dblY, m_arrSeries(n)(m)(2)}
                            Case Else
                                ' unsupported
                        End Select
                    Else
                        ' A plain value is scaled by dy only; dx has no effect on it.
                        Dim _dblY As Double = Clamp(m_arrSeries(n)(m) * dy, yMinCap, yMaxCap)
                        m_arrSeries(n)(m) = _dblY
                    End If
                    ' datasource update 21 Mar 2008
                    DataSourceUpdate(n, m, m_arrSeries(n)(m))
                End If
            Next
            ' recompute caption
            m_caption = Nothing
            ' force as follows
            m_blnComputedDoublesValid = False
            ' Recalculation and redraw run once, after every point has changed.
            m_DoCalc()
            m_RefreshGraph(True)
            ' release events
            Application.DoEvents()
        Catch ex As Exception
        Finally
            ' Cleared only after DoEvents has processed pending messages.
            m_blnDataSourceUpdating = False
        End Try

    End Sub


    ' kind of parameters free dialogs
    ' - moves selected points by specified parameters
    Private Sub m_ItemsSelected_Add(ByVal dx As Double, ByVal dy As Double, ByVal xMinCap As Double, ByVal xMaxCap As Double, ByVal yMinCap As Double, ByVal yMaxCap As Double)

        ' Works like the multiply version but adds dx and dy. For a point (4, 2) with dx -1.5 and
        ' dy 0.5, the values passed to Clamp are 2.5 and 2.5. A plain value gets dy only, and
        ' locked items are skipped.
        Try
            m_blnDataSourceUpdating = True
            For Each vc As ValueCaption In m_ItemsSelected
                Dim n As Integer = vc.seriesIndex
                Dim m As Integer = vc.itemIndex
                If Not ItemIsLocked(n, m) Then
                    If IsArray(m_arrSeries(n)(m)) Then
                        Select Case m_lngStyle
                            Case STYLE2D3D.STYLE2D_BUBBLE, STYLE2D3D.STYLE2D_XY_SPLINE_DEV
                                Dim _dblX2 As Double
                                Dim _dblY2 As Double
                                _dblX2 = Clamp(m_arrSeries(n)(m)(0) + dx, xMinCap, xMaxCap)
                                _dblY2 = Clamp(m_arrSeries(n)(m)(1) + dy, yMinCap, yMaxCap)
                                m_arrSeries(n)(m) = New Object() {_dblX2, _dblY2, m_arrSeries(n)(m)(2)}
                            Case STYLE2D3D.STYLE2D_XY, STYLE2D3D.STYLE2D_XY_SPLINE, STYLE2D3D.STYLE2D_XY_LINE
                                Dim _dblX, _dblY As Double
                                _dblX = Clamp(m_arrSeries(n)(m)(0) + dx, xMinCap, xMaxCap)
                                _dblY = Clamp(m_arrSeries(n)(m)(1) + dy, yMinCap, yMaxCap)
                                m_arrSeries(n)(m) = New Object() {_dblX, _dblY}
                            Case STYLE2D3D.STYLE3D_XYZ_MESH, STYLE2D3D.STYLE3D_XYZ_SURFACE
                                Dim _dblY As Double
                                _dblY = Clamp(m_arrSeries(n)(m)(1) + dy, yMinCap, yMaxCap)
                                m_arrSeries(n)(m) = New Object() {m_arrSeries(n)(m)(0), _dblY, m_arrSeries(n)(m)(2)}
                            Case STYLE2D3D.STYLE2D_XY_DATETIME, STYLE2D3D.STYLE2D_XY_LINE_DATETIME
                                Dim _dblY As Double
                                _dblY = Clamp(m_arrSeries(n)(m)(1) + dy, yMinCap, yMaxCap)
                                m_arrSeries(n)(m) = New Object() {m_arrSeries(n)(m)(0), _dblY}
                            Case STYLE2D3D.STYLE3D_XYZ_SCATTER, STYLE2D3D.STYLE3D_XYZ_LINE
                                Dim _dblX, _dblY As Double
                                _dblX = Clamp(m_arrSeries(n)(m)(0) + dx, xMinCap, xMaxCap)
                                _dblY = Clamp(m_arrSeries(n)(m)(1) + dy, yMinCap, yMaxCap)
                                m_arrSeries(n)(m) = New Object() {_dblX, _dblY, m_arrSeries(n)(m)(2)}
                            Case Else
                                ' unsupported
                        End Select
                    Else
                        Dim _dblY As Double = Clamp(m_arrSeries(n)(m) + dy, yMinCap, yMaxCap)
                        m_arrSeries(n)(m) = _dblY
                    End If
                    ' datasource update 21 Mar 2008
                    DataSourceUpdate(n, m, m_arrSeries(n)(m))
                End If
            Next
            ' recompute caption
            m_caption = Nothing
            ' force as follows
            m_blnComputedDoublesValid = False
            m_DoCalc()
            m_RefreshGraph(True)
            ' release events
            Application.DoEvents()
        Catch ex As Exception
        Finally
            ' Cleared only after DoEvents has processed pending messages, and also when an
            ' exception was swallowed.
            m_blnDataSourceUpdating = False
        End Try

    End Sub


    ''' <summary>
    ''' Reinitializes every varibles to defaults excepted datasource
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Reset(ByVal clearData As Boolean)

        ' new instance
        Dim objNew As New CrossingCharts
        ' bind new to me
        Dim objNewBinding As System.ComponentModel.PropertyDescriptorCollection = GetProperties(objNew)
        ' bind acutally
        Dim objCurrentBinding As System.ComponentModel.PropertyDescriptorCollection = GetProperties(Me)
        ' Copies every writable property declared on CrossingCharts from a fresh instance onto
        ' this one. Inherited UserControl properties are not touched. Series is kept unless
        ' clearData is True.
        Dim blnAutoRefresh As Boolean = m_blnAutoRefresh
        ' Both flags force the next draw to recompute from the reset settings.
        m_blnDirtyParameters = True
        m_blnComputedDoublesValid = False

        ' Auto-refresh is held off during the copy. The saved value is written back afterwards,
        ' replacing whatever the copy set, and one RefreshChart follows only if it was on.
        m_blnAutoRefresh = False
        For Each objPD As System.ComponentModel.PropertyDescriptor In objNewBinding

            If (clearData Or objPD.Name <> "Series") And Not objPD.IsReadOnly And objPD.ComponentType.Name = "CrossingCharts" Then
                ' copy to instance
                If objCurrentBinding.Contains(objPD) = True Then

                    objCurrentBinding.Item(objPD.Name).SetValue(Me, objPD.GetValue(objNew))

                End If
            End If
        Next
        m_blnAutoRefresh = blnAutoRefresh

        If m_blnAutoRefresh Then
            RefreshChart()
        End If

    End Sub


    ''' <summary>
    ''' Clone this this instance
    ''' </summary>
    ''' <returns>New instance (Object). An explicit cast (CType(obj as CrossingCharts) is requested.</returns>
    ''' <remarks>
    ''' Inclue all propertie values as Color,Legend caption,Gradient properties,etc. Also clone datasource.
    ''' </remarks>
    Public Function Clone() As Object Implements ICloneable.Clone

        ' hastable that contains every properties values
        Dim objProperties As New Hashtable
        ' instance where values to be transfered
        Dim objNew As New CrossingCharts With {.AutoRefresh = False}
        ' bind 
        Dim objPC As System.ComponentModel.PropertyDescriptorCollection = GetProperties(Me)
        ' Captures every property whose type is serializable, then sets each one on a new instance
        ' created with AutoRefresh off. Properties whose getter or setter throws are skipped.
        Dim objPC2 As System.ComponentModel.PropertyDescriptorCollection
        Dim flag As Boolean
        ' bind
        For Each objPD As System.ComponentModel.PropertyDescriptor In objPC
            ' if type xyz serializable then proj memento
            Try
                If objPD.PropertyType.IsSerializable Then
                    objProperties.Add(
                        objPD.Name,
                        objPD.GetValue(Me)
                    )

                End If
            Catch ex As System.Exception
                ' uses system exclusion
            End Try
        Next

        ' adjuste from memento
        objPC2 = GetProperties(objNew)
        For Each objPD As System.ComponentModel.PropertyDescriptor In objPC2
            If objProperties.Contains(objPD.Name) Then
                Dim objX As Object = objProperties.Item(objPD.Name)
                Try
                    ' prevent from autorefresh= true, because flag is available only at dessign time
                    If objPD.Name = "AutoRefresh" Then
                        ' AutoRefresh is applied last, after all other values, so their setters
                        ' run with it off. If it was not captured, it ends up False.
                        flag = CBool(objX)
                    Else
                        objPD.SetValue(objNew, objX)
                    End If

                Catch ex As System.Exception
                    ' donot consider this properties 
                End Try
            End If
        Next

        ' set instance
        objNew.AutoRefresh = flag
        ' Returned as Object, so callers must cast to CrossingCharts.
        Return objNew


    End Function


#Region "Zoom & Scale etc..."


    ''' <summary>
    ''' Does nothing unless zoom is enabled. Each axis not in a fixed or custom-interval mode takes
    ''' the series extents as its scale bounds. The X axis also keeps a fixed datetime range, and
    ''' both its datetime and numeric bounds are set.
    ''' </summary>
    Private Sub ValidateZoomScaleParameters()
        ' ignore existing autoscaling values (from caption) in this case LowLevel=DoublesMax-Depth for instance
        ' but limit x/y Axis by maximum doubles values in this case Namely axis depth.
        If m_ZoomEnabled Then
            ' maximum Width
            If m_XAxisScaleMode <> SCALEMODE.SCALEMODE_FIXED And m_XAxisScaleMode <> SCALEMODE.SCALEMODE_FIXED_DATETIME And m_XAxisScaleMode <> SCALEMODE.SCALEMODE_CUSTOM_INTERVALS Then
                m_XAxisScaleMinimumDateTime = m_XAxisMinDateTime
                m_XAxisScaleMaximumDateTime = m_XAxisMaxDateTime
                m_XAxisScaleMinimumNumeric = m_dblSeriesMinX
                m_XAxisScaleMaximumNumeric = m_dblSeriesMaxX
            End If
            ' maximum Height
            If m_YAxisScaleMode <> SCALEMODE.SCALEMODE_FIXED And m_YAxisScaleMode <> SCALEMODE.SCALEMODE_CUSTOM_INTERVALS Then
                m_YAxisScaleMinimum = m_dblSeriesMinY
                m_YAxisScaleMaximum = m_dblSeriesMaxY
            End If
            ' maximum Depth
            If m_ZAxisScaleMode <> SCALEMODE.SCALEMODE_FIXED And m_ZAxisScaleMode <> SCALEMODE.SCALEMODE_CUSTOM_INTERVALS Then
                m_ZAxisScaleMinimumNumeric = m_dblSeriesMinZ
                m_ZAxisScaleMaximumNumeric = m_dblSeriesMaxZ
            End If
        End If
    End Sub


    Public Property ZoomEnabled() As Boolean
        Get
            Return m_ZoomEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_ZoomEnabled = Value
            If Value Then
                ValidateParameters()
                ValidateZoomScaleParameters()
                RemoveHandler timerZoom.Tick, AddressOf TimerEventProcessor
                AddHandler timerZoom.Tick, AddressOf TimerEventProcessor
                ' The timer fires every 10 ms. Disabling zoom only stops it.
                timerZoom.Interval = 10
                timerZoom.Start()
            Else
                timerZoom.Enabled = False
            End If
        End Set
    End Property
  
    Private Sub TimerEventProcessor(ByVal myObject As Object, ByVal myEventArgs As EventArgs)

        Dim blnCurrentZoomLocked As Boolean

        ' Each tick halves the remaining gap. With factor 1, target 5 and ZoomInterval 0.5, the
        ' factor goes 3, 4, 4.5, 4.75 and so on. It stops moving once the gap is no more than
        ' 0.05, which takes 7 moving ticks.
        If Math.Abs(m_ZoomTargetFactor - m_ZoomFactor) > m_ZoomInterval / 10 Then
            m_ZoomFactor += (m_ZoomTargetFactor - m_ZoomFactor) / 2
            ' The factor is held within ZoomInterval to 90. The target is snapped along with it,
            ' so the next tick does not pull the factor out of range again.
            If m_ZoomFactor < m_ZoomInterval Then
                m_ZoomTargetFactor = m_ZoomInterval
                m_ZoomFactor = m_ZoomInterval
            ElseIf m_ZoomFactor > 90 Then
                m_ZoomTargetFactor = 90
                m_ZoomFactor = 90
            End If
            blnCurrentZoomLocked = True
        End If


        If Math.Abs(m_ZoomTargetOffsetX - m_ZoomOffsetX) > 1 Then
            m_ZoomOffsetX += (m_ZoomTargetOffsetX - m_ZoomOffsetX) / 2
            blnCurrentZoomLocked = True
        End If

        If Math.Abs(m_ZoomTargetOffsetY - m_ZoomOffsetY) > 1 Then
            m_ZoomOffsetY += (m_ZoomTargetOffsetY - m_ZoomOffsetY) / 2
            blnCurrentZoomLocked = True
        End If

        If Math.Abs(m_ZoomTargetOffsetZ - m_ZoomOffsetZ) > 1 Then
            m_ZoomOffsetZ += (m_ZoomTargetOffsetZ - m_ZoomOffsetZ) / 2
            blnCurrentZoomLocked = True
        End If

        ' Frames drawn while anything is still moving use HighSpeed smoothing. m_ZoomOldChanges
        ' remembers that the last frame was drawn that way.
        If blnCurrentZoomLocked Then
            ' quick zoom
            Dim oldQuality As SmoothingMode = m_Quality
            m_Quality = SmoothingMode.HighSpeed
            ' removing caption solve wrong zoom cancelling when autoscale
            m_caption = Nothing
            ' force as follows
            m_blnComputedDoublesValid = False
            m_RefreshGraph(True)
            m_Quality = oldQuality
            m_ZoomOldChanges = True
        Else
            ' The first tick with nothing left to move redraws once at the saved quality. Later
            ' idle ticks only refresh markers when blnRefreshTraceLine is set.
            If m_ZoomOldChanges Then
                m_RefreshGraph(True)
                ' best quality step finally
                m_ZoomOldChanges = False
            Else
                If blnRefreshTraceLine Then
                    Me.AdditionalMarkersManager.QuickRefresh()
                End If

            End If
        End If
    End Sub


    ''' <summary>
    ''' ZoomInterval is the smallest zoom factor allowed. Divided by 10, it is also the gap below
    ''' which the factor stops moving. No range is checked here.
    ''' </summary>
    Public Property ZoomInterval() As Double
        Get
            Return m_ZoomInterval
        End Get
        Set(ByVal Value As Double)
            m_ZoomInterval = Value
        End Set
    End Property

    Public Property ZoomFactor() As Double
        Get
            Return m_ZoomFactor
        End Get
        Set(ByVal Value As Double)
            ' Only the target changes here. The getter keeps returning the current factor until
            ' the timer moves it, and the value never moves while the timer is stopped.
            m_ZoomTargetFactor = Value
        End Set
    End Property

    Public Property ZoomOffsetX() As Double
        Get
            Return m_ZoomOffsetX
        End Get
        Set(ByVal Value As Double)
            ' Sets the current offset, not the target. While the zoom timer runs and
            ' m_ZoomTargetOffsetX differs by more than 1, each tick eases this value back toward
            ' that target.
            m_ZoomOffsetX = Value
        End Set
    End Property

    Public Property ZoomMode() As ZOOM_MODE
        Get
            Return m_ZoomMode
        End Get
        Set(ByVal Value As ZOOM_MODE)
            ' Setting the mode does not redraw.
            m_ZoomMode = Value
        End Set
    End Property

    Public Property ZoomOffsetY() As Double
        Get
            Return m_ZoomOffsetY
        End Get
        Set(ByVal Value As Double)
            ' Sets the current offset only; the timer eases it back toward m_ZoomTargetOffsetY
            ' when they differ by more than 1.
            m_ZoomOffsetY = Value
        End Set
    End Property

    Public Property ZoomOffsetZ() As Double
        Get
            Return m_ZoomOffsetZ
        End Get
        Set(ByVal Value As Double)
            ' Sets the current offset only; the timer eases it back toward m_ZoomTargetOffsetZ
            ' when they differ by more than 1.
            m_ZoomOffsetZ = Value
        End Set
    End Property
    ''' <summary>
    ''' Current and target values are both reset, so the timer finds nothing left to animate. The
    ''' axis bounds go back to the saved originals through the public scale properties.
    ''' </summary>
    Public Sub ZoomRestore()
        m_ZoomTargetFactor = 1
        m_ZoomFactor = 1
        m_ZoomOffsetX = 0
        m_ZoomOffsetY = 0
        m_ZoomOffsetZ = 0
        m_ZoomTargetOffsetX = 0
        m_ZoomTargetOffsetY = 0
        m_ZoomTargetOffsetZ = 0

        ' post 11.5
        XAxisScaleMaximum = m_ZoomXAxisSCaleMaxOriginal
        XAxisScaleMinimum = m_ZoomXAxisScaleMinOriginal

        YAxisScaleMaximum = m_ZoomYAxisScaleMaxOriginal
        YAxisScaleMinimum = m_ZoomYAxisScaleMinOriginal

        ZAxisScaleMaximum = m_ZoomZAxisScaleMaxOriginal
        ZAxisScaleMinimum = m_ZoomZAxisScaleMinOriginal

        ' The next zoom starts from the data's extents again.
        ValidateZoomScaleParameters()
        m_RefreshGraph(True)

    End Sub
#End Region


#Region "Misc"

    ''' <summary>
    ''' Available styles as arrayed objects (readonly).
    ''' </summary>
    ''' <value></value>
    ''' <returns>Array containing supported styles and their numeric values.</returns>
    ''' <remarks>The first two object arrays contain at 0 style name (string) and 1 values (STYLE2D3D).</remarks>
    Public ReadOnly Property AvailableStyles() As Object()
        Get
            ' Index 0 holds names and index 1 holds values. A new outer array is built on each
            ' call around the same two objects.
            Return New Object() {names, values}
        End Get
    End Property

    ''' <summary>
    ''' Tries to parse a STYLE2D3D to display a string description such as 3D Bars. 
    ''' </summary>
    ''' <param name="style">Numeric value from STYLE2D3D.</param>
    ''' <returns>Text description description 3D Bars.</returns>
    ''' <remarks>Allow creating a ComboBox that displays it texts but holds numeric values. </remarks>
    Public Function GetChartStyleName(ByVal style As STYLE2D3D) As String
        ' names and values are matched by position. A style absent from values gives an index of
        ' -1.
        Dim intIdx As Integer = Array.IndexOf(values, style)
        Return names(intIdx)
    End Function

    ''' <summary>
    ''' Set/Get a value that indicates ability of instance to clear current selection on chart clicking on an empty zone.
    ''' </summary>
    ''' <remarks>Default Value : False. </remarks>
    <System.ComponentModel.Description("Allows the user to clear current selection on chart clicking on an empty zone")> _
    Public Property SelectionClearOnMouseClick() As Boolean
        Get
            Return m_blnSelectionClearOnMouseClick
        End Get
        Set(ByVal Value As Boolean)
            m_blnSelectionClearOnMouseClick = Value
        End Set
    End Property

    Public Property HotSpotsHitTestPrecision As Integer
        Get
            Dim RetVal As Integer = m_HotSpotHitTestPrecision
            Return RetVal
        End Get
        Set(value As Integer)
            m_HotSpotHitTestPrecision = value
        End Set
    End Property
#End Region


  
#Region "Gauges"

    Public Property ShowFrontLayer As Boolean
        Get
            Return m_FrontLayerShow
        End Get
        Set(value As Boolean)
            ' Front-layer settings redraw without marking parameters dirty, unlike the gauge
            ' settings.
            m_FrontLayerShow = value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property FrontLayerColor As Color
        Get
            Dim RetVal As System.Drawing.Color = m_FrontLayerColor
            Return RetVal
        End Get
        Set(value As Color)
            m_FrontLayerColor = value
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property GaugesScaleMode As SCALEMODE()
        Get
            Return m_GaugesScaleMode
        End Get
        Set(ByVal Value() As SCALEMODE)
            ' The array is kept as given. Changing its elements later, or those of the array the
            ' getter returns, does not mark parameters dirty or redraw.
            m_GaugesScaleMode = Value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property GaugesScaleMaximum As Double()
        Get
            Return m_GaugesScaleMaximum
        End Get
        Set(value As Double())
            m_GaugesScaleMaximum = value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property GaugesScaleMinimum As Double()
        Get
            Return m_GaugesScaleMinimum
        End Get
        Set(value As Double())
            m_GaugesScaleMinimum = value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property

    ''' <summary>
    ''' Set/Get the number of dividers for each gauge.
    ''' </summary>
    ''' <value>Array of integer</value>
    ''' <returns>Array of integer</returns>
    ''' <remarks> 
    ''' This parameter can be set before adding data.
    ''' </remarks>
    Public Property GaugesDividersCount As Integer()
        Get
            Return m_GaugesDividersCount
        End Get
        Set(value As Integer())
            m_GaugesDividersCount = value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property GaugesNumericFormat As String()
        Get
            Return m_GaugesNumericFormat
        End Get
        Set(value As String())
            m_GaugesNumericFormat = value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property

#End Region

#Region "Surfaces 3D"

    ''' <summary> Set/Get the pen style to surfaces and globes items
    ''' <value>Pen style</value>
    ''' <returns>Pen style</returns>
    ''' <remarks>
    ''' For instance you can set the width so that it fit various scale. As the pen brush is solid, alpha component can be used as eye-candy. 
    ''' This parameter can be set before adding data.
    ''' </remarks>
    Public Property PieBorderStyle As Pen
        Get
            Return m_PieBorderStyle
        End Get
        Set(value As Pen)
            ' The Pen is kept as given. Changing its width or color afterwards does not mark
            ' parameters dirty or redraw.
            m_PieBorderStyle = value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property

    ''' <summary> Set/Get the numeric value beneath which numbers won't be displayed
    ''' <value>Double</value>
    ''' <returns>Double</returns>
    ''' <remarks>
    ''' This parameter can be set before adding data.
    ''' </remarks>
    Public Property ShowValuesMin As Double
        Get
            Dim retval As Double = m_dblShowValuesMin
            Return retval

        End Get
        Set(value As Double)
            m_dblShowValuesMin = value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)

        End Set
    End Property

    ''' <summary> Set/Get the numeric value above which numbers won't be displayed
    ''' <value>Double</value>
    ''' <returns>Double</returns>
    ''' <remarks>
    ''' This parameter can be set before adding data.
    ''' </remarks>
    Public Property ShowValuesMax As Double
        Get
            Dim retval As Double = m_dblShowValuesMax
            Return retval
        End Get
        Set(value As Double)
            m_dblShowValuesMax = value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)

        End Set
    End Property

#End Region

#Region "Grid Line"

    ''' <summary> Set/Get the pen style used to draw grid lines
    ''' <value>Pen style</value>
    ''' <returns>Pen style</returns>
    ''' <remarks>
    ''' This parameter can be set before adding data.
    ''' </remarks>
    Public Property GridLineStyle As Pen
        Get
            Return m_GridLineStyle
        End Get
        Set(value As Pen)
            ' The Pen is kept as given. Changing it afterwards does not mark parameters dirty or
            ' redraw.
            m_GridLineStyle = value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property

    ''' <summary> Set/Get user-defined color sets for items
    ''' <value>Array of color. You must supply 2d array as specified</value>
    ''' <returns>Arrays of colors. A 2D arrays is returned as specified</returns>
    ''' <remarks>
    ''' This parameter can be set before adding data.
    ''' </remarks>
    Public Property ItemsColors As Color()()
        Get
            Return m_ItemsColor
        End Get
        Set(value As Color()())
            ' The array is kept as given. Changing its colors in place later does not mark
            ' parameters dirty or redraw.
            m_ItemsColor = value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property

  <System.ComponentModel.Description("Line width for items colores using ItemColorSet.")> _
    Public Property ItemsLineWidth() As Single
        Get
            Return m_ItemsLineWidth
        End Get
        Set(ByVal Value As Single)
            m_ItemsLineWidth = Value
            ' Redraws without marking parameters dirty.
            m_RefreshGraph(False)

        End Set
    End Property


#End Region
#Region "Backcolor/BackImage"

    Public Overrides Property BackgroundImage As Image
        Get
            Return m_BackgroundImage
        End Get
        Set(value As Image)
            ' Any assignment, including Nothing, switches the background style to image.
            m_BackgroundImage = value
            m_BackStyle = STYLEBACKGROUND.STYLEBACKGROUND_IMAGE
            m_RefreshGraph(False)
        End Set
    End Property

#End Region


#Region "Surface"

    ''' <summary> Set/Get the brush used to fill surfaces
    ''' <value>Brush</value>
    ''' <returns>Brush</returns>
    ''' <remarks>
    ''' This parameter can be set before adding data.
    ''' </remarks>
    Public Property SurfaceBrushStyle As Brush
        Get
            Return m_SurfaceBrushStyle
        End Get
        Set(value As Brush)
            ' The Brush is kept as given. Changing it afterwards does not mark parameters dirty or
            ' redraw.
            m_SurfaceBrushStyle = value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property

    Public Property SurfaceGradientType As SURFACE_GRADIENT_TYPE
        Get
            Return m_SurfaceGradientType
        End Get
        Set(value As SURFACE_GRADIENT_TYPE)
            m_SurfaceGradientType = value
            m_blnDirtyParameters = True
            m_RefreshGraph(False)
        End Set
    End Property

#End Region

End Class

End Namespace
