' Serves the summary lines of one client invoice from a per-instance, time-limited cache, and runs
' usp_GetClientInvoiceSummaryLine only when no stored entry was fetched for the same
' ClientInvoiceID. API.Get purges expired entries from CacheItemList and searches the rest
' freshest first. On a miss it fills a new CacheItem with at most MaxRows rows and adds it to the
' list. The matched or newly filled entry is returned as it is, without any row filtering, so
' callers receive the instance held in the cache.
Imports GALROREN.Common.DAL.Silos.ClientInvoiceSummaryLine.Fields
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientInvoiceSummaryLine

  Public Class API

#Region "Declarations"

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    ''' <summary>
    ''' Entries are added after a successful fill and are dropped only by the expiry purge at the
    ''' start of Get.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientInvoiceSummaryLine"

    ''' <summary>
    ''' True only if exactly one cached entry has this ID; none or several give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property
#End Region

#Region "Methods"

    Sub New(appDbCredentials As Framework.AppDBCredentials)
      Me._appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional ClientInvoiceID As Integer? = Nothing) As CacheItem
      Dim CacheItem = New CacheItem(ClientInvoiceID)
      With CacheItem
        .ProcName = "usp_GetClientInvoiceSummaryLine"
        .RootName = "ClientInvoiceSummaryLine"
        .RootDisplayName = "ClientInvoiceSummaryLine"
      End With

      ' No user lookup happens in this method, so the username given to Finalise stays Nothing.
      Dim compositeUsername As String = Nothing

      APSV.LastActivityDateTime = Date.Now

      Try


        'clear out expired caches as they are now useless
        For i As Integer = 1 To CacheItemList.Count
          ' Runs once per entry present at the start; each pass takes one entry and re-adds it
          ' only while its ExpiryDateTime lies ahead, so expired entries disappear.
          Dim taken As CacheItem = Nothing
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then
            CacheItemList.Add(taken)
          End If
        Next

        ' Entries that expire latest are tried first, so the first match is the freshest.
        For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)

          ' Both branches require the same ClientInvoiceID match, so a truncated entry is reused
          ' on the same terms as a complete one.
          If item.IsMaxRows Then


            If GeneralHelpers.ExactMatch(item.ClientInvoiceID, ClientInvoiceID) Then
              CacheItem = item
              Exit For
            End If

          Else


            If GeneralHelpers.ExactMatch(item.ClientInvoiceID, ClientInvoiceID) Then
              CacheItem = item
              Exit For
            End If

          End If
        Next

        If CacheItem.MasterData Is Nothing Then

          With CacheItem
            ' The current tick count serves as the new entry's ID for CacheExists.
            .CacheItemID = Date.Now.Ticks
            .QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoiceSummaryLine)
            .CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoiceSummaryLine)
            .MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoiceSummaryLine)
          End With

          Dim conn = New Framework.Connection()

          Dim sqlcmd As SqlCommand
          Dim sqlDA = New SqlDataAdapter()
          Dim sqlDT As New DataTable
          Dim Start As Long = Date.Now.Ticks


          CacheItem.Parameters = CacheItem.SQLParameters

          Try
            APSV.ShowDALHourGlass?.Invoke()

            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(conn.ConnectionError)
            End If

            sqlcmd = New SqlCommand() With {
              .Connection = conn.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = CacheItem.QueryTimeout,
              .CommandText = CacheItem.ProcName}

            sqlcmd.Parameters.AddRange(CacheItem.SQLParameters.ToArray)
            sqlDA.SelectCommand = sqlcmd

            sqlDT.BeginLoadData()
            sqlDA.Fill(sqlDT)
            sqlDT.EndLoadData()

            Dim rows As Integer = sqlDT.Rows.Count
            If rows > CacheItem.MaxRows Then
              CacheItem.IsMaxRows = True
              ' Example: with MaxRows 200 and 250 lines returned, the first 200 are kept and
              ' IsMaxRows is set. HandleDALIsMaxRows then fires on this call and on every later
              ' hit of this entry.
              sqlDT = sqlDT.AsEnumerable.Take(CacheItem.MaxRows).CopyToDataTable
            End If

            CacheItem.MasterData = sqlDT

            ' Only a fill that reaches this line is cached; errors thrown earlier go to Finalise
            ' instead of being rethrown.
            CacheItemList.Add(CacheItem)

            CacheItem.Finalise(compositeUsername, Start)

          Catch sqlex As SqlException
            CacheItem.Finalise(compositeUsername, Start, sqlException:=sqlex)
          Catch ex As Exception
            CacheItem.Finalise(compositeUsername, Start, exception:=ex)
          Finally
            If conn IsNot Nothing Then
              conn.CloseConn()
            End If
            conn.Dispose()
            sqlDA.Dispose()
          End Try

          If Not CacheItem.Success Then Return CacheItem

        End If

        If CacheItem.IsMaxRows Then
          APSV.HandleDALIsMaxRows?.Invoke(CacheItem)
        End If

        ' The cached instance itself is returned, so a caller's changes to its MasterData are seen
        ' by later hits until the entry expires.
        Return CacheItem

      Finally
        ' Runs on every exit, while ShowDALHourGlass was invoked only if the database was queried.
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

#End Region

  End Class

  Public Class CacheExpiry
  End Class

  Public Class CacheItem
    Inherits Framework.CacheItem

#Region "Parameters"

    'Parameters
    Property ClientInvoiceID As Integer?

    ''' <summary>
    ''' Parameters used to run original stored procedure (excluding user specific params)
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        ' Rebuilt from ClientInvoiceID on every read, so the list put in Parameters and the array
        ' added to the command are separate lists.
        Return New List(Of SqlParameter) From {
          Helpers.ParameterHelper.CreateParameter("ClientInvoiceID", SqlDbType.Int, ParameterDirection.Input, ClientInvoiceID)
        }
      End Get
    End Property

    ''' <summary>
    ''' Parameters used by linq search query (including user specific)
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim returnList As New List(Of SqlParameter)
        returnList.AddRange(SQLParameters)

        Return returnList
      End Get
    End Property

#End Region

#Region "Methods"

    Public Sub New()

    End Sub

    Public Sub New(ClientInvoiceID As Integer?)
      Me.ClientInvoiceID = ClientInvoiceID
    End Sub


#End Region


  End Class

  ''' <summary>
  ''' Column names of the procedure's result set, for callers reading MasterData rows.
  ''' </summary>
  Public Module Fields

    Public ASSETTYPEID As String = "ASSETTYPEID"
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTINVOICEID As String = "CLIENTINVOICEID"
    Public HAZARDOUSBATTERYCONSIGNMENTCLIENTID As String = "HAZARDOUSBATTERYCONSIGNMENTCLIENTID"
    Public HAZARDOUSBATTERYCONSIGNMENTCLIENTNAME As String = "HAZARDOUSBATTERYCONSIGNMENTCLIENTNAME"
    Public INVOICELINENO As String = "INVOICELINENO"
    Public INVOICELINETYPEID As String = "INVOICELINETYPEID"
    Public INVOICELINETYPENAME As String = "INVOICELINETYPENAME"
    Public ITEMQTY As String = "ITEMQTY"
    Public TOTALPRICEEXCVAT As String = "TOTALPRICEEXCVAT"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"

    Public CLIENTINVOICELINESTATUSNAME As String = "CLIENTINVOICELINESTATUSNAME"

  End Module

End Namespace
