' Sets a report file's active flag by calling a stored procedure with IsActive as a bit and
' ReportFileID as an input-output parameter, and returns a ProcResult. Each call opens its own
' connection with the credentials given to the constructor. The ReportFileID value read back
' afterwards is stored as ReturnValue. Failures inside the database work are caught and recorded
' by Finalise, and the report file caches are still cleared and the connection closed.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ReportFile_IsActive

	Public Class API

#Region " Properties "
		Private ReadOnly _appDbCredentials As AppDBCredentials
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "ReportFile_IsActive"
#End Region

#Region " Cache State "
		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' Counts matches rather than testing for any, so an ID present twice reports
				' False.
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
		Public Function Save(IsActive As Boolean, ReportFileID As Integer?) As ProcResult
			Dim sqlParams As New List(Of SqlParameter)
			Dim result As ProcResult
			Dim exceptionEx As String = Nothing

			APSV.LastActivityDateTime = DateTime.Now
			Try
				sqlParams.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
				sqlParams.Add(ParameterHelper.CreateParameter("ReportFileID", SqlDbType.Int, ParameterDirection.InputOutput, ReportFileID))

				result = New ProcResult With {
					.ProcName = "usp_SaveReportFile_IsActive",
					.RootName = "ReportFile_IsActive",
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
							.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveReportFile_IsActive),
							.CommandText = result.ProcName
						}
						comm.Parameters.AddRange(sqlParams.ToArray)

						comm.ExecuteNonQuery()
						' Without a value the DirectCast below could not produce an Integer?;
						' throwing here sends the case to the generic handler, which records it
						' through Finalise.
						If comm.Parameters("@ReportFileID").Value Is DBNull.Value Then
							Throw New Exception("No value was returned for ReportFileID")
						Else
							result.ReturnValue = DirectCast(comm.Parameters("@ReportFileID").Value, Integer?)
						End If

						If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(18405)

						result.Finalise(exceptionEx, commStartTicks)

					Catch sqlEx As SqlException
						result.Finalise(exceptionEx, commStartTicks, , , sqlEx)
					Catch ex As Exception
						result.Finalise(exceptionEx, commStartTicks, , ex)
					Finally
						' Cache clearing sits in Finally so the pending and report file lists are
						' dropped even when the procedure fails.
						CacheExpiry.ExpireSaveRelatedCache()
						conn.CloseConn()
					End Try
				End Using

				Return result
			Finally
				' Hides the hourglass even when parameter creation throws before it was shown.
				APSV.HideDALHourGlass?.Invoke()
			End Try
		End Function
#End Region


	End Class

End Namespace
