Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants

Namespace Silos.ServerEdition

   ''' <summary>
   ''' Reads the database server's edition through usp_System_GetServerEdition, which takes no
   ''' parameters, and caches the result.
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
      Friend Property CacheName As String = "ServerEdition"

      ''' <summary>
      ''' Indicates if cache for a particular ID is available
      ''' </summary>
      ''' <value></value>
      ''' <returns></returns>
      ''' <remarks></remarks>
      Default Public ReadOnly Property CacheExists(id As Long) As Boolean
         Get
            ' True only when exactly one cached entry has this ID; a duplicate ID gives False.
            Return (From c In CacheItemList Where c.CacheItemID = id).Count = 1
         End Get
      End Property

      Public Sub New(appDbCredentials As AppDBCredentials)
         '  Initialise New variables
         _appDbCredentials = appDbCredentials
      End Sub

      ''' <summary>
      ''' With no key to match, any unexpired cached entry is a hit; otherwise the procedure runs
      ''' and the result is cached.
      ''' </summary>
      Public Function [Get]() As CacheItem

         Dim ReturnValue As CacheItem

         ' Stays a fresh, empty item when the cache holds nothing, which forces the fetch below.
         Dim lItem As New CacheItem
         lItem.ProcName = "usp_System_GetServerEdition"
         lItem.RootName = "ServerEdition"
         lItem.RootDisplayName = "ServerEdition"

         ' Used for Errors
         Dim ErrExists As String = Nothing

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

            ' Takes the entry with the latest expiry and stops at once; an empty cache leaves
            ' lItem as the new item.
            For Each lItem In (From item In CacheItemList _
                                       Order By item.ExpiryDateTime Descending)
               Exit For
            Next


            ' Entries are only added after MasterData is set, so Nothing here means nothing was
            ' cached.
            If lItem.MasterData Is Nothing Then

               '============================================================================================
               '
               ' Retrieve the information requested as it is not already available in the Cache
               '
               '============================================================================================
               lItem.CacheItemID = DateTime.Now.Ticks
               ' One key drives timeout, expiry and row cap.
               lItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetServerEdition)
               lItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetServerEdition)
               lItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetServerEdition)

               Dim lDB As New Connection
               Dim lCmd As SqlClient.SqlCommand
               Dim lDA As New SqlClient.SqlDataAdapter
               Dim lDt As New DataTable
               Dim lStartTime As Long = DateTime.Now.Ticks

               ' Add the Parameters for the Function
               lItem.Parameters = lItem.SQLParameters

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
                  ' Rows beyond MaxRows are dropped; with MaxRows 0 the empty CopyToDataTable
                  ' throws and the general Catch records it.
                  If lLoadedRows > lItem.MaxRows Then
                     lItem.IsMaxRows = True
                     lDt = lDt.AsEnumerable.Take(lItem.MaxRows).CopyToDataTable
                  End If

                  lItem.MasterData = lDt

                  ' Only successful reads reach the cache.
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
               ' Fires for cached results too, not only fresh reads.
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

   End Class

End Namespace
