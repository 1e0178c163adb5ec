' Looks up database-user rows for a composite user name through the
' usp_Permissions_GetDBUser_ByUserName stored procedure, and keeps the results in an in-memory
' cache on each API instance. Get first drops expired cache items and then reuses a matching
' cached item. Only on a miss does it open a connection, fill a DataTable, trim it to the
' configured row limit and add it to the cache. Every fresh result passes through Finalise, and
' the shared APSV hooks record activity and hide the hourglass around the call.
Imports Microsoft.Data

Namespace Silos.DBUser_ByUserName

    Public Class API

#Region "Fields"

        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

#End Region

#Region "Properties"

        ''' <summary>
        ''' All Get calls on this instance share this thread-safe store. Items enter after their
        ''' table is filled and leave only when the purge finds them expired.
        ''' </summary>
        Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "DBUser_ByUserName"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item carries the id; none or several give
                ' False.
                Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
            Me._appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Methods"

        Public Function [Get](Optional CompositeUserName As String = Nothing) As CacheItem
            Dim Result As New CacheItem(CompositeUserName)
            Result.ProcName = "usp_Permissions_GetDBUser_ByUserName"
            Result.RootName = "DBUser_ByUserName"
            Result.RootDisplayName = "DBUser_ByUserName"

            Dim CurrentCompositeUserName As String = Nothing

            Common.Helpers.APSV.LastActivityDateTime = DateTime.Now
            Try

                'remove old items
                For i As Integer = 1 To CacheItemList.Count
                    ' The count is fixed when the loop starts, and BlockingCollection is backed by
                    ' a FIFO queue by default. So each item present then is taken from the front
                    ' once and re-added at the back only if unexpired; three items with one
                    ' expired leave two.
                    Dim item As CacheItem = Nothing
                    ' If TryTake finds the collection empty, item stays Nothing and AndAlso stops
                    ' before ExpiryDateTime is read.
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                'check if cached
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
                    ' Items are scanned latest expiry first, so the most recently stored match
                    ' wins. A truncated item is reused only when ExactMatch accepts the names,
                    ' while an untruncated one needs VB string equality, under which Nothing and
                    ' an empty name match.
                    If item.IsMaxRows Then
                        If Common.Helpers.GeneralHelpers.ExactMatch(item.CompositeUserName, CompositeUserName) = False Then Continue For
                        Result = item
                        Exit For
                    Else
                        If item.CompositeUserName = CompositeUserName Then
                            Result = item
                            Exit For
                        End If
                    End If
                Next

                ' Only an item whose MasterData is still Nothing is queried. A cached item always
                ' has it set, because it is added after the table is assigned.
                If Result.MasterData Is Nothing Then

                    ' The tick count of the current time becomes the id that CacheExists searches
                    ' for.
                    Result.CacheItemID = DateTime.Now.Ticks
                    'setup params
                    Result.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_ByUserName)
                    Result.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_ByUserName)
                    Result.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_Permissions_GetDBUser_ByUserName)

                    Dim DBConnection As New DAL.Framework.Connection
                    Dim TblCmd As SqlClient.SqlCommand
                    Dim TblDA As New SqlClient.SqlDataAdapter()
                    Dim TblDT As New DataTable
                    Dim QueryStartTime As Long = DateTime.Now.Ticks
                    ' SQLParameters builds a new list on each read, so Parameters and the command
                    ' each get their own list.
                    Result.Parameters = Result.SQLParameters
                    Try
                        Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                        ' A failed open is turned into an exception so the general Catch finalises
                        ' the result with the connection error.
                        If Not DBConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(DBConnection.ConnectionError)
                        End If

                        TblCmd = New SqlClient.SqlCommand() With {
                            .Connection = DBConnection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = Result.QueryTimeout,
                            .CommandText = Result.ProcName
                        }

                        TblCmd.Parameters.AddRange(Result.SQLParameters.ToArray)
                        TblDA.SelectCommand = TblCmd

                        'fill the table
                        TblDT.BeginLoadData()
                        TblDA.Fill(TblDT)
                        TblDT.EndLoadData()

                        'check if max rows was reached
                        Dim RowCount As Integer = TblDT.Rows.Count
                        ' With MaxRows 500 and 620 rows returned, IsMaxRows becomes True and only
                        ' the first 500 rows are kept; exactly 500 rows is not flagged.
                        If RowCount > Result.MaxRows Then
                            Result.IsMaxRows = True
                            TblDT = (From row As DataRow In TblDT.AsEnumerable Take Result.MaxRows).CopyToDataTable()
                        End If

                        Result.MasterData = TblDT

                        'add the row to the cached list
                        CacheItemList.Add(Result)

                        ' Finalise runs after the item is cached, so the cached object is the one
                        ' returned and carries its finalised state.
                        Result.Finalise(CurrentCompositeUserName, QueryStartTime)

                    Catch sqlex As SqlClient.SqlException
                        Result.Finalise(CurrentCompositeUserName, QueryStartTime, Nothing, Nothing, sqlex)
                    Catch ex As Exception
                        Result.Finalise(CurrentCompositeUserName, QueryStartTime, Nothing, ex, Nothing)
                    Finally
                        DBConnection?.CloseConn()
                        DBConnection.Dispose()
                        TblDA.Dispose()
                    End Try

                    'dont cache invalid items
                    If Not Result.Success Then
                        ' A failed result is returned here, so HandleDALIsMaxRows is never raised
                        ' for it.
                        Return Result
                    End If

                End If

                If Result.IsMaxRows Then Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(Result)

                Return Result

            Finally
                ' Runs on every exit, including cache hits where the hourglass was never shown.
                Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region

    End Class

    Public Class CacheExpiry

    End Class

End Namespace
