' Runs a stored procedure that takes no parameters, on a new connection built from the credentials
' passed to the constructor, and returns a ProcResult describing the outcome. Server info messages
' raised during the call are collected and attached to the result, whether the call succeeds or
' fails. Outside web mode it also saves a cache-expiry entry. Process-related cache is expired in
' every case before the connection is closed. The busy indicator is shown before the call and
' hidden in the outer Finally.
Imports Microsoft.Data.SqlClient
Imports Microsoft.VisualBasic.CompilerServices
Imports GALROREN.Common.Helpers

Namespace Silos.DBUserPassword_IsCurrent
Public Class API

#Region "Constructors"
  Public Sub New(appDbCredentials As Framework.AppDBCredentials)

    _appDbCredentials = appDbCredentials

  End Sub
#End Region

#Region "Methods"

  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)

  Friend Property CacheName As String = "DBUserPassword_IsCurrent"

  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True only when exactly one cached entry has this ID, so zero matches and duplicate matches
      ' both give False.
      Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Function Execute() As Framework.ProcResult

    ' Stays empty because the procedure takes no inputs. The same list is attached to the result,
    ' so it shows no parameters.
    Dim SQLParameters As New List(Of SqlParameter)
    Dim ErrMessage As String = Nothing

    APSV.LastActivityDateTime = Date.Now

    Try

      Dim result As Framework.ProcResult = New Framework.ProcResult With {.ProcName = "usp_Permissions_ProcessDBUserPassword_IsCurrent",
                                                                          .RootName = "DBUserPassword_IsCurrent",
                                                                          .Parameters = SQLParameters,
                                                                          .ProcType = Constants.Enums.ProcType.PROCESS}

      APSV.ShowDALHourGlass?.Invoke()

      Dim conn As New Framework.Connection
      Dim SQLCommand As New SqlCommand

      Dim start As Long = DateTime.Now.Ticks

      ' A fresh builder is created for each call so that messages from an earlier run do not carry
      ' over into this result.
      _infoMessage = New System.Text.StringBuilder
      Try

        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
          Throw New Exception(conn.ConnectionError)
        End If

        SQLCommand.Connection = conn.Conn
        SQLCommand.CommandType = CommandType.StoredProcedure
        SQLCommand.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_Permissions_ProcessDBUserPassword_IsCurrent)
        SQLCommand.CommandText = result.ProcName
        SQLCommand.Parameters.AddRange(SQLParameters.ToArray)

        ' Attached after the connection is set and before execution, so messages raised by
        ' ExecuteNonQuery are captured by Proc_InfoMessage.
        AddHandler SQLCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage

        SQLCommand.ExecuteNonQuery()

        If Not APSV.IsWeb Then
          APSV.DataLayer.DBWebCacheExpiry.Save(21358)
        End If

        ' Finalise gets the start ticks for timing. The catch branches pass the SQL exception in
        ' the fifth argument and any other exception in the fourth.
        result.Finalise(ErrMessage, start,,,)

      Catch dbEx As SqlException
        result.Finalise(ErrMessage, start,,, dbEx)
      Catch generalEx As Exception
        result.Finalise(ErrMessage, start,, generalEx)
      Finally

        ' Assigned in Finally so the collected messages reach the result even when the procedure
        ' failed.
        result.Information = _infoMessage

        If SQLCommand.Connection IsNot Nothing Then
          ' Detached so the connection no longer calls back into this instance after the call.
          RemoveHandler SQLCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
        End If

        CacheExpiry.ExpireProcessRelatedCache()

        If conn IsNot Nothing Then
          conn.CloseConn()
        End If

        conn.Dispose()

      End Try

      Return result

    Finally

      APSV.HideDALHourGlass?.Invoke

    End Try

  End Function
  Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub
#End Region

#Region "Properties"

  Private _infoMessage As System.Text.StringBuilder

  Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#End Region

End Class
End Namespace
