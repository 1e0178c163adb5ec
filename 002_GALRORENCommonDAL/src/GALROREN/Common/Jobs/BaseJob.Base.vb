Imports GALROREN.Common.DAL
Imports GALROREN.Common.Jobs.Models
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.APSV
Imports Newtonsoft.Json.Linq

Namespace Global.GALROREN.Common.Jobs
''' <summary>
''' Base for scheduled jobs. It gathers info text, warnings, errors and summaries, then turns them
''' into a JobExecutionResult with a status. Execute should end by returning JobCompletionResult or
''' JobCriticalErrorResult.
''' </summary>
Public MustInherit Class BaseJob

#Region "Config Properties - Mandatory"
    Protected _jobExecution As JobExecution
    Protected _jobExecutionResult As JobExecutionResult
#End Region

#Region "Config Properties - Optional"

    Protected _fromAppDBCredentials As AppDBCredentials   ' To be specified in DB Schedule Job Parameter text as @FromAppDBCredentials = <AppDBCredentialsID>
    ''' <summary>
    ''' This property is decorated with "Friend" access as some jobs (BakBackup, BakRestore) need access to this property.  If more jobs need access, consider rewriting so that they do not (also ClearAppDbService)
    ''' </summary>
    Friend _toAppDbService As AppDBService   ' To connect to a different Server / Database than the default (As per the web.config connection string)
    Protected _toAppDBCredentials As AppDBCredentials ' To be specified in DB Schedule Job Parameter text as @ToAppDBCredentials = <AppDBCredentialsID>
    Protected _infoText As New System.Text.StringBuilder    ' Assign here rather than in the constructor as the properties may be set by a base class constructor
    Protected _warningList As New List(Of JobWarning)
    Protected _summaryList As New List(Of JobSummary)
    ''' <summary>
    ''' Set only by TryExecute. While it has no value, AddInfo does not save notes to the event log.
    ''' </summary>
    Private _eventLogID As Integer?

    Private Const ERRORSUMMARYMAXLENGTH As Integer = 150
    Private Const CRITICALERRORPREFIX As String = "CRITICAL ERROR: "
    Private Const ERRORPREFIX As String = "ERROR: "
    Private Const WARNINGPREFIX As String = "WARNING: "
    Private Const VALIDATIONPREFIX As String = "VALIDATION: "

    Friend ReadOnly Property DBScheduleJobDataRow As DataRow
        Get
            Return _jobExecution.DBScheduleJobDataRow
        End Get
    End Property

    Friend ReadOnly Property ParameterText As String
        Get
            Return DBScheduleJobDataRow.Field(Of String)(DAL.Silos.DBScheduleJob.Fields.ParameterText)
        End Get
    End Property
    Friend ReadOnly Property EventLogID As Integer?
        Get
            Return _eventLogID
        End Get
    End Property
#End Region

#Region "Properties - Protected"
    Friend ReadOnly Property ErrorList As New List(Of JobError)
    Protected ReadOnly Property Name As String
        Get
            Return $"Job ({DBScheduleJobDataRow.Field(Of String)(DAL.Silos.DBScheduleJob.Fields.JobName)}) - "
        End Get
    End Property
    ''' <summary>
    ''' Call this to wrap up the Success / Completion of the job
    ''' </summary>
    Protected ReadOnly Property JobCompletionResult As JobExecutionResult
        Get

            ' Finalise runs before the status is chosen, so errors or warnings it adds still
            ' count.
            Finalise()

            ' Errors take precedence over warnings. JobErrorMessage gets the truncated summary and
            ' ErrorLog gets the full one.
            If (HasErrors) Then
                _jobExecutionResult.JobErrorMessage = ErrorSummary(True)
                _jobExecutionResult.ErrorLog = ErrorSummary()
                _jobExecutionResult.Result = EventStatus.CompletedWithErrors
                _jobExecutionResult.HasErrors = True
            ElseIf (HasWarnings) Then
                _jobExecutionResult.Result = EventStatus.CompletedWithWarnings
                _jobExecutionResult.HasWarnings = True
            Else
                _jobExecutionResult.Result = EventStatus.Completed
            End If

            _jobExecutionResult.Information = InfoText
            _jobExecutionResult.JobSummary = JobSummary
            _jobExecutionResult.WarningSummary = WarningSummary

            Return _jobExecutionResult

        End Get
    End Property

    ''' <summary>
    ''' OPTIONAL: Pass in a message or exception to add an error message If necessary.
    ''' </summary>
    Protected ReadOnly Property JobCriticalErrorResult(Optional errorMessage As String = Nothing _
                                                       , Optional exception As Exception = Nothing _
                                                       , Optional appNamespace As String = Nothing) As JobExecutionResult
        Get

            ' Add the error message if specified
            If (errorMessage IsNot Nothing) Then
                ' The namespace prefix is added only once. With appNamespace "Sales", "Sales: x"
                ' stays as is.
                If (appNamespace IsNot Nothing) Then
                    Dim prefix = $"{appNamespace}: "
                    If (Not errorMessage.StartsWith(prefix)) Then
                        errorMessage = $"{prefix}{errorMessage}"
                    End If
                End If
                ' With no message, no error is recorded, but the result is still marked aborted.
                AddError(errorMessage, True)
            End If

            ' Write the Critical Exception Text and Summary to the Event Log
            _jobExecutionResult.IsCriticalError = True
            ' IsCriticalError is set before Finalise so an override can tell the job is aborting.
            ' Each read of this property adds the error and runs Finalise again.
            Finalise()
            _jobExecutionResult.JobErrorMessage = ErrorSummary(True)
            _jobExecutionResult.ErrorLog = ErrorSummary()

            ' Set the Description of the inner exception
            _jobExecutionResult.JobException = exception

            _jobExecutionResult.Result = EventStatus.AbortedWithCriticalError
            _jobExecutionResult.HasErrors = True
            _jobExecutionResult.Information = InfoText
            _jobExecutionResult.JobSummary = JobSummary
            _jobExecutionResult.WarningSummary = WarningSummary

            Return _jobExecutionResult

        End Get
    End Property

    ''' <summary>
    ''' If Job is Mission-critical and would result in excessive use of resources if maintained, this Property is used to make the Job Stop
    ''' </summary>
    Protected ReadOnly Property JobCriticalErrorResult(cacheItem As CacheItem, Optional isSingleRowDataError As Boolean = False, Optional isEmptyDataError As Boolean = False, Optional appNamespace As String = Nothing) As JobExecutionResult
        Get
            ' If both flags are true, the single-row message wins.
            If isSingleRowDataError Then
                Return JobCriticalErrorResult(cacheItem.SingleRowDataErrorMessage, , appNamespace)
            ElseIf isEmptyDataError Then
                Return JobCriticalErrorResult(cacheItem.EmptyDataErrorMessage, , appNamespace)
            End If
            Return JobCriticalErrorResult(cacheItem.ExtendedErrorMessage, , appNamespace)
        End Get
    End Property

    ''' <summary>
    ''' If Job is Mission-critical and would result in excessive use of resources if maintained, this Property is used to make the Job Stop
    ''' </summary>
    Protected ReadOnly Property JobCriticalErrorResult(jobHelperResult As JobHelperResult, Optional appNamespace As String = Nothing) As JobExecutionResult
        Get
            Return JobCriticalErrorResult(jobHelperResult.ExtendedErrorMessage, , appNamespace)
        End Get
    End Property

    ''' <summary>
    ''' If Job is Mission-critical and would result in excessive use of resources if maintained, this Property is used to make the Job Stop
    ''' </summary>
    Protected ReadOnly Property JobCriticalErrorResult(procResult As ProcResult, Optional appNamespace As String = Nothing) As JobExecutionResult
        Get
            Return JobCriticalErrorResult(procResult.ExtendedErrorMessage, , appNamespace)
        End Get
    End Property

    Protected ReadOnly Property ErrorCount As Integer
        Get
            Return ErrorList.Count
        End Get
    End Property

    Protected ReadOnly Property HasErrors As Boolean
        Get
            Return ErrorCount > 0
        End Get
    End Property

    Protected ReadOnly Property WarningCount As Integer
        Get
            Return _warningList.Count
        End Get
    End Property

    Protected ReadOnly Property HasWarnings As Boolean
        Get
            Return WarningCount > 0
        End Get
    End Property

    Protected ReadOnly Property InfoText As String
        Get
            ' This locks the same builder as AddInfo, so a read never interleaves with an append.
            SyncLock _infoText
                Dim text As String = _infoText.ToString
                ' Do not display multiple blank lines
                Do While text.Contains($"{vbCrLf}{vbCrLf}{vbCrLf}")
                    text = text.Replace($"{vbCrLf}{vbCrLf}{vbCrLf}", $"{vbCrLf}{vbCrLf}")
                Loop
                ' This trims any CR or LF characters at either end, not only whole pairs.
                text = text.TrimStart(vbCrLf.ToCharArray())
                text = text.TrimEnd(vbCrLf.ToCharArray())
                Return text
            End SyncLock
        End Get
    End Property

