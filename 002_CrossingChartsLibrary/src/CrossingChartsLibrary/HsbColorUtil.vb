Namespace CrossingChartsLibrary
    ''' <summary>
    ''' A colour given by hue (0-360), luminance (0-1) and saturation (0-1), as the surface hue
    ''' gradient takes it; Color gives the same colour in RGB.
    ''' </summary>
    Public Class HsbColorUtil
        ''' <summary>
        ''' The three values are stored as given; only Color turns them into RGB.
        ''' </summary>
        Private m_Hue, m_Luminance, m_Saturation As Double

        Public Sub New(ByVal hue As Double, ByVal luminance As Double, ByVal saturation As Double)
            m_Hue = hue
            m_Luminance = luminance
            m_Saturation = saturation
        End Sub

        Public ReadOnly Property Hue() As Double
            Get
                Return m_Hue
            End Get
        End Property

        Public ReadOnly Property Luminance() As Double
            Get
                Return m_Luminance
            End Get
        End Property

        Public ReadOnly Property Saturation() As Double
            Get
                Return m_Saturation
            End Get
        End Property

        Public ReadOnly Property Color() As Color
            Get
                ' q and p are the upper and lower channel levels of the HSL-to-RGB conversion;
                ' luminance 0.5 with saturation 1 gives q = 1 and p = 0.
                Dim q As Double = If(m_Luminance < 0.5, m_Luminance * (1 + m_Saturation), m_Luminance + m_Saturation - m_Luminance * m_Saturation)
                Dim p As Double = 2 * m_Luminance - q
                ' The hue is reduced to one turn and scaled to 0-1, and red, green and blue then
                ' read it a third of a turn apart.
                Dim h As Double = (m_Hue Mod 360) / 360
                Return Color.FromArgb(ToByte(p, q, h + 1 / 3), ToByte(p, q, h), ToByte(p, q, h - 1 / 3))
            End Get
        End Property

        Private Shared Function ToByte(ByVal p As Double, ByVal q As Double, ByVal t As Double) As Integer
            ' t is wrapped back into 0-1 once. Trace for hue 0, luminance 0.5, saturation 1: red t
            ' = 1/3 falls in the q band, giving 255; green t = 0 gives p + 0 = 0; blue t = -1/3
            ' wraps to 2/3 and gives p = 0, so the colour is pure red.
            If t < 0 Then t += 1
            If t > 1 Then t -= 1
            Dim v As Double
            If t < 1 / 6 Then
                v = p + (q - p) * 6 * t
            ElseIf t < 1 / 2 Then
                v = q
            ElseIf t < 2 / 3 Then
                v = p + (q - p) * (2 / 3 - t) * 6
            Else
                v = p
            End If
            ' Clamping to 0-1 before scaling keeps each channel in 0-255.
            Return CInt(Math.Round(Math.Max(0, Math.Min(1, v)) * 255))
        End Function
    End Class
End Namespace
