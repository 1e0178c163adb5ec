' Runs one stored procedure that processes a two-factor authenticator request for a database user
' and returns the outcome as a ProcResult. Execute builds the DBUserID parameter, opens a
' connection from the constructor's credentials and runs the procedure. Proc_InfoMessage gathers
' server messages into the StringBuilder that Execute resets on each call. Success and failure are
' both recorded in the result rather than thrown, and process-related cache is expired afterwards
' either way.
Namespace Silos.DBUser_TwoFactorAuthenticatorRequest

  Public Class API
#Region "Properties"

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    Private _infoMessage As System.Text.StringBuilder
    Friend Property CacheItemList As System.Collections.Concurrent.BlockingCollection(Of Framework.CacheItem) = New System.Collections.Concurrent.BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "DBUser_TwoFactorAuthenticatorRequest"

    Default Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
      Get
        ' True only when exactly one cached item has this id, so a missing id and a duplicated id
        ' both give False.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Methods"

    Public Function Execute(Optional ByVal DBUserID As Integer? = Nothing) As Framework.ProcResult
      Dim Params As New List(Of Microsoft.Data.SqlClient.SqlParameter)
      Dim ResultXml As String = Nothing
      Dim Result As Framework.ProcResult
      Dim StartDateStamp As Int64

      Global.GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

      Try
        Params.Add(Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))

        Result = New Framework.ProcResult With {.ProcName = "usp_Permissions_ProcessDBUser_TwoFactorAuthenticatorRequest", .RootName = "DBUser_TwoFactorAuthenticatorRequest", .Parameters = Params, .ProcType = Constants.Enums.ProcType.PROCESS}

        Global.GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

        Dim dbConn As New Framework.Connection
        Dim cmd As New Microsoft.Data.SqlClient.SqlCommand
        StartDateStamp = DateTime.Now.Ticks

        ' A new buffer on each call keeps messages from earlier runs out of Result.Information.
        _infoMessage = New System.Text.StringBuilder
        Try
          ' A failed open throws with the connection's error text, which the general handler below
          ' records in Result.
          If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(dbConn.ConnectionError)
          End If
          cmd.Connection = dbConn.Conn

          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = Global.GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUser_TwoFactorAuthenticatorRequest)

          cmd.CommandText = Result.ProcName

          cmd.Parameters.AddRange(Params.ToArray)

          ' Attached before execution so that server messages raised during the procedure reach
          ' Proc_InfoMessage; the Finally block detaches it.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

          cmd.ExecuteNonQuery()

          If Not Global.GALROREN.Common.Helpers.APSV.IsWeb Then
            Global.GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(21741)
          End If

          ' ResultXml stays Nothing because ExecuteNonQuery reads no result rows.
          Result.Finalise(ResultXml, StartDateStamp)

        Catch sqlEx As Microsoft.Data.SqlClient.SqlException
          Result.Finalise(ResultXml, StartDateStamp, , , sqlEx)
        Catch generalEx As Exception
          Result.Finalise(ResultXml, StartDateStamp, , generalEx)
        Finally
          Result.Information = _infoMessage
          If cmd.Connection IsNot Nothing Then
            RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If

          CacheExpiry.ExpireProcessRelatedCache()

          dbConn?.CloseConn()
          dbConn.Dispose()
        End Try

        Return Result

      Finally
        ' This outer Finally hides the hourglass even when building the parameter or the result
        ' throws.
        Global.GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
      ' Each message goes on its own line.
      _infoMessage.AppendLine(e.Message)
    End Sub

#End Region

  End Class

End Namespace
