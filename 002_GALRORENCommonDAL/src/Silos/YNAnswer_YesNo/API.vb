' Serves YNAnswer_YesNo rows through an in-memory cache held by each API instance. Get drops
' expired entries and reuses the newest entry that can answer the request. Otherwise it runs
' usp_GetYNAnswer_YesNo, caches the resulting table and returns a copy filtered by YNAnswerID
' through ApplyLinq. The DAL hourglass callbacks wrap the database call.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Silos.YNAnswer_YesNo

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' BlockingCollection serves as a thread-safe bag; expiry pruning works by taking items out and
    ''' re-adding the live ones.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "YNAnswer_YesNo"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True only when exactly one cached entry carries this ID, which relies on the tick-based
        ' IDs assigned on each fetch.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Get YNAnswer_YesNo data from the cache
    ''' </summary>
    Public Function [Get](Optional YNAnswerID? As Integer = Nothing, Optional WebUID? As Integer = Nothing) As CacheItem

      Dim CacheItem As New CacheItem(YNAnswerID)
      CacheItem.ProcName = "usp_GetYNAnswer_YesNo"
      CacheItem.RootName = "YNAnswer_YesNo"
      CacheItem.RootDisplayName = "YNAnswer_YesNo"
      Dim CompositeUserName As String = Nothing
      APSV.LastActivityDateTime = Date.Now

      Try

        ' Validation logic for web parameters
        If APSV.IsWeb AndAlso Not WebUID.HasValue Then
          CacheItem.Finalise(, , , , , True)
          Return CacheItem
        End If

        ' Get composite user name for caching purposes
        If WebUID.HasValue Then
          Dim webUser As Framework.CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not webUser.Success Then
            CacheItem.Finalise(CompositeUserName,, webUser.ExtendedErrorMessage)
            Return CacheItem
          End If
          ' The composite user name is passed to every Finalise call below.
          CompositeUserName = webUser.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If

        ' Remove expired data
        For i As Integer = 1 To CacheItemList.Count
          Dim item As CacheItem = Nothing
          If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
        Next

        ' Find the most recent data
        For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
          ' A truncated entry may lack rows for other IDs, so it is reused only for the same ID. A
          ' complete entry fetched with no ID holds every row and can serve any ID through
          ' filtering.
          If item.IsMaxRows Then
            If GeneralHelpers.ExactMatch(item.YNAnswerID, YNAnswerID) Then
              CacheItem = item
              Exit For
            End If
          Else
            If Not item.YNAnswerID.HasValue OrElse GeneralHelpers.ExactMatch(item.YNAnswerID, YNAnswerID) Then
              CacheItem = item
              Exit For
            End If
          End If
        Next

        'Get data, if we couldn't find it
        If CacheItem.MasterData Is Nothing Then

          CacheItem.CacheItemID = Date.Now.Ticks
          CacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetYNAnswer_YesNo)
          CacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetYNAnswer_YesNo)
          CacheItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetYNAnswer_YesNo)

          Dim connection As New Connection
          Dim sqlCmd As SqlCommand
          Dim sqlDataA As New SqlDataAdapter
          Dim dt As New DataTable
          Dim startTicks As Long = Date.Now.Ticks

          CacheItem.Parameters = CacheItem.SQLParameters

          Try
            APSV.ShowDALHourGlass?.Invoke()
            If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)
            sqlCmd = New SqlCommand With {
                          .Connection = connection.Conn,
                          .CommandType = CommandType.StoredProcedure,
                          .CommandTimeout = CacheItem.QueryTimeout,
                          .CommandText = CacheItem.ProcName
                          }
            sqlCmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)
            sqlDataA.SelectCommand = sqlCmd
            dt.BeginLoadData()
            sqlDataA.Fill(dt)
            dt.EndLoadData()

            Dim actualRows As Integer = dt.Rows.Count
            ' For example, with MaxRows 500 and 620 rows returned, the first 500 are kept and
            ' IsMaxRows marks the entry as truncated.
            If actualRows > CacheItem.MaxRows Then
              CacheItem.IsMaxRows = True
              dt = dt.AsEnumerable.Take(CacheItem.MaxRows).CopyToDataTable
            End If

            CacheItem.MasterData = dt
            ' Only successful fetches are cached; the Catch blocks finalise with the error
            ' instead.
            CacheItemList.Add(CacheItem)

            CacheItem.Finalise(CompositeUserName, startTicks)

          Catch sqlEx As SqlException

            CacheItem.Finalise(CompositeUserName, startTicks,,, sqlEx)

          Catch ex As Exception

            CacheItem.Finalise(CompositeUserName, startTicks, , ex)

          Finally
            If connection IsNot Nothing Then connection.CloseConn()
            connection.Dispose()
            sqlDataA.Dispose()
          End Try

          If Not CacheItem.Success Then Return CacheItem

        End If

        If CacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(CacheItem)

        ' Apply linq filtering to retrieve the data we want out of cache
        Return CacheItem.ApplyLinq(YNAnswerID)

      Finally
        ' The hide callback runs on every exit, including the early returns before the hourglass
        ' was shown.
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
