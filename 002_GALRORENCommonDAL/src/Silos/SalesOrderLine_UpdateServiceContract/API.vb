' Runs the usp_ProcessSalesOrderLine_UpdateServiceContract stored procedure with seven input
' parameters and returns a ProcResult that describes the outcome. Execute builds the parameters
' and opens a connection from the credentials given to the constructor. It then runs the command
' without reading any rows. Server info messages are gathered through Proc_InfoMessage into a
' per-call buffer, which ends up on the result. Database and connection failures are recorded in
' the result rather than thrown, and process-related cache is expired and the connection closed on
' every path.
Imports System.Text
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_UpdateServiceContract

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderLine_UpdateServiceContract"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one entry has the id, so both no match and several
                ' matches give False.
                Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)

            Me._appDbCredentials = appDbCredentials

        End Sub

        ''' <summary>
        ''' Optional Boolean arguments that default to Nothing become False, so those bit parameters
        ''' are sent as 0 rather than left unset, while omitted nullable Integer arguments stay
        ''' Nothing.
        ''' </summary>
        Public Function Execute(Optional ByVal AssetTypeID As Integer? = Nothing,
 Optional ByVal NewServiceContractID As Integer? = Nothing,
 Optional ByVal NewServiceContractIsActive As Boolean = Nothing,
 Optional ByVal NewServiceContractName As String = Nothing,
 Optional ByVal ServiceContractID As Integer? = Nothing,
 Optional ByVal IsCopyAllServiceItem As Boolean = Nothing,
 Optional ByVal IsIgnoreCopyAllServiceItemValidation As Boolean = Nothing
 ) As ProcResult

            Dim parameters As List(Of SqlParameter) = New List(Of SqlParameter)
            Dim _err As String = Nothing

            Dim result As ProcResult

            APSV.LastActivityDateTime = Date.Now

            Try

                parameters.Add(ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID))
                parameters.Add(ParameterHelper.CreateParameter("NewServiceContractID", SqlDbType.Int, ParameterDirection.Input, NewServiceContractID))
                parameters.Add(ParameterHelper.CreateParameter("NewServiceContractIsActive", SqlDbType.Bit, ParameterDirection.Input, NewServiceContractIsActive))
                parameters.Add(ParameterHelper.CreateParameter("NewServiceContractName", SqlDbType.VarChar, ParameterDirection.Input, NewServiceContractName))
                parameters.Add(ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID))
                parameters.Add(ParameterHelper.CreateParameter("IsCopyAllServiceItem", SqlDbType.Bit, ParameterDirection.Input, IsCopyAllServiceItem))
                parameters.Add(ParameterHelper.CreateParameter("IsIgnoreCopyAllServiceItemValidation", SqlDbType.Bit, ParameterDirection.Input, IsIgnoreCopyAllServiceItemValidation))

                result = New ProcResult With {.ProcName = "usp_ProcessSalesOrderLine_UpdateServiceContract", .RootName = "SalesOrderLine_UpdateServiceContract", .Parameters = parameters, .ProcType = DAL.Constants.Enums.ProcType.PROCESS}

                APSV.ShowDALHourGlass?.Invoke()

                Dim _conn As Connection = New Connection

                Dim sqlCmd As SqlCommand = New SqlCommand
                Dim dbStart As Long = DateTime.Now.Ticks

                ' Recreated on each call so that Information holds only the messages from this
                ' execution.
                _infoMessage = New StringBuilder
                Try

                    If Not _conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' The general handler below catches this, so a connection failure is
                        ' reported through the result instead of reaching the caller.
                        Throw New Exception(_conn.ConnectionError)
                    End If

                    sqlCmd.Connection = _conn.Conn
                    sqlCmd.CommandType = CommandType.StoredProcedure
                    sqlCmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(DAL.Constants.Enums.DBProcData.usp_ProcessSalesOrderLine_UpdateServiceContract)
                    sqlCmd.CommandText = result.ProcName
                    sqlCmd.Parameters.AddRange(parameters.ToArray)

                    ' Attached to the live connection just before execution, so any messages the
                    ' procedure prints are appended to _infoMessage.
                    AddHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    sqlCmd.ExecuteNonQuery()

                    If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(20120)
                    result.Finalise(_err, dbStart)

                Catch ex As SqlException

                    ' SqlExceptions go in a different argument slot from other exceptions, which
                    ' lets Finalise treat them separately, and both receive the start ticks taken
                    ' before opening.
                    result.Finalise(_err, dbStart, , , ex)

                Catch ex As Exception

                    result.Finalise(_err, dbStart, , ex)

                Finally

                    ' Assigned in Finally so that messages printed before a failure still reach
                    ' the caller.
                    result.Information = _infoMessage

                    If sqlCmd.Connection IsNot Nothing Then
                        RemoveHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' Runs whether the procedure succeeded or failed.
                    CacheExpiry.ExpireProcessRelatedCache()

                    If _conn IsNot Nothing Then
                        _conn.CloseConn()
                    End If

                    _conn.Dispose()

                End Try

            Finally

                ' The null-conditional calls make the hourglass callbacks optional, and hiding
                ' sits in the outer Finally so it runs on every exit.
                APSV.HideDALHourGlass?.Invoke()

            End Try

            ' An exception while building parameters has no Catch here, so it propagates and this
            ' line is not reached.
            Return result

        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
