' Fetches Asset_WebList rows through usp_GetAsset_WebList and caches them in memory, keyed on an
' asset serial number string and a WebUID. API.Get checks the caller through the security lookup
' when a WebUID is given. It then drops expired entries and returns the latest-expiring cached
' match, querying the database only when none exists. A freshly queried table is cut to the
' configured row limit, stored on a new CacheItem and added to the shared cache. CacheItem builds
' the two procedure parameters, and Fields lists the result's column names.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers

Namespace Silos.Asset_WebList

Public Class API
    ''' <summary>
    ''' Credentials passed to OpenConn each time a cache miss forces a query.
    ''' </summary>
    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

    Private _CacheName As String = "Asset_WebList"
    Friend Property CacheName() As String
        Get
            Return _CacheName
        End Get
        Set(ByVal value As String)
            _CacheName = value
        End Set
    End Property


    ''' <summary>
    ''' Holds every cached result for this instance. Items go in only after their table is assigned,
    ''' so a hit needs no further loading.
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
    ''' Indexer-style lookup by ID. It gives True only for exactly one match, so a duplicated ID
    ''' reads as False.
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
    ''' Both arguments are optional. Errors raised while opening or querying are captured on the
    ''' returned item rather than thrown, while failures before that point propagate.
    ''' </summary>
    Public Function [Get](Optional ByVal AssetSerialNo As String = Nothing, Optional ByVal WebUID As Integer? = Nothing) As CacheItem
        Dim currentItem As New CacheItem(AssetSerialNo, WebUID)

        currentItem.ProcName = "usp_GetAsset_WebList"
        currentItem.RootName = "Asset_WebList"
        currentItem.RootDisplayName = "Asset_WebList"

        Dim compositeUserName As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try

            ' A web call with no WebUID is finalised immediately with True as the last Finalise
            ' argument, and no database work happens.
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
                    ' The composite user name is taken from the first row of a successful security
                    ' lookup and passed to every later Finalise call.
                    compositeUserName = securityItem.Data.Rows(0).Field(Of String)(GALROREN.Common.DAL.Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
                End If

            End If

            'remove expired items
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                ' Cycles through exactly Count items of the FIFO-backed collection, re-adding only
                ' items that have not yet expired, so entries whose ExpiryDateTime has passed are
                ' discarded.
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            'look for cached item moving down the list to maximise cache effectiveness by seeing if there is a max rows cache present containing the wanted info
            For Each item As CacheItem In CacheItemList.OrderByDescending(Function(cachedItem) cachedItem.ExpiryDateTime)

                If item.IsMaxRows Then
                    ' Items flagged IsMaxRows are matched with ExactMatch on both keys.
                    If GeneralHelpers.ExactMatch(item.AssetSerialNo, AssetSerialNo) AndAlso GeneralHelpers.ExactMatch(item.WebUID, WebUID) Then
                        currentItem = item
                        Exit For
                    End If
                Else
                    ' This branch compares AssetSerialNo with Visual Basic's = operator, under
                    ' which Nothing and an empty string count as equal. WebUID still goes through
                    ' ExactMatch.
                    If item.AssetSerialNo = AssetSerialNo AndAlso GeneralHelpers.ExactMatch(item.WebUID, WebUID) Then
                        currentItem = item
                        Exit For
                    End If
                End If

            Next

            ' Only a miss reaches this block, because every cached item had MasterData set before
            ' it was added.
            If currentItem.MasterData Is Nothing Then

                ' The tick count at creation serves as the item's ID for CacheExists.
                currentItem.CacheItemID = Date.Now.Ticks
                currentItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAsset_WebList)
                currentItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAsset_WebList)
                ' If the configured MaxRows is Nothing, the row-count comparison below is not
                ' True, so the full result is kept.
                currentItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAsset_WebList)

                Dim currentConnection As New GALROREN.Common.DAL.Framework.Connection
                Dim currentCommand As SqlCommand
                Dim currentAdapter As New SqlDataAdapter
                Dim currentDataTable As New DataTable

                Dim requestStartTicks As Long = Date.Now.Ticks

                ' Each read of SQLParameters yields new parameter objects, so the item's stored
                ' copy and the command's copy never share an SqlParameter.
                currentItem.Parameters = currentItem.SQLParameters

                Try

                    APSV.ShowDALHourGlass?.Invoke()

                    ' A connection failure is raised as a general Exception and is therefore
                    ' recorded in Finalise's fourth argument.
                    If Not currentConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(currentConnection.ConnectionError)
                    End If

                    currentCommand = New SqlCommand With {
                        .Connection = currentConnection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = currentItem.QueryTimeout,
                        .CommandText = currentItem.ProcName}

                    ' The serial number is sent as VarChar and the WebUID as Int, matching how
                    ' SQLParameters declares them.
                    currentCommand.Parameters.AddRange(currentItem.SQLParameters.ToArray)

                    currentAdapter.SelectCommand = currentCommand
                    currentDataTable.BeginLoadData()
                    currentAdapter.Fill(currentDataTable)
                    currentDataTable.EndLoadData()

                    Dim rowCount = currentDataTable.Rows.Count

                    ' Example: with a limit of 200 and 201 rows returned, IsMaxRows becomes True
                    ' and Take keeps rows 1 to 200. A result of 200 rows or fewer passes through
                    ' untouched.
                    If rowCount > currentItem.MaxRows Then

                        currentItem.IsMaxRows = True

                        currentDataTable = currentDataTable.AsEnumerable().Take(currentItem.MaxRows.Value).CopyToDataTable

                    End If

                    currentItem.MasterData = currentDataTable

                    ' The item is cached before Finalise is called, and only once the query and
                    ' any trimming have succeeded.
                    CacheItemList.Add(currentItem)

                    currentItem.Finalise(compositeUserName, requestStartTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' Database errors are kept in the fifth Finalise argument, apart from other
                    ' exceptions.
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

                ' A failed result is returned before the max-rows notification, so that handler
                ' sees only successful items.
                If Not currentItem.Success Then Return currentItem

            End If

            ' Cached hits that were trimmed when first loaded also trigger this notification.
            If currentItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(currentItem)

            Return currentItem

        Finally
            ' Hides the hourglass on every exit path, whether or not it was shown.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function
End Class

Public Class CacheExpiry

End Class

Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property AssetSerialNo As String
    Public Property WebUID As Integer?

    ''' <summary>
    ''' Creates fresh parameters on each access, named to match the procedure's parameters and
    ''' carrying the item's current key values.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return New List(Of SqlParameter) From
            {
            GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo),
            GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID)
            }
        End Get
    End Property

    ''' <summary>
    ''' A separate list wrapping a newly built parameter set, independent of any other list of this
    ''' item's parameters.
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
    ''' Stores the keys that the cache search compares and that SQLParameters sends.
    ''' </summary>
    Public Sub New(ByVal AssetSerialNo As String, ByVal WebUID As Integer?)
        Me.AssetSerialNo = AssetSerialNo
        Me.WebUID = WebUID
    End Sub

End Class

''' <summary>
''' Result column names for reading the returned table by name.
''' </summary>
Public Module Fields
    Public ASSETID As String = "ASSETID"
    Public ASSETMODELNAME As String = "ASSETMODELNAME"
    Public ASSETSERIALNO As String = "ASSETSERIALNO"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public BADGECLIENTNAME As String = "BADGECLIENTNAME"
    Public LABELCLIENTNAME As String = "LABELCLIENTNAME"
    Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
    Public MANUFACTURERSERIALNO As String = "MANUFACTURERSERIALNO"
    Public MANUFACTUREYEAR As String = "MANUFACTUREYEAR"
    Public MODULESERIALNO As String = "MODULESERIALNO"
    Public OWNERCLIENTNAME As String = "OWNERCLIENTNAME"
    Public WEBUID As String = "WEBUID"
End Module

End Namespace
