' Runs the usp_ProcessRepatAssetActionImport_Validate stored procedure for an optional
' RepatAssetActionID, returning a ProcResult that records success or the caught error instead of
' raising it. Execute opens a Framework.Connection from the stored credentials and subscribes
' Proc_InfoMessage to the connection's InfoMessage event, so messages accumulate in _infoMessage.
' It then executes the proc as a non-query. Its Finally block copies the messages onto the result
' and calls CacheExpiry.ExpireProcessRelatedCache, whose body in this namespace is empty, so no
' cache lists are cleared.
Imports System.Collections.Concurrent
Imports System.Text
Imports Microsoft.Data

Namespace Silos.RepatAssetActionImport_Validate

    Public Class API

#Region " Attributes "

        Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials
        ''' <summary>
        ''' Replaced with a new builder on each Execute call. The ProcResult of that call keeps the
        ''' reference through its Information property.
        ''' </summary>
        Private _infoMessage As StringBuilder

#End Region

#Region " Caching "

        Friend Property CacheItemList As BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem) = New BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)
        Friend Property CacheName As String = "RepatAssetActionImport_Validate"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Counts matches rather than testing for any, so the result is False both when no
                ' item has the id and when two or more do.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region " Constructor "

        Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

#End Region

#Region " Methods "

        Public Function [Execute](Optional RepatAssetActionID As Integer? = Nothing) As _
            GALROREN.Common.DAL.Framework.ProcResult

            ' setup the process result
            Dim procResult As GALROREN.Common.DAL.Framework.ProcResult

            ' setup validation
            Dim paramList As New List(Of SqlClient.SqlParameter)
            Dim validationResult As String = Nothing

            ' update last activity
            GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

            Try

                ' add the parameters
                paramList.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("RepatAssetActionID", SqlDbType.Int, ParameterDirection.Input, RepatAssetActionID))

                ' ProcType.PROCESS marks this as a processing call rather than a get, save or
                ' delete.
                procResult = New GALROREN.Common.DAL.Framework.ProcResult With {
                    .ProcName = "usp_ProcessRepatAssetActionImport_Validate",
                    .RootName = "RepatAssetActionImport_Validate",
                    .Parameters = paramList,
                    .ProcType = GALROREN.Common.DAL.Constants.Enums.ProcType.PROCESS
                }

                ' show the hourglass
                GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                ' setup the db connection and command objects
                Dim conn As New GALROREN.Common.DAL.Framework.Connection
                ' Built before the inner Try so its Connection can be checked in Finally. It is
                ' still Nothing if OpenConn failed.
                Dim sqlCmd As New SqlClient.SqlCommand

                ' init the ticker
                Dim queryStartTicks As Long = Date.Now.Ticks

                ' setup to catch any info or errors from the proc, to write to the Transaction history
                _infoMessage = New StringBuilder
                Try

                    ' open the db connection
                    If (Not (conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password))) Then
                        ' A failed open surfaces here as a plain exception and ends up in the
                        ' result through the generic Catch.
                        Throw New Exception(conn.ConnectionError)
                    End If

                    ' setup the command object
                    sqlCmd.Connection = conn.Conn
                    sqlCmd.CommandType = CommandType.StoredProcedure
                    ' The timeout comes from the DataLayer's per-proc settings, keyed by this
                    ' proc's DBProcData entry.
                    sqlCmd.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(GALROREN.Common.DAL.Constants.Enums.DBProcData.usp_ProcessRepatAssetActionImport_Validate)
                    sqlCmd.CommandText = procResult.ProcName

                    ' assign the parameters
                    sqlCmd.Parameters.AddRange(paramList.ToArray)

                    ' Hooked after the connection opens and before execution, so messages the proc
                    ' raises while running are captured.
                    AddHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    ' execute the sp
                    sqlCmd.ExecuteNonQuery()

                    ' all done
                    procResult.Finalise(validationResult, queryStartTicks)

                Catch sqlEx As SqlClient.SqlException

                    ' aw, balls..
                    procResult.Finalise(validationResult, queryStartTicks, sqlException:=sqlEx)

                Catch ex As Exception

                    ' bugger..
                    procResult.Finalise(validationResult, queryStartTicks, exception:=ex)

                Finally

                    ' gather any info messages from the proc itself
                    procResult.Information = _infoMessage

                    ' remove the InfoMessage event handler if necessary
                    If (sqlCmd.Connection IsNot Nothing) Then
                        ' Unhooked before the connection is closed and disposed, so this instance
                        ' stays detached from it.
                        RemoveHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' process any cache expiry items
                    CacheExpiry.ExpireProcessRelatedCache()

                    ' close the db connection
                    If (conn IsNot Nothing) Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()

                End Try

                ' Returned from inside the outer Try, so the hourglass is hidden before the caller
                ' sees the result.
                Return procResult

            Finally

                ' hide the hourglass
                GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

        Private Sub Proc_InfoMessage(sender As System.Object, e As SqlClient.SqlInfoMessageEventArgs)

            ' One line is added for each message, in arrival order.
            _infoMessage.AppendLine(e.Message)

        End Sub

#End Region

    End Class

End Namespace
