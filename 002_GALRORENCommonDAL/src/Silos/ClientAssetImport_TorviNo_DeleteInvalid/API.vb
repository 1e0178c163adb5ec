' Executes one stored procedure with no arguments and reports success or failure through the
' returned ProcResult, not through exceptions. Execute opens a connection from the constructor's
' credentials and attaches Proc_InfoMessage so informational server output builds up in
' _infoMessage. It runs the procedure and finalises the result. In its Finally block it then
' stores those messages on the result, detaches the handler, expires dependent caches through
' CacheExpiry and closes the connection. CacheExpiry clears the same nine lists as the Delete silo
' in this document.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.ClientAssetImport_TorviNo_DeleteInvalid
   ''' <summary>
   ''' Runs usp_ProcessClientAssetImport_TorviNo_DeleteInvalid with no parameters, then clears the
   ''' cached lists the delete affects.
   ''' </summary>
   Public Class API
      ReadOnly _appDbCredentials As AppDBCredentials

      Dim _infoMessage As Text.StringBuilder

      Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
      Friend Property CacheName As String = "ClientAssetImport_TorviNo_DeleteInvalid"

      Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
         Get
            ' Returns True only for exactly one match; zero matches or a duplicated id give False.
            ' Each call walks the full list.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
         End Get
      End Property

      Public Sub New(ByVal appDbCredentials As AppDBCredentials)
         _appDbCredentials = appDbCredentials
      End Sub

      Public Function Execute() As ProcResult
         Dim ret As ProcResult

         Dim parms As New List(Of SqlParameter)
         Dim postParameterPopulateCriteria As String = Nothing

         ' Set first, so an attempt that fails to connect still updates the activity time.
         APSV.LastActivityDateTime = Date.Now

         Try

            ret = New ProcResult With {.ProcName = "usp_ProcessClientAssetImport_TorviNo_DeleteInvalid", .RootName = "ClientAssetImport_TorviNo_DeleteInvalid", .Parameters = parms, .ProcType = Enums.ProcType.PROCESS}

            APSV.ShowDALHourGlass?.Invoke()

            Dim dbConnection As New Connection
            Dim dbCommand As New SqlCommand

            ' Ticks captured before the open, so the timing passed to Finalise includes
            ' connecting.
            Dim functionStart = Date.Now.Ticks

            _infoMessage = New Text.StringBuilder
            Try
               ' A False return from OpenConn is rethrown as a plain Exception with the connection
               ' error text, which the general Catch turns into a failed result.
               If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbConnection.ConnectionError)

               dbCommand.Connection = dbConnection.Conn
               dbCommand.CommandType = Data.CommandType.StoredProcedure
               dbCommand.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessClientAssetImport_TorviNo_DeleteInvalid)
               dbCommand.CommandText = ret.ProcName
               ' No parameters are defined, so this adds none; it mirrors the Parameters list
               ' already stored on ret.
               dbCommand.Parameters.AddRange(parms.ToArray)

               ' Attached once the command has its connection; PRINT output and informational
               ' messages from the procedure reach Proc_InfoMessage through this event.
               AddHandler dbCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage

               dbCommand.ExecuteNonQuery()

               ' Only after ExecuteNonQuery returns without error, and never in the web host.
               If Not APSV.IsWeb Then APSV.DataLayer.DBWebCacheExpiry.Save(20311)

               ret.Finalise(postParameterPopulateCriteria, functionStart)

            Catch sEx As SqlException
               ' Must precede the general Catch, since SqlException inherits from Exception; SQL
               ' errors and other errors go to different optional parameters of Finalise.
               ret.Finalise(postParameterPopulateCriteria, functionStart, , , sEx)
            Catch ex As Exception
               ret.Finalise(postParameterPopulateCriteria, functionStart, , ex)
            Finally
               ' Set on success and failure alike; the builder is renewed before the connection
               ' opens.
               ret.Information = _infoMessage

               ' Removing the handler means later messages on this connection no longer reach this
               ' instance's builder.
               If dbCommand.Connection IsNot Nothing Then RemoveHandler dbCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage

               ' Always runs, even after a failure, so dependent caches are dropped either way.
               CacheExpiry.ExpireProcessRelatedCache()

               If dbConnection IsNot Nothing Then dbConnection.CloseConn()

               ' Disposal follows the close on every path through the inner Try.
               dbConnection.Dispose()

            End Try

            Return ret

         Finally
            ' Paired with the show call above; runs on every exit once the return value is set.
            APSV.HideDALHourGlass?.Invoke()
         End Try

      End Function

      Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
         ' Appends each server message as its own line, in the order received.
         _infoMessage.AppendLine(e.Message)
      End Sub

   End Class

   Public Class CacheExpiry

      Public Shared Sub ExpireProcessRelatedCache()
         ' Empties the cache lists of other data-layer entries fed by client and asset import
         ' data; the silo's own CacheItemList is left untouched.
         APSV.DataLayer.Client.CacheItemList.Clear()
         APSV.DataLayer.Client_ImportCount.CacheItemList.Clear()
         APSV.DataLayer.Client_List.CacheItemList.Clear()
         APSV.DataLayer.Client_OwnerList.CacheItemList.Clear()
         APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
         APSV.DataLayer.ClientAsset_TorviNo_ImportCount.CacheItemList.Clear()
         APSV.DataLayer.ClientAssetImport_TorviNo_InvalidImport.CacheItemList.Clear()
         APSV.DataLayer.ClientAssetImport_TorviNo_ValidImport.CacheItemList.Clear()
         APSV.DataLayer.RepatAssetDecision.CacheItemList.Clear()
      End Sub

   End Class
End Namespace
