Namespace Constants

	Public Module Enums

		Public Enum ProcType
			''' <summary>
			''' Finalise marks failures only for PROCESS, not for this type.
			''' </summary>
			FETCH
			FETCHwithPARAM
			PROCESS
		End Enum

	End Module

End Namespace
