' Runs usp_ProcessPickList_Complete for a pick list and reports the outcome as a ProcResult.
' Execute builds the two input parameters and opens a connection using credentials stored at
' construction. During the run, Proc_InfoMessage gathers server info messages into a buffer that
' ends up on the result. Errors while opening, configuring or executing the command are recorded
' on the result rather than raised. In every case CacheExpiry clears the shared pick-list and
' stock-movement caches, and the hourglass shown during the call is hidden again.
Imports System.Collections.Concurrent
Imports System.Data
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.PickList_Complete
    Public Class API

#Region "Cache"
        ''' <summary>
        ''' Recreated at the start of each Execute. Proc_InfoMessage fills it, and the result takes
        ''' it as Information.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "PickList_Complete"
#End Region

#Region "ReadOnly"

        ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region "Constructor"

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Public Functions"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Gives True only for exactly one match, so zero matches or repeated IDs yield
                ' False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property


        ''' <summary>
        ''' PickListID may be Nothing and is passed to ParameterHelper as-is. Undo is False unless
        ''' given and is sent as a bit.
        ''' </summary>
        Public Function Execute(Optional PickListID As Integer? = Nothing, Optional Undo As Boolean = False) As ProcResult
            Dim pms As New List(Of SqlParameter)
            Dim tmpCmdText As String = Nothing

            ' Set before the Try, so the activity time updates even when the call fails.
            Common.Helpers.APSV.LastActivityDateTime = Date.Now
            Try
                pms.Add(Helpers.ParameterHelper.CreateParameter("PickListID", SqlDbType.Int, ParameterDirection.Input, PickListID))
                pms.Add(Helpers.ParameterHelper.CreateParameter("Undo", SqlDbType.Bit, ParameterDirection.Input, Undo))

                ' The procedure name here is also used as CommandText and must exist on the
                ' server.
                Dim pr As New ProcResult With {.ProcName = "usp_ProcessPickList_Complete", .RootName = "PickList_Complete", .Parameters = pms, .ProcType = Constants.Enums.ProcType.PROCESS}
                Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
                Dim dbConnection As New Framework.Connection
                Dim Command As New SqlCommand
                ' Start ticks, passed to Finalise on the success path and on both catch paths.
                Dim ts As Long = Date.Now.Ticks

                _infoMessage = New Text.StringBuilder
                Try

                    ' When OpenConn reports failure, its error text is thrown so the general Catch
                    ' records it on the result.
                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbConnection.ConnectionError)
                    End If

                    Command.Connection = dbConnection.Conn
                    Command.CommandType = CommandType.StoredProcedure
                    ' The command timeout is looked up for this specific procedure.
                    Command.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessPickList_Complete)
                    Command.CommandText = pr.ProcName
                    Command.Parameters.AddRange(pms.ToArray)

                    ' Hooked before execution so messages from the procedure reach the buffer;
                    ' unhooked in Finally.
                    AddHandler Command.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    Command.ExecuteNonQuery()
                    pr.Finalise(tmpCmdText, ts)
                Catch e As SqlException
                    ' Ordered ahead of the general Catch since SqlException derives from
                    ' Exception. Finalise takes it in a separate argument slot.
                    pr.Finalise(tmpCmdText, ts, Nothing, Nothing, e)
                Catch e As Exception
                    pr.Finalise(tmpCmdText, ts, Nothing, e)
                Finally
                    pr.Information = _infoMessage
                    ' The connection is Nothing when opening failed before assignment, so removal
                    ' is skipped in that case.
                    If Not Command.Connection Is Nothing Then
                        RemoveHandler Command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' Clears the caches after every attempt, successful or not.
                    CacheExpiry.ExpireProcessRelatedCache()

                    If Not dbConnection Is Nothing Then
                        dbConnection.CloseConn()
                    End If
                    dbConnection.Dispose()
                End Try
                Return pr
            Finally
                ' Runs on every exit, including when parameter creation fails before the hourglass
                ' was shown.
                Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function
#End Region

#Region "Private Functions"

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            ' Adds each message as a new line to the current call's buffer.
            _infoMessage.AppendLine(e.Message)
        End Sub

#End Region

    End Class

#Region "Cache Expiry"

    Public Class CacheExpiry

        ''' <summary>
        ''' Clears ten caches on the shared data layer, covering pick lists, pick-list items and six
        ''' stock location movement lists.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()

            Common.Helpers.APSV.DataLayer.PickList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.PickList_List.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.PickListItem.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.PickListItem_List.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.StockLocationMovement_ItemStockLocationList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.StockLocationMovement_List.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.StockLocationMovement_PickListList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.StockLocationMovement_ReportList.CacheItemList.Clear()
            Common.Helpers.APSV.DataLayer.StockLocationMovement_StocktakeList.CacheItemList.Clear()
        End Sub
    End Class

#End Region

End Namespace
