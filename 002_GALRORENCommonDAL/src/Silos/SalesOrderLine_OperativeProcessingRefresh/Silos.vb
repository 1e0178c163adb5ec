' Two classes wrap stored procedures for sales-order-line data, and each opens its own connection
' from the credentials given to its constructor. The processing class runs a procedure with no
' parameters and collects the server's information messages into its result. It then triggers
' cache expiry. The list class prunes expired entries from an in-memory cache and reuses a cached
' result whose filters match or are broader than the request, querying the database only when no
' entry matches. It then filters the result with the requested values. Both record the last
' activity time and show and hide the hourglass callbacks around their work, and they pass caught
' exceptions to Finalise instead of letting them propagate.
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_OperativeProcessingRefresh

  Public Class API

    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True only when exactly one entry has this ID, so two entries sharing an ID report False.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional OverrideQueryTimeout As Integer? = Nothing) As Framework.ProcResult

      Dim sqlParameters As New List(Of SqlParameter)
      Dim errMess As String = Nothing
      ' Set before any work, so a call that later fails still counts as activity.
      Common.Helpers.APSV.LastActivityDateTime = Date.Now

      Try
        Dim res As New Framework.ProcResult With {
          .ProcName = "usp_ProcessSalesOrderLine_OperativeProcessingRefresh",
          .RootName = "SalesOrderLine_OperativeProcessingRefresh",
          .Parameters = sqlParameters,
          .ProcType = Constants.Enums.ProcType.PROCESS
        }

        ' Shown inside the outer Try so the outer Finally hides it on every path, including the
        ' Return and unexpected exceptions.
        Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

        Dim conn As New Framework.Connection
        Dim sqlCmd As New SqlCommand
        Dim startTime As Long = Date.Now.Ticks

        ' A fresh builder per call keeps messages from an earlier Execute out of this result;
        ' res.Information is given this same builder in the Finally.
        _infoMessage = New Text.StringBuilder
        Try
          ' A failed open becomes an ordinary Exception, which the general Catch below passes to
          ' Finalise, so Execute still returns a result instead of throwing.
          If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)

          sqlCmd.Connection = conn.Conn
          sqlCmd.CommandType = CommandType.StoredProcedure
          ' An explicit override always wins, including 0; only Nothing falls back to the
          ' configured timeout, so passing 120 gives a 120-second limit.
          sqlCmd.CommandTimeout = If(OverrideQueryTimeout, Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderLine_OperativeProcessingRefresh))
          sqlCmd.CommandText = res.ProcName
          sqlCmd.Parameters.AddRange(sqlParameters.ToArray)

          ' Attached before execution so messages the procedure raises while running are captured;
          ' it is detached in the Finally.
          AddHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

          sqlCmd.ExecuteNonQuery()

          res.Finalise(errMess, startTime)

        Catch sqlex As SqlException
          ' SqlException must be caught before the general Exception handler, because it derives
          ' from Exception and would otherwise never reach this branch.
          res.Finalise(errMess, startTime, , , sqlex)

        Catch ex As Exception
          res.Finalise(errMess, startTime, , ex)

        Finally
          res.Information = _infoMessage
          If sqlCmd.Connection IsNot Nothing Then RemoveHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          ' Runs after both success and failure, so related cache expiry never depends on the
          ' procedure completing.
          CacheExpiry.ExpireProcessRelatedCache()
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
        End Try

        Return res

      Finally
        Common.Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

    ''' <summary>
    ''' Appends each server message on its own line to the builder created for the current Execute
    ''' call.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    Private _infoMessage As System.Text.StringBuilder

    ''' <summary>
    ''' Held per instance, so cached entries last only as long as this API object.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_OperativeProcessingRefresh"
  End Class

  Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
    End Sub

  End Class

End Namespace

Namespace Silos.SalesOrderLine_OperativeSummarySubTotalList

  Public Class API


    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub


    Public Function [Get](Optional DateFrom As Date? = Nothing, Optional DateTo As Date? = Nothing, Optional AssetModelID As Integer? = Nothing, Optional AssetTypeID As Integer? = Nothing, Optional ConsignmentClientID As Integer? = Nothing, Optional ProcessedByUID As Integer? = Nothing, Optional ServiceContractID As Integer? = Nothing, Optional UserRoleID As Integer? = Nothing) As CacheItem

      ' Starts as an empty item built from the arguments and is replaced below if a cached entry
      ' can serve the request.
      Dim IOCacheItem As New CacheItem(DateFrom, DateTo, AssetModelID, AssetTypeID, ConsignmentClientID, ProcessedByUID, ServiceContractID, UserRoleID)
      IOCacheItem.ProcName = "usp_GetSalesOrderLine_OperativeSummarySubTotalList"
      IOCacheItem.RootName = "SalesOrderLine_OperativeSummarySubTotalList"
      IOCacheItem.RootDisplayName = "SalesOrderLine_OperativeSummarySubTotalList"
      Dim errMess As String = Nothing
      Common.Helpers.APSV.LastActivityDateTime = Date.Now

      Try
        'clear expired cache entries
        For i As Integer = 1 To CacheItemList.Count
          ' The bound is read once, so each pass takes one entry and puts it back only while it is
          ' unexpired; after Count passes only live entries remain.
          Dim item As Framework.CacheItem = Nothing
          If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
        Next

        'search for cache match
        For Each item In (From ci In CacheItemList Order By ci.ExpiryDateTime Descending)
          'match exact iteration
          If item.IsMaxRows Then
            ' A truncated entry holds incomplete rows, so it is reused only when every argument
            ' matches exactly; otherwise filtering it could silently drop rows.
            If Not Common.Helpers.GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(item.DateTo, DateTo) OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(item.ProcessedByUID, ProcessedByUID) OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(item.ServiceContractID, ServiceContractID) OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(item.UserRoleID, UserRoleID) Then Continue For
            IOCacheItem = item
            GoTo __DataPresent
          End If

          'match grouped iterations
          If Common.Helpers.GeneralHelpers.ExactMatch(item.DateFrom, DateFrom) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(item.DateTo, DateTo) Then
            ' Dates must match exactly, but a cached Nothing filter holds every value, so it can
            ' serve a narrower request. For example, cached AssetModelID Nothing with requested 5
            ' is reused, and ApplyLinq later keeps only model 5. Candidates are checked latest
            ' expiry first.
            If item.AssetModelID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.AssetModelID, AssetModelID) Then
              If item.AssetTypeID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.AssetTypeID, AssetTypeID) Then
                If item.ConsignmentClientID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.ConsignmentClientID, ConsignmentClientID) Then
                  If item.ProcessedByUID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.ProcessedByUID, ProcessedByUID) Then
                    If item.ServiceContractID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.ServiceContractID, ServiceContractID) Then
                      If item.UserRoleID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.UserRoleID, UserRoleID) Then
                        IOCacheItem = item
                        GoTo __DataPresent
                      End If
                    End If
                  End If
                End If
              End If
            End If
          End If
        Next
' Reached by GoTo on a match or by falling out of the loop; in the second case MasterData is still
' Nothing and the database is queried.
__DataPresent:

        'get & cache data
        If IOCacheItem.MasterData Is Nothing Then
          ' The tick count becomes the ID that CacheExists looks up.
          IOCacheItem.CacheItemID = Date.Now.Ticks
          IOCacheItem.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetSalesOrderLine_OperativeSummarySubTotalList)
          IOCacheItem.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetSalesOrderLine_OperativeSummarySubTotalList)
          IOCacheItem.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetSalesOrderLine_OperativeSummarySubTotalList)

          Dim conn As New Framework.Connection
          Dim sqlCmd As SqlCommand
          Dim sqlDa As New SqlDataAdapter
          Dim dt As New DataTable
          Dim startTime As Long = Date.Now.Ticks
          IOCacheItem.Parameters = IOCacheItem.SQLParameters
          Try

            ' Shown only when the database is hit; cache hits also pass through the outer Finally,
            ' which hides it.
            Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

            If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)

            sqlCmd = New SqlCommand() With {
             .Connection = conn.Conn,
             .CommandType = CommandType.StoredProcedure,
             .CommandTimeout = IOCacheItem.QueryTimeout,
             .CommandText = IOCacheItem.ProcName
            }
            sqlCmd.Parameters.AddRange(IOCacheItem.SQLParameters.ToArray)
            sqlDa.SelectCommand = sqlCmd
            dt.BeginLoadData()
            sqlDa.Fill(dt)
            dt.EndLoadData()
            ' For example, with MaxRows 1000 and 1500 returned rows, the item is flagged IsMaxRows
            ' and only the first 1000 rows are kept.
            If dt.Rows.Count > IOCacheItem.MaxRows Then
              IOCacheItem.IsMaxRows = True
              dt = dt.AsEnumerable.Take(IOCacheItem.MaxRows).CopyToDataTable
            End If
            IOCacheItem.MasterData = dt
            ' Only a successful fill reaches this line, because any exception skips to a Catch, so
            ' failed results are never cached.
            CacheItemList.Add(IOCacheItem)

            IOCacheItem.Finalise(errMess, startTime)

          Catch sqlex As SqlException
            IOCacheItem.Finalise(errMess, startTime, , , sqlex)

          Catch ex As Exception
            IOCacheItem.Finalise(errMess, startTime, , ex)

          Finally
            If conn IsNot Nothing Then conn.CloseConn()
            conn.Dispose()
            sqlDa.Dispose()
          End Try
          ' A failed item is returned unfiltered and is not cached, so the next call queries
          ' again.
          If Not IOCacheItem.Success Then Return IOCacheItem
        End If

        ' Fires for truncated cache hits as well as fresh queries.
        If IOCacheItem.IsMaxRows Then Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(IOCacheItem)
        ' Narrows a possibly broader cached table to the requested filters; dates are not passed
        ' because they already matched exactly.
        Return IOCacheItem.ApplyLinq(AssetModelID, AssetTypeID, ConsignmentClientID, ProcessedByUID, ServiceContractID, UserRoleID)

      Finally
        Common.Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function




    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    ''' <summary>
    ''' A separate cache per instance, holding every fetched result until it expires.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_OperativeSummarySubTotalList"

  End Class

  Public Class CacheExpiry

  End Class

End Namespace
