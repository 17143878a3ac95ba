' Builds chart data series one item at a time and then copies them onto a CrossingCharts control.
' The arrays of series, tooltips and colors grow together, one slot per series. Legends and value
' captions are indexed by item position, and line styles by series. A caller starts with the
' constructor or Reset, opens series with NewSerie and appends items with the Add methods. Colors,
' tooltips and legends are attached right after the item they belong to, and ApplyTo then hands
' everything to a chart.
Imports System.Windows.Forms
Imports System.Data.OleDb

Namespace CrossingChartsLibrary
    Public Class SeriesFactory
        ''' <summary>
        ''' One ArrayList per series; each element is one item, and its shape depends on the Add
        ''' method used: a Double, Nothing, or an array of values.
        ''' </summary>
        Private arrSeries() As ArrayList
        Private arrToolTips() As ArrayList
        ''' <summary>
        ''' The _set flags record whether any value of that kind was given, so ApplyTo only
        ''' overwrites chart properties the caller actually used.
        ''' </summary>
        Private tooltips_set As Boolean
        Private arrColors() As List(Of Color)
        Private colors_set As Boolean
        ''' <summary>
        ''' One legend text per item position, shared by all series; see ItemLegend.
        ''' </summary>
        Private arrItemsLegend() As String
        Private itemsLegend_set As Boolean
        ''' <summary>
        ''' One Pen per series number, grown on demand by SerieLineStyle rather than by AddSerie.
        ''' </summary>
        Private arrSeriesLineStyle() As Pen
        Private seriesLineStyle_set As Boolean
        ''' <summary>
        ''' Value that ConvToDouble returns for DBNull or Nothing grid cells.
        ''' </summary>
        Public nullValue As Double = 0

        ''' <summary>
        ''' Index of the current series; it is -1 only between the start of Reset and its call to
        ''' NewSerie.
        ''' </summary>
        Private index As Integer = -1
        Private m_strFormula As String

        Public Sub New()
            Me.Reset()
        End Sub

        ''' <summary>
        ''' Shrinks every array to a single empty slot and clears all flags. NewSerie then finds
        ''' series 0 is Nothing and creates it, leaving exactly one empty series at index 0.
        ''' </summary>
        Public Sub Reset()
            index = -1
            ReDim arrSeries(0)
            ReDim arrToolTips(0)
            tooltips_set = False
            ReDim arrColors(0)
            colors_set = False
            ReDim arrItemsLegend(0)
            itemsLegend_set = False
            ReDim arrSeriesLineStyle(0)
            seriesLineStyle_set = False
            ReDim arrValuesCaptions(0)
            valuesCaptions_set = False
            NewSerie()
        End Sub
        Private arrValuesCaptions() As String
        Private valuesCaptions_set As Boolean

        ''' <summary>
        ''' Only series 0 is checked. While it is still empty the call adds nothing and reuses it,
        ''' so a leading NewSerie does not leave an empty first series. Once series 0 has items,
        ''' every call adds a series, even if the current one is empty. Example: after Reset, the
        ''' sequence NewSerie, AddValue(1), NewSerie leaves index at 1.
        ''' </summary>
        Public Sub NewSerie()
            If arrSeries(0) Is Nothing OrElse arrSeries(0).Count <> 0 Then AddSerie()
        End Sub

        ''' <summary>
        ''' Grows the series, tooltip and color arrays to index+1 slots together and gives each new
        ''' slot an empty list, which keeps them aligned for the per-item methods and ApplyTo.
        ''' </summary>
        Private Sub AddSerie()
            index += 1
            ReDim Preserve arrSeries(index)
            arrSeries(index) = New ArrayList
            ReDim Preserve arrToolTips(index)
            arrToolTips(index) = New ArrayList
            ReDim Preserve arrColors(index)
            arrColors(index) = New List(Of Color)
        End Sub

        ''' <summary>
        ''' Styles the last series, so call it after the NewSerie that opens that series; the pen
        ''' array is grown only as far as that series.
        ''' </summary>
        Public Sub SerieLineStyle(ByVal p As Pen)
            Dim nPen As Integer = arrSeries.Length - 1
            If nPen >= arrSeriesLineStyle.Length Then
                ReDim Preserve arrSeriesLineStyle(nPen)
            End If
            arrSeriesLineStyle(nPen) = p
            seriesLineStyle_set = True
        End Sub

        ''' <summary>
        ''' Adds a Nothing item, so the position is counted and later items keep their places.
        ''' </summary>
        Public Sub AddValueEmpty()
            arrSeries(index).Add(Nothing)
        End Sub

        Public Sub AddValue(ByVal v As Double)
            arrSeries(index).Add(v)
        End Sub

        Public Sub AddValueCaption(ByVal s As String)
            ' After Reset the array holds one empty slot: the first caption takes it as index 0.
            Dim nValues As Integer = If(valuesCaptions_set, arrValuesCaptions.Length, 0)
            ReDim Preserve arrValuesCaptions(nValues)
            arrValuesCaptions(nValues) = s
            valuesCaptions_set = True
        End Sub

        ''' <summary>
        ''' Stores x and y as a two-element Double array.
        ''' </summary>
        Public Sub AddPoint(ByVal x As Double, ByVal y As Double)
            arrSeries(index).Add(New Double() {x, y})
        End Sub

        Public Sub AddBubble(ByVal x As Double, ByVal y As Double, ByVal size As Double)
            arrSeries(index).Add(New Double() {x, y, size})
        End Sub

        ''' <summary>
        ''' Tooltips are kept per item position. AddSerie normally keeps the tooltip array as long
        ''' as the series array, so the resize branch runs only after the Series setter has
        ''' installed a longer array. In that case it pads series 1 onward with "$$" entries up to
        ''' each series' item count before adding s to the current series.
        ''' </summary>
        Public Sub AddToolTip(ByVal s As String)
            Dim seriesCount As Integer = arrSeries.Length
            If arrToolTips.Length < seriesCount Then
                ReDim Preserve arrToolTips(seriesCount)
                Dim m As Integer = seriesCount - 1
                For i As Integer = 1 To m
                    Dim v As Integer = arrSeries(i).Count
                    While arrToolTips(i).Count < v
                        arrToolTips(i).Add("$$")
                    End While
                Next i
            End If
            arrToolTips(index).Add(s)
            tooltips_set = True
        End Sub

        ''' <summary>
        ''' Colors the newest item of the last series. That series' color list is padded with
        ''' Transparent up to position n-1, so the new color lands on the item just added. Example:
        ''' with 3 items and no colors, two Transparent entries are added and c becomes the third.
        ''' Call it after adding the item; with no items yet, the color goes to position 0.
        ''' </summary>
        Public Sub ItemColor(ByVal c As Color)
            Dim seriesCount As Integer = arrSeries.Length
            If arrColors.Length < seriesCount Then
                ReDim Preserve arrColors(seriesCount)
            End If
            Dim n As Integer = arrSeries(seriesCount - 1).Count
            Do While arrColors(seriesCount - 1).Count < (n - 1)
                arrColors(seriesCount - 1).Add(Color.Transparent)
            Loop
            arrColors(index).Add(c)
            colors_set = True
        End Sub

        ''' <summary>
        ''' Sets the legend for the item position of the last series' newest item. Legends are
        ''' shared by position, so a later call for the same position overwrites the earlier text.
        ''' Example: 4 items in the last series give slot 3, and an empty series gives slot 0.
        ''' </summary>
        Public Sub ItemLegend(ByVal s As String)
            Dim nSerie As Integer = arrSeries.Length - 1
            Dim nLeg As Integer = Math.Max(arrSeries(nSerie).Count - 1, 0)
            If arrItemsLegend.Length - 1 < nLeg Then
                ReDim Preserve arrItemsLegend(nLeg)
            End If
            arrItemsLegend(nLeg) = s
            itemsLegend_set = True
        End Sub

        ''' <summary>
        ''' High-low items are [min, max]; the Close form appends close, and the OpenClose form
        ''' appends open and then close.
        ''' </summary>
        Public Sub AddHighLow(ByVal min As Double, ByVal max As Double)
            arrSeries(index).Add(New Double() {min, max})
        End Sub

        Public Sub AddHighLowClose(ByVal min As Double, ByVal max As Double, ByVal close As Double)
            arrSeries(index).Add(New Double() {min, max, close})
        End Sub

        Public Sub AddHighLowOpenClose(ByVal min As Double, ByVal max As Double, ByVal open As Double, ByVal close As Double)
            arrSeries(index).Add(New Double() {min, max, open, close})
        End Sub

        ''' <summary>
        ''' Date items use an Object array so a Date and a Double can share one item; the Empty form
        ''' stores Nothing as the value.
        ''' </summary>
        Public Sub AddDateTimeValue(ByVal d As Date, ByVal y As Double)
            arrSeries(index).Add(New Object() {d, y})
        End Sub

        Public Sub AddDateTimeValueEmpty(ByVal d As Date)
            arrSeries(index).Add(New Object() {d, Nothing})
        End Sub

        ''' <summary>
        ''' Same three-Double shape as a bubble; AddPoints and AddLine pass z as the third value
        ''' here.
        ''' </summary>
        Public Sub AddPoint(ByVal x As Double, ByVal y As Double, ByVal stdDev As Double)
            arrSeries(index).Add(New Double() {x, y, stdDev})
        End Sub

        ''' <summary>
        ''' Works on series 0 only: it is handed to DelaunayTriangulation and then replaced by what
        ''' getPoints returns after DoTriangulation.
        ''' </summary>
        Public Sub GenerateMesh()
            Dim DT As New DelaunayTriangulation
            DT.AssignData(Series(0))
            DT.DoTriangulation()
            Series(0) = DT.getPoints
        End Sub

        ''' <summary>
        ''' Sets the chart properties with AutoRefresh off. At the end it restores AutoRefresh if it
        ''' was on, or calls RefreshChart once if it was off. Series is always assigned; the other
        ''' properties are assigned only if their _set flag is on, so unused ones keep the chart's
        ''' current values.
        ''' </summary>
        Public Sub ApplyTo(ByVal chart As CrossingCharts)
            Dim original_autorefresh As Boolean = chart.AutoRefresh
            chart.AutoRefresh = False
            chart.Series = arrSeries
            If tooltips_set Then chart.HotSpotTooltips = arrToolTips

            If colors_set Then
                Dim nSeries As Integer = arrColors.Length
                ' Row width comes from series 0's color list. A series with fewer colors leaves
                ' the rest empty, and any extra ones are not copied.
                Dim nItems As Integer = arrColors(0).Count
                ' Dim v(nSeries) makes nSeries+1 rows and ReDim v(iSerie)(nItems) makes nItems+1
                ' slots, so the last row stays Nothing and each row ends with an empty Color.
                ' Example: color counts 3 and 1 give two rows of 4 slots plus a Nothing row, and
                ' row 1 has only slot 0 set.
                Dim v(nSeries)() As Color
                For iSerie As Integer = 0 To nSeries - 1
                    ReDim v(iSerie)(nItems)
                    For iItem As Integer = 0 To nItems - 1
                        If iItem < arrColors(iSerie).Count Then v(iSerie)(iItem) = arrColors(iSerie).Item(iItem)
                    Next
                Next
                chart.ItemsColors = v
            End If

            If itemsLegend_set Then chart.ItemsLegend = arrItemsLegend
            If seriesLineStyle_set Then chart.SeriesLineStyle = arrSeriesLineStyle
            If valuesCaptions_set Then chart.ValuesCaptions = arrValuesCaptions
            If original_autorefresh Then chart.AutoRefresh = True Else chart.RefreshChart()
        End Sub

        ''' <summary>
        ''' Returns the live array, not a copy. Setting it neither resizes the tooltip or color
        ''' arrays nor moves index, which is why AddToolTip and ItemColor compare lengths.
        ''' </summary>
        Public Property Series() As ArrayList()
            Get
                Return arrSeries
            End Get
            Set(ByVal Value As ArrayList())
                arrSeries = Value
            End Set
        End Property

        ''' <summary>
        ''' Tooltip list of the current series.
        ''' </summary>
        Public ReadOnly Property toolTip() As ArrayList
            Get
                Return arrToolTips(index)
            End Get
        End Property

        ''' <summary>
        ''' Each x from x_min toward x_max opens a series through NewSerie and fills it with (x,
        ''' y(x, z), z) for z from z_min toward z_max. Each loop counts up for a step of zero or
        ''' more and down for a negative step. Example: x from 0 to 1 in steps of 0.5 and z from 0
        ''' to 2 in steps of 1 give 3 series of 3 points.
        ''' </summary>
        Public Sub AddPoints(ByVal x_min As Double, ByVal x_max As Double, ByVal x_step As Double, ByVal z_min As Double, ByVal z_max As Double, ByVal z_step As Double, ByVal y As f_xz)
            Dim i As Double = x_min
            If x_step >= 0 Then
                While i <= x_max
                    NewSerie()
                    Dim j As Double = z_min
                    If z_step >= 0 Then
                        While j <= z_max
                            AddPoint(i, y(i, j), j)
                            j += z_step
                        End While
                    Else
                        While j >= z_max
                            AddPoint(i, y(i, j), j)
                            j += z_step
                        End While
                    End If

                    i += x_step
                End While
            Else
                While i >= x_max
                    NewSerie()
                    Dim j As Double = z_min
                    If z_step >= 0 Then
                        While j <= z_max
                            AddPoint(i, y(i, j), j)
                            j += z_step
                        End While
                    Else
                        While j >= z_max
                            AddPoint(i, y(i, j), j)
                            j += z_step
                        End While
                    End If

                    i += x_step
                End While
            End If
        End Sub

        ''' <summary>
        ''' Appends (x, y(x)) to the current series without opening a new one; a negative x_step
        ''' walks from x_min down to x_max. Example: 0 to 1 in steps of 0.25 adds 5 points.
        ''' </summary>
        Public Sub AddPoints(ByVal x_min As Double, ByVal x_max As Double, ByVal x_step As Double, ByVal y As f_x)
            Dim i As Double = x_min
            If x_step >= 0 Then
                While i <= x_max
                    AddPoint(i, y(i))
                    i += x_step
                End While
                Return
            End If
            While i >= x_max
                AddPoint(i, y(i))
                i += x_step
            End While
        End Sub
        Public Delegate Function f_x(ByVal x As Double) As Double
        Public Delegate Function f_xz(ByVal x As Double, ByVal z As Double) As Double

        Public Property ToolTips() As ArrayList()
            Get
                Return arrToolTips
            End Get
            Set(ByVal Value As ArrayList())
                arrToolTips = Value
            End Set
        End Property

        ''' <summary>
        ''' Task items are [start, end, percentageDone]; the ParamArray form stores the array it
        ''' receives as the item.
        ''' </summary>
        Public Sub AddTask(ByVal startDate As DateTime, ByVal endDate As DateTime, ByVal percentageDone As Double)
            arrSeries(index).Add(New Object() {startDate, endDate, percentageDone})
        End Sub

        Public Sub AddTask(ByVal ParamArray taskData As Object())
            arrSeries(index).Add(taskData)
        End Sub

        ''' <summary>
        ''' Reads the Series, X, Y and Z columns from Sheet1 of an Excel 8.0 workbook through the
        ''' Jet OLE DB provider, opened read-only. Rows whose values fail to convert are skipped by
        ''' the empty Catch. Each row's Series number is used directly as an index into arrSeries.
        ''' Missing series are created with AddSerie, and rows are appended to whatever a series
        ''' already holds.
        ''' </summary>
        Public Sub AddPointsFromFile(ByVal file As String)
            Dim cnBuilder As New OleDbConnectionStringBuilder
            cnBuilder.Provider = "Microsoft.Jet.OLEDB.4.0"
            cnBuilder.DataSource = file
            cnBuilder("Mode") = "Read"
            cnBuilder("Extended Properties") = "Excel 8.0"
            Dim cnStr As String = cnBuilder.ConnectionString
            Dim cnn As New OleDbConnection(cnStr)
            Dim records As New Collection
            Dim s As Integer
            Dim x, y, z As Double
            Dim sSQL As String = "SELECT Series, X, Y, Z FROM [Sheet1$]"
            Dim cmd As New OleDbCommand(sSQL, cnn)
            Dim n As Integer
            Dim ss As Integer = 0
            cnn.Open()
            ' Execute the query and obtain a data reader
            Dim dr As OleDbDataReader
            dr = cmd.ExecuteReader
            ' Read all the records from the sheet
            While dr.Read
                Try
                    s = dr.GetValue(0)
                    If s > n Then n = s
                    x = dr.GetValue(1)
                    y = dr.GetValue(2)
                    z = dr.GetValue(3)
                    records.Add(New Double() {s, x, y, z}, Nothing, Nothing, Nothing)
                Catch ex As Exception

                End Try
            End While
            dr.Close()
            cnn.Close()

            ' Scans every record once per series number; n starts at 0, so series 0 is always
            ' visited, and rows with a negative series number are never placed.
            For ss = 0 To n
                Do While arrSeries.Length <= ss
                    AddSerie()
                Loop
                For Each rec As Double() In records
                    If rec(0) = ss Then
                        arrSeries(ss).Add(New Double() {rec(1), rec(2), rec(3)})
                    End If
                Next
            Next
        End Sub

        Public Sub AddLine(ByVal x0 As Double, ByVal y0 As Double, ByVal z0 As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double)
            AddPoint(x0, y0, z0)
            AddPoint(x1, y1, z1)
        End Sub

        ''' <summary>
        ''' DBNull and Nothing become nullValue. Anything else goes through Val, which reads the
        ''' leading number of its text with '.' as the decimal point and gives 0 when there is none,
        ''' so "12 kg" yields 12.
        ''' </summary>
        Private Function ConvToDouble(ByVal value) As Double
            If IsDBNull(value) Or IsNothing(value) Then
                Return Me.nullValue
            End If
            Return Val(value)
        End Function

        ''' <summary>
        ''' Accepts only an object whose type name is exactly DataGridView. The CELLS and DATA_CELLS
        ''' modes add nothing. Every mode that reads rows skips hidden rows and the grid's new-row
        ''' placeholder.
        ''' </summary>
        Public Sub AddDataFromSource(ByVal dataSource As Object, ByVal dataSourceMode As DATASOURCE_SCHEME)
            If dataSource.GetType.Name <> "DataGridView" Then
                Throw New Exception("Data source object not supported (yet).")
            End If
            Dim grid As DataGridView = dataSource
            Select Case dataSourceMode
                Case DATASOURCE_SCHEME.CELLS
                Case DATASOURCE_SCHEME.CELL_VALUES
                    ' Each visible row is a series and each visible column's cell its item.
                    For yRow As Integer = 0 To grid.Rows.Count - 1
                        If grid.Rows(yRow).Visible And Not yRow = grid.NewRowIndex Then
                            Me.NewSerie()
                            For xColumn As Integer = 0 To grid.Columns.Count - 1
                                If grid.Columns(xColumn).Visible Then
                                    ' An empty cell takes nullValue, as in the XY mode.
                                    Me.AddValue(ConvToDouble(grid(xColumn, yRow).Value))
                                End If
                            Next
                        End If
                    Next
                Case DATASOURCE_SCHEME.DATA_CELLS
                ' Adds to the current series without opening a new one; x and y always come from
                ' the first two cells, whether those columns are visible or not.
                Case DATASOURCE_SCHEME.XY
                    Dim x, y As Double
                    For iRow As Integer = 0 To grid.Rows.Count - 1
                        If grid.Rows(iRow).Visible And Not (iRow = grid.NewRowIndex) Then
                            x = ConvToDouble(grid.Rows(iRow).Cells(0).Value)
                            y = ConvToDouble(grid.Rows(iRow).Cells(1).Value)
                            Me.AddPoint(x, y)
                        End If
                    Next
                ' Each row becomes a series of (x, y, z) points: x comes from the column header, z
                ' from the row header and y from the cell, and empty headers take nullValue.
                Case DATASOURCE_SCHEME.XZ_HEADERS_Y_CELLS
                    Dim x, y, z As Double
                    For iRow As Integer = 0 To grid.Rows.Count - 1
                        If grid.Rows(iRow).Visible And Not (iRow = grid.NewRowIndex) Then
                            Me.NewSerie()
                            For iColumn As Integer = 0 To grid.Columns.Count - 1
                                If grid.Columns(iColumn).Visible Then
                                    x = ConvToDouble(grid.Columns(iColumn).HeaderCell.Value)
                                    z = ConvToDouble(grid.Rows(iRow).HeaderCell.Value)
                                    y = ConvToDouble(grid.Rows(iRow).Cells(iColumn).Value)
                                    Me.AddPoint(x, y, z)
                                End If
                            Next
                        End If
                    Next
            End Select
        End Sub

        ''' <summary>
        ''' Writes the item into this factory's series first and then forwards the same change to
        ''' the chart, so both copies stay in step.
        ''' </summary>
        Public Sub UpdateValue(ByVal chart As CrossingCharts, ByVal serieIndex As Integer, ByVal itemIndex As Integer, ByVal value As Object)
            Series(serieIndex)(itemIndex) = value
            chart.UpdateValue(serieIndex, itemIndex, value)
        End Sub

        ''' <summary>
        ''' Replaces element 1 of the stored item array, which is the y of an (x, y, z) point,
        ''' before forwarding the change to the chart.
        ''' </summary>
        Public Sub UpdateValueXYZ(ByVal chart As CrossingCharts, ByVal serieIndex As Integer, ByVal itemIndex As Integer, ByVal value As Double)
            Series(serieIndex)(itemIndex)(1) = value
            chart.UpdateValueXYZ(serieIndex, itemIndex, value, False)
        End Sub
    End Class
End Namespace
