' Runs a stored procedure that changes an asset's failure category and returns a ProcResult
' instead of throwing. Execute builds three input parameters, opens a connection and runs the
' procedure. While it runs, Proc_InfoMessage appends any server info messages to a builder that
' Execute resets on each call. Whatever the outcome, the Finally block copies those messages into
' the result, detaches the handler and empties the caches of related silos through CacheExpiry, so
' later reads go back to the database.
Imports System.Collections.Concurrent
Imports System.Text
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Helpers.ParameterHelper
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.Asset_ChangeFailureCategory

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Shared between Execute and Proc_InfoMessage: Execute replaces it with a new builder on each
    ''' call, the handler appends to it, and the result takes it in Finally.
    ''' </summary>
    Private _InfoMessage As StringBuilder

#Region " Asynchronous Caches "
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Asset_ChangeFailureCategory"
    ''' <summary>
    ''' True only when exactly one entry has the given ID; none and duplicates both give False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property
#End Region

#Region " Constructors "
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

    ''' <summary>
    ''' Every argument defaults to Nothing and is passed to CreateParameter as is, so omitted values
    ''' reach the procedure as whatever CreateParameter makes of Nothing.
    ''' </summary>
    Public Function Execute(Optional AssetSerialNo As String = Nothing,
                            Optional FailureCategoryID As Integer? = Nothing,
                            Optional NewFailureCategoryID As Integer? = Nothing) As ProcResult

        ' --- Setup Parameters ---

        Dim _Params As New List(Of SqlParameter)
        Dim _CompositeUsername As String = Nothing

        ' Activity time is stamped before any work, so failed calls count as activity too.
        APSV.LastActivityDateTime = Date.Now

        Try

            _Params.Add(CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo))
            _Params.Add(CreateParameter("FailureCategoryID", SqlDbType.Int, ParameterDirection.Input, FailureCategoryID))
            _Params.Add(CreateParameter("NewFailureCategoryID", SqlDbType.Int, ParameterDirection.Input, NewFailureCategoryID))

            Dim _ProcResult As New ProcResult With {
                .ProcName = "usp_ProcessAsset_ChangeFailureCategory",
                .RootName = "Asset_ChangeFailureCategory",
                .Parameters = _Params,
                .ProcType = Constants.Enums.ProcType.PROCESS
            }

            APSV.ShowDALHourGlass?.Invoke()

            Using _Connection As New Connection, _Command As New SqlCommand

                Dim _QueryStartTimeTicks As Long = Date.Now.Ticks
                _InfoMessage = New StringBuilder

                Try

                    If Not _Connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                                                    _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' A failed open becomes a plain Exception with the connection's error text
                        ' and is recorded by the general Catch.
                        Throw New Exception(_Connection.ConnectionError)
                    End If

                    _Command.Connection = _Connection.Conn
                    _Command.CommandType = CommandType.StoredProcedure
                    ' The timeout comes from per-procedure settings, not from a fixed value.
                    _Command.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessAsset_ChangeFailureCategory)
                    _Command.CommandText = _ProcResult.ProcName
                    _Command.Parameters.AddRange(_Params.ToArray)

                    ' --- Capture print statements ---

                    AddHandler _Command.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    ' --- Execute the Proc ---

                    _Command.ExecuteNonQuery()

                    ' --- Update WebCache to force a reload / clear existing cache ---

                    If Not APSV.IsWeb Then
                        ' The web-cache expiry is saved only when not running on the web, and only
                        ' after the procedure has succeeded, since an exception skips this line.
                        APSV.DataLayer.DBWebCacheExpiry.Save(19358)
                    End If

                    _ProcResult.Finalise(_CompositeUsername, _QueryStartTimeTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SQL errors and other exceptions fill different Finalise arguments, letting
                    ' the result tell them apart.
                    _ProcResult.Finalise(_CompositeUsername, _QueryStartTimeTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    _ProcResult.Finalise(_CompositeUsername, _QueryStartTimeTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Set in Finally so that messages printed before a failure still reach the
                    ' caller.
                    _ProcResult.Information = _InfoMessage
                    If _Command.Connection IsNot Nothing Then
                        ' Detaching before the connection closes stops this API from receiving
                        ' further messages through that connection object.
                        RemoveHandler _Command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Runs on success and failure alike, so any change the procedure made before
                    ' failing is not hidden by stale cache data.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If _Connection IsNot Nothing Then _Connection.CloseConn()
                End Try
            End Using

            ' The hourglass is hidden by the outer Finally after this return.
            Return _ProcResult

        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Called by the connection for each info message while the command runs; each message becomes
    ''' one line of the builder.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _InfoMessage.AppendLine(e.Message)
    End Sub

End Class

Public Class CacheExpiry

    ''' <summary>
    ''' Empties the cache lists of twenty other silos held on the data layer, so each one queries
    ''' again on its next read.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
        APSV.DataLayer.AssetServiceFile.CacheItemList.Clear()
        APSV.DataLayer.AssetServiceItem.CacheItemList.Clear()
        APSV.DataLayer.AssetServiceItem_List.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_AssetActivity.CacheItemList.Clear()
        APSV.DataLayer.ClientInvoiceLine_ExportList.CacheItemList.Clear()
        APSV.DataLayer.ClientSIMIMEI.CacheItemList.Clear()
        APSV.DataLayer.FailureCategory_ByServiceItem.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_AssetServiceItem.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_LastCheckedIn.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
        APSV.DataLayer.ServiceContract.CacheItemList.Clear()
        APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
        APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.ServiceItem.CacheItemList.Clear()
        APSV.DataLayer.ServiceItem_List.CacheItemList.Clear()
        APSV.DataLayer.ServiceItemFailureCategory.CacheItemList.Clear()
        APSV.DataLayer.ServiceItemFailureCategory_List.CacheItemList.Clear()
        APSV.DataLayer.SIMIMEI_RecoveryList.CacheItemList.Clear()
    End Sub

End Class

End Namespace
