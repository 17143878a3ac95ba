''' <summary>
''' A chart filling a shown form, as a host has it, whose mouse input a test can drive.
''' </summary>
Public Class TestChart
    Inherits CrossingCharts

    Public ReadOnly Host As New Form With {.ClientSize = New Size(600, 400), .ShowInTaskbar = False}

    Public Sub New(ByVal chartStyle As STYLE2D3D)
        ' Fill makes the chart cover the host's 600 by 400 client area once added, and showing the
        ' form last puts it on screen with its style already set.
        Dock = DockStyle.Fill
        Host.Controls.Add(Me)
        Style = chartStyle
        Host.Show()
    End Sub

    ''' <summary>
    ''' Leaving the button as None gives a hover, and passing a held button gives one step of a
    ''' drag.
    ''' </summary>
    Public Sub MouseAt(ByVal p As Point, Optional ByVal button As MouseButtons = MouseButtons.None)
        OnMouseMove(New MouseEventArgs(button, 0, p.X, p.Y, 0))
    End Sub

    Public Sub OnMouseDownAt(ByVal p As Point)
        OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0))
    End Sub

    Public Sub OnMouseUpAt(ByVal p As Point)
        OnMouseUp(New MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0))
    End Sub

    ''' <summary>
    ''' Down then up at p, with no move between them.
    ''' </summary>
    Public Sub ClickAt(ByVal p As Point, Optional ByVal button As MouseButtons = MouseButtons.Left)
        OnMouseDown(New MouseEventArgs(button, 1, p.X, p.Y, 0))
        OnMouseUp(New MouseEventArgs(button, 1, p.X, p.Y, 0))
    End Sub

    Public Sub Wheel(ByVal p As Point, ByVal delta As Integer)
        OnMouseWheel(New MouseEventArgs(MouseButtons.None, 0, p.X, p.Y, delta))
    End Sub

    ''' <summary>Counts the pixels of Image that have the colour c.</summary>
    Public Function PixelsOf(ByVal c As Color) As Integer
        Dim n As Integer = 0
        ' Only even x and even y are sampled, so a 600 by 400 image yields at most 60000.
        For x As Integer = 0 To Image.Width - 1 Step 2
            For y As Integer = 0 To Image.Height - 1 Step 2
                ' ToArgb compares alpha as well.
                If Image.GetPixel(x, y).ToArgb() = c.ToArgb() Then n += 1
            Next
        Next
        Return n
    End Function
End Class
