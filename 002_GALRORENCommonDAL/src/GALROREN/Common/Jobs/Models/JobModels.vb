Imports GALROREN.Common.DAL.Constants.Enums

Namespace Global.GALROREN.Common.Jobs.Models

  ''' <summary>
  ''' One run of a scheduled job: the DBScheduleJob row that defines it (job name, parameter text,
  ''' servers) and whether the scheduler or a user started it.
  ''' </summary>
  Public Class JobExecution

    Public Sub New(dbScheduleJobDataRow As DataRow, isSchedule As Boolean, Optional dbUserID As Integer? = Nothing)
      Me.DBScheduleJobDataRow = dbScheduleJobDataRow
      Me.IsSchedule = isSchedule
      Me.DBUserID = dbUserID
    End Sub

    Public ReadOnly Property DBScheduleJobDataRow As DataRow
    Public ReadOnly Property IsSchedule As Boolean
    Public ReadOnly Property DBUserID As Integer?

  End Class

  ''' <summary>
  ''' What a job run produced: its status, the info text, the error and warning summaries and the
  ''' exception that aborted it, if any.
  ''' </summary>
  Public Class JobExecutionResult

    Public Sub New(jobExecution As JobExecution)
      Me.JobExecution = jobExecution
    End Sub

    Public ReadOnly Property JobExecution As JobExecution
    Public Property Result As EventStatus = EventStatus.InProgress
    Public Property EventLogID As Integer?
    Public Property Information As String
    Public Property JobErrorMessage As String
    Public Property ErrorLog As String
    Public Property JobSummary As String
    Public Property WarningSummary As String
    Public Property HasErrors As Boolean
    Public Property HasWarnings As Boolean
    Public Property IsCriticalError As Boolean
    Public Property JobException As Exception

    ''' <summary>
    ''' The text kept in the event log notes: summary, warnings, errors, then the info text.
    ''' </summary>
    Public Function ResultText() As String
      Dim text As New Text.StringBuilder
      For Each part As String In {JobSummary, WarningSummary, ErrorLog, Information}
        If Not String.IsNullOrWhiteSpace(part) Then
          If text.Length > 0 Then text.AppendLine()
          text.AppendLine(part.TrimEnd())
        End If
      Next
      Return text.ToString.TrimEnd()
    End Function

  End Class

  Public Class JobError

    Public Sub New(errorMessage As String, isCriticalError As Boolean)
      Me.ErrorMessage = errorMessage
      Me.IsCriticalError = isCriticalError
    End Sub

    Public ReadOnly Property ErrorMessage As String
    Public ReadOnly Property IsCriticalError As Boolean

  End Class

  Public Class JobWarning

    Public Sub New(warningMessage As String)
      Me.WarningMessage = warningMessage
    End Sub

    Public ReadOnly Property WarningMessage As String

  End Class

  Public Class JobSummary

    Public Sub New(summaryMessage As String)
      Me.SummaryMessage = summaryMessage
    End Sub

    Public ReadOnly Property SummaryMessage As String

  End Class

End Namespace
