Imports System.Collections.Concurrent
Imports System.Text
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.Asset_UpdateAssetType

Public Class API
  Private ReadOnly _appDbCredentials As AppDBCredentials
  Private _infoMessage As StringBuilder
  Friend Property CacheItemList As New BlockingCollection(Of GALROREN.Common.DAL.Framework.CacheItem)
  Friend Property CacheName As String = "Asset_UpdateAssetType"

  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(ByVal appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  ''' <summary>
  ''' AssetID is InputOutput, and its value after the proc runs becomes ReturnValue.
  ''' </summary>
  Public Function Execute(Optional AssetID As Integer? = Nothing, Optional NewAssetTypeID As Integer? = Nothing) As ProcResult
    Dim params As New List(Of SqlParameter)
    Dim infoMessage As String = Nothing
    APSV.LastActivityDateTime = DateTime.Now

    Try
      params.Add(ParameterHelper.CreateParameter(NameOf(AssetID), SqlDbType.Int, ParameterDirection.InputOutput, AssetID))
      params.Add(ParameterHelper.CreateParameter(NameOf(NewAssetTypeID), SqlDbType.Int, ParameterDirection.Input, NewAssetTypeID))
      Dim result = New ProcResult With {.ProcName = "usp_ProcessAsset_UpdateAssetType",
                                        .RootName = "Asset_UpdateAssetType",
                                        .Parameters = params,
                                        .ProcType = Constants.Enums.ProcType.PROCESS}

      ' Shown only once the parameters are built. The outer Finally hides it on every exit.
      APSV.ShowDALHourGlass?.Invoke()

      'Set up the connection and command object
      Dim dbConn As New Framework.Connection
      Dim command As New SqlCommand()
      Dim dbQueryID As Long = DateTime.Now.Ticks
      'Initialise the Information property (we store any PRINT messages from the executed query in the information property)
      _infoMessage = New StringBuilder()

      Try
        If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
          Throw New Exception(dbConn.ConnectionError)
        End If

        'Set up the command object used to execute the proc
        command.Connection = dbConn.Conn
        command.CommandType = CommandType.StoredProcedure
        command.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessAsset_UpdateAssetType)
        command.CommandText = result.ProcName
        'Add the parameters to the command object
        command.Parameters.AddRange(params.ToArray)
        'Hook up an event handler to the InfoMessage event
        AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage

        'Finally, execute our proc
        command.ExecuteNonQuery()

        'Store the returnvalue (so the caller can use it)
        If command.Parameters("@AssetID").Value Is DBNull.Value Then
          ' A DBNull output becomes an empty Integer? rather than 0.
          result.ReturnValue = New Integer?
        Else
          ' DirectCast unboxes the boxed Integer straight into Integer?.
          result.ReturnValue = DirectCast(command.Parameters("@AssetID").Value, Integer?)
        End If

        ' Saved only outside the web context, and only after the proc completed without throwing.
        If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(21375)

        result.Finalise(infoMessage, dbQueryID, Nothing, Nothing, Nothing, False)
      Catch sqlex As SqlException
        result.Finalise(infoMessage, dbQueryID, Nothing, Nothing, sqlex, False)
      Catch ex As Exception
        result.Finalise(infoMessage, dbQueryID, Nothing, ex, Nothing, False)
      Finally
        'Store the infomessages to the results object so the caller can do something with them
        result.Information = _infoMessage
        'remove the event handler (this step may be unneccessary but does no harm)
        If command.Connection IsNot Nothing Then RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage

        ' This is in Finally, so related cache is expired even when the proc failed.
        CacheExpiry.ExpireProcessRelatedCache()

        If dbConn IsNot Nothing Then
          dbConn.CloseConn()
        End If
        dbConn.Dispose()
      End Try

      Return result
    Finally
      APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function

  Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
    'This event handler collects the print statements from the executed proc into a stringbuilder object.
    _infoMessage.AppendLine(e.Message)
  End Sub

End Class

End Namespace
