' Three deflate strategy choices, with Default in brackets because it is a Visual Basic keyword.
Namespace PDFExport.SharpZipLib.Zip.Compression
Friend Enum DeflateStrategy
	[Default]
	Filtered
    HuffmanOnly
End Enum
End Namespace
