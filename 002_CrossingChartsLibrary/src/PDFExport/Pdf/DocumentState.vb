' Document states where Imported takes the next value, 2, and Disposed stands far apart at 32768.
Namespace PDFExport.Pdf
Friend Enum DocumentState
	Created = 1
	Imported
	Disposed = 32768
End Enum
End Namespace
