''' <summary>
''' Two-value mode flag; TestMode is 0, so an uninitialized ProcessingMode defaults to TestMode.
''' </summary>
Public Enum ProcessingMode
	TestMode = 0
	LiveMode = 1
End Enum
