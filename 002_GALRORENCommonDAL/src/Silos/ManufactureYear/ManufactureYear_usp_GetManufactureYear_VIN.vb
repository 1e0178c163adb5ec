' Loads manufacture-year rows by running the stored procedure usp_GetManufactureYear with one bit
' parameter, and caches each loaded table in memory for later calls. API.Get first drops expired
' cache entries, then looks for a cached item that can answer the requested IsNotUnknown flag.
' Only when none fits does it open a connection, fill a DataTable (cut to MaxRows if needed) and
' add the new item to the cache. Every successful path ends in CacheItem.ApplyLinq, which returns
' a filtered copy, so the item held in the cache is never handed to the caller.
Imports Microsoft.Data

Namespace Silos.ManufactureYear

    Public Class API

        Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

        ''' <summary>
        ''' Cache shared by all Get calls on this API instance; entries go in only after a
        ''' successful fill and leave only when the purge loop finds them expired.
        ''' </summary>
        Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ManufactureYear"

        ''' <summary>
        ''' True only when exactly one cached item has this CacheItemID, so an id present zero times
        ''' or twice gives False.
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
        ''' IsNotUnknown is sent to the procedure and also used by ApplyLinq to filter rows locally;
        ''' the default False asks for every row.
        ''' </summary>
        Public Function [Get](Optional ByVal IsNotUnknown As Boolean = False) As CacheItem

            Dim result As CacheItem = New CacheItem(IsNotUnknown)

            'because everything is cached, no parameters to be defined and appended.
            result.ProcName = "usp_GetManufactureYear"
            result.RootName = "ManufactureYear"
            result.RootDisplayName = "ManufactureYear"

            ' Stays Nothing here and is passed as-is to every Finalise call.
            Dim ContextInfo As String = Nothing

            GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

            Try

                ' Takes each item out once and puts back only the unexpired ones. The count is
                ' read once at the start, and the default queue ordering of BlockingCollection
                ' means each item is examined once.
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
                Next

                ' Latest expiry first, so the freshest usable entry wins. A truncated item is
                ' reused only when its flag and the request pass ExactMatch, because rows past
                ' MaxRows are missing and a local filter cannot make up for them.
                For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    If item.IsMaxRows Then
                        If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.IsNotUnknown, IsNotUnknown) Then
                            result = item
                            Exit For
                        End If
                    Else
                        ' An untruncated item loaded with False holds all rows and can serve
                        ' either request, since ApplyLinq filters it afterwards; an item loaded
                        ' with True serves only True requests.
                        If Not item.IsNotUnknown OrElse item.IsNotUnknown = IsNotUnknown Then
                            result = item
                            Exit For
                        End If
                    End If
                Next

                ' MasterData is still Nothing only when no cached item was chosen, so this block
                ' is the database path.
                If result.MasterData Is Nothing Then

                    ' The tick count doubles as a cache key for CacheExists.
                    result.CacheItemID = DateTime.Now.Ticks
                    result.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetManufactureYear)
                    result.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetManufactureYear)
                    result.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetManufactureYear)

                    Dim connection As New DAL.Framework.Connection
                    Dim sqlCommand As SqlClient.SqlCommand
                    Dim sqlDataAdapter As New SqlClient.SqlDataAdapter
                    Dim dataTable As New DataTable

                    ' Holds DateTime ticks, not milliseconds, and is handed to Finalise.
                    Dim StartMillisecs As Long = DateTime.Now.Ticks

                    ' SQLParameters builds a new list on each read, so Parameters and the command
                    ' below get separate SqlParameter objects. This matters because a SqlParameter
                    ' can sit in only one SqlParameterCollection.
                    result.Parameters = result.SQLParameters

                    Try

                        GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke

                        ' A failed open becomes an ordinary Exception carrying ConnectionError,
                        ' which the general Catch passes to Finalise.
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

                        ' Example: with MaxRows 500 and 620 rows returned, the first 500 are kept
                        ' and IsMaxRows is set. If MaxRows is 0, Take yields nothing and
                        ' CopyToDataTable throws on the empty sequence, which the general Catch
                        ' records.
                        If countRows > result.MaxRows Then
                            result.IsMaxRows = True
                            dataTable = dataTable.AsEnumerable.Take(result.MaxRows).CopyToDataTable
                        End If

                        result.MasterData = dataTable

                        ' Only reached after a successful fill, so failed loads never enter the
                        ' cache.
                        CacheItemList.Add(result)

                        result.Finalise(ContextInfo, StartMillisecs, , , , False)

                    Catch ex As SqlClient.SqlException
                        result.Finalise(ContextInfo, StartMillisecs, , , ex, False)
                    Catch ex As Exception
                        result.Finalise(ContextInfo, StartMillisecs, , ex, , False)
                    Finally
                        connection?.CloseConn()
                        connection.Dispose()
                        sqlDataAdapter.Dispose()

                    End Try

                    ' A failed item is returned as-is, skipping the max-rows handler and
                    ' ApplyLinq.
                    If Not result.Success Then Return result

                End If

                ' Also fires for a truncated item taken from the cache, not only for a fresh load.
                If result.IsMaxRows Then GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(result)

                ' The caller gets a new CacheItem, so filtering never changes the cached
                ' MasterData.
                Return result.ApplyLinq(IsNotUnknown)

            Finally

                ' Runs on every exit, including the early return, even when ShowDALHourGlass was
                ' never invoked because the data came from the cache.
                GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke

            End Try

        End Function

    End Class

    Public Class CacheExpiry
    End Class

    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        Public Property IsNotUnknown As Boolean

        ''' <summary>
        ''' Built fresh on each read and always holds exactly the one IsNotUnknown bit parameter.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim result As New List(Of SqlClient.SqlParameter) From {
                    DAL.Helpers.ParameterHelper.CreateParameter("IsNotUnknown", SqlDbType.Bit, ParameterDirection.Input, IsNotUnknown)
                }
                Return result
            End Get
        End Property

        ''' <summary>
        ''' Holds the same single parameter, so the filtering branch of ApplyLinq is always taken.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim list As New List(Of SqlClient.SqlParameter)
                list.AddRange(SQLParameters)
                Return list
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ByVal IsNotUnknown As Boolean)
            Me.IsNotUnknown = IsNotUnknown
        End Sub

        ''' <summary>
        ''' The initializer overrides the constructor value, so the copy carries the requested flag
        ''' rather than the one the cached data was loaded with.
        ''' </summary>
        Public Function ApplyLinq(ByVal IsNotUnknown As Boolean) As CacheItem
            Dim result As New CacheItem(Me.IsNotUnknown) With {
                .IsNotUnknown = IsNotUnknown,
                .CacheItemID = CacheItemID,
                .CacheExpiryMins = CacheExpiryMins,
                .ExpiryDateTime = ExpiryDateTime,
                .ProcName = ProcName,
                .RootName = RootName,
                .RootDisplayName = RootDisplayName,
                .IsMaxRows = IsMaxRows
            }

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim query As IEnumerable(Of DataRow)
                Try
                    ' With False, every row is kept; with True, only rows whose ISNOTUNKNOWN
                    ' column is True. Field(Of Boolean) throws on a DBNull value, and that error
                    ' is wrapped below.
                    query = (From row In MasterData.AsEnumerable
                            Where result.IsNotUnknown = False OrElse (result.IsNotUnknown AndAlso row.Field(Of Boolean)(Fields.ISNOTUNKNOWN))
                            Select row).ToList()
                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for ManufactureYear", ex)
                End Try
                If query IsNot Nothing AndAlso query.Count > 0 Then
                    result.MasterData = query.CopyToDataTable
                Else
                    ' CopyToDataTable throws on an empty sequence, so an empty match returns a
                    ' structure-only clone with zero rows.
                    result.MasterData = MasterData.Clone
                End If
            Else
                result.MasterData = MasterData.Copy
            End If

            Return result
        End Function

    End Class

    ''' <summary>
    ''' Column names of the procedure's result set; ISNOTUNKNOWN is the column ApplyLinq filters on.
    ''' </summary>
    Public Module Fields
        Public MANUFACTUREYEAR As String = "MANUFACTUREYEAR"
        Public MANUFACTUREYEARTEXT As String = "MANUFACTUREYEARTEXT"
        Public ISNOTUNKNOWN As String = "ISNOTUNKNOWN"
    End Module

End Namespace
