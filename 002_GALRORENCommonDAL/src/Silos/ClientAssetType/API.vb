' Runs a single processing procedure for a client's asset type choice and reports the outcome as a
' ProcResult. Execute passes the four values as input parameters and gathers any informational
' messages the server raises while running into a buffer made for that call. Whatever the outcome,
' the Finally block attaches those messages to the result, detaches the handler and clears related
' caches through CacheExpiry before the connection closes.
Imports System.Collections.Concurrent
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientAssetType

  Public Class API
    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "ClientAssetType"

    ''' <summary>
    ''' True only when exactly one item in CacheItemList has the given ID; none or duplicates give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property [CacheExists](id As Long) As Boolean
      Get
        Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
      End Get
    End Property

    Public Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' IsSelected is a non-nullable Boolean sent as a bit, so it defaults to False, while the three
    ''' nullable IDs are passed to the helper as given.
    ''' </summary>
    Public Function Execute(
                  ByVal Optional AssetTypeID As Integer? = Nothing,
                  ByVal Optional ClientAssetTypeID As Integer? = Nothing,
                  ByVal Optional ClientID As Integer? = Nothing,
                  ByVal Optional IsSelected As Boolean = False) As ProcResult

      Dim Parameters As New List(Of SqlParameter)
      Dim errorMessage As String = Nothing

      APSV.LastActivityDateTime = Date.Now
      Try
        Parameters.Add(Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID))
        Parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientAssetTypeID", SqlDbType.Int, ParameterDirection.Input, ClientAssetTypeID))
        Parameters.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
        Parameters.Add(Helpers.ParameterHelper.CreateParameter("IsSelected", SqlDbType.Bit, ParameterDirection.Input, IsSelected))

        Dim result = New ProcResult With {
            .ProcName = "usp_ProcessClientAssetType",
            .RootName = "ClientAssetType",
            .Parameters = Parameters,
            .ProcType = Constants.Enums.ProcType.PROCESS
        }

        APSV.ShowDALHourGlass?.Invoke()
        Dim oConnection As New Connection
        ' Created before the Try so the Finally can test its Connection, which stays Nothing if
        ' OpenConn fails before it is assigned.
        Dim cmd As New SqlCommand
        Dim started As Long = Date.Now.Ticks
        ' A new buffer for each call, held locally so that calls on the same instance do not share it.
        Dim infoMessage As New Text.StringBuilder
        Dim infoHandler As SqlInfoMessageEventHandler = Sub(sender, e) infoMessage.AppendLine(e.Message)

        Try
          If Not oConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(oConnection.ConnectionError)
          cmd.Connection = oConnection.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessClientAssetType)
          cmd.CommandText = result.ProcName
          cmd.Parameters.AddRange(Parameters.ToArray)
          ' The handler is attached before execution so PRINT and
          ' low-severity messages are captured.
          AddHandler cmd.Connection.InfoMessage, infoHandler
          cmd.ExecuteNonQuery()
          ' Outside web mode, records a web cache expiry under a fixed numeric key for this
          ' procedure.
          If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(20159)
          result.Finalise(errorMessage, started)
        Catch ex As SqlException
          result.Finalise(errorMessage, started, Nothing, Nothing, ex)
        Catch ex As Exception
          result.Finalise(errorMessage, started, Nothing, ex)
        Finally
          ' Set on every path, so messages printed before a failure still reach the caller
          ' alongside the error.
          result.Information = infoMessage
          ' The Nothing test avoids detaching from a connection that was never assigned, and
          ' detaching stops the connection from keeping this call's handler.
          If cmd.Connection IsNot Nothing Then
            RemoveHandler cmd.Connection.InfoMessage, infoHandler
          End If
          ' Runs even after a failure, so the related cached lists are dropped whenever the
          ' procedure was attempted.
          CacheExpiry.ExpireProcessRelatedCache()
          If oConnection IsNot Nothing Then
            oConnection.CloseConn()
          End If
          oConnection.Dispose()
        End Try

        Return result

      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

  End Class

End Namespace
