' Serves asset model lists from an in-memory cache held by each API instance, and calls the
' usp_GetAssetModel_InclUnknown procedure only when no live cached result fits the request. Get
' first looks up the caller's composite user name when a WebUID is given. It then drops expired
' entries from CacheItemList and searches the rest for a match on AssetTypeID and IsActive. On a
' miss it fills a DataTable from the database, trims it to the configured row cap and stores it as
' a new CacheItem. Every successful path ends in CacheItem.ApplyLinq, so callers get a filtered
' copy rather than the cached table.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.AssetModel_InclUnknown
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Shared by every call to Get on this instance; a BlockingCollection lets concurrent calls
        ''' take and add entries without extra locking.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "AssetModel_InclUnknown"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached entry carries this ID; IDs are set from
                ' Date.Now.Ticks when an entry is loaded.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#Region "Get"

        ''' <summary>
        ''' IsActive defaults to Nothing, which for a Boolean is False, so leaving it out asks for
        ''' every row.
        ''' </summary>
        Public Function [Get]( _
                                        Optional ByVal AssetTypeID As Integer? = Nothing, _
                                        Optional ByVal IsActive As Boolean = Nothing, _
                                        Optional ByVal WebUID As Integer? = Nothing) As CacheItem

            'used to create a CacheItem if dal is bypassed for any reason
            Dim newCacheItem As New CacheItem(AssetTypeID, IsActive)
            newCacheItem.ProcName = "usp_GetAssetModel_InclUnknown"
            newCacheItem.RootName = "AssetModel_InclUnknown"
            newCacheItem.RootDisplayName = "AssetModel_InclUnknown"

            'store the compositeusername retrieved for reuse once we've got it
            Dim compositeUserName As String = Nothing

            ' Stamped on every call, including the early returns below.
            APSV.LastActivityDateTime = Date.Now
            Try

                ' In web mode, a request without a user ID gets a finalised item at once and never
                ' reaches the cache or the database.
                If APSV.IsWeb AndAlso Not WebUID.HasValue Then
                    newCacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                    Return newCacheItem
                End If

                'get the username we'll pass to the sp - avoid doing this later for each item that misses cache
                If WebUID.HasValue Then
                    Dim result As Framework.CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                    If Not result.Success Then
                        newCacheItem.Finalise(Nothing, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
                        Return newCacheItem
                    End If
                    ' Only the first row of the user lookup is read, and the name is reused by
                    ' every Finalise call below.
                    compositeUserName = result.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

                'remove any out of date cache
                Dim pendingCount As Integer = CacheItemList.Count
                Dim takenItem As CacheItem = Nothing
                ' Takes exactly as many items as were present at the start, so each entry is
                ' checked once, and puts back only those whose ExpiryDateTime is still in the
                ' future.
                For i As Integer = 1 To pendingCount
                    If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(takenItem)
                Next

                'get best match from cache if any
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    'check we can use this cache
                    If item.IsMaxRows Then
                        ' Entries are tried latest expiry first. A truncated result holds only
                        ' part of the data, so it is reused only when both AssetTypeID and
                        ' IsActive match exactly.
                        If GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) AndAlso GeneralHelpers.ExactMatch(item.IsActive, IsActive) Then
                            newCacheItem = item
                            Exit For
                        End If
                        Continue For
                    Else
                        If GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) Then
                            ' A full result loaded with IsActive False can answer either flag,
                            ' because ApplyLinq keeps only active rows when True is asked; a full
                            ' result loaded with True serves only True requests.
                            If item.IsActive = False OrElse item.IsActive = IsActive Then
                                newCacheItem = item
                                Exit For
                            End If
                        End If
                    End If
                Next

				'get from db only if no current valid cache
				If newCacheItem.MasterData Is Nothing Then
					' The tick count becomes the entry's ID, which CacheExists looks up.
					newCacheItem.CacheItemID = Date.Now.Ticks
					' Timeout, expiry minutes and row cap all come from per-procedure settings in
					' the data layer.
					newCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetModel_InclUnknown)
					newCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetModel_InclUnknown)
					newCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetModel_InclUnknown)

					Dim connection As New Framework.Connection
					Dim cmd As SqlClient.SqlCommand
					Dim adp As New SqlClient.SqlDataAdapter
					Dim dt As New DataTable
					Dim runDateTicks = Date.Now.Ticks
					'get parameters
					newCacheItem.Parameters = newCacheItem.SQLParameters
					Try
						APSV.ShowDALHourGlass?.Invoke()

						' A failed open is turned into an exception so the general Catch below
						' records it through Finalise.
						If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)

						cmd = New SqlClient.SqlCommand With {
							.Connection = connection.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = newCacheItem.QueryTimeout,
							.CommandText = newCacheItem.ProcName}
						' Built from this entry's AssetTypeID and IsActive, the same pair that
						' later cache lookups compare.
						cmd.Parameters.AddRange(newCacheItem.SQLParameters.ToArray)

						adp.SelectCommand = cmd

						dt.BeginLoadData()
						adp.Fill(dt)
						dt.EndLoadData()

						'if max rows then take required rows only
						If dt.Rows.Count > newCacheItem.MaxRows Then
							newCacheItem.IsMaxRows = True
							' For example, with MaxRows 500 and 650 rows returned, the first 500
							' are kept and the entry is marked IsMaxRows, which limits its later
							' reuse to exact matches.
							dt = dt.AsEnumerable.Take(newCacheItem.MaxRows).CopyToDataTable()
						End If
						'set the results into the cache
						newCacheItem.MasterData = dt
						' Reached only after Fill succeeded, so a failing query leaves the cache
						' unchanged.
						CacheItemList.Add(newCacheItem)

						newCacheItem.Finalise(compositeUserName, runDateTicks)
					Catch sqlex As SqlClient.SqlException
						newCacheItem.Finalise(compositeUserName, runDateTicks, Nothing, Nothing, sqlex)
					Catch ex As Exception
						newCacheItem.Finalise(compositeUserName, runDateTicks, Nothing, ex)
					Finally
						If connection IsNot Nothing Then connection.CloseConn()
						connection.Dispose()
						adp.Dispose()
					End Try

					' A failed load returns the error item directly and skips the max-rows
					' callback and the filtering.
					If newCacheItem.Success = False Then Return newCacheItem
				End If

                If newCacheItem.IsMaxRows Then
                    ' Called whenever the chosen entry was cut to MaxRows, whether it came from
                    ' the cache or the database.
                    APSV.HandleDALIsMaxRows?.Invoke(newCacheItem)
                End If

                ' ApplyLinq builds a new item, so the cached entry keeps its full table for later
                ' calls.
                Return newCacheItem.ApplyLinq(IsActive)
            Finally
                ' Runs on every exit, including early returns made before ShowDALHourGlass was
                ' called.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

#End Region 'Get

    End Class


End Namespace
