' Holds the outcome of one stored procedure or SQL command call and turns it into text for logs
' and users. A caller fills ProcName, RootName, Parameters and ProcType, runs the command, then
' calls Finalise once with whatever failed. Finalise sets the error fields and execution time and
' writes the log entry. The read-only properties then build event names, parameter text and user
' messages from those fields. Success depends only on whether ErrorNumber has been set.
Imports GALROREN.Common.DAL.Constants.Enums
Imports System.Text
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Framework
	Public Class ProcResult

		Public Sub New()
			' Starts empty so HasInformation and InformationString can read Length and call
			' Replace without a null check.
			Information = New StringBuilder("")

		End Sub

#Region "Properties"

		Private _errorMessage As String
		Public Property ProcName As String
		Friend Property RootName As String
		Public Property CommandText As String
		Public Property Parameters As List(Of SqlParameter)
		Public Property ReturnValue As Integer?
		Public Property ErrorNumber As Integer?
		Public Property ErrorTypeID As ErrorType
		Public Property ErrorTypeName As String
		Public Property ExecutionTime As Integer?

		Public Property ProcType As ProcType
		Public Property Information As StringBuilder

		Public Property IsHideParameterText As Boolean

#End Region

#Region "Functions"

		''' <summary>
		''' Chosen in order. Any CommandText gives a fixed name. A DAL error or DAL validation gives
		''' RootName plus a verb from ProcType, so RootName Address with SAVE gives Address.Save,
		''' while any other ProcType leaves the suffix empty as Address. with a trailing dot.
		''' Everything else uses ProcName.
		''' </summary>
		Public ReadOnly Property EventName() As String
			Get
				If CommandText IsNot Nothing Then
					EventName = "SQL Command"
				ElseIf ErrorTypeID = ErrorType.DALError OrElse ErrorTypeID = ErrorType.DALValidation Then
					Dim eventNameSuffix As String = Nothing
					If ProcType = ProcType.SAVE Then
						eventNameSuffix = "Save"
					ElseIf ProcType = ProcType.DELETE Then
						eventNameSuffix = "Delete"
					ElseIf ProcType = ProcType.PROCESS Then
						eventNameSuffix = "Execute"
					End If

					EventName = String.Format("{0}.{1}", RootName, eventNameSuffix)
				Else
					EventName = ProcName
				End If
			End Get
		End Property

		Public ReadOnly Property ParameterText() As String
			Get
				' Hiding also drops the SQL from ExtendedErrorMessage and from the parameter text
				' that Finalise passes to the error log.
				If IsHideParameterText Then Return Nothing
				If CommandText IsNot Nothing Then
					Return CommandText
				Else
					Return ParameterHelper.ParameterText(ProcName, Parameters)
				End If
			End Get
		End Property

		Public ReadOnly Property ExtendedErrorMessage() As String
			Get
				Dim sSQL As String = ParameterText

				Return String.Format("Failed to execute '{0}'{1}{2}{3}: {4}{5}{6}SQL: {7}", EventName, vbCrLf, vbCrLf, ErrorTypeName, ErrorMessage, vbCrLf, vbCrLf, sSQL)
			End Get
		End Property

		Public Property ErrorMessage() As String
			Get
				' Cleaning runs on every read using the current ErrorTypeID, so the stored raw
				' text never changes. It also means the order in which Finalise sets the message
				' and the type does not matter.
				Return CleanErrorMessage(_errorMessage?.ToString)
			End Get
			Set(ByVal value As String)
				_errorMessage = value
			End Set
		End Property

		Public Function UserErrorMessage(Optional customErrorPrefix As String = Nothing, Optional customValidationPrefix As String = Nothing) As String

			' If() only replaces Nothing, so an empty custom prefix is kept as empty. With no
			' prefix and ProcType SAVE, the default reads The save could not be completed.
			Dim defaultErrorPrefix As String = If(customErrorPrefix, $"The {ProcType.ToString.ToLower} could not be completed")
			Dim defaultValidationPrefix As String = defaultErrorPrefix

			' If caller provides one for ProcResult, use it instead of the default
			Dim validationMessagePrefix = If(customValidationPrefix, defaultValidationPrefix)

			' Only SQL validation uses the validation prefix and shows the message on its own. A
			' timeout leaves ErrorMessage out entirely, and every other type shows the event name
			' followed by the message.
			If ErrorTypeID = ErrorType.SQLValidation Then
				' Only show the prefix if there is one
				If validationMessagePrefix?.Length > 0 Then
					Return $"{validationMessagePrefix}:{vbCrLf}{vbCrLf}{ErrorMessage}"
				Else
					Return ErrorMessage
				End If
			ElseIf ErrorTypeID = ErrorType.SQLTimeout Then
				Return $"{defaultErrorPrefix}:{vbCrLf}{vbCrLf}* '{EventName}' timed out"
			Else
				Return $"{defaultErrorPrefix}:{vbCrLf}{vbCrLf}* '{EventName}' failed to execute{vbCrLf}{vbCrLf}{ErrorMessage}"
			End If

		End Function

		Public ReadOnly Property IsNotValidation() As Boolean
			Get
				Return ErrorTypeID <> ErrorType.SQLValidation AndAlso ErrorTypeID <> ErrorType.DALValidation
			End Get
		End Property

		Public ReadOnly Property IsProcedureNotFound() As Boolean
			Get
				' Nullable Equals returns False when ErrorNumber has no value, so a successful
				' result never reports this.
				Return ErrorNumber.Equals(2812)
			End Get
		End Property

		Public ReadOnly Property HasRowVersionValidation() As Boolean
			Get
				' Returning Nothing from a Boolean property yields False.
				If _errorMessage Is Nothing Then Return Nothing
				Return _errorMessage.Contains("This record has been updated by another user")
			End Get
		End Property

