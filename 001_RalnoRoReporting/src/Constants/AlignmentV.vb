' Vertical alignment choices for presentation items, such as header text.
Namespace Constants
	Public Enum AlignmentV
		Top
		Middle
		Bottom
	End Enum
End Namespace
