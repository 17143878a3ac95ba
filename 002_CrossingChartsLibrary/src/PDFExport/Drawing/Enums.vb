' Declares the public option sets for page content placement, measurement units, matrix
' multiplication order and page direction.
Namespace PDFExport.Drawing
Public Enum XGraphicsPdfPageOptions
	Append
	Prepend
	Replace
End Enum

Public Enum XGraphicsUnit
	Point
	Inch
	Millimeter
	Centimeter
	Presentation
End Enum

Public Enum XMatrixOrder
	Prepend
	Append
End Enum

Public Enum XPageDirection
	Downwards
	Upwards
End Enum
End Namespace