#End Region

#Region "Protected Methods"

    Private ReadOnly Property JobSummary As String
        Get
            Dim builder As New Text.StringBuilder()
            _summaryList.ForEach(Function(x) builder.AppendLine(x.SummaryMessage))
            Return builder.ToString()
        End Get
    End Property
    Private ReadOnly Property WarningSummary As String
        Get
            Dim builder As New Text.StringBuilder()
            _warningList.ForEach(Function(x) builder.AppendLine(x.WarningMessage))
            Return builder.ToString()
        End Get
    End Property
    Protected ReadOnly Property ErrorSummary(Optional truncateErrors As Boolean = False) As String
        Get
            Dim builder As New Text.StringBuilder()
            For Each _jobError In ErrorList
                Dim errorMessage As String = String.Empty
                If _jobError.IsCriticalError Then errorMessage &= CriticalErrorPrefix
                errorMessage &= _jobError.ErrorMessage
                If Not truncateErrors Then
                    builder.AppendLine(errorMessage)
                    builder.AppendLine()
                Else
                    ' Only show the 1st line, truncated to a max length
                    If (errorMessage.Contains(vbCrLf)) Then
                        ' Only a message containing CRLF is cut to its first line. A message with
                        ' bare LF passes through whole.
                        errorMessage = errorMessage.Replace(Chr(13), "").Split(Chr(10)).First() & " ..."
                    End If
                    ' The result is at most 150 characters plus " ...". For example, a
                    ' 200-character line is cut to 150.
                    If (errorMessage.Length > ErrorSummaryMaxLength) Then
                        errorMessage = errorMessage.Substring(0, ErrorSummaryMaxLength) & " ..."
                    End If
                    builder.AppendLine(errorMessage)
                    builder.AppendLine()
                End If
            Next
            Return builder.ToString()
        End Get
    End Property

