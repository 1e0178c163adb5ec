' Shared internal constant giving the height of a short spacer, 5.
Namespace Constants
	Friend Module Enums
		Public Const SPACERSHORTHEIGHT As Integer = 5
	End Module
End Namespace
