' Saves a destruction-certificate file reference through a stored procedure and reports the
' outcome in a ProcResult rather than by throwing. Save opens a connection with the credentials
' given at construction, runs the procedure and reads the certificate ID back from its InputOutput
' parameter. Related cache is expired and the connection is closed on every path.
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient

Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers


Namespace Silos.DestructionCertificate_FileRef

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "DestructionCertificate_FileRef"

    ''' <summary>
    ''' Returns True only when exactly one stored item has this ID, so both zero and duplicate
    ''' matches give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Function Save(AssetFileRefID As Integer?, CertificateFileRefID As Integer?, DestructionCertificateID As Integer?) As ProcResult

      Dim pc As New List(Of SqlParameter)
      Dim Err As String = Nothing

      APSV.LastActivityDateTime = Date.Now

      Try

        pc.Add(ParameterHelper.CreateParameter("AssetFileRefID", SqlDbType.Int, ParameterDirection.Input, AssetFileRefID))
        pc.Add(ParameterHelper.CreateParameter("CertificateFileRefID", SqlDbType.Int, ParameterDirection.Input, CertificateFileRefID))
        ' InputOutput lets the procedure write the ID back, where it is read after execution.
        pc.Add(ParameterHelper.CreateParameter("DestructionCertificateID", SqlDbType.Int, ParameterDirection.InputOutput, DestructionCertificateID))

        Dim procResult As New ProcResult With {
                  .ProcName = "usp_SaveDestructionCertificate_FileRef",
                  .RootName = "DestructionCertificate_FileRef",
                  .Parameters = pc,
                  .ProcType = Constants.Enums.ProcType.SAVE}

        ' The matching hide sits in the outer Finally, so it runs on every exit path.
        APSV.ShowDALHourGlass?.Invoke()
        'create a Connection object
        Dim dbconn As New Connection
        Dim cmd As SqlCommand
        Dim StartAt As Long = Date.Now.Ticks

        Try
          'try to open the connection - if failed - maybe server not available - raise error
          Dim openResult As Boolean = dbconn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
          If openResult = False Then Throw New Exception(dbconn.ConnectionError)

          cmd = New SqlCommand With {
          .Connection = dbconn.Conn,
          .CommandType = CommandType.StoredProcedure,
          .CommandTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveDestructionCertificate_FileRef),
          .CommandText = procResult.ProcName}

          'add the params
          cmd.Parameters.AddRange(pc.ToArray)
          cmd.ExecuteNonQuery()

          'take the pk if there is one and pass it back
          If cmd.Parameters("@DestructionCertificateID").Value Is DBNull.Value Then Throw New Exception("No value was returned for DestructionCertificateID")
          ' A DBNull value raises an exception above instead, which reaches the caller as a failed
          ' ProcResult through the general Catch.
          procResult.ReturnValue = DirectCast(cmd.Parameters("@DestructionCertificateID").Value, Integer?)

          ' Runs outside web mode only. It comes before Finalise, so a failure here marks the save
          ' as failed even though the procedure has already run.
          If APSV.IsWeb = False Then
            APSV.DataLayer.DBWebCacheExpiry.Save(19120)
          End If

          'log usage and performance
          procResult.Finalise(Err, StartAt)

        Catch ex3 As SqlException
          procResult.Finalise(Err, StartAt, , , ex3)
        Catch ex2 As Exception
          procResult.Finalise(Err, StartAt, , ex2)
        Finally
          ' Placed in Finally so that related cache is expired even when the save failed or the
          ' connection never opened.
          CacheExpiry.ExpireSaveRelatedCache()
          If Not dbconn Is Nothing Then
            dbconn.CloseConn()
          End If
          dbconn.Dispose()
        End Try

        ' Returned on both success and failure, so callers must check the ProcResult.
        Return procResult

      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function


  End Class

End Namespace
