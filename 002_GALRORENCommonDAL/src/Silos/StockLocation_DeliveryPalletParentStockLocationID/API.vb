' Runs the stored procedure usp_ProcessStockLocation_DeliveryPalletParentStockLocationID with a
' name and an ID, and reports the outcome through a ProcResult. A caller that passes a WebUID is
' first looked up and checked for role access. Web callers without a WebUID are turned away before
' any database work. The procedure runs as a non-query, and any server info messages are collected
' into the shared _infoMessage field by Proc_InfoMessage. After every run, pass or fail,
' process-related cache is expired and the connection is closed.
Imports System.Collections.Concurrent
Imports System.Text
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.Constants.Enums
Imports Microsoft.Data.SqlClient

Namespace Silos.StockLocation_DeliveryPalletParentStockLocationID

Public Class API

#Region "BOILERPLATE"
  Private ReadOnly _appDbCredentials As AppDBCredentials
  Private _infoMessage As StringBuilder
  ''' <summary>
  ''' True only when exactly one item has this ID, so both no match and a duplicate ID give False.
  ''' </summary>
  Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
  Friend Property CacheName As String = "StockLocation_DeliveryPalletParentStockLocationID"

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub
#End Region

  Public Function Execute(Optional ParentStockLocationName As String = Nothing,
                          Optional StockLocationID As Integer? = Nothing,
                          Optional WebUID As Integer? = Nothing) As ProcResult

    Dim cpx As New List(Of SqlParameter)
    Dim cp As ProcResult
    Dim compositeUserName As String = Nothing

    GALROREN.Common.Helpers.APSV.LastActivityDateTime = Date.Now

    Try
      cpx.Add(ParameterHelper.CreateParameter("ParentStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, ParentStockLocationName))
      cpx.Add(ParameterHelper.CreateParameter("StockLocationID", SqlDbType.Int, ParameterDirection.Input, StockLocationID))
      cp = New ProcResult With {
        .ProcName = "usp_ProcessStockLocation_DeliveryPalletParentStockLocationID",
        .RootName = "StockLocation_DeliveryPalletParentStockLocationID",
        .Parameters = cpx,
        .ProcType = Constants.Enums.ProcType.PROCESS}

      ' A web caller with no WebUID gets a result finalised with the last flag set to True and
      ' returns without opening a connection.
      If APSV.IsWeb AndAlso Not WebUID.HasValue Then
        cp.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return cp
      ElseIf WebUID.HasValue Then

        ' Any failed lookup returns early with that lookup's error; compositeUserName is set only
        ' after the user row is read, so it is passed to every later Finalise call.
        Dim rslt = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not rslt.Success Then
          cp.Finalise(compositeUserName, Nothing, rslt.ExtendedErrorMessage, Nothing, Nothing, False)
          Return cp
        Else
          ' Takes the first row of a successful lookup, so success is expected to bring back at
          ' least one row.
          compositeUserName = rslt.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

          ' A lookup that succeeds but returns no rows for this role counts as no edit permission.
          rslt = APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(523,
                           rslt.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
          If Not rslt.Success Then
            cp.Finalise(compositeUserName, Nothing, rslt.ExtendedErrorMessage, Nothing, Nothing, False)
            Return cp
          ElseIf GeneralHelpers.IsEmpty(rslt.Data) Then
            cp.Finalise(compositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
            Return cp
          End If
        End If
      End If

      ' Every return inside the outer Try, including the early permission returns, passes through
      ' the outer Finally, which hides the hourglass.
      APSV.ShowDALHourGlass?.Invoke()

      Using cn As New Connection

        Dim dCmd = New SqlCommand
        ' Taken before the connection opens, so the timing passed to Finalise includes connection
        ' time.
        Dim StartTime As Long = Date.Now.Ticks

        ' Renewed on each call so messages from an earlier run are not carried into this result.
        _infoMessage = New StringBuilder
        Try
          ' A failed open is rethrown as a general Exception, so it is finalised through the
          ' non-SQL catch with the connection's error text.
          If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(cn.ConnectionError)
          End If

          dCmd.Connection = cn.Conn
          dCmd.CommandType = CommandType.StoredProcedure
          dCmd.CommandTimeout = GALROREN.Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessStockLocation_DeliveryPalletParentStockLocationID)
          dCmd.CommandText = cp.ProcName
          dCmd.Parameters.AddRange(cpx.ToArray)

          ' Attached before execution so that messages raised while the procedure runs are
          ' captured.
          AddHandler dCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          dCmd.ExecuteNonQuery()

          If Not APSV.IsWeb Then
            GALROREN.Common.Helpers.APSV.DataLayer.DBWebCacheExpiry.Save(20239)
          End If

          cp.Finalise(compositeUserName, StartTime, Nothing, Nothing, Nothing, False)

        Catch ex As SqlException
          cp.Finalise(compositeUserName,
                      StartTime,
                      Nothing,
                      Nothing,
                      ex,
                      False)
        Catch ex As Exception
          cp.Finalise(compositeUserName,
                      StartTime,
                      Nothing,
                      ex,
                      Nothing,
                      False)
        Finally
          ' Runs after success and after either catch, so info messages, handler removal, cache
          ' expiry and connection close happen on every path.
          cp.Information = _infoMessage
          If dCmd.Connection IsNot Nothing Then
            RemoveHandler dCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If
          CacheExpiry.ExpireProcessRelatedCache()

          If cn IsNot Nothing Then
            cn.CloseConn()
          End If
        End Try

      End Using
      Return cp

    Finally
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

  Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub

End Class

End Namespace
