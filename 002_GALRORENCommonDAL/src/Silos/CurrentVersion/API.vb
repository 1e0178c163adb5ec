' Reads the current version through one stored procedure and keeps the result in an in-memory
' cache of CacheItem objects, and writes a new version through a second procedure. Get drops
' expired items from CacheItemList and reuses the newest one left. Only when none is left does it
' open a connection, fill a DataTable, cap it at MaxRows and add the item to the cache. Save sends
' the three version numbers, reads MajorVersion back and then calls CacheExpiry. Both methods
' stamp LastActivityDateTime, wrap the database work in the show and hide hourglass callbacks, and
' record connection and command errors through Finalise.
Imports Microsoft.Data

Namespace Silos.CurrentVersion
Public Class API

#Region " Module Level "

	''' <summary>
	''' Server, database and login that every connection opened by Get and Save uses.
	''' </summary>
	Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

#End Region 'Module Level

#Region " Constructors "

	Public Sub New(appDbCredentials As Framework.AppDBCredentials)
		Me._appDbCredentials = appDbCredentials
	End Sub

#End Region 'Constructors

#Region " Cache "

    ''' <summary>
    ''' The collection's default backing store is a queue, so TryTake removes from the front and Add
    ''' appends to the back. That lets the expiry loop in Get visit each item exactly once.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "CurrentVersion"

    ''' <summary>
    ''' True only when exactly one cached item has the id, so two items with the same id give False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region 'Cache

#Region " General "

	''' <summary>
	''' Returns a cached item while one is unexpired, and otherwise queries the database and caches
	''' the new result. A failed query is returned without being cached.
	''' </summary>
	Public Function [Get]() As CacheItem
        ' MasterData starts as Nothing, and the check after the cache scan relies on that to tell
        ' a miss from a hit.
        Dim thisInstance As New CacheItem With {
            .ProcName = "usp_System_GetCurrentVersion",
            .RootName = "CurrentVersion",
            .RootDisplayName = "CurrentVersion"
        }
		Dim lastExecutedDALSQL As String = Nothing
		Common.Helpers.APSV.LastActivityDateTime = DateTime.Now
		Try
			'remove expired items
			For i As Integer = 1 To Me.CacheItemList.Count
				Dim item As CacheItem = Nothing
				' The loop bound is read once, so each item is taken once and put back only if it
				' has not yet expired. For example, three items with one expired leave two.
				If Me.CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then Me.CacheItemList.Add(item)
			Next

			'retrieve most recent notexpired item
			For Each item In Me.CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
				' Only the first item in descending expiry order is used, which is the one that
				' expires last.
				thisInstance = item
				Exit For
			Next

			'if the item doesnt exist (or it expired and was removed above)
			If thisInstance.MasterData Is Nothing Then

				' The creation time in ticks serves as the item id that CacheExists looks up.
				thisInstance.CacheItemID = DateTime.Now.Ticks
				' Timeout, cache lifetime and row cap are looked up per procedure from the data
				' layer settings.
				thisInstance.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_GetCurrentVersion)
				thisInstance.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_System_GetCurrentVersion)
				thisInstance.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_System_GetCurrentVersion)

				Dim _dbConn As New Framework.Connection
				Dim _cmd As SqlClient.SqlCommand
				Dim _da As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter
				Dim _dt As DataTable = New DataTable

				Dim startTicks As Long = DateTime.Now.Ticks
				' SQLParameters builds a new empty list on every read, so Parameters holds a
				' different list from the one added to the command.
				thisInstance.Parameters = thisInstance.SQLParameters
				Try

					' The matching hide call runs in the outer Finally, so it also runs on cache
					' hits, where show was never called.
					Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

					'open
					If Not _dbConn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then Throw New Exception(_dbConn.ConnectionError)

					'create a sql command
					_cmd = New SqlClient.SqlCommand With {
							.Connection = _dbConn.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = thisInstance.QueryTimeout,
							.CommandText = thisInstance.ProcName
						}

					'import the parameters into the sp
					_cmd.Parameters.AddRange(thisInstance.SQLParameters.ToArray)

					'assign command to adapter
					_da.SelectCommand = _cmd

					'execute the sp and fill the datatable
					_dt.BeginLoadData()
					_da.Fill(_dt)
					_dt.EndLoadData()

					' check for too many rows returned and truncate if nec
					Dim rowCount As Integer = _dt.Rows.Count
                    ' MaxRows is nullable. When it is Nothing, the comparison is not true and
                    ' nothing is cut. With 1200 rows and MaxRows 1000, IsMaxRows is set and the
                    ' first 1000 rows are copied into a new table.
                    If rowCount > thisInstance.MaxRows Then
                        thisInstance.IsMaxRows = True
                        _dt = _dt.AsEnumerable.Take(thisInstance.MaxRows.Value).CopyToDataTable
                    End If

                    thisInstance.MasterData = _dt
					' Items are cached only on the success path, so failures are retried on the
					' next call.
					Me.CacheItemList.Add(thisInstance)

					thisInstance.Finalise(lastExecutedDALSQL, startTicks, Nothing, Nothing, Nothing, False)

				Catch ex As SqlClient.SqlException
					' SQL errors and other exceptions go to Finalise in separate argument slots.
					thisInstance.Finalise(lastExecutedDALSQL, startTicks, Nothing, Nothing, ex, False)

				Catch ex As Exception
					thisInstance.Finalise(lastExecutedDALSQL, startTicks, Nothing, ex, Nothing, False)

				Finally
					_dbConn?.CloseConn()
					_dbConn.Dispose()
					_da.Dispose()
				End Try


				' problem with fetching the CurrentVersion?
                If thisInstance.Success = False Then Return thisInstance
			End If

            ' This also runs for a cached hit, so the handler fires on every Get that returns a
            ' truncated item, not just the first.
            If thisInstance.IsMaxRows Then Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(thisInstance)
			Return thisInstance

		Finally
			Common.Helpers.APSV.HideDALHourGlass?.Invoke()
		End Try

	End Function

