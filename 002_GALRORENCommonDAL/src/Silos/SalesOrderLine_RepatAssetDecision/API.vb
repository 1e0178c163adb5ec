' Runs one stored procedure on a fresh connection, passing up to ten optional integer parameters,
' and returns a ProcResult with the outcome, the timing and any server messages. Execute builds
' the parameter list, opens a connection with the credentials given to the constructor and hooks
' the connection's InfoMessage event to Proc_InfoMessage. That handler collects the messages in
' _infoMessage, which Execute creates anew for each call. The APSV hourglass callbacks bracket the
' work, and process-related caches are expired whether the procedure succeeds or fails.
#Region " Imports "
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient
#End Region

Namespace Silos.SalesOrderLine_RepatAssetDecision
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As System.Text.StringBuilder
        ''' <summary>
        ''' Only CacheExists reads this collection in the code shown.
        ''' </summary>
        Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderLine_RepatAssetDecision"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one item has the id, so both no match and a duplicate
                ' entry give False.
                Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count.Equals(1)
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub


        ''' <summary>
        ''' Any failure after Result is built is caught and recorded in Result, not thrown. A
        ''' failure while the parameters are being built still propagates, because the outer Try has
        ''' only a Finally.
        ''' </summary>
        Public Function Execute(Optional ByVal AssetModelID As System.Int32? = Nothing, Optional ByVal AssetTypeID As System.Int32? = Nothing, Optional ByVal OwnerClientID As System.Int32? = Nothing, Optional ByVal RepatAssetActionTextID As System.Int32? = Nothing, Optional ByVal RepatAssetDecisionID As System.Int32? = Nothing, Optional ByVal SalesOrderLineID As System.Int32? = Nothing, Optional ByVal ServiceContractID As System.Int32? = Nothing, Optional ByVal ClientInvoiceGroupID As System.Int32? = Nothing, Optional ByVal ClientInvoiceGroupTypeID As System.Int32? = Nothing, Optional ByVal ConsignmentClientID As System.Int32? = Nothing) As ProcResult

            Dim Params As New List(Of SqlClient.SqlParameter)
            ' Never assigned, so every Finalise call gets Nothing for it.
            Dim SuppressErrMsgID As String = Nothing

            ' Set before any work, so a call that fails still counts as activity.
            APSV.LastActivityDateTime = System.DateTime.Now

            Try

                Params.Add(Helpers.ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID))

                Params.Add(Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID))

                Params.Add(Helpers.ParameterHelper.CreateParameter("OwnerClientID", SqlDbType.Int, ParameterDirection.Input, OwnerClientID))

                Params.Add(Helpers.ParameterHelper.CreateParameter("RepatAssetActionTextID", SqlDbType.Int, ParameterDirection.Input, RepatAssetActionTextID))

                Params.Add(Helpers.ParameterHelper.CreateParameter("RepatAssetDecisionID", SqlDbType.Int, ParameterDirection.Input, RepatAssetDecisionID))

                Params.Add(Helpers.ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))

                Params.Add(Helpers.ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID))

                Params.Add(Helpers.ParameterHelper.CreateParameter("ClientInvoiceGroupID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceGroupID))

                Params.Add(Helpers.ParameterHelper.CreateParameter("ClientInvoiceGroupTypeID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceGroupTypeID))

                Params.Add(Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))

                Dim Result As New ProcResult With {.ProcName = "usp_ProcessSalesOrderLine_RepatAssetDecision", .RootName = "SalesOrderLine_RepatAssetDecision", .Parameters = Params, .ProcType = Constants.Enums.ProcType.PROCESS}

                APSV.ShowDALHourGlass?.Invoke()

                Using _CN As New Connection
                    Dim cmd As New SqlClient.SqlCommand

                    ' Taken before the connection opens, so the elapsed time given to Finalise
                    ' includes connecting.
                    Dim StartTicks As Long = System.DateTime.Now.Ticks

                    _infoMessage = New System.Text.StringBuilder
                    Try

                        If Not _CN.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                            ' The general Catch below takes this exception, so a failed open ends
                            ' up in Result rather than escaping.
                            Throw New Exception(_CN.ConnectionError)

                        Else

                            With cmd
                                .Connection = _CN.Conn
                                .CommandType = CommandType.StoredProcedure
                                ' The timeout is looked up for this procedure rather than fixed.
                                .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderLine_RepatAssetDecision)
                                .CommandText = Result.ProcName
                                .Parameters.AddRange(Params.ToArray)

                                ' Attached before ExecuteNonQuery so that messages the server
                                ' raises during execution reach Proc_InfoMessage.
                                AddHandler .Connection.InfoMessage, AddressOf Proc_InfoMessage

                                .ExecuteNonQuery()

                                ' Outside the web host, a cache expiry is saved under key 20408
                                ' after a successful run.
                                If Not APSV.IsWeb Then
                                    APSV.DataLayer.DBWebCacheExpiry.Save(20408)
                                End If

                                ' On success only the id and ticks are passed. The catches below
                                ' pass a SqlException in the fifth position and any other
                                ' exception in the fourth.
                                Result.Finalise(SuppressErrMsgID, StartTicks)

                            End With

                        End If

                    Catch ex As SqlClient.SqlException

                        Result.Finalise(SuppressErrMsgID, StartTicks, Nothing, Nothing, ex)

                    Catch ex As Exception

                        Result.Finalise(SuppressErrMsgID, StartTicks, Nothing, ex)

                    Finally

                        ' Assigned in Finally so that messages gathered before a failure are still
                        ' returned.
                        Result.Information = _infoMessage

                        ' cmd.Connection is set only after a successful open, so after a failed
                        ' open it is Nothing and there is no handler to remove.
                        If Not IsNothing(cmd.Connection) Then
                            RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                        End If

                        ' Runs on every outcome, including failures.
                        Call CacheExpiry.ExpireProcessRelatedCache()

                        If Not _CN Is Nothing Then
                            _CN.CloseConn()
                        End If


                    End Try

                End Using


                Return Result

            Finally

                APSV.HideDALHourGlass?.Invoke()

            End Try


        End Function


        ''' <summary>
        ''' Each server message goes on its own line of the buffer for the current call.
        ''' </summary>
        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)

            _infoMessage.AppendLine(e.Message)

        End Sub

    End Class

End Namespace