#End Region
#Region "Unimplemented / Overridable Methods"
    Overridable ReadOnly Property CustomJobName As String
        Get
            Return Nothing
        End Get
    End Property
#End Region

#Region "Private Methods"
    Protected Sub New(jobExecution As JobExecution)

        _jobExecution = jobExecution
        If (_toAppDbService Is Nothing) Then
            _toAppDbService = APSV.DataLayer
        End If
        ' The result exists from construction, so initialisation can mark it critical before
        ' TryExecute runs.
        _jobExecutionResult = New JobExecutionResult(jobExecution)

    End Sub

    Friend Sub ClearAppDbService()
        ' Nothing here re-creates the service. Jobs that read _toAppDbService afterwards get
        ' Nothing.
        _toAppDbService = Nothing
    End Sub

    Friend Function TryExecute(eventLogID As Integer?) As JobExecutionResult
        ' The ID is set first, so every AddInfo call from here on also saves notes.
        _eventLogID = eventLogID
        _jobExecutionResult.EventLogID = eventLogID
        If (_jobExecutionResult.IsCriticalError) Then
            ' Initialisation has caused a critical error - any error messages have already been added
            Return _jobExecutionResult
        Else
            Try
                Return Execute()
            Catch ex As CacheItemException
                ' ParameterText is appended so the failing call's parameters appear in the error.
                Return JobCriticalErrorResult($"{ex.Message}{vbCrLf}{vbCrLf}{ex.ParameterText}", ex)
            Catch ex As Exception
                Return JobCriticalErrorResult($"An unhandled exception occurred:{vbCrLf}{vbCrLf}{ex.Message}", ex)
            End Try
        End If
    End Function
    Public MustOverride Function Execute() As JobExecutionResult

    ''' <summary>
    ''' Execute any Clean-up code that needs to be called after successful or unsuccessful processing but prior to exit.
    ''' </summary>
    Friend Overridable Sub Finalise()
    End Sub

    ''' <summary>
    ''' Each call with an event log ID saves the whole result text again, so every line costs a
    ''' save. Helpers receive this method as a delegate, which is why it takes the lock.
    ''' </summary>
    Protected Sub AddInfo(text As String, Optional lineBreak As Boolean = True, Optional isBold As Boolean = False, Optional writeToConsole As Boolean = False)
        If writeToConsole Then Console.WriteLine(text)
        SyncLock _infoText
            If (lineBreak) Then _infoText.AppendLine()
            If (isBold) Then
                text = $"<b>{text}</b>"
            End If
            _infoText.AppendLine(text)
            If (lineBreak) Then _infoText.AppendLine()
            If (_eventLogID.HasValue) Then
                _jobExecutionResult.Information = InfoText
                APSV.DataLayer.EventLog_Notes.Save(_eventLogID, _jobExecutionResult.ResultText())
            End If
        End SyncLock
    End Sub

    Protected Sub AddError(errorMessage As String)
        AddError(errorMessage, False)
    End Sub

    ''' <summary>
    ''' Warnings are also written into the info text, in bold and prefixed.
    ''' </summary>
    Protected Sub AddWarning(warningMessage As String, Optional isValidation As Boolean = False)
        _warningList.Add(New JobWarning(warningMessage))
        AddInfo($"{If(isValidation, ValidationPrefix, WarningPrefix)}{warningMessage}", True, True)
    End Sub

    Protected Sub AddSummary(summaryMessage As String)
        _summaryList.Add(New JobSummary(summaryMessage))
    End Sub

    ''' <summary>
    ''' Only JobCriticalErrorResult records critical errors. The public overload always records
    ''' plain ones.
    ''' </summary>
    Private Sub AddError(errorMessage As String, isCriticalError As Boolean)
        ErrorList.Add(New JobError(errorMessage, isCriticalError))
        AddInfo($"{If(isCriticalError, CriticalErrorPrefix, ErrorPrefix)}{errorMessage}", True, True)
    End Sub

