Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.Helpers

Namespace Silos.ClientSIMIMEI_InvalidImport
''' <summary>
''' Fetches rows from usp_GetClientSIMIMEI_InvalidImport and caches them per ClientID until each
''' entry expires. Each API instance keeps its own cache.
''' </summary>
Public Class API

  Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials

  Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)

  Friend Property CacheName As String = "ClientSIMIMEI_InvalidImport"


  ''' <summary>
  ''' True only when exactly one cached entry has this id. Zero or several matches give False.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  Sub New(appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Function [Get](
                  Optional ClientID As Int32? = Nothing
                  ) As CacheItem

    Dim sp As New CacheItem(ClientID)
    sp.ProcName = "usp_GetClientSIMIMEI_InvalidImport"
    sp.RootName = "ClientSIMIMEI_InvalidImport"
    sp.RootDisplayName = "ClientSIMIMEI_InvalidImport"
    Dim Data As System.Data.DataTable
    Dim conn As GALROREN.Common.DAL.Framework.Connection
    Dim cmd As Microsoft.Data.SqlClient.SqlCommand
    Dim da As Microsoft.Data.SqlClient.SqlDataAdapter
    Dim Status As String = Nothing
    Dim dtStarted As Long

    APSV.LastActivityDateTime = Date.Now

    Try
      'Remove expired items from the collection
      For i As Integer = 1 To CacheItemList.Count
        ' Runs before the lookup so an entry whose ExpiryDateTime has been reached is never
        ' returned.
        Dim item As CacheItem = Nothing
        If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
      Next

      'Does our item exist in the collection (we'll get top most recent item re the where)
      'Note: Since adding a NOTHING for any parameter (ie. will ignore that filter parm) then we can get
      '       back > 1 records so need an ORDER BY at the front to ensure that we get the most recent
      For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
        If item.IsMaxRows Then
          If GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
            sp = item
            Exit For
          Else
            Continue For
          End If
        End If
        If GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
          sp = item
          Exit For
        End If
      Next

      ' MasterData is set only on a successful fill, so Nothing here means no cached entry. A
      ' found entry is the same shared instance, not a copy.
      If sp.MasterData Is Nothing Then
        sp.CacheItemID = Date.Now.Ticks 'Unique id for any given procedure execution
        ' Timeout, expiry and row limit are read only on a miss, so a cached entry keeps the
        ' values it was loaded with.
        sp.QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientSIMIMEI_InvalidImport) 'This uses .NET class prop (System.Data.SqlCLient.SqlCommand.CommandTimeout) so values are in seconds
        sp.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientSIMIMEI_InvalidImport)
        sp.MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientSIMIMEI_InvalidImport)
        conn = New GALROREN.Common.DAL.Framework.Connection
        da = New Microsoft.Data.SqlClient.SqlDataAdapter
        Data = New DataTable
        dtStarted = Date.Now.Ticks
        sp.Parameters = sp.SQLParameters

        Try
          ' Shown only on a miss, but the hide in the outer Finally runs on every call.
          APSV.ShowDALHourGlass?.Invoke()

          'Open conn
          If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
            ' Turns a failed open into an exception so the Catch below records it like any other
            ' failure.
            Throw New Exception(conn.ConnectionError)
          End If

          cmd = New Microsoft.Data.SqlClient.SqlCommand
          cmd.Connection = conn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = sp.QueryTimeout
          cmd.CommandText = sp.ProcName

          'Note: queries ALWAYS return string parametes as type nvarchar and size 4000 regardless of their real type and size used in the actual query
          'Since Microsoft always sends them that way we don't need to specify the SqlDBType.NVarChar, 4000 for what would otherwise always be strings
          'eg cmd.Parameters.Add("@uname", SqlDBType.NVarChar, 4000).Value = uname
          'Shows that Microsoft always sends everything to sql as unicode 16 (nvarchar) for everything
          'It is not strongly typed in the database procs so will convert to the required field type
          cmd.Parameters.AddRange(sp.SQLParameters.ToArray)

          da.SelectCommand = cmd
          Data.BeginLoadData()
          da.Fill(Data)
          Data.EndLoadData()

          Dim rowCount As Int32 = Data.Rows.Count
          ' Nothing when no limit is set, and If treats Nothing as False. E.g. MaxRows 500 with
          ' 501 rows keeps the first 500; exactly 500 rows is not trimmed.
          Dim MaxRowsTest As Boolean? = If(sp.MaxRows Is Nothing, Nothing, rowCount > CType(sp.MaxRows, Int32))
          If MaxRowsTest = True Then
            'Keep only the required number of rows
            sp.IsMaxRows = True
            ' With MaxRows 0 no rows are left, and CopyToDataTable throws on an empty sequence, so
            ' the call ends through the Catch.
            Data = (From dr In Data Take CType(sp.MaxRows, Int32)).CopyToDataTable
          End If

          sp.MasterData = Data
          ' Added only after a successful fill, so failed fetches are never cached and the next
          ' call queries again.
          CacheItemList.Add(sp)
          sp.Finalise(Status, dtStarted)

        Catch ex As SqlException
          sp.Finalise(Status, dtStarted, sqlException:=ex)
        Catch ex As Exception
          sp.Finalise(Status, dtStarted, exception:=ex)
        Finally
          conn?.CloseConn()
          conn.Dispose()
          da.Dispose()
        End Try

        'If erroring then return so that application can handle it
        If sp.Success = False Then Return sp

      End If

      'Application needs to know immediately if the data has been trimmed so that it can assign visual "More Rows Available" cues to the UI.
      'Has more rows and we are over our limit
      If sp.IsMaxRows Then
        'Delegate to local framework, must assign thru passed in link from application
        APSV.HandleDALIsMaxRows?.Invoke(sp)
      End If

      ' Cache hits reach here too, so HandleDALIsMaxRows fires again each time a trimmed entry is
      ' reused.
      Return sp

    Finally
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function


End Class

Public Class CacheExpiry

End Class
End Namespace
