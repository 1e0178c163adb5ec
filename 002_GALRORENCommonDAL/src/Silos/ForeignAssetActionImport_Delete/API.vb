' Runs the usp_ProcessForeignAssetActionImport_Delete stored procedure for an optional consignment
' client and returns the outcome as a ProcResult rather than throwing. Execute opens a
' Framework.Connection from the credentials given to the constructor. While the command runs,
' server info messages reach Proc_InfoMessage and are collected in a builder made for that call.
' Afterwards Execute attaches those messages to the result, clears the related silo caches through
' CacheExpiry and closes the connection. Show and hide hourglass callbacks bracket the work, and
' the hide call sits in an outer Finally.
Imports Microsoft.Data

Namespace Silos.ForeignAssetActionImport_Delete
''' <summary>
''' application programming interface
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials
    Private _infoMessage As Text.StringBuilder

    ''' <summary>
    ''' CacheExists reads this list, but nothing in this class adds to it.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "ForeignAssetActionImport_Delete"

    ''' <summary>
    ''' Returns True only when exactly one item has the ID. No match gives False, and so does a
    ''' duplicate: two items with ID 5 count as 2, which yields False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
        Get
            Return (From item In CacheItemList
                    Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional ByVal ConsignmentClientID? As Integer = Nothing) As GALROREN.Common.DAL.Framework.ProcResult
        Dim listParams As New List(Of SqlClient.SqlParameter)
        Dim msg As String = Nothing

        ' This is set before any work starts, so activity is recorded even when the call later
        ' fails.
        GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

        Try
            listParams.Add(Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID))

            Dim procResult As New GALROREN.Common.DAL.Framework.ProcResult With {.ProcName = "usp_ProcessForeignAssetActionImport_Delete",
                                                                            .RootName = "ForeignAssetActionImport_Delete",
                                                                            .Parameters = listParams,
                                                                            .ProcType = Constants.Enums.ProcType.PROCESS}

            GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

            Dim oConnection As New Framework.Connection
            Dim oCommand As New SqlClient.SqlCommand
            ' Taken before the connection opens, so anything Finalise derives from it includes the
            ' time spent opening. Ticks are 100-nanosecond units, so one second is 10,000,000.
            Dim startTicks As Int64 = Date.Now.Ticks
            ' Replaced on each call; Proc_InfoMessage appends to whichever builder this field
            ' holds when a message arrives.
            _infoMessage = New Text.StringBuilder
            Try
                ' A failed open becomes an exception carrying ConnectionError, which the general
                ' Catch turns into a failed result.
                If oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    Throw New Exception(oConnection.ConnectionError)
                End If

                oCommand.Connection = oConnection.Conn
                oCommand.CommandType = CommandType.StoredProcedure
                oCommand.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessForeignAssetActionImport_Delete)
                oCommand.CommandText = procResult.ProcName
                oCommand.Parameters.AddRange(listParams.ToArray)

                AddHandler oCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                oCommand.ExecuteNonQuery()

                procResult.Finalise(msg, startTicks)
            Catch sqlEx As SqlClient.SqlException
                ' A SqlException goes in the fifth argument and any other exception in the fourth,
                ' so each kind reaches Finalise in its own slot.
                procResult.Finalise(msg, startTicks, , , sqlEx)
            Catch ex As Exception
                procResult.Finalise(msg, startTicks, , ex)
            Finally
                procResult.Information = _infoMessage
                If oCommand.Connection IsNot Nothing Then RemoveHandler oCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
                'run this regardless of success or failure to ensure 
                CacheExpiry.ExpireProcessRelatedCache()
                If oConnection IsNot Nothing Then oConnection.CloseConn()
                oConnection.Dispose()
            End Try

            Return procResult
        Finally
            GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
