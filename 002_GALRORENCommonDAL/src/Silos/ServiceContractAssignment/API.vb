Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants

Namespace Silos.ServiceContractAssignment
   ''' <summary>
   ''' Data access for service-contract assignments: a cached read through
   ''' usp_GetServiceContractAssignment, plus save and delete procedures that clear related caches
   ''' afterwards.
   ''' </summary>
   Public Class API

      Private ReadOnly _appDbCredentials As AppDBCredentials

      ''' <summary>
      ''' The Cache Item List
      ''' </summary>
      ''' <returns>BlockingCollection(Of CacheItem)</returns>
      ''' <remarks></remarks>
      Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

      ''' <summary>
      ''' The Cache Name
      ''' </summary>
      ''' <returns>String</returns>
      ''' <remarks></remarks>
      Friend Property CacheName As String = "ServiceContractAssignment"

      ''' <summary>
      ''' Indicates if the cache for a particular ID is available
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Default Public ReadOnly Property CacheExists(id As Long) As Boolean
         Get
            ' True only when exactly one cached entry carries this ID; no match and a duplicate ID
            ' both give False.
            Return (From c In CacheItemList Where c.CacheItemID = id).Count = 1
         End Get
      End Property

      Public Sub New(appDbCredentials As AppDBCredentials)
         '  Initialise New variables
         _appDbCredentials = appDbCredentials
      End Sub

      ''' <summary>
      ''' Serves a cached entry when one matches the ID, otherwise runs the procedure and caches the
      ''' result. A failed fetch is returned as is and never added to the cache.
      ''' </summary>
      Public Function [Get](Optional ServiceContractAssignmentID As Integer? = Nothing) As CacheItem

         Dim ReturnValue As CacheItem

         ' The new item carries the requested ID so its SQLParameters pass it to the procedure; it
         ' is replaced when a cached match is found.
         Dim lItem As New CacheItem(ServiceContractAssignmentID)
         lItem.ProcName = "usp_GetServiceContractAssignment"
         lItem.RootName = "ServiceContractAssignment"
         lItem.RootDisplayName = "ServiceContractAssignment"

         ' Used for Errors
         Dim ErrExists As String = Nothing

         ' Set before the cache check, so cache hits also count as activity.
         APSV.LastActivityDateTime = DateTime.Now

         Try

            '============================================================================================
            '
            ' Check to see if the requested data is in the Cache
            '
            '============================================================================================

            '  First Time run Garbage Collection
            For i As Integer = 1 To CacheItemList.Count
               Dim lRemItem As CacheItem = Nothing
               If CacheItemList.TryTake(lRemItem) AndAlso lRemItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(lRemItem)
            Next

            ' Newest expiry first, so the freshest of several matching entries wins.
            For Each lCacheItem In (From item In CacheItemList _
                                       Order By item.ExpiryDateTime Descending)
               ' Both branches apply the same ID test, so a row-capped entry is reused just like a
               ' complete one.
               If lCacheItem.IsMaxRows = True Then
                  If GeneralHelpers.ExactMatch(lCacheItem.ServiceContractAssignmentID, ServiceContractAssignmentID) Then
                     lItem = lCacheItem
                     Exit For
                  End If
               Else
                  If GeneralHelpers.ExactMatch(lCacheItem.ServiceContractAssignmentID, ServiceContractAssignmentID) Then
                     lItem = lCacheItem
                     Exit For
                  End If
               End If
            Next

            ' Entries are only added after MasterData is set, so Nothing here means no cached
            ' entry matched.
            If lItem.MasterData Is Nothing Then

               '============================================================================================
               '
               ' Retrieve the information requested as it is not already available in the Cache
               '
               '============================================================================================
               lItem.CacheItemID = DateTime.Now.Ticks
               ' One key drives timeout, expiry and row cap, so all three settings for this read
               ' come from the same configuration entry.
               lItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetServiceContractAssignment)
               lItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetServiceContractAssignment)
               lItem.MaxRows = APSV.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetServiceContractAssignment)

               Dim lDB As New Connection
               Dim lCmd As SqlClient.SqlCommand
               Dim lDA As New SqlClient.SqlDataAdapter
               Dim lDt As New DataTable
               Dim lStartTime As Long = DateTime.Now.Ticks

               ' Add the Parameters for the Function
               lItem.Parameters = lItem.SQLParameters

               ' Errors in this block are recorded on the item through Finalise instead of
               ' propagating; the connection and adapter are released either way.
               Try

                  ' Show the Hourglass (if it is wired up)
                  APSV.ShowDALHourGlass?.Invoke()

                  ' Open the connection to the database
                  If lDB.OpenConn(_appDbCredentials.Server,
                                  _appDbCredentials.Database,
                                  _appDbCredentials.UserName,
                                  _appDbCredentials.Password) = False Then
                     Throw New Exception(lDB.ConnectionError)
                  End If

                  ' Create the Command
                  lCmd = New SqlClient.SqlCommand With {
                     .Connection = lDB.Conn,
                     .CommandType = CommandType.StoredProcedure,
                     .CommandTimeout = lItem.QueryTimeout,
                     .CommandText = lItem.ProcName
                  }

                  ' Add the Parameters to the Command
                  lCmd.Parameters.AddRange(lItem.SQLParameters.ToArray())

                  ' Fill the table using a DataAdapter 
                  lDA.SelectCommand = lCmd

                  ' Pre-preparation improves the performance when loading large datasets
                  lDt.BeginLoadData()
                  lDA.Fill(lDt)
                  lDt.EndLoadData()

                  ' Check the number of rows in the DataTable 
                  Dim lLoadedRows As Integer = lDt.Rows.Count
                  ' Example: MaxRows 500 with 620 rows loaded keeps the first 500 and sets
                  ' IsMaxRows. With MaxRows 0 and any rows, CopyToDataTable throws on the empty
                  ' sequence and the general Catch records it.
                  If lLoadedRows > lItem.MaxRows Then
                     lItem.IsMaxRows = True
                     lDt = lDt.AsEnumerable.Take(lItem.MaxRows).CopyToDataTable
                  End If

                  lItem.MasterData = lDt

                  ' Added only after the fill succeeded, so failed reads never enter the cache.
                  CacheItemList.Add(lItem)

                  ' Return Success
                  lItem.Finalise(ErrExists, lStartTime, Nothing, Nothing, Nothing, False)

               Catch lSQLExcp As SqlClient.SqlException
                  ' We specifically check for SQL Exception because this will conain our 
                  ' Custom errors raised from within the stored procedure
                  lItem.Finalise(ErrExists, lStartTime, Nothing, Nothing, lSQLExcp, False)

               Catch lExcp As Exception
                  ' Get the Error Details
                  lItem.Finalise(ErrExists, lStartTime, Nothing, lExcp, Nothing, False)

               Finally
                  ' Close and Dispose of the Connection
                  lDB?.CloseConn()
                  lDB.Dispose()
                  lDA.Dispose()

               End Try

               ' Exit if the procedure execution was not successful
               If lItem.Success = False Then
                  ' The outer Finally still hides the hourglass on this early return.
                  Return lItem
               End If

            End If

            ' Has the MaxRows limit been reached
            If lItem.IsMaxRows Then
               ' Runs for cache hits as well, so the handler fires every time a capped result is
               ' served.
               APSV.HandleDALIsMaxRows?.Invoke(lItem)
            End If

            ' Return information from Cache
            ReturnValue = lItem

         Finally
            ' Hide the Hourglass (if it is wired up)
            APSV.HideDALHourGlass?.Invoke()

         End Try

         Return ReturnValue

      End Function

      ''' <summary>
      ''' Saves an assignment and returns the key the procedure writes back into the InputOutput
      ''' ServiceContractAssignmentID parameter.
      ''' </summary>
      Public Function Save(ManufacturerID As Integer?, ServiceContractAssignmentID As Integer?, ManufactureYearFrom As Integer?, ManufactureYearTo As Integer?, ModelGroupID As Integer?, ServiceContractID As Integer?, IsInclUnknownManufactureYear As Boolean, AssetModelID As Integer?, Optional ClientID As Integer? = Nothing) As ProcResult

         Dim lParam As New List(Of SqlClient.SqlParameter)
         Dim lProc As ProcResult

         ' Used for Errors
         Dim ErrExists As String = Nothing

         APSV.LastActivityDateTime = DateTime.Now

         Try

            ' Add the Parameters for the Function
            lParam.Add(ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID))
            ' InputOutput so the procedure's value can be read back after execution.
            lParam.Add(ParameterHelper.CreateParameter("ServiceContractAssignmentID", SqlDbType.Int, ParameterDirection.InputOutput, ServiceContractAssignmentID))
            lParam.Add(ParameterHelper.CreateParameter("ManufactureYearFrom", SqlDbType.Int, ParameterDirection.Input, ManufactureYearFrom))
            lParam.Add(ParameterHelper.CreateParameter("ManufactureYearTo", SqlDbType.Int, ParameterDirection.Input, ManufactureYearTo))
            lParam.Add(ParameterHelper.CreateParameter("ModelGroupID", SqlDbType.Int, ParameterDirection.Input, ModelGroupID))
            lParam.Add(ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID))
            lParam.Add(ParameterHelper.CreateParameter("IsInclUnknownManufactureYear", SqlDbType.Bit, ParameterDirection.Input, IsInclUnknownManufactureYear))
            lParam.Add(ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID))

            ' Built before the connection opens, so every Catch below has a result to finalise.
            lProc = New ProcResult With {
               .ProcName = "usp_SaveServiceContractAssignment",
               .RootName = "ServiceContractAssignment",
               .Parameters = lParam,
               .ProcType = Enums.ProcType.SAVE
            }

            ' Show the Hourglass (if it is wired up)
            APSV.ShowDALHourGlass?.Invoke()

            Dim lDB As New Connection
            Dim lCmd As SqlClient.SqlCommand
            Dim lStartTime As Long = DateTime.Now.Ticks
            ' Related caches are cleared in the Finally, so they are emptied even when the save
            ' fails.
            Try

               ' Open the connection to the database
               If lDB.OpenConn(_appDbCredentials.Server,
                               _appDbCredentials.Database,
                               _appDbCredentials.UserName,
                               _appDbCredentials.Password) = False Then
                  Throw New Exception(lDB.ConnectionError)
               End If

               ' Create the Command
               lCmd = New SqlClient.SqlCommand With {
                  .Connection = lDB.Conn,
                  .CommandType = CommandType.StoredProcedure,
                  .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveServiceContractAssignment),
                  .CommandText = lProc.ProcName
               }

               ' Add the Parameters to the Command
               lCmd.Parameters.AddRange(lParam.ToArray())

               ' Execute Non Query
               lCmd.ExecuteNonQuery()

               ' The procedure must return a value for ServiceContractAssignmentID
               If lCmd.Parameters("@ServiceContractAssignmentID").Value Is DBNull.Value Then
                  ' Lands in the general Catch below, so a missing key becomes a failed ProcResult
                  ' rather than an exception to the caller.
                  Throw New Exception("No value was returned for ServiceContractAssignmentID")
               End If

               ' Read by the '@'-prefixed name, which must match the name the parameter was
               ' created under.
               lProc.ReturnValue = lCmd.Parameters("@ServiceContractAssignmentID").Value

               ' Expire the Cache
               If APSV.IsWeb = False Then
                  ' Only non-web callers record the web cache expiry, using the same key as the
                  ' command timeout.
                  APSV.DataLayer.DBWebCacheExpiry.Save(16223)
               End If

               lProc.Finalise(ErrExists, lStartTime, Nothing, Nothing, Nothing, False)

            Catch lSQLExcp As SqlClient.SqlException
               ' We specifically check for SQL Exception because this will conain our 
               ' Custom errors raised from within the stored procedure
               lProc.Finalise(ErrExists, lStartTime, Nothing, Nothing, lSQLExcp, False)

            Catch lExcp As Exception
               ' Get the Error Details
               lProc.Finalise(ErrExists, lStartTime, Nothing, lExcp, Nothing, False)

            Finally
               ' Expire the Save Related Cache
               CacheExpiry.ExpireSaveRelatedCache()

               ' Close and Dispose of the Connection
               lDB?.CloseConn()
               lDB.Dispose()

            End Try

            '  Return the result
            Return lProc

         Finally
            ' Hide the Hourglass (if it is wired up)
            APSV.HideDALHourGlass?.Invoke()

         End Try

      End Function

      ''' <summary>
      ''' Deletes by ID. The affected row count is not checked, so only a raised error marks the
      ''' delete as failed.
      ''' </summary>
      Public Function Delete(ServiceContractAssignmentID As Integer?, Optional ClientID As Integer? = Nothing) As ProcResult

         Dim lParam As New List(Of SqlClient.SqlParameter)
         Dim lProc As ProcResult

         ' Used for Errors
         Dim ErrExists As String = Nothing

         APSV.LastActivityDateTime = DateTime.Now

         Try

            ' Add the Parameters for the Function
            lParam.Add(ParameterHelper.CreateParameter("ServiceContractAssignmentID", SqlDbType.Int, ParameterDirection.Input, ServiceContractAssignmentID))
            lProc = New ProcResult With {
               .ProcName = "usp_DeleteServiceContractAssignment",
               .RootName = "ServiceContractAssignment",
               .Parameters = lParam,
               .ProcType = Enums.ProcType.DELETE
            }

            ' Show the Hourglass (if it is wired up)
            APSV.ShowDALHourGlass?.Invoke()

            Dim lDB As New Connection
            Dim lCmd As SqlClient.SqlCommand
            Dim lStartTime As Long = DateTime.Now.Ticks

            ' Related caches are cleared in the Finally, so they are emptied even when the delete
            ' fails.
            Try

               ' Open the connection to the database
               If lDB.OpenConn(_appDbCredentials.Server,
                               _appDbCredentials.Database,
                               _appDbCredentials.UserName,
                               _appDbCredentials.Password) = False Then
                  Throw New Exception(lDB.ConnectionError)
               End If

               ' Create the Command
               lCmd = New SqlClient.SqlCommand With {
                  .Connection = lDB.Conn,
                  .CommandType = CommandType.StoredProcedure,
                  .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteServiceContractAssignment),
                  .CommandText = lProc.ProcName
               }

               ' Add the Parameters to the Command
               lCmd.Parameters.AddRange(lParam.ToArray())

               ' Execute Non Query
               lCmd.ExecuteNonQuery()

               ' Expire the Cache
               If APSV.IsWeb = False Then
                  ' Only non-web callers record the web cache expiry, using the same key as the
                  ' command timeout.
                  APSV.DataLayer.DBWebCacheExpiry.Save(20027)
               End If

               lProc.Finalise(ErrExists, lStartTime, Nothing, Nothing, Nothing, False)

            Catch lSQLExcp As SqlClient.SqlException
               ' We specifically check for SQL Exception because this will conain our 
               ' Custom errors raised from within the stored procedure
               lProc.Finalise(ErrExists, lStartTime, Nothing, Nothing, lSQLExcp, False)

            Catch lExcp As Exception
               ' Get the Error Details
               lProc.Finalise(ErrExists, lStartTime, Nothing, lExcp, Nothing, False)

            Finally

               ' Expire the Delete Related Cache
               CacheExpiry.ExpireDeleteRelatedCache()

               ' Close and Dispose of the Connection
               lDB?.CloseConn()
               lDB.Dispose()

            End Try

            '  Return the result
            Return lProc

         Finally
            ' Hide the Hourglass (if it is wired up)
            APSV.HideDALHourGlass?.Invoke()

         End Try

      End Function

   End Class

End Namespace
