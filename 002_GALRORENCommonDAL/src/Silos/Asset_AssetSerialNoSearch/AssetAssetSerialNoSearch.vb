' Looks up assets by serial number through a stored procedure and keeps each successful result in
' an in-memory cache owned by the API instance. Get resolves the caller's composite username when
' a WebUID is supplied. It then purges expired entries and reuses the freshest matching entry.
' Only on a miss does it open a connection, fill a DataTable, trim it to the configured row limit
' and add the new entry to the cache. CacheItem holds the serial-number key and builds its SQL
' parameters on demand.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers.ParameterHelper
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.Asset_AssetSerialNoSearch

Public Class API

    ' --- As yet, secondary caches NOT used/implemented. ---

    Private ReadOnly _appDbCredentials As AppDBCredentials

#Region " Asynchronous Caches "
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Asset_AssetSerialNoSearch"
    ''' <summary>
    ''' True only when exactly one cached entry has this ID; no match and duplicate IDs both give
    ''' False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property
#End Region

#Region " Constructors "
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

    ''' <summary>
    ''' Errors are never thrown to the caller; they are recorded through Finalise, so callers must
    ''' check Success. The returned object may be the very entry held in the cache and handed to
    ''' other callers.
    ''' </summary>
    Public Function [Get](Optional AssetSerialNo As String = Nothing,
                          Optional WebUID As Integer? = Nothing) As CacheItem

        Dim _CacheItem As New CacheItem(AssetSerialNo) With {
            .ProcName = "usp_GetAsset_AssetSerialNoSearch",
            .RootName = "Asset_AssetSerialNoSearch",
            .RootDisplayName = "Asset_AssetSerialNoSearch"
        }

        Dim _CompositeUsername As String = Nothing
        ' Activity time is stamped on every call, including calls rejected just below.
        APSV.LastActivityDateTime = Date.Now

        Try

            ' On the web, a call without a WebUID returns at once, touching neither the cache nor
            ' the database.
            If APSV.IsWeb AndAlso Not WebUID.HasValue Then
                _CacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return _CacheItem
            End If

            If WebUID.HasValue Then
                Dim _Result As GALROREN.Common.DAL.Framework.CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
                ' A failed security lookup ends the call and passes on that lookup's error
                ' message.
                If Not _Result.Success Then
                    _CacheItem.Finalise(_CompositeUsername, Nothing, _Result.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return _CacheItem
                End If
                _CompositeUsername = _Result.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
            End If

            ' --- Expire cache(s) - by timespan and/or reloads ---

            For _Index As Integer = 1 To CacheItemList.Count
                ' The loop runs once for each entry counted at its start. Each entry is taken out
                ' and only unexpired ones are put back, so with three entries whose second has
                ' expired, two remain in their original order. If another thread has already
                ' emptied the list, TryTake fails and the loop stops.
                Dim _Item As CacheItem = Nothing
                If Not CacheItemList.TryTake(_Item) Then Exit For
                ' An entry whose expiry equals the current time counts as expired.
                If _Item.ExpiryDateTime <= Date.Now Then Continue For
                CacheItemList.Add(_Item)
            Next

            ' --- Attempt to retrieve cache and return if successful ---

            For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
                ' --- A MaxRows dataset will always be returned so for
                ' --- MaxRows, we must check the query Parameter IDs are
                ' --- a match, otherwise a user could get a cached limited
                ' --- dataset that does not match what they actually asked for.
                ' --- If, however, the query is NOT MaxRows then the dataset
                ' --- will be complete, therefore only the AssetSerialNo
                ' --- needs to be compared.
                If item.IsMaxRows Then
                    ' Limited datasets must match the requested serial exactly, as the comment
                    ' above explains.
                    If Not item.AssetSerialNo.ExactMatch(AssetSerialNo) Then Continue For
                    ' Entries are visited in descending expiry order, so the match with the latest
                    ' expiry wins.
                    _CacheItem = item
                    Exit For
                End If
                ' VB string equality treats Nothing as an empty string, so a Nothing serial also
                ' matches an entry cached with an empty serial.
                If item.AssetSerialNo = AssetSerialNo Then
                    _CacheItem = item
                    Exit For
                End If
            Next

            ' MasterData is still Nothing only when no cached entry was taken, because entries are
            ' added to the cache only after MasterData is set.
            If _CacheItem.MasterData Is Nothing Then

                ' The current tick count serves as the entry's ID, which CacheExists searches for.
                _CacheItem.CacheItemID = Date.Now.Ticks
                _CacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAsset_AssetSerialNoSearch)
                _CacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAsset_AssetSerialNoSearch)
                _CacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAsset_AssetSerialNoSearch)

                ' --- Populate DB params ---

                Using _Connection As New Connection, _SQLDataAdapter As New SqlDataAdapter

                    Dim _DataTable As New DataTable
                    Dim _QueryStartTimeTicks As Long = Date.Now.Ticks

                    _CacheItem.Parameters = _CacheItem.SQLParameters

                    Try
                        APSV.ShowDALHourGlass?.Invoke()

                        If Not _Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                                                    _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            ' A failed open becomes a plain Exception carrying the connection's
                            ' error text, handled by the general Catch.
                            Throw New Exception(_Connection.ConnectionError)
                        End If

                        Dim _SQLCommand As New SqlCommand With {
                            .Connection = _Connection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = _CacheItem.QueryTimeout,
                            .CommandText = _CacheItem.ProcName
                        }
                        _SQLCommand.Parameters.AddRange(_CacheItem.SQLParameters.ToArray)

                        _SQLDataAdapter.SelectCommand = _SQLCommand

                        ' BeginLoadData suspends notifications, index maintenance and constraints
                        ' while the adapter fills the table.
                        _DataTable.BeginLoadData()
                        _SQLDataAdapter.Fill(_DataTable)
                        _DataTable.EndLoadData()

                        ' --- Apply Max Rows filter ---

                        If _DataTable.Rows.Count > _CacheItem.MaxRows Then
                            ' Example: with MaxRows 1000 and 1200 rows returned, the first 1000
                            ' are kept and the entry is flagged. If MaxRows is Nothing, the
                            ' comparison yields Nothing, which If treats as False, so nothing is
                            ' trimmed.
                            _CacheItem.IsMaxRows = True
                            _DataTable = _DataTable.AsEnumerable.Take(_CacheItem.MaxRows.Value).CopyToDataTable
                        End If

                        ' --- Save results from successful query to Cache  ---

                        _CacheItem.MasterData = _DataTable
                        ' Only fills that reached this point are cached; a failed query never adds
                        ' an entry.
                        CacheItemList.Add(_CacheItem)

                        ' --- Set Cache unique query identifier & query expiry timespan ---

                        _CacheItem.Finalise(_CompositeUsername, _QueryStartTimeTicks, Nothing, Nothing,
                                            Nothing, False)

                    Catch ex As SqlException
                        ' SQL errors and other exceptions go into different Finalise arguments, so
                        ' the result can tell them apart.
                        _CacheItem.Finalise(_CompositeUsername, _QueryStartTimeTicks, Nothing, Nothing, ex,
                                            False)
                    Catch ex As Exception
                        _CacheItem.Finalise(_CompositeUsername, _QueryStartTimeTicks, Nothing, ex, Nothing,
                                            False)
                    Finally
                        If _Connection IsNot Nothing Then _Connection.CloseConn()
                    End Try
                End Using

                ' A failed fetch returns here and skips the max-rows handler.
                If Not _CacheItem.Success Then Return _CacheItem
            End If

            ' The max-rows handler fires for both cached and freshly fetched limited results.
            If _CacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(_CacheItem)
            Return _CacheItem

        Finally
            ' Runs on every exit, including the early returns made before the hourglass was shown.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

Public Class CacheExpiry

    ' --- Nothing to expire at this time. ---

End Class

''' <summary>
''' The cache entry for this search; the serial number is both the query parameter and the cache
''' lookup key.
''' </summary>
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    ' --- PARAMS ---

    Public Property AssetSerialNo As String

    ''' <summary>
    ''' Sends the serial as a VarChar input, with a new parameter list built on each read.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From
            {
               CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo)
            }
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim _Params As New List(Of SqlParameter)
            _Params.AddRange(SQLParameters)
            Return _Params
        End Get
    End Property

    Public Sub New()
        ' --- Empty for Serialisation! ---
    End Sub

    Public Sub New(AssetSerialNo As String)
        Me.AssetSerialNo = AssetSerialNo
    End Sub

End Class

Public Module Fields

    Public ASSETSERIALNO As String = "ASSETSERIALNO"

End Module

End Namespace
