' Fetches Asset_Web rows through the usp_GetAsset_Web stored procedure and caches the results in
' memory, keyed on the AssetID and WebUID arguments. API.Get first resolves the caller's composite
' user name when a WebUID is given. It then purges expired entries and reuses the latest-expiring
' cached CacheItem that matches both keys. Only on a miss does it open a connection, run the
' procedure, trim the rows to the configured maximum and add the new item to the cache. CacheItem
' carries the keys and builds the procedure parameters, and Fields names the result columns.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers

Namespace Silos.Asset_Web

Public Class API
    ''' <summary>
    ''' Supplies the server, database, user name and password for every connection opened on a cache
    ''' miss. The constructor sets it once.
    ''' </summary>
    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

    Private _CacheName As String = "Asset_Web"
    Friend Property CacheName() As String
        Get
            Return _CacheName
        End Get
        Set(ByVal value As String)
            _CacheName = value
        End Set
    End Property


    ''' <summary>
    ''' Every Get call on this instance shares this cache. An item is added only after its
    ''' MasterData is assigned, so any item found here already holds its rows.
    ''' </summary>
    Private _CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheItemList() As Concurrent.BlockingCollection(Of CacheItem)
        Get
            Return _CacheItemList
        End Get
        Set(ByVal value As Concurrent.BlockingCollection(Of CacheItem))
            _CacheItemList = value
        End Set
    End Property

    ''' <summary>
    ''' Because this is the default property, api(id) works. It returns True only when exactly one
    ''' cached item has this CacheItemID, so both no match and a duplicate ID give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Sub New(ByVal appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns a CacheItem whose outcome is recorded through Finalise. Exceptions from the database
    ''' work are caught and stored on the item. The outer Try only has a Finally, so an exception
    ''' from the security lookup or the cache scan reaches the caller.
    ''' </summary>
    Public Function [Get](Optional ByVal AssetID As Integer? = Nothing, Optional ByVal WebUID As Integer? = Nothing) As CacheItem
        Dim currentItem As New CacheItem(AssetID, WebUID)

        currentItem.ProcName = "usp_GetAsset_Web"
        currentItem.RootName = "Asset_Web"
        currentItem.RootDisplayName = "Asset_Web"

        Dim compositeUserName As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try

            ' In a web app, a call without a WebUID is finalised at once with the last Finalise
            ' argument True, and no lookup or query runs. No other path passes True there.
            If APSV.IsWeb AndAlso Not WebUID.HasValue Then
                'web app and webuid not set
                currentItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return currentItem
            End If

            If WebUID.HasValue Then

                Dim securityItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)

                If Not securityItem.Success Then
                    currentItem.Finalise(compositeUserName, Nothing, securityItem.ExtendedErrorMessage, Nothing, Nothing, False)
                    Return currentItem
                Else
                    ' On success, the user name comes from the first row of the security result,
                    ' so that lookup must return at least one row whenever it reports Success.
                    compositeUserName = securityItem.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

            End If

            'remove expired items
            For takeIndex As Integer = 1 To CacheItemList.Count
                ' The loop runs Count times. BlockingCollection's default backing store is a FIFO
                ' queue, so each item is taken once, and only items with ExpiryDateTime later than
                ' now are put back. An item expiring at or before now is dropped.
                Dim takenItem As CacheItem = Nothing
                If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(takenItem)
            Next

            'look for cached item moving down the list to maximise cache effectiveness by seeing if there is a max rows cache present containing the wanted info
            For Each item As CacheItem In CacheItemList.OrderByDescending(Function(cachedItem) cachedItem.ExpiryDateTime)

                If item.IsMaxRows Then
                    ' The first item whose AssetID and WebUID both pass ExactMatch replaces the
                    ' item built at the top. Because of the descending sort, that is the matching
                    ' entry that expires last.
                    If GeneralHelpers.ExactMatch(item.AssetID, AssetID) AndAlso GeneralHelpers.ExactMatch(item.WebUID, WebUID) Then
                        currentItem = item
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(item.AssetID, AssetID) AndAlso GeneralHelpers.ExactMatch(item.WebUID, WebUID) Then
                        currentItem = item
                        Exit For
                    End If
                End If

            Next

            ' A cache hit always carries MasterData, so this block runs only on a miss.
            If currentItem.MasterData Is Nothing Then

                ' The current tick count becomes the new item's ID, which CacheExists later looks
                ' up.
                currentItem.CacheItemID = Date.Now.Ticks
                currentItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAsset_Web)
                currentItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAsset_Web)
                ' MaxRows is nullable. If it is Nothing, the comparison below yields Nothing,
                ' which If treats as False, so the table is not trimmed.
                currentItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAsset_Web)

                Dim currentConnection As New GALROREN.Common.DAL.Framework.Connection
                Dim currentCommand As SqlCommand
                Dim currentAdapter As New SqlDataAdapter
                Dim currentDataTable As New DataTable

                Dim requestStartTicks As Long = Date.Now.Ticks

                ' SQLParameters builds new SqlParameter objects on each read. The set stored here
                ' and the set added to the command are therefore distinct objects, which matters
                ' because one SqlParameter cannot belong to two parameter collections.
                currentItem.Parameters = currentItem.SQLParameters

                Try

                    APSV.ShowDALHourGlass?.Invoke()

                    ' A failed open becomes a plain Exception carrying ConnectionError, so the
                    ' general catch below records it.
                    If Not currentConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(currentConnection.ConnectionError)
                    End If

                    currentCommand = New SqlCommand With {
                        .Connection = currentConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = currentItem.QueryTimeout,
                        .CommandText = currentItem.ProcName}

                    currentCommand.Parameters.AddRange(currentItem.SQLParameters.ToArray)

                    currentAdapter.SelectCommand = currentCommand
                    ' BeginLoadData suspends notifications, index maintenance and constraint
                    ' checks while Fill loads rows, and EndLoadData restores them.
                    currentDataTable.BeginLoadData()
                    currentAdapter.Fill(currentDataTable)
                    currentDataTable.EndLoadData()

                    Dim rowCount = currentDataTable.Rows.Count

                    ' Example: with MaxRows 500 and 750 rows returned, IsMaxRows is set and only
                    ' the first 500 rows are kept. Exactly 500 rows leaves both the table and the
                    ' flag unchanged.
                    If rowCount > currentItem.MaxRows Then

                        currentItem.IsMaxRows = True

                        currentDataTable = currentDataTable.AsEnumerable().Take(currentItem.MaxRows.Value).CopyToDataTable

                    End If

                    currentItem.MasterData = currentDataTable

                    ' The item is added only after MasterData is set, so a query that throws never
                    ' puts an item in the cache.
                    CacheItemList.Add(currentItem)

                    currentItem.Finalise(compositeUserName, requestStartTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' A SqlException goes in the fifth Finalise argument and any other exception
                    ' in the fourth, which keeps database errors apart from the rest.
                    currentItem.Finalise(compositeUserName, requestStartTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    currentItem.Finalise(compositeUserName, requestStartTicks, Nothing, ex, Nothing, False)
                Finally
                    If currentConnection IsNot Nothing Then
                        currentConnection.CloseConn()
                    End If
                    currentConnection.Dispose()
                    currentAdapter.Dispose()
                End Try

                ' A failed item returns here, so the max-rows handler below never receives it.
                If Not currentItem.Success Then Return currentItem

            End If

            ' The handler runs for fresh and cached results alike, so callers hear about truncated
            ' data every time a trimmed item is returned.
            If currentItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(currentItem)

            Return currentItem

        Finally
            ' Runs on every exit, including the early returns that never showed the hourglass.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function
End Class

Public Class CacheExpiry

End Class

Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property AssetID As Integer?
    Public Property WebUID As Integer?

    ''' <summary>
    ''' Builds a new list on each read, passing the nullable keys to CreateParameter as Int inputs
    ''' named for the procedure's parameters.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From
            {
            GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetID", SqlDbType.Int, ParameterDirection.Input, AssetID),
            GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID)
            }
        End Get
    End Property

    ''' <summary>
    ''' Returns its own list holding a new set of the same parameters, so a caller can change it
    ''' without affecting any other holder.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim currentParameters As New List(Of SqlParameter)
            currentParameters.AddRange(SQLParameters)
            Return currentParameters
        End Get
    End Property

    Public Sub New()

    End Sub

    ''' <summary>
    ''' These keys are what the cache search compares and what SQLParameters sends to the procedure.
    ''' </summary>
    Public Sub New(ByVal AssetID As Integer?, ByVal WebUID As Integer?)
        Me.AssetID = AssetID
        Me.WebUID = WebUID
    End Sub

End Class

''' <summary>
''' Column names of the procedure's result, for reading MasterData by name.
''' </summary>
Public Module Fields
    Public ASSETFULLNAME As String = "ASSETFULLNAME"
    Public ASSETID As String = "ASSETID"
    Public ASSETMATCHTYPENAME As String = "ASSETMATCHTYPENAME"
    Public ASSETMATCHTYPETRAFFICLIGHTID As String = "ASSETMATCHTYPETRAFFICLIGHTID"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public ASSETSTATUSNAME As String = "ASSETSTATUSNAME"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public BADGECLIENTNAME As String = "BADGECLIENTNAME"
    Public LABELCLIENTNAME As String = "LABELCLIENTNAME"
    Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
    Public MANUFACTURERSERIALNO As String = "MANUFACTURERSERIALNO"
    Public MANUFACTUREYEAR As String = "MANUFACTUREYEAR"
    Public MODULESERIALNO As String = "MODULESERIALNO"
    Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
    Public OWNERCLIENTNAME As String = "OWNERCLIENTNAME"
    Public SALESORDERNO As String = "SALESORDERNO"
    Public WEBUID As String = "WEBUID"
    Public ISSALESORDERLINEVISIBLE As String = "ISSALESORDERLINEVISIBLE"
    Public DISPATCHORDERNO As String = "DISPATCHORDERNO"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
End Module

End Namespace
