Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework

Namespace Silos.ImportStatus
    ''' <summary>
    ''' Stores the cachable data object locally and returns data objects from the central cache
    ''' </summary>
    ''' <remarks>
    ''' API objects should never be passed to the client outside any locking instructions in the API code
    ''' </remarks>
    Public Class API

        ' Store the database credentials
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ' List of data caches. A unique cache is created for each parameter combination 
        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

        ' Name of the cache
        Friend Property CacheName As String = "ImportStatus"

        ' Checks if the cache exists
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this ID. No match and duplicates both
                ' give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            ' Store the database credentials locally
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns the newest unexpired cached item, or fetches, caps and caches a new one. A
        ''' failed fetch comes back as an item with Success False instead of an exception.
        ''' </summary>
        Public Function [Get]() As CacheItem

            ' Create a cache item class instance to store the data in
            Dim cacheItem As CacheItem = New CacheItem() With {
                .ProcName = "usp_GetImportStatus",
                .RootName = "ImportStatus",
                .RootDisplayName = "ImportStatus"
            }

            Dim hourGlass As String = Nothing

            ' Track when some activity has been performed
            APSV.LastActivityDateTime = Date.Now

            ' The Finally below hides the hourglass on every exit, including cache hits that never
            ' showed it, so the host's hide handler must accept an unmatched call.
            Try

                ' Clear expired caches
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                ' Find the most recent cached collection
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    ' The first item in this order has the latest expiry. The procedure takes no
                    ' parameters, so any unexpired item can serve the call.
                    cacheItem = item
                    Exit For
                Next

                ' Check if the data cache for the parameters has been created
                If cacheItem.MasterData Is Nothing Then

                    ' Store the parameters for the listing
                    cacheItem.CacheItemID = Date.Now.Ticks
                    ' All three limits use the same key, so changing it moves timeout, expiry and
                    ' row limit together.
                    cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetImportStatus)
                    cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetImportStatus)
                    cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetImportStatus)

                    ' Create a new connection
                    Dim dbConn As New Connection
                    Dim sqlCmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startedAt As Long = Date.Now.Ticks

                    ' Point to the parameter list
                    cacheItem.Parameters = cacheItem.SQLParameters()

                    ' Errors are not rethrown. Finalise records them and the caller must check
                    ' Success.
                    Try

                        ' Show the execution progess
                        APSV.ShowDALHourGlass?.Invoke()

                        ' Open a connection to the database
                        If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            ' OpenConn reports failure by its return value, so it is turned into
                            ' an exception to reach the catch that records it.
                            Throw New Exception(dbConn.ConnectionError)
                        End If

                        ' Create the command
                        sqlCmd = New SqlCommand With {
                            .Connection = dbConn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheItem.QueryTimeout,
                            .CommandText = cacheItem.ProcName
                        }

                        ' Add the parameters
                        sqlCmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

                        ' Set the sql adapter properties
                        da.SelectCommand = sqlCmd

                        ' Load the data table
                        dt.BeginLoadData()
                        da.Fill(dt)
                        ' EndLoadData turns constraints back on and can throw, which the general
                        ' catch records.
                        dt.EndLoadData()

                        ' Limit the number of rows returned if required
                        If dt.Rows.Count > cacheItem.MaxRows Then
                            ' A MaxRows without a value makes the comparison above Nothing, so no
                            ' rows are cut. For example, 1,200 rows with MaxRows 1,000 keeps the
                            ' first 1,000 and sets IsMaxRows.
                            cacheItem.IsMaxRows = True
                            ' A MaxRows of zero leaves an empty sequence, which CopyToDataTable
                            ' rejects by throwing, so the call ends in the general catch.
                            dt = dt.AsEnumerable().Take(cacheItem.MaxRows.Value).CopyToDataTable()
                        End If

                        ' Store the result in the output
                        cacheItem.MasterData = dt

                        ' Store the item in the cache
                        CacheItemList.Add(cacheItem)

                        ' Call the finalise method to log the activity.
                        cacheItem.Finalise(hourGlass, startedAt, Nothing, Nothing, Nothing, False)

                    Catch sqlex As SqlException
                        cacheItem.Finalise(hourGlass, startedAt, Nothing, Nothing, sqlex, False)

                    Catch ex As Exception
                        cacheItem.Finalise(hourGlass, startedAt, Nothing, ex, Nothing, False)

                    Finally
                        If dbConn IsNot Nothing Then
                            dbConn.CloseConn()
                        End If
                        dbConn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed fetch was never added to CacheItemList, so the next call tries the
                    ' database again. Returning here also skips the max-rows notice.
                    If cacheItem.Success = False Then
                        Return cacheItem
                    End If

                End If

                ' Serve the data
                If cacheItem.IsMaxRows Then
                    ' IsMaxRows stays set on the cached item, so the host is told again on every
                    ' cache hit, not only right after the fetch.
                    APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
                End If

                Return cacheItem

            Finally

                ' Hide the execution progess
                APSV.HideDALHourGlass?.Invoke()

            End Try


        End Function

    End Class

    Public Class CacheExpiry

    End Class

    Public Class CacheItem
        Inherits Framework.CacheItem

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' Each read returns a new empty list, so adding to the returned list never reaches
                ' the command.
                Dim _SQLParameters As New List(Of SqlParameter)
                Return _SQLParameters
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                ' This is a separate copy, so changes to it never reach SQLParameters.
                Dim _LinqParameters = New List(Of SqlParameter)
                _LinqParameters.AddRange(SQLParameters)
                Return _LinqParameters
            End Get
        End Property

    End Class

End Namespace
