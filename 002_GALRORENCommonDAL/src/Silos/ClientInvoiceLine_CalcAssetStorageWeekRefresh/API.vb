' Runs the usp_ProcessClientInvoiceLine_CalcAssetStorageWeekRefresh stored procedure with no
' parameters and reports the outcome as a ProcResult. Execute opens its own connection and
' collects server info messages through Proc_InfoMessage into a StringBuilder built for each call.
' Exceptions are turned into a finalised failure result instead of escaping. The DAL hourglass
' callbacks bracket the call, and the Finally block calls this silo's CacheExpiry hook after each
' run.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ClientInvoiceLine_CalcAssetStorageWeekRefresh


    Public Class API

#Region "Declarations"

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Rebuilt at the start of each Execute and filled by Proc_InfoMessage while the command
        ''' runs; its content is handed to the result's Information.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder
        Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String


#End Region

#Region "Properties"

        ''' <summary>
        ''' True only when exactly one cached item carries the id; no match or a duplicate id gives
        ''' False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New(appDbCredentials As AppDBCredentials)
            MyBase.New()
            CacheItemList = New Concurrent.BlockingCollection(Of CacheItem)
            CacheName = "ClientInvoiceLine_CalcAssetStorageWeekRefresh"
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Client BillingUpdate Utility Refresh Recalc.
        ''' </summary>
        ''' <param name="OverrideQueryTimeout">Override the default Query Timeout</param>
        ''' <returns>ProcResult object</returns>
        ''' <remarks>https://learn.microsoft.com/en-us/dotnet/visual-basic/developing-apps/programming-computer-resources/how-to-call-a-stored-procedure-by-using-ado-net</remarks>
        Public Function Execute(Optional OverrideQueryTimeout As Integer? = Nothing) As ProcResult

            ' Stays empty because the procedure takes no parameters, but the list is still
            ' attached to the result and to the command.
            Dim parameters As New List(Of SqlParameter)
            Dim result As ProcResult
            Dim err As String = Nothing

            'Update the LastActivityDateTime on every item... 
            'In the case of API Submits it will be set to Maxvalue and only set when the request completes so that the timer is not expired while the API Proc is running.
            APSV.LastActivityDateTime = DateTime.Now

            Try

                result = New ProcResult With {.ProcName = "usp_ProcessClientInvoiceLine_CalcAssetStorageWeekRefresh", .RootName = "ClientInvoiceLine_CalcAssetStorageWeekRefresh", .Parameters = parameters, .ProcType = Enums.ProcType.PROCESS}

                APSV.ShowDALHourGlass?.Invoke()
                Dim dbConnection As New Connection
                Dim command As New SqlCommand
                Dim elapsedTime As Long = DateTime.Now.Ticks
                _infoMessage = New Text.StringBuilder()
                Try
                    ' A failed open becomes an exception that the catch below handles, so the
                    ' caller gets a failed ProcResult rather than an exception.
                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbConnection.ConnectionError)
                    command.Connection = dbConnection.Conn
                    command.CommandType = CommandType.StoredProcedure
                    ' A supplied override wins, in seconds as CommandTimeout expects, so
                    ' Execute(120) waits up to 120 seconds; otherwise the data layer's timeout for
                    ' this procedure's identifier is used.
                    command.CommandTimeout = If(OverrideQueryTimeout.HasValue, OverrideQueryTimeout.GetValueOrDefault(), APSV.DataLayer.GetQueryTimeout(21672))
                    command.CommandText = result.ProcName
                    command.Parameters.AddRange(parameters.ToArray())
                    ' Collects info messages the server raises during the call; the handler is
                    ' detached in Finally so the connection stops calling back into this instance.
                    AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    command.ExecuteNonQuery()
                    ' elapsedTime holds the tick count taken before the connection opened, so
                    ' Finalise receives the moment the call began.
                    result.Finalise(err, elapsedTime, Nothing, Nothing, Nothing, False)
                Catch sx As SqlException
                    result.Finalise(err, elapsedTime, Nothing, Nothing, sx, False)
                Catch x As Exception
                    result.Finalise(err, elapsedTime, Nothing, x, Nothing, False)
                Finally
                    ' Set in Finally so that messages gathered before a failure still reach the
                    ' caller.
                    result.Information = _infoMessage
                    If command.Connection IsNot Nothing Then RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Runs after success and failure alike; for this silo the hook does nothing.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If dbConnection IsNot Nothing Then dbConnection.CloseConn()
                    dbConnection.Dispose()
                End Try

                Return result

            Finally

                ' Sits in the outer Finally, so the hourglass shown earlier is hidden even when
                ' cleanup throws.
                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function


        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

#End Region

    End Class

End Namespace
