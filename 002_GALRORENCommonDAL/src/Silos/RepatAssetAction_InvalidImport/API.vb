' Serves invalid-import rows for one optional repat asset action ID through an in-memory cache
' shared by all calls on the same API instance. Get first drops expired entries, then looks for a
' cached entry with a matching ID, checking those with the latest expiry first. Only when none is
' found does it run the stored procedure, trim the rows to the configured maximum and add the new
' entry to the cache. Hourglass and max-rows callbacks on APSV are raised around this work.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers

Namespace Silos.RepatAssetAction_InvalidImport
	Public Class API
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "RepatAssetAction_InvalidImport"
    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

    Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
		End Sub
    ''' <summary>
    ''' True only when exactly one cached entry carries this ID; zero or duplicate matches both give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Function [Get](Optional RepatAssetActionID As Integer? = Nothing) As CacheItem
      Dim ci As New CacheItem(RepatAssetActionID)
      ci.ProcName = "usp_GetRepatAssetAction_InvalidImport"
      ci.RootName = "RepatAssetAction_InvalidImport"
      ci.RootDisplayName = "RepatAssetAction_InvalidImport"
      Dim errMsg As String = Nothing

      APSV.LastActivityDateTime = System.DateTime.Now

      Try


        ' Passes each entry present at the start through TryTake once and puts back only unexpired
        ' ones, so stale entries leave the cache before the search.
        For i As Integer = 1 To CacheItemList.Count
          Dim item As CacheItem = Nothing
          If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > System.DateTime.Now Then CacheItemList.Add(item)
        Next


        ' Entries flagged IsMaxRows hold truncated data, so they are reused only on a matching ID
        ' and otherwise skipped.
        For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
          If item.IsMaxRows Then
            If GeneralHelpers.ExactMatch(item.RepatAssetActionID, RepatAssetActionID) Then
              ci = item
              GoTo gotCacheItem
            Else
              Continue For
            End If
          End If

          If GeneralHelpers.ExactMatch(item.RepatAssetActionID, RepatAssetActionID) Then
            ci = item
            GoTo gotCacheItem
          End If
        Next

gotCacheItem:
        ' MasterData is set before an entry is cached, so it is still Nothing only for the new
        ' entry built above when no match was found.
        If ci.MasterData Is Nothing Then
          ' The current tick count becomes the ID that CacheExists looks up.
          ci.CacheItemID = System.DateTime.Now.Ticks
          ci.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetRepatAssetAction_InvalidImport)
          ci.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetRepatAssetAction_InvalidImport)
          ci.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetRepatAssetAction_InvalidImport)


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

            ' Example: with MaxRows 500 and 650 returned rows, the first 500 are kept and
            ' IsMaxRows is set.
            If SQLDT.Rows.Count > ci.MaxRows Then
              ci.IsMaxRows = True
              SQLDT = SQLDT.AsEnumerable.Take(ci.MaxRows).CopyToDataTable
            End If

            ci.MasterData = SQLDT
            CacheItemList.Add(ci)

            ci.Finalise(errMsg, SQLStarted)

          Catch ex As SqlException
            ' Finalise receives SqlException and other exceptions in different optional arguments.
            ci.Finalise(errMsg, SQLStarted, , , ex)
          Catch ex As Exception
            ci.Finalise(errMsg, SQLStarted, , ex)
          Finally
            DBConn.CloseConn()
            DBConn.Dispose()
            SQLDA.Dispose()
          End Try

          ' A failed fetch is returned at once, skipping the max-rows callback.
          If Not ci.Success Then Return ci
        End If

        If ci.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(ci)

        Return ci
      Finally
        ' Runs on every exit, including cache hits where the hourglass was never shown.
        APSV.HideDALHourGlass?.Invoke()
      End Try
		End Function

	End Class

End Namespace
