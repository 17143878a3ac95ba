' Part of the CrossingCharts user control that counts series, maps an X or Z data value to a
' screen point, and keeps the chart in step with a bound DataGridView. When the grid's current
' cell moves, DataSourceShowSelected runs; it rebuilds the selected-item list and dictionary from
' the selected cells and then redraws. Cell edits trigger DataSourceReload, and DataSourceUpdate
' writes chart values back into cells. While the control rebuilds or writes, it raises the shared
' flag m_blnDataSourceUpdating so that both grid handlers ignore events during that work.
' Exceptions in these paths are caught and discarded.
Namespace CrossingChartsLibrary

#Region " Class CrossingCharts "

    Partial Public Class CrossingCharts
        Inherits UserControl
        Implements ICloneable

#Region " Private Constant "

#End Region

#Region " Private Structures "

#End Region

#Region " Private Enumerations "

#End Region

#Region " Constructor "

#Region " Elements "

#End Region

#End Region

#Region " Destructor "

#End Region

#Region " Private Methods "

        ''' <summary>
        ''' Adds up the Series array lengths of the charts, indexing m_Charts from 1 through Count.
        ''' </summary>
        Private Function m_intNumSeries() As Integer

            Dim intNumSeries As Integer = 0
            For intChart As Integer = 1 To m_Charts.Count
                intNumSeries += m_Charts(intChart).Series.Length
            Next

            Return intNumSeries

        End Function

        ''' <summary>
        ''' Picks the stored point with the lowest score and returns the screen position of the
        ''' requested x with that point's Y and Z. Example: x = 5, series minimum Z 0, direction 1,
        ''' points (4, y1, 2) and (7, y2, 0) score 1+4=5 and 4+0=4, so the result is the position of
        ''' (5, y2, 0). With no points, y and the Z offset stay 0.
        ''' </summary>
        Private Function m_GetScreenPositionByXValue(ByVal x As Double) As Point

            ' Search for min distance between point
            Dim min As Double = Double.MaxValue
            Dim y As Double, z As Double
            Dim Index As Integer = 0
            For intSerie As Integer = 0 To m_arrDblSeries.GetUpperBound(0)
                For intSerieItem As Integer = 0 To m_arrDblSeries(intSerie).GetUpperBound(0)
                    Dim xt As Double = m_arrDblSeries(intSerie)(intSerieItem)(0)
                    ' Z is measured from the series minimum, so the point nearest that minimum
                    ' adds the least to the score.
                    Dim zt As Double = m_arrDblSeries(intSerie)(intSerieItem)(2) - m_dblSeriesMinZ
                    ' Squared X gap plus the squared Z offset weighted by m_ZAxisDirection. At
                    ' zero, only X decides the match.
                    Dim mintemp As Double = (xt - x) * (xt - x) + zt * zt * m_ZAxisDirection
                    If mintemp < min Then

                        min = mintemp
                        y = m_arrDblSeries(intSerie)(intSerieItem)(1)
                        z = zt
                        Index += 1

                    End If
                Next
            Next

            ' The Z offset was stored relative to the minimum, so the minimum is added back before
            ' projecting.
            Return GetScreenPositionByXYZValues(x, y, z + m_dblSeriesMinZ)

        End Function

        ''' <summary>
        ''' Mirror of the X search with the axes swapped. It matches on Z plus an X offset weighted
        ''' by m_XAxisDirection, and keeps the requested z.
        ''' </summary>
        Private Function m_GetScreenPositionByZValue(ByVal z As Double) As Point

            ' Search for min distance between point
            Dim min As Double = Double.MaxValue
            Dim y As Double, x As Double
            Dim Index As Integer = 0
            For intSerie As Integer = 0 To m_arrDblSeries.GetUpperBound(0)
                For intSerieItem As Integer = 0 To m_arrDblSeries(intSerie).GetUpperBound(0)
                    Dim xt As Double = m_arrDblSeries(intSerie)(intSerieItem)(0) - m_dblSeriesMinX
                    Dim zt As Double = m_arrDblSeries(intSerie)(intSerieItem)(2)
                    Dim mintemp As Double = (zt - z) * (zt - z) + xt * xt * m_XAxisDirection
                    If mintemp < min Then

                        min = mintemp
                        y = m_arrDblSeries(intSerie)(intSerieItem)(1)
                        x = xt
                        Index += 1

                    End If
                Next
            Next

            ' Restores the absolute X from the stored offset.
            Return GetScreenPositionByXYZValues(x + m_dblSeriesMinX, y, z)

        End Function

#Region " Datasource management "

        Private Sub DataSourceShowSelected()

            If m_DataSource Is Nothing Or m_DataSourceMode = DATASOURCE_SCHEME.NONE Then
                Exit Sub
            End If

            Try

                If m_vcc Is Nothing Then
                    Exit Sub
                End If

                ' Keeps the grid handlers from reacting to this rebuild. Finally clears the flag
                ' even when an exception ends the scan.
                m_blnDataSourceUpdating = True

                ' Both collections are rebuilt together so that the list and the dictionary hold
                ' the same items.
                m_ItemsSelected.Clear()
                m_DictSelectedItems.Clear()

                For intDataRow As Integer = 0 To m_DataSource.Rows.Count - 1

                    For intDataColumn As Integer = 0 To m_DataSource.Columns.Count - 1

                        If m_DataSource.Rows(intDataRow).Cells(intDataColumn).Selected Then

                            ' Exit For leaves only the column loop, but every later selected cell
                            ' hits this check again, so no more than m_SelectionMaxCount items are
                            ' added.
                            If m_ItemsSelected.Count >= m_SelectionMaxCount Then
                                Exit For
                            End If

                            Dim objValueCaption As ValueCaption = m_vcc.GetByItemIndex(intDataRow, intDataColumn)
                            ' Cells with no matching ValueCaption are skipped.
                            If objValueCaption Is Nothing = False Then
                                m_ItemsSelected.Add(objValueCaption)
                                m_DictSelectedItems.Add(objValueCaption.dictIndex _
                                , objValueCaption)
                            End If

                        End If
                    Next
                Next

                ' Redraws only after the whole selection has been collected.
                m_RefreshGraph(True)

            Catch ex As Exception

            Finally

                m_blnDataSourceUpdating = False

            End Try

        End Sub

        ''' <summary>
        ''' Writes one chart value back into the grid in the layout set by m_DataSourceMode. Each
        ''' number goes through Val and is formatted with m_strValuesFormat.
        ''' </summary>
        Private Sub DataSourceUpdate(ByVal serie As Integer, ByVal index As Integer, ByVal value As Object)

            If m_DataSource Is Nothing Or m_DataSourceMode = DATASOURCE_SCHEME.NONE Then
                Exit Sub
            End If

            Try

                m_blnDataSourceUpdating = True

                With m_DataSource

                    Select Case m_DataSourceMode

                        Case DATASOURCE_SCHEME.XZ_HEADERS_Y_CELLS

                            ' Here value is indexable and element 1 is the Y value, stored at row
                            ' serie, column index.
                            .Rows(serie).Cells(index).Value = Val(value(1)).ToString(m_strValuesFormat)

                        Case DATASOURCE_SCHEME.CELL_VALUES

                            ' Here value is a single number.
                            .Rows(serie).Cells(index).Value = Val(value).ToString(m_strValuesFormat)

                        Case DATASOURCE_SCHEME.XY

                            ' In XY mode each point is a row, with X in column 0 and Y in column
                            ' 1. The serie argument is not used.
                            .Rows(index).Cells(0).Value = Val(value(0)).ToString(m_strValuesFormat)
                            .Rows(index).Cells(1).Value = Val(value(1)).ToString(m_strValuesFormat)

                    End Select

                End With

            Catch ex As Exception

            Finally

                m_blnDataSourceUpdating = False

            End Try

        End Sub

        Private Sub m_DataSource_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) _
        Handles m_DataSource.CellValueChanged

            ' Statics keep the last cell and value between calls. intColumnIndex actually holds
            ' the row index and intRowIndex the column index, and the compare and the store use
            ' that same pairing. Starting at Double.MinValue makes the first edit count as new.
            Static intColumnIndex As Object = 0, intRowIndex As Object = 0, fltValue As Double = Double.MinValue
            Dim fltTempValue As Double

            Try

                If m_blnDataSourceUpdating = False Then
                    Dim blnNewValueCheck As Boolean

                    ' With no current cell, the handler always reloads and leaves the stored
                    ' position unchanged.
                    If m_DataSource.CurrentCell Is Nothing Then
                        blnNewValueCheck = True
                    Else
                        If IsNumeric(m_DataSource.CurrentCell.Value) = False Then
                            ' Non-numeric text counts as 0, so changing one blank cell to another
                            ' is not seen as a change.
                            fltTempValue = 0.0
                        Else
                            fltTempValue = CType(m_DataSource.CurrentCell.Value, Single)
                        End If
                        blnNewValueCheck _
                        = m_DataSource.CurrentCell.RowIndex <> intColumnIndex _
                        Or m_DataSource.CurrentCell.ColumnIndex <> intRowIndex
                        ' For the same cell, it reloads only if the value differs. For example,
                        ' retyping 3 over 3 does nothing.
                        If blnNewValueCheck = False Then
                            blnNewValueCheck = fltTempValue <> fltValue
                        End If
                    End If

                    If blnNewValueCheck Then
                        If m_DataSource.CurrentCell Is Nothing = False Then
                            intColumnIndex _
                            = m_DataSource.CurrentCell.RowIndex
                            intRowIndex _
                            = m_DataSource.CurrentCell.ColumnIndex
                            fltValue = fltTempValue
                        End If
                        DataSourceReload()
                    End If

                End If

            Catch ex As Exception

            End Try

        End Sub

        Private Sub m_DataSource_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) _
        Handles m_DataSource.MouseClick

            ' Shows the control's own context menu over the grid at the point of a right click.
            If e.Button = Windows.Forms.MouseButtons.Right _
            And m_DataSource Is Nothing = False _
            And Me.ContextMenu Is Nothing = False Then

                Me.ContextMenu.Show(m_DataSource, e.Location)

            End If

        End Sub

        Private Sub m_DataSource_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles m_DataSource.SelectionChanged

            ' Statics remember the last current cell between events.
            Static indexRow As Object = 0, indexColumn As Object = 0

            Try

                If m_blnDataSourceUpdating = False Then

                    Dim blnNewItemCheck As Boolean

                    If m_DataSource.CurrentCell Is Nothing Then
                        blnNewItemCheck = True
                    Else
                        ' Only a move of the current cell triggers a rebuild. Extending a
                        ' selection while the current cell stays put does not call
                        ' DataSourceShowSelected.
                        blnNewItemCheck _
                        = (m_DataSource.CurrentCell.RowIndex <> indexRow _
                        Or m_DataSource.CurrentCell.ColumnIndex <> indexColumn)
                    End If

                    If blnNewItemCheck Then
                        If m_DataSource.CurrentCell Is Nothing = False Then
                            indexRow = m_DataSource.CurrentCell.RowIndex
                            indexColumn = m_DataSource.CurrentCell.ColumnIndex
                        End If

                        DataSourceShowSelected()

                    End If

                End If

            Catch ex As Exception

            End Try

        End Sub

#End Region

#End Region

#Region " Public Methods "

#End Region

#Region " Public Properties "

#End Region

#Region " Public Events "

#End Region

#Region " Protected Methods "

#End Region

#Region " Private Properties "

#End Region

#Region " Protected Properties "

#End Region

    End Class

#End Region

#Region " Class ValueCaptionEventsArgs "

#End Region

End Namespace
