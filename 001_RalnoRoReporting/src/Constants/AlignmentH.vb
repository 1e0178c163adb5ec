' Horizontal text alignment choices, each vertically centred: left, centre or right.
Namespace Constants
	Public Enum AlignmentH
		MiddleLeft
		MiddleCenter
		MiddleRight
	End Enum
End Namespace
