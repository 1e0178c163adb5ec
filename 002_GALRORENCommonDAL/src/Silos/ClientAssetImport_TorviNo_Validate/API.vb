' Runs the validation procedure for the asset import with no parameters and collects the server's
' informational messages into the result. Execute opens a connection, attaches the message
' handler, and runs the procedure with ExecuteNonQuery. Outside web use it records a cache expiry
' through DBWebCacheExpiry, then calls Finalise. Its Finally stores the messages, detaches the
' handler, clears the dependent silo caches and closes the connection. The clearing runs whether
' the procedure succeeded or failed.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants

Namespace Silos.ClientAssetImport_TorviNo_Validate

'THIS CODE IS AUTO GENERATED

Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials

  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "ClientAssetImport_TorviNo_Validate"
  Sub New(ByVal appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(ByVal item As CacheItem) _
                item.CacheItemID = id).Count = 1
    End Get
  End Property

  ''' <summary>
  ''' Replaced at the start of each Execute and attached to that run's result, so Information holds
  ''' only that run's messages.
  ''' </summary>
  Private _infoMessage As Text.StringBuilder

  Public Function Execute() As ProcResult

    Dim Parameters As New List(Of SqlParameter)
    Dim ErrorMessage As String = Nothing

    GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

    Try
      Dim ExecutionItem As New ProcResult With {.ProcName = "usp_ProcessClientAssetImport_TorviNo_Validate",
        .RootName = "ClientAssetImport_TorviNo_Validate",
        .Parameters = Parameters,
        .ProcType = Enums.ProcType.PROCESS}

      GALROREN.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

      Dim dbConn As New Connection
      Dim sqlCMD As New SqlCommand
      Dim LinqStartTime As Long = Date.Now.Ticks

      _infoMessage = New System.Text.StringBuilder
      Try

        If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
          Throw New Exception(dbConn.ConnectionError)
        End If

        sqlCMD.Connection = dbConn.Conn
        sqlCMD.CommandType = CommandType.StoredProcedure
        ' The timeout comes from per-procedure settings rather than a fixed value.
        sqlCMD.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessClientAssetImport_TorviNo_Validate)
        sqlCMD.CommandText = ExecutionItem.ProcName

        ' Parameters is an empty list, so the procedure runs without arguments.
        sqlCMD.Parameters.AddRange(Parameters.ToArray)

        'Begin Handling Info Msgs
        ' Attached after the connection opens and before the procedure runs, so its PRINT and
        ' informational messages are collected. It is removed in Finally.
        AddHandler sqlCMD.Connection.InfoMessage, AddressOf Proc_InfoMessage
        'End Handling Info Msgs

        sqlCMD.ExecuteNonQuery()

        ' Skipped when IsWeb is set, so only non-web runs record the expiry.
        If Not GALROREN.Common.Helpers.APSV.IsWeb Then
          GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(20293)
        End If

        ExecutionItem.Finalise(ErrorMessage, LinqStartTime, Nothing, Nothing, Nothing, False)

      Catch ex As SqlException
        ExecutionItem.Finalise(ErrorMessage, LinqStartTime, Nothing, Nothing, ex, False)
      Catch ex As Exception
        ExecutionItem.Finalise(ErrorMessage, LinqStartTime, Nothing, ex, Nothing, False)
      Finally
        ExecutionItem.Information = _infoMessage
        ' Guarded because the handler is attached only when the connection was opened.
        If sqlCMD.Connection IsNot Nothing Then _
             RemoveHandler sqlCMD.Connection.InfoMessage, AddressOf Proc_InfoMessage
        ' Clearing here means reads that follow a failed validation also go back to the database.
        CacheExpiry.ExpireProcessRelatedCache()
        If dbConn IsNot Nothing Then dbConn.CloseConn()
        dbConn.Dispose()
      End Try
      Return ExecutionItem
    Finally
      GALROREN.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

  ''' <summary>
  ''' Each message goes on its own line, in the order the server sends it.
  ''' </summary>
  Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
  End Sub

End Class

End Namespace
