' Returns the dispatch pallet list for an optional stock-location filter. It reuses a cached table
' when a live entry has the same filter, and otherwise runs the stored procedure. Get purges
' expired entries and scans the cache. On a miss it fetches the rows, trims them to the configured
' limit and caches the table. CacheItem holds the filter value and converts it into the procedure
' parameter, and Fields lists the result's column names. No username is resolved, so every
' Finalise call gets Nothing for it.
#Region "Auto-generated classes for Movement_DispatchPalletList"

#Region "API"

Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers

Namespace Silos.Movement_DispatchPalletList
    ''' <summary>
    ''' Movement_DispatchPalletList API Class
    ''' </summary>
    Public Class API

#Region "Private variables"

        ''' <summary>
        ''' Server, database and login used when Get opens a connection on a cache miss.
        ''' </summary>
        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

#End Region


#Region "Public Properties"

        ''' <summary>
        ''' Collection of API type-specific cached data objects
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        ''' <summary>
        ''' Name of API type
        ''' </summary>
        Friend Property CacheName As String = "Movement_DispatchPalletList"

        ''' <summary>
        ''' Indexer function that can be used to test for a cache item's existence
        ''' </summary>
        ''' <param name="id">Cache item ID to that uniquely identifies the cache item to be checked for existence</param>
        ''' <value>Boolean, true indicates that a cache item exists</value>
        ''' <returns>Boolean</returns>
        ''' <remarks>Usage 'True = api.DocType.CacheExists(id)'</remarks>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' CacheItemID is set from ticks at fetch time, so the caller must hold an id taken
                ' from a result Get returned.
                Dim results = From item As CacheItem In Me.CacheItemList
                              Where item.CacheItemID = id
                              Select item
                ' Returns True only for a single match, so duplicate ids read as absent.
                Return results.Count = 1
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Constructor takes parameters necessary for API data access
        ''' </summary>
        ''' <param name="appDbCredentials">Settings for connection to a database server</param>
        Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' The Get function first attempts to return, from cache, a data object that was previously retrieved from the database. 
        '''  Otherwise it retrieves the data object from the database, and adds it to cache.
        ''' </summary>
        ''' <returns>CacheItem where Success=true and MasterData contains the data object if successful, else Success=false</returns>
        Public Function [Get](Optional ByVal FilterDispatchPalletStockLocationID As Integer? = Nothing) As CacheItem
            ' A filter of Nothing is a valid key of its own, and matches only entries cached with
            ' Nothing.
            Dim result As New CacheItem(FilterDispatchPalletStockLocationID)
            result.ProcName = "usp_GetMovement_DispatchPalletList"
            result.RootName = "Movement_DispatchPalletList"
            result.RootDisplayName = "Movement_DispatchPalletList"
            Dim Username As String = Nothing

            ' Recorded before the Try, so every call updates the activity time.
            APSV.LastActivityDateTime = DateTime.Now
            Try

                ' The following statement removes expired cache items
                For i As Integer = 1 To Me.CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    ' Each entry is taken once, because the bound was read once at the start of
                    ' the loop. Unexpired entries are re-added and expired ones are discarded.
                    ' Concurrent callers may add entries during this pass.
                    If Me.CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then Me.CacheItemList.Add(item)
                Next

                ' Ordering by latest expiry first makes the newest entry win among those with the
                ' same filter value. A max-rows entry is chosen only on an exact filter match,
                ' just like any other entry.
                For Each item In Me.CacheItemList.OrderByDescending(Function(ci As CacheItem) ci.ExpiryDateTime)
                    If item.IsMaxRows Then
                        ' Return the first item irrespective of parameters - or none
                        If Not GeneralHelpers.ExactMatch(item.FilterDispatchPalletStockLocationID, FilterDispatchPalletStockLocationID) Then
                            Continue For
                        Else
                            result = item
                            Exit For
                        End If
                    End If
                    If GeneralHelpers.ExactMatch(item.FilterDispatchPalletStockLocationID, FilterDispatchPalletStockLocationID) Then
                        result = item
                        Exit For
                    End If
                Next

                ' Both cache hits and fresh items reach here. Only an item with no data triggers a
                ' fetch.
                If result.MasterData Is Nothing Then

                    result.CacheItemID = DateTime.Now.Ticks
                    ' Timeout, cache lifetime and row limit are looked up per procedure on every
                    ' miss.
                    result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetMovement_DispatchPalletList)
                    result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetMovement_DispatchPalletList)
                    result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetMovement_DispatchPalletList)

                    Dim conn As New DAL.Framework.Connection
                    Dim cmd As SqlCommand
                    Dim adp As New SqlDataAdapter
                    Dim table As New DataTable()
                    ' Start ticks are taken before the connection opens, so the value given to
                    ' Finalise includes connection time.
                    Dim start As Long = DateTime.Now.Ticks

                    result.Parameters = result.SQLParameters


                    Try
                        ' The hourglass is shown only on a miss. The outer Finally hides it for
                        ' hits as well.
                        APSV.ShowDALHourGlass?.Invoke()


                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        Else

                            cmd = New SqlCommand
                            cmd.Connection = conn.Conn
                            cmd.CommandType = CommandType.StoredProcedure
                            cmd.CommandTimeout = result.QueryTimeout
                            cmd.CommandText = result.ProcName
                            ' Gets a freshly built parameter list, separate from the one stored in
                            ' result.Parameters.
                            cmd.Parameters.AddRange(result.SQLParameters.ToArray)

                            adp.SelectCommand = cmd
                            ' BeginLoadData and EndLoadData suspend notifications and constraint
                            ' checks while Fill loads the rows.
                            table.BeginLoadData()
                            adp.Fill(table)
                            table.EndLoadData()

                            Dim tableRowCount = table.Rows.Count
                            If tableRowCount > result.MaxRows Then
                                result.IsMaxRows = True
                                ' For example, MaxRows 200 with 350 rows keeps the first 200 rows
                                ' and flags the item. With MaxRows 0, Take yields nothing and
                                ' CopyToDataTable throws, so the general Catch returns a failed
                                ' result.
                                table = table.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable()
                            End If
                            result.MasterData = table

                            ' The item is cached before Finalise, so a later Get can return this
                            ' instance.
                            Me.CacheItemList.Add(result)
                            result.Finalise(Username, start, Nothing, Nothing, Nothing, False)
                        End If


                    Catch sqlEx As SqlException

                        ' SqlException is passed in its own Finalise argument, separate from other
                        ' exceptions.
                        result.Finalise(Username, start, Nothing, Nothing, sqlEx, False)

                    Catch ex As Exception

                        result.Finalise(Username, start, Nothing, ex, Nothing, False)

                    Finally

                        ' Closes and disposes the connection and adapter whether or not the fetch
                        ' succeeded.
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        adp.Dispose()

                    End Try


                    ' Returns a failure before the max-rows callback can run.
                    If Not result.Success Then Return result

                End If

                If result.IsMaxRows Then
                    ' Called for cached and fresh items alike whenever the table was trimmed.
                    APSV.HandleDALIsMaxRows?.Invoke(result)
                End If

                Return result

            Finally

                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

#End Region

    End Class

    Public Class CacheItem : Inherits DAL.Framework.CacheItem

#Region "Fields"

        ''' <summary>
        ''' The cache key and the value sent as the procedure's FilterDispatchPalletStockLocationID
        ''' parameter.
        ''' </summary>
        Public Property FilterDispatchPalletStockLocationID As Integer?

#End Region

#Region "Properties"
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' A new list and parameter are created on each read, so each command gets its own
                ' parameter instance.
                Return New List(Of SqlParameter) From
                    {DAL.Helpers.ParameterHelper.CreateParameter("FilterDispatchPalletStockLocationID", SqlDbType.Int, ParameterDirection.Input, Me.FilterDispatchPalletStockLocationID)}
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim result As New List(Of SqlParameter)
                result.AddRange(Me.SQLParameters)
                Return result
            End Get
        End Property

#End Region


#Region "Constructors"

        Public Sub New()
            MyBase.New()

        End Sub
        ''' <summary>
        ''' Stores the filter so that Get can match it against cached entries.
        ''' </summary>
        Public Sub New(ByVal FilterDispatchPalletStockLocationID As Integer?)
            MyBase.New()
            Me.FilterDispatchPalletStockLocationID = FilterDispatchPalletStockLocationID


        End Sub

