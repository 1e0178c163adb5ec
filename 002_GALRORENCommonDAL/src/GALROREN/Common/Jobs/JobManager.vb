Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs.Models

Namespace Global.GALROREN.Common.Jobs

  ''' <summary>
  ''' Runs one job definition in this process: finds the BaseJob class the definition names, logs
  ''' the run in the event log and returns the job's result.
  ''' </summary>
  Partial Public Class JobManager

    ''' <summary>
    ''' Job definitions whose class name is not their DBScheduleJobDef name without the Custom or
    ''' ExecProc prefix.
    ''' </summary>
    Private Shared ReadOnly _jobClassNames As New Dictionary(Of DBScheduleJobDef, String) From {
      {DBScheduleJobDef.DeleteOrphanFileRefs, NameOf(FileRef_DeleteOrphans)}
    }

    ''' <summary>
    ''' Runs the job of the given definition (or of the DBScheduleJob row jobID names). With a
    ''' parameter text it replaces the row's own. The run is recorded in the event log under the
    ''' user's name, the result's text is saved as its notes and the event ends with the result's status.
    ''' </summary>
    Public Shared Function Execute(jobID As Integer?, jobDefID As Integer?, schedulerID As Integer?, scheduleID As Integer?, scheduleDateTime As Date?,
                                   eventLogID As Integer?, isSchedule As Boolean?, parameterText As String, dbUserID As Integer?) As JobExecutionResult

      Dim jobRow As DataRow = GetJobRow(jobID, jobDefID, schedulerID, parameterText)
      Dim jobExecution As New JobExecution(jobRow, isSchedule.GetValueOrDefault, dbUserID)
      Dim defID As Integer = jobRow.Field(Of Integer)(DAL.Silos.DBScheduleJob.Fields.JOBDEFID)
      Dim jobName As String = jobRow.Field(Of String)(DAL.Silos.DBScheduleJob.Fields.JOBNAME)

      Dim jobType As Type = FindJobType(CType(defID, DBScheduleJobDef))
      If jobType Is Nothing Then
        Return New JobExecutionResult(jobExecution) With {
          .Result = EventStatus.AbortedWithCriticalError,
          .IsCriticalError = True,
          .HasErrors = True,
          .JobErrorMessage = $"No job is defined for job definition {defID} ({jobName})."
        }
      End If

      If eventLogID Is Nothing Then
        Dim userName As String = If(dbUserID.HasValue, dbUserID.Value.ToString, Environment.UserName)
        Dim eventResult = APSV.DataLayer.EventLog.Save(Nothing, jobName, jobRow.Field(Of Integer?)(DAL.Silos.DBScheduleJob.Fields.JOBID),
                                                       scheduleDateTime, scheduleID, schedulerID, userName, If(isSchedule.GetValueOrDefault, EventType.Schedule, EventType.Local))
        If eventResult.Success Then eventLogID = eventResult.ReturnValue
      End If

      Dim job As BaseJob = CType(Activator.CreateInstance(jobType, jobExecution), BaseJob)
      Dim result As JobExecutionResult = job.TryExecute(eventLogID)

      If eventLogID.HasValue Then
        APSV.DataLayer.EventLog_Notes.Save(eventLogID, result.ResultText())
        APSV.DataLayer.EventLog_Complete.Execute(eventLogID, result.Result, result.IsCriticalError)
      End If

      Return result

    End Function

    ''' <summary>
    ''' The BaseJob class for a definition: its name without the Custom or ExecProc prefix, compared
    ''' without underscores and case (ExecProcSalesOrderLineCalcTotals runs SalesOrderLine_CalcTotals).
    ''' </summary>
    Friend Shared Function FindJobType(jobDef As DBScheduleJobDef) As Type

      Dim wanted As String = Nothing
      If Not _jobClassNames.TryGetValue(jobDef, wanted) Then
        wanted = jobDef.ToString
        For Each prefix As String In {"ExecProc", "Custom"}
          If wanted.StartsWith(prefix, StringComparison.Ordinal) Then wanted = wanted.Substring(prefix.Length) : Exit For
        Next
      End If
      wanted = wanted.Replace("_", "")

      For Each t As Type In GetType(BaseJob).Assembly.GetTypes()
        If t.IsSubclassOf(GetType(BaseJob)) AndAlso Not t.IsAbstract AndAlso
           String.Equals(t.Name.Replace("_", ""), wanted, StringComparison.OrdinalIgnoreCase) Then Return t
      Next

      Return Nothing

    End Function

    ''' <summary>
    ''' The DBScheduleJob row of jobID, or else the first row of the definition; when the database
    ''' has none, a row holding just the definition, its name and the parameter text.
    ''' </summary>
    Private Shared Function GetJobRow(jobID As Integer?, jobDefID As Integer?, schedulerID As Integer?, parameterText As String) As DataRow

      Dim table As DataTable = Nothing
      Dim cacheItem = APSV.DataLayer.DBScheduleJob.Get(False, jobDefID, jobID, schedulerID)
      If cacheItem.Success AndAlso Not cacheItem.IsEmpty Then table = cacheItem.Data

      If table Is Nothing Then
        ' The columns of the procedure's (empty) result where it answered, so the jobs find every field.
        table = If(cacheItem.Success AndAlso cacheItem.Data IsNot Nothing, cacheItem.Data.Clone(), New DataTable)
        For Each column In {DAL.Silos.DBScheduleJob.Fields.JOBID, DAL.Silos.DBScheduleJob.Fields.JOBDEFID, DAL.Silos.DBScheduleJob.Fields.SCHEDULERID}
          If Not table.Columns.Contains(column) Then table.Columns.Add(column, GetType(Integer))
        Next
        For Each column In {DAL.Silos.DBScheduleJob.Fields.JOBNAME, DAL.Silos.DBScheduleJob.Fields.PARAMETERTEXT}
          If Not table.Columns.Contains(column) Then table.Columns.Add(column, GetType(String))
        Next
        Dim newRow As DataRow = table.NewRow()
        newRow(DAL.Silos.DBScheduleJob.Fields.JOBID) = If(CObj(jobID), DBNull.Value)
        newRow(DAL.Silos.DBScheduleJob.Fields.JOBDEFID) = jobDefID.GetValueOrDefault
        newRow(DAL.Silos.DBScheduleJob.Fields.JOBNAME) = CType(jobDefID.GetValueOrDefault, DBScheduleJobDef).ToString
        newRow(DAL.Silos.DBScheduleJob.Fields.SCHEDULERID) = If(CObj(schedulerID), DBNull.Value)
        table.Rows.Add(newRow)
      End If

      Dim row As DataRow = table.Rows(0)
      If parameterText IsNot Nothing Then row(DAL.Silos.DBScheduleJob.Fields.PARAMETERTEXT) = parameterText
      Return row

    End Function

  End Class

End Namespace
