' Holds the filter values for a schedule-job dataset and derives narrower copies of it. CacheItem
' turns its four filter properties into stored-procedure parameters. ApplyLinq builds a new
' CacheItem whose MasterData keeps only the rows of this item's MasterData that pass the given
' filters, and it carries over the cache bookkeeping. The Fields module supplies the column names
' the filter reads from each DataRow, so a renamed column must change there and in the query
' together.
Imports GALROREN.Common.DAL.Silos.DBScheduleJob_GETDTO
Imports GALROREN.Common.Domain.Constants
Imports Microsoft.Data
Namespace Silos.DBScheduleJob

    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        ' Table Columns
        Public Property HasEventLog As Boolean

        ''' <summary>
        ''' When passed to ApplyLinq, Nothing here means no filter on JOBDEFID; the same holds for
        ''' JobID and SchedulerID.
        ''' </summary>
        Public Property JobDefID As Integer?

        Public Property JobID As Integer?

        Public Property SchedulerID As Integer?

        ''' <summary>
        ''' Built fresh on each read, in the order HasEventLog, JobDefID, JobID, SchedulerID, so
        ''' each command that adds the list gets its own parameter objects rather than ones already
        ''' attached elsewhere.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter) From {
                Helpers.ParameterHelper.CreateParameter("HasEventLog", SqlDbType.Bit, ParameterDirection.Input, HasEventLog),
                Helpers.ParameterHelper.CreateParameter("JobDefID", SqlDbType.Int, ParameterDirection.Input, JobDefID),
                Helpers.ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID),
                Helpers.ParameterHelper.CreateParameter("SchedulerID", SqlDbType.Int, ParameterDirection.Input, SchedulerID)
                }
            End Get
        End Property

        ''' <summary>
        ''' Copies the SQLParameters list into a new list; because SQLParameters creates new objects
        ''' on each read, the two lists hold distinct parameter instances.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim _params As New List(Of SqlClient.SqlParameter)
                _params.AddRange(SQLParameters)
                Return _params
            End Get
        End Property

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Sets only the four filter values and leaves cache bookkeeping such as CacheItemID and
        ''' MasterData untouched.
        ''' </summary>
        Public Sub New(ByVal HasEventLog As Boolean, ByVal JobDefID As Integer?, ByVal JobID As Integer?, ByVal SchedulerID As Integer?)
            Me.HasEventLog = HasEventLog
            Me.JobDefID = JobDefID
            Me.JobID = JobID
            Me.SchedulerID = SchedulerID
        End Sub

        ''' <summary>
        ''' Returns a new item and leaves this one unchanged; the arguments, not this item's own
        ''' filter values, decide which rows survive.
        ''' </summary>
        Public Function ApplyLinq(ByVal HasEventLog As Boolean, ByVal JobDefID As Integer?, ByVal JobID As Integer?, ByVal SchedulerID As Integer?) As CacheItem
            ' The next lines overwrite these constructor values, so the new item ends up carrying
            ' the argument values.
            Dim _item = New CacheItem(Me.HasEventLog, Me.JobDefID, Me.JobID, Me.SchedulerID)
            _item.HasEventLog = HasEventLog
            _item.JobDefID = JobDefID
            _item.JobID = JobID
            _item.SchedulerID = SchedulerID
            ' Copying the identity and expiry fields lets the derived item be treated as part of
            ' the same cached result as its source.
            _item.CacheItemID = CacheItemID
            _item.CacheExpiryMins = CacheExpiryMins
            _item.ExpiryDateTime = ExpiryDateTime
            _item.ProcName = ProcName
            _item.RootName = RootName
            _item.RootDisplayName = RootDisplayName
            _item.IsMaxRows = IsMaxRows
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim _result As IEnumerable(Of DataRow)
                Try
                    ' A HasEventLog of False applies no filter on that column, while True keeps
                    ' only rows where it is True. A Nothing integer argument skips its column. For
                    ' example, JobID 5 with the others Nothing keeps only rows whose JOBID is 5.
                    ' ToList runs the query inside the Try, before the Count below.
                    _result = (From row In MasterData
                               Where (Not HasEventLog OrElse row.Field(Of Boolean)(DBScheduleJob.Fields.HASEVENTLOG) = True) AndAlso
                                     If(JobDefID Is Nothing,
                                     True,
                                     row.Field(Of Integer?)(DBScheduleJob.Fields.JOBDEFID) = JobDefID) AndAlso
                                     If(JobID Is Nothing,
                                     True,
                                     row.Field(Of Integer?)(DBScheduleJob.Fields.JOBID) = JobID) AndAlso
                                     If(SchedulerID Is Nothing,
                                     True,
                                     row.Field(Of Integer?)(DBScheduleJob.Fields.SCHEDULERID) = SchedulerID)
                               Select row).ToList()
                Catch ex As Exception
                    ' Wraps any failure while reading rows and keeps the original as the inner
                    ' exception. One example is a column missing from MasterData. Another is a
                    ' DBNull HASEVENTLOG when HasEventLog is True, because Field(Of Boolean)
                    ' cannot cast DBNull.
                    Throw New Exception("Linq filtering exception for DBScheduleJob", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so when nothing matches the code
                ' falls to Clone, which gives an empty table with the same columns and lets
                ' callers still read the schema. For example, filtering on JobID 99 with no such
                ' row yields zero rows rather than an exception.
                If _result IsNot Nothing AndAlso _result.Count > 0 Then
                    _item.MasterData = _result.CopyToDataTable()
                Else
                    _item.MasterData = MasterData.Clone()
                End If
            Else
                _item.MasterData = MasterData.Copy()
            End If
            Return _item
        End Function

    End Class

    ''' <summary>
    ''' Column names used as DataRow keys; in this file only HASEVENTLOG, JOBDEFID, JOBID and
    ''' SCHEDULERID are read, by the ApplyLinq filter.
    ''' </summary>
    Public Module Fields
        Public ADMINNAME As String = "ADMINNAME"
        Public APPID As String = "APPID"
        Public APPNAMESPACE As String = "APPNAMESPACE"
        Public BACKUPCONTAINERNAME As String = "BACKUPCONTAINERNAME"
        Public BACKUPFILEFOLDER As String = "BACKUPFILEFOLDER"
        Public DISPLAYNAME As String = "DISPLAYNAME"
        Public FROMDATABASENAME As String = "FROMDATABASENAME"
        Public FROMSERVERNAME As String = "FROMSERVERNAME"
        Public FROMSERVERSHORTNAME As String = "FROMSERVERSHORTNAME"
        Public HASEVENTLOG As String = "HASEVENTLOG"
        Public ISFROMAZURE As String = "ISFROMAZURE"
        Public ISIMMEDIATE As String = "ISIMMEDIATE"
        Public ISLIVESERVER As String = "ISLIVESERVER"
        Public ISNOTIFYALERTEMAIL As String = "ISNOTIFYALERTEMAIL"
        Public ISNOTIFYUSEREMAIL As String = "ISNOTIFYUSEREMAIL"
        Public ISTOAZURE As String = "ISTOAZURE"
        Public ISTODEVDATABASE As String = "ISTODEVDATABASE"
        Public JOBDATABASEID As String = "JOBDATABASEID"
        Public JOBDEFID As String = "JOBDEFID"
        Public JOBDISPLAYNAME As String = "JOBDISPLAYNAME"
        Public JOBID As String = "JOBID"
        Public JOBNAME As String = "JOBNAME"
        Public OPERATIONSUBTYPEID As String = "OPERATIONSUBTYPEID"
        Public OPERATIONSUBTYPENAME As String = "OPERATIONSUBTYPENAME"
        Public OPERATIONTYPEID As String = "OPERATIONTYPEID"
        Public OPERATIONTYPENAME As String = "OPERATIONTYPENAME"
        Public PARAMETERTEXT As String = "PARAMETERTEXT"
        Public PROCNAME As String = "PROCNAME"
        Public REQUESTEDBYEMAILADDRESS As String = "REQUESTEDBYEMAILADDRESS"
        Public REQUESTEDBYUID As String = "REQUESTEDBYUID"
        Public REQUESTEDDATETIME As String = "REQUESTEDDATETIME"
        Public TODATABASENAME As String = "TODATABASENAME"
        Public TOSERVERNAME As String = "TOSERVERNAME"
        Public TOSERVERSHORTNAME As String = "TOSERVERSHORTNAME"
        Public REQUESTEDBYUSERDISPLAYNAME As String = "REQUESTEDBYUSERDISPLAYNAME"
        Public BLACKOUTTIMEFROM As String = "BLACKOUTTIMEFROM"
        Public BLACKOUTTIMETO As String = "BLACKOUTTIMETO"
        Public SCHEDULERID As String = "SCHEDULERID"
        Public BLOCKEDUNTILDATETIME As String = "BLOCKEDUNTILDATETIME"
        Public OVERRIDEQUERYTIMEOUT As String = "OVERRIDEQUERYTIMEOUT"
        Public DAILYBACKUPRETENTIONDAYS As String = "DAILYBACKUPRETENTIONDAYS"
        Public HOURLYBACKUPRETENTIONDAYS As String = "HOURLYBACKUPRETENTIONDAYS"
        Public MONTHLYBACKUPRETENTIONDAYS As String = "MONTHLYBACKUPRETENTIONDAYS"
    End Module

End Namespace
