' Event handlers for the chart control's right-click context menu, each changing one display
' setting and then redrawing. Most handlers follow one pattern: show a bilingual input box seeded
' with the current value, accept the reply only if it is not Nothing and is numeric, convert it,
' and assign it through the public property. After a change they call m_RefreshGraph(True), but
' only when m_blnAutoRefresh is False. The point-style handler instead maps the clicked item's
' English or Spanish caption to a STYLEPOINT value, the show-points handler toggles a flag, and
' the animate handler hands off to Animate. Axis angles are shown to the user in degrees but
' stored in radians.
Namespace CrossingChartsLibrary
Partial Public Class CrossingCharts
    Inherits System.Windows.Forms.UserControl
    Implements System.ICloneable

#Region "Declarations"
    'Fields that stores the size of the right margin
    'Fields that stores the size of the left margin
    'Fields that stores the size of the top margin
    'Fields that stores the size of the bottom margin
    'Fields that stores the offset of the shadow
#End Region


    'Contextual menu to set the style of points
    Private Sub ContextMenu_PointStyle_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        ' The style is chosen by the item's visible caption, so renaming a menu item or adding
        ' another language needs a matching Case label. A caption that matches no Case leaves
        ' PointStyle unchanged, yet the redraw below still runs. The CType cast throws if sender
        ' is not a MenuItem.
        Select Case CType(sender, MenuItem).Text
            Case "Filled Circles", "Círculos Rellenos"
                PointStyle = STYLEPOINT.STYLEPOINT_CIRCLE_FILLED
            Case "Filled Squares", "Cuadrados Rellenos"
                PointStyle = STYLEPOINT.STYLEPOINT_SQUARE_FILLED
            Case "Filled Triangles", "Triángulos Rellenos"
                PointStyle = STYLEPOINT.STYLEPOINT_TRIANGLE_FILLED
            Case "Triangles", "Triángulos"
                PointStyle = STYLEPOINT.STYLEPOINT_TRIANGLE
            Case "Circles", "Círculos"
                PointStyle = STYLEPOINT.STYLEPOINT_CIRCLE
            Case "Squares", "Cuadrados"
                PointStyle = STYLEPOINT.STYLEPOINT_SQUARE
        End Select

        ' The explicit redraw runs only when auto refresh is off, and this same guard ends every
        ' handler that changes a setting.
        If Not m_blnAutoRefresh Then Me.m_RefreshGraph(True)

    End Sub

    'Contextual menu to set the slant for X axis
    Private Sub ContextMenu_SlantX_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim s As String

        ' Only LANGUAGE.ENGLISH gets English prompts; any other language value falls through to
        ' the Spanish text.
        If m_BultInDialogLanguage = LANGUAGE.ENGLISH Then
            ' The current SlantX is passed as the default reply, so accepting it unchanged
            ' reassigns the same value and still triggers the redraw.
            s = MyInputBox.InputBox2(m_BultInDialogLanguage, "Enter the slant X factor", "Specify X rotation for chart", CStr(SlantX))
        Else
            s = MyInputBox.InputBox2(m_BultInDialogLanguage, "Introduzca el factor de rotación X", "Especificar rotación X", CStr(SlantX))
        End If

        ' A reply that is Nothing or not numeric is dropped silently, with no assignment and no
        ' redraw. IsNumeric screens the text so that the CDbl conversion below does not fail on
        ' ordinary non-numeric input.
        If s IsNot Nothing AndAlso IsNumeric(s) Then
            SlantX = CDbl(s)
            If Not m_blnAutoRefresh Then Me.m_RefreshGraph(True)
        End If

    End Sub

    'Contextual menu to set the angle of the X axis for an axonometric chart
    Private Sub ContextMenu_XAxisAngle_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim s As String

        If m_BultInDialogLanguage = LANGUAGE.ENGLISH Then
            ' The stored radian value is turned into degrees for display; for example, XAxisAngle
            ' = π/6 appears as 30.
            s = MyInputBox.InputBox2(m_BultInDialogLanguage, "Enter the angle of rotation for X axis", "Specify X axis rotation angle", CStr(XAxisAngle * 180 / Math.PI))
        Else
            s = MyInputBox.InputBox2(m_BultInDialogLanguage, "Introduzca el ángulo de rotación del eje X", "Especificar rotación del eje X", CStr(XAxisAngle * 180 / Math.PI))
        End If

        If s IsNot Nothing AndAlso IsNumeric(s) Then
            ' The reply is converted back to radians; entering 45 stores 45 × π / 180 ≈ 0.7854.
            XAxisAngle = CDbl(s) * Math.PI / 180
            If Not m_blnAutoRefresh Then Me.m_RefreshGraph(True)
        End If

    End Sub

    'Contextual menu to set the angle of the Y axis for an axonometric chart
    Private Sub ContextMenu_YAxisAngle_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim s As String

        If m_BultInDialogLanguage = LANGUAGE.ENGLISH Then
            ' Uses the same degree display as the X axis; a stored value of π/2 is offered as 90.
            s = MyInputBox.InputBox2(m_BultInDialogLanguage, "Enter the angle of rotation for Y axis", "Specify Y axis rotation angle", CStr(YAxisAngle * 180 / Math.PI))
        Else
            s = MyInputBox.InputBox2(m_BultInDialogLanguage, "Introduzca el ángulo de rotación del eje Y", "Especificar rotación del eje Y", CStr(YAxisAngle * 180 / Math.PI))
        End If

        If s IsNot Nothing AndAlso IsNumeric(s) Then
            ' Typing 90 stores about 1.5708 radians, which keeps the round trip through the dialog
            ' consistent with what is shown.
            YAxisAngle = CDbl(s) * Math.PI / 180
            If Not m_blnAutoRefresh Then Me.m_RefreshGraph(True)
        End If

    End Sub

    'Contextual menu to set the angle of the Z axis for an axonometric chart
    Private Sub ContextMenu_ZAxisAngle_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim s As String

        If m_BultInDialogLanguage = LANGUAGE.ENGLISH Then
            s = MyInputBox.InputBox2(m_BultInDialogLanguage, "Enter the angle of rotation for Z axis", "Specify Z axis rotation angle", CStr(ZAxisAngle * 180 / Math.PI))
        Else
            s = MyInputBox.InputBox2(m_BultInDialogLanguage, "Introduzca el ángulo de rotación del eje Z", "Especificar rotación del eje Z", CStr(ZAxisAngle * 180 / Math.PI))
        End If

        If s IsNot Nothing AndAlso IsNumeric(s) Then
            ' Typing a negative angle such as -30 passes IsNumeric and is stored as about -0.5236
            ' radians, because nothing here limits the range.
            ZAxisAngle = CDbl(s) * Math.PI / 180
            If Not m_blnAutoRefresh Then Me.m_RefreshGraph(True)
        End If

    End Sub


    'Contextual menu to set the distance of the simulated shadow
    Private Sub ContextMenu_ShadowsDistance_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim s As String

        If m_BultInDialogLanguage = LANGUAGE.ENGLISH Then
            ' The default text is read from the m_intShadowOffset field, while the new value is
            ' written through the ShadowOffset property. Any checks in that property apply only on
            ' the way in.
            s = MyInputBox.InputBox2(m_BultInDialogLanguage, "Enter the distance of the shadow", "Shadow distance", CStr(m_intShadowOffset))
        Else
            s = MyInputBox.InputBox2(m_BultInDialogLanguage, "Introduzca la distancia de la sombra", "Distancia de sombra", CStr(m_intShadowOffset))
        End If

        If s IsNot Nothing AndAlso IsNumeric(s) Then
            ' CInt rounds to the nearest integer, and halves go to the even neighbour: "2.5"
            ' becomes 2 and "3.5" becomes 4. A numeric reply too large for Integer makes CInt
            ' throw an OverflowException, which this handler does not catch.
            ShadowOffset = CInt(s)
            If Not m_blnAutoRefresh Then Me.m_RefreshGraph(True)
        End If

    End Sub

    'Contextual menu to set the slant for Y axis
    Private Sub ContextMenu_SlantY_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim s As String

        If m_BultInDialogLanguage = LANGUAGE.ENGLISH Then
            s = MyInputBox.InputBox2(m_BultInDialogLanguage, "Enter the slant Y factor", "Specify Y rotation for chart", CStr(SlantY))
        Else
            s = MyInputBox.InputBox2(m_BultInDialogLanguage, "Introduzca el factor de rotación Y", "Especificar rotación Y", CStr(SlantY))
        End If

        If s IsNot Nothing AndAlso IsNumeric(s) Then
            SlantY = CDbl(s)
            If Not m_blnAutoRefresh Then Me.m_RefreshGraph(True)
        End If

    End Sub

    'Contextual menu to set the thickness of cylinder, column and high/low charts
    Private Sub ContextMenu_Thickness_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim s As String

        If m_BultInDialogLanguage = LANGUAGE.ENGLISH Then
            s = MyInputBox.InputBox2(m_BultInDialogLanguage, "Enter thickness for cylinder, column and high-low charts", "Specify grosor", CStr(Thickness))
        Else
            s = MyInputBox.InputBox2(m_BultInDialogLanguage, "Introduzca el grosor para las gráficas de cilindros, columnas y máximo/mínimo", "Especificar grosor", CStr(Thickness))
        End If

        If s IsNot Nothing AndAlso IsNumeric(s) Then
            ' Thickness takes the reply as a Double with no range check here, so fractional values
            ' such as 0.5 are kept as typed.
            Thickness = CDbl(s)
            If Not m_blnAutoRefresh Then Me.m_RefreshGraph(True)
        End If

    End Sub


    'Contextual menu to set the Depth of the doughnut charts
    Private Sub ContextMenu_Depth_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim s As String

        If m_BultInDialogLanguage = LANGUAGE.ENGLISH Then
            ' The prompt text limits the depth to 3D doughnut and pie charts. This handler still
            ' assigns Depth whatever the current chart type is.
            s = MyInputBox.InputBox2(m_BultInDialogLanguage, "Enter depth for doughnut and pie charts (only 3D)", "Specify depth", CStr(Depth))
        Else
            s = MyInputBox.InputBox2(m_BultInDialogLanguage, "Introduzca la profundidad para las gráficas tarta y doughnut (sólo 3D)", "Especificar profundidad", CStr(Depth))
        End If

        If s IsNot Nothing AndAlso IsNumeric(s) Then
            ' Depth is converted with CInt, so a reply of 12.7 is stored as 13.
            Depth = CInt(s)
            If Not m_blnAutoRefresh Then Me.m_RefreshGraph(True)
        End If

    End Sub

    'Contextual menu to set the Hole Size of the doughnut charts
    Private Sub ContextMenu_HoleSize_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim s As String

        If m_BultInDialogLanguage = LANGUAGE.ENGLISH Then
            ' The 5-95 range appears only in the prompt text, and this handler passes any integer
            ' on to the HoleSize property.
            s = MyInputBox.InputBox2(m_BultInDialogLanguage, "Enter size of hole for doughnut charts as a percentage (5-95)", "Specify hole size", CStr(HoleSize))
        Else
            s = MyInputBox.InputBox2(m_BultInDialogLanguage, "Introduzca el tamaño en porcentage del agujero central para las gráficas doughnut (5-95)", "Especificar tamaño del agujero central", CStr(HoleSize))
        End If

        If s IsNot Nothing AndAlso IsNumeric(s) Then
            HoleSize = CInt(s)
            If Not m_blnAutoRefresh Then Me.m_RefreshGraph(True)
        End If

    End Sub

    'Contextual menu to set the top margin
    Private Sub ContextMenu_TopMargin_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim s As String

        If m_BultInDialogLanguage = LANGUAGE.ENGLISH Then
            ' The margin fields are shown as the default replies, and the new values are assigned
            ' through the Margin properties, all measured in pixels.
            s = MyInputBox.InputBox2(m_BultInDialogLanguage, "Enter height of top margin (in pixels):", "Change top margin", CStr(m_intMarginTop))
        Else
            s = MyInputBox.InputBox2(m_BultInDialogLanguage, "Introduzca el tamaño en pixels del margen superior:", "Cambiar el tamaño del margen superior", CStr(m_intMarginTop))
        End If

        If s IsNot Nothing AndAlso IsNumeric(s) Then
            ' A reply of 20 sets a 20-pixel top margin. Negative or very large numbers pass the
            ' numeric check unchanged.
            MarginTop = CInt(s)
            If Not m_blnAutoRefresh Then Me.m_RefreshGraph(True)
        End If

    End Sub

    'Contextual menu to set the bottom margin
    Private Sub ContextMenu_BottomMargin_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim s As String

        If m_BultInDialogLanguage = LANGUAGE.ENGLISH Then
            s = MyInputBox.InputBox2(m_BultInDialogLanguage, "Enter height of bottom margin (in pixels):", "Change bottom margin", CStr(m_intMarginBottom))
        Else
            s = MyInputBox.InputBox2(m_BultInDialogLanguage, "Introduzca el tamaño en pixels del margen inferior:", "Cambiar el tamaño del margen inferior", CStr(m_intMarginBottom))
        End If

        If s IsNot Nothing AndAlso IsNumeric(s) Then
            ' The bottom margin follows the same read-field, write-property pattern as the top
            ' margin.
            MarginBottom = CInt(s)
            If Not m_blnAutoRefresh Then Me.m_RefreshGraph(True)
        End If

    End Sub

    'Contextual menu to set the right margin
    Private Sub ContextMenu_RightMargin_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim s As String

        If m_BultInDialogLanguage = LANGUAGE.ENGLISH Then
            s = MyInputBox.InputBox2(m_BultInDialogLanguage, "Enter width of right margin (in pixels):", "Change right margin", CStr(m_intMarginRight))
        Else
            s = MyInputBox.InputBox2(m_BultInDialogLanguage, "Introduzca el tamaño en pixels del margen derecho:", "Cambiar el tamaño del margen derecho", CStr(m_intMarginRight))
        End If

        If s IsNot Nothing AndAlso IsNumeric(s) Then
            ' The right margin is converted with CInt like the other margins, so fractional
            ' replies are rounded.
            MarginRight = CInt(s)
            If Not m_blnAutoRefresh Then Me.m_RefreshGraph(True)
        End If

    End Sub

    'Contextual menu to set the left margin
    Private Sub ContextMenu_LeftMargin_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim s As String

        If m_BultInDialogLanguage = LANGUAGE.ENGLISH Then
            s = MyInputBox.InputBox2(m_BultInDialogLanguage, "Enter width of left margin (in pixels):", "Change left margin", CStr(m_intMarginLeft))
        Else
            s = MyInputBox.InputBox2(m_BultInDialogLanguage, "Introduzca el tamaño en pixels del margen izquierdo:", "Cambiar el tamaño del margen izquierdo", CStr(m_intMarginLeft))
        End If

        If s IsNot Nothing AndAlso IsNumeric(s) Then
            ' The left margin follows the same conversion and redraw steps as the other three
            ' margin handlers.
            MarginLeft = CInt(s)
            If Not m_blnAutoRefresh Then Me.m_RefreshGraph(True)
        End If

    End Sub

    'Contextual menu to set if points must be shown
    Private Sub ContextMenu_ShowPoints_Click(ByVal sender As Object, ByVal e As EventArgs)

        ' The flag is toggled with no dialog, so each click flips points on or off. It reads and
        ' writes through the property.
        ShowPoints = Not ShowPoints
        If Not m_blnAutoRefresh Then Me.m_RefreshGraph(True)

    End Sub

    'Contextual menu to animate
    Private Sub ContextMenu_Animate(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Animate is called directly, and unlike the other handlers this one does not check
        ' m_blnAutoRefresh or call m_RefreshGraph.
        Me.Animate()

    End Sub

End Class
End Namespace
