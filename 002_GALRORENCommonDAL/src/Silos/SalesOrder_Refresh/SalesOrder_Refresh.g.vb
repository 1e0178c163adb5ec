Imports GALROREN.Common.DAL.Framework
Imports Microsoft.Data

Namespace Silos.SalesOrder_Refresh
    Public Class API
        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
        Private _infoMessage As Text.StringBuilder

        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
#Disable Warning BC60004
        Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
#Enable Warning BC60004
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count =
                             1
            End Get
        End Property

        Friend Property CacheName As String = "SalesOrder_Refresh"

        Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Executes Sales Order Refresh (using wrapper sproc usp_ProcessSalesOrder_Refresh)
        ''' </summary>
        Public Function Execute(Optional OverrideQueryTimeout As Integer? = Nothing) As ProcResult
            Dim Parameters As New List(Of SqlClient.SqlParameter)
            Dim ProcError As String = Nothing
            Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

            Try
                Dim procResult = New ProcResult With {.ProcName = "usp_ProcessSalesOrder_Refresh",
                                                        .RootName = "SalesOrder_Refresh", .Parameters = Parameters, .ProcType = DAL.Constants.Enums.ProcType.PROCESS}

                Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
                Dim DBConn As New DAL.Framework.Connection, DBComm As New SqlClient.SqlCommand
                Dim startTime As Long = DateTime.Now.Ticks
                _infoMessage = New Text.StringBuilder()
                Try
                    If DBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(DBConn.ConnectionError)
                    DBComm.Connection = DBConn.Conn
                    DBComm.CommandType = CommandType.StoredProcedure
                    DBComm.CommandTimeout = If(OverrideQueryTimeout.HasValue, OverrideQueryTimeout, Common.Helpers.APSV.DataLayer.GetQueryTimeout(DAL.Constants.Enums.DBProcData.usp_ProcessSalesOrder_Refresh))
                    DBComm.CommandText = procResult.ProcName
                    DBComm.Parameters.AddRange(Parameters.ToArray)

                    AddHandler DBComm.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    DBComm.ExecuteNonQuery()
                    procResult.Finalise(ProcError, startTime)

                Catch err As SqlClient.SqlException
                    procResult.Finalise(ProcError, startTime, Nothing, Nothing, err)
                Catch ex As Exception
                    procResult.Finalise(ProcError, startTime, Nothing, ex)
                Finally
                    procResult.Information = _infoMessage
                    If Not DBComm.Connection Is Nothing Then RemoveHandler DBComm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    CacheExpiry.ExpireProcessRelatedCache()
                    If Not DBConn Is Nothing Then DBConn.CloseConn()
                    DBConn.Dispose()
                End Try
                Return procResult
            Finally
                Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As Global.Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

    Public Class CacheExpiry

        Public Shared Sub ExpireProcessRelatedCache()
        End Sub

    End Class
End Namespace
