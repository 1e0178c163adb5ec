' Stand-in for the scheduler host that runs the DBScheduleJob rows (an outside program the files lack).
' It sets up APSV as the program's start does (a data layer on the app instance's database, the app
' instance from the Config row), then polls the task list (usp_System_GetDBScheduleJob_TaskList: the
' jobs the screens queued with DBSchedule_Immediate and those whose time has come) and runs each task
' through JobManager.Execute. The run's event log row marks the task done.
'
' Usage: Scheduler.exe [--server 127.0.0.1,14330] [--database GALROREN_THN] [--user GALROREN_scheduler]
'                      [--password PW] [--interval SECONDS] [--once]
' (environment: GALROREN_DBSERVER, GALROREN_DATABASE, GALROREN_SCHEDULER_USER, GALROREN_SCHEDULER_PASSWORD;
'  the defaults match database/setup.sh). --once runs the due tasks once and exits.

Imports System.Threading
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Jobs
Imports TaskFields = GALROREN.Common.DAL.Silos.DBScheduleJob_TaskList.Fields

Namespace Global.SchedulerStandIn

    Public Module Program

        Public Function Main(args As String()) As Integer
            Dim server As String = If(Environment.GetEnvironmentVariable("GALROREN_DBSERVER"), "127.0.0.1,14330")
            Dim database As String = If(Environment.GetEnvironmentVariable("GALROREN_DATABASE"), "GALROREN_THN")
            Dim user As String = If(Environment.GetEnvironmentVariable("GALROREN_SCHEDULER_USER"), "GALROREN_scheduler")
            Dim password As String = If(Environment.GetEnvironmentVariable("GALROREN_SCHEDULER_PASSWORD"), "Scheduler#1")
            Dim interval As Integer = 5
            Dim once As Boolean = False

            Dim i As Integer = 0
            While i < args.Length
                Dim value As String = If(i + 1 < args.Length, args(i + 1), Nothing)
                Select Case args(i).ToLowerInvariant()
                    Case "--server" : server = value : i += 1
                    Case "--database" : database = value : i += 1
                    Case "--user" : user = value : i += 1
                    Case "--password" : password = value : i += 1
                    Case "--interval" : interval = CInt(value) : i += 1
                    Case "--once" : once = True
                    Case Else
                        Console.Error.WriteLine($"Scheduler: unknown option {args(i)}")
                        Return 2
                End Select
                i += 1
            End While

            ' The SQL Server stand-in may still be starting: a few tries before giving up.
            Dim attempt As Integer = 1
            While Not Start(server, database, user, password)
                If attempt = 30 Then Return 1
                attempt += 1
                Thread.Sleep(1000)
            End While
            Console.WriteLine($"Scheduler: polling {server}/{database} every {interval} s")
            Do
                RunDueTasks()
                If once Then Return 0
                Thread.Sleep(interval * 1000)
            Loop
        End Function

        ''' <summary>
        ''' Sets up APSV as the program's start does: the data layer on the database, errors written to
        ''' the console, and the app instance of the Config row.
        ''' </summary>
        Public Function Start(server As String, database As String, user As String, password As String) As Boolean
            APSV.HandleError = Sub(message As String) Console.Error.WriteLine($"Scheduler: {message}")
            APSV.GetCredentials = Function(appNamespace As String, otherServer As String, otherDatabase As String) New Framework.AppDBCredentials With {
                                      .APPNAMESPACE = appNamespace, .Server = otherServer, .Database = otherDatabase, .UserName = user, .Password = password}
            Dim dataLayer As New AppDBService()
            APSV.DataLayer = dataLayer
            If Not dataLayer.OpenConn(server, database, user, password) Then
                Console.Error.WriteLine($"Scheduler: could not connect to {server}/{database}: {dataLayer.DBConnection.ConnectionError}")
                Return False
            End If
            Dim config = dataLayer.Config.Get(Nothing)
            If Not config.Success OrElse Not config.IsSingleRow Then
                Console.Error.WriteLine($"Scheduler: {If(config.Success, config.SingleRowDataErrorMessage, config.ExtendedErrorMessage)}")
                Return False
            End If
            APSV.AppInstance = CType(config.Data.Rows(0).Field(Of Integer)(Silos.Config.Fields.APPINSTANCEID), DBAppInstance)
            Return True
        End Function

        ''' <summary>Runs every task of the task list through JobManager.Execute; returns how many ran.</summary>
        Public Function RunDueTasks() As Integer
            APSV.DataLayer.ExpireAllCache()
            Dim tasks = APSV.DataLayer.DBScheduleJob_TaskList.Get(Nothing)
            If Not tasks.Success Then
                Console.Error.WriteLine($"Scheduler: {tasks.ExtendedErrorMessage}")
                Return 0
            End If
            Dim count As Integer = 0
            For Each task As DataRow In tasks.Data.Rows
                Dim jobID = task.Field(Of Integer?)(TaskFields.JOBID)
                Dim scheduleDateTime = task.Field(Of Date?)(TaskFields.SCHEDULEDATETIME)
                Console.WriteLine($"Scheduler: job {jobID} ({task.Field(Of Integer?)(TaskFields.JOBDEFID)}) due {scheduleDateTime:yyyy-MM-dd HH:mm:ss}")
                Try
                    Dim result = JobManager.Execute(jobID, task.Field(Of Integer?)(TaskFields.JOBDEFID), task.Field(Of Integer?)(TaskFields.SCHEDULERID),
                                                    task.Field(Of Integer?)(TaskFields.SCHEDULEID), scheduleDateTime, Nothing,
                                                    Not task.Field(Of Boolean)(TaskFields.ISIMMEDIATE), task.Field(Of String)(TaskFields.PARAMETERTEXT), Nothing)
                    Console.WriteLine($"Scheduler: job {jobID} {result.Result}{If(result.JobErrorMessage Is Nothing, "", ": " & result.JobErrorMessage)}")
                    If Not result.EventLogID.HasValue Then RecordFailure(task, result.JobErrorMessage)
                Catch ex As Exception
                    Console.Error.WriteLine($"Scheduler: job {jobID} failed: {ex}")
                    RecordFailure(task, ex.Message)
                End Try
                count += 1
            Next
            Return count
        End Function

        ''' <summary>
        ''' A run that ended before JobManager logged it is logged here as aborted, so the task counts as done.
        ''' </summary>
        Private Sub RecordFailure(task As DataRow, message As String)
            Dim saved = APSV.DataLayer.EventLog.Save(Nothing, CType(task.Field(Of Integer?)(TaskFields.JOBDEFID).GetValueOrDefault, DBScheduleJobDef).ToString,
                                                     task.Field(Of Integer?)(TaskFields.JOBID), task.Field(Of Date?)(TaskFields.SCHEDULEDATETIME),
                                                     task.Field(Of Integer?)(TaskFields.SCHEDULEID), task.Field(Of Integer?)(TaskFields.SCHEDULERID),
                                                     Environment.UserName, EventType.Schedule)
            If saved.Success Then APSV.DataLayer.EventLog_Complete.Execute(saved.ReturnValue, EventStatus.AbortedWithCriticalError, True, message)
        End Sub

    End Module

End Namespace
