' Holds one value label on the chart: its text and number, where it sits, the hot spot it points
' to and the direction it is pushed away from that spot. Shapes added through the AddZone methods
' build one GraphicsPath that serves for the label's bounds and hit tests. The old and best-so-far
' positions are stored for callers that try out label placements, but this class neither reads nor
' sets them.
Namespace CrossingChartsLibrary
    <System.ComponentModel.Description("Esta clase proporciona funcionalidad para las etiquetas que muestran un valor en el gráfico")> _
    Public Class ValueCaption
        Private m_sngPosX, m_sngPosY As Double 'Position on the chart
        ''' <summary>
        ''' These are Integer, so Double hot spots passed to the constructor are rounded to the
        ''' nearest whole number.
        ''' </summary>
        Private m_intHotSpotX, m_intHotSpotY As Integer 'Point which the displacement line must reach
        Private m_sngPosXBestSoFar, m_sngPosYBestSoFar As Double 'Used for smart positioning
        Private m_sngPosXOld, m_sngPosYOld As Double 'Used for smart positioning
        Private m_strValue As String 'Value to show in the chart
        Private m_dblNumericValue As Double
        Public z As Single

        'Directions of line displacement
        Private m_sngXDisplacementDirection, m_sngYDisplacementDirection As Double

        'Custom caption
        Private m_strCaption As String

        Private m_intSeriesIndex As Integer, m_intItemIndex As Integer

        ''' <summary>
        ''' Starts empty, so Contains returns False and HasShape is False until a zone is added.
        ''' </summary>
        Private m_path As New Drawing2D.GraphicsPath
        Private m_blnShowDisplacementLine As Boolean
        Private m_size As New SizeF
        Public pointLeft, pointRight, pointTop, pointBottom As PointF
        Public pointLeftCalculated, pointRightCalculated, pointTopCalculated, pointBottomCalculated As Boolean

        Public dictIndex As Integer
        Public Sub New(ByVal seriesIndex As Integer, ByVal itemIndex As Integer, ByVal sngPosX As Double, ByVal sngPosY As Double, ByVal value As String, ByVal numericValue As Double, ByVal sngHotSpotX As Double, ByVal sngHotSpotY As Double, ByRef sngXDisplacementDirection As Double, ByRef sngYDisplacementDirection As Double)
            Me.m_intSeriesIndex = seriesIndex
            Me.m_intItemIndex = itemIndex
            ' Packs both indices into one key by shifting the series index 16 bits and adding the
            ' item index. Example: series 2, item 5 gives 131077. Different pairs stay distinct
            ' only while itemIndex is below 65536.
            Me.dictIndex = (CType(seriesIndex, Integer) << 16) + itemIndex

            ' Negative positions are clamped to 0 only here; MoveTo and the X and Y setters store
            ' any value.
            If sngPosX < 0 Then sngPosX = 0
            If sngPosY < 0 Then sngPosY = 0
            m_sngPosX = sngPosX
            m_sngPosY = sngPosY

            m_intHotSpotX = sngHotSpotX
            m_intHotSpotY = sngHotSpotY

            m_strValue = value
            m_dblNumericValue = numericValue

            m_sngYDisplacementDirection = sngYDisplacementDirection
            ' A direction of 0 is replaced by the sign of position minus hot spot on that axis,
            ' and stays 0 when the two are equal. The comparison uses the already rounded hot
            ' spot. Example: Y of 50 with a hot spot Y of 40 gives +1.
            If sngYDisplacementDirection = 0 Then
                If m_sngPosY > m_intHotSpotY Then
                    m_sngYDisplacementDirection = 1
                ElseIf m_sngPosY < m_intHotSpotY Then
                    m_sngYDisplacementDirection = -1
                End If
            End If

            m_sngXDisplacementDirection = sngXDisplacementDirection
            If sngXDisplacementDirection = 0 Then
                If m_sngPosX > m_intHotSpotX Then
                    m_sngXDisplacementDirection = 1
                ElseIf m_sngPosX < m_intHotSpotX Then
                    m_sngXDisplacementDirection = -1
                End If
            End If

        End Sub

        ''' <summary>The directions are derived from the position and the hot spot.</summary>
        Public Sub New(ByVal seriesIndex As Integer, ByVal itemIndex As Integer, ByVal sngPosX As Double, ByVal sngPosY As Double, ByVal value As String, ByVal numericValue As Double, ByVal sngHotSpotX As Double, ByVal sngHotSpotY As Double)
            Me.New(seriesIndex, itemIndex, sngPosX, sngPosY, value, numericValue, sngHotSpotX, sngHotSpotY, 0, 0)
        End Sub

        ''' <summary>The numeric value is read from value: 0 when it is not a number.</summary>
        Public Sub New(ByVal seriesIndex As Integer, ByVal itemIndex As Integer, ByVal sngPosX As Double, ByVal sngPosY As Double, ByVal value As String, ByVal sngHotSpotX As Double, ByVal sngHotSpotY As Double)
            Me.New(seriesIndex, itemIndex, sngPosX, sngPosY, value, If(IsNumeric(value), CDbl(value), 0), sngHotSpotX, sngHotSpotY, 0, 0)
        End Sub

        ''' <summary>The hot spot is the position itself.</summary>
        Public Sub New(ByVal seriesIndex As Integer, ByVal itemIndex As Integer, ByVal sngPosX As Double, ByVal sngPosY As Double, ByVal value As String, ByVal numericValue As Double)
            Me.New(seriesIndex, itemIndex, sngPosX, sngPosY, value, numericValue, sngPosX, sngPosY, 0, 0)
        End Sub

        ''' <summary>value may be a number or any object; the hot spot is the position itself.</summary>
        Public Sub New(ByVal seriesIndex As Integer, ByVal itemIndex As Integer, ByVal sngPosX As Double, ByVal sngPosY As Double, ByVal value As Object)
            Me.New(seriesIndex, itemIndex, sngPosX, sngPosY, CStr(value), If(IsNumeric(value), CDbl(value), 0), sngPosX, sngPosY, 0, 0)
        End Sub

        Public ReadOnly Property seriesIndex() As Integer
            Get
                Return m_intSeriesIndex
            End Get
        End Property

        Public ReadOnly Property itemIndex() As Integer
            Get
                Return m_intItemIndex
            End Get
        End Property

        Public Property X_Old() As Double
            Get
                Return m_sngPosXOld
            End Get
            Set(ByVal Value As Double)
                m_sngPosXOld = Value
            End Set
        End Property

        Public Property Y_Old() As Double
            Get
                Return m_sngPosYOld
            End Get
            Set(ByVal Value As Double)
                m_sngPosYOld = Value
            End Set
        End Property

        Public Property X_BestSoFar() As Double
            Get
                Return m_sngPosXBestSoFar
            End Get
            Set(ByVal Value As Double)
                m_sngPosXBestSoFar = Value
            End Set
        End Property

        Public Property Y_BestSoFar() As Double
            Get
                Return m_sngPosYBestSoFar
            End Get
            Set(ByVal Value As Double)
                m_sngPosYBestSoFar = Value
            End Set
        End Property

        Public Property ShowDisplacementLine() As Boolean
            Get
                Return m_blnShowDisplacementLine
            End Get
            Set(ByVal Value As Boolean)
                m_blnShowDisplacementLine = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns only the sign of the stored direction, so a stored 0.3 reads back as 1.
        ''' </summary>
        Public ReadOnly Property sngXDisplacementDirection() As Double
            Get
                If m_sngXDisplacementDirection > 0 Then
                    Return 1
                ElseIf m_sngXDisplacementDirection < 0 Then
                    Return -1
                Else
                    Return 0
                End If
            End Get
        End Property

        ''' <summary>
        ''' Unlike the X direction, Y can be changed after construction: the setter stores the raw
        ''' value and the getter returns its sign.
        ''' </summary>
        Public Property sngYDisplacementDirection() As Double
            Get
                If m_sngYDisplacementDirection > 0 Then
                    Return 1
                ElseIf m_sngYDisplacementDirection < 0 Then
                    Return -1
                Else
                    Return 0
                End If
            End Get
            Set(ByVal Value As Double)
                m_sngYDisplacementDirection = Value
            End Set
        End Property

        ''' <summary>
        ''' Bounds of all shapes added so far, converted to an integer Rectangle.
        ''' </summary>
        Public ReadOnly Property RECT() As System.Drawing.Rectangle
            Get
                Dim r As System.Drawing.RectangleF = m_path.GetBounds
                Return New System.Drawing.Rectangle(r.X, r.Y, r.Width, r.Height)
            End Get
        End Property

        Public ReadOnly Property PATH() As System.Drawing.Drawing2D.GraphicsPath
            Get
                Return m_path
            End Get
        End Property

        ''' <summary>
        ''' Every AddZone call appends to the same path, and this class never clears it, so zones
        ''' accumulate.
        ''' </summary>
        Public Sub AddZonePie(ByRef r As System.Drawing.Rectangle, ByVal angle As Double, ByVal sweepangle As Double)
            m_path.AddPie(r, angle, sweepangle)
        End Sub

        Public Sub AddZoneRectangle(ByRef r As System.Drawing.Rectangle)
            m_path.AddRectangle(r)
        End Sub

        Public Sub AddZoneCircle(ByRef r As System.Drawing.Rectangle)
            m_path.AddEllipse(r)
        End Sub

        ''' <summary>
        ''' With connect set to False, the added path becomes its own figure instead of being joined
        ''' to the last one.
        ''' </summary>
        Public Sub AddZonePath(ByRef path As System.Drawing.Drawing2D.GraphicsPath)
            m_path.AddPath(path, False)
        End Sub

        Public Sub AddZonePolygon(ByRef points() As System.Drawing.PointF)
            m_path.AddPolygon(points)
        End Sub

        ''' <summary>
        ''' Tests the point against the filled path. The path keeps its default Alternate fill mode,
        ''' so a point inside two overlapping zones tests as outside.
        ''' </summary>
        Public Function Contains(ByVal x As Single, ByVal y As Single) As Boolean
            If Not m_path Is Nothing Then
                Return m_path.IsVisible(x, y)
            Else
                Return False
            End If
        End Function

        Public Property Caption() As String
            Get
                Return m_strCaption
            End Get
            Set(ByVal Value As String)
                Me.m_strCaption = Value
            End Set
        End Property

        Public Property X() As Double
            Get
                Return m_sngPosX
            End Get
            Set(ByVal Value As Double)
                m_sngPosX = Value
            End Set
        End Property

        Public Property Y() As Double
            Get
                Return m_sngPosY
            End Get
            Set(ByVal Value As Double)
                m_sngPosY = Value
            End Set
        End Property

        ''' <summary>
        ''' A non-empty Caption wins, and a Nothing caption counts as empty because VB compares
        ''' Nothing as equal to "". Otherwise numeric text is parsed again and formatted with
        ''' strValueFormat, so "3.5" with "0.00" gives "3.50". Any other text is returned as stored.
        ''' </summary>
        Default Public ReadOnly Property Value(ByVal strValueFormat As String) As String
            Get
                If Me.m_strCaption <> "" Then
                    Return Me.m_strCaption
                Else
                    If IsNumeric(m_strValue) Then
                        Return Double.Parse(m_strValue).ToString(strValueFormat)
                    Else
                        Return m_strValue
                    End If
                End If
            End Get
        End Property

        ''' <summary>
        ''' True once any zone has added points to the path.
        ''' </summary>
        Public ReadOnly Property HasShape() As Boolean
            Get
                Return (m_path.PointCount > 0)
            End Get
        End Property

        Public ReadOnly Property ValueNumeric() As Double
            Get
                Return m_dblNumericValue
            End Get
        End Property

        ''' <summary>
        ''' Moves the label without touching the hot spot or the directions.
        ''' </summary>
        Public Sub MoveTo(ByVal X As Double, ByVal Y As Double)
            m_sngPosX = X
            m_sngPosY = Y
        End Sub

        Public Property X_HotSpot() As Integer
            Get
                Return m_intHotSpotX
            End Get
            Set(ByVal Value As Integer)
                m_intHotSpotX = Value
            End Set
        End Property

        Public Property Y_HotSpot() As Integer
            Get
                Return m_intHotSpotY
            End Get
            Set(ByVal Value As Integer)
                m_intHotSpotY = Value
            End Set
        End Property

        ''' <summary>
        ''' Straight-line distance from the hot spot to the position, rounded to an Integer.
        ''' Example: a hot spot at (0, 0) and a position at (3, 4) give 5.
        ''' </summary>
        Public ReadOnly Property Displacement() As Integer
            Get
                Return Math.Sqrt(( _
                m_intHotSpotX - m_sngPosX) ^ 2 + ( _
                m_intHotSpotY - m_sngPosY) ^ 2 _
                )
            End Get
        End Property

        Public Property Size() As SizeF
            Get
                Return m_size
            End Get
            Set(ByVal Value As SizeF)
                m_size = Value
            End Set
        End Property

    End Class
End Namespace
