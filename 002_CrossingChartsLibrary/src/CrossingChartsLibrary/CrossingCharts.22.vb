' Handles every choice on the control's right-click popup menu, applying it to the chart and
' redrawing. Each handler gets its input in one of three ways: from the clicked MenuItem's
' caption, from a ColorDialog, or from MyInputBox.InputBox2. It then writes a property, and when
' m_blnAutoRefresh is False it calls m_RefreshGraph(True) to redraw. Captions are matched in
' English or Spanish, and dialog text follows m_BultInDialogLanguage. The export handlers save
' Resolution, set a fixed value while the file is produced, then restore it.
Option Strict Off

Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D

Namespace CrossingChartsLibrary
Partial Public Class CrossingCharts
    Inherits System.Windows.Forms.UserControl

#Region "Context menu"

    ' All these routines get called when an option is selected from the 
    '  right-click popup menu

    Private Sub ContextMenu_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim intIndex As Integer

        ' The clicked item's caption is looked up in names. names and values are parallel arrays,
        ' so the position found there selects the matching style in values. IndexOf gives -1 for a
        ' caption not in names, and the test below turns that into a no-op.
        intIndex = Array.IndexOf(names, DirectCast(sender, MenuItem).Text)

        If (intIndex >= 0) Then
            Dim intChartIndex As Integer

            ' ContextMenu_SelectChart decides which entry of m_Charts receives the style, and the
            ' index it returns addresses m_Charts directly.
            intChartIndex = ContextMenu_SelectChart()
            m_Charts(intChartIndex).Style = values(intIndex)

            ' Not binds to the Boolean before Or, so this reads (Not auto-refresh) Or (index > 1).
            ' Charts above index 1 are redrawn even with auto-refresh on; for index 0 or 1 with
            ' auto-refresh on, no redraw is requested here.
            If Not m_blnAutoRefresh Or intChartIndex > 1 Then m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_BackgroundStyle_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim intIndex As Integer

        ' Same parallel-array lookup as ContextMenu_Click, over backgroundStyles and
        ' backgroundStyles_Values; an unknown caption changes nothing.
        intIndex = Array.IndexOf(backgroundStyles, DirectCast(sender, MenuItem).Text)

        If (intIndex >= 0) Then
            BackStyle = backgroundStyles_Values(intIndex)
            If Not m_blnAutoRefresh Then m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_additionalCalculations_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim intIndex As Integer

        ' The caption's position in additionalCalculations picks the entry of
        ' additionalCalculations_Values that is assigned to Calculation.
        intIndex = Array.IndexOf(additionalCalculations, DirectCast(sender, MenuItem).Text)

        Calculation = additionalCalculations_Values(intIndex)
        If Not m_blnAutoRefresh Then m_RefreshGraph(True)
    End Sub


    Private Sub ContextMenu_BackGroundColor_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim dlgColor As New ColorDialog

        ' Every colour handler follows this pattern. The dialog opens with its custom-colour
        ' section expanded and preselected on the current colour. The property changes only when
        ' the user confirms with OK, so Cancel leaves the chart as it was.
        dlgColor.FullOpen = True
        dlgColor.Color = Me.BackColor
        If dlgColor.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.BackColor = dlgColor.Color
            If Not m_blnAutoRefresh Then m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_HotSpotBackColor_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim dlgColor As New ColorDialog

        dlgColor.FullOpen = True
        ' The dialog reads the field m_HotSpotBackColor but writes back through the
        ' HotSpotBackColor property, so the property setter runs on assignment.
        dlgColor.Color = m_HotSpotBackColor
        If dlgColor.ShowDialog() = Windows.Forms.DialogResult.OK Then
            HotSpotBackColor = dlgColor.Color
            If Not m_blnAutoRefresh Then m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_HotSpotColor_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim dlgColor As New ColorDialog

        dlgColor.FullOpen = True
        dlgColor.Color = m_HotSpotColor
        If dlgColor.ShowDialog() = Windows.Forms.DialogResult.OK Then
            HotSpotColor = dlgColor.Color
            If Not m_blnAutoRefresh Then m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_HotSpot_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Reads and writes the property itself, so each click flips the current state and the
        ' setter runs every time.
        HotSpotsEnabled = Not HotSpotsEnabled
        If Not m_blnAutoRefresh Then m_RefreshGraph(True)
    End Sub

    Private Sub ContextMenu_HotSpotCross_Click(ByVal sender As Object, ByVal e As EventArgs)
        HotSpotShowCross = Not HotSpotShowCross
        If Not m_blnAutoRefresh Then m_RefreshGraph(True)
    End Sub

    Private Sub ContextMenu_RandomSeriesColors_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' One colour per series: the array is sized from m_arrSeries.Length, so its upper bound is
        ' Length - 1.
        Dim colors((Me.m_arrSeries.Length - 1)) As Color

        For counter As Integer = 0 To colors.Length - 1
            ' Each channel is Rnd() * 128 + 127. Rnd returns a value in [0, 1), so after CInt
            ' rounding every channel falls in 127..255 and the colours stay light. For example,
            ' Rnd() = 0.5 gives 191, and 0.999 gives 254.872, which rounds to 255.
            colors(counter) = Color.FromArgb(CInt(Rnd() * 128 + 127), CInt(Rnd() * 128 + 127), CInt(Rnd() * 128 + 127))
        Next

        ' The whole array is assigned at once through SeriesColor rather than element by element.
        SeriesColor = colors

        If Not m_blnAutoRefresh Then m_RefreshGraph(True)
    End Sub

    Private Sub ContextMenu_DatatableBackgroundColor_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim dlgColor As New ColorDialog

        dlgColor.FullOpen = True
        dlgColor.Color = DataTableBackColor
        If dlgColor.ShowDialog() = Windows.Forms.DialogResult.OK Then
            DataTableBackColor = dlgColor.Color
            If Not m_blnAutoRefresh Then m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_PrimaryColor_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim dlgColor As New ColorDialog

        dlgColor.FullOpen = True
        dlgColor.Color = WallsBackColorPrincipal
        If dlgColor.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' The primary and secondary wall colours are chosen separately, each dialog starting
            ' from its own current value.
            WallsBackColorPrincipal = dlgColor.Color
            If Not m_blnAutoRefresh Then m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_SecondaryColor_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim dlgColor As New ColorDialog

        dlgColor.FullOpen = True
        dlgColor.Color = WallsBackColorSecondary
        If dlgColor.ShowDialog() = Windows.Forms.DialogResult.OK Then
            WallsBackColorSecondary = dlgColor.Color
            If Not m_blnAutoRefresh Then m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_ValuesBackgroundColor_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim dlgColor As New ColorDialog

        dlgColor.FullOpen = True
        dlgColor.Color = ValuesBackColor
        If dlgColor.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ValuesBackColor = dlgColor.Color
            If Not m_blnAutoRefresh Then m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_ValuesColor_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim dlgColor As New ColorDialog

        dlgColor.FullOpen = True
        dlgColor.Color = ValuesColor
        If dlgColor.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ValuesColor = dlgColor.Color
            If Not m_blnAutoRefresh Then m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_LegendColor_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim dlgColor As New ColorDialog

        dlgColor.FullOpen = True
        dlgColor.Color = m_LegendColor
        If dlgColor.ShowDialog() = Windows.Forms.DialogResult.OK Then
            LegendColor = dlgColor.Color
            If Not m_blnAutoRefresh Then m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_LegendBackColor_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim dlgColor As New ColorDialog

        dlgColor.FullOpen = True
        dlgColor.Color = m_LegendBackColor

        If dlgColor.ShowDialog() = Windows.Forms.DialogResult.OK Then
            LegendBackColor = dlgColor.Color
            If Not m_blnAutoRefresh Then m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_YAxisColor_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim dlgColor As New ColorDialog

        dlgColor.FullOpen = True
        dlgColor.Color = m_YAxisColor

        If dlgColor.ShowDialog() = Windows.Forms.DialogResult.OK Then
            YAxisColor = dlgColor.Color
            If Not m_blnAutoRefresh Then m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_ZAxisColor_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim dlgColor As New ColorDialog

        dlgColor.FullOpen = True
        dlgColor.Color = ZAxisColor
        If dlgColor.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ZAxisColor = dlgColor.Color
            If Not m_blnAutoRefresh Then m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_SurfaceColor_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim dlgColor As New ColorDialog

        dlgColor.FullOpen = True
        dlgColor.Color = m_YAxisColor
        If dlgColor.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' The chosen colour is wrapped in a new SolidBrush and assigned to SurfaceBrushStyle,
            ' so whatever brush was set there before is replaced by a solid fill.
            SurfaceBrushStyle = New SolidBrush(dlgColor.Color)
            If Not m_blnAutoRefresh Then m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_XAxisColor_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim dlgColor As New ColorDialog

        dlgColor.FullOpen = True
        dlgColor.Color = m_XAxisColor
        If dlgColor.ShowDialog() = Windows.Forms.DialogResult.OK Then
            XAxisColor = dlgColor.Color
            If Not m_blnAutoRefresh Then m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_BorderColor_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim dlgColor As New ColorDialog

        dlgColor.FullOpen = True
        dlgColor.Color = Me.BorderColor
        If dlgColor.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.BorderColor = dlgColor.Color
            If Not m_blnAutoRefresh Then m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_Quality_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim mnuitem As MenuItem

        mnuitem = DirectCast(sender, MenuItem)

        ' Options are matched by caption in either English or Spanish, so the menu captions must
        ' keep exactly these strings. Best maps to HighQuality, High to AntiAlias, Standard to
        ' Default and Low to None. A caption matching no Case leaves Quality unchanged but still
        ' reaches the redraw below.
        Select Case mnuitem.Text
            Case "Best (slowest)", "Mejor (más lento)"
                Me.Quality = SmoothingMode.HighQuality
            Case "High", "Alta"
                Me.Quality = SmoothingMode.AntiAlias
            Case "Standard", "Normal"
                Me.Quality = SmoothingMode.Default
            Case "Low (fastest)", "Baja (más rápido)"
                Me.Quality = SmoothingMode.None
        End Select

        If Not m_blnAutoRefresh Then m_RefreshGraph(True)
    End Sub

    Private Sub ContextMenu_Title_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim prompt As String

        ' Prompt and window title are English when m_BultInDialogLanguage equals
        ' BuiltInDialogLanguage.English, and Spanish for any other value. The current title is
        ' passed as the default text, so confirming without editing keeps it.
        If (m_BultInDialogLanguage = BuiltInDialogLanguage.English) Then
            prompt = MyInputBox.InputBox2(m_BultInDialogLanguage, "Enter title:", "Change chart's title", Me.Title)
        Else
            prompt = MyInputBox.InputBox2(m_BultInDialogLanguage, "Introduzca el título:", "Cambiar el título de la gráfica", Me.Title)
        End If

        ' An empty result is treated as nothing to apply, so the title cannot be cleared from this
        ' menu. A reply made only of spaces passes this test and becomes an empty title after
        ' Trim.
        If (prompt <> "") Then
            Me.Title = Trim(prompt)
            If Not m_blnAutoRefresh Then m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_DataTable_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim prompt As String

        If (m_BultInDialogLanguage = BuiltInDialogLanguage.English) Then
            prompt = MyInputBox.InputBox2(m_BultInDialogLanguage, "Enter datatable's title:", "Change datatable's title", Me.DataTableText)
        Else
            prompt = MyInputBox.InputBox2(m_BultInDialogLanguage, "Introduzca el título de la tabla de datos:", "Cambiar el título de la tabla de datos", Me.DataTableText)
        End If

        If (prompt <> "") Then
            ' Unlike the chart and axis titles, the datatable text is stored without Trim, keeping
            ' leading and trailing spaces.
            Me.DataTableText = prompt
            If Not m_blnAutoRefresh Then m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_Legend_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim prompt As String

        If (m_BultInDialogLanguage = BuiltInDialogLanguage.English) Then
            prompt = MyInputBox.InputBox2(m_BultInDialogLanguage, "Enter legend's title:", "Change legend's title", Me.LegendText)
        Else
            prompt = MyInputBox.InputBox2(m_BultInDialogLanguage, "Introduzca el título de la leyenda:", "Cambiar el título de la leyenda", Me.LegendText)
        End If

        If (prompt <> "") Then
            ' Stored untrimmed, as with the datatable text.
            Me.LegendText = prompt
            If Not m_blnAutoRefresh Then m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_XAxisTitle_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim prompt As String

        If (m_BultInDialogLanguage = BuiltInDialogLanguage.English) Then
            prompt = MyInputBox.InputBox2(m_BultInDialogLanguage, "Enter X-Axis' title:", "Change X-Axis' title", Me.XAxisTitle)
        Else
            prompt = MyInputBox.InputBox2(m_BultInDialogLanguage, "Introduzca el título del eje X:", "Cambiar el título del eje X", Me.XAxisTitle)
        End If

        If (prompt <> "") Then
            ' Trimmed like the chart title; the Y and Z axis title handlers below follow the same
            ' rule.
            Me.XAxisTitle = Trim(prompt)
            If Not m_blnAutoRefresh Then m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_YAxisTitle_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim prompt As String

        If (m_BultInDialogLanguage = BuiltInDialogLanguage.English) Then
            prompt = MyInputBox.InputBox2(m_BultInDialogLanguage, "Enter Y-Axis' title:", "Change Y-Axis' title", Me.YAxisTitle)
        Else
            prompt = MyInputBox.InputBox2(m_BultInDialogLanguage, "Introduzca el título del eje Y:", "Cambiar el título del eje Y", Me.YAxisTitle)
        End If

        If (prompt <> "") Then
            Me.YAxisTitle = Trim(prompt)
            If Not m_blnAutoRefresh Then m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_ZAxisTitle_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim prompt As String

        If (m_BultInDialogLanguage = BuiltInDialogLanguage.English) Then
            prompt = MyInputBox.InputBox2(m_BultInDialogLanguage, "Enter Z-Axis' title:", "Change Z-Axis' title", Me.ZAxisTitle)
        Else
            prompt = MyInputBox.InputBox2(m_BultInDialogLanguage, "Introduzca el título del eje Z:", "Cambiar el título del eje Z", Me.ZAxisTitle)
        End If

        If (prompt <> "") Then
            Me.ZAxisTitle = Trim(prompt)
            If Not m_blnAutoRefresh Then m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_SaveVeryHighQuality_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim savedialog As New SaveFileDialog
        Dim intResolution As Integer

        ' The current Resolution is kept so it can be restored once the file is written; the fixed
        ' export value applies only while the image is produced.
        intResolution = Me.Resolution

        ' AddExtension with DefaultExt makes the dialog append the PNG extension when the user
        ' types a name without one.
        savedialog.AddExtension = True
        savedialog.DefaultExt = "PNG"

        If (m_BultInDialogLanguage = BuiltInDialogLanguage.English) Then
            savedialog.Filter = "PNG format|*.png"
            savedialog.Title = "Save chart to file"
        Else
            savedialog.Filter = "Formato PNG|*.png"
            savedialog.Title = "Salvar imagen de gráfica a disco"
        End If

        If savedialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' 300 is the highest of the export resolutions in this menu, which uses 300, 200 and
            ' 72. Image is read only after Resolution is set. Resolution goes back to the saved
            ' value right after the write, so the control keeps its own setting.
            Me.Resolution = 300
            Me.Image.Save(savedialog.FileName, System.Drawing.Imaging.ImageFormat.Png)
            Me.Resolution = intResolution
        End If
    End Sub

    Private Sub ContextMenu_SaveHighQuality_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim savedialog As New SaveFileDialog
        Dim intResolution As Integer

        intResolution = Me.Resolution

        savedialog.AddExtension = True
        savedialog.DefaultExt = "PNG"

        If (m_BultInDialogLanguage = BuiltInDialogLanguage.English) Then
            savedialog.Filter = "PNG format|*.png"
            savedialog.Title = "Save chart to file"
        Else
            savedialog.Filter = "Formato PNG|*.png"
            savedialog.Title = "Salvar imagen de gráfica a disco"
        End If

        If savedialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' Same sequence as the very-high-quality save, at 200.
            Me.Resolution = 200
            Me.Image.Save(savedialog.FileName, System.Drawing.Imaging.ImageFormat.Png)
            Me.Resolution = intResolution
        End If
    End Sub

    Private Sub ContextMenu_SaveSVG_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim savedialog As New SaveFileDialog
        Dim intResolution As Integer

        intResolution = Me.Resolution

        savedialog.DefaultExt = "SVG"
        savedialog.AddExtension = True

        If (m_BultInDialogLanguage = BuiltInDialogLanguage.English) Then
            savedialog.Filter = "SVG format|*.svg"
            savedialog.Title = "Save chart to file"
        Else
            savedialog.Filter = "Formato SVG|*.svg"
            savedialog.Title = "Salvar imagen de gráfica a disco"
        End If

        If savedialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' Resolution is held at 72 while the SVG markup is built by CreateSVG(True).
            ' WriteAllText writes it in one call, replacing any existing file of that name.
            Me.Resolution = 72
            System.IO.File.WriteAllText(savedialog.FileName, Me.CreateSVG(True))
            Me.Resolution = intResolution
        End If
    End Sub

    Private Sub ContextMenu_SaveAnimatedGIF_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim savedialog As New SaveFileDialog
        Dim intResolution As Integer

        intResolution = Me.Resolution

        savedialog.DefaultExt = "GIF"
        savedialog.AddExtension = True

        If (m_BultInDialogLanguage = BuiltInDialogLanguage.English) Then
            savedialog.Filter = "GIF format|*.gif"
            savedialog.Title = "Save chart to file"
        Else
            savedialog.Filter = "Formato GIF|*.gif"
            savedialog.Title = "Salvar imagen de gráfica a disco"
        End If

        If savedialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.Resolution = 72
            ' CreateAnimatedGIF returns an object whose Save writes the GIF to the chosen path.
            ' The wave animation style is requested, and the other arguments are passed as fixed
            ' values.
            Me.CreateAnimatedGIF(20, 10, False, STYLEANIMATION.STYLEANIMATION_WAVE).Save(savedialog.FileName)
            Me.Resolution = intResolution
        End If
    End Sub

    Private Sub ContextMenu_SaveStandardQuality_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim savedialog As New SaveFileDialog
        Dim intResolution As Integer

        intResolution = Me.Resolution

        savedialog.DefaultExt = "PNG"
        savedialog.AddExtension = True

        If (m_BultInDialogLanguage = BuiltInDialogLanguage.English) Then
            savedialog.Filter = "PNG format|*.png"
            savedialog.Title = "Save chart to file"
        Else
            savedialog.Filter = "Formato PNG|*.png"
            savedialog.Title = "Salvar imagen de gráfica a disco"
        End If

        If savedialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' 72 is also the resolution the SVG and GIF exports use, so the standard PNG matches
            ' them.
            Me.Resolution = 72
            Me.Image.Save(savedialog.FileName, System.Drawing.Imaging.ImageFormat.Png)
            Me.Resolution = intResolution
        End If
    End Sub

    Private Sub ContextMenu_SavePDFHighQuality_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' The four PDF handlers differ only in the arguments passed to m_SavePDF: resolution 200
        ' or 72, and landscape or portrait orientation.
        m_SavePDF(200, STYLE_ORIENTATION.ORIENTATION_LANDSCAPE)
    End Sub

    Private Sub ContextMenu_SavePDFPortraitHighQuality_Click(ByVal sender As Object, ByVal e As EventArgs)
        m_SavePDF(200, STYLE_ORIENTATION.ORIENTATION_PORTRAIT)
    End Sub

    Private Sub ContextMenu_SavePDFStandardQuality_Click(ByVal sender As Object, ByVal e As EventArgs)
        m_SavePDF(72, STYLE_ORIENTATION.ORIENTATION_LANDSCAPE)
    End Sub

    Private Sub ContextMenu_SavePDFPortraitStandardQuality_Click(ByVal sender As Object, ByVal e As EventArgs)
        m_SavePDF(72, STYLE_ORIENTATION.ORIENTATION_PORTRAIT)
    End Sub

    Private Sub ContextMenu_SavePDFReportSheetHighQuality_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim savedialog As New SaveFileDialog
        Dim intResolution As Integer

        intResolution = Me.Resolution

        savedialog.AddExtension = True
        savedialog.DefaultExt = "PDF"

        If (m_BultInDialogLanguage = BuiltInDialogLanguage.English) Then
            savedialog.Filter = "PDF format|*.pdf"
            savedialog.Title = "Save chart to file"
        Else
            savedialog.Filter = "Formato PDF|*.pdf"
            savedialog.Title = "Salvar imagen de gráfica a disco"
        End If

        If savedialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.Resolution = 200
            ' CreatePDF_ReportSheet returns the document as a byte array, written in one call. The
            ' two report-sheet handlers differ only in the Resolution set around it: 200 here, 72
            ' below.
            System.IO.File.WriteAllBytes(savedialog.FileName, Me.CreatePDF_ReportSheet(50))
            Me.Resolution = intResolution
        End If
    End Sub

    Private Sub ContextMenu_SavePDFReportSheetStandardQuality_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim savedialog As New SaveFileDialog
        Dim intResolution As Integer

        intResolution = Me.Resolution

        savedialog.AddExtension = True
        savedialog.DefaultExt = "PDF"

        If (m_BultInDialogLanguage = BuiltInDialogLanguage.English) Then
            savedialog.Filter = "PDF format|*.pdf"
            savedialog.Title = "Save chart to file"
        Else
            savedialog.Filter = "Formato PDF|*.pdf"
            savedialog.Title = "Salvar imagen de gráfica a disco"
        End If

        If savedialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.Resolution = 72
            System.IO.File.WriteAllBytes(savedialog.FileName, Me.CreatePDF_ReportSheet(50))
            Me.Resolution = intResolution
        End If
    End Sub

    Private Sub ContextMenu_ValuesStyle_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim strText As String

        strText = DirectCast(sender, MenuItem).Text

        ' Captions are matched for both languages, and "Normal" is the Spanish caption for
        ' Standard. An unmatched caption leaves ValuesStyle unchanged but still triggers the
        ' redraw.
        If strText = "Standard" OrElse strText = "Normal" Then
            Me.ValuesStyle = STYLECAPTION.STYLECAPTION_STANDARD
        ElseIf strText = "Rounded square" OrElse strText = "Enmarcado" Then
            Me.ValuesStyle = STYLECAPTION.STYLECAPTION_ROUNDED_SQUARE
        ElseIf strText = "Shadowed" OrElse strText = "Sombreado" Then
            Me.ValuesStyle = STYLECAPTION.STYLECAPTION_SHADOWED
        End If

        If Not m_blnAutoRefresh Then m_RefreshGraph(True)
    End Sub

    Private Sub ContextMenu_ValuesLocation_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim strText As String

        strText = DirectCast(sender, MenuItem).Text

        ' Here "Normal" is the Spanish caption for Default, the same word the values-style menu
        ' uses for Standard. Each of these handlers must therefore be wired only to its own
        ' submenu's items.
        If strText = "Default" OrElse strText = "Normal" Then
            Me.ValuesLocationStyle = STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_DEFAULT
        ElseIf strText = "Inside" OrElse strText = "Interior" Then
            Me.ValuesLocationStyle = STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_INSIDE
        ElseIf strText = "Smart" OrElse strText = "Inteligente" Then
            Me.ValuesLocationStyle = STYLECAPTIONLOCATION.STYLECAPTIONLOCATION_SMART_PLACEMENT
        End If

        If Not m_blnAutoRefresh Then m_RefreshGraph(True)
    End Sub

    Private Sub ContextMenu_Values_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Flips whether values are drawn; the style and location chosen above are kept either way.
        Me.ShowValues = Not Me.ShowValues
        If Not m_blnAutoRefresh Then m_RefreshGraph(True)
    End Sub

    Private Sub ContextMenu_RemarkMaximum_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' This handler touches only MarkHighest; MarkLowest is toggled by its own item below.
        Me.MarkHighest = Not Me.MarkHighest
        If Not m_blnAutoRefresh Then m_RefreshGraph(True)
    End Sub

    Private Sub ContextMenu_RemarkMinimum_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.MarkLowest = Not Me.MarkLowest
        If Not m_blnAutoRefresh Then m_RefreshGraph(True)
    End Sub

    Private Sub ContextMenu_ShowLegend_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.ShowLegend = Not Me.ShowLegend
        If Not m_blnAutoRefresh Then m_RefreshGraph(True)
    End Sub

    Private Sub ContextMenu_ShowDataTable_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.ShowDataTable = Not Me.ShowDataTable
        If Not m_blnAutoRefresh Then m_RefreshGraph(True)
    End Sub

    Private Sub ContextMenu_ShowXAxisDividers_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.ShowDividersX = Not Me.ShowDividersX
        If Not m_blnAutoRefresh Then m_RefreshGraph(True)
    End Sub

    ''' <summary>
    ''' These two handlers toggle ShowDividersY and ZAxisShowDividers. The similarly named
    ''' ContextMenu_ShowYAxisDividers_Click and ContextMenu_ShowZAxisDividers_Click below set
    ''' divider counts rather than toggling.
    ''' </summary>
    Private Sub ContextMenu_ToggleShowYAxisDividers_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.ShowDividersY = Not Me.ShowDividersY
        If Not m_blnAutoRefresh Then m_RefreshGraph(True)
    End Sub

    Private Sub ContextMenu_ToggleShowZAxisDividers_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.ZAxisShowDividers = Not Me.ZAxisShowDividers
        If Not m_blnAutoRefresh Then m_RefreshGraph(True)
    End Sub

    Private Sub ContextMenu_ShowYAxisDividers_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim prompt As String

        If (m_BultInDialogLanguage = BuiltInDialogLanguage.English) Then
            ' The current count, converted with CStr, is offered as the default text.
            prompt = MyInputBox.InputBox2(m_BultInDialogLanguage, "Enter number of Y-Axis dividers (0=hide, 10=recommended)", "Change Y-Axis dividers count", CStr(Me.YAxisDividersCount))
        Else
            prompt = MyInputBox.InputBox2(m_BultInDialogLanguage, "Introduzca el número de divisores en el eje Y (0=ocultar eje, 10=recomendado)", "Cambiar número de divisores en el eje Y", CStr(Me.YAxisDividersCount))
        End If

        ' Only numeric replies are applied; an empty or non-numeric reply leaves the count
        ' unchanged. IsNumeric also accepts decimals, and CLng rounds them half to even, so "2.5"
        ' gives 2 and "3.5" gives 4. A number beyond the Long range passes IsNumeric but makes
        ' CLng raise an OverflowException.
        If IsNumeric(prompt) Then
            Me.YAxisDividersCount = CLng(prompt)
            If Not m_blnAutoRefresh Then m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_ShowZAxisDividers_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim prompt As String

        If (m_BultInDialogLanguage = BuiltInDialogLanguage.English) Then
            prompt = MyInputBox.InputBox2(m_BultInDialogLanguage, "Enter number of Z-Axis dividers (0=hide, 10=recommended)", "Change Z-Axis dividers count", CStr(Me.ZAxisDividersCount))
        Else
            prompt = MyInputBox.InputBox2(m_BultInDialogLanguage, "Introduzca el número de divisores en el eje Z (0=ocultar eje, 10=recomendado)", "Cambiar número de divisores en el eje Z", CStr(Me.ZAxisDividersCount))
        End If

        If IsNumeric(prompt) Then
            ' Same numeric check and rounding as the Y-Axis count.
            Me.ZAxisDividersCount = CLng(prompt)
            If Not m_blnAutoRefresh Then m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_XAxisDividersCount_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim prompt As String

        If (m_BultInDialogLanguage = BuiltInDialogLanguage.English) Then
            prompt = MyInputBox.InputBox2(m_BultInDialogLanguage, "Enter number of X-Axis dividers (0=one for each item)", "Change X-Axis dividers count", CStr(Me.XAxisDividersCount))
        Else
            prompt = MyInputBox.InputBox2(m_BultInDialogLanguage, "Introduzca el número de divisores en el eje X (0=uno para cada elemento)", "Cambiar número de divisores en el eje X", CStr(Me.XAxisDividersCount))
        End If

        ' Negative numbers also pass IsNumeric and are assigned as given; this handler applies no
        ' range check before setting XAxisDividersCount.
        If IsNumeric(prompt) Then
            Me.XAxisDividersCount = CLng(prompt)
            If Not m_blnAutoRefresh Then m_RefreshGraph(True)
        End If
    End Sub

    Private Sub ContextMenu_ShowXAxisItems_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Although the handler is named for the X-axis items, the flag it toggles is
        ' ShowItemsLegend.
        Me.ShowItemsLegend = Not Me.ShowItemsLegend
        If Not m_blnAutoRefresh Then m_RefreshGraph(True)
    End Sub

    Private Sub ContextMenu_ShowLegendInDatatable_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Only the datatable's legend flag is toggled here; ShowLegend and ShowDataTable keep
        ' their own values.
        Me.ShowLegendInDataTable = Not Me.ShowLegendInDataTable
        If Not m_blnAutoRefresh Then m_RefreshGraph(True)
    End Sub

    Private Sub ContextMenu_ShowXAxis_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Like the other toggles, this one redraws only when auto-refresh is off.
        Me.ShowXAxis = Not Me.ShowXAxis
        If Not m_blnAutoRefresh Then m_RefreshGraph(True)
    End Sub

#End Region

End Class
End Namespace
