' Loads the manufacturer list (unknown entries included) by running the parameterless stored
' procedure usp_GetManufacturer_InclUnknown, and caches the table in memory. API.Get drops expired
' entries, then reuses the entry with the latest expiry if any is left. Otherwise it opens a
' connection, fills a DataTable (cut to MaxRows when larger), caches it and finalises it. Unlike
' filtered silos, the cached CacheItem instance itself is returned, so every caller within the
' expiry window shares the same object and MasterData.
Imports Microsoft.Data

Namespace Silos.Manufacturer_InclUnknown

    Public Class API

        Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

        ''' <summary>
        ''' Shared by all Get calls on this instance; filled only after a successful load and pruned
        ''' only inside Get.
        ''' </summary>
        Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Manufacturer_InclUnknown"

        ''' <summary>
        ''' True only when exactly one cached item carries this id; zero or duplicate matches give
        ''' False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
            Me._appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Takes no arguments, because the whole result set is cached and any live entry can answer
        ''' any call.
        ''' </summary>
        Public Function [Get]() As CacheItem

            Dim result As CacheItem = New CacheItem

            'because everything is cached, no parameters to be defined and appended.
            result.ProcName = "usp_GetManufacturer_InclUnknown"
            result.RootName = "Manufacturer_InclUnknown"
            result.RootDisplayName = "Manufacturer_InclUnknown"

            Dim ContextInfo As String = Nothing

            GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

            Try

                ' Each item is taken once and re-added only if it has not expired; with the queue
                ' ordering BlockingCollection uses by default, the single pass over the starting
                ' count visits each item once.
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
                Next

                ' Takes the first item in descending expiry order, which is the freshest; an empty
                ' cache leaves the new empty item, whose MasterData is Nothing.
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    result = item
                    Exit For
                Next

                If result.MasterData Is Nothing Then

                    ' Fresh load: the tick count becomes the key CacheExists looks for, and the
                    ' timeout, expiry and row limit come from the data layer for this procedure.
                    result.CacheItemID = DateTime.Now.Ticks
                    result.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetManufacturer_InclUnknown)
                    result.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetManufacturer_InclUnknown)
                    result.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetManufacturer_InclUnknown)

                    Dim connection As New DAL.Framework.Connection
                    Dim sqlCommand As SqlClient.SqlCommand
                    Dim sqlDataAdapter As New SqlClient.SqlDataAdapter
                    Dim dataTable As New DataTable

                    ' Holds DateTime ticks, which Finalise receives as the start time.
                    Dim StartMillisecs As Long = DateTime.Now.Ticks

                    ' SQLParameters returns a new empty list on each read, so no parameters reach
                    ' the command.
                    result.Parameters = result.SQLParameters

                    Try

                        GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke

                        ' A failed open is turned into an Exception holding ConnectionError and
                        ' lands in the general Catch.
                        If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)

                        sqlCommand = New SqlClient.SqlCommand With {
                            .Connection = connection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = result.QueryTimeout,
                            .CommandText = result.ProcName
                        }

                        sqlCommand.Parameters.AddRange(result.SQLParameters.ToArray)

                        sqlDataAdapter.SelectCommand = sqlCommand

                        dataTable.BeginLoadData()
                        sqlDataAdapter.Fill(dataTable)
                        dataTable.EndLoadData()

                        Dim countRows As Integer = dataTable.Rows.Count

                        ' Example: with MaxRows 1000 and 1200 rows back, 1000 rows are kept and
                        ' IsMaxRows is set. A MaxRows of 0 makes Take empty, and CopyToDataTable
                        ' then throws.
                        If countRows > result.MaxRows Then
                            result.IsMaxRows = True
                            dataTable = dataTable.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                        End If

                        result.MasterData = dataTable

                        ' Caching happens before Finalise and only after a successful fill;
                        ' exceptions skip it.
                        CacheItemList.Add(result)

                        result.Finalise(ContextInfo, StartMillisecs, , , , False)

                    Catch ex As SqlClient.SqlException
                        result.Finalise(ContextInfo, StartMillisecs, , , ex, False)
                    Catch ex As Exception
                        result.Finalise(ContextInfo, StartMillisecs, , ex, , False)
                    Finally
                        ' Runs whether the fill worked or not, so the connection and adapter are
                        ' released on both paths.
                        connection?.CloseConn()
                        connection.Dispose()
                        sqlDataAdapter.Dispose()

                    End Try

                    ' A failed load is returned without calling the max-rows handler.
                    If Not result.Success Then Return result

                End If

                If result.IsMaxRows Then GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(result)

                ' Returns the cached object directly, so changes a caller makes to it show up for
                ' later callers until it expires.
                Return result

            Finally

                ' Runs on every exit path, cached or fresh.
                GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke

            End Try

        End Function

    End Class

    Public Class CacheExpiry
    End Class

    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Return New List(Of SqlClient.SqlParameter)
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim list As New List(Of SqlClient.SqlParameter)
                list.AddRange(SQLParameters)
                Return list
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Column names of the procedure's result set.
    ''' </summary>
    Public Module Fields
        Public MANUFACTURERID As String = "MANUFACTURERID"
        Public MANUFACTURERNAME As String = "MANUFACTURERNAME"
    End Module

End Namespace
