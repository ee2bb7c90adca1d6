' Holds interop types: unsigned mouse-activation codes one to four, and a rectangle given by four
' integer edges.
Namespace Interop
Friend Enum MouseActivate As UInteger
	MA_ACTIVATE = &H1
	MA_ACTIVATEANDEAT = &H2
	MA_NOACTIVATE = &H3
	MA_NOACTIVATEANDEAT = &H4
End Enum

Friend Structure RECT
	Public Left As Integer
	Public Top As Integer
	Public Right As Integer
	Public Bottom As Integer
End Structure
End Namespace
