' Two-value choice between a graphic mode and a text mode for a stream.
Namespace PDFExport.Drawing.Pdf
Friend Enum StreamMode
	Graphic
    Text
End Enum 'StreamMode
End Namespace
