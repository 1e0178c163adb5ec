' Serves the repat asset action list, filtered by optional owner client, added date and import
' status, through an in-memory cache shared by calls on the same API instance. Get drops expired
' entries, searches the rest for a reusable one, and otherwise runs the stored procedure, trims to
' the maximum row count and caches the result. Whichever entry is used, ApplyLinq narrows its rows
' to the requested owner and status in memory, so one broad cached entry can answer many narrower
' requests.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers

Namespace Silos.RepatAssetAction_List
	Public Class API
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "RepatAssetAction_List"
    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

    Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
		End Sub

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True only when exactly one cached entry has this ID; duplicates give False.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Function [Get](Optional OwnerClientID As Integer? = Nothing, Optional AddedDate As Date? = Nothing, Optional ImportStatusID As Integer? = Nothing) As CacheItem
      Dim ci As New CacheItem(OwnerClientID, AddedDate, ImportStatusID)
      ci.ProcName = "usp_GetRepatAssetAction_List"
      ci.RootName = "RepatAssetAction_List"
      ci.RootDisplayName = "RepatAssetAction_List"
      Dim errMsg As String = Nothing

      APSV.LastActivityDateTime = System.DateTime.Now

      Try


        ' Removes expired entries by taking each once and re-adding only those not yet expired.
        For i As Integer = 1 To CacheItemList.Count
          Dim item As CacheItem = Nothing
          If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > System.DateTime.Now Then CacheItemList.Add(item)
        Next


        For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
          ' Truncated entries may lack rows the request needs, so they are reused only when all
          ' three filters match exactly.
          If item.IsMaxRows Then
            If GeneralHelpers.ExactMatch(item.OwnerClientID, OwnerClientID) AndAlso GeneralHelpers.ExactMatch(item.AddedDate, AddedDate) AndAlso GeneralHelpers.ExactMatch(item.ImportStatusID, ImportStatusID) Then
              ci = item
              GoTo gotCacheItem
            Else
              Continue For
            End If
          End If

          ' An entry cached with no owner or no status holds rows for every value, so it can serve
          ' any requested owner or status, while the added date must always match. Example: an
          ' entry cached with owner and status Nothing serves a request for owner 5 and status 2,
          ' and ApplyLinq later keeps only those rows.
          If item.OwnerClientID Is Nothing OrElse GeneralHelpers.ExactMatch(item.OwnerClientID, OwnerClientID) Then
            If GeneralHelpers.ExactMatch(item.AddedDate, AddedDate) Then
              If item.ImportStatusID Is Nothing OrElse GeneralHelpers.ExactMatch(item.ImportStatusID, ImportStatusID) Then
                ci = item
                GoTo gotCacheItem
              End If
            End If
          End If
        Next

gotCacheItem:
        ' Still Nothing only for the new entry when no cached one was reusable.
        If ci.MasterData Is Nothing Then
          ci.CacheItemID = System.DateTime.Now.Ticks
          ci.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetRepatAssetAction_List)
          ci.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetRepatAssetAction_List)
          ci.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetRepatAssetAction_List)


          Dim DBConn As New GALROREN.Common.DAL.Framework.Connection
          Dim SQLComm As SqlCommand
          Dim SQLDA As New SqlDataAdapter
          Dim SQLDT As New DataTable
          Dim SQLStarted As Long = DateTime.Now.Ticks
          ci.Parameters = ci.SQLParameters

          Try
            APSV.ShowDALHourGlass?.Invoke()

            If Not DBConn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then Throw New Exception(DBConn.ConnectionError)
            SQLComm = New SqlCommand With {
              .Connection = DBConn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = ci.QueryTimeout,
              .CommandText = ci.ProcName
            }
            SQLComm.Parameters.AddRange(ci.SQLParameters.ToArray)
            SQLDA.SelectCommand = SQLComm
            SQLDT.BeginLoadData()
            SQLDA.Fill(SQLDT)
            SQLDT.EndLoadData()

            ' Example: MaxRows 1000 and 1200 returned rows keeps the first 1000 and flags
            ' IsMaxRows.
            If SQLDT.Rows.Count > ci.MaxRows Then
              ci.IsMaxRows = True
              SQLDT = SQLDT.AsEnumerable.Take(ci.MaxRows).CopyToDataTable
            End If

            ci.MasterData = SQLDT
            CacheItemList.Add(ci)

            ci.Finalise(errMsg, SQLStarted)

          Catch ex As SqlException
            ci.Finalise(errMsg, SQLStarted, , , ex)
          Catch ex As Exception
            ci.Finalise(errMsg, SQLStarted, , ex)
          Finally
            DBConn.CloseConn()
            DBConn.Dispose()
            SQLDA.Dispose()
          End Try

          ' Failures return the unfiltered entry without calling ApplyLinq or the max-rows
          ' callback.
          If Not ci.Success Then Return ci
        End If

        If ci.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(ci)

        ' Returns a new filtered item, so the cached entry and its full table stay unchanged for
        ' later requests.
        Return ci.ApplyLinq(OwnerClientID, ImportStatusID)
      Finally
        ' Runs on every exit, even cache hits that never showed the hourglass.
        APSV.HideDALHourGlass?.Invoke()
      End Try
		End Function

	End Class

End Namespace
