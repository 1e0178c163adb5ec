' Holds the search criteria for a stock location movement report, turns them into SQL input
' parameters, and can re-filter an already loaded result table in memory. SQLParameters gives one
' parameter per criterion, and LinqParameters wraps the same set in a new list. ApplyLinq builds a
' new item carrying fresh criteria but this item's two date bounds. It copies the inherited cache
' settings, keeps only the MasterData rows that meet every criterion that is set, and stores them
' in the new item. The source item's MasterData is only read, and the new item always gets a table
' of its own.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.StockLocationMovement_ReportList
Public Class CacheItem
    Inherits GALROREN.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' The two date bounds go only into SQLParameters; ApplyLinq copies them unchanged and never
    ''' tests rows against them, so in-memory filtering stays inside the date range of the data
    ''' already loaded.
    ''' </summary>
    Public Property AddedFromDate As Date?
    Public Property AddedToDate As Date?
    Public Property AddedByUID As Integer?
    Public Property ConsignmentClientID As Integer?
    Public Property DispatchOrderNo As Integer?
    ''' <summary>
    ''' For every String criterion, Nothing means no filter, while any other value, including an
    ''' empty string, restricts the rows in ApplyLinq.
    ''' </summary>
    Public Property FromHandlingUnitStockLocationName As String
    Public Property FromLocationID As Integer?
    Public Property FromStockLocationStockLocationID As Integer?
    ''' <summary>
    ''' Unlike the other criteria this is not nullable, so False means no filter and True keeps only
    ''' internal rows; no setting keeps only non-internal rows.
    ''' </summary>
    Public Property IsInternal As Boolean
    Public Property ItemStockLocationName As String
    Public Property ItemStockLocationTypeID As Integer?
    Public Property MovementTypeID As Integer?
    Public Property PickListRef As String
    Public Property StockCageOwnerClientID As Integer?
    Public Property StocktakeRef As String
    Public Property ToHandlingUnitStockLocationName As String
    Public Property ToLocationID As Integer?
    Public Property ToStockLocationStockLocationID As Integer?

    ''' <summary>
    ''' Each read builds new SqlParameter objects in the fixed order of the properties. Fresh
    ''' objects matter because a SqlParameter can belong to only one SqlParameterCollection at a
    ''' time. Text criteria are sent as VarChar and dates as SqlDbType.Date, which carries no time
    ''' of day.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Return {
                ParameterHelper.CreateParameter("AddedFromDate", SqlDbType.Date, ParameterDirection.Input, AddedFromDate),
                ParameterHelper.CreateParameter("AddedToDate", SqlDbType.Date, ParameterDirection.Input, AddedToDate),
                ParameterHelper.CreateParameter("AddedByUID", SqlDbType.Int, ParameterDirection.Input, AddedByUID),
                ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
                ParameterHelper.CreateParameter("DispatchOrderNo", SqlDbType.Int, ParameterDirection.Input, DispatchOrderNo),
                ParameterHelper.CreateParameter("FromHandlingUnitStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, FromHandlingUnitStockLocationName),
                ParameterHelper.CreateParameter("FromLocationID", SqlDbType.Int, ParameterDirection.Input, FromLocationID),
                ParameterHelper.CreateParameter("FromStockLocationStockLocationID", SqlDbType.Int, ParameterDirection.Input, FromStockLocationStockLocationID),
                ParameterHelper.CreateParameter("IsInternal", SqlDbType.Bit, ParameterDirection.Input, IsInternal),
                ParameterHelper.CreateParameter("ItemStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, ItemStockLocationName),
                ParameterHelper.CreateParameter("ItemStockLocationTypeID", SqlDbType.Int, ParameterDirection.Input, ItemStockLocationTypeID),
                ParameterHelper.CreateParameter("MovementTypeID", SqlDbType.Int, ParameterDirection.Input, MovementTypeID),
                ParameterHelper.CreateParameter("PickListRef", SqlDbType.VarChar, ParameterDirection.Input, PickListRef),
                ParameterHelper.CreateParameter("StockCageOwnerClientID", SqlDbType.Int, ParameterDirection.Input, StockCageOwnerClientID),
                ParameterHelper.CreateParameter("StocktakeRef", SqlDbType.VarChar, ParameterDirection.Input, StocktakeRef),
                ParameterHelper.CreateParameter("ToHandlingUnitStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, ToHandlingUnitStockLocationName),
                ParameterHelper.CreateParameter("ToLocationID", SqlDbType.Int, ParameterDirection.Input, ToLocationID),
                ParameterHelper.CreateParameter("ToStockLocationStockLocationID", SqlDbType.Int, ParameterDirection.Input, ToStockLocationStockLocationID)
            }.ToList
        End Get
    End Property

    ''' <summary>
    ''' Returns a new list holding the same entries as SQLParameters. Because it is a property that
    ''' rebuilds on every read, each of the two checks in ApplyLinq builds the whole set again.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim Result As New List(Of SqlParameter)
            Result.AddRange(SQLParameters)
            Return Result
        End Get
    End Property

    ''' <summary>
    ''' Leaves every nullable criterion and string as Nothing and IsInternal as False, which in
    ''' ApplyLinq terms means no filter at all.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Copies the eighteen arguments onto the properties in the same order as the property list.
    ''' ApplyLinq relies on this order when it rebuilds an item positionally.
    ''' </summary>
    Public Sub New(
        ByVal AddedFromDate As Date?,
        ByVal AddedToDate As Date?,
        ByVal AddedByUID As Integer?,
        ByVal ConsignmentClientID As Integer?,
        ByVal DispatchOrderNo As Integer?,
        ByVal FromHandlingUnitStockLocationName As String,
        ByVal FromLocationID As Integer?,
        ByVal FromStockLocationStockLocationID As Integer?,
        ByVal IsInternal As Boolean,
        ByVal ItemStockLocationName As String,
        ByVal ItemStockLocationTypeID As Integer?,
        ByVal MovementTypeID As Integer?,
        ByVal PickListRef As String,
        ByVal StockCageOwnerClientID As Integer?,
        ByVal StocktakeRef As String,
        ByVal ToHandlingUnitStockLocationName As String,
        ByVal ToLocationID As Integer?,
        ByVal ToStockLocationStockLocationID As Integer?
    )
        Me.AddedFromDate = AddedFromDate
        Me.AddedToDate = AddedToDate
        Me.AddedByUID = AddedByUID
        Me.ConsignmentClientID = ConsignmentClientID
        Me.DispatchOrderNo = DispatchOrderNo
        Me.FromHandlingUnitStockLocationName = FromHandlingUnitStockLocationName
        Me.FromLocationID = FromLocationID
        Me.FromStockLocationStockLocationID = FromStockLocationStockLocationID
        Me.IsInternal = IsInternal
        Me.ItemStockLocationName = ItemStockLocationName
        Me.ItemStockLocationTypeID = ItemStockLocationTypeID
        Me.MovementTypeID = MovementTypeID
        Me.PickListRef = PickListRef
        Me.StockCageOwnerClientID = StockCageOwnerClientID
        Me.StocktakeRef = StocktakeRef
        Me.ToHandlingUnitStockLocationName = ToHandlingUnitStockLocationName
        Me.ToLocationID = ToLocationID
        Me.ToStockLocationStockLocationID = ToStockLocationStockLocationID
    End Sub

    ''' <summary>
    ''' Produces a new item for a narrower or different search without going back to the database,
    ''' by filtering the rows this item already holds. Callers pass every criterion except the two
    ''' dates. Nothing, or False for IsInternal, lifts that filter.
    ''' </summary>
    Public Function ApplyLinq(
        ByVal AddedByUID As Integer?,
        ByVal ConsignmentClientID As Integer?,
        ByVal DispatchOrderNo As Integer?,
        ByVal FromHandlingUnitStockLocationName As String,
        ByVal FromLocationID As Integer?,
        ByVal FromStockLocationStockLocationID As Integer?,
        ByVal IsInternal As Boolean,
        ByVal ItemStockLocationName As String,
        ByVal ItemStockLocationTypeID As Integer?,
        ByVal MovementTypeID As Integer?,
        ByVal PickListRef As String,
        ByVal StockCageOwnerClientID As Integer?,
        ByVal StocktakeRef As String,
        ByVal ToHandlingUnitStockLocationName As String,
        ByVal ToLocationID As Integer?,
        ByVal ToStockLocationStockLocationID As Integer?
    ) As CacheItem
        ' The new item starts with this item's full state, so the two dates come from this item.
        ' The assignments that follow then overwrite the sixteen criteria with the arguments. For
        ' example, if this item has MovementTypeID 3 and the call passes Nothing, the result has
        ' no movement type filter.
        Dim Result As New CacheItem(AddedFromDate, AddedToDate, Me.AddedByUID, Me.ConsignmentClientID, Me.DispatchOrderNo, Me.FromHandlingUnitStockLocationName, Me.FromLocationID, Me.FromStockLocationStockLocationID, Me.IsInternal, Me.ItemStockLocationName, Me.ItemStockLocationTypeID, Me.MovementTypeID, Me.PickListRef, Me.StockCageOwnerClientID, Me.StocktakeRef, Me.ToHandlingUnitStockLocationName, Me.ToLocationID, Me.ToStockLocationStockLocationID)
        Result.AddedByUID = AddedByUID
        Result.ConsignmentClientID = ConsignmentClientID
        Result.DispatchOrderNo = DispatchOrderNo
        Result.FromHandlingUnitStockLocationName = FromHandlingUnitStockLocationName
        Result.FromLocationID = FromLocationID
        Result.FromStockLocationStockLocationID = FromStockLocationStockLocationID
        Result.IsInternal = IsInternal
        Result.ItemStockLocationName = ItemStockLocationName
        Result.ItemStockLocationTypeID = ItemStockLocationTypeID
        Result.MovementTypeID = MovementTypeID
        Result.PickListRef = PickListRef
        Result.StockCageOwnerClientID = StockCageOwnerClientID
        Result.StocktakeRef = StocktakeRef
        Result.ToHandlingUnitStockLocationName = ToHandlingUnitStockLocationName
        Result.ToLocationID = ToLocationID
        Result.ToStockLocationStockLocationID = ToStockLocationStockLocationID
        ' Carries the inherited cache identity, expiry and procedure details across, so the
        ' filtered item is tied to the same cached query as its source.
        Result.CacheItemID = CacheItemID
        Result.CacheExpiryMins = CacheExpiryMins
        Result.ExpiryDateTime = ExpiryDateTime
        Result.ProcName = ProcName
        Result.RootName = RootName
        Result.RootDisplayName = RootDisplayName
        Result.IsMaxRows = IsMaxRows

        ' With the shown properties this list always holds one entry per criterion, so filtering
        ' runs; the Else branch handles a list that comes back empty.
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim LinqResult As IEnumerable(Of DataRow)
            Try
                ' ToList runs the predicate here, before Count and CopyToDataTable below, so
                ' exceptions raised while testing rows surface inside this Try. Those two calls
                ' read the list and do not run the predicate
                ' again.
                LinqResult = MasterData.AsEnumerable.Where(
                    Function(row)
                        ' The row must pass every test joined by AndAlso, and evaluation stops at
                        ' the first one that fails. For a numeric criterion, Nothing passes the
                        ' row; otherwise the row's nullable column must equal the value. Text
                        ' tests compare upper-cased forms, with a null column read as an empty
                        ' string. For example, PickListRef "pl12" matches a row holding "PL12",
                        ' and an empty criterion matches rows whose column is null or empty. The
                        ' IsInternal test reads the column as a non-nullable Boolean, so a null
                        ' there throws. That exception is wrapped by the Catch below.
                        Return If(
                            Result.AddedByUID Is Nothing,
                            True,
                            Result.AddedByUID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.ADDEDBYUID) = Result.AddedByUID
                        ) AndAlso If(
                            Result.ConsignmentClientID Is Nothing,
                            True,
                            Result.ConsignmentClientID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.CONSIGNMENTCLIENTID) = Result.ConsignmentClientID
                        ) AndAlso If(
                            Result.DispatchOrderNo Is Nothing,
                            True,
                            Result.DispatchOrderNo IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.DISPATCHORDERNO) = Result.DispatchOrderNo
                        ) AndAlso If(
                            Result.FromHandlingUnitStockLocationName IsNot Nothing,
                            Result.FromHandlingUnitStockLocationName IsNot Nothing AndAlso If(row.Field(Of String)(Fields.FROMHANDLINGUNITSTOCKLOCATIONNAME), "").ToUpper = Result.FromHandlingUnitStockLocationName.ToUpper,
                            True
                        ) AndAlso If(
                            Result.FromLocationID Is Nothing,
                            True,
                            Result.FromLocationID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.FROMLOCATIONID) = Result.FromLocationID
                        ) AndAlso If(
                            Result.FromStockLocationStockLocationID Is Nothing,
                            True,
                            Result.FromStockLocationStockLocationID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.FROMSTOCKLOCATIONSTOCKLOCATIONID) = Result.FromStockLocationStockLocationID
                        ) AndAlso If(
                            Result.IsInternal,
                            Result.IsInternal AndAlso row.Field(Of Boolean)(Fields.ISINTERNAL),
                            True
                        ) AndAlso If(
                            Result.ItemStockLocationName IsNot Nothing,
                            Result.ItemStockLocationName IsNot Nothing AndAlso If(row.Field(Of String)(Fields.ITEMSTOCKLOCATIONNAME), "").ToUpper = Result.ItemStockLocationName.ToUpper,
                            True
                        ) AndAlso If(
                            Result.ItemStockLocationTypeID Is Nothing,
                            True,
                            Result.ItemStockLocationTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.ITEMSTOCKLOCATIONTYPEID) = Result.ItemStockLocationTypeID
                        ) AndAlso If(
                            Result.MovementTypeID Is Nothing,
                            True,
                            Result.MovementTypeID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.MOVEMENTTYPEID) = Result.MovementTypeID
                        ) AndAlso If(
                            Result.PickListRef IsNot Nothing,
                            Result.PickListRef IsNot Nothing AndAlso If(row.Field(Of String)(Fields.PICKLISTREF), "").ToUpper = Result.PickListRef.ToUpper,
                            True
                        ) AndAlso If(
                            Result.StockCageOwnerClientID Is Nothing,
                            True,
                            Result.StockCageOwnerClientID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.STOCKCAGEOWNERCLIENTID) = Result.StockCageOwnerClientID
                        ) AndAlso If(
                            Result.StocktakeRef IsNot Nothing,
                            Result.StocktakeRef IsNot Nothing AndAlso If(row.Field(Of String)(Fields.STOCKTAKEREF), "").ToUpper = Result.StocktakeRef.ToUpper,
                            True
                        ) AndAlso If(
                            Result.ToHandlingUnitStockLocationName IsNot Nothing,
                            Result.ToHandlingUnitStockLocationName IsNot Nothing AndAlso If(row.Field(Of String)(Fields.TOHANDLINGUNITSTOCKLOCATIONNAME), "").ToUpper = Result.ToHandlingUnitStockLocationName.ToUpper,
                            True
                        ) AndAlso If(
                            Result.ToLocationID Is Nothing,
                            True,
                            Result.ToLocationID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.TOLOCATIONID) = Result.ToLocationID
                        ) AndAlso If(
                            Result.ToStockLocationStockLocationID Is Nothing,
                            True,
                            Result.ToStockLocationStockLocationID IsNot Nothing AndAlso row.Field(Of Integer?)(Fields.TOSTOCKLOCATIONSTOCKLOCATIONID) = Result.ToStockLocationStockLocationID
                        )
                    End Function
                ).Select(
                    Function(row)
                        ' Passes each matching row through unchanged, so the list holds the
                        ' original DataRow objects that CopyToDataTable later copies.
                        Return row
                    End Function
                ).ToList()
            Catch ex As Exception
                ' Rethrows with the original error kept as InnerException, so the failing column
                ' or cast can still be seen by callers.
                Throw New Exception("Linq filtering exception for StockLocationMovement_ReportList", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so the count is checked first.
            If LinqResult IsNot Nothing AndAlso LinqResult.Count > 0 Then
                ' Builds a new table from the matching rows with the schema of their source table,
                ' so the result does not share rows with this item's MasterData.
                Result.MasterData = LinqResult.CopyToDataTable
            Else
                ' Clone copies only the columns and constraints, so a search with no matches still
                ' yields a table with the full schema and zero rows.
                Result.MasterData = MasterData.Clone
            End If
        Else
            ' Copy duplicates both schema and rows, giving the new item every row without sharing
            ' a table with this item.
            Result.MasterData = MasterData.Copy
        End If
        ' The caller receives a separate item. This item's criteria and MasterData are left as
        ' they were, so the same cached source can serve further calls.
        Return Result
    End Function

End Class
End Namespace
