' Public opening phrase for error messages, kept in one place.
Namespace Constants
	Public Module Errors
		Public Const REPORTS_AN_ERROR_OCCURRED_WHILE As String = "An error occurred while"
	End Module
End Namespace
