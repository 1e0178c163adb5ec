Namespace Framework

	''' <summary>
	''' Connection details passed to OpenConn on every silo request.
	''' </summary>
	Public Class AppDBCredentials

		Public Property Server As String
		Public Property Database As String
		Public Property UserName As String
		Public Property Password As String

	End Class

End Namespace
