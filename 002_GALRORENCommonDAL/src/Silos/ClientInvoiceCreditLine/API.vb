Imports System.Collections.Concurrent

Namespace Silos.ClientInvoiceCreditLine
''' <summary>
''' Api class for ClientInvoiceCreditLine
''' </summary>
''' <remarks>
''' This class handles loading and saving of ClientInvoiceCreditLine which includes cache management and database opertaions
''' </remarks>
Public Class API

	''' <summary>
	''' Used by every connection that Get, Save and Delete open; it is set only in the constructor.
	''' </summary>
	Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

#Region "Properties"
	''' <summary>
	''' Locked list of cache items
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

	''' <summary>
	''' Cache name (pretty name used in Admin Console)
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend Property CacheName As String = "ClientInvoiceCreditLine"

	''' <summary>
	''' Checks if a item exists in the cache
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' True only when exactly one cached item has this ID. No match and a duplicate ID both
			' give False.
			Return (CacheItemList.Where(Function(item) item.CacheItemID = id)).Count = 1
		End Get
	End Property
#End Region

	Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	''' <summary>
	''' Load the object from the database, if the object is not found in the cache or the cache has expired
	''' </summary>
	''' <returns></returns>
	''' <remarks>
	''' </remarks>
	Public Function [Get](Optional ClientInvoiceCreditLineID As Integer? = Nothing) As CacheItem
		'get the object
		Dim requestItem = New CacheItem(ClientInvoiceCreditLineID) With {
.ProcName = "usp_GetClientInvoiceCreditLine",
.RootName = "ClientInvoiceCreditLine",
.RootDisplayName = "ClientInvoiceCreditLine"
		}
		Dim cacheResult As String = Nothing

		' Set before the cache lookup, so a cache hit also counts as activity.
		GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now
		Try
			'ensure cache is cleared
			For i As Integer = 1 To CacheItemList.Count
				Dim item As CacheItem = Nothing
				If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
			Next

			'get cached item with the latest expiry date that matches requested params exactly
			'(we will also get any other cached items which expire later and top up items, but thats ok! If we have a team player, keep him!
			For Each item In (From cached In CacheItemList Order By cached.ExpiryDateTime Descending)
				'if item is a max rows cache, apply filtering to it - otherwise we run the risk of having more rows than we need
				If item.IsMaxRows Then
					' Items are walked latest expiry first, so the match returned is the one that
					' lives longest.
					If GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientInvoiceCreditLineID, ClientInvoiceCreditLineID) Then
						requestItem = item
						Exit For
					End If

					'else item is not a MaxRows cache so just check for expiry date and params
				ElseIf GALROREN.Common.Helpers.GeneralHelpers.ExactMatch(item.ClientInvoiceCreditLineID, ClientInvoiceCreditLineID) Then
					requestItem = item
					Exit For
				End If
			Next

			' MasterData is still Nothing only when no cached item matched and requestItem is the
			' new item built above.
			If requestItem.MasterData Is Nothing Then

				' Ticks are 100-nanosecond units. Two loads started in the same tick get the same
				' ID, and CacheExists then returns False for that ID.
				requestItem.CacheItemID = Date.Now.Ticks
				' Timeout, expiry and row limit are read on each load using key 22167. Save uses
				' 22170 and Delete uses 22164.
				requestItem.QueryTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoiceCreditLine)
				requestItem.CacheExpiryMins = GALROREN.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoiceCreditLine)
				requestItem.MaxRows = GALROREN.Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoiceCreditLine)

				'get raw data from db as a datatable
				Dim db As New DAL.Framework.Connection
				Dim cmd As Microsoft.Data.SqlClient.SqlCommand
				Dim da As New Microsoft.Data.SqlClient.SqlDataAdapter
				Dim dt As New System.Data.DataTable

				Dim startTicks As Long = Date.Now.Ticks
				requestItem.Parameters = requestItem.SQLParameters
				'now assign data to the rootdata and linqdata objects
				Try
					GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

					'open db connection
					If Not db.OpenConn(_appDbCredentials.Server,
														_appDbCredentials.Database,
														_appDbCredentials.UserName,
														_appDbCredentials.Password) Then Throw New Exception(db.ConnectionError)

					'execute command
					cmd = New Microsoft.Data.SqlClient.SqlCommand With {
					.Connection = db.Conn,
					.CommandType = Data.CommandType.StoredProcedure,
					.CommandTimeout = requestItem.QueryTimeout,
					.CommandText = requestItem.ProcName
					}

					' This is a new list read from SQLParameters, not requestItem.Parameters, so
					' no SqlParameter instance sits in two parameter collections.
					cmd.Parameters.AddRange(requestItem.SQLParameters.ToArray)
					da.SelectCommand = cmd

					'create object from returned data
					dt.BeginLoadData()
					da.Fill(dt)
					dt.EndLoadData()

					'respect maxrows
					Dim resultCount = dt.Rows.Count
					' Example: with MaxRows 500 and 620 rows returned, the first 500 are kept and
					' IsMaxRows is set. With MaxRows 0 and any rows, Take yields nothing and
					' CopyToDataTable throws, which lands in the general Catch below.
					If resultCount > requestItem.MaxRows Then
						requestItem.IsMaxRows = True
						dt = dt.AsEnumerable.Take(requestItem.MaxRows).CopyToDataTable
					End If

					'assign data to CacheItem object
					requestItem.MasterData = dt
					'add to CacheItemList cache
					CacheItemList.Add(requestItem)

					'add log item
					requestItem.Finalise(cacheResult, startTicks, Nothing)

				Catch sqlEx As Microsoft.Data.SqlClient.SqlException
					'add log item
					requestItem.Finalise(cacheResult, startTicks, Nothing, Nothing, sqlEx)
				Catch ex As Exception
					'add log item
					requestItem.Finalise(cacheResult, startTicks, Nothing, ex)
				Finally
					'db clean up
					If db IsNot Nothing Then db.CloseConn()
					db.Dispose()
					da.Dispose()
				End Try

				' A failed load is returned here and skips the max-rows handler.
				If Not requestItem.Success Then Return requestItem
			End If

			' This also runs on cache hits, so a truncated cached result raises the handler every
			' time it is served.
			If requestItem.IsMaxRows Then
				GALROREN.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(requestItem)
			End If
			Return requestItem
		Finally
			' Runs on every exit, including cache hits where ShowDALHourGlass was never invoked.
			GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
		End Try
	End Function

	''' <summary>
	''' Save the current object and all its children
	''' </summary>
	''' <returns></returns>
	''' <remarks>
	''' This is a purely generated function
	''' </remarks>
	Public Function Save(ClientInvoiceCreditLineID As Integer?, ClientInvoiceID As Integer?, Description As String, ItemPrice As Decimal?, ItemQty As Integer?, NCRRef As String, DebitCreditInvoiceLineTypeID As Integer?,
											 RelatedClientInvoiceSummaryLineID As Integer?, Optional ClientID As Integer? = Nothing) As Framework.ProcResult

		Dim parameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
		Dim cacheResult As String = Nothing
		Dim pr As DAL.Framework.ProcResult

		GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now
		Try
			' InputOutput, so the procedure can write the row ID back; it is read after
			' ExecuteNonQuery.
			parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientInvoiceCreditLineID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.InputOutput, ClientInvoiceCreditLineID))
			parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientInvoiceID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, ClientInvoiceID))
			parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("Description", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, Description))
			parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ItemPrice", System.Data.SqlDbType.Money, System.Data.ParameterDirection.Input, ItemPrice))
			parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ItemQty", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, ItemQty))
			parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("NCRRef", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, NCRRef))
			parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("DebitCreditInvoiceLineTypeID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, DebitCreditInvoiceLineTypeID))
			parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("RelatedClientInvoiceSummaryLineID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, RelatedClientInvoiceSummaryLineID))

			pr = New DAL.Framework.ProcResult() With
					{
						.ProcName = "usp_SaveClientInvoiceCreditLine",
						.RootName = "ClientInvoiceCreditLine",
						.Parameters = parameters,
						.ProcType = Constants.Enums.ProcType.SAVE
					}

			GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

			Dim db As New DAL.Framework.Connection
			Dim cmd As Microsoft.Data.SqlClient.SqlCommand

			Dim startTicks As Long = Date.Now.Ticks
			' The Finally below clears the related caches even when opening the connection,
			' executing the procedure or reading the ID fails.
			Try
				'open db connection
				If Not db.OpenConn(_appDbCredentials.Server,
														_appDbCredentials.Database,
														_appDbCredentials.UserName,
														_appDbCredentials.Password) Then Throw New Exception(db.ConnectionError)

				'execute command
				cmd = New Microsoft.Data.SqlClient.SqlCommand With {
					.Connection = db.Conn,
					.CommandType = Data.CommandType.StoredProcedure,
					.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveClientInvoiceCreditLine),
					.CommandText = pr.ProcName
				}

				cmd.Parameters.AddRange(parameters.ToArray)

				cmd.ExecuteNonQuery()

				'return the Identity column value
				If cmd.Parameters("@ClientInvoiceCreditLineID").Value Is DBNull.Value Then
					' Thrown inside the Try, so it is caught below and recorded on pr instead of
					' reaching the caller.
					Throw New Exception("No value was returned for ClientInvoiceCreditLineID")
				Else
					' The indexer uses the @-prefixed name. Renaming the parameter above means
					' changing both lookups.
					pr.ReturnValue = cmd.Parameters("@ClientInvoiceCreditLineID").Value
				End If

				'update log
				If Not GALROREN.Common.Helpers.APSV.IsWeb Then
					'we dont wan the web server spamming the database all the time..relying on services for this
					GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(22170)
				End If

				'add log item
				pr.Finalise(cacheResult, startTicks)
			Catch sqlEx As Microsoft.Data.SqlClient.SqlException
				'add log item
				pr.Finalise(cacheResult, startTicks, Nothing, Nothing, sqlEx)
			Catch ex As Exception
				'add log item
				pr.Finalise(cacheResult, startTicks, Nothing, ex)
			Finally
				'rubbish the associated caches
				CacheExpiry.ExpireSaveRelatedCache()

				'db clean up
				If db IsNot Nothing Then db.CloseConn()
				db.Dispose()
			End Try

			' Connection and SQL errors are recorded on pr through Finalise rather than thrown, so
			' callers have to inspect pr.
			Return pr
		Finally
			GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
		End Try
	End Function

	''' <summary>
	''' Delete the current object based on primary key
	''' </summary>
	''' <returns></returns>
	''' <remarks>
	''' This is a purely generated function
	''' </remarks>
	Public Function Delete(ClientInvoiceCreditLineID As Integer?, Optional ClientID As Integer? = Nothing) As Framework.ProcResult
		Dim parameters As New List(Of Microsoft.Data.SqlClient.SqlParameter)
		Dim cacheResult As String = Nothing
		Dim pr As DAL.Framework.ProcResult

		GALROREN.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now
		Try
			parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientInvoiceCreditLineID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, ClientInvoiceCreditLineID))
			pr = New DAL.Framework.ProcResult() With
					{
						.ProcName = "usp_DeleteClientInvoiceCreditLine",
						.RootName = "ClientInvoiceCreditLine",
						.Parameters = parameters,
						.ProcType = Constants.Enums.ProcType.DELETE
					}

			GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
			Dim db As New DAL.Framework.Connection
			Dim cmd As Microsoft.Data.SqlClient.SqlCommand

			Dim startTicks As Long = Date.Now.Ticks
			' As in Save, the Finally clears the related caches whether or not the delete
			' succeeded.
			Try
				'open db connection
				If Not db.OpenConn(_appDbCredentials.Server,
														_appDbCredentials.Database,
														_appDbCredentials.UserName,
														_appDbCredentials.Password) Then Throw New Exception(db.ConnectionError)

				'execute command
				cmd = New Microsoft.Data.SqlClient.SqlCommand With {
					.Connection = db.Conn,
					.CommandType = Data.CommandType.StoredProcedure,
					.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteClientInvoiceCreditLine),
					.CommandText = pr.ProcName
				}

				cmd.Parameters.AddRange(parameters.ToArray)
				cmd.ExecuteNonQuery()

				'update log
				If Not GALROREN.Common.Helpers.APSV.IsWeb Then
					'we dont wan the web server spamming the database all the time..relying on services for this
					GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(22164)
				End If

				'add log item
				pr.Finalise(cacheResult, startTicks)
			Catch sqlEx As Microsoft.Data.SqlClient.SqlException
				'add log item
				pr.Finalise(cacheResult, startTicks, Nothing, Nothing, sqlEx)
			Catch ex As Exception
				'add log item
				pr.Finalise(cacheResult, startTicks, Nothing, ex)
			Finally
				'rubbish the associated caches
				CacheExpiry.ExpireDeleteRelatedCache()

				'db clean up
				If db IsNot Nothing Then db.CloseConn()
				db.Dispose()
			End Try

			' Errors are recorded on pr, not thrown.
			Return pr
		Finally
			GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
		End Try

	End Function

End Class
End Namespace
