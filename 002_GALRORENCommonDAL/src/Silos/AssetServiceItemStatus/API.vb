' Reads the asset service item status list through usp_GetAssetServiceItemStatus, which takes no
' arguments, and caches the result per API instance. Get removes expired entries and returns the
' live entry with the latest expiry if there is one. Otherwise it fetches from the database, trims
' the table to the configured row limit and caches it. Fields holds the result's column names as
' string constants.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.AssetServiceItemStatus
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "AssetServiceItemStatus"

        ''' <summary>
        ''' True only when exactly one cached entry has this CacheItemID, the tick count that Get
        ''' stamps on an item it fetches.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get]() As CacheItem
            Dim errorMessage As String
            Dim CurrentProcedure As CacheItem
            CurrentProcedure = New CacheItem With {.ProcName = "usp_GetAssetServiceItemStatus", .RootName = "AssetServiceItemStatus", .RootDisplayName = "AssetServiceItemStatus"}
            errorMessage = Nothing
            APSV.LastActivityDateTime = DateTime.Now
            Try
                '*** Expire old DB results***
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    ' Takes each entry present at the start once and re-adds it only if its
                    ' ExpiryDateTime is still ahead. An expired entry drops out of the list, and a
                    ' failed take adds nothing.
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
                Next

                '*** Retrieve valid cache item ***
                For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    ' With no key to match, any live entry serves: given entries expiring in 5 and
                    ' in 20 minutes, the 20-minute one is returned.
                    CurrentProcedure = item
                    Exit For
                Next
                '*** If not in the cache then go get it! ***
                If CurrentProcedure.MasterData Is Nothing Then
                    '*** If we get to here then get from database here! ***
                    CurrentProcedure.CacheItemID = DateTime.Now.Ticks
                    CurrentProcedure.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetAssetServiceItemStatus)
                    CurrentProcedure.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetAssetServiceItemStatus)
                    CurrentProcedure.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetAssetServiceItemStatus)
                    Dim connection As New Framework.Connection
                    Dim command As SqlCommand
                    Dim tempAdapter As New SqlDataAdapter()
                    Dim masterData As New DataTable
                    Dim startTime = DateTime.Now.Ticks

                    ' The list is empty because the procedure takes no parameters, so AddRange
                    ' below adds nothing.
                    CurrentProcedure.Parameters = CurrentProcedure.SQLParameters
                    Try
                        APSV.ShowDALHourGlass?.Invoke()
                        Dim isOpen = connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                        If Not isOpen Then Throw New Exception(connection.ConnectionError)
                        command = New SqlCommand With {.Connection = connection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = CurrentProcedure.QueryTimeout, .CommandText = CurrentProcedure.ProcName}

                        command.Parameters.AddRange(CurrentProcedure.SQLParameters.ToArray())
                        tempAdapter.SelectCommand = command
                        masterData.BeginLoadData()
                        tempAdapter.Fill(masterData)

                        masterData.EndLoadData()
                        Dim recCount = masterData.Rows.Count
                        ' Example: with MaxRows 100 and 130 rows returned, IsMaxRows is set and
                        ' the first 100 rows are kept.
                        If recCount > CurrentProcedure.MaxRows Then
                            CurrentProcedure.IsMaxRows = True
                            masterData = masterData.AsEnumerable().Take(CurrentProcedure.MaxRows).CopyToDataTable
                        End If

                        CurrentProcedure.MasterData = masterData
                        ' Cached only after a successful fill; any exception skips this step, and
                        ' the next call queries again.
                        CacheItemList.Add(CurrentProcedure)
                        CurrentProcedure.Finalise(errorMessage, startTime,,,, False)
                    Catch ex As SqlException
                        CurrentProcedure.Finalise(errorMessage, startTime,,, ex, False)
                    Catch ex As Exception
                        CurrentProcedure.Finalise(errorMessage, startTime,, ex,, False)
                    Finally
                        If connection IsNot Nothing Then connection.CloseConn()
                        connection.Dispose()
                        tempAdapter.Dispose()
                    End Try
                    If Not CurrentProcedure.Success Then
                        Return CurrentProcedure
                    End If
                End If
                ' Truncated cache hits also raise the max-rows callback.
                If CurrentProcedure.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(CurrentProcedure)
                End If
                Return CurrentProcedure
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

    Public Class CacheExpiry
    End Class

    Public Module Fields
        ''' <summary>
        ''' Column names as strings, for reading values out of MasterData rows.
        ''' </summary>
        Public ASSETSERVICEITEMSTATUSID As String = "ASSETSERVICEITEMSTATUSID"
        Public ASSETSERVICEITEMSTATUSNAME As String = "ASSETSERVICEITEMSTATUSNAME"

    End Module

End Namespace