#End Region

#Region "Public methods"
    Public Function GetParameter(Of T)(fieldName As String) As T

        If (Me.ParameterText Is Nothing) Then Return Nothing
        Dim token As String = $"@{fieldName} = "
        Dim strValue As Object
        If (Me.ParameterText.ToString().Contains(token)) Then
            Dim position As Integer = Me.ParameterText.IndexOf(token) + token.Length
            Dim jsonString As String = Me.ParameterText.Substring(position, Me.ParameterText.Length - position)
            strValue = Helpers.GeneralHelpers.TrimBeforeFirst(jsonString, "@").Trim()
        Else
            If (Not Me.ParameterText.TrimStart().StartsWith("{")) Then Return Nothing
            Dim jsonStringObj = Newtonsoft.Json.Linq.JObject.Parse(Me.ParameterText)
            strValue = jsonStringObj.GetValue(fieldName, StringComparison.OrdinalIgnoreCase)?.Value(Of String)
        End If

        ' A missing value, an empty one or "NULL" returns Nothing. For a non-nullable T that is
        ' the default, e.g. 0 for Integer, so use Integer? to tell a missing value apart.
        If (strValue Is Nothing OrElse
            strValue.ToString() = "" OrElse
            strValue.ToString() = "NULL") Then
            Return Nothing
        End If

        Dim retValue As T
        If (GetType(T) Is GetType(String)) Then
            retValue = CType(strValue, T)
        ElseIf (GetType(T) Is GetType(Nullable(Of System.DateTime))) Then
            ' Only Nullable(Of DateTime) takes this path, in the exact invariant format. Any other
            ' text throws instead of returning Nothing.
            retValue = CType(CObj(DateTime.ParseExact(strValue.ToString(), "MM/dd/yyyy HH:mm:ss", System.Globalization.DateTimeFormatInfo.InvariantInfo)), T)
        Else
            ' Other types go through their TypeConverter. Unparseable text returns Nothing rather
            ' than failing.
            If (TryParse(strValue.ToString(), retValue)) Then
                Return retValue
            End If
            ' added 11-Oct-2022 - if we cannot parse, then just return nothing
            Return Nothing
        End If

        Return retValue

    End Function

    ''' <summary>
    ''' handle Exceptions from TryParse
    ''' </summary>
    Public Function TryParse(Of T)(s As String, ByRef value As T) As Boolean
        ' Any conversion exception is swallowed. It leaves value at its default and returns False.
        Dim converter = ComponentModel.TypeDescriptor.GetConverter(GetType(T))
        Try
            value = DirectCast(converter.ConvertFromString(s), T)
            Return True
        Catch ex As Exception
            value = Nothing
            Return False
        End Try
    End Function
#End Region

End Class
End Namespace
