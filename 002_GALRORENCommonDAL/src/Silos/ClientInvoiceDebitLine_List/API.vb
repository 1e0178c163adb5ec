Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ClientInvoiceDebitLine_List
'''<summary>
''' This class manages the caching of parameterised sprocs 
''' </summary>
Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials

	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

	Friend Property CacheName As String = "ClientInvoiceDebitLine_List"

	''' <summary>
	''' This method indicates whether an item in the cacheitemlist with a matching cacheitemid exists 
	''' </summary>
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' True only when exactly one entry matches. No match and duplicate CacheItemIDs both
			' give False.
			Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property
	Public Sub New(appDbCredentials As AppDBCredentials)
	  _appDbCredentials = appDbCredentials
	End Sub

	''' <summary>
	''' This function returns a cacheitem object and executes the sproc internally when required 
	''' </summary>
	Public Function [Get](Optional ClientInvoiceID As Integer? = Nothing) As CacheItem

		Dim resultItem As New CacheItem(ClientInvoiceID)
		resultItem.ProcName = "usp_GetClientInvoiceDebitLine_List"
		resultItem.RootName = "ClientInvoiceDebitLine_List"
		resultItem.RootDisplayName = "ClientInvoiceDebitLine_List"
        Dim auditID As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

		' The Finally hides the hourglass on every return path, including cache hits where it was
		' never shown.
		Try
			'remove expired cache 
			For i As Integer = 1 To CacheItemList.Count
				Dim ci As CacheItem = Nothing
				If CacheItemList.TryTake(ci) AndAlso Not ci.ExpiryDateTime <= Date.Now Then CacheItemList.Add(ci)
			Next

			'check nonmaxrows cache exists 
			For Each ci In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
				' Both branches reuse any entry whose ClientInvoiceID matches, so a truncated
				' result is served again until it expires.
				If ci.IsMaxRows Then
					If Not GeneralHelpers.ExactMatch(ci.ClientInvoiceID, ClientInvoiceID) Then
						Continue For
					Else
						resultItem = ci
						Exit For
					End If
				Else
					If GeneralHelpers.ExactMatch(ci.ClientInvoiceID, ClientInvoiceID) Then
						resultItem = ci
						Exit For
					End If
				End If
			Next

			'add to cacheitemlist 
			If resultItem.MasterData Is Nothing Then

				' Ticks give a new id per load. Two loads in the same tick would share one.
				resultItem.CacheItemID = DateTime.Now.Ticks
				resultItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoiceDebitLine_List)
				resultItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoiceDebitLine_List)
				resultItem.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoiceDebitLine_List)

				Dim dbConn As New GALROREN.Common.DAL.Framework.Connection
				Dim objComm As SqlCommand
				Dim adp As New SqlDataAdapter
				Dim data As New DataTable
				Dim start As Long = DateTime.Now.Ticks

				'populate parameters - do this first so that they are available for logging calls
				resultItem.Parameters = resultItem.SQLParameters

				Try
					APSV.ShowDALHourGlass?.Invoke()

					' This exception is caught below and recorded by Finalise, not thrown to the
					' caller.
					If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New System.Exception(dbConn.ConnectionError)

					objComm = New SqlCommand() With
					{
						.Connection = dbConn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = resultItem.QueryTimeout,
						.CommandText = resultItem.ProcName
					}

					' The command gets its own fresh set, separate from the one kept in
					' Parameters.
					objComm.Parameters.AddRange(resultItem.SQLParameters.ToArray)

					Dim rowCount As Integer
					adp.SelectCommand = objComm
					data.BeginLoadData()
					adp.Fill(data)
					data.EndLoadData()
					rowCount = data.Rows.Count

					'check for max rows 
					If rowCount > resultItem.MaxRows Then
						resultItem.IsMaxRows = True
						data = data.AsEnumerable.Take(resultItem.MaxRows).CopyToDataTable
					End If

					' Cached only after a successful fill, so a failed load is retried on the next
					' call.
					resultItem.MasterData = data
					CacheItemList.Add(resultItem)

					resultItem.Finalise(auditID, start)

				Catch sqlex As SqlException
					resultItem.Finalise(auditID, start, , , sqlex)
				Catch ex As Exception
					resultItem.Finalise(auditID, start, , ex)
				Finally
					If dbConn IsNot Nothing Then dbConn.CloseConn()
					dbConn.Dispose()
					adp.Dispose()
				End Try

				' A failed load skips the max-rows handler and is returned with its error.
				If resultItem.Success = False Then Return resultItem

			End If

			' Also runs on cache hits, so callers are told each time a truncated result is served.
			If resultItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(resultItem)

			Return resultItem

		Finally
			APSV.HideDALHourGlass?.Invoke()
		End Try

  End Function

End Class
#Region " Cache "
Public Class CacheExpiry
End Class
#End Region
#Region " 	CacheItem Class "
''' <summary>
''' This class represents a single item in the cache
''' </summary>
Public Class CacheItem
	Inherits GALROREN.Common.DAL.Framework.CacheItem

	Public Property ClientInvoiceID As Integer?

	''' <summary>
	''' This property provides access to the sprocs parameters for command execution 
	''' </summary>
	''' <remarks>
	''' This property simply creates the required sqlparameters collection on demand 
	''' when the cacheitem class is called
	''' </remarks>
	Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
		Get
			Return New List(Of SqlParameter) From {
				ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID)
			}
		End Get
	End Property

	''' <summary>
	''' This property provides access to the sprocs parameters for linq execution 
	''' </summary>
	''' <remarks>
	''' This property simply creates the required sqlparameters collection on demand 
	''' when the cacheitem class is called
	''' </remarks>
	Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
		Get
			Dim result As New List(Of SqlParameter)
			result.AddRange(SQLParameters)
			Return result
		End Get
	End Property

	Public Sub New()
	End Sub
	Public Sub New(ClientInvoiceID As Integer?)
		Me.ClientInvoiceID = ClientInvoiceID
	End Sub
End Class
#End Region

#Region " Fields "
Public Module Fields
	Public CLIENTINVOICEDEBITLINEID As String = "CLIENTINVOICEDEBITLINEID"
	Public CLIENTINVOICEID As String = "CLIENTINVOICEID"
	Public INVOICELINENO As String = "INVOICELINENO"
	Public ITEMPRICE As String = "ITEMPRICE"
	Public ITEMQTY As String = "ITEMQTY"
	Public LINEPRICEEXCVAT As String = "LINEPRICEEXCVAT"
	Public LINETYPENAME As String = "LINETYPENAME"
	Public SHORTDESCRIPTION As String = "SHORTDESCRIPTION"
	Public STATEMENTVERSIONNO As String = "STATEMENTVERSIONNO"
	Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
	Public ISFUTUREVERSION As String = "ISFUTUREVERSION"
	Public CLIENTID As String = "CLIENTID"
End Module
#End Region
End Namespace
