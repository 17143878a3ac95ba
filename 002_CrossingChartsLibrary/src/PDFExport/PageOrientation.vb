' Public choice between portrait and landscape page orientation.
Namespace PDFExport
Public Enum PageOrientation
	Portrait
	Landscape
End Enum
End Namespace