#End Region 'General

#Region " Save "

	''' <summary>
	''' Sends the three version numbers and returns the MajorVersion value the procedure passes back
	''' in ReturnValue.
	''' </summary>
	Public Function Save(BuildVersion As Integer?, MajorVersion As Integer?, MinorVersion As Integer?) As Framework.ProcResult

		' objects
		Dim params As New List(Of SqlClient.SqlParameter)

		' working variables
		Dim lastExecutedDALSQL As String = Nothing

		Common.Helpers.APSV.LastActivityDateTime = DateTime.Now
		Try
			params.Add(DAL.Helpers.ParameterHelper.CreateParameter("BuildVersion", SqlDbType.Int, ParameterDirection.Input, BuildVersion))
			' MajorVersion is InputOutput, so the procedure can send back a value that is read
			' after execution.
			params.Add(DAL.Helpers.ParameterHelper.CreateParameter("MajorVersion", SqlDbType.Int, ParameterDirection.InputOutput, MajorVersion))
			params.Add(DAL.Helpers.ParameterHelper.CreateParameter("MinorVersion", SqlDbType.Int, ParameterDirection.Input, MinorVersion))

			Dim item As New Framework.ProcResult With {
				.ProcName = "usp_System_SaveCurrentVersion",
				.RootName = "CurrentVersion",
				.Parameters = params,
				.ProcType = Constants.Enums.ProcType.SAVE
			}

			Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

			Dim _dbConn As New Framework.Connection
			Dim _cmd As SqlClient.SqlCommand
			Dim startTicks As Long = DateTime.Now.Ticks
			Try
				'open
				If Not _dbConn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then Throw New Exception(_dbConn.ConnectionError)

				'create sql command
				_cmd = New SqlClient.SqlCommand With {
						.Connection = _dbConn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_SaveCurrentVersion),
						.CommandText = item.ProcName
					}

				'add input parameter
				_cmd.Parameters.AddRange(params.ToArray)

				'execute 
				_cmd.ExecuteNonQuery()
				' A DBNull result becomes an exception, which the handler below records on the
				' item through Finalise.
				If _cmd.Parameters("@MajorVersion").Value Is DBNull.Value Then
					Throw New Exception("No value was returned for MajorVersion")
				Else
					item.ReturnValue = CType(_cmd.Parameters("@MajorVersion").Value, Integer?)
				End If

				item.Finalise(lastExecutedDALSQL, startTicks, Nothing, Nothing, Nothing, False)

			Catch ex As SqlClient.SqlException
				item.Finalise(lastExecutedDALSQL, startTicks, Nothing, Nothing, ex, False)

			Catch ex As Exception
				item.Finalise(lastExecutedDALSQL, startTicks, Nothing, ex, Nothing, False)

			Finally
				' Runs whether the save succeeded or failed. This class's own CacheItemList is
				' left as it is.
				CacheExpiry.ExpireSaveRelatedCache()
				_dbConn?.CloseConn()
				_dbConn.Dispose()
			End Try

			Return item

		Finally
			Common.Helpers.APSV.HideDALHourGlass?.Invoke()
		End Try

	End Function

#End Region 'Save

End Class
End Namespace
