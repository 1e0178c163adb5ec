' Fetches error types from usp_System_GetErrorType, optionally narrowed to one ErrorTypeID, and
' caches the results in memory for each API instance. API.Get drops expired CacheItem entries and
' then looks for a cached entry whose data can answer the request. Failing that, it runs the
' procedure with the requested ID, caps the rows at MaxRows and stores the result. A successful
' call ends in CacheItem.ApplyLinq, which returns a new item whose table is a copy filtered in
' memory by ErrorTypeID, so the caller never receives the cached table. An untruncated entry
' fetched without an ID can therefore serve later requests for any single ID.
Imports Microsoft.Data

Namespace Silos.ErrorType

    ''' <summary>
    ''' Column names of the result table; ApplyLinq filters on ERRORTYPEID.
    ''' </summary>
    Public Module Fields
        Public ADMINNAME As String = "ADMINNAME"
        Public ERRORTYPEID As String = "ERRORTYPEID"
        Public ERRORTYPENAME As String = "ERRORTYPENAME"
        Public ISDALEXECUTION As String = "ISDALEXECUTION"
        Public ISERROR As String = "ISERROR"
        Public ISLOGINVALIDATION As String = "ISLOGINVALIDATION"
        Public ISSQLEXCEPTION As String = "ISSQLEXCEPTION"
        Public ISSQLPERFORMANCE As String = "ISSQLPERFORMANCE"
        Public ISSQLRETRYSUCCESS As String = "ISSQLRETRYSUCCESS"
        Public ISSQLTIMEOUT As String = "ISSQLTIMEOUT"
        Public ISMISSINGWEBUID As String = "ISMISSINGWEBUID"
        Public ISMALWAREIDENTIFIED As String = "ISMALWAREIDENTIFIED"
        Public ISSCREENRUNTIMEERROR As String = "ISSCREENRUNTIMEERROR"
        Public ISSECURITYISSUE As String = "ISSECURITYISSUE"
        Public ISLOGIN As String = "ISLOGIN"
    End Module

    Public Class CacheExpiry
    End Class

    Public Class CacheItem
        Inherits Framework.CacheItem

        ''' <summary>
        ''' The ID sent to the procedure and used as the filter in ApplyLinq, where Nothing keeps
        ''' every row.
        ''' </summary>
        Public Property ErrorTypeID As Integer?

        ''' <summary>
        ''' Always holds exactly one entry, the ErrorTypeID input, so the procedure receives
        ''' whatever ID the item holds, Nothing included.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim ParameterList As New List(Of SqlClient.SqlParameter) From {
                    DAL.Helpers.ParameterHelper.CreateParameter("ErrorTypeID", SqlDbType.Int, ParameterDirection.Input, ErrorTypeID)
                }
                Return ParameterList
            End Get
        End Property

        ''' <summary>
        ''' A new list copied from SQLParameters; ApplyLinq only checks that it is not empty.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim ParameterList As New List(Of SqlClient.SqlParameter)
                ParameterList.AddRange(SQLParameters)
                Return ParameterList
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ErrorTypeID As Integer?)
            MyBase.New()
            Me.ErrorTypeID = ErrorTypeID
        End Sub

        ''' <summary>
        ''' Builds the result a caller receives from a cached item: a new CacheItem with this item's
        ''' ID, expiry, procedure and truncation state, its own table, and ErrorTypeID set to the
        ''' requested filter rather than the ID this item was queried with.
        ''' </summary>
        Public Function ApplyLinq(ErrorTypeID As Integer?) As CacheItem

            Dim SelectCacheItem As New CacheItem(Me.ErrorTypeID)
            SelectCacheItem.ErrorTypeID = ErrorTypeID
            SelectCacheItem.CacheItemID = CacheItemID
            SelectCacheItem.CacheExpiryMins = CacheExpiryMins
            SelectCacheItem.ExpiryDateTime = ExpiryDateTime
            SelectCacheItem.ProcName = ProcName
            SelectCacheItem.RootName = RootName
            SelectCacheItem.RootDisplayName = RootDisplayName
            SelectCacheItem.IsMaxRows = IsMaxRows

            ' LinqParameters always holds the single ErrorTypeID entry here, so the filtering
            ' branch is taken and the plain Copy below is reached only if that list were empty.
            If Not LinqParameters Is Nothing AndAlso LinqParameters.Count > 0 Then
                Dim qdt As IEnumerable(Of DataRow) = Nothing
                Try
                    ' A row passes when no filter is requested or when its ERRORTYPEID equals the
                    ' filter. Example: an untruncated entry fetched with Nothing that holds IDs 1,
                    ' 2 and 3 answers Get(2) with only the row for 2.
                    qdt = (From row In MasterData.AsEnumerable
                          Where If(SelectCacheItem.ErrorTypeID Is Nothing, True, If(SelectCacheItem.ErrorTypeID Is Nothing, False, row.Field(Of Integer?)(Fields.ERRORTYPEID) = SelectCacheItem.ErrorTypeID))
                          Select row).ToList()
                Catch ex As Exception
                    ' ToList runs the query here. Errors from reading rows surface inside this
                    ' Try, not when qdt is read below.
                    Throw New Exception("Linq filtering exception for ErrorType", ex)
                End Try
                ' CopyToDataTable throws when given no rows, so an empty match falls back to
                ' Clone, which keeps the schema but no rows.
                If Not qdt Is Nothing AndAlso qdt.Count > 0 Then
                    SelectCacheItem.MasterData = qdt.CopyToDataTable
                Else
                    SelectCacheItem.MasterData = MasterData.Clone
                End If
            Else
                ' A copy rather than the cached table, so callers can edit the result without
                ' changing the cache.
                SelectCacheItem.MasterData = MasterData.Copy
            End If

            Return SelectCacheItem

        End Function

    End Class

    Public Class API
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        ''' <summary>
        ''' Cache shared by every call on this API instance; it may hold entries for different
        ''' ErrorTypeID values at once.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ErrorType"

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Default indexer, so api(id) is True only when exactly one cached entry carries that
        ''' CacheItemID.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Function [Get](Optional ErrorTypeID As Integer? = Nothing) As CacheItem

            Dim ob As New CacheItem(ErrorTypeID)

            ob.ProcName = "usp_System_GetErrorType"

            ob.RootName = "ErrorType"
            ob.RootDisplayName = "ErrorType"

            Dim RowCountString As String = Nothing

            Try
                ' Each entry present at the start is taken once and put back only if it has not
                ' yet expired, which leaves only live entries in the list.
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
                Next

                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime) 'latest cache item retrieved - so we can get most recent set of parameters 
                    ' A truncated entry may lack rows for other IDs, so it is reused only when its
                    ' ErrorTypeID passes ExactMatch against the request. For Get(3), an IsMaxRows
                    ' entry fetched with Nothing is skipped and the database is queried with 3.
                    If item.IsMaxRows Then
                        If Not Common.Helpers.GeneralHelpers.ExactMatch(item.ErrorTypeID, ErrorTypeID) Then
                            Continue For
                        Else
                            ob = item
                            Exit For
                        End If
                    Else
                        ' An untruncated entry can serve any request if it was fetched with no ID,
                        ' because ApplyLinq narrows it in memory. Otherwise it is reused only when
                        ' its ID passes ExactMatch against the request.
                        If item.ErrorTypeID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.ErrorTypeID, ErrorTypeID) Then
                            ob = item
                            Exit For
                        End If
                    End If
                Next

                ' Reached only when no cached entry qualified, because every cached entry already
                ' holds a table.
                If ob.MasterData Is Nothing Then
                    Dim dt As New DataTable
                    ' The Ticks value of the query start becomes the ID that CacheExists looks up.
                    ob.CacheItemID = DateTime.Now.Ticks
                    ob.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetErrorType)
                    ob.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetErrorType)
                    ob.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetErrorType)
                    Dim Conn As New DAL.Framework.Connection
                    Dim Cmd As SqlClient.SqlCommand
                    Dim Adap As New SqlClient.SqlDataAdapter
                    Dim t As Long = DateTime.Now.Ticks
                    ob.Parameters = ob.SQLParameters

                    Try

                        Common.Helpers.APSV.ShowDALHourGlass?.Invoke

                        If Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                            Throw New Exception(Conn.ConnectionError)
                        End If

                        Cmd = New SqlClient.SqlCommand
                        Cmd.Connection = Conn.Conn
                        Cmd.CommandType = CommandType.StoredProcedure
                        Cmd.CommandTimeout = ob.QueryTimeout
                        Cmd.CommandText = ob.ProcName
                        Cmd.Parameters.AddRange(ob.SQLParameters.ToArray)

                        Adap.SelectCommand = Cmd
                        dt.BeginLoadData()
                        Adap.Fill(dt)
                        dt.EndLoadData()

                        Dim RowCount As Integer = dt.Rows.Count
                        ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows is set, the
                        ' first 500 rows are kept, and later lookups reuse this entry only for the
                        ' same ID.
                        If RowCount > ob.MaxRows Then
                            ob.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(ob.MaxRows).CopyToDataTable
                        End If

                        ob.MasterData = dt
                        ' Added before Finalise, so if the open or the fill throws, this line is
                        ' skipped and the item never enters the cache.
                        CacheItemList.Add(ob)

                        ob.Finalise(RowCountString, t)

                    Catch ex1 As SqlClient.SqlException
                        ob.Finalise(RowCountString, t, , , ex1)
                    Catch ex As Exception
                        ob.Finalise(RowCountString, t, , ex)
                    Finally
                        If Conn IsNot Nothing Then
                            Conn.CloseConn()
                        End If
                        Conn.Dispose()
                        Adap.Dispose()
                    End Try

                    If ob.Success = False Then 'if there's an error with the query, don't cache it to avoid multiple queries firing
                        Return ob
                    End If

                End If

                ' Receives the cached item before filtering, so a truncated entry reused on a
                ' later call raises the handler again.
                If ob.IsMaxRows Then Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(ob)

                ' Filtering into a new item leaves the cached MasterData whole for the next
                ' request, whatever ID that request asks for.
                Return ob.ApplyLinq(ErrorTypeID)
            Finally

                ' Runs on every exit, including cache hits and the early return after a failed
                ' query, so the hourglass may be hidden without having been shown.
                Common.Helpers.APSV.HideDALHourGlass?.Invoke

            End Try

        End Function

    End Class

End Namespace
