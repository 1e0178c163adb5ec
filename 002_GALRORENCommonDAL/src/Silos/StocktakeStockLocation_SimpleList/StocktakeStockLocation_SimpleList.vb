' Holds one stocktake stock location result table and filters it in memory. The five filter values
' do two jobs: they become the stored-procedure parameters through SQLParameters, and they drive
' ApplyLinq. ApplyLinq builds a new CacheItem that carries this item's cache metadata and only the
' rows that match the passed values. A Nothing ID or a False flag leaves that column unfiltered,
' while a True flag keeps only rows whose bit column is True. Fields supplies the column names the
' filter reads.
Namespace Silos.StocktakeStockLocation_SimpleList

  Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Nothing means ApplyLinq does not filter on STOCKTAKESTOCKLOCATIONID; any value keeps only
    ''' rows with an equal ID.
    ''' </summary>
    Public Property StocktakeStockLocationID As Integer?
    Public Property StocktakeID As Integer?
    ''' <summary>
    ''' For these three flags, False disables the matching filter and True keeps only rows whose
    ''' column of the same name is True. They are never used to exclude True rows.
    ''' </summary>
    Public Property IsInternal As Boolean
    Public Property IsNotCompleteOrCancelled As Boolean
    Public Property IsStockCageAssetWithReSort As Boolean

    ''' <summary>
    ''' Built fresh on each read, so each command gets its own SqlParameter objects; a SqlParameter
    ''' cannot belong to two parameter collections at once.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
          GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StocktakeStockLocationID", SqlDbType.Int, ParameterDirection.Input, StocktakeStockLocationID),
          GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("StocktakeID", SqlDbType.Int, ParameterDirection.Input, StocktakeID),
          GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsInternal", SqlDbType.Bit, ParameterDirection.Input, IsInternal),
          GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsNotCompleteOrCancelled", SqlDbType.Bit, ParameterDirection.Input, IsNotCompleteOrCancelled),
          GALROREN.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsStockCageAssetWithReSort", SqlDbType.Bit, ParameterDirection.Input, IsStockCageAssetWithReSort)
        }
      End Get
    End Property

    ''' <summary>
    ''' Always holds the five SQLParameters entries, so the Count check in ApplyLinq always passes
    ''' and the filtering branch runs.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
      Get
        Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)
        params.AddRange(SQLParameters)
        Return params
      End Get
    End Property

    ''' <summary>
    ''' Leaves both IDs Nothing and all flags False, which means that as a filter it matches every
    ''' row.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(
      StocktakeStockLocationID As Integer?,
      StocktakeID As Integer?,
      IsInternal As Boolean,
      IsNotCompleteOrCancelled As Boolean,
      IsStockCageAssetWithReSort As Boolean)
      Me.StocktakeStockLocationID = StocktakeStockLocationID
      Me.StocktakeID = StocktakeID
      Me.IsInternal = IsInternal
      Me.IsNotCompleteOrCancelled = IsNotCompleteOrCancelled
      Me.IsStockCageAssetWithReSort = IsStockCageAssetWithReSort
    End Sub


    ''' <summary>
    ''' Leaves this item's MasterData untouched and returns a new item. Example: StocktakeID 7 and
    ''' IsInternal True, with the rest Nothing or False, keeps only rows where STOCKTAKEID = 7 and
    ''' ISINTERNAL is True.
    ''' </summary>
    Public Function ApplyLinq(
      StocktakeStockLocationID As Integer?,
      StocktakeID As Integer?,
      IsInternal As Boolean,
      IsNotCompleteOrCancelled As Boolean,
      IsStockCageAssetWithReSort As Boolean) As CacheItem
      ' The constructor arguments are overwritten straight away, so only the passed filter values
      ' end up on the result.
      Dim cache As New CacheItem(Me.StocktakeStockLocationID, Me.StocktakeID, Me.IsInternal, Me.IsNotCompleteOrCancelled, Me.IsStockCageAssetWithReSort)
      cache.StocktakeStockLocationID = StocktakeStockLocationID
      cache.StocktakeID = StocktakeID
      cache.IsInternal = IsInternal
      cache.IsNotCompleteOrCancelled = IsNotCompleteOrCancelled
      cache.IsStockCageAssetWithReSort = IsStockCageAssetWithReSort
      ' Copying the metadata makes the filtered result report the same cache ID, expiry, procedure
      ' and max-rows state as its source.
      cache.CacheItemID = Me.CacheItemID
      cache.CacheExpiryMins = Me.CacheExpiryMins
      cache.ExpiryDateTime = Me.ExpiryDateTime
      cache.ProcName = Me.ProcName
      cache.RootName = Me.RootName
      cache.RootDisplayName = Me.RootDisplayName
      cache.IsMaxRows = Me.IsMaxRows
      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
        Dim linqRows As IEnumerable(Of DataRow)
        Try
          ' A missing column, or a DBNull in a flag column read as Boolean, throws here. It is
          ' rethrown wrapped with the list name.
          linqRows = (From row As DataRow In Me.MasterData
          Where (cache.StocktakeStockLocationID Is Nothing OrElse (cache.StocktakeStockLocationID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.STOCKTAKESTOCKLOCATIONID) = cache.StocktakeStockLocationID)) And
                (cache.StocktakeID Is Nothing OrElse (cache.StocktakeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.STOCKTAKEID) = cache.StocktakeID)) And
                (Not cache.IsInternal OrElse (cache.IsInternal AndAlso row.Field(Of Boolean)(Fields.ISINTERNAL))) And
                (Not cache.IsNotCompleteOrCancelled OrElse (cache.IsNotCompleteOrCancelled AndAlso row.Field(Of Boolean)(Fields.ISNOTCOMPLETEORCANCELLED))) And
                (Not cache.IsStockCageAssetWithReSort OrElse (cache.IsStockCageAssetWithReSort AndAlso row.Field(Of Boolean)(Fields.ISSTOCKCAGEASSETWITHRESORT)))
          Select row).ToList()
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for StocktakeStockLocation_SimpleList", ex)
        End Try
        ' CopyToDataTable throws on an empty sequence, so zero matches yield a Clone: same
        ' columns, no rows. Count and CopyToDataTable read the list built inside the Try.
        If linqRows IsNot Nothing AndAlso linqRows.Count > 0 Then
          cache.MasterData = linqRows.CopyToDataTable
        Else
          cache.MasterData = MasterData.Clone
        End If
      Else
        cache.MasterData = MasterData.Copy()
      End If
      Return cache
    End Function

  End Class

  ''' <summary>
  ''' Column names of the result table. The filter reads five of them; STOCKLOCATIONNAME and
  ''' ISCOMPLETE are not read in this file.
  ''' </summary>
  Public Module Fields
    Public STOCKLOCATIONNAME As String = "STOCKLOCATIONNAME"
    Public STOCKTAKESTOCKLOCATIONID As String = "STOCKTAKESTOCKLOCATIONID"
    Public ISCOMPLETE As String = "ISCOMPLETE"
    Public STOCKTAKEID As String = "STOCKTAKEID"
    Public ISINTERNAL As String = "ISINTERNAL"
    Public ISNOTCOMPLETEORCANCELLED As String = "ISNOTCOMPLETEORCANCELLED"
    Public ISSTOCKCAGEASSETWITHRESORT As String = "ISSTOCKCAGEASSETWITHRESORT"
  End Module

End Namespace
