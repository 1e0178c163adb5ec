' Runs usp_ProcessClientInvoice_InvoiceCancelled for one ClientInvoiceID and returns the outcome
' as a ProcResult. Execute opens its own connection, collects server info messages through
' Proc_InfoMessage, and turns exceptions into a finalised failure result. After a successful run
' outside the web tier, it records a web cache expiry. In Finally it clears the related client
' invoice and sales order caches through CacheExpiry.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ClientInvoice_InvoiceCancelled


    Public Class API

#Region "Declarations"

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Replaced at each Execute, appended to by Proc_InfoMessage, and handed to the result in
        ''' Finally.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder
        Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String


#End Region

#Region "Properties"

        ''' <summary>
        ''' True only when exactly one cached item has the id; no match or a duplicate id gives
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
            CacheName = "ClientInvoice_InvoiceCancelled"
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' ClientInvoice is Cancelled (valid status no more allowed for any status change)
        ''' </summary>
        ''' <param name="ClientInvoiceID">Client Invoice ID</param>
        ''' <returns>ProcResult object</returns>
        ''' <remarks>https://learn.microsoft.com/en-us/dotnet/visual-basic/developing-apps/programming-computer-resources/how-to-call-a-stored-procedure-by-using-ado-net</remarks>
        Public Function Execute(Optional ClientInvoiceID As Integer? = Nothing) As ProcResult

            Dim parameters As New List(Of SqlParameter)
            Dim result As ProcResult
            Dim err As String = Nothing

            'Update the LastActivityDateTime on every item... 
            'In the case of API Submits it will be set to Maxvalue and only set when the request completes so that the timer is not expired while the API Proc is running.
            APSV.LastActivityDateTime = DateTime.Now

            Try

                ' ClientInvoiceID goes in as the procedure's single Int input, and the same list
                ' is also stored as the result's Parameters.
                parameters.Add(ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID))
                result = New ProcResult With {.ProcName = "usp_ProcessClientInvoice_InvoiceCancelled", .RootName = "ClientInvoice_InvoiceCancelled", .Parameters = parameters, .ProcType = Enums.ProcType.PROCESS}

                APSV.ShowDALHourGlass?.Invoke()
                Dim dbConnection As New Connection
                Dim command As New SqlCommand
                Dim elapsedTime As Long = DateTime.Now.Ticks
                _infoMessage = New Text.StringBuilder()
                Try
                    ' A failed open throws and is caught below, so callers get a failed ProcResult
                    ' instead of an exception.
                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbConnection.ConnectionError)
                    command.Connection = dbConnection.Conn
                    command.CommandType = CommandType.StoredProcedure
                    ' This method takes no override, so the timeout comes from the data layer for
                    ' this procedure's identifier.
                    command.CommandTimeout = APSV.DataLayer.GetQueryTimeout(22244)
                    command.CommandText = result.ProcName
                    command.Parameters.AddRange(parameters.ToArray())
                    AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' If the procedure throws, control jumps to a catch, so the web cache expiry
                    ' is recorded only after a successful run and only when not running as the web
                    ' tier.
                    command.ExecuteNonQuery()
                    'Expire the web cache.
                    If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(22244)
                    result.Finalise(err, elapsedTime, Nothing, Nothing, Nothing, False)
                Catch sx As SqlException
                    result.Finalise(err, elapsedTime, Nothing, Nothing, sx, False)
                Catch x As Exception
                    result.Finalise(err, elapsedTime, Nothing, x, Nothing, False)
                Finally
                    ' Assigned in Finally so that messages gathered before a failure still reach
                    ' the caller.
                    result.Information = _infoMessage
                    If command.Connection IsNot Nothing Then RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Clears the dependent caches even when the procedure failed.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If dbConnection IsNot Nothing Then dbConnection.CloseConn()
                    dbConnection.Dispose()
                End Try

                Return result

            Finally

                ' The outer Finally hides the hourglass even when building the parameter or result
                ' throws.
                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function


        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

#End Region

    End Class

End Namespace
