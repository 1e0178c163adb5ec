' Carries the outcome of one stored procedure call: who called it, which procedure and parameters
' ran, cache flags, returned tables, new ids and the text the procedure printed. Callers fill it,
' run the procedure, then call Finalise once. Finalise builds a message that names the procedure,
' the caller and the elapsed ticks, and sets Success. On failure it hands off to InformationIssue,
' which turns the error into the message. ExecuteStartTicks keeps no value in the instance; it
' reads and writes the queue ticks held by APSV.DataLayer, so every instance shares it.
Imports Microsoft.Data
Imports GALROREN.Common.Helpers

Namespace Framework

Public Class ProcResult
    Public Property UserUID As Long?
	Public Property UserFullName As String

	''' <summary>
	''' Starts True, so a result that never reaches Finalise reports success.
	''' </summary>
	Public Property Success As Boolean = True
	Public Property Message As String

	Public Property [Error] As Exception
	Public Property SqlException As SqlClient.SqlException

	Public Property ProcName As String
	Public Property RootName As String
	Public Overridable Property ProcType As Constants.ProcType
	Public Property QueryTimeout As Integer
	Public Property Parameters As List(Of SqlClient.SqlParameter)
	Public Property MethodParameters As Boolean


	Public Property GetFromCache As Boolean
	Public Property CacheItemID As Long
	Public Property CacheHit As Boolean

	Public Property MasterData As DataTable
	Public Property DetailData As DataSet

	Public Property AffectedCacheNames As String
	Public Property CacheReset As Boolean

	Public Property NewID As Long?
	Public Property ParentID As Long?
	Public Property NewTempID As Long?
	Public Property Information As Text.StringBuilder

	Public Property ExecuteStartTicks As Long
		Get
            Return APSV.DataLayer.GetQueueTicks
		End Get
		Set(value As Long)
            APSV.DataLayer.SetQueueTicks(value)
		End Set
	End Property


	Public Sub Finalise(callingAppName As String, queueTicks As Long?, typeScriptError As String, dotNetException As Exception, sqlException As SqlClient.SqlException, supressHideHourGlass As Boolean)


        Message = APSV.Validation.GetInfoMessage(Information, Message Is Nothing)

        ' VB's = treats "" as equal to Nothing, so an empty caller name also takes the web service
        ' wording.
        If Not callingAppName = Nothing Then
			' Elapsed time is in 100-nanosecond ticks, e.g. 25,000,000 is 2.5 seconds; a Nothing
			' queueTicks makes the difference Nothing and it prints as empty.
			Message = $"DAL: {RootName}.{ProcName} called by {callingAppName}. ClientDB: {RootName} executed in {DateAndTime.Now.Ticks - queueTicks}. {Message}"
		Else
			Message = $"DAL: {RootName}.{ProcName} called by Web Service trigger. ClientDB: {RootName} executed in {DateAndTime.Now.Ticks - queueTicks}. {Message}"
		End If

        If sqlException Is Nothing AndAlso dotNetException Is Nothing AndAlso typeScriptError Is Nothing Then
			Success = True
        Else
            ' Every failed call is marked failed here, whatever its type.
            InformationIssue(callingAppName, queueTicks, typeScriptError, dotNetException, sqlException)

		End If



	End Sub

	Private Sub InformationIssue(callingAppName As String, queueTicks As Long?, typeScriptError As String, dotNetException As Exception, sqlException As SqlClient.SqlException)

		Success = False

		If Not sqlException Is Nothing Then

			Dim errmsg = sqlException.Message

			' A SQL error replaces the whole message, dropping the prefix built above, while the
			' other two cases append to it. The text between "[^" and "^]" becomes the message,
			' e.g. "x [^Invoice locked^] y" gives "Invoice locked".
			If errmsg.Contains("[^") Then

				Dim indexStart As Integer = errmsg.IndexOf("[^")
				Dim indexEnd As Integer = errmsg.IndexOf("^]")

				Message = errmsg.Substring(indexStart + 2, indexEnd - (indexStart + 2))

			Else

				' Without that marker, the message runs from ">>>" (kept) to the end, or is the
				' full SQL text.
				Dim indexStart As Integer = errmsg.IndexOf(">>>")
				Message = If(indexStart >= 0, errmsg.Substring(indexStart), errmsg)

			End If

		ElseIf Not dotNetException Is Nothing Then

			' ToString adds the exception type and stack trace to the message.
			Message &= " " & dotNetException.ToString()

		Else

			Message &= " Error name: " & typeScriptError & ", DAL Service Name " & ProcName


		End If

	End Sub

End Class

End Namespace
