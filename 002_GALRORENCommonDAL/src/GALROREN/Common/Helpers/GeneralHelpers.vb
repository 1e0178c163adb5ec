Imports GALROREN.Common.DAL
Namespace Global.GALROREN.Common.Helpers

Public Module GeneralHelpers


	''' <summary>
	''' Nothing never matches, so ExactMatch(5, Nothing) is False.
	''' </summary>
	Public Function ExactMatch(param1 As Integer, param2 As Integer?) As Boolean

		If Not param2 Is Nothing Then

			If CInt(param2) = param1 Then Return True

		End If

		ExactMatch = False

	End Function

	Public Function ExactMatch(param1 As Long, param2 As Long?) As Boolean

		If Not param2 Is Nothing Then

			If param2 = param1 Then Return True

		End If

		ExactMatch = False

	End Function

	''' <summary>
	''' Two nullable values match when both are Nothing or both hold the same value, so a cached
	''' item fetched without a filter serves only a request without that filter.
	''' </summary>
	<Runtime.CompilerServices.Extension>
	Public Function ExactMatch(Of T As Structure)(param1 As T?, param2 As T?) As Boolean

		If param1 Is Nothing OrElse param2 Is Nothing Then Return param1 Is Nothing AndAlso param2 Is Nothing

		Return param1.Value.Equals(param2.Value)

	End Function

	''' <summary>
	''' A plain value matches a nullable one only when that holds the same value.
	''' </summary>
	<Runtime.CompilerServices.Extension>
	Public Function ExactMatch(Of T As Structure)(param1 As T, param2 As T?) As Boolean

		Return param2.HasValue AndAlso param1.Equals(param2.Value)

	End Function

	''' <summary>
	''' Strings match only when equal in full; unlike VB's =, Nothing does not match "".
	''' </summary>
	<Runtime.CompilerServices.Extension>
	Public Function ExactMatch(param1 As String, param2 As String) As Boolean

		Return String.Equals(param1, param2)

	End Function

	''' <summary>
	''' True when the text contains the value, ignoring case; Nothing contains nothing.
	''' </summary>
	Public Function ContainsIgnoringCase(text As String, value As String) As Boolean

		Return text IsNot Nothing AndAlso value IsNot Nothing AndAlso text.IndexOf(value, StringComparison.OrdinalIgnoreCase) >= 0

	End Function

	''' <summary>
	''' True when the table is Nothing or has no rows.
	''' </summary>
	<Runtime.CompilerServices.Extension>
	Public Function IsEmpty(table As DataTable) As Boolean

		Return table Is Nothing OrElse table.Rows.Count = 0

	End Function

	<Runtime.CompilerServices.Extension>
	Public Function IsNotEmpty(table As DataTable) As Boolean

		Return Not IsEmpty(table)

	End Function

	<Runtime.CompilerServices.Extension>
	Public Function IsSingleRow(table As DataTable) As Boolean

		Return table IsNot Nothing AndAlso table.Rows.Count = 1

	End Function

	''' <summary>
	''' The row at the index, or Nothing when the table is Nothing or has no such row.
	''' </summary>
	Public Function SafeRows(table As DataTable, index As Integer) As DataRow

		If table Is Nothing OrElse index < 0 OrElse index >= table.Rows.Count Then Return Nothing

		Return table.Rows(index)

	End Function

	''' <summary>
	''' A copy of the table holding only the rows whose column equals the value; a Nothing value
	''' keeps the rows where the column is null. The schema is kept when nothing matches.
	''' </summary>
	Public Function Filter(table As DataTable, columnName As String, value As Object) As DataTable

		If table Is Nothing Then Return Nothing

		Dim result As DataTable = table.Clone

		For Each row As DataRow In table.Rows
			Dim cell As Object = row(columnName)
			If value Is Nothing OrElse value Is DBNull.Value Then
				If cell Is DBNull.Value Then result.ImportRow(row)
			ElseIf cell IsNot DBNull.Value AndAlso Object.Equals(Convert.ChangeType(cell, value.GetType), value) Then
				result.ImportRow(row)
			End If
		Next

		Return result

	End Function

	''' <summary>
	''' The distinct values of a column, in first-seen order, nulls read as Nothing.
	''' </summary>
	<Runtime.CompilerServices.Extension>
	Public Function DistinctValues(Of T)(table As DataTable, columnName As String) As List(Of T)

		If table Is Nothing Then Return New List(Of T)

		Return table.AsEnumerable.Select(Function(row) row.Field(Of T)(columnName)).Distinct.ToList

	End Function

	Public Function Sum(Of T)(table As DataTable, columnName As String) As T

		Dim total As Decimal = 0
		If table IsNot Nothing Then
			For Each row As DataRow In table.Rows
				If row(columnName) IsNot DBNull.Value Then total += Convert.ToDecimal(row(columnName))
			Next
		End If

		Dim target As Type = If(Nullable.GetUnderlyingType(GetType(T)), GetType(T))
		Return CType(Convert.ChangeType(total, target), T)

	End Function

	<Runtime.CompilerServices.Extension>
	Public Function Max(Of T)(table As DataTable, columnName As String) As T

		If table Is Nothing Then Return Nothing

		Return table.AsEnumerable.Select(Function(row) row.Field(Of T)(columnName)).Where(Function(v) v IsNot Nothing).DefaultIfEmpty().Max

	End Function

	''' <summary>
	''' How many of the flags are True.
	''' </summary>
	Public Function BoolCount(ParamArray values As Boolean()) As Integer

		Return values.Count(Function(v) v)

	End Function

	Public Function GreaterThan(value As Integer?, compareTo As Integer) As Boolean

		Return value.HasValue AndAlso value.Value > compareTo

	End Function

	Public Function IsDate(value As Object) As Boolean

		Dim result As Date
		Return value IsNot Nothing AndAlso Date.TryParse(value.ToString, result)

	End Function

	Public Function IsNumeric(value As Object, style As Globalization.NumberStyles) As Boolean

		Dim result As Decimal
		Return value IsNot Nothing AndAlso Decimal.TryParse(value.ToString, style, Globalization.CultureInfo.CurrentCulture, result)

	End Function

	Public Function Space(count As Integer) As String

		Return New String(" "c, count)

	End Function

	''' <summary>
	''' The text up to the first occurrence of the marker (the whole text when it has none).
	''' </summary>
	Public Function TrimAfter(text As String, marker As String) As String

		If text Is Nothing Then Return Nothing
		Dim index As Integer = text.IndexOf(marker, StringComparison.Ordinal)
		Return If(index < 0, text, text.Substring(0, index))

	End Function

	''' <summary>
	''' The text after the first occurrence of the marker (the whole text when it has none).
	''' </summary>
	Public Function TrimBeforeFirst(text As String, marker As String) As String

		If text Is Nothing Then Return Nothing
		Dim index As Integer = text.IndexOf(marker, StringComparison.Ordinal)
		Return If(index < 0, text, text.Substring(index + marker.Length))

	End Function

	''' <summary>
	''' The text after the last occurrence of the marker (the whole text when it has none).
	''' </summary>
	Public Function TrimBeforeLast(text As String, marker As String) As String

		If text Is Nothing Then Return Nothing
		Dim index As Integer = text.LastIndexOf(marker, StringComparison.Ordinal)
		Return If(index < 0, text, text.Substring(index + marker.Length))

	End Function

	''' <summary>
	''' The text without the marker when it ends with it.
	''' </summary>
	Public Function TrimIfLast(text As String, marker As String) As String

		If text IsNot Nothing AndAlso text.EndsWith(marker, StringComparison.Ordinal) Then Return text.Substring(0, text.Length - marker.Length)
		Return text

	End Function

	''' <summary>
	''' The screen folder and kind named by a caller's source path, e.g. "Asset.List" for
	''' ...\Asset\List\CustomMethods.vb.
	''' </summary>
	Public Function GetScreenNameFromFilePath(filePath As String) As String

		If String.IsNullOrEmpty(filePath) Then Return filePath
		Dim parts As String() = filePath.Split("\"c, "/"c)
		If parts.Length < 3 Then Return IO.Path.GetFileNameWithoutExtension(filePath)
		Return $"{parts(parts.Length - 3)}.{parts(parts.Length - 2)}"

	End Function

	''' <summary>
	''' Writes an error to the ErrorLog table. Calls that carry no error (timings and observations)
	''' are only traced.
	''' </summary>
	Public Sub LogError(eventName As String, errorTypeID As Integer, Optional userMessage As String = Nothing, Optional errorMessage As String = Nothing,
	                    Optional errorDetail As String = Nothing, Optional exception As Exception = Nothing, Optional errorNumber As Integer? = Nothing,
	                    Optional rowCount As Integer? = Nothing, Optional executionTime As Integer? = Nothing, Optional parameterText As String = Nothing,
	                    Optional webUserName As String = Nothing, Optional webUID As Integer? = Nothing, Optional dbUserID As Integer? = Nothing, Optional notes As String = Nothing)

		Dim text As New Text.StringBuilder
		For Each part As String In {userMessage, errorMessage, errorDetail, exception?.ToString, notes}
			If Not String.IsNullOrEmpty(part) Then
				If text.Length > 0 Then text.AppendLine()
				text.Append(part)
			End If
		Next

		If text.Length = 0 AndAlso errorNumber Is Nothing Then
			Trace.WriteLine($"{eventName}: {executionTime} ms, {rowCount} rows. {parameterText}")
			Return
		End If

		Try
			If APSV.DataLayer IsNot Nothing Then
				APSV.DataLayer.ErrorLog.Save(Nothing, errorNumber, text.ToString, errorTypeID, eventName, executionTime, parameterText, webUserName, webUID)
			End If
		Catch ex As Exception
			Trace.WriteLine($"{eventName}: {text} (not logged: {ex.Message})")
		End Try

	End Sub
End Module

End Namespace
