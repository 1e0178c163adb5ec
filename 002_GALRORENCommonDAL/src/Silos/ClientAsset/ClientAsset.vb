' Serves client-asset rows from the usp_GetClientAsset stored procedure through an in-memory cache
' held by each API instance. API.Get first drops expired entries and then looks for a cached
' result that can answer the request. If none is found, it runs the procedure, trims the result to
' the configured row limit and caches it. A cached entry may cover a broader request than the
' current one, so every successful result passes through CacheItem.ApplyLinq, which narrows the
' rows to the caller's serial number, asset type and client. APSV supplies activity tracking,
' per-procedure settings and the hourglass and max-rows callbacks.
Imports System.Collections.Concurrent
Imports GALROREN.Common.Helpers

Namespace Silos.ClientAsset

    Public Class API

        Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ClientAsset"

        ''' <summary>
        ''' True only when exactly one cached entry carries the id; ids come from Date.Now.Ticks at
        ''' fetch time.
        ''' </summary>
        ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub


        Public Function [Get](Optional AssetSerialNo As String = Nothing, Optional AssetTypeID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As CacheItem

            Dim cacheItem As New CacheItem(AssetSerialNo, AssetTypeID, ClientID)

            cacheItem.ProcName = "usp_GetClientAsset"
            cacheItem.RootName = "ClientAsset"
            cacheItem.RootDisplayName = "ClientAsset"

            Dim lastError As String = Nothing

            APSV.LastActivityDateTime = Date.Now
            Try

                ' The expired entries are listed with ToList before removal starts, because the
                ' loop below changes the collection. Each one is removed by taking items one at a
                ' time and re-adding every item that is not it, bounded by the current count; the
                ' matching entry is the one not put back.
                For Each item As CacheItem In (From i In CacheItemList Where i.ExpiryDateTime <= Date.Now).ToList()
                    Dim cacheItemToRemove As CacheItem = Nothing
                    For n As Integer = 1 To CacheItemList.Count
                        If Not CacheItemList.TryTake(cacheItemToRemove) Then Exit For
                        If cacheItemToRemove Is item Then Exit For
                        CacheItemList.Add(cacheItemToRemove)
                    Next
                Next

                ' When several entries match, the one that expires last is reused.
                For Each item As CacheItem In (From i In CacheItemList Order By i.ExpiryDateTime Descending)
                    ' A truncated entry lacks the rows beyond MaxRows, so it is reused only for
                    ' the identical filter combination.
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.AssetSerialNo, AssetSerialNo) AndAlso GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) AndAlso GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                            cacheItem = item
                            Exit For
                        End If
                    Else
                        ' A complete entry can serve a narrower request when each of its filters
                        ' is Nothing or equals the requested one. For example, an entry fetched
                        ' with only ClientID 5 answers a request for ClientID 5 and AssetTypeID 3,
                        ' and ApplyLinq then keeps only the rows of type 3.
                        If (item.AssetSerialNo Is Nothing OrElse GeneralHelpers.ExactMatch(item.AssetSerialNo, AssetSerialNo)) AndAlso (item.AssetTypeID Is Nothing OrElse GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID)) AndAlso (item.ClientID Is Nothing OrElse GeneralHelpers.ExactMatch(item.ClientID, ClientID)) Then
                            cacheItem = item
                            Exit For
                        End If
                    End If
                Next

                ' Cached entries always have MasterData set before they are added, so reaching
                ' this branch means the fresh item from the start of Get is still in use and must
                ' be loaded.
                If cacheItem.MasterData Is Nothing Then

                    cacheItem.CacheItemID = Date.Now.Ticks
                    cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientAsset)
                    cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientAsset)
                    cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientAsset)

                    Dim connection As New GALROREN.Common.DAL.Framework.Connection()
                    Dim sqlCommand As Microsoft.Data.SqlClient.SqlCommand
                    Dim sqlDataAdapter As New Microsoft.Data.SqlClient.SqlDataAdapter
                    Dim sqlDataTable As New DataTable
                    Dim timeStamp As Long = Date.Now.Ticks

                    ' SQLParameters builds new SqlParameter objects on each read, so the list kept
                    ' in Parameters and the set added to the command are separate instances; one
                    ' SqlParameter cannot sit in two commands' parameter collections.
                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try
                        APSV.ShowDALHourGlass?.Invoke()

                        ' A failed open is raised as an exception so that the generic catch
                        ' records it through Finalise like any other failure.
                        If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)

                        sqlCommand = New Microsoft.Data.SqlClient.SqlCommand With {.Connection = connection.Conn, .CommandType = System.Data.CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}
                        sqlCommand.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

                        sqlDataAdapter.SelectCommand = sqlCommand

                        sqlDataTable.BeginLoadData()
                        sqlDataAdapter.Fill(sqlDataTable)
                        sqlDataTable.EndLoadData()

                        Dim rowCount As Integer = sqlDataTable.Rows.Count

                        ' MaxRows is nullable, and when it is Nothing the comparison yields
                        ' Nothing, which the If treats as False, so nothing is trimmed. With
                        ' MaxRows 500 and 620 rows returned, the first 500 are kept and IsMaxRows
                        ' marks the entry as incomplete.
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

                    ' A failed fetch returns the fresh item unfiltered, carrying what Finalise
                    ' recorded.
                    If Not cacheItem.Success Then Return cacheItem

                End If

                If cacheItem.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
                End If

                ' The caller gets a new item with its own DataTable rather than the cached entry,
                ' so editing the result leaves the cache untouched.
                Return cacheItem.ApplyLinq(AssetSerialNo, AssetTypeID, ClientID)

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    Public Class CacheExpiry



    End Class

    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem


        Public Property AssetSerialNo As String

        Public Property AssetTypeID As System.Nullable(Of Integer)

        Public Property ClientID As System.Nullable(Of Integer)

        Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)
                params.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetSerialNo", System.Data.SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo))
                params.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetTypeID", System.Data.SqlDbType.Int, ParameterDirection.Input, AssetTypeID))
                params.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientID", System.Data.SqlDbType.Int, ParameterDirection.Input, ClientID))
                Return params
            End Get
        End Property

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

        Sub New(AssetSerialNo As String, AssetTypeID As System.Nullable(Of Integer), ClientID As System.Nullable(Of Integer))
            MyBase.New()

            Me.AssetSerialNo = AssetSerialNo
            Me.AssetTypeID = AssetTypeID
            Me.ClientID = ClientID

        End Sub

        Function ApplyLinq(AssetSerialNo As String, AssetTypeID As System.Nullable(Of Integer), ClientID As System.Nullable(Of Integer)) As CacheItem

            ' The constructor's filters are overwritten on the next lines, so the result reports
            ' the requested filters rather than the cached entry's, which may be broader.
            Dim cacheItem As New CacheItem(Me.AssetSerialNo, Me.AssetTypeID, Me.ClientID)

            cacheItem.AssetSerialNo = AssetSerialNo
            cacheItem.AssetTypeID = AssetTypeID
            cacheItem.ClientID = ClientID
            cacheItem.CacheItemID = Me.CacheItemID
            cacheItem.CacheExpiryMins = Me.CacheExpiryMins
            cacheItem.ExpiryDateTime = Me.ExpiryDateTime
            cacheItem.ProcName = Me.ProcName
            cacheItem.RootName = Me.RootName
            cacheItem.RootDisplayName = Me.RootDisplayName
            cacheItem.IsMaxRows = Me.IsMaxRows

            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim rows As IEnumerable(Of DataRow)
                Try
                    ' Serial numbers compare case-insensitively through ToUpper, and a null serial
                    ' is read as an empty string. The integer columns compare as nullable values,
                    ' so a row whose column is null yields Nothing and is left out whenever that
                    ' filter is set.
                    rows = From row In Me.MasterData
                           Where (cacheItem.AssetSerialNo Is Nothing OrElse If(row.Field(Of String)(Fields.ASSETSERIALNO), "").ToUpper = cacheItem.AssetSerialNo.ToUpper) AndAlso (cacheItem.AssetTypeID Is Nothing OrElse row.Field(Of System.Nullable(Of Integer))(Fields.ASSETTYPEID) = cacheItem.AssetTypeID) AndAlso (cacheItem.ClientID Is Nothing OrElse row.Field(Of System.Nullable(Of Integer))(Fields.CLIENTID) = cacheItem.ClientID)
                           Select row
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for ClientAsset", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so an empty match takes the Clone
                ' branch, which gives a table with the same columns and no rows.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    cacheItem.MasterData = rows.CopyToDataTable
                Else
                    cacheItem.MasterData = Me.MasterData.Clone
                End If
            Else
                cacheItem.MasterData = Me.MasterData.Copy
            End If

            Return cacheItem

        End Function

    End Class

    Public Module Fields

        Public ADDEDTEXT As String = "ADDEDTEXT"
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public CLIENTASSETID As String = "CLIENTASSETID"
        Public CLIENTNAME As String = "CLIENTNAME"
        Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
        Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
        Public ASSETTYPEID As String = "ASSETTYPEID"
        Public CLIENTID As String = "CLIENTID"

    End Module

End Namespace
