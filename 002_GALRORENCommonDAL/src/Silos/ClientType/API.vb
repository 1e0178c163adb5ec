Imports System.Linq
Imports GALROREN.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient


Namespace Silos.ClientType
''' <summary>
''' The ClientType Data API.  All data interaction operations are performed via this object.
''' </summary>
Public Class API


    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
    ''' <summary>
    ''' The backing in memory list of all cached entities is hosted and accessed here.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "ClientType"

    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this id, so two items sharing an id both
            ' count as absent.
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    'Constructors
    ''' <summary>
    ''' Class constructor storing the credentials used to connect to the application SQL server database
    ''' </summary>
    ''' <param name="appDbCredentials">An AppDBCredentials object providing the necessary information to connect to a specific application database.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub


    ''' <summary>
    ''' ClientType takes no parameters, so any cached item can serve the request. Expired items are
    ''' handled before the lookup.
    ''' </summary>
    Public Function [Get]() As CacheItem

        Dim Result As New CacheItem With {
            .ProcName = "usp_GetClientType",
            .RootName = "ClientType",
            .RootDisplayName = "ClientType"
        }

        Dim ErrorMsg As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try

            For i As Integer = 1 To CacheItemList.Count
                Dim _cacheItem As CacheItem = Nothing
                If CacheItemList.TryTake(_cacheItem) AndAlso _cacheItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(_cacheItem)
            Next

#Disable Warning BC42016 ' Implicit conversion from 'DateTime' to 'Long'.
            ' Newest expiry first, and the loop stops at the first item, so at most one cached
            ' item is reused.
            For Each _cacheItem In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                Result = _cacheItem
                Exit For
            Next

            ' Result starts without MasterData, so MasterData being Nothing here means no cached
            ' item was found.
            If Result.MasterData Is Nothing Then

                'No prior cached data so retrieve it

                Result.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry and row cap are read from config only when fetching, so a reused
                ' item keeps the values from when it was loaded.
                Result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientType)
                Result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientType)
                Result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientType)

                Dim oConn As New DAL.Framework.Connection
                Dim oCmd As SqlClient.SqlCommand
                Dim oDA As New SqlClient.SqlDataAdapter
                Dim oDT As New DataTable

                'The command start time
                Dim dtCmdStart As Long = Date.Now.Ticks

                Result.Parameters = Result.SQLParameters
                Try
                    ' Shown only when fetching. The outer Finally hides it on every path,
                    ' including cache hits.
                    APSV.ShowDALHourGlass?.Invoke()
                    ' A failed open becomes an exception carrying ConnectionError, so it reaches
                    ' the generic catch and Finalise.
                    If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(oConn.ConnectionError)
                    End If

                    oCmd = New SqlClient.SqlCommand With {
                            .Connection = oConn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = Result.QueryTimeout,
                            .CommandText = Result.ProcName
                        }
                    oCmd.Parameters.AddRange(Result.SQLParameters.ToArray)


                    oDA.SelectCommand = oCmd
                    oDT.BeginLoadData()
                    oDA.Fill(oDT)
                    oDT.EndLoadData()

                    'Check that maxrows has not been exceeded
                    Dim iRows As Integer = oDT.Rows.Count
                    ' For example, with MaxRows 500 and 650 rows returned, IsMaxRows is set and
                    ' the first 500 rows are kept. If MaxRows is 0 and any rows return,
                    ' CopyToDataTable gets no rows and throws into the generic catch.
                    If iRows > Result.MaxRows Then
                        Result.IsMaxRows = True
                        oDT = oDT.AsEnumerable.Take(Result.MaxRows).CopyToDataTable
                    End If
                    Result.MasterData = oDT

                    ' Only a successful fill reaches here, so failed fetches are never cached.
                    CacheItemList.Add(Result)

                    Result.Finalise(ErrorMsg, dtCmdStart)

                Catch sqlex As SqlClient.SqlException
                    Result.Finalise(ErrorMsg, dtCmdStart, sqlException:=sqlex)
                Catch ex As Exception
                    'Note that was an error getting the data
                    Result.Finalise(ErrorMsg, dtCmdStart, exception:=ex)
                Finally
                    If oConn IsNot Nothing Then
                        oConn.CloseConn()
                    End If
                    oConn.Dispose()
                    oDA.Dispose()
                End Try
                ' On failure, the max rows handler is skipped, but the hourglass is still hidden
                ' by the outer Finally.
                If Not Result.Success Then
                    Return Result
                End If
            End If
            ' This also runs for cache hits, so the handler fires each time a truncated item is
            ' served.
            If Result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(Result)

        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

        Return Result

    End Function


End Class
End Namespace
