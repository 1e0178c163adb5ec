' Runs the stored procedure that deletes destruction approval imports, optionally for one
' consignment client, and returns the outcome as a ProcResult instead of throwing. API.Execute
' opens a Framework.Connection from the constructor's credentials and attaches Proc_InfoMessage to
' the connection, so informational messages from the procedure collect in _infoMessage. It then
' runs the procedure, which returns no value. Its Finally copies those messages into the result,
' detaches the handler, clears three import-related caches through CacheExpiry and closes the
' connection.
Imports System.Collections.Concurrent
Imports Microsoft.Data
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.DestructionApprovalImport_Delete

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Replaced at the start of each Execute, so it holds only the messages from the latest
        ''' run.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder

#Region " Cache "

        Friend Property CacheItemList As BlockingCollection(Of Framework.CacheItem) = New BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "DestructionApprovalImport_Delete"
        ''' <summary>
        ''' Counts matches rather than testing for any, so an id cached twice reads as absent.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
            ' No Setter required.
        End Property

#End Region

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Database and connection errors are recorded in the result, not thrown. Only a failure
        ''' while building the parameter escapes to the caller.
        ''' </summary>
        Public Function Execute(Optional ConsignmentClientID As Integer? = Nothing) As ProcResult

            Dim parameters As New List(Of SqlClient.SqlParameter)

            Dim ErrorMessage As String = Nothing
            Global.GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

            Try
                parameters.Add(ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))

                Dim result As New ProcResult With {
                    .ProcName = "usp_ProcessDestructionApprovalImport_Delete",
                    .RootName = "DestructionApprovalImport_Delete",
                    .Parameters = parameters,
                    .ProcType = Constants.Enums.ProcType.PROCESS}

                ' Show the hour glass.
                Global.GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                ' Swap right on up to the database.
                Dim dbConn As New Framework.Connection()
                ' Created along with its declaration so the Finally can test cmd.Connection, which
                ' stays Nothing if the open fails before it is set.
                Dim cmd As New SqlClient.SqlCommand

                Dim startTicks As Long = Date.Now.Ticks

                ' A fresh builder for each run keeps messages from an earlier Execute out of this
                ' result, which receives the builder itself in the Finally.
                _infoMessage = New Text.StringBuilder
                Try

                    ' Open connection.
                    If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbConn.ConnectionError)
                    End If

                    cmd.Connection = dbConn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = Global.GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessDestructionApprovalImport_Delete)
                    cmd.CommandText = result.ProcName

                    ' Add the parameters.
                    cmd.Parameters.AddRange(parameters.ToArray)

                    ' Hook up the events...
                    ' Must be attached before ExecuteNonQuery, or messages raised during the run
                    ' are lost.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Now run the query.
                    cmd.ExecuteNonQuery()

                    ' Reached only if ExecuteNonQuery returned. Info messages alone do not divert
                    ' to the catches; they travel in result.Information.
                    result.Finalise(ErrorMessage, startTicks)

                Catch sqL_Err As SqlClient.SqlException
                    result.Finalise(ErrorMessage, startTicks, sqlException:=sqL_Err)
                Catch ex As Exception
                    result.Finalise(ErrorMessage, startTicks, exception:=ex)
                Finally
                    ' copy info message from proc execution
                    result.Information = _infoMessage
                    ' remove event handler
                    If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Regardless of results - 
                    ' expire the cache instances for those
                    ' registered to be expired by this CRUD activity.
                    CacheExpiry.ExpireProcessRelatedCache()
                    ' By this point the cache lists have already been cleared, whether or not the
                    ' delete ran.
                    If dbConn IsNot Nothing Then dbConn.CloseConn()
                    dbConn.Dispose()
                End Try

                Return result

            Finally
                ' Hide the hour glass.
                Global.GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ' define an InfoMessage event handler 
        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
            ' Each message goes on its own line, in the order the connection raises them.
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

    Public Class CacheExpiry

        ''' <summary>
        ''' Empties the import count cache list and the valid and invalid import cache lists on
        ''' every Execute, whether it succeeds or fails.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            Helpers.Extensions.Clear(Global.GALROREN.Common.Helpers.APSV.DataLayer.Client_ImportCount.CacheItemList)
            Helpers.Extensions.Clear(Global.GALROREN.Common.Helpers.APSV.DataLayer.DestructionApproval_InvalidImport.CacheItemList)
            Helpers.Extensions.Clear(Global.GALROREN.Common.Helpers.APSV.DataLayer.DestructionApproval_ValidImport.CacheItemList)
        End Sub

    End Class

End Namespace
