' Runs the usp_ProcessAsset_Refresh stored procedure with an empty parameter list and returns a
' ProcResult that describes the outcome. Execute opens a connection from the stored credentials
' and subscribes to the connection's InfoMessage event, so that server info output is collected in
' a StringBuilder. It then runs the command. In a Finally block it attaches those messages to the
' result, unsubscribes, calls CacheExpiry.ExpireProcessRelatedCache and closes the connection.
' Both success and failure are recorded through ProcResult.Finalise, so exceptions raised inside
' the command are returned in the result instead of being thrown.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Constants
Imports System.Text

Namespace Silos.Asset_Refresh
  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Private _infoMessage As StringBuilder

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Asset_Refresh"

    ''' <summary>
    ''' True only when exactly one cached entry has this id, so zero matches and duplicate matches
    ''' both give False.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return Me.CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      Me._appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' When OverrideQueryTimeout has a value, it replaces the configured timeout for this
    ''' procedure; Nothing falls back to GetQueryTimeout.
    ''' </summary>
    Public Function Execute(Optional ByVal OverrideQueryTimeout As Integer? = Nothing) As ProcResult
      Dim SQLParameters As New List(Of SqlParameter)
      Dim msg As String = Nothing

      APSV.LastActivityDateTime = Date.Now

      Try
        Dim result As New ProcResult With {
                                          .ProcName = "usp_ProcessAsset_Refresh",
                                          .RootName = "Asset_Refresh",
                                          .Parameters = SQLParameters,
                                          .ProcType = DAL.Constants.Enums.ProcType.PROCESS
                                        }
        APSV.ShowDALHourGlass?.Invoke()
        Dim DAC As New Connection()
        With New SqlCommand
          Dim startTime As Long = Date.Now.Ticks
          ' A new builder is created before the handler is attached, because Proc_InfoMessage
          ' appends to whichever builder this field holds.
          _infoMessage = New StringBuilder
          Try
            If Not DAC.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then Throw New Exception(DAC.ConnectionError)
            .Connection = DAC.Conn
            .CommandType = CommandType.StoredProcedure
            .CommandTimeout = If(OverrideQueryTimeout, APSV.DataLayer.GetQueryTimeout(DAL.Constants.Enums.DBProcData.usp_ProcessAsset_Refresh))
            .CommandText = result.ProcName
            .Parameters.AddRange(SQLParameters.ToArray)
            AddHandler .Connection.InfoMessage, AddressOf Proc_InfoMessage
            .ExecuteNonQuery()
            result.Finalise(msg, startTime)
          Catch ex As SqlException
            ' Database errors go into a different Finalise argument position from general
            ' exceptions.
            result.Finalise(msg, startTime, , , ex)
          Catch ex As Exception
            result.Finalise(msg, startTime, , ex)
          Finally
            result.Information = _infoMessage
            ' The handler is removed only after the messages are copied to the result, so no
            ' message raised during the call is lost.
            If .Connection IsNot Nothing Then RemoveHandler .Connection.InfoMessage, AddressOf Proc_InfoMessage
            CacheExpiry.ExpireProcessRelatedCache()
            If DAC IsNot Nothing Then DAC.CloseConn()
            DAC.Dispose()
          End Try
        End With
        Return result
      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class

  Public Class CacheExpiry
    Public Shared Sub ExpireProcessRelatedCache()
    End Sub
  End Class


End Namespace
