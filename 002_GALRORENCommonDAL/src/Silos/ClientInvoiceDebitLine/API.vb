' Reads, saves and deletes client invoice debit lines through stored procedures. Get serves a
' cached DataTable when an unexpired entry with the same ClientInvoiceDebitLineID exists;
' otherwise it fetches the rows, trims them to the configured row limit and caches them. Save and
' Delete each run one procedure on a fresh connection and report through a ProcResult. In their
' Finally blocks they call CacheExpiry, which empties twelve cache lists held by APSV.DataLayer,
' so later reads of those lists go back to the database. Every public method stamps
' APSV.LastActivityDateTime and hides the data-layer hourglass on exit.
Imports System.Collections.Concurrent
Imports System.Transactions
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers


Namespace Silos.ClientInvoiceDebitLine

Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials
	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "ClientInvoiceDebitLine"

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	''' <summary>
	''' True only when exactly one entry carries the given CacheItemID, which Get sets from a tick
	''' count when the entry is fetched.
	''' </summary>
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return (From i In CacheItemList Where i.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Function [Get](Optional ClientInvoiceDebitLineID As Integer? = Nothing) As CacheItem
		Dim result As New CacheItem(ClientInvoiceDebitLineID) With {.ProcName = "usp_GetClientInvoiceDebitLine",  .RootName = "ClientInvoiceDebitLine",  .RootDisplayName = "ClientInvoiceDebitLine"}
    	Dim fullProcName As String = Nothing
	
		APSV.LastActivityDateTime = DateTime.Now
		Try
			' Expired entries are pruned first: each entry counted at the start is taken out and
			' put back only if its ExpiryDateTime is still in the future.
			For i As Integer = 1 To CacheItemList.Count
				Dim CacheItem1 As CacheItem = Nothing
				If CacheItemList.TryTake(CacheItem1) AndAlso CacheItem1.ExpiryDateTime > Date.Now Then CacheItemList.Add(CacheItem1)
			Next

        	' The matching entry that expires last wins; IsMaxRows does not change the choice,
        	' because both branches accept any ID match.
        	For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
				' is a valid cache item if the last retrieval set max rows yes and all the parameters match
				' or in the case of a non max rows cache item, parameters directly match
				If item.IsMaxRows = True AndAlso
								GeneralHelpers.ExactMatch(item.ClientInvoiceDebitLineID, ClientInvoiceDebitLineID) Then
					' Use the max rows item
					result = item
					Exit For
				ElseIf GeneralHelpers.ExactMatch(item.ClientInvoiceDebitLineID, ClientInvoiceDebitLineID) Then
					result = item
					Exit For	
				End If
			Next
	
			' Only a miss reaches the database; the timeout, cache lifetime and row limit for the
			' new entry are read per procedure from APSV.DataLayer.
			If result.MasterData Is Nothing Then
				result.CacheItemID = DateTime.Now.Ticks
				result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_GetClientInvoiceDebitLine)
				result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Enums.DBProcData.usp_GetClientInvoiceDebitLine)
				result.MaxRows = APSV.DataLayer.GetMaxRows(Enums.DBProcData.usp_GetClientInvoiceDebitLine)
				Dim conn As New Connection
				Dim objCommand As SqlCommand,
						objAdapter As New SqlDataAdapter,
						objTable As New DataTable 'create new data table
				Dim StartTime As Long = DateTime.Now.Ticks

        	 	result.Parameters = result.SQLParameters

				Try
					APSV.ShowDALHourGlass?.Invoke()
					' A failed open becomes an exception carrying the connection's error text, so
					' it is reported through the general Catch like any other failure.
					If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)
					objCommand = New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
          		 	objCommand.Parameters.AddRange(result.SQLParameters.ToArray())
					objAdapter.SelectCommand = objCommand
			
					objTable.BeginLoadData()
					objAdapter.Fill(objTable)
					objTable.EndLoadData()
          		 
					' Rows beyond MaxRows are dropped: for example, 1,200 rows with MaxRows 1,000
					' keeps the first 1,000 and sets IsMaxRows.
					If objTable.Rows.Count > result.MaxRows Then
						result.IsMaxRows = True
						objTable = objTable.AsEnumerable.Take(result.MaxRows).CopyToDataTable
					End If
			
					result.MasterData = objTable
					CacheItemList.Add(result)
					result.Finalise(fullProcName, StartTime, Nothing, Nothing, Nothing, False)
				Catch ex As SqlException
					result.Finalise(fullProcName, StartTime, Nothing, Nothing, ex, False)
				Catch ex As Exception
					result.Finalise(fullProcName, StartTime, Nothing, ex, Nothing, False)
				Finally
					' Cleanup runs on success and failure alike; the adapter is disposed, while
					' the table it filled stays with the result.
					conn?.CloseConn()
					conn.Dispose()
					objAdapter.Dispose
				End Try

				If result.Success = False Then Return result
			End If

			If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)
			Return result
		Finally
			' Runs on every exit, cache hits included, even when the hourglass was never shown.
			APSV.HideDALHourGlass?.Invoke()
		End Try
	
	End Function


	''' <summary>
	''' Runs the save procedure for one debit line and puts the ID the procedure hands back into
	''' ReturnValue; any failure is reported through the returned ProcResult rather than thrown.
	''' </summary>
	Public Function Save(ByVal ClientInvoiceDebitLineID As Integer?, 
					ByVal ClientInvoiceID As Integer?, 
					ByVal Description As String, 
					ByVal ItemPrice As Decimal?, 
					ByVal ItemQty As Integer?, 
					ByVal DebitCreditInvoiceLineTypeID As Integer?, 
					Optional ByVal ClientID As Integer? = Nothing
	) As ProcResult
		Dim Parameters As New List(Of SqlParameter)
		Dim fullProcName As String = Nothing

		APSV.LastActivityDateTime = DateTime.Now
		Try
			' InputOutput lets the procedure write the line's ID back into this same parameter,
			' where it is read after execution.
			Parameters.Add(CreateParameter("ClientInvoiceDebitLineID", SqlDbType.Int, ParameterDirection.InputOutput, ClientInvoiceDebitLineID))
			Parameters.Add(CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID))
			Parameters.Add(CreateParameter("Description", SqlDbType.VarChar, ParameterDirection.Input, Description))
			Parameters.Add(CreateParameter("ItemPrice", SqlDbType.Money, ParameterDirection.Input, ItemPrice))
			Parameters.Add(CreateParameter("ItemQty", SqlDbType.Int, ParameterDirection.Input, ItemQty))
			Parameters.Add(CreateParameter("DebitCreditInvoiceLineTypeID", SqlDbType.Int, ParameterDirection.Input, DebitCreditInvoiceLineTypeID))
			Dim spResult As New ProcResult With {.ProcName = "usp_SaveClientInvoiceDebitLine",  .RootName = "ClientInvoiceDebitLine",  .Parameters = Parameters,
							  .ProcType = Enums.ProcType.SAVE
			}
			APSV.ShowDALHourGlass?.Invoke()
			Dim conn As New Connection
			Dim StartTime As Long = DateTime.Now.Ticks
			Dim objCommand As SqlCommand

			Try
				If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)

			' The timeout comes from the save procedure's own setting, since Save has no cache
			' entry to carry one.
			objCommand = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_SaveClientInvoiceDebitLine), .CommandText = spResult.ProcName}
				objCommand.Parameters.AddRange(Parameters.ToArray())
				objCommand.ExecuteNonQuery()

				' Check the value of the identity field returned from the sproc
				If objCommand.Parameters("@ClientInvoiceDebitLineID").Value Is DBNull.Value Then
					' The parameter is looked up by its '@'-prefixed name; a DBNull ID after
					' execution counts as failure and lands in the general Catch, so the
					' ProcResult carries this message.
					Throw New Exception("No value was returned for ClientInvoiceDebitLineID")
				Else
					spResult.ReturnValue = objCommand.Parameters("@ClientInvoiceDebitLineID").Value
				End If

				' The web cache expiry record is saved only when not running as web, with a fixed
				' code for this procedure; Delete passes a different one.
				If APSV.IsWeb = False Then APSV.DataLayer.DBWebCacheExpiry.Save(22171)
				spResult.Finalise(fullProcName, StartTime, Nothing, Nothing, Nothing, False)
			Catch ex As SqlException
				spResult.Finalise(fullProcName, StartTime, Nothing, Nothing, ex, False)
			Catch ex As Exception
				spResult.Finalise(fullProcName, StartTime, Nothing, ex, Nothing, False)
			Finally
				' Related caches are emptied in Finally, so they are cleared even when the save
				' failed or threw, and before the connection is closed.
				CacheExpiry.ExpireSaveRelatedCache()
				conn?.CloseConn()
				conn.Dispose()
			End Try

		' Returned once the inner Try has finished; the outer Finally then hides the hourglass.
		Return spResult
		Finally
			APSV.HideDALHourGlass?.Invoke()
		End Try

	End Function
	''' <summary>
	''' Runs the delete procedure for one debit line and returns a ProcResult; no value is read back
	''' from the procedure.
	''' </summary>
	Public Function Delete(ByVal ClientInvoiceDebitLineID As Integer?, 
					Optional ByVal ClientID As Integer? = Nothing
	) As ProcResult
		Dim Parameters As New List(Of SqlParameter)
		Dim fullProcName As String = Nothing

		APSV.LastActivityDateTime = DateTime.Now
		Try
			' Input only, unlike Save, because nothing is read back after the delete.
			Parameters.Add(CreateParameter("ClientInvoiceDebitLineID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceDebitLineID))
			Dim spResult As New ProcResult With {.ProcName = "usp_DeleteClientInvoiceDebitLine",  .RootName = "ClientInvoiceDebitLine",  .Parameters = Parameters,
							  .ProcType = Enums.ProcType.DELETE
			}
			APSV.ShowDALHourGlass?.Invoke()
			Dim conn As New Connection
			Dim StartTime As Long = DateTime.Now.Ticks
			Dim objCommand As SqlCommand

			Try
				If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)

			objCommand = New SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_DeleteClientInvoiceDebitLine), .CommandText = spResult.ProcName}
				objCommand.Parameters.AddRange(Parameters.ToArray())
				objCommand.ExecuteNonQuery()

				If APSV.IsWeb = False Then APSV.DataLayer.DBWebCacheExpiry.Save(22165)
				spResult.Finalise(fullProcName, StartTime, Nothing, Nothing, Nothing, False)
			Catch ex As SqlException
				spResult.Finalise(fullProcName, StartTime, Nothing, Nothing, ex, False)
			Catch ex As Exception
				spResult.Finalise(fullProcName, StartTime, Nothing, ex, Nothing, False)
			Finally
				' Clears the same related caches as Save, again whether or not the delete
				' succeeded.
				CacheExpiry.ExpireDeleteRelatedCache()
				conn?.CloseConn()
				conn.Dispose()
			End Try

		Return spResult
		Finally
			APSV.HideDALHourGlass?.Invoke()
		End Try

	End Function

