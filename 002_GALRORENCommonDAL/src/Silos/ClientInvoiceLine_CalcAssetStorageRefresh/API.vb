Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports GALROREN.Common.Helpers

Namespace Silos.ClientInvoiceLine_CalcAssetStorageRefresh

''' <summary>
''' Runs the asset storage refresh procedure, which takes no parameters. Nothing is added to
''' CacheItemList here.
''' </summary>
Public Class API
		Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

		Private _infoMessage As Text.StringBuilder

        Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "ClientInvoiceLine_CalcAssetStorageRefresh"

		Public Sub New(appDbCredentials As Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

        ''' <summary>
        ''' True only when exactly one item has this id, so duplicates give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

		Public Function [Execute](Optional OverrideQueryTimeout As Integer? = Nothing) As Framework.ProcResult

			Dim parameters As New List(Of SqlClient.SqlParameter)

			' This is always Nothing here, so Finalise reports the call as a Web Service trigger.
			Dim callingAppName As String = Nothing

			APSV.LastActivityDateTime = DateTime.Now

			Try

				' The parameter list stays empty but is still recorded on the result.
				Dim _result As New Framework.ProcResult() With {.ProcName = "usp_ProcessClientInvoiceLine_CalcAssetStorageRefresh", .RootName = "ClientInvoiceLine_CalcAssetStorageRefresh", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.PROCESS}
				APSV.ShowDALHourGlass?.Invoke()

				Dim dc = New Framework.Connection
				Dim cmd = New SqlClient.SqlCommand
				' Taken before the connection opens, so the reported time includes connecting.
				Dim queueTicks As Long = DateTime.Now.Ticks
				_infoMessage = New System.Text.StringBuilder

				Try

					'# open a new db connection for this request
					If Not dc.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(dc.ConnectionError)
					End If

					'# create the command object
					cmd.Connection = dc.Conn
					cmd.CommandType = CommandType.StoredProcedure
					' An explicit override takes precedence over the configured timeout for this
					' silo.
					cmd.CommandTimeout = If(OverrideQueryTimeout Is Nothing, APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessClientInvoiceLine_CalcAssetStorageRefresh), CInt(OverrideQueryTimeout))
					cmd.CommandText = _result.ProcName

					'# add the parameters for this sproc (parameter objects get consumed [orphaned] so we have to re-create them for every call)
					cmd.Parameters.AddRange(parameters.ToArray)

					'# anything PRINTED inside the stored procedure will be caught by this event handler
					'# Note that PRINT is a debugging tool and only has a max buffer size of 8000 characters per call
					'# (multiple print statements store content in the same buffer)

					'# this event is raised when the stored procedure PRINTS a discrete message (message blocks are discrete, not concatenated e.g. PRINT = success, PRINT = failed)
					AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

					'# execute the stored proc
					cmd.ExecuteNonQuery()


					' Unlike the price refresh, no web cache expiry record is saved here.
					_result.Finalise(callingAppName, queueTicks, Nothing, Nothing, Nothing, False)

				Catch sqlEx As SqlClient.SqlException

					_result.Finalise(callingAppName, queueTicks, Nothing, Nothing, sqlEx, False)

				Catch ex As Exception

					_result.Finalise(callingAppName, queueTicks, Nothing, ex, Nothing, False)

				Finally

					_result.Information = _infoMessage

					If cmd.Connection IsNot Nothing Then
						'# remove the event handler to avoid memory leak
						RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					End If

					' CacheExpiry resolves to this silo's own class, which clears nothing.
					CacheExpiry.ExpireProcessRelatedCache()

					'# close the connection
					If Not dc Is Nothing Then
						dc.CloseConn()
					End If
					dc.Dispose()

				End Try

				Return _result

			Finally
				' This runs even when opening the connection throws.
				APSV.HideDALHourGlass?.Invoke()
			End Try

		End Function

		Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
			_infoMessage.AppendLine(e.Message)
		End Sub


	End Class

End Namespace
