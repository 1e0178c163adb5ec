Imports GALROREN.Common.DAL.Extensions

Namespace Silos.StockLocation_EmptyStockCage
Partial Public Class API

#Region "Member Variables"

    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

    Private _infoMessage As Text.StringBuilder

#End Region

#Region "Properties"

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of DAL.Framework.CacheItem)

    Friend Property CacheName As String = "StockLocation_EmptyStockCage"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

#End Region

#Region "Public"

    ''' <summary>
    ''' True only when exactly one cached item has this ID, so both no match and duplicate IDs give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Dim CacheItem = (From item In CacheItemList Where item.CacheItemID = id)

            Return CacheItem.Count = 1
        End Get
    End Property

    Public Function Execute(
   Optional StockCageStockLocationID As Integer? = Nothing,
   Optional DispatchOrderID As Integer? = Nothing
) As DAL.Framework.ProcResult

        Dim _paramList As New List(Of SqlClient.SqlParameter)

        Dim _executeMessage As String = Nothing

        ' Activity time is stamped before any work, so it is updated even when the call fails.
        Common.Helpers.APSV.LastActivityDateTime = Date.Now

        ' The outer Try hides the hourglass on every path, including a failure while building
        ' parameters.
        Try
            _paramList.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StockCageStockLocationID", SqlDbType.Int, ParameterDirection.Input, StockCageStockLocationID))
            _paramList.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID))

            Dim _ProcResult = New GALROREN.Common.DAL.Framework.ProcResult With {
                .ProcName = "usp_ProcessStockLocation_EmptyStockCage",
                .RootName = "StockLocation_EmptyStockCage",
                .Parameters = _paramList,
                .ProcType = Constants.Enums.ProcType.PROCESS
            }

            Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

            Dim _Connection As New DAL.Framework.Connection
            Dim _Command As New SqlClient.SqlCommand
            ' Start a timer to track execution time
            Dim _startTime As Long = Date.Now.Ticks

            _infoMessage = New Text.StringBuilder
            ' Errors in here are recorded in the ProcResult rather than thrown. SqlException is
            ' caught first and goes into a different Finalise argument. The Linq cache expiry in
            ' Finally runs whether or not the procedure succeeded.
            Try
                'Open Connection
                If Not _Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    ' A failed open is turned into a general exception so it is recorded through
                    ' the Exception branch.
                    Throw New Exception(_Connection.ConnectionError)
                End If

                'Assign the connection to the command object
                _Command.Connection = _Connection.Conn

                'Define the command type as stored procedure
                _Command.CommandType = CommandType.StoredProcedure

                'Set the command timeout
                _Command.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessStockLocation_EmptyStockCage)

                'Assign the stored procedure name to the command object
                _Command.CommandText = _ProcResult.ProcName

                'Assign the parameters to the command object
                _Command.Parameters.AddRange(_paramList.ToArray)

                'Create an InfoMessage handler
                ' Server messages are gathered into the builder reset for this call. The handler is
                ' removed in Finally so repeated calls do not stack handlers.
                AddHandler _Command.Connection.InfoMessage, AddressOf Me.Proc_InfoMessage

                'Execute stored procedure
                _Command.ExecuteNonQuery()

                'Expire web cache items
                If Not Common.Helpers.APSV.IsWeb Then
                    ' Web cache expiry is only saved outside the web app and only after the
                    ' procedure ran without throwing.
                    Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(20695)
                End If

                ' Update the ProcResult with the success
                _ProcResult.Finalise(_executeMessage, _startTime)

            Catch _ex As SqlClient.SqlException
                ' Update the ProcResult with the SQL exception
                _ProcResult.Finalise(_executeMessage, _startTime, , , _ex)
            Catch ex As Exception
                ' Update the ProcResult with the exception
                _ProcResult.Finalise(_executeMessage, _startTime, , ex)
            Finally
                ' Assign the info messages to the ProcResult
                _ProcResult.Information = _infoMessage

                'Remove the info message handler
                If _Command.Connection IsNot Nothing Then
                    RemoveHandler _Command.Connection.InfoMessage, AddressOf Me.Proc_InfoMessage
                End If

                'Expire linq cache items
                CacheExpiry.ExpireProcessRelatedCache()

                'Close connection
                If _Connection IsNot Nothing Then
                    _Connection.CloseConn()
                End If

                'Dispose connection
                _Connection.Dispose()
            End Try

            ' Callers must check the result for errors because execution failures are not
            ' rethrown.
            Return _ProcResult
        Finally
            Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

#End Region

#Region "Event Handlers"

    Private Sub Proc_InfoMessage(sender As Object, e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

#End Region

End Class
End Namespace
