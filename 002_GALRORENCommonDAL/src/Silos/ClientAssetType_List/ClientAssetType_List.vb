' Serves client asset type lists from usp_GetClientAssetType_List through an in-memory cache held
' by each API instance, keyed by the optional ClientID. API.Get drops expired entries and reuses a
' cached entry fetched for the same ClientID. If there is none, it runs the procedure, trims the
' result to the configured row limit and caches it. There is no reuse of broader entries and no
' filtering step, so a cache hit hands back the stored entry itself.
Imports System.Collections.Concurrent
Imports GALROREN.Common.Helpers

Namespace Silos.ClientAssetType_List

    Public Class API

        Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

        ''' <summary>
        ''' Entries are added only after their MasterData is set, and they leave when Get finds that
        ''' their ExpiryDateTime has passed.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ClientAssetType_List"

        ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub


        Public Function [Get](Optional ClientID As Integer? = Nothing) As CacheItem

            Dim cacheItem As New CacheItem(ClientID)

            cacheItem.ProcName = "usp_GetClientAssetType_List"
            cacheItem.RootName = "ClientAssetType_List"
            cacheItem.RootDisplayName = "ClientAssetType_List"

            Dim lastError As String = Nothing

            APSV.LastActivityDateTime = Date.Now
            Try

                ' Purges in a single pass. The count is read once, and each take either drops an
                ' expired item or re-adds a live one, so the loop ends after that many takes even
                ' though items go back into the collection.
                Dim cacheItemCount As Integer = CacheItemList.Count
                For index As Integer = 1 To cacheItemCount
                    Dim cacheItemToRemove As CacheItem = Nothing
                    If CacheItemList.TryTake(cacheItemToRemove) Then
                        If cacheItemToRemove.ExpiryDateTime <= Date.Now Then Continue For
                        CacheItemList.Add(cacheItemToRemove)
                    End If
                Next

                ' Both branches require the same ClientID match, so truncated and complete entries
                ' are reused alike; with several matches, the one expiring last wins.
                For Each item As CacheItem In (From i In CacheItemList Order By i.ExpiryDateTime Descending)
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                            cacheItem = item
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                            cacheItem = item
                            Exit For
                        End If
                    End If
                Next

                ' Cached entries always carry MasterData, so this branch means no match was found
                ' and the fresh item must be loaded.
                If cacheItem.MasterData Is Nothing Then

                    cacheItem.CacheItemID = Date.Now.Ticks
                    cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientAssetType_List)
                    cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientAssetType_List)
                    cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientAssetType_List)

                    Dim connection As New GALROREN.Common.DAL.Framework.Connection()
                    Dim sqlCommand As Microsoft.Data.SqlClient.SqlCommand
                    Dim sqlDataAdapter As New Microsoft.Data.SqlClient.SqlDataAdapter
                    Dim sqlDataTable As New DataTable
                    Dim timeStamp As Long = Date.Now.Ticks

                    ' SQLParameters returns new SqlParameter objects on each read, so the stored
                    ' list and the command's set do not share instances.
                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try
                        APSV.ShowDALHourGlass?.Invoke()

                        If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)

                        sqlCommand = New Microsoft.Data.SqlClient.SqlCommand With {.Connection = connection.Conn, .CommandType = System.Data.CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}
                        sqlCommand.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

                        sqlDataAdapter.SelectCommand = sqlCommand

                        sqlDataTable.BeginLoadData()
                        sqlDataAdapter.Fill(sqlDataTable)
                        sqlDataTable.EndLoadData()

                        Dim rowCount As Integer = sqlDataTable.Rows.Count

                        ' When MaxRows is Nothing the comparison is Nothing and counts as False,
                        ' so no trimming happens. Otherwise, with MaxRows 200 and 250 rows, the
                        ' first 200 are kept and the entry is flagged IsMaxRows.
                        If rowCount > cacheItem.MaxRows Then
                            cacheItem.IsMaxRows = True
                            sqlDataTable = (From row In sqlDataTable.AsEnumerable Take cacheItem.MaxRows.Value).CopyToDataTable
                        End If

                        cacheItem.MasterData = sqlDataTable
                        CacheItemList.Add(cacheItem)
                        cacheItem.Finalise(lastError, timeStamp)

                    Catch sqlException As Microsoft.Data.SqlClient.SqlException
                        cacheItem.Finalise(lastError, timeStamp, , , sqlException)
                    Catch ex As Exception
                        cacheItem.Finalise(lastError, timeStamp, , ex)
                    Finally
                        connection?.CloseConn()
                        connection.Dispose()
                        sqlDataAdapter.Dispose()
                    End Try

                    ' A failed fetch is returned before the max-rows callback.
                    If Not cacheItem.Success Then Return cacheItem

                End If

                If cacheItem.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
                End If

                ' On a hit this is the cached instance itself, so changes a caller makes to its
                ' MasterData are seen by later calls that reuse it.
                Return cacheItem

            Finally
                ' Hides the hourglass on every exit, including cache hits where it was never
                ' shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    Public Class CacheExpiry



    End Class

    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem


        Public Property ClientID As System.Nullable(Of Integer)

        Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)
                params.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientID", System.Data.SqlDbType.Int, ParameterDirection.Input, ClientID))
                Return params
            End Get
        End Property

        ''' <summary>
        ''' A new list holding the parameters that SQLParameters builds on that read.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property

        Sub New()
            MyBase.New()
        End Sub

        Sub New(ClientID As System.Nullable(Of Integer))
            MyBase.New()

            Me.ClientID = ClientID

        End Sub

    End Class

    ''' <summary>
    ''' Column names of the procedure's result set, for reading MasterData.
    ''' </summary>
    Public Module Fields

        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public CLIENTASSETTYPEID As String = "CLIENTASSETTYPEID"
        Public CLIENTID As String = "CLIENTID"
        Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
        Public ISSELECTED As String = "ISSELECTED"

    End Module

End Namespace
