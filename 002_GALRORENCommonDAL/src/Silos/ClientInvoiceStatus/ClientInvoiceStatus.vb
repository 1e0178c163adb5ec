' Serves client invoice status rows from a per-instance, time-limited cache, and runs
' usp_GetClientInvoiceStatus only when no stored entry can answer the request. API.Get checks the
' web user and purges expired entries. It then searches the remaining entries freshest first, and
' on a miss it fills a new CacheItem from the database and adds it to CacheItemList. Each
' successful result passes through CacheItem.ApplyLinq, which copies the chosen entry and filters
' its rows by the two requested flags, so a broader cached entry can serve narrower requests.
Imports GALROREN.Common.DAL.Silos.ClientInvoiceStatus.Fields
Imports GALROREN.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.ClientInvoiceStatus



  Public Class API

#Region "Declarations"

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    ''' <summary>
    ''' Shared by every call to Get on this instance; entries are added after a successful fill and
    ''' are dropped only by the expiry purge in Get.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "ClientInvoiceStatus"

    ''' <summary>
    ''' True only when exactly one entry carries the given ID; a missing ID and duplicate IDs both
    ''' give False.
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

    Public Function [Get](Optional IsClientVisible As Boolean = False, Optional IsStatement As Boolean = False, Optional WebUID As Int32? = Nothing) As CacheItem
      Dim CacheItem = New CacheItem(IsClientVisible, IsStatement)
      With CacheItem
        .ProcName = "usp_GetClientInvoiceStatus"
        .RootName = "ClientInvoiceStatus"
        .RootDisplayName = "ClientInvoiceStatus"
      End With

      Dim compositeUsername As String = Nothing

      APSV.LastActivityDateTime = Date.Now

      Try

        'If client access and not a user then there is an issue!
        If APSV.IsWeb AndAlso Not WebUID.HasValue Then
          ' In web mode, a call without WebUID returns at once, finalised with no data, without
          ' touching the cache or the database.
          CacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
          Return CacheItem
        End If

        If WebUID.HasValue Then
          Dim userCacheObj As Framework.CacheItem = APSV.DataLayer.DBUser_DALSecurity.Get(WebUID)
          If Not userCacheObj.Success Then
            CacheItem.Finalise(compositeUsername, Nothing, userCacheObj.ExtendedErrorMessage, Nothing, Nothing, False)
            Return CacheItem
          End If
          ' The username comes from the first row of the security lookup and is passed to every
          ' later Finalise call; it stays Nothing when no WebUID is given.
          compositeUsername = userCacheObj.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        End If

        'clear out expired caches as they are now useless
        For i As Integer = 1 To CacheItemList.Count
          ' The loop runs as many times as the collection held at the start. Each pass takes one
          ' entry and puts it back only if its ExpiryDateTime is still in the future, so expired
          ' entries are dropped.
          Dim item As CacheItem = Nothing
          If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
        Next

        ' Entries that expire latest are tried first, so the first usable one found is the
        ' freshest.
        For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)

          If item.IsMaxRows Then


            ' A truncated entry holds only the first MaxRows rows of its own query, so it is
            ' reused only when both flags match the request.
            If GeneralHelpers.ExactMatch(item.IsClientVisible, IsClientVisible) AndAlso GeneralHelpers.ExactMatch(item.IsStatement, IsStatement) Then
              CacheItem = item
              Exit For
            End If

          Else

            'The "is" vars can be "IN".
            If item.IsClientVisible = False OrElse item.IsClientVisible = IsClientVisible Then
              ' An entry fetched with a flag False holds rows of both kinds, and ApplyLinq can
              ' narrow them. For example, a cached (False, False) entry answers a (True, False)
              ' request by keeping only rows whose ISCLIENTVISIBLE is true. A cached True never
              ' serves a False request.
              If item.IsStatement = False OrElse item.IsStatement = IsStatement Then
                CacheItem = item
                Exit For
              End If
            End If

          End If
        Next

        ' MasterData is still Nothing only when no cached entry was chosen, so the database is
        ' queried.
        If CacheItem.MasterData Is Nothing Then

          With CacheItem
            ' The current tick count becomes the entry's ID, which CacheExists looks up.
            .CacheItemID = Date.Now.Ticks
            .QueryTimeout = APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClientInvoiceStatus)
            .CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClientInvoiceStatus)
            .MaxRows = APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClientInvoiceStatus)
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
              ' Example: with MaxRows 500 and 620 rows returned, the first 500 are kept and
              ' IsMaxRows is set. This limits later reuse to exact flag matches and triggers
              ' HandleDALIsMaxRows.
              sqlDT = sqlDT.AsEnumerable.Take(CacheItem.MaxRows).CopyToDataTable
            End If

            CacheItem.MasterData = sqlDT

            CacheItemList.Add(CacheItem)

            CacheItem.Finalise(compositeUsername, Start)

          Catch sqlex As SqlException
            ' An error raised before the Add leaves the entry out of the cache; both kinds of
            ' error go to Finalise instead of being rethrown.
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

        ' Callers get a new CacheItem built by ApplyLinq, not the cached entry itself.
        Return CacheItem.ApplyLinq(IsClientVisible, IsStatement)

      Finally
        ' Runs on every exit, including the early returns, while ShowDALHourGlass is invoked only
        ' when the database is queried.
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
    Property IsClientVisible As Boolean
    Property IsStatement As Boolean

    ''' <summary>
    ''' Parameters used to run original stored procedure (excluding user specific params)
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        ' Rebuilt from the current flag values on each read, so the list stored in Parameters and
        ' the array added to the command are separate lists.
        Return New List(Of SqlParameter) From {
          Helpers.ParameterHelper.CreateParameter("IsClientVisible", SqlDbType.Bit, ParameterDirection.Input, IsClientVisible),
          Helpers.ParameterHelper.CreateParameter("IsStatement", SqlDbType.Bit, ParameterDirection.Input, IsStatement)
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

    Public Sub New(IsClientVisible As Boolean, IsStatement As Boolean)
      Me.IsClientVisible = IsClientVisible
      Me.IsStatement = IsStatement
    End Sub

    Public Function ApplyLinq(ByVal IsClientVisible As Boolean, ByVal IsStatement As Boolean) As CacheItem
      ' The copy starts with this entry's flags and then takes the requested ones, so the filter
      ' below uses the caller's flags.
      Dim ReturnCacheItem As New CacheItem(Me.IsClientVisible, Me.IsStatement)
      With ReturnCacheItem
        .IsClientVisible = IsClientVisible
        .IsStatement = IsStatement
        .CacheItemID = CacheItemID
        .CacheExpiryMins = CacheExpiryMins
        .ExpiryDateTime = ExpiryDateTime
        .ProcName = ProcName
        .RootName = RootName
        .RootDisplayName = RootDisplayName
        .IsMaxRows = IsMaxRows
      End With

      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
        Dim res As IEnumerable(Of DataRow)
        Try
          ' A row passes when a flag is not requested or the row's matching column is true; with
          ' IsStatement True, a row whose ISSTATEMENT is False is dropped.
          res = (From row In MasterData
                Where (Not ReturnCacheItem.IsClientVisible OrElse (ReturnCacheItem.IsClientVisible AndAlso row.Field(Of Boolean)(Fields.ISCLIENTVISIBLE))) AndAlso
                      (Not ReturnCacheItem.IsStatement OrElse (ReturnCacheItem.IsStatement AndAlso row.Field(Of Boolean)(Fields.ISSTATEMENT)))
                Select row).ToList()
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for ClientInvoiceStatus", ex)
        End Try


        ' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone supplies an
        ' empty table with the same columns.
        If res IsNot Nothing AndAlso res.Count > 0 Then
          ReturnCacheItem.MasterData = res.CopyToDataTable
        Else
          ReturnCacheItem.MasterData = MasterData.Clone
        End If
      Else
        ' Copy duplicates both the schema and the rows, so the caller does not share the cached
        ' table.
        ReturnCacheItem.MasterData = MasterData.Copy
      End If

      Return ReturnCacheItem
    End Function

#End Region


  End Class

  ''' <summary>
  ''' Column names of the procedure's result set; ApplyLinq reads ISCLIENTVISIBLE and ISSTATEMENT.
  ''' </summary>
  Public Module Fields

    Public INVOICESTATUSID As String = "INVOICESTATUSID"
    Public INVOICESTATUSNAME As String = "INVOICESTATUSNAME"
    Public ISCLIENTVISIBLE As String = "ISCLIENTVISIBLE"
    Public ISSTATEMENT As String = "ISSTATEMENT"

  End Module


End Namespace
