' Saves a file reference against a report file through a stored procedure that takes FileRefID as
' input and ReportFileID as an input-output parameter, and returns the outcome as a ProcResult.
' Each connection is opened with the credentials given to the constructor. After execution, the
' value read back from ReportFileID becomes the result's ReturnValue. Errors from the database
' work are recorded on the result through Finalise instead of propagating. The related caches are
' cleared whether the call succeeds or not.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ReportFile_FileRefID

	Public Class API

#Region " Properties "
		Private ReadOnly _appDbCredentials As AppDBCredentials
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "ReportFile_FileRefID"
#End Region

#Region " Cache State "
		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True only when exactly one cached item has this ID; no match and a duplicate ID
				' both give False.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property
#End Region

#Region " Constructors "
		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub
#End Region

#Region " Save "
		Public Function Save(FileRefID As Integer?, ReportFileID As Integer?) As ProcResult
			Dim sqlParams As New List(Of SqlParameter)
			Dim result As ProcResult
			Dim exceptionEx As String = Nothing

			APSV.LastActivityDateTime = DateTime.Now
			Try
				sqlParams.Add(ParameterHelper.CreateParameter("FileRefID", SqlDbType.Int, ParameterDirection.Input, FileRefID))
				' Sent as input-output so the value the procedure leaves in it can be read back
				' after ExecuteNonQuery.
				sqlParams.Add(ParameterHelper.CreateParameter("ReportFileID", SqlDbType.Int, ParameterDirection.InputOutput, ReportFileID))

				result = New ProcResult With {
					.ProcName = "usp_SaveReportFile_FileRefID",
					.RootName = "ReportFile_FileRefID",
					.Parameters = sqlParams,
					.ProcType = Constants.Enums.ProcType.SAVE
				}

				APSV.ShowDALHourGlass?.Invoke()
				Using conn As New Connection

					Dim comm As SqlCommand
					Dim commStartTicks As Long = DateTime.Now.Ticks
					Try

						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New Exception(conn.ConnectionError)
						End If
						comm = New SqlCommand With {
							.Connection = conn.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveReportFile_FileRefID),
							.CommandText = result.ProcName
						}
						comm.Parameters.AddRange(sqlParams.ToArray)

						comm.ExecuteNonQuery()
						' A DBNull here would not convert to Integer?, so it is turned into an
						' exception that the handlers below record on the result.
						If comm.Parameters("@ReportFileID").Value Is DBNull.Value Then
							Throw New Exception("No value was returned for ReportFileID")
						Else
							result.ReturnValue = DirectCast(comm.Parameters("@ReportFileID").Value, Integer?)
						End If

						If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(18404)

						result.Finalise(exceptionEx, commStartTicks)

					Catch sqlEx As SqlException
						result.Finalise(exceptionEx, commStartTicks, , , sqlEx)
					Catch ex As Exception
						result.Finalise(exceptionEx, commStartTicks, , ex)
					Finally
						' Runs in Finally so a failed save still clears the caches that may hold
						' report file data.
						CacheExpiry.ExpireSaveRelatedCache()
						conn.CloseConn()
					End Try
				End Using

				Return result
			Finally
				APSV.HideDALHourGlass?.Invoke()
			End Try
		End Function
#End Region


	End Class

End Namespace
