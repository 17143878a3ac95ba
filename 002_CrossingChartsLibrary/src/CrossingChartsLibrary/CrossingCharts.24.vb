' Builds the chart control's right-click menu from the chart's current state, so that the built-in
' customizations can all be reached from one tree of menu items. The single routine throws away
' any earlier menu and builds a new one. It picks English or Spanish captions from the dialog
' language field. It sorts the chart types into 2D and 3D groups and enables each type only when
' its dimension count fits the loaded series. Every item is wired to a ContextMenu_ handler
' elsewhere in this partial class, which does the work when the item is clicked; this routine only
' lays out the tree and sets enabled states. Because it takes a snapshot of names,
' chartDimensions, additionalCalculations, backgroundStyles and the style, language and permission
' fields, the menu only reflects later changes to them after this routine runs again.
Option Explicit On

Imports System.Drawing.Drawing2D
Imports System.Math
Imports System.Security.Cryptography
Imports Microsoft.Win32

Namespace CrossingChartsLibrary
Partial Public Class CrossingCharts
	Inherits System.Windows.Forms.UserControl

	Implements ICloneable

    '***************************************************************************************************************************************************
    ' Code for the contextual menu
    '***************************************************************************************************************************************************
    Private Sub m_RefreshContextualMenu()
        ' Working copy of the chart-type names. It is sorted for display, while Me.names keeps its
        ' original order, because that order is what indexes chartDimensions.
        Dim sortedNames() As String
        ' Stays True until the first sorted name beginning with "3D" is reached. This makes sure
        ' the "3D" group is created at most once per rebuild.
        Dim bln2D As Boolean
        Dim kp As Integer

        ' Clone gives a separate array, so the Array.Sort further down reorders only this copy.
        ' Sorting Me.names itself would break the link between each name and its entry in
        ' chartDimensions.
        sortedNames = CType(Me.names.Clone, String())
        bln2D = True
        ' Number of dimensions the loaded series carry. It is read once here and compared against
        ' each chart type's requirement when the enabled state is computed.
        kp = SeriesDimensions

        ' When the built-in dialog is not allowed, nothing is rebuilt and the ContextMenu the
        ' control already holds, if any, is left exactly as it was.
        If m_blnAllowBuiltinDialog Then

            ' One handler is shared by every chart-type entry. ContextMenu_Click therefore
            ' receives no index and must tell the entries apart from the sender it gets.
            Dim D As EventHandler = New EventHandler(AddressOf ContextMenu_Click)
            Dim A_kS As MenuItem
            Dim A_kS2D As MenuItem
            Dim A_kS3D As MenuItem
            Dim A_kItm As MenuItem
            Dim l_lng As Integer
            Dim i As Integer

            ' A fresh menu replaces the previous one on each call, so calling this routine again
            ' after a state change never piles up duplicate items.
            Me.ContextMenu = New System.Windows.Forms.ContextMenu

            With Me.ContextMenu
                ' Heading entry with no handler attached. DefaultItem makes it draw in bold, so it
                ' reads as a title at the top of the menu. Any language value other than
                ' LANG_ENGLISH gives the Spanish caption, and the same test picks every caption in
                ' this routine.
                A_kS = New MenuItem(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "--- Customize chart ---", "--- Personalizar gráfica ---")))
                A_kS.DefaultItem = True
                .MenuItems.Add(A_kS)

                .MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Title", "Título")), New EventHandler(AddressOf ContextMenu_Title_Click))

                ' The chart-type submenu first gets a "2D" child, which collects names until the
                ' first one beginning with "3D". A "3D" child is then created and collects every
                ' remaining name in the sorted list.
                A_kS = New MenuItem(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Chart type", "Tipo de gráfica")))
                A_kS2D = A_kS.MenuItems.Add("2D")
                ' Sorting groups names with the same leading characters together, and that is what
                ' makes a single switch from the 2D group to the 3D group work. Any name that
                ' sorts after the first "3D" name is placed in the 3D group, whatever its own
                ' prefix.
                System.Array.Sort(sortedNames)
                ' With a zero-length names array, UBound returns -1 and the loop body never runs,
                ' so the submenu holds only an empty "2D" child.
                For l_lng = 0 To UBound(sortedNames)
                    ' Substring(0, 2) needs every name to have at least two characters, or it
                    ' throws. Because bln2D is tested as well, the branch runs for the first "3D"
                    ' name only; later "3D" names skip it and go on into the same group.
                    If sortedNames(l_lng).Substring(0, 2) = "3D" And bln2D Then
                        bln2D = False
                        ' A_kS2D now points at the new 3D group, so this name and all the names
                        ' after it are added there instead of to the 2D group.
                        A_kS2D = A_kS.MenuItems.Add("3D")
                    End If
                    ' The entry's caption is the chart-type name itself, and it goes into
                    ' whichever group A_kS2D currently refers to.
                    A_kItm = A_kS2D.MenuItems.Add(sortedNames(l_lng), D)
                    ' Looks the name up in the unsorted array to get back the index that
                    ' chartDimensions uses. If names contain duplicates, IndexOf returns the first
                    ' match, so every duplicate takes that first entry's dimension value.
                    i = System.Array.IndexOf(Me.names, sortedNames(l_lng))
                    If i >= 0 Then
                        ' Enabled when the type needs from 2 up to kp dimensions, or when both the
                        ' type and the series are exactly 1-dimensional. With kp = 3, types
                        ' needing 2 or 3 are enabled and types needing 1 or 4 are not. With kp =
                        ' 1, only 1-dimension types are enabled. With kp = 2, only 2-dimension
                        ' types are, so 1-dimension types turn off once the series carry more than
                        ' one dimension.
                        A_kItm.Enabled = (chartDimensions(i) <= kp And chartDimensions(i) > 1) Or (kp = chartDimensions(i) And kp = 1)
                    Else
                        ' A name not found in Me.names has no chartDimensions entry to check, so
                        ' its item is shown disabled instead of being looked up with a negative
                        ' index.
                        A_kItm.Enabled = False
                    End If
                Next l_lng
                ' The chart-type submenu is attached to the top level only after it is fully
                ' built. It appears directly below the Title entry.
                .MenuItems.Add(A_kS)

                ' One entry for each additionalCalculations element, all sharing a single handler.
                ' As with the chart types, that handler must work out from the sender which
                ' calculation was chosen.
                A_kS = .MenuItems.Add(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Additional calculation", "Cálculo adicional"))
                ' UBound of a zero-length array is -1, so an empty list gives an empty submenu
                ' rather than an error.
                For l_lng = 0 To UBound(Me.additionalCalculations)
                    A_kS.MenuItems.Add(Me.additionalCalculations(l_lng), New EventHandler(AddressOf ContextMenu_additionalCalculations_Click))
                Next

                ' Margins submenu: there is one entry and one dedicated handler for each of the
                ' four sides.
                A_kS = .MenuItems.Add(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Margins", "Márgenes"))
                A_kS.MenuItems.Add("Top margin", New EventHandler(AddressOf ContextMenu_TopMargin_Click))
                A_kS.MenuItems.Add("Right margin", New EventHandler(AddressOf ContextMenu_RightMargin_Click))
                A_kS.MenuItems.Add("Bottom margin", New EventHandler(AddressOf ContextMenu_BottomMargin_Click))
                A_kS.MenuItems.Add("Left margin", New EventHandler(AddressOf ContextMenu_LeftMargin_Click))

                ' Top-level separators split the menu into groups: chart content, axes, selection
                ' and zoom, appearance, then animation and output.
                .MenuItems.Add("-")

                ' Table
                A_kS = New MenuItem(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Datatable", "Tabla de datos")))
                ' Data table submenu: a visibility toggle, the title and the two name toggles,
                ' then three alignment entries.
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Show/hide", "Mostrar/ocultar")), New EventHandler(AddressOf ContextMenu_ShowDataTable_Click))
                A_kS.MenuItems.Add("-")
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Datatable title", "Título de la tabla de datos")), New EventHandler(AddressOf ContextMenu_DataTable_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Show/hide X-axis items names on datatable", "Mostrar/ocultar nombres de elementos en la tabla de datos")), New EventHandler(AddressOf ContextMenu_ShowXAxisItems_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Show/hide series names on datatable", "Mostrar/ocultar nombres de las series en la tabla de datos")), New EventHandler(AddressOf ContextMenu_ShowLegendInDatatable_Click))
                A_kS.MenuItems.Add("-")
                ' The three alignment entries share ContextMenu_DataTableAlignment_Click, so that
                ' handler has to tell left, center and right apart itself.
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Align values to the left", "Alinear valores a la izquierda")), New EventHandler(AddressOf ContextMenu_DataTableAlignment_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Align values to the center", "Alinear valores al centro")), New EventHandler(AddressOf ContextMenu_DataTableAlignment_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Align values to the right", "Alinear valores a la derecha")), New EventHandler(AddressOf ContextMenu_DataTableAlignment_Click))
                .MenuItems.Add(A_kS)

                ' Legend
                A_kS = New MenuItem(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Legend", "Leyenda")))
                ' Legend submenu: a visibility toggle and the title, followed by the position
                ' choices.
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Show/hide", "Mostrar/ocultar")), New EventHandler(AddressOf ContextMenu_ShowLegend_Click))
                A_kS.MenuItems.Add("-")
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Legend title", "Título de la leyenda")), New EventHandler(AddressOf ContextMenu_Legend_Click))
                A_kS.MenuItems.Add("-")
                ' Eight legend positions are offered, with no middle/center position. All eight go
                ' to ContextMenu_LegendAlignment_Click, which must tell them apart from the
                ' sender.
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Align top/left", "Alinear arriba/izquierda")), New EventHandler(AddressOf ContextMenu_LegendAlignment_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Align top/center", "Alinear arriba/centro")), New EventHandler(AddressOf ContextMenu_LegendAlignment_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Align top/right", "Alinear arriba/derecha")), New EventHandler(AddressOf ContextMenu_LegendAlignment_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Align middle/left", "Alinear mitad/izquierda")), New EventHandler(AddressOf ContextMenu_LegendAlignment_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Align middle/right", "Alinear mitad/derecha")), New EventHandler(AddressOf ContextMenu_LegendAlignment_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Align bottom/left", "Alinear abajo/izquierda")), New EventHandler(AddressOf ContextMenu_LegendAlignment_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Align bottom/center", "Alinear abajo/centro")), New EventHandler(AddressOf ContextMenu_LegendAlignment_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Align bottom/right", "Alinear abajo/derecha")), New EventHandler(AddressOf ContextMenu_LegendAlignment_Click))
                .MenuItems.Add(A_kS)

                ' Points
                A_kS = New MenuItem(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Markers", "Marcadores")))
                ' Markers submenu: a visibility toggle, then the shape choices.
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Show/hide", "Mostrar/ocultar")), New EventHandler(AddressOf ContextMenu_ShowPoints_Click))
                A_kS.MenuItems.Add("-")
                ' Six marker shapes, three filled and three outlined, all share
                ' ContextMenu_PointStyle_Click.
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Filled Circles", "Círculos Rellenos")), New EventHandler(AddressOf ContextMenu_PointStyle_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Filled Squares", "Cuadrados Rellenos")), New EventHandler(AddressOf ContextMenu_PointStyle_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Filled Triangles", "Triángulos Rellenos")), New EventHandler(AddressOf ContextMenu_PointStyle_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Circles", "Círculos")), New EventHandler(AddressOf ContextMenu_PointStyle_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Squares", "Cuadrados")), New EventHandler(AddressOf ContextMenu_PointStyle_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Triangles", "Triángulos")), New EventHandler(AddressOf ContextMenu_PointStyle_Click))
                .MenuItems.Add(A_kS)

                ' Values
                A_kS = New MenuItem(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Values", "Valores")))
                ' Values submenu: a visibility toggle, nested Style and Location choices, and
                ' separate toggles for highlighting the maximum and the minimum value.
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Show/hide", "Mostrar/ocultar")), New EventHandler(AddressOf ContextMenu_Values_Click))
                ' A_kS2D is used here only as a variable for a nested submenu and has nothing to
                ' do with 2D charts. It is reused the same way for Location, Background fill, Grid
                ' and the 3D options.
                A_kS2D = A_kS.MenuItems.Add(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Style", "Estilo"))
                A_kS2D.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Standard", "Normal")), New EventHandler(AddressOf ContextMenu_ValuesStyle_Click))
                A_kS2D.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Rounded square", "Enmarcado")), New EventHandler(AddressOf ContextMenu_ValuesStyle_Click))
                A_kS2D.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Shadowed", "Sombreado")), New EventHandler(AddressOf ContextMenu_ValuesStyle_Click))
                A_kS2D = A_kS.MenuItems.Add(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Location", "Ubicación"))
                ' The three location choices share ContextMenu_ValuesLocation_Click, just as the
                ' three style choices above share ContextMenu_ValuesStyle_Click.
                A_kS2D.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Default", "Normal")), New EventHandler(AddressOf ContextMenu_ValuesLocation_Click))
                A_kS2D.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Inside", "Interior")), New EventHandler(AddressOf ContextMenu_ValuesLocation_Click))
                A_kS2D.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Smart", "Inteligente")), New EventHandler(AddressOf ContextMenu_ValuesLocation_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Toggle remark maximum", "Marcar/desmarcar valor máximo")), New EventHandler(AddressOf ContextMenu_RemarkMaximum_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Toggle remark minimum", "Marcar/desmarcar valor mínimo")), New EventHandler(AddressOf ContextMenu_RemarkMinimum_Click))
                .MenuItems.Add(A_kS)

                ' X-Axis
                A_kS = New MenuItem(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "X-axis", "Eje X")))
                ' X-axis submenu: visibility, direction, label rotation, dividers and title, then
                ' the scale mode.
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Show/hide", "Mostrar/ocultar")), New EventHandler(AddressOf ContextMenu_ShowXAxis_Click))
                A_kS.MenuItems.Add("-")
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Reverse direction", "Invertir dirección")), New EventHandler(AddressOf ContextMenu_XAxisReverse_Click))
                ' The 45-degree and 90-degree rotations have separate handlers, not one shared
                ' handler.
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Rotate X-axis labels 45º", "Rotar 45º las etiquetas en el eje X")), New EventHandler(AddressOf ContextMenu_XAxisRotate_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Rotate X-axis labels 90º", "Rotar 90º las etiquetas en el eje X")), New EventHandler(AddressOf ContextMenu_XAxisRotate90_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Show/hide X-axis dividers", "Mostrar/ocultar divisores eje X")), New EventHandler(AddressOf ContextMenu_ShowXAxisDividers_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "X-axis dividers count", "Número de divisores en el eje X")), New EventHandler(AddressOf ContextMenu_XAxisDividersCount_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "X-axis title", "Título del eje X")), New EventHandler(AddressOf ContextMenu_XAxisTitle_Click))
                A_kS.MenuItems.Add("-")
                ' Each axis offers the same three scale modes, automatic, automatic with a zero
                ' minimum, and fixed, and each mode on each axis has its own handler.
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Automatic scale", "Escala automática")), New EventHandler(AddressOf ContextMenu_XAxisScaleAutomatic_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Automatic scale (0 minimum)", "Escala automática (mínimo 0)")), New EventHandler(AddressOf ContextMenu_XAxisScaleAutomaticMinimumZero_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Fixed scale", "Escala fija")), New EventHandler(AddressOf ContextMenu_XAxisScaleFixed_Click))
                .MenuItems.Add(A_kS)

                ' Y-Axis
                A_kS = New MenuItem(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Y-axis", "Eje Y")))
                ' The Y axis has no visibility toggle, unlike the X axis. The divider-count entry
                ' goes to ContextMenu_ShowYAxisDividers_Click, while showing and hiding the
                ' dividers goes to ContextMenu_ToggleShowYAxisDividers_Click.
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Number of Y-axis dividers", "Número de divisores en el eje Y")), New EventHandler(AddressOf ContextMenu_ShowYAxisDividers_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Show/hide Y-axis dividers", "Mostrar/ocultar divisores en el eje Y")), New EventHandler(AddressOf ContextMenu_ToggleShowYAxisDividers_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Reverse direction", "Invertir dirección")), New EventHandler(AddressOf ContextMenu_YAxisReverse_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Rotate Y-axis values", "Rotar etiquetas en el eje Y")), New EventHandler(AddressOf ContextMenu_YAxisRotate_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Y-axis title", "Título del eje Y")), New EventHandler(AddressOf ContextMenu_YAxisTitle_Click))

                A_kS.MenuItems.Add("-")
                ' The Y-axis scale entries follow the same three-mode pattern as the X axis, each
                ' with its own handler.
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Automatic scale", "Escala automática")), New EventHandler(AddressOf ContextMenu_YAxisScaleAutomatic_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Automatic scale (0 minimum)", "Escala automática (mínimo 0)")), New EventHandler(AddressOf ContextMenu_YAxisScaleAutomaticMinimumZero_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Fixed scale", "Escala fija")), New EventHandler(AddressOf ContextMenu_YAxisScaleFixed_Click))
                .MenuItems.Add(A_kS)

                ' Z-Axis
                A_kS = New MenuItem(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Z-axis", "Eje Z")))
                ' The Z-axis submenu follows the Y-axis layout, with divider count, divider
                ' toggle, title, direction and the three scale modes, but has no label rotation
                ' entry.
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Number of Z-axis dividers", "Número de divisores en el eje Z")), New EventHandler(AddressOf ContextMenu_ShowZAxisDividers_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Show/hide Z-axis dividers", "Mostrar/ocultar divisores en el eje Z")), New EventHandler(AddressOf ContextMenu_ToggleShowZAxisDividers_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Z-axis title", "Título del eje Z")), New EventHandler(AddressOf ContextMenu_ZAxisTitle_Click))
                A_kS.MenuItems.Add("-")
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Reverse direction", "Invertir dirección")), New EventHandler(AddressOf ContextMenu_ZAxisReverse_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Automatic scale", "Escala automática")), New EventHandler(AddressOf ContextMenu_ZAxisScaleAutomatic_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Automatic scale (0 minimum)", "Escala automática (mínimo 0)")), New EventHandler(AddressOf ContextMenu_ZAxisScaleAutomaticMinimumZero_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Fixed scale", "Escala fija")), New EventHandler(AddressOf ContextMenu_ZAxisScaleFixed_Click))
                .MenuItems.Add(A_kS)

                ' Separator before the selection and zoom groups.
                .MenuItems.Add("-")

                ' Selection
                A_kS = New MenuItem(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Selection", "Selección")))
                ' Selection submenu: pie explosion, then four arithmetic operations, each with its
                ' own handler, applied to the selected values.
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Explode pieces (only pies)", "Separar sectores (sólo tartas)")), New EventHandler(AddressOf ContextMenu_ExplodePie_Click))
                A_kS.MenuItems.Add("-")
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Multiply", "Multiplicar")), New EventHandler(AddressOf ContextMenu_SelectionValueMultiply_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Divide", "Dividir")), New EventHandler(AddressOf ContextMenu_SelectionValueDivide_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Add", "Sumar")), New EventHandler(AddressOf ContextMenu_SelectionValueAdd_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Subtract", "Restar")), New EventHandler(AddressOf ContextMenu_SelectionValueSubtract_Click))
                .MenuItems.Add(A_kS)

                ' Zoom - Ampliacion
                A_kS = New MenuItem(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Zoom", "Ampliar")))
                ' Zoom submenu: toggle, in, out and restore, followed by the choice of which axes
                ' the zoom acts on.
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Enable/disable zoom", "Permitir/impedir ampliar")), New EventHandler(AddressOf ContextMenu_ZoomToggle))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Zoom in", "Ampliar")), New EventHandler(AddressOf ContextMenu_ZoomIn))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Zoom out", "Alejar")), New EventHandler(AddressOf ContextMenu_ZoomOut))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Restore", "Restaurar")), New EventHandler(AddressOf ContextMenu_ZoomRestore))
                A_kS.MenuItems.Add("-")
                ' Four zoom modes, each with its own handler: all axes, or only X, only Y or only
                ' Z.
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Apply zoom on each axis", "Aplicar ampliación sobre todos los ejes")), New EventHandler(AddressOf ContextMenu_ZoomModeBothAxis))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Apply zoom only on X-axis", "Aplicar ampliación sólo sobre el eje X")), New EventHandler(AddressOf ContextMenu_ZoomModeOnlyXAxis))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Apply zoom only on Y-axis", "Aplicar ampliación sólo sobre el eje Y")), New EventHandler(AddressOf ContextMenu_ZoomModeOnlyYAxis))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Apply zoom only on Z-axis", "Aplicar ampliación sólo sobre el eje Z")), New EventHandler(AddressOf ContextMenu_ZoomModeOnlyZAxis))
                .MenuItems.Add(A_kS)

                ' Enabled is set after the submenu has been added, and it still takes effect
                ' because A_kS refers to the same MenuItem that is now in the menu. Zoom stays
                ' available only for the XY, XY line, spline, date-time and XYZ styles listed
                ' here; for any other style the whole Zoom submenu is greyed out.
                A_kS.Enabled = (m_lngStyle = STYLE2D3D.STYLE2D_XY Or m_lngStyle = STYLE2D3D.STYLE2D_XY_DATETIME Or m_lngStyle = STYLE2D3D.STYLE2D_XY_LINE Or _
                                m_lngStyle = STYLE2D3D.STYLE2D_XY_LINE_DATETIME Or m_lngStyle = STYLE2D3D.STYLE2D_XY_SPLINE Or m_lngStyle = STYLE2D3D.STYLE3D_XYZ_SURFACE _
                                Or m_lngStyle = STYLE2D3D.STYLE3D_XYZ_SCATTER Or m_lngStyle = STYLE2D3D.STYLE3D_XYZ_SURFACE_TRIANGLE Or m_lngStyle = STYLE2D3D.STYLE3D_XYZ_LINE)

                ' Separator before the appearance groups: colors, hotspots, quality and special
                ' effects.
                .MenuItems.Add("-")

                ' Colores
                A_kS = New MenuItem(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Colors", "Colores")))
                ' Colors submenu: random series colors first, then colored areas grouped by
                ' separators. Every color entry has its own handler.
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Random series colors", "Colores de series aleatorios")), New EventHandler(AddressOf ContextMenu_RandomSeriesColors_Click))
                A_kS.MenuItems.Add("-")
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Background color", "Color de fondo")), New EventHandler(AddressOf ContextMenu_BackGroundColor_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Border color", "Color del borde")), New EventHandler(AddressOf ContextMenu_BorderColor_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Datatable background color", "Color del fondo de la tabla de datos")), New EventHandler(AddressOf ContextMenu_DatatableBackgroundColor_Click))
                A_kS.MenuItems.Add("-")
                ' The hotspot background and text colors are kept apart from the general colors by
                ' separators.
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "HotSpot backcolor", "Color de fondo de las etiquetas activas")), New EventHandler(AddressOf ContextMenu_HotSpotBackColor_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "HotSpot text color", "Color del texto de las etiquetas activas")), New EventHandler(AddressOf ContextMenu_HotSpotColor_Click))
                A_kS.MenuItems.Add("-")
                ' The primary and secondary grid colors are two separate settings, so the grid
                ' styles offered later can use either or both.
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Grid primay background color", "Color primario para el fondo de rejilla")), New EventHandler(AddressOf ContextMenu_PrimaryColor_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Grid secondary background color", "Color secundario para el fondo de rejilla")), New EventHandler(AddressOf ContextMenu_SecondaryColor_Click))
                A_kS.MenuItems.Add("-")
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Legend color", "Color de leyenda")), New EventHandler(AddressOf ContextMenu_LegendColor_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Legend background color", "Color de fondo de la leyenda")), New EventHandler(AddressOf ContextMenu_LegendBackColor_Click))
                A_kS.MenuItems.Add("-")
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Values background color", "Color del fondo de los valores")), New EventHandler(AddressOf ContextMenu_ValuesBackgroundColor_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Values color", "Color de los valores")), New EventHandler(AddressOf ContextMenu_ValuesColor_Click))
                A_kS.MenuItems.Add("-")
                ' There is one label color entry for each axis.
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "X-axis labels color", "Color de las etiquetas del eje X")), New EventHandler(AddressOf ContextMenu_XAxisColor_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Y-axis labels color", "Color de las etiquetas del eje Y")), New EventHandler(AddressOf ContextMenu_YAxisColor_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Z-axis labels color", "Color de las etiquetas del eje Z")), New EventHandler(AddressOf ContextMenu_ZAxisColor_Click))
                A_kS.MenuItems.Add("-")
                ' The surface color is grouped alone at the end.
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Surface color", "Color de la superficie")), New EventHandler(AddressOf ContextMenu_SurfaceColor_Click))
                .MenuItems.Add(A_kS)

                ' Hotspot
                A_kS = New MenuItem(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "HotSpots", "Etiquetas activas")))
                ' Hotspots submenu: a show/hide toggle and a toggle for the tracking cross.
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Show/hide", "Mostrar/ocultar")), New EventHandler(AddressOf ContextMenu_HotSpot_Click))
                A_kS.MenuItems.Add("-")
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Toggle cross", "Conmutar cruz de seguimiento")), New EventHandler(AddressOf ContextMenu_HotSpotCross_Click))
                .MenuItems.Add(A_kS)

                ' Quality
                A_kS = New MenuItem(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Quality", "Calidad")))
                ' Four quality levels, from best to low, share ContextMenu_Quality_Click, which
                ' has to tell them apart from the sender.
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Best (slowest)", "Mejor (más lento)")), New EventHandler(AddressOf ContextMenu_Quality_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "High", "Alta")), New EventHandler(AddressOf ContextMenu_Quality_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Standard", "Normal")), New EventHandler(AddressOf ContextMenu_Quality_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Low (fastest)", "Baja (más rápido)")), New EventHandler(AddressOf ContextMenu_Quality_Click))
                .MenuItems.Add(A_kS)

                ' Special effects
                A_kS = New MenuItem(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Special effects", "Efectos especiales")))
                ' Special effects submenu: the solid and gradient fill entries come first, then
                ' nested Background fill, Grid and 3D groups, with shadow, hole size, thickness
                ' and surface entries in between.
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Solid colors (faster)", "Colores sólidos (más rápido)")), New EventHandler(AddressOf ContextMenu_SolidColors_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Gradient fill (nicer but slower)", "Gradientes de color (más bonito pero más lento)")), New EventHandler(AddressOf ContextMenu_GradientFill_Click))
                A_kS.MenuItems.Add("-")

                ' Background fill
                A_kS2D = A_kS.MenuItems.Add(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Background fill", "Relleno del fondo"))
                ' The background fill choices come from backgroundStyles, one entry for each
                ' element, all sharing one handler. A zero-length array leaves the submenu empty.
                For l_lng = 0 To UBound(Me.backgroundStyles)
                    A_kS2D.MenuItems.Add(Me.backgroundStyles(l_lng), New EventHandler(AddressOf ContextMenu_BackgroundStyle_Click))
                Next l_lng

                ' Grid
                A_kS2D = A_kS.MenuItems.Add(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Grid", "Rejilla"))
                ' Grid submenu: background image and its transparency, then the grid fill styles.
                A_kS2D.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Background image", "Imagen de fondo")), New EventHandler(AddressOf ContextMenu_GridBackgroundImage_Click))
                A_kS2D.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Background image transparency", "Transparencia de la imagen de fondo")), New EventHandler(AddressOf ContextMenu_GridBackgroundImageTransparency_Click))
                A_kS2D.MenuItems.Add("-")

                ' Six grid fill styles share ContextMenu_GridStyle_Click.
                A_kS2D.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Transparent", "Transparente")), New EventHandler(AddressOf ContextMenu_GridStyle_Click))
                A_kS2D.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Solid", "Color sólido")), New EventHandler(AddressOf ContextMenu_GridStyle_Click))
                A_kS2D.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Bands pattern", "Bandas")), New EventHandler(AddressOf ContextMenu_GridStyle_Click))
                A_kS2D.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Chess pattern", "Efecto ajedrez")), New EventHandler(AddressOf ContextMenu_GridStyle_Click))
                A_kS2D.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Vertical gradient", "Gradiente vertical")), New EventHandler(AddressOf ContextMenu_GridStyle_Click))
                A_kS2D.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Vertical gradient (inverted)", "Gradiente vertical (invertido)")), New EventHandler(AddressOf ContextMenu_GridStyle_Click))

                ' Shadows and 3D
                A_kS.MenuItems.Add("-")

                ' Shadow options: a cast-shadow toggle (its caption limits it to 2D charts),
                ' smooth or solid, distance, and grey or colored.
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Cast shadows (only 2D charts)", "Mostrar/ocultar sombras (sólo gráficas 2D)")), New EventHandler(AddressOf ContextMenu_CastShadows_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Toggle smooth/solid shadow", "Cambiar sombra difuminada/sólida")), New EventHandler(AddressOf ContextMenu_ToggleShadowsSmooth_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Shadow distance", "Distancia de la sombra")), New EventHandler(AddressOf ContextMenu_ShadowsDistance_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Toggle grey/colored shadows", "Cambiar sombras color<->gris")), New EventHandler(AddressOf ContextMenu_ToggleColoredShadows_Click))

                A_kS.MenuItems.Add("-")

                ' Hole size applies to doughnut charts, while thickness and the surface toggle sit
                ' beside it in the same group.
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Hole size (doughnut)", "Tamaño del agujero central (doughnut)")), New EventHandler(AddressOf ContextMenu_HoleSize_Click))
                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Thickness", "Grosor")), New EventHandler(AddressOf ContextMenu_Thickness_Click))

                A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Toggle surface", "Muestra/oculta el nivel de superficie")), New EventHandler(AddressOf ContextMenu_Surface_Click))
                A_kS.MenuItems.Add("-")

                ' 3D stuff
                A_kS2D = A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "3D charts", "Gráficas 3D")), New EventHandler(AddressOf ContextMenu_CastShadows_Click))

                ' The wall style choices are nested two levels deep, under Special effects and
                ' then 3D charts. Hidden, wire box and visible share ContextMenu_WallStyle_Click.
                A_kS3D = A_kS2D.MenuItems.Add(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "3D walls", "Paredes 3D"))
                A_kS3D.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Hidden", "Ocultas")), New EventHandler(AddressOf ContextMenu_WallStyle_Click))
                A_kS3D.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Wire box", "Alambre")), New EventHandler(AddressOf ContextMenu_WallStyle_Click))
                A_kS3D.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Visible", "Visibles")), New EventHandler(AddressOf ContextMenu_WallStyle_Click))

                A_kS2D.MenuItems.Add("-")
                ' The slant and depth entries adjust 3D drawing. Their captions limit depth to 3D
                ' pie and doughnut charts.
                A_kS2D.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Slant X", "Distorsión X")), New EventHandler(AddressOf ContextMenu_SlantX_Click))
                A_kS2D.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Slant Y", "Distorsión Y")), New EventHandler(AddressOf ContextMenu_SlantY_Click))

                A_kS2D.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Depth (pie and doughnut 3D)", "Produndidad (tarta y doughnut 3D)")), New EventHandler(AddressOf ContextMenu_Depth_Click))

                A_kS2D.MenuItems.Add("-")
                ' There is one rotation-angle entry for each axis, each with its own handler.
                ' Their captions limit them to XYZ charts.
                A_kS2D.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "X axis rotation angle (only XYZ charts)", "Ángulo de rotación del eje X (sólo gráficas XYZ)")), New EventHandler(AddressOf ContextMenu_XAxisAngle_Click))
                A_kS2D.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Y axis rotation angle (only XYZ charts)", "Ángulo de rotación del eje Y (sólo gráficas XYZ)")), New EventHandler(AddressOf ContextMenu_YAxisAngle_Click))
                A_kS2D.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Z axis rotation angle (only XYZ charts)", "Ángulo de rotación del eje Z (sólo gráficas XYZ)")), New EventHandler(AddressOf ContextMenu_ZAxisAngle_Click))

                .MenuItems.Add(A_kS)

                .MenuItems.Add("-")
                ' Animate is a single top-level entry with no submenu.
                .MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Animate", "Animar")), New EventHandler(AddressOf ContextMenu_Animate))

                ' The save submenu is built only when m_blnPermisoEscrituraDisco is set. Otherwise
                ' it is left out entirely, so no save handler can be reached from this menu.
                If m_blnPermisoEscrituraDisco Then
                    A_kS = New MenuItem(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "Save image to file", "Salvar imagen a disco")))
                    ' PNG export at three resolutions: 300, 200 and 72 dpi, each with its own
                    ' handler.
                    A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "PNG format - very high quality (300 dpi)", "Formato PNG - muy alta calidad (300 ppp)")), New EventHandler(AddressOf ContextMenu_SaveVeryHighQuality_Click))
                    A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "PNG format - high quality (200 dpi)", "Formato PNG - alta calidad (200 ppp)")), New EventHandler(AddressOf ContextMenu_SaveHighQuality_Click))
                    A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "PNG format - standard quality (72 dpi)", "Formato PNG - calidad normal (72 ppp)")), New EventHandler(AddressOf ContextMenu_SaveStandardQuality_Click))
                    A_kS.MenuItems.Add("-")
                    ' SVG, animated GIF and PDF each sit in their own group, marked off by
                    ' separators.
                    A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "SVG format (vector)", "Formato SVG (vectorial)")), New EventHandler(AddressOf ContextMenu_SaveSVG_Click))
                    A_kS.MenuItems.Add("-")
                    A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "GIF format (animated)", "Formato GIF (animado)")), New EventHandler(AddressOf ContextMenu_SaveAnimatedGIF_Click))
                    A_kS.MenuItems.Add("-")
                    ' PDF comes in landscape, portrait and report-sheet layouts, each at 200 or 72
                    ' dpi, and every combination has its own handler.
                    A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "PDF format - landscape - high quality (200 dpi)", "Formato PDF - apaisado - alta calidad (200 ppp)")), New EventHandler(AddressOf ContextMenu_SavePDFHighQuality_Click))
                    A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "PDF format - landscape - standard quality (72 dpi)", "Formato PDF - apaisado - calidad normal (72 ppp)")), New EventHandler(AddressOf ContextMenu_SavePDFStandardQuality_Click))
                    A_kS.MenuItems.Add("-")
                    A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "PDF format - portrait - high quality (200 dpi)", "Formato PDF - vertical - alta calidad (200 ppp)")), New EventHandler(AddressOf ContextMenu_SavePDFPortraitHighQuality_Click))
                    A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "PDF format - portrait - standard quality (72 dpi)", "Formato PDF - vertical - calidad normal (72 ppp)")), New EventHandler(AddressOf ContextMenu_SavePDFPortraitStandardQuality_Click))
                    A_kS.MenuItems.Add("-")
                    A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "PDF format - report sheet - high quality (200 dpi)", "Formato PDF - hoja de informe - alta calidad (200 ppp)")), New EventHandler(AddressOf ContextMenu_SavePDFReportSheetHighQuality_Click))
                    A_kS.MenuItems.Add(CStr(IIf(m_BultInDialogLanguage = LANGUAGE.LANG_ENGLISH, "PDF format - report sheet - standard quality (72 dpi)", "Formato PDF - hoja de informe - calidad normal (72 ppp)")), New EventHandler(AddressOf ContextMenu_SavePDFReportSheetStandardQuality_Click))
                    ' When it is built, the save submenu is the last top-level entry, placed after
                    ' Animate.
                    .MenuItems.Add(A_kS)
                End If
            End With
        End If
    End Sub

End Class
End Namespace
