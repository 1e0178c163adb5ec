' Runs the usp_ProcessSalesOrderLine_DeleteIncorrectCheckIn stored procedure with a serial number,
' a sales order number and two delete flags, and reports the outcome as a ProcResult. While the
' command runs, an InfoMessage handler appends server messages to _infoMessage, which Finally
' copies into the result. After a successful run outside the web host, a web cache expiry is
' saved. Related cache is expired whether the call succeeded or failed.
Imports System.Text
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

#Disable Warning IDE1006
Namespace Silos.SalesOrderLine_DeleteIncorrectCheckIn
#Enable Warning IDE1006
  Public Class API

    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        ' True only when exactly one cached item has the id.
        Return (
                (From item In CacheItemList Where item.CacheItemID = id).Count = 1
              )
      End Get
    End Property

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_DeleteIncorrectCheckIn"

    'Private DB
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Recreated at the start of each Execute and filled by Proc_InfoMessage; the result keeps a
    ''' reference to it.
    ''' </summary>
    Private _infoMessage As StringBuilder

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(
                           Optional AssetSerialNo As String = Nothing,
                           Optional IsDeleteAsset As Boolean = False,
                           Optional IsDeleteProcessedAssetServiceItem As Boolean = False,
                           Optional SalesOrderNo As Integer? = Nothing
                          ) As ProcResult

      Dim qParams As New List(Of SqlClient.SqlParameter)
      Dim colNames As String = Nothing

      APSV.LastActivityDateTime = Date.Now

      Try

        qParams.Add(ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo))
        qParams.Add(ParameterHelper.CreateParameter("IsDeleteAsset", SqlDbType.Bit, ParameterDirection.Input, IsDeleteAsset))
        qParams.Add(ParameterHelper.CreateParameter("IsDeleteProcessedAssetServiceItem", SqlDbType.Bit, ParameterDirection.Input, IsDeleteProcessedAssetServiceItem))
        qParams.Add(ParameterHelper.CreateParameter("SalesOrderNo", SqlDbType.Int, ParameterDirection.Input, SalesOrderNo))


        ' Marked as a PROCESS call; only ExecuteNonQuery runs, so no rows are read back.
        Dim result As New DAL.Framework.ProcResult With {
            .ProcName = "usp_ProcessSalesOrderLine_DeleteIncorrectCheckIn",
            .RootName = "SalesOrderLine_DeleteIncorrectCheckIn",
            .Parameters = qParams,
            .ProcType = Constants.Enums.ProcType.PROCESS
          }

        APSV.ShowDALHourGlass?.Invoke()


        Dim db As New DAL.Framework.Connection,
                proc As New SqlClient.SqlCommand

        Dim appStarted As Long = Date.Now.Ticks

        'Clear any previous entry
        _infoMessage = New StringBuilder
        Try
          ' A failed open becomes an exception that the generic Catch records through Finalise.
          If Not db.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(db.ConnectionError)
          End If

          With proc
            .Connection = db.Conn
            .CommandType = CommandType.StoredProcedure
            .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessSalesOrderLine_DeleteIncorrectCheckIn)
            .CommandText = result.ProcName
            .Parameters.AddRange(qParams.ToArray)
          End With


          ' Attached before execution so messages raised by the procedure are captured.
          AddHandler proc.Connection.InfoMessage, AddressOf Proc_InfoMessage

          proc.ExecuteNonQuery()

          If Not APSV.IsWeb Then
            ' Reached only when ExecuteNonQuery did not throw, and only outside the web host.
            APSV.DataLayer.DBWebCacheExpiry.Save(20922)
          End If

          result.Finalise(colNames, appStarted)

        Catch pEx As SqlClient.SqlException
          result.Finalise(colNames, appStarted, , , pEx)
        Catch ex As Exception
          result.Finalise(colNames, appStarted, , ex)
        Finally
          'Assign the info message
          result.Information = _infoMessage

          'Remove the info message event handler
          If proc.Connection IsNot Nothing Then
            ' The Nothing check covers an open that failed before Connection was assigned.
            RemoveHandler proc.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If

          ' Placed in Finally, so related cache expires on success and failure alike, before the
          ' connection closes.
          CacheExpiry.ExpireProcessRelatedCache()
          db?.CloseConn()
          db.Dispose()
        End Try
        ' Returned in both outcomes; errors are recorded by Finalise rather than rethrown here.
        Return result
      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
      ' Each server message becomes one line of the builder.
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class
End Namespace
