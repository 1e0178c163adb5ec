' Reads one destruction certificate through a time-limited in-memory cache, saves its weight, and
' clears related caches after every save. Get first purges expired cache items, then reuses the
' matching item with the latest expiry, or runs the stored procedure, caps the rows, and stores a
' new item in CacheItemList. Save runs the save procedure on its own connection and reads back the
' key. Its Finally block then calls CacheExpiry, which empties this cache and many others, so
' later reads hit the database. Both methods record timing and errors through Finalise instead of
' throwing.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Constants.Enums
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.DestructionCertificate

	Public Class API

		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' BlockingCollection allows concurrent Add and TryTake. CacheExpiry empties the list
		''' reached through APSV.DataLayer.DestructionCertificate.
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of GALROREN.Common.DAL.Silos.DestructionCertificate.CacheItem)
		Friend Property CacheName As String = "DestructionCertificate"

		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True only when exactly one item has this ID; no match or duplicate IDs both give
				' False.
				Return (From item In CacheItemList
				        Where item.CacheItemID = id).Count = 1
			End Get
		End Property 'CacheExists

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' The returned item holds either cached or freshly queried MasterData. Errors are not
		''' thrown; they are recorded on the item through Finalise, and callers check Success.
		''' </summary>
		Public Function [Get](Optional DestructionCertificateID As Integer? = Nothing) As DestructionCertificate.CacheItem
			Dim ci As New DestructionCertificate.CacheItem(DestructionCertificateID)
			ci.ProcName = "usp_GetDestructionCertificate"
			ci.RootName = "DestructionCertificate"
			ci.RootDisplayName = "DestructionCertificate"
			' Stays Nothing and is passed as-is to every Finalise call.
			Dim currentFor As String = Nothing

			APSV.LastActivityDateTime = Date.Now
			Try

				' Remove expired items...
				For i As Integer = 1 To CacheItemList.Count
					Dim item As GALROREN.Common.DAL.Silos.DestructionCertificate.CacheItem = Nothing
					' Count is read once, so each item present at the start is taken once. It is
					' put back only if it has not expired. With three items and one expired, two
					' remain afterwards.
					If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
				Next
				' Find the youngest item...
				For Each item As CacheItem In From cachedItem As CacheItem In CacheItemList
				                              Order By cachedItem.ExpiryDateTime Descending
					' Items are scanned from the latest expiry down, so the first ID match is the
					' freshest one. ExactMatch compares the nullable IDs, so a Nothing argument
					' can match an item cached for Nothing.
					If item.IsMaxRows Then
						If GeneralHelpers.ExactMatch(item.DestructionCertificateID, DestructionCertificateID) Then
							ci = item
							Exit For
						End If
					Else
						If GeneralHelpers.ExactMatch(item.DestructionCertificateID, DestructionCertificateID) Then
							ci = item
							Exit For
						End If
					End If
				Next

				' MasterData is only set when a query succeeds, so Nothing here means no usable
				' cached item was found.
				If ci.MasterData Is Nothing Then
					' Nothing cached or data extends beyond expiry for the cache

					' Set cache expiry
					ci.CacheItemID = Date.Now.Ticks
					' Timeout, cache lifetime and row cap all come from per-procedure settings
					' held by the data layer. CacheItemID takes the current ticks, which makes it
					' a near-unique key for CacheExists.
					ci.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetDestructionCertificate)
					ci.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetDestructionCertificate)
					ci.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetDestructionCertificate)

					Dim conn As New Connection
					Dim comm As SqlCommand
					Dim da As New SqlDataAdapter
					Dim dt As New DataTable

					' Start time handed to Finalise to measure the call.
					Dim TickCount As Long = Date.Now.Ticks

					' Set parameters
					ci.Parameters = ci.SQLParameters

					Try

						' The hourglass is shown only when the database is actually queried. The
						' outer Finally hides it.
						APSV.ShowDALHourGlass?.Invoke()

						' Open conn 
						If Not conn.OpenConn(_appDbCredentials.Server,
															 _appDbCredentials.Database,
															 _appDbCredentials.UserName,
															 _appDbCredentials.Password) Then
							' Turning a failed open into an exception sends it through the Catch
							' blocks, so the error is recorded on ci.
							Throw New Exception(conn.ConnectionError)
						End If

						' Do a typed comm
						comm = New SqlCommand With {
							.Connection = conn.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = ci.QueryTimeout,
							.CommandText = ci.ProcName
						}
						' SQLParameters builds new SqlParameter objects on each access. The ones
						' added to the command are therefore separate from those stored in
						' ci.Parameters.
						comm.Parameters.AddRange(ci.SQLParameters.ToArray)
						da.SelectCommand = comm

						' Fill the table
						dt.BeginLoadData()
						da.Fill(dt)
						dt.EndLoadData()

						'' Return the table and flag IsMaxRows
						If dt.Rows.Count > ci.MaxRows Then
							' If MaxRows is 500 and 520 rows come back, the flag is set and only
							' the first 500 rows are kept.
							ci.IsMaxRows = True

							' Keep only the first MaxRows rows
							dt = (From a In dt.AsEnumerable
							      Take ci.MaxRows.Value).CopyToDataTable

						End If

						' Store the table in the cache item
						ci.MasterData = dt

						' Add the item to the cache
						CacheItemList.Add(ci)

						' Finalise runs after the item is already in the cache, so a cached item
						' exists even if Finalise marks a problem.
						ci.Finalise(currentFor, TickCount)

					Catch ex2 As SqlException
						' SQL errors go in a different Finalise argument slot from other
						' exceptions.
						ci.Finalise(currentFor, TickCount, , , ex2)
					Catch ex As Exception
						ci.Finalise(currentFor, TickCount, , ex)
					Finally
						conn?.CloseConn()
						conn.Dispose()
						da.Dispose()
					End Try

					' A failed load returns here and skips the max-rows handler. If it failed
					' before the Add, nothing was cached.
					If Not ci.Success Then
						Return ci
					End If

				End If

				If ci.IsMaxRows Then
					' Fires for both fresh and cached results that were truncated.
					APSV.HandleDALIsMaxRows?.Invoke(ci)
				End If
				Return ci

			Finally
				APSV.HideDALHourGlass?.Invoke()
			End Try
		End Function 'Get

		''' <summary>
		''' Returns a ProcResult whose ReturnValue holds the key written back by the procedure.
		''' Failures are recorded on it rather than thrown.
		''' </summary>
		Public Function Save(DestructionCertificateID As Integer?, Weight As Decimal?) As ProcResult

			Dim SQLParameters As New List(Of SqlParameter)
			Dim pr As ProcResult
			Dim currentFor As String = Nothing

			APSV.LastActivityDateTime = Date.Now

			Try
				' InputOutput lets the procedure write the record's key back into this same
				' parameter.
				SQLParameters.Add(ParameterHelper.CreateParameter("DestructionCertificateID",
																													SqlDbType.Int, ParameterDirection.InputOutput,
																													DestructionCertificateID))
				SQLParameters.Add(ParameterHelper.CreateParameter("Weight",
																													SqlDbType.Decimal, ParameterDirection.Input,
																													Weight))

				pr = New ProcResult With {
					.ProcName = "usp_SaveDestructionCertificate",
					.RootName = "DestructionCertificate",
					.Parameters = SQLParameters,
					.ProcType = ProcType.SAVE
				}

				APSV.ShowDALHourGlass?.Invoke()

				Dim conn As New Connection
				Dim comm As SqlCommand
				Dim TickCount As Long = Date.Now.Ticks

				Try

					' Open conn
					If Not conn.OpenConn(_appDbCredentials.Server,
														 _appDbCredentials.Database,
														 _appDbCredentials.UserName,
														 _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If

					' Do a typed comm
					comm = New SqlCommand With {.Connection = conn.Conn,
																			.CommandType = CommandType.StoredProcedure,
																			.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveDestructionCertificate),
																			.CommandText = pr.ProcName
																			}
					' The timeout comes from the save procedure's own setting, not the read
					' procedure's.
					comm.Parameters.AddRange(SQLParameters.ToArray)

					' Execute
					comm.ExecuteNonQuery()

					'' Get the PK in case we want to do anything with it
					If comm.Parameters("@DestructionCertificateID").Value Is DBNull.Value Then
						' A missing key is treated as a failure and recorded on pr by the general
						' Catch.
						Throw New Exception("No value was returned for DestructionCertificateID")
					End If
					pr.ReturnValue = comm.Parameters("@DestructionCertificateID").Value

					' Update cache expiry for this type on this server
					If Not APSV.IsWeb Then
						' Skipped when running as the web application.
						APSV.DataLayer.DBWebCacheExpiry.Save(19106)
					End If

					' Marks the result complete only after the key has been read.
					pr.Finalise(currentFor, TickCount)

				Catch ex As SqlException
					pr.Finalise(currentFor, TickCount, , , ex)
				Catch ex As Exception
					pr.Finalise(currentFor, TickCount, , ex)
				Finally
					' Expire cache for this silo
					CacheExpiry.ExpireSaveRelatedCache()
					' The cache clearing just above runs on both success and failure; the
					' connection is closed after it.
					conn?.CloseConn()
					conn.Dispose()
				End Try

				Return pr

			Finally
				APSV.HideDALHourGlass?.Invoke()
			End Try

		End Function 'Save

	End Class ' API

	''' <summary>
	''' Clears the cache lists of 27 silos, this one included, so the next Get on any of them
	''' queries the database again.
	''' </summary>
	Public Class CacheExpiry

		''' <summary>
		''' Expire caches on save.
		''' </summary>
		''' <remarks></remarks>
		Public Shared Sub ExpireSaveRelatedCache()

			APSV.DataLayer.Asset_DispatchOrderProcessing.CacheItemList.Clear()
			APSV.DataLayer.Asset_Search.CacheItemList.Clear()
			APSV.DataLayer.Asset_StockTakeSearch.CacheItemList.Clear()
			APSV.DataLayer.Asset_StocktakeSimpleSearch.CacheItemList.Clear()
			APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
			APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
			APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
			APSV.DataLayer.ClientInvoiceLine_TonneDestroyed.CacheItemList.Clear()
			APSV.DataLayer.DestructionCertificate.CacheItemList.Clear()
			APSV.DataLayer.DestructionCertificate_List.CacheItemList.Clear()
			APSV.DataLayer.DestructionCertificate_WebList.CacheItemList.Clear()
			APSV.DataLayer.FileRef_OrphanList.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_AssetSerialNoList.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_ByAssetID.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_CheckInEditor.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_OperativeDestructionList.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_ProcessingDestructionList.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_RepatriationTransferList.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_ServiceContractTransferList.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_SimpleList.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_StockLayerStockLocationEditor.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()

		End Sub

	End Class ' CacheExpiry

	''' <summary>
	''' A cache entry keyed by the nullable certificate ID; the base class supplies the data,
	''' expiry, and result fields.
	''' </summary>
	Public Class CacheItem
		Inherits GALROREN.Common.DAL.Framework.CacheItem

		Public Property DestructionCertificateID As Integer?

		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				' A new list and parameter are built on each read, so one command never shares
				' SqlParameter instances with another.
				Return (New List(Of SqlParameter) From {ParameterHelper.CreateParameter("DestructionCertificateID",
			                                                                          SqlDbType.Int, ParameterDirection.Input,
			                                                                          DestructionCertificateID)})

			End Get
		End Property

		Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
			Get
				' Returns a separate copy of the parameters, so callers can add to it without
				' affecting other lists.
				Dim SQLParameters As New List(Of SqlParameter)
				SQLParameters.AddRange(Me.SQLParameters)
				Return SQLParameters
			End Get
		End Property

		Public Sub New()
			MyBase.New()
		End Sub

		Public Sub New(DestructionCertificateID As Integer?)
			Me.DestructionCertificateID = DestructionCertificateID
		End Sub

	End Class ' CacheItem

	''' <summary>
	''' Names of the columns in a destruction certificate row, each string equal to its identifier.
	''' </summary>
	Public Module Fields
		Public ASSETQTY As String = "ASSETQTY"

		Public ASSETTYPENAME As String = "ASSETTYPENAME"

		Public CERTIFICATENO As String = "CERTIFICATENO"

		Public CERTIFICATENOTEXT As String = "CERTIFICATENOTEXT"

		Public CONSIGNMENTCLIENTMAINPHONENO As String = "CONSIGNMENTCLIENTMAINPHONENO"

		Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"

		Public DESTROYEDDATE As String = "DESTROYEDDATE"

		Public DESTRUCTIONCERTIFICATEID As String = "DESTRUCTIONCERTIFICATEID"

		Public DOCUMENTCONTROLTEXT As String = "DOCUMENTCONTROLTEXT"

		Public EWCCODE As String = "EWCCODE"

		Public SIGNATUREIMAGE As String = "SIGNATUREIMAGE"

		Public WEEECONTACTNAME As String = "WEEECONTACTNAME"

		Public WEEECONTACTPOSITION As String = "WEEECONTACTPOSITION"

		Public WEIGHT As String = "WEIGHT"

		Public CONSIGNMENTCLIENTFULLADDRESS As String = "CONSIGNMENTCLIENTFULLADDRESS"

		Public SIGNEDTEXT As String = "SIGNEDTEXT"

		Public SIGNEDBYUSERDISPLAYNAME As String = "SIGNEDBYUSERDISPLAYNAME"

		Public WEIGHTTEXT As String = "WEIGHTTEXT"

		Public ISSIGNED As String = "ISSIGNED"

		Public ASSETFILEREFID As String = "ASSETFILEREFID"

		Public CERTIFICATEFILEREFID As String = "CERTIFICATEFILEREFID"

		Public CERTIFICATEFILENAMEPREFIX As String = "CERTIFICATEFILENAMEPREFIX"

		Public ISUNSIGNED As String = "ISUNSIGNED"

		Public DESTRUCTIONCERTIFICATESTATUSNAME As String = "DESTRUCTIONCERTIFICATESTATUSNAME"

		Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

		Public ISWEEE As String = "ISWEEE"

		Public PERMITNO As String = "PERMITNO"
	End Module

End Namespace 'GALROREN.Common.DAL.Silos.DestructionCertificate
