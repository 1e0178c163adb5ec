' Runs one processing stored procedure for the sales order line invoice status, optionally for a
' single client invoice ID, and returns a ProcResult describing the outcome. Execute opens a
' connection with the stored credentials and attaches Proc_InfoMessage, which writes server
' messages into a per-call buffer. It then runs the command and records any failure on the result
' instead of throwing. Afterwards it copies the messages to the result, detaches the handler,
' expires process-related cache and hides the hourglass.
Imports System.Collections.Concurrent
Imports System.Text
Imports GALROREN.Common.DAL.Constants
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.SalesOrderLine_SalesOrderLineInvoiceStatusID

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_SalesOrderLineInvoiceStatusID"

    Default ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True only when exactly one cached item has this ID, so both no match and duplicate IDs
        ' give False.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' ClientInvoiceID is optional and is handed to CreateParameter as given, including Nothing.
    ''' </summary>
    Public Function Execute(Optional ClientInvoiceID? As Integer = Nothing) As ProcResult


      Dim ParameterList As New List(Of SqlParameter)
      Dim SerialisedRow As String = Nothing

      APSV.LastActivityDateTime = Date.Now

      Try

        ParameterList.Add(ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID))


        Dim r As New ProcResult With {.ProcName = "usp_ProcessSalesOrderLine_SalesOrderLineInvoiceStatusID", .RootName = "SalesOrderLine_SalesOrderLineInvoiceStatusID", .Parameters = ParameterList, .ProcType = Enums.ProcType.PROCESS}

        APSV.ShowDALHourGlass?.Invoke()

        Using cn As New Framework.Connection
          Dim cmdProcess As New SqlCommand

          Dim ProcStarted = DateTime.Now.Ticks

          ' A new buffer for each call keeps messages from an earlier run out of this result.
          _infoMessage = New StringBuilder
          Try

            If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(cn.ConnectionError)
            End If

            cmdProcess.Connection = cn.Conn
            cmdProcess.CommandType = CommandType.StoredProcedure
            cmdProcess.CommandTimeout = APSV.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessSalesOrderLine_SalesOrderLineInvoiceStatusID)
            cmdProcess.CommandText = r.ProcName
            cmdProcess.Parameters.AddRange(ParameterList.ToArray)



            ' Attached before execution so that messages the procedure sends during the run reach
            ' the buffer.
            AddHandler cmdProcess.Connection.InfoMessage, AddressOf Proc_InfoMessage

            cmdProcess.ExecuteNonQuery()

            If Not APSV.IsWeb Then
              APSV.DataLayer.DBWebCacheExpiry.Save(22317)
            End If

            ' SerialisedRow is still Nothing here, because this call reads no rows.
            r.Finalise(SerialisedRow, ProcStarted)

          Catch ex As SqlException
            ' SQL errors go into a different Finalise argument than general exceptions do, and
            ' neither is rethrown, so callers must check r.
            r.Finalise(SerialisedRow, ProcStarted, Nothing, Nothing, ex)
          Catch ex As Exception
            r.Finalise(SerialisedRow, ProcStarted, Nothing, ex)

          Finally

            r.Information = _infoMessage

            'Disable Info Message Handler
            If cmdProcess.Connection IsNot Nothing Then
              RemoveHandler cmdProcess.Connection.InfoMessage, AddressOf Proc_InfoMessage
            End If

            'cacheExpiry
            CacheExpiry.ExpireProcessRelatedCache()

            If cn Is Nothing Then
            Else
              cn.CloseConn()
            End If

          End Try

          ' Returning inside Using still runs the Finally above and disposes cn before the caller
          ' gets r.
          Return r

        End Using
      Finally

        ' This outer Finally hides the hourglass even when adding the parameter or opening the
        ' connection fails.
        APSV.HideDALHourGlass?.Invoke()

      End Try

    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)

      _infoMessage.AppendLine(e.Message)

    End Sub

  End Class

End Namespace
