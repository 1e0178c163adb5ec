' Fetches credit-line rows for one client invoice through a stored procedure and caches each
' fetched table in memory, keyed by the invoice ID. API.Get prunes expired entries and reuses the
' first surviving match. Only on a miss does it open a connection, fill a DataTable, trim it to
' the configured row limit and store the new entry. CacheItem carries the filter value and turns
' it into the procedure's parameter on demand.
Imports System.Collections.Concurrent
Imports System.Transactions
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.Helpers


Namespace Silos.ClientInvoiceCreditLine_List

Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials
	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "ClientInvoiceCreditLine_List"

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	''' <summary>
	''' Default indexer: api(id) is True only when exactly one cached entry has that CacheItemID;
	''' zero or several matches give False.
	''' </summary>
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Return (From i In CacheItemList Where i.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Function [Get](Optional ClientInvoiceID As Integer? = Nothing) As CacheItem
		Dim result As New CacheItem(ClientInvoiceID) With {.ProcName = "usp_GetClientInvoiceCreditLine_List",  .RootName = "ClientInvoiceCreditLine_List",  .RootDisplayName = "ClientInvoiceCreditLine_List"}
    	Dim fullProcName As String = Nothing
	
		APSV.LastActivityDateTime = DateTime.Now
		Try
			' Count is read once, so the loop takes as many entries as were present at the start
			' and puts back only those whose ExpiryDateTime is still in the future.
			For i As Integer = 1 To CacheItemList.Count
				Dim CacheItem1 As CacheItem = Nothing
				If CacheItemList.TryTake(CacheItem1) AndAlso CacheItem1.ExpiryDateTime > Date.Now Then CacheItemList.Add(CacheItem1)
			Next

        	' Entries are scanned latest-expiry first, and both branches accept any ID match, so
        	' among entries for the same invoice the one expiring last is reused.
        	For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
				' is a valid cache item if the last retrieval set max rows yes and all the parameters match
				' or in the case of a non max rows cache item, parameters directly match
				If item.IsMaxRows = True AndAlso
								GeneralHelpers.ExactMatch(item.ClientInvoiceID, ClientInvoiceID) Then
					' Use the max rows item
					result = item
					Exit For
				ElseIf GeneralHelpers.ExactMatch(item.ClientInvoiceID, ClientInvoiceID) Then
					result = item
					Exit For	
				End If
			Next
	
			' Entries are cached only after a successful fill, so a reused entry already has
			' MasterData and Nothing here marks a cache miss.
			If result.MasterData Is Nothing Then
				result.CacheItemID = DateTime.Now.Ticks
				result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoiceCreditLine_List)
				result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoiceCreditLine_List)
				result.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoiceCreditLine_List)
				Dim conn As New Connection
				Dim objCommand As SqlCommand,
						objAdapter As New SqlDataAdapter,
						objTable As New DataTable 'create new data table
				Dim StartTime As Long = DateTime.Now.Ticks

        	 	' Parameters keeps one set for the result while the command gets another fresh
        	 	' set. SQLParameters builds new SqlParameter objects on each access, and one
        	 	' SqlParameter cannot belong to two command collections.
        	 	result.Parameters = result.SQLParameters

				Try
					APSV.ShowDALHourGlass?.Invoke()
					If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)
					objCommand = New SqlCommand() With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
          		 	objCommand.Parameters.AddRange(result.SQLParameters.ToArray())
					objAdapter.SelectCommand = objCommand
			
					objTable.BeginLoadData()
					objAdapter.Fill(objTable)
					objTable.EndLoadData()
          		 
					' Example: with MaxRows 500 and 620 rows returned, the first 500 rows are
					' copied into a new table and IsMaxRows is set, which later triggers
					' HandleDALIsMaxRows.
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
					conn?.CloseConn()
					conn.Dispose()
					objAdapter.Dispose
				End Try

				' A failed result returns here without the max-rows handler; the outer Finally
				' still runs.
				If result.Success = False Then Return result
			End If

			If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)
			Return result
		Finally
			APSV.HideDALHourGlass?.Invoke()
		End Try
	
	End Function


End Class

#Region "Cache Item Object"
Public Class CacheExpiry


End Class

Public Class CacheItem
	Inherits Common.DAL.Framework.CacheItem
  
	Public Property ClientInvoiceID As Integer?

  
	''' <summary>
	''' Rebuilt on every access: a single Int input named ClientInvoiceID carrying the filter, which
	''' may be Nothing.
	''' </summary>
	ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Return New List(Of SqlParameter)	From {
													CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID)}
  
		End Get
	End Property

	Public ReadOnly Property LinqParameters As List(Of SqlParameter)
		Get
			'This is required to automatically generate other fields as sql parameters for cache filtering in Linq
			Dim list As New List(Of SqlParameter)
			list.AddRange(SQLParameters)
	
			Return list
		End Get
	End Property

	Public Sub New()

	End Sub

  
	Public Sub New(ClientInvoiceID As Integer?)
		Me.ClientInvoiceID = ClientInvoiceID
  
	End Sub

End Class

#End Region

#Region "Fields"
Public Module Fields
  
	Public CLIENTINVOICECREDITLINEID As String = "CLIENTINVOICECREDITLINEID"
	Public CLIENTINVOICEID As String = "CLIENTINVOICEID"
	Public INVOICELINENO As String = "INVOICELINENO"
	Public ITEMPRICE As String = "ITEMPRICE"
	Public ITEMQTY As String = "ITEMQTY"
	Public LINEPRICEEXCVAT As String = "LINEPRICEEXCVAT"
	Public NCRREF As String = "NCRREF"
	Public LINETYPENAME As String = "LINETYPENAME"
	Public SHORTDESCRIPTION As String = "SHORTDESCRIPTION"
	Public STATEMENTVERSIONNO As String = "STATEMENTVERSIONNO"
	Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
	Public RELATEDCLIENTINVOICESUMMARYLINENO As String = "RELATEDCLIENTINVOICESUMMARYLINENO"
	Public ISFUTUREVERSION As String = "ISFUTUREVERSION"
	Public CLIENTID As String = "CLIENTID"
  
End Module
#End Region


End Namespace