End Class

#Region "Cache Item Object"

Partial Public Class CacheItem
	Inherits Common.DAL.Framework.CacheItem
  
	''' <summary>
	''' The filter value that decides cache reuse in Get; it is Nothing when Get is called without
	''' an argument.
	''' </summary>
	Public Property ClientInvoiceDebitLineID As Integer?

  
	''' <summary>
	''' Rebuilt on each access, so every caller gets its own SqlParameter object for the single
	''' ClientInvoiceDebitLineID input.
	''' </summary>
	ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Return New List(Of SqlParameter)	From {
													CreateParameter("ClientInvoiceDebitLineID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceDebitLineID)}
  
		End Get
	End Property

	''' <summary>
	''' Leaves ClientInvoiceDebitLineID as Nothing.
	''' </summary>
	Public Sub New()

	End Sub

  
	Public Sub New(ClientInvoiceDebitLineID As Integer?)
		Me.ClientInvoiceDebitLineID = ClientInvoiceDebitLineID
  
	End Sub


' <summary>
' This class represents a single item in the cache
' </summary>



	''' <summary>
	''' This property provides access to the sprocs parameters for linq execution 
	''' </summary>
	''' <remarks>
	''' This property simply creates the required sqlparameters collection on demand 
	''' when the cacheitem class is called
	''' </remarks>
	Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
		Get
			' A fresh list on each call, so adding to it leaves SQLParameters unchanged.
			Dim result As New List(Of SqlParameter)
			result.AddRange(SQLParameters)
			Return result
		End Get
	End Property

End Class

#End Region

End Namespace

Namespace Silos.ClientInvoiceDebitLine
''' <summary>
''' Both methods empty the same twelve CacheItemList collections reached through APSV.DataLayer. The
''' next Get on any of those lists therefore misses and queries the database again.
''' </summary>
Public Class CacheExpiry
	Public Shared Sub ExpireSaveRelatedCache()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceDebitLine.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceDebitLine_List.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceQuery.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceQuery_List.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine_FullList.CacheItemList.Clear()
	End Sub
	''' <summary>
	''' Identical to ExpireSaveRelatedCache, so a delete invalidates exactly what a save does.
	''' </summary>
	Public Shared Sub ExpireDeleteRelatedCache()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_EmailList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_InvoiceWebList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_List.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Search.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_StatementWebList.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoice_Web.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceDebitLine.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceDebitLine_List.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceQuery.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceQuery_List.CacheItemList.Clear()
		GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceSummaryLine_FullList.CacheItemList.Clear()
	End Sub
End Class
End Namespace
