' Combinable bit values, where Ctm and ClipPath use the low bits 1 and 2.
Namespace PDFExport.Drawing.Pdf
<Flags()> _
Friend Enum DirtyFlags
	Ctm = 1
	ClipPath = 2
	LineWidth = 16
	LineJoin = 32
	MiterLimit = 64
	''' <summary>
	''' Equals 16 Or 32 Or 64, so it sets the line width, line join and miter limit bits at once.
	''' </summary>
	StrokeFill = 112
End Enum 'DirtyFlags
End Namespace
