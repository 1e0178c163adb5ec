Imports SqlClient = Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.AssetCheckIn_Complete
    ''' <summary>
    ''' Runs the completion procedure for one check-in, then clears the cached check-in results in
    ''' all three silos.
    ''' </summary>
    Public Class API

        ' Properties
#Region "Properties"
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As System.Text.StringBuilder
        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "AssetCheckIn_Complete"
#End Region

        ' Indexers
#Region "Indexers"
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property
#End Region

        ' Constructors
#Region "Constructors"
        Public Sub New(appDbCredentials As AppDBCredentials)
            MyBase.New()
            _appDbCredentials = appDbCredentials
        End Sub
#End Region

        ' Public Methods
#Region "Public Methods"
        ''' <summary>
        ''' Returns a ProcResult on success and on failure. Errors are recorded through Finalise
        ''' instead of being thrown.
        ''' </summary>
        Public Function Execute(
        Optional AssetCheckinID As Integer? = Nothing) As ProcResult

            ' Prepare Parameters
            Dim SQLParameters As New List(Of SqlClient.SqlParameter)

            ' Init These
            Dim ErrorMessage As String = Nothing

            ' Say that it's active
            APSV.LastActivityDateTime = Date.Now

            Try

                ' Add the Parameters
                SQLParameters.Add(ParameterHelper.CreateParameter("AssetCheckinID", SqlDbType.Int, ParameterDirection.InputOutput, AssetCheckinID))

                ' Create the ProcResult
                Dim procResult As New ProcResult() With {
                .ProcName = "usp_ProcessAssetCheckIn_Complete",
                .RootName = "AssetCheckIn_Complete",
                .Parameters = SQLParameters,
                .ProcType = Enums.ProcType.PROCESS}

                ' Let the users know that something is happening
                APSV.ShowDALHourGlass?.Invoke()

                ' Create a new connection
                Dim conn As New Framework.Connection
                Dim cmd As New SqlClient.SqlCommand
                Dim startTicks As Long = Date.Now.Ticks
                ' Capture sql information messages
                _infoMessage = New System.Text.StringBuilder

                Try

                    ' open connection
                    If Not conn.OpenConn(
                _appDbCredentials.Server,
                _appDbCredentials.Database,
                _appDbCredentials.UserName,
                _appDbCredentials.Password) Then

                        ' Handle Connection Errors
                        Throw New Exception(conn.ConnectionError)

                    Else

                        ' assign command to connection
                        cmd.Connection = conn.Conn
                        cmd.CommandType = CommandType.StoredProcedure
                        ' The timeout is read per call from the AssetCheckIn_Complete silo
                        ' settings.
                        cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessAssetCheckIn_Complete)
                        cmd.CommandText = procResult.ProcName

                        cmd.Parameters.AddRange(SQLParameters.ToArray)

                        ' _infoMessage was replaced before the connection opened, so it
                        ' collects only messages raised during this command.
                        AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                        ' Execute the query
                        cmd.ExecuteNonQuery()

                        ' Get any return parameter values
                        If cmd.Parameters("@AssetCheckinID").Value Is DBNull.Value Then
                            ' DBNull is mapped to Nothing, so callers test ReturnValue against
                            ' Nothing.
                            procResult.ReturnValue = Nothing
                        Else
                            procResult.ReturnValue = CType(cmd.Parameters("@AssetCheckinID").Value, Integer?)
                        End If

                        ' Mark as complete
                        procResult.Finalise(ErrorMessage, startTicks, Nothing, Nothing, Nothing, False)

                    End If

                    ' The Finally runs after every exit here. It clears the related caches whether
                    ' the procedure succeeded or failed.
                    Exit Try

                Catch sqlEx As SqlClient.SqlException

                    ' Mark as complete
                    procResult.Finalise(ErrorMessage, startTicks, Nothing, Nothing, sqlEx, False)
                    Exit Try

                Catch ex As Exception

                    ' Mark as complete
                    procResult.Finalise(ErrorMessage, startTicks, Nothing, ex, Nothing, False)
                    Exit Try

                Finally

                    ' Get any extra information from the sqlconnection info messages
                    procResult.Information = _infoMessage

                    ' Remove info message handlers
                    If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    ' Expire any related cache
                    CacheExpiry.ExpireProcessRelatedCache()

                    ' Close the connection
                    If conn IsNot Nothing Then conn.CloseConn()

                    ' Clean Up
                    conn.Dispose()

                End Try

                ' Return procResult
                Return procResult

            Finally

                ' Let the users know that something is finished
                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function
#End Region

        ' Private Methods
#Region "InfoMessage"
        ''' <summary>
        ''' Appends each server info message as its own line while the command runs.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub
#End Region

    End Class
End Namespace
