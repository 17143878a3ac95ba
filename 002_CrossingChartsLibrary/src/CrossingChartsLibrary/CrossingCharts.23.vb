' Handles the chart control's right-click menu commands: each handler sets or flips one display
' property, such as axis direction, label rotation, scale mode, shadows, walls or zoom, or edits
' the values of the selected items. Most display handlers then call m_RefreshGraph(True) only when
' m_blnAutoRefresh is False. The alignment, wall and grid-style handlers choose their value from
' the clicked MenuItem's caption, accepting either the English or the Spanish text. Prompts use
' m_BultInDialogLanguage to pick their language. The selection-math handlers read a number through
' InputBox, pass it to m_ItemsSelected_MultiplyBy or m_ItemsSelected_Add, and then always redraw.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Resources
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.ComponentModel.Design
Namespace CrossingChartsLibrary
Partial Public Class CrossingCharts
    Inherits UserControl
    Implements ICloneable

#Region "Private Variables"
    'internal values (user values)

#End Region

#Region "Private Context Menu Methods"
    ''' <summary>
    ''' Toggles the X-axis direction between -1 and 1. Any stored value other than -1, including 0,
    ''' becomes -1, so the first click on an unset direction gives -1. A redraw is requested here
    ''' only when m_blnAutoRefresh is False.
    ''' </summary>
    Private Sub ContextMenu_XAxisReverse_Click(ByVal sender As Object, ByVal e As EventArgs)
        If m_XAxisDirection = -1 Then
            m_XAxisDirection = 1
        Else
            m_XAxisDirection = -1
        End If
        If Not m_blnAutoRefresh Then
            m_RefreshGraph(True)
        End If
    End Sub

    ''' <summary>
    ''' Same toggle as the X-axis handler, applied to m_YAxisDirection.
    ''' </summary>
    Private Sub ContextMenu_YAxisReverse_Click(ByVal sender As Object, ByVal e As EventArgs)
        If m_YAxisDirection = -1 Then
            m_YAxisDirection = 1
        Else
            m_YAxisDirection = -1
        End If
        If Not m_blnAutoRefresh Then
            m_RefreshGraph(True)
        End If
    End Sub

    ''' <summary>
    ''' Same toggle again, applied to m_ZAxisDirection.
    ''' </summary>
    Private Sub ContextMenu_ZAxisReverse_Click(ByVal sender As Object, ByVal e As EventArgs)
        If m_ZAxisDirection = -1 Then
            m_ZAxisDirection = 1
        Else
            m_ZAxisDirection = -1
        End If

        If Not m_blnAutoRefresh Then
            m_RefreshGraph(True)
        End If
    End Sub

    ''' <summary>
    ''' Picks the legend position from the clicked MenuItem's caption, matching either the English
    ''' or the Spanish text exactly, so the menu captions must equal these literals. There is no
    ''' middle/center case. A caption that matches no case leaves LegendAlignment unchanged but
    ''' still reaches the refresh check. A sender that is not a MenuItem makes CType throw
    ''' InvalidCastException.
    ''' </summary>
    Private Sub ContextMenu_LegendAlignment_Click(ByVal sender As Object, ByVal e As EventArgs)
        Select Case CType(sender, MenuItem).Text
            Case "Align top/left", "Alinear arriba/izquierda"
                Me.LegendAlignment = STYLEALIGNMENT.STYLEALIGNMENT_TOP_LEFT
            Case "Align top/center", "Alinear arriba/centro"
                Me.LegendAlignment = STYLEALIGNMENT.STYLEALIGNMENT_TOP_CENTER
            Case "Align top/right", "Alinear arriba/derecha"
                Me.LegendAlignment = STYLEALIGNMENT.STYLEALIGNMENT_TOP_RIGHT
            Case "Align middle/left", "Alinear mitad/izquierda"
                Me.LegendAlignment = STYLEALIGNMENT.STYLEALIGNMENT_MIDDLE_LEFT
            Case "Align middle/right", "Alinear mitad/derecha"
                Me.LegendAlignment = STYLEALIGNMENT.STYLEALIGNMENT_MIDDLE_RIGHT
            Case "Align bottom/left", "Alinear abajo/izquierda"
                Me.LegendAlignment = STYLEALIGNMENT.STYLEALIGNMENT_BOTTOM_LEFT
            Case "Align bottom/center", "Alinear abajo/centro"
                Me.LegendAlignment = STYLEALIGNMENT.STYLEALIGNMENT_BOTTOM_CENTER
            Case "Align bottom/right", "Alinear abajo/derecha"
                Me.LegendAlignment = STYLEALIGNMENT.STYLEALIGNMENT_BOTTOM_RIGHT
        End Select
        If Not m_blnAutoRefresh Then
            m_RefreshGraph(True)
        End If
    End Sub

    ''' <summary>
    ''' Maps the caption to a StringAlignment: left to Near, center to Center and right to Far. It
    ''' uses the same exact English/Spanish matching as the legend handler.
    ''' </summary>
    Private Sub ContextMenu_DataTableAlignment_Click(ByVal sender As Object, ByVal e As EventArgs)
        Select Case CType(sender, MenuItem).Text
            Case "Align values to the left", "Alinear valores a la izquierda"
                Me.ValuesAlignment = StringAlignment.Near
            Case "Align values to the center", "Alinear valores al centro"
                Me.ValuesAlignment = StringAlignment.Center
            Case "Align values to the right", "Alinear valores a la derecha"
                Me.ValuesAlignment = StringAlignment.Far
        End Select
        If Not m_blnAutoRefresh Then
            m_RefreshGraph(True)
        End If
    End Sub

    ''' <summary>
    ''' Flips YAxisLabelsRotated through the property, so its setter runs, and redraws only when
    ''' auto refresh is off.
    ''' </summary>
    Private Sub ContextMenu_YAxisRotate_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.YAxisLabelsRotated = Not Me.YAxisLabelsRotated
        If Not m_blnAutoRefresh Then
            m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_XAxisRotate_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.XAxisLabelsRotated = Not Me.XAxisLabelsRotated
        If Not m_blnAutoRefresh Then
            m_RefreshGraph(True)
        End If
    End Sub

    ''' <summary>
    ''' XAxisLabelsRotated90 is toggled on its own; this handler does not change XAxisLabelsRotated.
    ''' </summary>
    Private Sub ContextMenu_XAxisRotate90_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.XAxisLabelsRotated90 = Not Me.XAxisLabelsRotated90
        If Not m_blnAutoRefresh Then
            m_RefreshGraph(True)
        End If
    End Sub

    ''' <summary>
    ''' The automatic-scale handlers only assign the scale mode through the property; they do not
    ''' touch the stored minimum and maximum themselves.
    ''' </summary>
    Private Sub ContextMenu_XAxisScaleAutomatic_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.XAxisScaleMode = SCALEMODE.SCALEMODE_AUTOMATIC
        If Not m_blnAutoRefresh Then
            m_RefreshGraph(True)
        End If
    End Sub

    ''' <summary>
    ''' Returns a 1-based chart index. The user is prompted only when m_Charts holds more than one
    ''' chart; otherwise intChartIndex stays 0 and is clamped to 1, so 1 is returned even when the
    ''' list is empty.
    ''' </summary>
    Private Function ContextMenu_SelectChart() As Integer
        Dim intChartIndex As Integer

        Dim maxCharts = m_Charts.Count
        If maxCharts > 1 Then
            ' Val reads the leading number of the reply, so "2 charts" gives 2, and "abc" or a
            ' cancelled box gives 0. The Double is then rounded into the Integer, so "2.7" becomes
            ' 3.
            intChartIndex = Val(InputBox(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Select one chart (1-" & maxCharts & ")", "Selecciona la gráfica a personalizar (1-" & maxCharts & ")"), IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Combo chart", "Gráfica combinada"), "1"))
        End If
        ' Any result outside 1..maxCharts falls back to 1. With two charts, a reply of 3 or 0
        ' yields 1.
        If intChartIndex < 1 Or intChartIndex > maxCharts Then intChartIndex = 1

        Return intChartIndex
    End Function

    ''' <summary>
    ''' Each minimum-zero handler sets SCALEMODE_AUTOMATIC_MIN_ZERO for one axis and follows the
    ''' same refresh rule as the other scale handlers.
    ''' </summary>
    Private Sub ContextMenu_XAxisScaleAutomaticMinimumZero_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.XAxisScaleMode = SCALEMODE.SCALEMODE_AUTOMATIC_MIN_ZERO
        If Not m_blnAutoRefresh Then
            m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_YAxisScaleAutomaticMinimumZero_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.YAxisScaleMode = SCALEMODE.SCALEMODE_AUTOMATIC_MIN_ZERO
        If Not m_blnAutoRefresh Then
            m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_ZAxisScaleAutomaticMinimumZero_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.ZAxisScaleMode = SCALEMODE.SCALEMODE_AUTOMATIC_MIN_ZERO
        If Not m_blnAutoRefresh Then
            m_RefreshGraph(True)
        End If
    End Sub

    ''' <summary>
    ''' Toggles the "exploded" marker for each selected item. An empty entry becomes "exploded", and
    ''' any non-empty entry, whatever its text, is cleared. Entries whose itemIndex is not below the
    ''' array length are skipped.
    ''' </summary>
    Private Sub ContextMenu_ExplodePie_Click(ByVal sender As Object, ByVal e As EventArgs)
        For Each cap As ValueCaption In m_ItemsSelected
            'verify value
            If m_arrItemsHighlight.Length > cap.itemIndex Then
                If m_arrItemsHighlight(cap.itemIndex) = "" Then
                    m_arrItemsHighlight(cap.itemIndex) = "exploded"
                Else
                    m_arrItemsHighlight(cap.itemIndex) = ""
                End If
            End If
        Next
        ' Clears m_caption before redrawing. This handler redraws every time, whatever the value
        ' of m_blnAutoRefresh.
        m_caption = Nothing
        m_RefreshGraph(True)
    End Sub

    ''' <summary>
    ''' Reads a factor with Val, with 2 pre-filled. A blank, non-numeric, cancelled or zero reply
    ''' yields 0, and then nothing changes. Otherwise the factor is passed with Double.MinValue and
    ''' Double.MaxValue for both pairs of limits, and the graph is always redrawn.
    ''' </summary>
    Private Sub ContextMenu_SelectionValueMultiply_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim value As Double
        value = Val(InputBox(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Multiply selection values by:", "Multiplicar la selección por:"), IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Math operations", "Operaciones matemáticas"), "2"))
        If value <> 0 Then
            m_ItemsSelected_MultiplyBy(1, value, Double.MinValue, Double.MaxValue, Double.MinValue, Double.MaxValue)
            m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_SelectionValueDivide_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim value As Double
        value = Val(InputBox(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Divide selection values by:", "Dividir la selección por:"), IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Math operations", "Operaciones matemáticas"), "2"))
        If value <> 0 Then
            ' Division is done as multiplication by the reciprocal, so a divisor of 4 multiplies
            ' by 0.25. The zero check above keeps 1 / value from becoming infinite.
            m_ItemsSelected_MultiplyBy(1, 1 / value, Double.MinValue, Double.MaxValue, Double.MinValue, Double.MaxValue)
            m_RefreshGraph(True)
        End If
    End Sub

    ''' <summary>
    ''' Adds the entered amount through m_ItemsSelected_Add. A zero or unreadable reply is ignored,
    ''' so adding 0 never triggers a redraw.
    ''' </summary>
    Private Sub ContextMenu_SelectionValueAdd_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim value As Double
        value = Val(InputBox(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Add to selection values:", "Sumar a la selección:"), IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Math operations", "Operaciones matemáticas"), "2"))
        If value <> 0 Then
            m_ItemsSelected_Add(0, value, Double.MinValue, Double.MaxValue, Double.MinValue, Double.MaxValue)
            m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_ZoomToggle(ByVal sender As Object, ByVal e As EventArgs)
        Me.ZoomEnabled = Not Me.ZoomEnabled
    End Sub

    ''' <summary>
    ''' Raises the zoom target by ten zoom intervals; an interval of 0.05 adds 0.5. No redraw is
    ''' requested here.
    ''' </summary>
    Private Sub ContextMenu_ZoomIn(ByVal sender As Object, ByVal e As EventArgs)
        m_ZoomTargetFactor += Me.ZoomInterval * 10
    End Sub

    ''' <summary>
    ''' Lowers the zoom target by the same ten-interval step that zooming in uses.
    ''' </summary>
    Private Sub ContextMenu_ZoomOut(ByVal sender As Object, ByVal e As EventArgs)
        m_ZoomTargetFactor -= Me.ZoomInterval * 10
    End Sub

    Private Sub ContextMenu_ZoomRestore(ByVal sender As Object, ByVal e As EventArgs)
        Me.ZoomRestore()
    End Sub

    ''' <summary>
    ''' Each zoom-mode handler only stores the mode in m_ZoomMode, and none of them requests a
    ''' redraw.
    ''' </summary>
    Private Sub ContextMenu_ZoomModeBothAxis(ByVal sender As Object, ByVal e As EventArgs)
        m_ZoomMode = ZOOM_MODE.BOTH_AXIS
    End Sub

    Private Sub ContextMenu_ZoomModeOnlyXAxis(ByVal sender As Object, ByVal e As EventArgs)
        m_ZoomMode = ZOOM_MODE.XAXIS_ONLY
    End Sub

    Private Sub ContextMenu_ZoomModeOnlyYAxis(ByVal sender As Object, ByVal e As EventArgs)
        m_ZoomMode = ZOOM_MODE.YAXIS_ONLY
    End Sub

    Private Sub ContextMenu_ZoomModeOnlyZAxis(ByVal sender As Object, ByVal e As EventArgs)
        m_ZoomMode = ZOOM_MODE.ZAXIS_ONLY
    End Sub

    ''' <summary>
    ''' The entered amount is negated and then added, so entering 5 adds -5 and entering -3 adds 3.
    ''' </summary>
    Private Sub ContextMenu_SelectionValueSubtract_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim value As Double
        value = Val(InputBox(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Subtract to selection values:", "Restar a la selección:"), IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Math operations", "Operaciones matemáticas"), "2"))
        If value <> 0 Then
            m_ItemsSelected_Add(0, -value, Double.MinValue, Double.MaxValue, Double.MinValue, Double.MaxValue)
            m_RefreshGraph(True)
        End If
    End Sub

    ''' <summary>
    ''' Prompts with the current bounds pre-filled as "min,max". The reply is split at every comma
    ''' and only the first two parts are used, so "-500,1500" sets -500 and 1500, while "1,5,10"
    ''' sets 1 and 5. The parts are assigned as strings, so the properties' own types decide how
    ''' they are converted. Both bounds are set before the mode switches to fixed.
    ''' </summary>
    Private Sub ContextMenu_XAxisScaleFixed_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim str, values As String

        If m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH Then
            str = MyInputBox.InputBox2(m_BultInDialogLanguage, "Enter minimum and maximum values separated by a comma (eg: -500,1500):", "Specify scale for X-axis", Me.XAxisScaleMinimum & "," & Me.XAxisScaleMaximum)
        Else
            str = MyInputBox.InputBox2(m_BultInDialogLanguage, "Introduzca los valores mínimo y máximo separados por una coma (ejemplo: -500,1500):", "Especificar escala para eje X", Me.XAxisScaleMinimum & "," & Me.XAxisScaleMaximum)
        End If

        ' A reply without a comma, such as a single number or empty text, changes nothing and
        ' skips the redraw.
        If str.IndexOf(",") >= 0 Then
            values = str
            Dim val2() As String = values.Split(",")
            Me.XAxisScaleMinimum = val2(0)
            Me.XAxisScaleMaximum = val2(1)
            Me.XAxisScaleMode = SCALEMODE.SCALEMODE_FIXED
            If Not m_blnAutoRefresh Then
                m_RefreshGraph(True)
            End If
        End If
    End Sub

    Private Sub ContextMenu_YAxisScaleAutomatic_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.YAxisScaleMode = SCALEMODE.SCALEMODE_AUTOMATIC
        If Not m_blnAutoRefresh Then
            m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_ZAxisScaleAutomatic_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.ZAxisScaleMode = SCALEMODE.SCALEMODE_AUTOMATIC
        If Not m_blnAutoRefresh Then
            m_RefreshGraph(True)
        End If
    End Sub


    ''' <summary>
    ''' Uses the same parsing and order of assignments as the X-axis fixed-scale handler, applied to
    ''' the Y-axis bounds and mode.
    ''' </summary>
    Private Sub ContextMenu_YAxisScaleFixed_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim str, values As String

        If m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH Then
            str = MyInputBox.InputBox2(m_BultInDialogLanguage, "Enter minimum and maximum values separated by a comma (eg: -500,1500):", "Specify scale for Y-axis", Me.YAxisScaleMinimum & "," & Me.YAxisScaleMaximum)
        Else
            str = MyInputBox.InputBox2(m_BultInDialogLanguage, "Introduzca los valores mínimo y máximo separados por una coma (ejemplo, -500,1500):", "Especificar escala para eje Y", Me.YAxisScaleMinimum & "," & Me.YAxisScaleMaximum)
        End If

        If str.IndexOf(",") >= 0 Then
            values = str
            Dim val2() As String = values.Split(",")
            Me.YAxisScaleMinimum = val2(0)
            Me.YAxisScaleMaximum = val2(1)
            Me.YAxisScaleMode = SCALEMODE.SCALEMODE_FIXED
            If Not m_blnAutoRefresh Then
                m_RefreshGraph(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same parsing and order of assignments again, applied to the Z-axis bounds and mode.
    ''' </summary>
    Private Sub ContextMenu_ZAxisScaleFixed_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim str, values As String

        If m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH Then
            str = MyInputBox.InputBox2(m_BultInDialogLanguage, "Enter minimum and maximum values separated by a comma (eg: -500,1500):", "Specify scale for Z-axis", Me.ZAxisScaleMinimum & "," & Me.ZAxisScaleMaximum)
        Else
            str = MyInputBox.InputBox2(m_BultInDialogLanguage, "Introduzca los valores mínimo y máximo separados por una coma (ejemplo, -500,1500):", "Especificar escala para eje Z", Me.ZAxisScaleMinimum & "," & Me.ZAxisScaleMaximum)
        End If

        If str.IndexOf(",") >= 0 Then
            values = str
            Dim val2() As String = values.Split(",")
            Me.ZAxisScaleMinimum = val2(0)
            Me.ZAxisScaleMaximum = val2(1)
            Me.ZAxisScaleMode = SCALEMODE.SCALEMODE_FIXED
            If Not m_blnAutoRefresh Then
                m_RefreshGraph(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each shadow handler and the surface handler flips one Boolean property and follows the
    ''' shared refresh rule.
    ''' </summary>
    Private Sub ContextMenu_CastShadows_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.CastShadows = Not Me.CastShadows
        If Not m_blnAutoRefresh Then
            m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_ToggleColoredShadows_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.ShadowColored = Not Me.ShadowColored
        If Not m_blnAutoRefresh Then
            m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_ToggleShadowsSmooth_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.ShadowSmooth = Not Me.ShadowSmooth
        If Not m_blnAutoRefresh Then
            m_RefreshGraph(True)
        End If
    End Sub

    ''' <summary>
    ''' Sets ShowSolidColors rather than toggling it, so repeated clicks keep solid colors on;
    ''' ContextMenu_GradientFill_Click sets it back to False.
    ''' </summary>
    Private Sub ContextMenu_SolidColors_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.ShowSolidColors = True
        If Not m_blnAutoRefresh Then
            m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_GradientFill_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.ShowSolidColors = False
        If Not m_blnAutoRefresh Then
            m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_Surface_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.ShowSurface = Not Me.ShowSurface
        If Not m_blnAutoRefresh Then
            m_RefreshGraph(True)
        End If
    End Sub

    ''' <summary>
    ''' Picks the wall style from the caption, in English or Spanish. An unmatched caption leaves
    ''' WallStyle unchanged but still reaches the refresh check.
    ''' </summary>
    Private Sub ContextMenu_WallStyle_Click(ByVal sender As Object, ByVal e As EventArgs)
        Select Case CType(sender, MenuItem).Text
            Case "Hidden", "Ocultas"
                Me.WallStyle = STYLEWALLS.STYLEWALLS_NOWALLS

            Case "Wire box", "Alambre"
                Me.WallStyle = STYLEWALLS.STYLEWALLS_BOXED

            Case "Visible", "Visibles"
                Me.WallStyle = STYLEWALLS.STYLEWALLS_VISIBLE

        End Select

        If Not m_blnAutoRefresh Then
            m_RefreshGraph(True)
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick a picture file. The filter limits the list to gif, jpg, png, bmp and tif,
    ''' and CheckFileExists refuses names of files that do not exist. Cancelling keeps the current
    ''' image and skips the redraw.
    ''' </summary>
    Private Sub ContextMenu_GridBackgroundImage_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim od As New System.Windows.Forms.OpenFileDialog
        od.Filter = "Pictures (*.gif,*.jpg,*.png,*.bmp,*.tif)|*.gif;*.jpg;*.png;*.bmp;*.tif"
        od.CheckFileExists = True
        If od.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' Image.FromFile keeps the file open for as long as the returned Image lives, so the
            ' chosen file stays locked while it is the grid background.
            Me.GridBackgroundImage = Drawing.Image.FromFile(od.FileName)
            If Not m_blnAutoRefresh Then
                m_RefreshGraph(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The prompt is pre-filled with the current percentage. Only a reply that IsNumeric accepts is
    ''' applied. CInt rounds halves to even, so "12.5" becomes 12 and "13.5" becomes 14.
    ''' </summary>
    Private Sub ContextMenu_GridBackgroundImageTransparency_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim str As String
        If m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH Then
            str = MyInputBox.InputBox2(m_BultInDialogLanguage, "Enter the transparency percentage of image (0-100)", "Specify transparency percentage for grid's background image", Me.GridBackgroundImageTransparency)
        Else
            str = MyInputBox.InputBox2(m_BultInDialogLanguage, "Introduzca el porcentaje de transparencia para la imagen de fondo de la rejilla (0-100)", "Especificar transparencia de imagen", Me.GridBackgroundImageTransparency)
        End If

        If IsNumeric(str) Then
            Me.GridBackgroundImageTransparency = CInt(str)
            If Not m_blnAutoRefresh Then
                m_RefreshGraph(True)
            End If
        End If
    End Sub

#End Region


#Region "3d Methods"

    ''' <summary>
    ''' Sets the wall background style from the caption, in English or Spanish. Matching is exact,
    ''' so the menu captions must equal these strings character for character, including "Gradente
    ''' vertical". An unmatched caption keeps the current style but still reaches the refresh check.
    ''' </summary>
    Private Sub ContextMenu_GridStyle_Click(ByVal sender As Object, ByVal e As EventArgs)
        Select Case CType(sender, MenuItem).Text
            Case "Transparent", "Transparente"
                Me.WallsBackStyle = STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_TRANSPARENT

            Case "Solid", "Color sólido"
                Me.WallsBackStyle = STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_SOLID

            Case "Bands pattern", "Bandas"
                Me.WallsBackStyle = STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_BANDS

            Case "Chess pattern", "Efecto ajedrez"
                Me.WallsBackStyle = STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_CHESS

            Case "Vertical gradient", "Gradente vertical"
                Me.WallsBackStyle = STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_GRADIENT

            Case "Vertical gradient (inverted)", "Gradiente vertical (invertido)"
                Me.WallsBackStyle = STYLEWALLBACKGROUND.STYLEWALLBACKGROUND_GRADIENT_INVERTED

        End Select

        If Not m_blnAutoRefresh Then
            m_RefreshGraph(True)
        End If
    End Sub

#End Region

End Class

End Namespace
