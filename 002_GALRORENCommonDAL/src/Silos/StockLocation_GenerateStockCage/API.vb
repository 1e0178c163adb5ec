' Runs the stored procedure usp_ProcessStockLocation_GenerateStockCage with optional filter inputs
' and reports the outcome through a ProcResult. Execute builds the parameter list and, when a
' WebUID is given, checks the user's security before opening a connection and running the
' procedure. While the command runs, Proc_InfoMessage copies server info messages into
' _infoMessage. Each call replaces that builder and then attaches it to the result.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Constants

Namespace Silos.StockLocation_GenerateStockCage

	Public Class API

#Region "Private Variables"
		''' <summary>
		''' Set once in the constructor and read only when Execute opens its connection.
		''' </summary>
		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' Execute replaces this builder on each call, and Proc_InfoMessage appends to it.
		''' </summary>
		Dim _infoMessage As Text.StringBuilder

#End Region

#Region "Properties"
		Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "StockLocation_GenerateStockCage"

		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True only when exactly one item has the id, so both zero matches and duplicates
				' give False. For example, two items with id 5 give a Count of 2 and return False.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

#End Region

#Region "New"
		''' <summary>
		''' Populate the API object with valid db connection settings.
		''' </summary>
		''' <param name="appDbCredentials">Valid db connection settings as defined in an object of AppDBCredentials type</param>
		Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

#End Region

