' Enumerates four outcomes, Success as zero, then InvalidPath, NotFound and Cancelled, as fixed
' integer codes.
Namespace Controls
Public Enum CheckResult
	Success = 0
	InvalidPath = 1
	NotFound = 2
	Cancelled = 3
End Enum
End Namespace
