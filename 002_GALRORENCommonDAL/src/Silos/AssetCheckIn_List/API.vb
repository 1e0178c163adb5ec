Imports SqlClient = Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.AssetCheckIn_List
    ''' <summary>
    ''' Fetches filtered check-in lists through a stored procedure and caches the results in memory
    ''' for this instance.
    ''' </summary>
    Public Class API

        ' Properties
#Region "Properties"
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "AssetCheckIn_List"
#End Region

        ' Indexers
#Region "Indexers"
        ''' <summary>
        ''' Returns True only when exactly one cached item has this ID. No match or a duplicate ID
        ''' both give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property
#End Region

        ' Constructors
#Region "Constructors"
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
#End Region

        ' Public Methods
#Region "Public Methods"
        ''' <summary>
        ''' Reuses a cached item that covers the filters, or else loads, caps and caches the data.
        ''' The five ID filters are then applied through ApplyLinq.
        ''' </summary>
        Public Function [Get](
        Optional DateFrom As Date? = Nothing,
        Optional DateTo As Date? = Nothing,
        Optional AssetModelID As Integer? = Nothing,
        Optional BadgeClientID As Integer? = Nothing,
        Optional LabelClientID As Integer? = Nothing,
        Optional DBSearchText As String = Nothing,
        Optional AssetTypeID As Integer? = Nothing,
        Optional SalesOrderID As Integer? = Nothing,
        Optional FilterConveyorStatusID As Integer? = Nothing) As CacheItem

            ' A cache item whose optional ID filters are NULL holds the wider data set,
            ' so it can serve requests with those filters set; they are applied by ApplyLinq

            ' Create Empty Instance
            Dim returnCacheItem As New CacheItem(DateFrom, DateTo, AssetModelID, BadgeClientID, LabelClientID, DBSearchText, AssetTypeID, SalesOrderID, FilterConveyorStatusID)

            ' Set RHS Stuff
            returnCacheItem.ProcName = "usp_GetAssetCheckIn_List"
            returnCacheItem.RootName = "AssetCheckIn_List"
            returnCacheItem.RootDisplayName = "AssetCheckIn_List"

            ' Init These
            Dim ErrorMessage As String = Nothing

            ' Say that it's active
            APSV.LastActivityDateTime = Date.Now

            Try

                ' Remove all caches that have expired;
                For i As Integer = 1 To CacheItemList.Count
                    ' Expired items are removed before the search below, so it never returns data
                    ' past its expiry.
                    Dim c As CacheItem = Nothing
                    If CacheItemList.TryTake(c) AndAlso c.ExpiryDateTime > Date.Now Then CacheItemList.Add(c)
                Next

                ' See if we currently have matching data,
                ' latest expiry first
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

                    ' A set cut at MaxRows may lack rows that a narrower filter needs, so it is
                    ' reused only when every filter matches exactly.
                    If item.IsMaxRows Then

                        ' This item has more rows than possible
                        If GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) = False OrElse
                       GeneralHelpers.ExactMatch(item.DateTo, DateTo) = False OrElse
                       GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) = False OrElse
                       GeneralHelpers.ExactMatch(item.BadgeClientID, BadgeClientID) = False OrElse
                       GeneralHelpers.ExactMatch(item.LabelClientID, LabelClientID) = False OrElse
                       GeneralHelpers.ExactMatch(item.DBSearchText, DBSearchText) = False OrElse
                       GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) = False OrElse
                       GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) = False OrElse
                       GeneralHelpers.ExactMatch(item.FilterConveyorStatusID, FilterConveyorStatusID) = False Then
                            Continue For
                        Else
                            returnCacheItem = item
                            Exit For
                        End If

                    ElseIf GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) = True AndAlso
                       GeneralHelpers.ExactMatch(item.DateTo, DateTo) = True AndAlso
                       If(item.AssetModelID Is Nothing, True, GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID)) AndAlso
                       If(item.BadgeClientID Is Nothing, True, GeneralHelpers.ExactMatch(item.BadgeClientID, BadgeClientID)) AndAlso
                       If(item.LabelClientID Is Nothing, True, GeneralHelpers.ExactMatch(item.LabelClientID, LabelClientID)) AndAlso
                       item.DBSearchText = DBSearchText AndAlso
                       If(item.AssetTypeID Is Nothing, True, GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID)) AndAlso
                       If(item.SalesOrderID Is Nothing, True, GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID)) AndAlso
                       GeneralHelpers.ExactMatch(item.FilterConveyorStatusID, FilterConveyorStatusID) = True Then
                        ' Example: an item cached with AssetModelID Nothing serves a request for
                        ' AssetModelID 7, and ApplyLinq narrows the rows afterwards. The dates,
                        ' search text and conveyor status must match, because ApplyLinq does not
                        ' reapply them. DBSearchText uses VB string equality, so Nothing and ""
                        ' match each other.
                        returnCacheItem = item
                        Exit For
                    End If
                Next

                ' Perform the DB Call if we need to
                If returnCacheItem.MasterData Is Nothing Then

                    ' Get a Cache Item ID which is created before the StoredProc call that is nigh on unique
                    returnCacheItem.CacheItemID = Date.Now.Ticks

                    ' Load meta data for searches
                    returnCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetCheckIn_List)
                    returnCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetCheckIn_List)
                    ' These settings are read once, when the item is loaded, and stay with the
                    ' cached item.
                    returnCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetCheckIn_List)

                    ' Create a new connection and data adapter
                    Dim conn As New Framework.Connection

                    Dim cmd As SqlClient.SqlCommand
                    Dim myData As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startTicks As Long = Date.Now.Ticks

                    ' Load output parameter data for sorting purposes into linq paramaters
                    returnCacheItem.Parameters = returnCacheItem.SQLParameters

                    ' The hourglass is shown only when the database is called. The outer Finally
                    ' still hides it on every call.
                    Try

                        ' Let the users know that something is happening
                        APSV.ShowDALHourGlass?.Invoke()

                        ' open connection
                        If Not conn.OpenConn(
                    _appDbCredentials.Server,
                    _appDbCredentials.Database,
                    _appDbCredentials.UserName,
                    _appDbCredentials.Password) Then

                            ' Handle Connection Errors
                            Throw New Exception(conn.ConnectionError)

                        Else

                            ' assign command to connection
                            cmd = New SqlClient.SqlCommand() With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = returnCacheItem.QueryTimeout,
                        .CommandText = returnCacheItem.ProcName}


                            ' Add Parameters
                            cmd.Parameters.AddRange(returnCacheItem.SQLParameters.ToArray)

                            ' assign command to dataadapter
                            myData.SelectCommand = cmd

                            ' Turn off notifications
                            dt.BeginLoadData()

                            ' Fill the dataset
                            myData.Fill(dt)

                            ' Turn on notifications
                            dt.EndLoadData()

                            ' Example: with MaxRows 1000 and 1250 rows returned, IsMaxRows is set
                            ' and only the first 1000 rows are kept.
                            If dt.Rows.Count > returnCacheItem.MaxRows = True Then
                                returnCacheItem.IsMaxRows = True
                                ' If MaxRows is 0, Take yields no rows and CopyToDataTable throws.
                                ' The general Catch then records the call as failed.
                                dt = dt.AsEnumerable.Take(returnCacheItem.MaxRows).CopyToDataTable
                            End If

                            ' Assign the data to the CacheItem
                            returnCacheItem.MasterData = dt

                            ' Then Define this item in the Cache collection
                            CacheItemList.Add(returnCacheItem)

                            ' Mark as complete
                            returnCacheItem.Finalise(ErrorMessage, startTicks, Nothing, Nothing, Nothing, False)
                        End If
                        ' Leaving through Exit Try still runs the Finally, which closes and
                        ' disposes the connection and adapter.
                        Exit Try

                    Catch sqlEx As SqlClient.SqlException

                        ' Mark as complete
                        returnCacheItem.Finalise(ErrorMessage, startTicks, Nothing, Nothing, sqlEx, False)
                        Exit Try

                    Catch ex As Exception

                        ' Mark as complete
                        returnCacheItem.Finalise(ErrorMessage, startTicks, Nothing, ex, Nothing, False)
                        Exit Try

                    Finally

                        ' Close the connection
                        If conn IsNot Nothing Then conn.CloseConn()

                        ' Clean Up
                        conn.Dispose()
                        myData.Dispose()

                    End Try

                    ' A failure before CacheItemList.Add leaves nothing cached, so a retry goes to
                    ' the database again.
                    If returnCacheItem.Success = False Then

                        ' Return failed result set cacheItem
                        Return returnCacheItem

                    End If
                End If

                ' Check if we have more than max_rows rows of data
                If returnCacheItem.IsMaxRows = True Then
                    ' This is raised for reused items too. Fresh and reused data both go through
                    ' ApplyLinq below, so the ID filters apply either way.
                    APSV.HandleDALIsMaxRows?.Invoke(returnCacheItem)
                End If

                ' Return seccessful results
                Return returnCacheItem.ApplyLinq(AssetModelID, BadgeClientID, LabelClientID, AssetTypeID, SalesOrderID)

            Finally

                ' Let the users know that something is finished
                APSV.HideDALHourGlass?.Invoke()

            End Try
        End Function
#End Region

    End Class
End Namespace
