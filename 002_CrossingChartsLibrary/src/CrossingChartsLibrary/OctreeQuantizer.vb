Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Namespace CrossingChartsLibrary.ImageQuantization
    ''' <summary>
    ''' Octree colour quantisation: every pixel colour goes into a tree of depth maxColorBits, and
    ''' the deepest branches are merged into their averages until no more than maxColors leaves
    ''' are left. The result is an 8bpp indexed bitmap whose 256-entry palette holds those
    ''' averages, the rest black.
    ''' </summary>
    Public Class OctreeQuantizer
        ''' <summary>
        ''' One tree node; a leaf's Red, Green and Blue are channel sums over PixelCount pixels, and
        ''' these sums are averaged only when the palette is built.
        ''' </summary>
        Private Class Node
            Public Leaf As Boolean
            Public PixelCount As Integer
            Public Red, Green, Blue As Long
            Public Children(7) As Node
            Public PaletteIndex As Integer
        End Class

        ''' <summary>
        ''' m_leafCount counts the current leaves and is compared with m_maxColors after each pixel
        ''' is added.
        ''' </summary>
        Private m_maxColors, m_maxColorBits, m_leafCount As Integer
        ''' <summary>
        ''' One list per level above the leaf level, holding the nodes of that level that have not
        ''' been merged yet; Reduce takes its candidates from here.
        ''' </summary>
        Private m_reducible() As List(Of Node)

        Public Sub New(ByVal maxColors As Integer, ByVal maxColorBits As Integer)
            ' Both limits are clamped, so New(0, 12) gives 1 colour and 8 bits per channel, and
            ' the palette can never need more than the 256 entries an 8bpp bitmap has.
            m_maxColors = Math.Min(Math.Max(maxColors, 1), 256)
            m_maxColorBits = Math.Min(Math.Max(maxColorBits, 1), 8)
        End Sub

        Public Function Quantize(ByVal source As Image) As Bitmap
            Dim width As Integer = source.Width, height As Integer = source.Height
            Dim pixels(width * height - 1) As Integer
            ' Drawing the source onto a 32bpp ARGB copy gives every input format the same layout,
            ' and each pixel then reads as one Integer 0xAARRGGBB.
            Using copy As New Bitmap(width, height, PixelFormat.Format32bppArgb)
                Using g As Graphics = Graphics.FromImage(copy)
                    g.DrawImage(source, 0, 0, width, height)
                End Using
                Dim data As BitmapData = copy.LockBits(New Rectangle(0, 0, width, height), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
                For y As Integer = 0 To height - 1
                    ' Rows are copied one at a time because Stride can be larger than width * 4.
                    Marshal.Copy(IntPtr.Add(data.Scan0, y * data.Stride), pixels, y * width, width)
                Next
                copy.UnlockBits(data)
            End Using

            ' The count and the level lists are reset on each call, so one quantizer can be reused
            ' for several images.
            m_leafCount = 0
            ReDim m_reducible(m_maxColorBits - 1)
            For level As Integer = 0 To m_maxColorBits - 1
                m_reducible(level) = New List(Of Node)
            Next
            Dim root As Node = NewNode(0)
            For Each argb As Integer In pixels
                AddColor(root, argb, 0)
                ' Merging right after each pixel keeps the tree at no more than m_maxColors leaves
                ' while it is built, not just at the end.
                While m_leafCount > m_maxColors
                    Reduce()
                End While
            Next

            Dim palette As New List(Of Color)
            ' Palette indices follow a depth-first walk in child order, and FindLeaf later reaches
            ' the same leaves.
            BuildPalette(root, palette)

            Dim result As New Bitmap(width, height, PixelFormat.Format8bppIndexed)
            Dim pal As ColorPalette = result.Palette
            For i As Integer = 0 To pal.Entries.Length - 1
                ' The palette never has more entries than m_maxColors, so any entries after it are
                ' filled with black.
                pal.Entries(i) = If(i < palette.Count, palette(i), Color.Black)
            Next
            result.Palette = pal

            Dim target As BitmapData = result.LockBits(New Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, PixelFormat.Format8bppIndexed)
            ' The row buffer is one stride wide; its bytes past width stay 0 and are written out
            ' as padding.
            Dim row(target.Stride - 1) As Byte
            For y As Integer = 0 To height - 1
                For x As Integer = 0 To width - 1
                    row(x) = CByte(FindLeaf(root, pixels(y * width + x)).PaletteIndex)
                Next
                Marshal.Copy(row, 0, IntPtr.Add(target.Scan0, y * target.Stride), target.Stride)
            Next
            result.UnlockBits(target)
            Return result
        End Function

        Private Function NewNode(ByVal level As Integer) As Node
            Dim n As New Node
            ' Only nodes at depth m_maxColorBits are created as leaves; every other node is
            ' registered with its level so that Reduce can merge it later.
            If level = m_maxColorBits Then
                n.Leaf = True
                m_leafCount += 1
            Else
                m_reducible(level).Add(n)
            End If
            Return n
        End Function

        Private Shared Function ChildIndex(ByVal argb As Integer, ByVal level As Integer) As Integer
            Dim shift As Integer = 7 - level
            ' Takes bit (7 - level) of red, green and blue, in that order of weight. For example,
            ' red 0x80, green 0x00 and blue 0xFF at level 0 give 4 + 0 + 1 = 5.
            Return (((argb >> (16 + shift)) And 1) << 2) Or (((argb >> (8 + shift)) And 1) << 1) Or ((argb >> shift) And 1)
        End Function

        Private Sub AddColor(ByVal n As Node, ByVal argb As Integer, ByVal level As Integer)
            ' The descent stops at the first leaf, which may be a node merged higher up, so later
            ' colours under it are absorbed into it.
            While Not n.Leaf
                Dim index As Integer = ChildIndex(argb, level)
                level += 1
                If n.Children(index) Is Nothing Then n.Children(index) = NewNode(level)
                n = n.Children(index)
            End While
            n.PixelCount += 1
            n.Red += (argb >> 16) And 255
            n.Green += (argb >> 8) And 255
            n.Blue += argb And 255
        End Sub

        ' Merges the children of the most recently added node of the deepest level that has one.
        ' Deeper levels are empty then, so every child is a leaf.
        Private Sub Reduce()
            Dim level As Integer = m_maxColorBits - 1
            While m_reducible(level).Count = 0
                level -= 1
            End While
            Dim list As List(Of Node) = m_reducible(level)
            ' Taking the last node of the list makes the most recently added node of that level
            ' the first to be merged.
            Dim n As Node = list(list.Count - 1)
            list.RemoveAt(list.Count - 1)
            For i As Integer = 0 To 7
                Dim child As Node = n.Children(i)
                If child IsNot Nothing Then
                    n.PixelCount += child.PixelCount
                    n.Red += child.Red
                    n.Green += child.Green
                    n.Blue += child.Blue
                    n.Children(i) = Nothing
                    ' Each absorbed child leaf is removed from the count and the merged node is
                    ' added as one leaf, so a node with k children lowers the count by k - 1; a
                    ' node with a single child changes nothing, and the loop in Quantize then
                    ' merges again.
                    m_leafCount -= 1
                End If
            Next
            n.Leaf = True
            m_leafCount += 1
        End Sub

        Private Sub BuildPalette(ByVal n As Node, ByVal palette As List(Of Color))
            If n.Leaf Then
                n.PaletteIndex = palette.Count
                ' Max(…, 1) keeps a leaf that has no pixels from dividing by zero; integer
                ' division truncates the average.
                Dim count As Integer = Math.Max(n.PixelCount, 1)
                palette.Add(Color.FromArgb(CInt(n.Red \ count), CInt(n.Green \ count), CInt(n.Blue \ count)))
            Else
                For Each child As Node In n.Children
                    If child IsNot Nothing Then BuildPalette(child, palette)
                Next
            End If
        End Sub

        Private Shared Function FindLeaf(ByVal n As Node, ByVal argb As Integer) As Node
            Dim level As Integer = 0
            While Not n.Leaf
                ' Every pixel was added along this path, and merging only turns nodes on it into
                ' leaves, so the walk ends at a leaf with a palette index.
                n = n.Children(ChildIndex(argb, level))
                level += 1
            End While
            Return n
        End Function
    End Class
End Namespace
