' Public string encoding choices numbered 0 to 6, and a three-way VCF choice whose zero value is
' None.
Namespace PDFExport.Pdf
<Flags()> _
 Public Enum PdfStringEncoding
	RawEncoding = 0
	StandardEncoding = 1
	PDFDocEncoding = 2
	WinAnsiEncoding = 3
	MacRomanEncoding = 4
	MacExpertEncoding = 5
	Unicode = 6
End Enum

Public Enum VCF
	None
	Create
	CreateIndirect
End Enum
End Namespace