#Region "Execute"
		''' <param name="WebUID">This parameter must be populated if its called from the web, otherwise leave it empty. It is an identifier of the logged in user</param>
		''' <returns>ProcResult</returns>
		Public Function Execute(Optional AssetID As Integer? = Nothing,
								Optional AssetMatchTypeID As Integer? = Nothing,
								Optional AssetModelID As Integer? = Nothing,
								Optional AssetTypeID As Integer? = Nothing,
								Optional ConsignmentClientID As Integer? = Nothing,
								Optional HasCheckInPhoto As Boolean = Nothing,
								Optional LayerCount As Integer? = Nothing,
								Optional LocationID As Integer? = Nothing,
								Optional ParentStockLocationName As String = Nothing,
								Optional SalesOrderID As Integer? = Nothing,
								Optional ServiceContractID As Integer? = Nothing,
								Optional OwnerClientID As Integer? = Nothing,
								Optional ReturnReasonID As Integer? = Nothing,
								 Optional WebUID As Integer? = Nothing
													) As ProcResult

			Dim retVal As ProcResult
			Dim ls_params As New List(Of SqlParameter)
			Dim ls_WebUser As String = Nothing

			' The activity time is stamped before any work, so even calls that return early or
			' fail still update it.
			Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

			Try
				'add parameters to objects
				ls_params.Add(ParameterHelper.CreateParameter("AssetID", SqlDbType.Int, ParameterDirection.Input, AssetID))
				ls_params.Add(ParameterHelper.CreateParameter("AssetMatchTypeID", SqlDbType.Int, ParameterDirection.Input, AssetMatchTypeID))
				ls_params.Add(ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID))
				ls_params.Add(ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID))
				ls_params.Add(ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))
				' HasCheckInPhoto is a plain Boolean, so its Nothing default becomes False and the
				' procedure receives False rather than NULL.
				ls_params.Add(ParameterHelper.CreateParameter("HasCheckInPhoto", SqlDbType.Bit, ParameterDirection.Input, HasCheckInPhoto))
				ls_params.Add(ParameterHelper.CreateParameter("LayerCount", SqlDbType.Int, ParameterDirection.Input, LayerCount))
				ls_params.Add(ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID))
				ls_params.Add(ParameterHelper.CreateParameter("ParentStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, ParentStockLocationName))
				ls_params.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
				ls_params.Add(ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID))
				ls_params.Add(ParameterHelper.CreateParameter("OwnerClientID", SqlDbType.Int, ParameterDirection.Input, OwnerClientID))
				ls_params.Add(ParameterHelper.CreateParameter("ReturnReasonID", SqlDbType.Int, ParameterDirection.Input, ReturnReasonID))
				retVal = New ProcResult With {
					.ProcName = "usp_ProcessStockLocation_GenerateStockCage",
					.RootName = "StockLocation_GenerateStockCage",
					.Parameters = ls_params,
					.ProcType = Enums.ProcType.PROCESS
				}

				' In web mode a call without WebUID is finalised at once. It is the only path that
				' passes True as the last Finalise argument.
				If Common.Helpers.APSV.IsWeb AndAlso Not WebUID.HasValue Then
					retVal.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
					Return retVal
				End If

				If WebUID.HasValue Then
					'normal securitycheck
					Dim securityResult = Common.Helpers.APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
					If Not securityResult.Success Then
						retVal.Finalise(ls_WebUser, Nothing, securityResult.ExtendedErrorMessage, Nothing, Nothing, False)
						Return retVal
					End If
					' Row 0 of the security lookup supplies the composite user name passed to
					' every later Finalise call. The same row also supplies the role id used in
					' the next check.
					ls_WebUser = securityResult.Data.Rows(0).Field(Of String)(Silos.DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

					'base security check
					Dim securityResult2 = Common.Helpers.APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(523, securityResult.Data.Rows(0).Field(Of Integer)(Silos.DBUser_DALSecurity.Fields.USERROLEID))
					If Not securityResult2.Success Then
						retVal.Finalise(ls_WebUser, Nothing, securityResult2.ExtendedErrorMessage, Nothing, Nothing, False)
						Return retVal
					End If
					' A successful but empty result means the role lacks permission, and the call
					' stops here.
					If Common.Helpers.GeneralHelpers.IsEmpty(securityResult2.Data) Then
						retVal.Finalise(ls_WebUser, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
						Return retVal
					End If
				End If

				' The hourglass is shown only after security passes. The outer Finally hides it on
				' every exit from the outer Try, including the early returns above.
				Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

				Dim oconn As New Connection
				Dim oraCommand As New SqlCommand
				' The start ticks are passed to Finalise so the result can measure elapsed time.
				Dim ticksStarted As Long = DateTime.Now.Ticks
				_infoMessage = New Text.StringBuilder
				Try
					' If the connection fails to open, the thrown exception lands in the general
					' Catch below, carrying the connection's error text.
					If Not oconn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(oconn.ConnectionError)

					oraCommand.Connection = oconn.Conn
					oraCommand.CommandType = CommandType.StoredProcedure
					oraCommand.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessStockLocation_GenerateStockCage)
					oraCommand.CommandText = retVal.ProcName
					oraCommand.Parameters.AddRange(ls_params.ToArray)

					'capture the info messages from the SP to log error
					AddHandler oraCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage

					oraCommand.ExecuteNonQuery()

					If Not Common.Helpers.APSV.IsWeb Then
						' The expiry is saved only outside web mode.
						Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(20473)
					End If

					retVal.Finalise(ls_WebUser, ticksStarted, Nothing, Nothing, Nothing, False)
				Catch ex As SqlException
					' A SqlException goes in the fifth Finalise argument and any other exception
					' in the fourth, so the result can tell them apart.
					retVal.Finalise(ls_WebUser, ticksStarted, Nothing, Nothing, ex, False)
				Catch ex As Exception
					retVal.Finalise(ls_WebUser, ticksStarted, Nothing, ex, Nothing, False)
				Finally
					' Info messages gathered so far are attached whether the procedure succeeded
					' or failed.
					retVal.Information = _infoMessage
					' The handler is detached so the connection stops calling back into this
					' instance.
					If oraCommand.Connection IsNot Nothing Then RemoveHandler oraCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage

					' Process-related cache is expired after every attempt, including failed ones.
					CacheExpiry.ExpireProcessRelatedCache()

					If oconn IsNot Nothing Then oconn.CloseConn()
					oconn.Dispose()
				End Try
			Finally
				Common.Helpers.APSV.HideDALHourGlass?.Invoke()
			End Try

			Return retVal

		End Function
#End Region

#Region "Info Message"

		''' <summary>
		''' Appends each server message on its own line to the builder that belongs to the current
		''' Execute call.
		''' </summary>
		Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
			_infoMessage.AppendLine(e.Message)
		End Sub
#End Region

	End Class

End Namespace
