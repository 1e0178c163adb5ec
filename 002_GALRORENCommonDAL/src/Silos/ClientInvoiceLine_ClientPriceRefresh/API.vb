' Runs the client price refresh procedure for an invoice and returns its ProcResult; results are
' never cached here. Execute builds the parameters and opens a connection. While the procedure
' runs it collects PRINT output through Proc_InfoMessage into _infoMessage, which is replaced at
' the start of each call. On success, non-web callers record a web cache expiry. The Finally block
' then attaches the printed text, detaches the handler, expires related cache and closes the
' connection. An outer Finally hides the hourglass whether the call succeeded or threw.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports GALROREN.Common.Helpers

Namespace Silos.ClientInvoiceLine_ClientPriceRefresh

    Public Class API


        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        Private _infoMessage As Text.StringBuilder

        Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "ClientInvoiceLine_ClientPriceRefresh"


        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has the id, so duplicates read as absent.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property


		Public Function [Execute](Optional ClientInvoiceID As Integer? = Nothing, Optional IsPriceRefreshReq As Boolean = False, Optional IsOvernight As Boolean = False, Optional OverrideQueryTimeout As Integer? = Nothing) As Framework.ProcResult

			Dim parameters As New List(Of SqlClient.SqlParameter)

			Dim callingAppName As String = Nothing

			APSV.LastActivityDateTime = DateTime.Now

			Try

				parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID))
				parameters.Add(Helpers.ParameterHelper.CreateParameter("IsPriceRefreshReq", SqlDbType.Bit, ParameterDirection.Input, IsPriceRefreshReq))
				parameters.Add(Helpers.ParameterHelper.CreateParameter("IsOvernight", SqlDbType.Bit, ParameterDirection.Input, IsOvernight))
				Dim _result As New Framework.ProcResult() With {.ProcName = "usp_ProcessClientInvoiceLine_ClientPriceRefresh", .RootName = "ClientInvoiceLine_ClientPriceRefresh", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.PROCESS}
				' Shown inside the outer Try, so the matching hide still runs if anything after it
				' throws.
				APSV.ShowDALHourGlass?.Invoke()

				Dim dc = New Framework.Connection
				Dim cmd = New SqlClient.SqlCommand
				' Taken before the connection opens, so the reported time includes connecting.
				Dim queueTicks As Long = DateTime.Now.Ticks

				_infoMessage = New System.Text.StringBuilder
				Try

					'# open a new db connection for this request
					If Not dc.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						' A failed open reaches the general Catch and is reported as a .NET
						' exception.
						Throw New Exception(dc.ConnectionError)
					End If

					'# create the command object
					cmd.Connection = dc.Conn
					cmd.CommandType = CommandType.StoredProcedure
					' An override wins; otherwise the timeout configured for this procedure is
					' used.
					cmd.CommandTimeout = If(OverrideQueryTimeout Is Nothing, APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessClientInvoiceLine_ClientPriceRefresh), CInt(OverrideQueryTimeout))
					cmd.CommandText = _result.ProcName

					'# add the parameters for this sproc (parameter objects get consumed [orphaned] so we have to re-create them for every call)
					cmd.Parameters.AddRange(parameters.ToArray)

					'# anything PRINTED inside the stored procedure will be caught by this event handler
					AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

					'# execute the stored proc
					cmd.ExecuteNonQuery()


					' This runs only when ExecuteNonQuery returned without throwing, so a failed
					' refresh records no expiry.
					If Not APSV.IsWeb Then

						APSV.DataLayer.DBWebCacheExpiry.Save(21668)

					End If


					_result.Finalise(callingAppName, queueTicks, Nothing, Nothing, Nothing, False)

				Catch sqlEx As SqlClient.SqlException

					_result.Finalise(callingAppName, queueTicks, Nothing, Nothing, sqlEx, False)

				Catch ex As Exception

					_result.Finalise(callingAppName, queueTicks, Nothing, ex, Nothing, False)

				Finally

					' Set in Finally so the printed text is returned whether the call succeeded or
					' failed.
					_result.Information = _infoMessage

					If cmd.Connection IsNot Nothing Then
						'# remove the event handler to avoid memory leak
						RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					End If

					' Related caches are expired after every call, successful or not.
					CacheExpiry.ExpireProcessRelatedCache()

					'# close the connection
					If Not dc Is Nothing Then
						dc.CloseConn()
					End If
					dc.Dispose()

				End Try

				Return _result

			Finally
				APSV.HideDALHourGlass?.Invoke()
			End Try

		End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
            ' Each printed message is added on its own line, in the order the server sends them.
            _infoMessage.AppendLine(e.Message)
        End Sub
    End Class
End Namespace
