Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants

Namespace Silos.AssetType_MergeDuplicate

    ''' <summary>
    ''' Runs the merge procedure and returns a ProcResult; it never fills CacheItemList.
    ''' </summary>
    Public Class API
        ''' <summary>
        ''' Held for the life of the instance and used on every Execute call to open a new
        ''' connection.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' A field rather than a local, so that Proc_InfoMessage can append to the buffer Execute
        ''' created for the current call.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "AssetType_MergeDuplicate"

        ''' <summary>
        ''' True only when exactly one item carries the id. Zero matches gives False, and so do
        ''' duplicates: two items with id 5 give Count = 2, so the result is False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean

            Get

                Return (From item In CacheItemList
                        Where item.CacheItemID = id).Count = 1

            End Get

        End Property

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub


        ''' <summary>
        ''' The result's ReturnValue comes from the AssetTypeID parameter after the procedure runs,
        ''' not from NewAssetTypeID. Failures are recorded through Finalise rather than thrown to
        ''' the caller.
        ''' </summary>
        Public Function Execute(Optional ByVal AssetTypeID As Integer? = Nothing, Optional ByVal NewAssetTypeID As Integer? = Nothing) As ProcResult

            Dim Params As New List(Of SqlClient.SqlParameter)
            Dim error_resp As String = Nothing


            ' Stamped before anything is attempted, so a call that fails still counts as activity.
            GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

            Try

                ' InputOutput so the procedure can write back a value, read after ExecuteNonQuery.
                Params.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.InputOutput, AssetTypeID))
                Params.Add(GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("NewAssetTypeID", SqlDbType.Int, ParameterDirection.Input, NewAssetTypeID))

                Execute = New ProcResult

                With Execute
                    .ProcName = "usp_ProcessAssetType_MergeDuplicate"
                    .RootName = "AssetType_MergeDuplicate"
                    .Parameters = Params
                    .ProcType = Enums.ProcType.PROCESS
                End With

                ' The null-conditional call does nothing when no delegate is assigned. The outer
                ' Finally hides it again even if setting up the result throws.
                GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke

                Dim conn As New Connection
                Dim cmd As New SqlClient.SqlCommand
                ' Captured before the connection opens, so the time passed to Finalise includes
                ' connecting.
                Dim startTime As Long = Date.Now.Ticks

                ' Fresh buffer per call; the handler appends informational messages the server
                ' sends during execution.
                _infoMessage = New Text.StringBuilder
                Try


                    ' An open failure becomes a plain Exception. That routes it to the general
                    ' Catch below, where it fills the non-SQL exception argument.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessAssetType_MergeDuplicate)
                    cmd.CommandText = Execute.ProcName

                    cmd.Parameters.AddRange(Params.ToArray)

                    ' Attached before execution so that messages raised while the procedure runs
                    ' are collected. It is detached again in Finally.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()

                    ' A NULL written back by the procedure becomes Nothing rather than DBNull.
                    If cmd.Parameters("@AssetTypeID").Value Is DBNull.Value Then
                        Execute.ReturnValue = Nothing
                    Else
                        Execute.ReturnValue = cmd.Parameters("@AssetTypeID").Value
                    End If

                    ' Only non-web callers save the web cache expiry, under the same key as the
                    ' timeout.
                    If Not GALROREN.Common.Helpers.APSV.IsWeb Then GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(22476)

                    Execute.Finalise(error_resp, startTime, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException
                    ' SqlException must be caught before Exception, because it derives from it;
                    ' otherwise this branch would never run.
                    Execute.Finalise(error_resp, startTime, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    Execute.Finalise(error_resp, startTime, Nothing, ex, Nothing, False)
                Finally

                    ' Set even when the call failed, carrying any messages received before the
                    ' error.
                    Execute.Information = _infoMessage

                    ' Connection stays Nothing when OpenConn failed before it was assigned, so
                    ' there is no handler to remove.
                    If cmd.Connection IsNot Nothing Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' In Finally, so related cache expiry happens even when the merge failed.
                    CacheExpiry.ExpireProcessRelatedCache()

                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If

                    conn.Dispose()

                End Try


            Finally

                GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke


            End Try

        End Function


        ''' <summary>
        ''' Each server message goes on its own line, in the order received.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub


    End Class

End Namespace
