' Runs the stored procedure usp_ProcessStocktakeStockLocation_Complete with two optional integer
' inputs. It returns a ProcResult that carries timing, any caught exception and the server's info
' messages. Execute builds the parameters and opens a connection with the credentials given to the
' constructor. While the procedure runs without reading rows, Proc_InfoMessage is attached to
' collect server messages into _infoMessage. Afterwards Execute detaches it, expires
' process-related cache and closes the connection. The show and hide hourglass callbacks bracket
' the whole call.
Imports System.Text
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Framework.Methods.Helper
Imports GALROREN.Common.DAL.Framework.ProcResult
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.MethodArguments
Imports GALROREN.Common.Helpers
Namespace Silos.StocktakeStockLocation_Complete
''' <summary>
'''     <para>
'''         ====================================================================================================================================
'''         CATEGORY        : DATA-PROCESSES
'''         VB-OBJECT-NAME  : StocktakeStockLocation_Complete
'''         PROC-NAME       : usp_ProcessStocktakeStockLocation_Complete
'''         ROOT-NAME       : StocktakeStockLocation_Complete
'''         ====================================================================================================================================
'''     </para>
''' </summary>
Public Class API
#Region "Fields"
Private ReadOnly _appDbCredentials As AppDBCredentials
Private _infoMessage As StringBuilder
#End Region
#Region "Properties"
Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)()
Friend Property CacheName As String = "StocktakeStockLocation_Complete"
Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
Get
' True only when exactly one cached item has this ID; no match or duplicate matches both give
' False.
Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
End Get
End Property
#End Region
#Region "Constructors"
Public Sub New(ByVal appDbCredentials As AppDBCredentials)
_appDbCredentials = appDbCredentials
End Sub
#End Region
#Region "Methods"
	''' <summary>
	''' Process Method Public Overload
	''' 
	''' </summary>
	''' 
	''' <param name="StocktakeStockLocationID">	Parameter of type int32</param>
	''' <param name="YNAnswerID">	Parameter of type int32</param>
	''' <returns>
	''' Will return with various pieces of data retuned from the executed proc.
	''' </returns>
	''' 
	Public Function Execute(
	Optional ByVal StocktakeStockLocationID as Integer? = Nothing _
	, Optional ByVal YNAnswerID as Integer? = Nothing
) As ProcResult
	Dim pList As New List(Of Microsoft.Data.SqlClient.SqlParameter)
	Dim rslt As ProcResult
	Dim trans As String = Nothing
	APSV.LastActivityDateTime = Date.Now
	Try
		pList.Add(ParameterHelper.CreateParameter("StocktakeStockLocationID", SqlDbType.Int, ParameterDirection.Input, StocktakeStockLocationID))
	pList.Add(ParameterHelper.CreateParameter("YNAnswerID", SqlDbType.Int, ParameterDirection.Input, YNAnswerID))
		rslt = new ProcResult With _
		{ _
			.ProcName = "usp_ProcessStocktakeStockLocation_Complete" _
			,.RootName = "StocktakeStockLocation_Complete" _
			,.Parameters = pList _
			,.ProcType = Constants.Enums.ProcType.PROCESS _
		}
		APSV.ShowDALHourGlass?.Invoke()
    	Dim dbc As New Connection
    	Dim cmd As New Microsoft.Data.SqlClient.SqlCommand()
    			Dim lStartTicks As Long = Date.Now.Ticks
    			' A new builder for each call keeps messages from an earlier run out of this
    			' result.
    			_infoMessage = New StringBuilder()
    			Try
    				 ' Open connection
    				If Not dbc.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbc.ConnectionError)
    				cmd.Connection = dbc.Conn
    				cmd.CommandType = CommandType.StoredProcedure
    				cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessStocktakeStockLocation_Complete)
    				cmd.CommandText = rslt.ProcName
    				cmd.Parameters.AddRange(pList.ToArray)
    				' Attached before ExecuteNonQuery so that messages raised during execution
    				' land in _infoMessage.
    				AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
    				cmd.ExecuteNonQuery()
    				' Runs only outside web mode and only on success, because any exception jumps
    				' past it.
    				If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(20779)
    				rslt.Finalise(trans, lStartTicks, Nothing, Nothing, Nothing, False)
    			Catch exSql As Microsoft.Data.SqlClient.SqlException
    				' SqlException is caught before the general handler and goes in its own
    				' argument slot to Finalise.
    				rslt.Finalise(trans, lStartTicks, Nothing, Nothing, exSql, False)
    			Catch ex As Exception
    				rslt.Finalise(trans, lStartTicks, Nothing, ex, Nothing, False)
    			Finally
    				' Set in Finally so collected messages are returned even when the procedure
    				' failed.
    				rslt.Information = _infoMessage
    				' cmd.Connection is still Nothing if opening failed before it was assigned, so
    				' the check avoids a null reference.
    				If Not cmd.Connection Is Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
    				CacheExpiry.ExpireProcessRelatedCache()
    				If dbc IsNot Nothing Then dbc.CloseConn()
    				dbc.Dispose()
				End Try
		' The outer Try has no Catch, so errors in building parameters propagate to the caller,
		' yet the hourglass is still hidden.
		Return rslt
	Finally
	    APSV.HideDALHourGlass?.Invoke()
	End Try
End Function
Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
	' Called once per message the connection raises; each message becomes its own line.
	_infoMessage.AppendLine(e.Message)
End Sub
#End Region
End Class
End Namespace
