' Runs usp_ProcessUndoRepatAssetActionImport_Validate for an optional owner client and reports the
' outcome as a ProcResult. API.Execute builds the single OwnerClientID parameter, opens a
' connection from the stored credentials, gathers the procedure's informational messages through
' Proc_InfoMessage, and finalises the result with the start ticks and any caught exception.
' Cleanup in the Finally block detaches the handler, calls CacheExpiry and closes the connection;
' here CacheExpiry does nothing.
Imports SqlClient = Microsoft.Data.SqlClient

Namespace Silos.UndoRepatAssetActionImport_Validate

  Public Class API

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    Private _infoMessage As Text.StringBuilder

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)

    Friend Property CacheName As String = "UndoRepatAssetActionImport_Validate"

    ''' <summary>
    ''' True only for exactly one cached item with the given ID; zero or several matches give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional OwnerClientID As Int32? = Nothing) As Framework.ProcResult
      Dim Parameters As New List(Of SqlClient.SqlParameter)
      Dim userErrorMessage As String = Nothing

      Common.Helpers.APSV.LastActivityDateTime = Date.Now

      Try
        ' OwnerClientID goes to CreateParameter as given, including Nothing when the caller omits
        ' it.
        Parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("OwnerClientID", SqlDbType.Int, ParameterDirection.Input, OwnerClientID))

        Dim Result As New Framework.ProcResult With {
          .ProcName = "usp_ProcessUndoRepatAssetActionImport_Validate",
          .RootName = "UndoRepatAssetActionImport_Validate",
          .Parameters = Parameters,
          .ProcType = DAL.Constants.Enums.ProcType.PROCESS
        }

        Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

        Dim cn As New Framework.Connection
        Dim cmd As New SqlClient.SqlCommand
        ' Ticks taken here, just before the connection is opened, are handed to Finalise on every
        ' path.
        Dim start = Date.Now.Ticks

        _infoMessage = New Text.StringBuilder
        Try
          If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(cn.ConnectionError)
          End If

          cmd.Connection = cn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(DAL.Constants.Enums.DBProcData.usp_ProcessUndoRepatAssetActionImport_Validate)
          cmd.CommandText = Result.ProcName
          cmd.Parameters.AddRange(Parameters.ToArray)

          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

          cmd.ExecuteNonQuery()

          ' Success path: both exception arguments are Nothing and only the start ticks are
          ' passed.
          Result.Finalise(userErrorMessage, CType(start, Long?), Nothing, Nothing, Nothing, False)

        Catch ex As SqlClient.SqlException
          Result.Finalise(userErrorMessage, CType(start, Long?), Nothing, Nothing, ex, False)
        Catch ex As Exception
          ' Non-SQL failures, including a failed OpenConn, land in the general-exception argument.
          Result.Finalise(userErrorMessage, CType(start, Long?), Nothing, ex, Nothing, False)
        Finally
          ' Set in Finally so messages received before a failure are still returned with the
          ' result.
          Result.Information = _infoMessage

          If cmd.Connection IsNot Nothing Then
            RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If

          CacheExpiry.ExpireProcessRelatedCache()

          If cn IsNot Nothing Then
            cn.CloseConn()
          End If

          cn.Dispose()
        End Try

        Return Result
      Finally
        Common.Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

    ''' <summary>
    ''' Appends each server message on its own line to the builder created for the current Execute
    ''' call.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class

  Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
      ' place to expire any required cached information related to the activities of this process
    End Sub

  End Class

End Namespace