#Region "Information"

		Public ReadOnly Property HasInformation() As Boolean
			Get
				Return Information.Length > 0
			End Get
		End Property

		Public ReadOnly Property InformationString() As String
			Get
				Return CleanInformation(Information)
			End Get
		End Property

#End Region

#End Region

#Region "Calculated Properties"

		Public ReadOnly Property Success() As Boolean
			Get
				' Every error branch in Finalise assigns ErrorNumber, using -1 for DAL validation
				' and a missing WebUID, so any number at all means failure.
				Return Not ErrorNumber.HasValue
			End Get
		End Property

#End Region

#Region "Procs"

		Friend Function Finalise(Optional ByVal webUserName As String = Nothing,
		                    Optional ByVal startTimer As Long? = Nothing,
		                    Optional ByVal errorMessage As String = Nothing,
		                    Optional ByVal exception As Exception = Nothing,
		                    Optional ByVal sqlException As SqlException = Nothing,
		                    Optional ByVal isWebUIDRequired As Boolean = False) As ProcResult

			' The branches are exclusive and checked in priority order: a SqlException, then a
			' general exception, then a plain message, then the WebUID flag. With none of them the
			' result stays successful.
			If sqlException IsNot Nothing Then
				Me.ErrorMessage = sqlException.Message
				Me.ErrorNumber = sqlException.Number

				' Error 50000 whose message starts with an asterisk is classed as validation; the
				' asterisk stays in the stored text because cleaning does not remove it.
				If sqlException.Number = 50000 AndAlso sqlException.Message.StartsWith("*") Then
					Me.ErrorTypeID = ErrorType.SQLValidation
					Me.ErrorTypeName = "SQL Validation"
				ElseIf Me.ErrorNumber = -2 Then
					Me.ErrorTypeID = ErrorType.SQLTimeout
					Me.ErrorTypeName = "SQL Timeout"
				Else
					Me.ErrorTypeID = ErrorType.SQLException
					Me.ErrorTypeName = "SQL Exception"
				End If

			ElseIf exception IsNot Nothing Then
				Me.ErrorMessage = exception.Message
				Me.ErrorNumber = exception.HResult
				Me.ErrorTypeName = "DAL Error"
				Me.ErrorTypeID = ErrorType.DALError

			ElseIf errorMessage IsNot Nothing Then
				Me.ErrorMessage = errorMessage
				Me.ErrorNumber = -1
				Me.ErrorTypeName = "DAL Validation"
				Me.ErrorTypeID = ErrorType.DALValidation

			ElseIf isWebUIDRequired Then
				Me.ErrorMessage = "Access Denied"
				Me.ErrorNumber = -1
				Me.ErrorTypeName = "Missing WebUID"
				Me.ErrorTypeID = ErrorType.MissingWebUID

			End If

			' Execution Time
			If startTimer IsNot Nothing Then Me.ExecutionTime = (TimeSpan.FromTicks(DateTime.Now.Ticks - Convert.ToInt64(startTimer)).TotalMilliseconds)

			' Save Error Log
			Dim isProcedureSaveErrorLog = ProcName = "usp_System_SaveErrorLog"

			' Calls to the error-log procedure itself are never logged here. Failures are logged
			' with full detail. Successes are logged only for stored procedures, not raw
			' CommandText, and not for the two named procedures; they pass no message and the
			' SQLValidation type.
			If isProcedureSaveErrorLog = False Then
				If Me.ErrorNumber.HasValue Then
					'Occurs when a Dal Error, DAL Validation or SQL Exception, SQL Timeout
					GeneralHelpers.LogError(EventName, ErrorTypeID, Nothing, Me.ErrorMessage, Nothing, exception, ErrorNumber, Nothing, ExecutionTime, ParameterText, webUserName, Nothing, Nothing, Nothing)

				ElseIf Me.CommandText Is Nothing AndAlso
		         ProcName <> "usp_System_SaveDBWebCacheExpiry" AndAlso
		         ProcName <> "usp_System_SaveEventLog_Notes" Then
					GeneralHelpers.LogError(ProcName, ErrorType.SQLValidation, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, ExecutionTime, ParameterText, webUserName, Nothing, Nothing, Nothing)

				End If
			End If

			' Returns the same instance so callers can finish and return in one step.
			' ExecutionTime was set above from the elapsed ticks, for example 25,000,000 ticks
			' gives 2500 milliseconds.
			Return Me

		End Function

		''' <summary>
		''' Removes two fixed SQL Server sentences, then tidies line breaks. For SQL exceptions each
		''' break is doubled, leading and trailing breaks are removed, and runs of three collapse to
		''' two. So Line1 CrLf Line2 from a SQL exception becomes Line1, a blank line, then Line2.
		''' </summary>
		Private Function CleanErrorMessage(ByVal message As String) As String
			If message Is Nothing Then Return Nothing

			' Remove the pesky .Net error message that's completely useless
			message = message.Replace("Warning: Null value is eliminated by an aggregate or other SET operation.", "")

			' Scratch (the terminated statement) if you want to.  The statement may well NOT have been terminated.
			message = message.Replace("The statement has been terminated.", "")

			' For SQL Exceptions we want to insert a blank line before each line except the first
			If ErrorTypeID = Constants.Enums.ErrorType.SQLException Then
				message = message.Replace(vbCrLf, vbCrLf & vbCrLf)
			End If

			' Remove any leading CrLf
			Do While message.StartsWith(vbCrLf)
				message = GeneralHelpers.TrimAfter(message, vbCrLf)
			Loop

			' Remove the final CrLf
			Do While message.EndsWith(vbCrLf)
				message = GeneralHelpers.TrimBeforeLast(message, vbCrLf)
			Loop

			' Remove any double blank lines
			Do While message.Contains(vbCrLf & vbCrLf & vbCrLf)
				' One Replace can leave new triples when a run is longer than three, so the loop
				' repeats; five breaks become four, then three, then two.
				message = message.Replace(vbCrLf & vbCrLf & vbCrLf, vbCrLf & vbCrLf)
			Loop

			Return message
		End Function

		''' <summary>
		''' StringBuilder.Replace edits the builder in place, so reading InformationString also
		''' removes these sentences from Information itself. Only triple breaks are collapsed here;
		''' leading and trailing breaks are kept.
		''' </summary>
		Private Function CleanInformation(ByVal messageBuilder As StringBuilder) As String
			If messageBuilder Is Nothing Then Return Nothing

			' Remove the pesky .Net error message that's completely useless
			messageBuilder = messageBuilder.Replace("Warning: Null value is eliminated by an aggregate or other SET operation.", "")

			' Scratch (the terminated statement) if you want to.  The statement may well NOT have been terminated.
			messageBuilder = messageBuilder.Replace("The statement has been terminated.", "")

			Dim message As String = messageBuilder.ToString

			' Remove any double blank lines
			Do While message.Contains(vbCrLf & vbCrLf & vbCrLf)
				message = message.Replace(vbCrLf & vbCrLf & vbCrLf, vbCrLf & vbCrLf)
			Loop

			Return message
		End Function

#End Region

	End Class
End Namespace
