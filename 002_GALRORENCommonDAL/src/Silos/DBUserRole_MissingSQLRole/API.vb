' Gives cached access to the result of one parameterless stored procedure, keeping entries in
' memory for the life of the API instance. Each Get removes expired entries from CacheItemList and
' reuses the entry with the latest expiry. When none remains, it connects with the constructor's
' credentials, fills a table, cuts it to the configured row limit and caches the new entry.
' Database errors are recorded on the returned item through Finalise rather than raised, and the
' APSV hourglass callbacks wrap the work.
Imports System.Collections.Concurrent
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.DBUserRole_MissingSQLRole

    Public Class API

#Region " Declarations "

        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

        Friend Property CacheItemList As BlockingCollection(Of CacheItem)

        Friend Property CacheName As String

#End Region

#Region " Properties "

        ''' <summary>
        ''' True only when exactly one cached entry carries this ID. IDs are taken from
        ''' DateTime.Now.Ticks when an entry is loaded.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region " Methods "

        Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
            CacheItemList = New BlockingCollection(Of CacheItem)
            CacheName = "DBUserRole_MissingSQLRole"
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns either a shared cached item or a newly loaded one. A failed load comes back
        ''' uncached, so Success should be checked before MasterData is used.
        ''' </summary>
        Public Function [Get]() As CacheItem
            Dim CacheItemInstance As New CacheItem
            CacheItemInstance.ProcName = "usp_Permissions_GetDBUserRole_MissingSQLRole"
            CacheItemInstance.RootName = "DBUserRole_MissingSQLRole"
            CacheItemInstance.RootDisplayName = "DBUserRole_MissingSQLRole"
            Dim AdditionalInfo As String = Nothing

            APSV.LastActivityDateTime = DateTime.Now

            Try
                ' Remove expired items from the cache
                For i As Integer = 1 To CacheItemList.Count
                    Dim ExpiredItem As CacheItem = Nothing
                    If CacheItemList.TryTake(ExpiredItem) AndAlso DateTime.Compare(ExpiredItem.ExpiryDateTime, DateTime.Now) > 0 Then CacheItemList.Add(ExpiredItem)
                Next

                ' Use the most recent cached item, if any
                For Each CacheItemInstance In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    Exit For
                Next

                If CacheItemInstance.MasterData Is Nothing Then
                    ' Ticks gives every load a new ID, which CacheExists matches later.
                    CacheItemInstance.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, expiry minutes and row limit are each looked up by this procedure's
                    ' enum value.
                    CacheItemInstance.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBUserRole_MissingSQLRole)
                    CacheItemInstance.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBUserRole_MissingSQLRole)
                    CacheItemInstance.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBUserRole_MissingSQLRole)

                    Dim DBConnection As New DAL.Framework.Connection
                    Dim Cmd As SqlCommand
                    Dim Adapter As New SqlDataAdapter
                    Dim ResultTable As New DataTable
                    Dim StartTicks As Long = DateTime.Now.Ticks

                    ' Records the parameters on the item; for this silo the list is empty.
                    CacheItemInstance.Parameters = CacheItemInstance.SQLParameters

                    Try
                        APSV.ShowDALHourGlass?.Invoke()

                        ' OpenConn signals failure through its return value, so the failure is
                        ' raised as an exception that reaches the Catch, which records it on the
                        ' item.
                        If Not DBConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(DBConnection.ConnectionError)
                        End If

                        Cmd = New SqlCommand With {
                            .Connection = DBConnection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = CacheItemInstance.QueryTimeout,
                            .CommandText = CacheItemInstance.ProcName
                        }
                        Cmd.Parameters.AddRange(CacheItemInstance.SQLParameters.ToArray)

                        Adapter.SelectCommand = Cmd
                        ' BeginLoadData turns off notifications, index upkeep and constraints
                        ' while Fill adds rows, and EndLoadData turns them back on.
                        ResultTable.BeginLoadData()
                        Adapter.Fill(ResultTable)
                        ResultTable.EndLoadData()

                        ' A Nothing MaxRows makes the comparison Nothing, which the If treats as
                        ' false, so no trimming happens. Example: a limit of 200 with 350 rows
                        ' returned keeps the first 200 and sets IsMaxRows.
                        If ResultTable.Rows.Count > CacheItemInstance.MaxRows Then
                            CacheItemInstance.IsMaxRows = True
                            ResultTable = ResultTable.AsEnumerable.Take(CacheItemInstance.MaxRows.Value).CopyToDataTable
                        End If

                        CacheItemInstance.MasterData = ResultTable
                        ' Only a load that reaches this point is cached. Failed loads are never
                        ' added.
                        CacheItemList.Add(CacheItemInstance)
                        CacheItemInstance.Finalise(AdditionalInfo, StartTicks, Nothing, Nothing, Nothing, False)
                    Catch SqlEx As SqlException
                        CacheItemInstance.Finalise(AdditionalInfo, StartTicks, Nothing, Nothing, SqlEx, False)
                    Catch Ex As Exception
                        CacheItemInstance.Finalise(AdditionalInfo, StartTicks, Nothing, Ex, Nothing, False)
                    Finally
                        If DBConnection IsNot Nothing Then
                            DBConnection.CloseConn()
                        End If
                        DBConnection.Dispose()
                        Adapter.Dispose()
                    End Try

                    ' A failed item is returned right away and skips the max-rows handler.
                    If Not CacheItemInstance.Success Then
                        Return CacheItemInstance
                    End If
                End If

                ' Fires for cache hits as well as fresh loads, so the handler is told about a
                ' trimmed table every time it is served.
                If CacheItemInstance.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(CacheItemInstance)
                End If

                Return CacheItemInstance
            Finally
                ' Hides the hourglass on every exit path, whether the item came from the cache or
                ' not.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

#End Region

    End Class

End Namespace
