' Reads stocktake types through usp_GetStocktakeType with a per-instance in-memory cache, then
' filters the cached table down to the requested ID. Get purges expired entries and reuses either
' an exact ID match or an untruncated result fetched with no ID, which holds the full list. Only
' on a miss does it run the procedure, trim the result to the row limit and cache the table. A
' successful result goes back as a new item built by ApplyLinq, so callers never hold the cached
' DataTable itself. CacheItem holds the ID, builds the SQL parameters from it and does the
' filtering, and Fields names the columns.
Imports Microsoft.Data.SqlClient

Namespace Silos.StocktakeType

  Public Class API
    Private ReadOnly _appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "StocktakeType"

    Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Sub New(ByVal appDbCredentials As GALROREN.Common.DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](
                          Optional StocktakeTypeID As Nullable(Of Integer) = Nothing
                         ) As CacheItem

      Dim cacheItm As New CacheItem(StocktakeTypeID)

      cacheItm.ProcName = "usp_GetStocktakeType"
      cacheItm.RootName = "StocktakeType"
      cacheItm.RootDisplayName = "StocktakeType"


      Dim errMessage As String = Nothing

      Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

      Try

        'Remove all expired results
        For i As Integer = 1 To CacheItemList.Count
          Dim item As CacheItem = Nothing
          ' Visits each entry once, because the bound is read once at the start; only entries
          ' whose ExpiryDateTime is still ahead are put back.
          If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
        Next

        'Get the latest cacheItem. If we have found a data set for the current parameter list
        'or we have found a dataset retrieved with the no parameter list (which returned all records)
        'then use that. return the most recent result
        For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
          ' A result cut at the row limit may lack rows for other IDs, so it serves only an exact
          ' match, while a complete result fetched with no ID can serve any request. Example: a
          ' full list cached with ID Nothing answers a request for ID 3, and ApplyLinq then keeps
          ' only the rows whose STOCKTAKETYPEID is 3.
          If item.IsMaxRows = True Then
            If Common.Helpers.GeneralHelpers.ExactMatch(item.StocktakeTypeID, StocktakeTypeID) Then
              cacheItm = item
              Exit For
            End If
          Else
            If (item.StocktakeTypeID Is Nothing OrElse Common.Helpers.GeneralHelpers.ExactMatch(item.StocktakeTypeID, StocktakeTypeID)) _
            Then
              cacheItm = item
              Exit For
            End If
          End If
        Next

        ' Runs the query only when no cached entry matched.
        If cacheItm.MasterData Is Nothing Then

          cacheItm.CacheItemID = DateTime.Now.Ticks
          cacheItm.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetStocktakeType)
          cacheItm.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetStocktakeType)
          cacheItm.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetStocktakeType)
          Dim GALRORENConnection As New Framework.Connection
          Dim dbCommand As SqlCommand
          Dim sqlDA = New SqlDataAdapter
          Dim dt = New DataTable
          Dim CommandStart = DateTime.Now.Ticks

          ' SQLParameters creates fresh SqlParameter objects on each read, so the list stored in
          ' Parameters is not the set attached to the command below.
          cacheItm.Parameters = cacheItm.SQLParameters

          Try

            Common.Helpers.APSV.ShowDALHourGlass?.Invoke

            If Not GALRORENConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(GALRORENConnection.ConnectionError)
            End If

            dbCommand = New SqlCommand With {
              .Connection = GALRORENConnection.Conn,
              .CommandType = CommandType.StoredProcedure,
              .CommandTimeout = cacheItm.QueryTimeout,
              .CommandText = cacheItm.ProcName
            }

            dbCommand.Parameters.AddRange(cacheItm.SQLParameters.ToArray)

            sqlDA.SelectCommand = dbCommand

            dt.BeginLoadData()
            sqlDA.Fill(dt)
            dt.EndLoadData()

            'check to see if query exceeded max rows
            Dim tblCount = dt.Rows.Count
            ' Example: MaxRows 200 with 250 rows returned keeps the first 200 and sets IsMaxRows,
            ' which stops this entry from serving other IDs.
            If tblCount > cacheItm.MaxRows Then
              cacheItm.IsMaxRows = True
              dt = dt.AsEnumerable.Take(cacheItm.MaxRows).CopyToDataTable
            End If

            cacheItm.MasterData = dt
            ' Only a successful fill reaches the cache.
            CacheItemList.Add(cacheItm)

            cacheItm.Finalise(errMessage, CommandStart)

          Catch sqlex As SqlException

            cacheItm.Finalise(errMessage, CommandStart, , , sqlex)

          Catch ex As Exception

            cacheItm.Finalise(errMessage, CommandStart, , ex)

          Finally

            If GALRORENConnection IsNot Nothing Then
              GALRORENConnection.CloseConn()
            End If

            GALRORENConnection.Dispose()
            sqlDA.Dispose()

          End Try

          ' A failed fetch is returned as it is, without ApplyLinq or the max-rows callback.
          If cacheItm.Success = False Then
            Return cacheItm
          End If

        End If

        If cacheItm.IsMaxRows = True Then
          Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(cacheItm)
        End If

        ' Filters into a new item, so the cached entry keeps its full table for later requests.
        Return cacheItm.ApplyLinq(StocktakeTypeID)

      Finally
        Common.Helpers.APSV.HideDALHourGlass?.Invoke


      End Try


    End Function

  End Class

  Public Class CacheExpiry

  End Class

  Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' The ID the data was fetched for; Nothing means all types, which the cache lookup treats as a
    ''' complete list.
    ''' </summary>
    Public Property StocktakeTypeID As Nullable(Of Integer)

    ''' <summary>
    ''' Builds a new single-parameter list on every read; a Nothing ID is passed to CreateParameter
    ''' unchanged.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Return New List(Of SqlParameter) From {
          DAL.Helpers.ParameterHelper.CreateParameter("StocktakeTypeID", SqlDbType.Int, ParameterDirection.Input, StocktakeTypeID)
        }
      End Get
    End Property

    ''' <summary>
    ''' A copy of the SQL parameters; ApplyLinq filters only when this list is non-empty.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim params As New List(Of SqlParameter)
        params.AddRange(SQLParameters)
        Return params
      End Get
    End Property

    Sub New()
    End Sub

    Sub New(ByVal StocktakeTypeID As Nullable(Of Integer))
      Me.StocktakeTypeID = StocktakeTypeID
    End Sub

    ''' <summary>
    ''' Returns a detached item for one ID. Metadata is copied from this entry, and MasterData
    ''' becomes a new table holding only the matching rows, or every row when the requested ID is
    ''' Nothing.
    ''' </summary>
    Public Function ApplyLinq(ByVal StocktakeTypeID As Nullable(Of Integer)) As CacheItem

      ' Built with the cached ID and then overwritten with the requested one, which the filter
      ' below reads.
      Dim filteredItem As New CacheItem(Me.StocktakeTypeID)

      filteredItem.StocktakeTypeID = StocktakeTypeID
      filteredItem.CacheItemID = CacheItemID
      filteredItem.CacheExpiryMins = CacheExpiryMins
      filteredItem.ExpiryDateTime = ExpiryDateTime
      filteredItem.ProcName = ProcName
      filteredItem.RootName = RootName
      filteredItem.RootDisplayName = RootDisplayName
      filteredItem.IsMaxRows = IsMaxRows

      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

        Dim rows As IEnumerable(Of DataRow) = Nothing

        ' A null STOCKTAKETYPEID is read as Nothing, and comparing Nothing never yields True, so
        ' such rows are kept only when no ID was requested.
        Try
          ' ToList runs the query here, not at rows.Count and CopyToDataTable, so errors
          ' raised while reading a row surface inside this Try.
          rows = (From row In MasterData.AsEnumerable
                 Where filteredItem.StocktakeTypeID Is Nothing OrElse
                       (filteredItem.StocktakeTypeID.HasValue AndAlso row.Field(Of Nullable(Of Integer))(Fields.STOCKTAKETYPEID) = filteredItem.StocktakeTypeID)
                 Select row).ToList()
        Catch ex As Exception
          ' Wraps any read error with the silo name and keeps the cause as InnerException; this
          ' error propagates out of Get, whereas fetch errors are recorded by Finalise.
          Throw New Exception("Linq filtering exception for StocktakeType", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone supplies an
        ' empty table with the same columns; a request for an ID absent from the data gets zero
        ' rows rather than an error.
        If rows IsNot Nothing AndAlso rows.Count > 0 Then
          filteredItem.MasterData = rows.CopyToDataTable
        Else
          filteredItem.MasterData = MasterData.Clone
        End If

      Else
        ' Copy duplicates both schema and rows, so changes to the returned table do not touch the
        ' cache.
        filteredItem.MasterData = MasterData.Copy
      End If

      Return filteredItem

    End Function

  End Class

  ''' <summary>
  ''' Column names of the usp_GetStocktakeType result; in this file only STOCKTAKETYPEID is read, by
  ''' the ApplyLinq filter.
  ''' </summary>
  Public Module Fields
    Public STOCKTAKETYPEID As String = "STOCKTAKETYPEID"
    Public STOCKTAKETYPENAME As String = "STOCKTAKETYPENAME"
    Public ISSTOCKLOCATION As String = "ISSTOCKLOCATION"
    Public ISNOTASSETAUDIT As String = "ISNOTASSETAUDIT"
    Public ISASSETAUDIT As String = "ISASSETAUDIT"
  End Module

End Namespace
