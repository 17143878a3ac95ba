' Identifiers for a fixed set of messages, numbered from zero in declaration order.
Namespace PDFExport
Friend Enum PSMsgID
	SampleMessage1
	SampleMessage2
	NameMustStartWithSlash
	UserOrOwnerPasswordRequired
	UnexpectedToken
	UnknownEncryption
End Enum 'PSMsgID
End Namespace
