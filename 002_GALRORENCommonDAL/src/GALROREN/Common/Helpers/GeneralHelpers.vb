Imports GALROREN.Common.DAL
Namespace Global.GALROREN.Common.Helpers

Public Class GeneralHelpers


	''' <summary>
	''' Nothing never matches, so ExactMatch(5, Nothing) is False.
	''' </summary>
	Public Shared Function ExactMatch(param1 As Integer, param2 As Integer?) As Boolean

		If Not param2 Is Nothing Then

			If CInt(param2) = param1 Then Return True

		End If

		ExactMatch = False

	End Function

	Public Shared Function ExactMatch(param1 As Long, param2 As Long?) As Boolean

		If Not param2 Is Nothing Then

			If param2 = param1 Then Return True

		End If

		ExactMatch = False

	End Function
End Class

End Namespace