#End Region

    End Class

    Public Class CacheExpiry

    End Class

    ''' <summary>
    ''' Result column names as string constants, for indexing MasterData rows.
    ''' </summary>
    Public Module Fields

        Public ADDEDTEXT As String = "ADDEDTEXT"
        Public ASSETMODELNAME As String = "ASSETMODELNAME"
        Public ASSETSERIALNO As String = "ASSETSERIALNO"
        Public ASSETTYPENAME As String = "ASSETTYPENAME"
        Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
        Public FILTERDISPATCHPALLETSTOCKLOCATIONID As String = "FILTERDISPATCHPALLETSTOCKLOCATIONID"
        Public FROMSTOCKLOCATIONFULLNAME As String = "FROMSTOCKLOCATIONFULLNAME"
        Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
        Public MOVEMENTID As String = "MOVEMENTID"
        Public MOVEMENTTYPENAME As String = "MOVEMENTTYPENAME"
        Public OWNERCLIENTNAME As String = "OWNERCLIENTNAME"
        Public SALESORDERNO As String = "SALESORDERNO"
        Public SERVICECONTRACTNAME As String = "SERVICECONTRACTNAME"
        Public TOSTOCKLOCATIONFULLNAME As String = "TOSTOCKLOCATIONFULLNAME"

    End Module

End Namespace

#End Region

#End Region
