' Holds the filter values for a stock cage list and uses them in two ways: as named SQL input
' parameters, or as an in-memory filter over rows this item has already loaded. SQLParameters
' turns each property into a typed input parameter, and LinqParameters hands back a separate list
' holding those same parameters. ApplyLinq builds a new item from this one, overwrites sixteen
' filter values with the caller's, copies the cache bookkeeping, and fills the new item's
' MasterData with the matching rows from this item's table. ApplyLinq reads this item's
' MasterData, so that table has to be loaded before it is called.
Namespace Silos.StockLocation_StockCageList
    ''' <summary>
    ''' Adds stock-cage filter properties to the framework cache item; the cache bookkeeping and
    ''' MasterData copied in ApplyLinq come from the base class.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' In ApplyLinq, True keeps only rows whose ISACTIVE column is true, while False places no
        ''' constraint on the rows, so it does not select inactive rows.
        ''' </summary>
        Public Property IsActive As Boolean
        ''' <summary>
        ''' For each nullable ID that ApplyLinq filters on, Nothing means no constraint; any other
        ''' value needs an equal column value in the row.
        ''' </summary>
        Public Property LocationID As Nullable(Of Integer)
        ''' <summary>
        ''' StockLocationName, AddedDate, FilterStockLocationStatusID and the four stocktake date
        ''' bounds reach only SQLParameters; ApplyLinq carries them over from this item and does not
        ''' filter rows by them.
        ''' </summary>
        Public Property StockLocationName As String
        Public Property StockCageAssetModelID As Nullable(Of Integer)
        Public Property StockCageAssetStatusID As Nullable(Of Integer)
        Public Property StockCageServiceContractID As Nullable(Of Integer)
        Public Property AddedDate As Nullable(Of Date)
        Public Property StockCageFailureCategoryID As Nullable(Of Integer)
        Public Property StockCageModelGroupID As Nullable(Of Integer)
        Public Property ConsignmentClientID As Nullable(Of Integer)
        ''' <summary>
        ''' ApplyLinq compares this name without regard to case, and it reads a null column as "": a
        ''' filter of "bay1" matches a row holding "BAY1", and a null row value matches only the
        ''' filter "".
        ''' </summary>
        Public Property HandlingUnitStockLocationName As String
        Public Property StockLocationStockLocationID As Nullable(Of Integer)
        Public Property FilterStockLocationStatusID As Nullable(Of Integer)
        Public Property AssetTypeID As Nullable(Of Integer)
        Public Property LastAssetAuditStocktakeDateFrom As Nullable(Of Date)
        Public Property LastAssetAuditStocktakeDateTo As Nullable(Of Date)
        Public Property LastNonAssetAuditStocktakeDateFrom As Nullable(Of Date)
        Public Property LastNonAssetAuditStocktakeDateTo As Nullable(Of Date)
        Public Property StockCageOwnerClientID As Nullable(Of Integer)
        Public Property StockCageReturnReasonID As Nullable(Of Integer)
        ''' <summary>
        ''' Each of these three flags works like IsActive in ApplyLinq: True needs the row's
        ''' matching bit column to be true, and False lets every row through.
        ''' </summary>
        Public Property IsInternal As Boolean
        Public Property IsStockCageForeignAsset As Boolean
        Public Property IsStockCageRepatriation As Boolean

        ''' <summary>
        ''' Each read builds a new list of 23 input parameters, one per property, in the order the
        ''' properties are declared, so changing one list has no effect on the next read.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
                        DAL.Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, Me.IsActive),
                        DAL.Helpers.ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, Me.LocationID),
                        DAL.Helpers.ParameterHelper.CreateParameter("StockLocationName", SqlDbType.VarChar, ParameterDirection.Input, Me.StockLocationName),
                        DAL.Helpers.ParameterHelper.CreateParameter("StockCageAssetModelID", SqlDbType.Int, ParameterDirection.Input, Me.StockCageAssetModelID),
                        DAL.Helpers.ParameterHelper.CreateParameter("StockCageAssetStatusID", SqlDbType.Int, ParameterDirection.Input, Me.StockCageAssetStatusID),
                        DAL.Helpers.ParameterHelper.CreateParameter("StockCageServiceContractID", SqlDbType.Int, ParameterDirection.Input, Me.StockCageServiceContractID),
                        DAL.Helpers.ParameterHelper.CreateParameter("AddedDate", SqlDbType.Date, ParameterDirection.Input, Me.AddedDate),
                        DAL.Helpers.ParameterHelper.CreateParameter("StockCageFailureCategoryID", SqlDbType.Int, ParameterDirection.Input, Me.StockCageFailureCategoryID),
                        DAL.Helpers.ParameterHelper.CreateParameter("StockCageModelGroupID", SqlDbType.Int, ParameterDirection.Input, Me.StockCageModelGroupID),
                        DAL.Helpers.ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, Me.ConsignmentClientID),
                        DAL.Helpers.ParameterHelper.CreateParameter("HandlingUnitStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, Me.HandlingUnitStockLocationName),
                        DAL.Helpers.ParameterHelper.CreateParameter("StockLocationStockLocationID", SqlDbType.Int, ParameterDirection.Input, Me.StockLocationStockLocationID),
                        DAL.Helpers.ParameterHelper.CreateParameter("FilterStockLocationStatusID", SqlDbType.Int, ParameterDirection.Input, Me.FilterStockLocationStatusID),
                        DAL.Helpers.ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, Me.AssetTypeID),
                        DAL.Helpers.ParameterHelper.CreateParameter("LastAssetAuditStocktakeDateFrom", SqlDbType.Date, ParameterDirection.Input, Me.LastAssetAuditStocktakeDateFrom),
                        DAL.Helpers.ParameterHelper.CreateParameter("LastAssetAuditStocktakeDateTo", SqlDbType.Date, ParameterDirection.Input, Me.LastAssetAuditStocktakeDateTo),
                        DAL.Helpers.ParameterHelper.CreateParameter("LastNonAssetAuditStocktakeDateFrom", SqlDbType.Date, ParameterDirection.Input, Me.LastNonAssetAuditStocktakeDateFrom),
                        DAL.Helpers.ParameterHelper.CreateParameter("LastNonAssetAuditStocktakeDateTo", SqlDbType.Date, ParameterDirection.Input, Me.LastNonAssetAuditStocktakeDateTo),
                        DAL.Helpers.ParameterHelper.CreateParameter("StockCageOwnerClientID", SqlDbType.Int, ParameterDirection.Input, Me.StockCageOwnerClientID),
                        DAL.Helpers.ParameterHelper.CreateParameter("StockCageReturnReasonID", SqlDbType.Int, ParameterDirection.Input, Me.StockCageReturnReasonID),
                        DAL.Helpers.ParameterHelper.CreateParameter("IsInternal", SqlDbType.Bit, ParameterDirection.Input, Me.IsInternal),
                        DAL.Helpers.ParameterHelper.CreateParameter("IsStockCageForeignAsset", SqlDbType.Bit, ParameterDirection.Input, Me.IsStockCageForeignAsset),
                        DAL.Helpers.ParameterHelper.CreateParameter("IsStockCageRepatriation", SqlDbType.Bit, ParameterDirection.Input, Me.IsStockCageRepatriation)
                    }
            End Get
        End Property

        ''' <summary>
        ''' Each read copies the parameter objects from a fresh SQLParameters list into a separate
        ''' list. ApplyLinq checks this list to choose between filtering rows and copying the whole
        ''' table.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Dim params As New List(Of Microsoft.Data.SqlClient.SqlParameter)
                params.AddRange(Me.SQLParameters)

                Return params
            End Get
        End Property

        ''' <summary>
        ''' Lets callers set the filter properties one at a time.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Takes all 23 filter values in declaration order; ApplyLinq relies on this order when it
        ''' passes this item's values positionally.
        ''' </summary>
        Public Sub New(IsActive As Boolean, LocationID As Nullable(Of Integer), StockLocationName As String, StockCageAssetModelID As Nullable(Of Integer), StockCageAssetStatusID As Nullable(Of Integer), StockCageServiceContractID As Nullable(Of Integer), AddedDate As Nullable(Of Date), StockCageFailureCategoryID As Nullable(Of Integer), StockCageModelGroupID As Nullable(Of Integer), ConsignmentClientID As Nullable(Of Integer), HandlingUnitStockLocationName As String, StockLocationStockLocationID As Nullable(Of Integer), FilterStockLocationStatusID As Nullable(Of Integer), AssetTypeID As Nullable(Of Integer), LastAssetAuditStocktakeDateFrom As Nullable(Of Date), LastAssetAuditStocktakeDateTo As Nullable(Of Date), LastNonAssetAuditStocktakeDateFrom As Nullable(Of Date), LastNonAssetAuditStocktakeDateTo As Nullable(Of Date), StockCageOwnerClientID As Nullable(Of Integer), StockCageReturnReasonID As Nullable(Of Integer), IsInternal As Boolean, IsStockCageForeignAsset As Boolean, IsStockCageRepatriation As Boolean)
            Me.IsActive = IsActive
            Me.LocationID = LocationID
            Me.StockLocationName = StockLocationName
            Me.StockCageAssetModelID = StockCageAssetModelID
            Me.StockCageAssetStatusID = StockCageAssetStatusID
            Me.StockCageServiceContractID = StockCageServiceContractID
            Me.AddedDate = AddedDate
            Me.StockCageFailureCategoryID = StockCageFailureCategoryID
            Me.StockCageModelGroupID = StockCageModelGroupID
            Me.ConsignmentClientID = ConsignmentClientID
            Me.HandlingUnitStockLocationName = HandlingUnitStockLocationName
            Me.StockLocationStockLocationID = StockLocationStockLocationID
            Me.FilterStockLocationStatusID = FilterStockLocationStatusID
            Me.AssetTypeID = AssetTypeID
            Me.LastAssetAuditStocktakeDateFrom = LastAssetAuditStocktakeDateFrom
            Me.LastAssetAuditStocktakeDateTo = LastAssetAuditStocktakeDateTo
            Me.LastNonAssetAuditStocktakeDateFrom = LastNonAssetAuditStocktakeDateFrom
            Me.LastNonAssetAuditStocktakeDateTo = LastNonAssetAuditStocktakeDateTo
            Me.StockCageOwnerClientID = StockCageOwnerClientID
            Me.StockCageReturnReasonID = StockCageReturnReasonID
            Me.IsInternal = IsInternal
            Me.IsStockCageForeignAsset = IsStockCageForeignAsset
            Me.IsStockCageRepatriation = IsStockCageRepatriation
        End Sub


        ''' <summary>
        ''' Returns a new item and leaves this one and its MasterData unchanged. The result carries
        ''' the caller's sixteen filter values, this item's other seven values and cache
        ''' bookkeeping, and a MasterData table built from this item's rows.
        ''' </summary>
        Public Function ApplyLinq(IsActive As Boolean, LocationID As Nullable(Of Integer), StockCageAssetModelID As Nullable(Of Integer), StockCageAssetStatusID As Nullable(Of Integer), StockCageServiceContractID As Nullable(Of Integer), StockCageFailureCategoryID As Nullable(Of Integer), StockCageModelGroupID As Nullable(Of Integer), ConsignmentClientID As Nullable(Of Integer), HandlingUnitStockLocationName As String, StockLocationStockLocationID As Nullable(Of Integer), AssetTypeID As Nullable(Of Integer), StockCageOwnerClientID As Nullable(Of Integer), StockCageReturnReasonID As Nullable(Of Integer), IsInternal As Boolean, IsStockCageForeignAsset As Boolean, IsStockCageRepatriation As Boolean) As CacheItem

            ' Starts from this item's values for all 23 fields. StockLocationName, AddedDate,
            ' FilterStockLocationStatusID and the stocktake dates are not parameters of this
            ' method, so they resolve to this item's properties and are the only values the next
            ' lines leave in place.
            Dim item As New CacheItem(Me.IsActive, Me.LocationID, StockLocationName, Me.StockCageAssetModelID, Me.StockCageAssetStatusID, Me.StockCageServiceContractID, AddedDate, Me.StockCageFailureCategoryID, Me.StockCageModelGroupID, Me.ConsignmentClientID, Me.HandlingUnitStockLocationName, Me.StockLocationStockLocationID, FilterStockLocationStatusID, Me.AssetTypeID, LastAssetAuditStocktakeDateFrom, LastAssetAuditStocktakeDateTo, LastNonAssetAuditStocktakeDateFrom, LastNonAssetAuditStocktakeDateTo, Me.StockCageOwnerClientID, Me.StockCageReturnReasonID, Me.IsInternal, Me.IsStockCageForeignAsset, Me.IsStockCageRepatriation)
            item.IsActive = IsActive
            item.LocationID = LocationID
            item.StockCageAssetModelID = StockCageAssetModelID
            item.StockCageAssetStatusID = StockCageAssetStatusID
            item.StockCageServiceContractID = StockCageServiceContractID
            item.StockCageFailureCategoryID = StockCageFailureCategoryID
            item.StockCageModelGroupID = StockCageModelGroupID
            item.ConsignmentClientID = ConsignmentClientID
            item.HandlingUnitStockLocationName = HandlingUnitStockLocationName
            item.StockLocationStockLocationID = StockLocationStockLocationID
            item.AssetTypeID = AssetTypeID
            item.StockCageOwnerClientID = StockCageOwnerClientID
            item.StockCageReturnReasonID = StockCageReturnReasonID
            item.IsInternal = IsInternal
            item.IsStockCageForeignAsset = IsStockCageForeignAsset
            item.IsStockCageRepatriation = IsStockCageRepatriation
            ' Copies the cache identity, expiry, procedure and root names and the max-rows flag,
            ' so the filtered item carries this item's cache settings.
            item.CacheItemID = Me.CacheItemID
            item.CacheExpiryMins = Me.CacheExpiryMins
            item.ExpiryDateTime = Me.ExpiryDateTime
            item.ProcName = Me.ProcName
            item.RootName = Me.RootName
            item.RootDisplayName = Me.RootDisplayName
            item.IsMaxRows = Me.IsMaxRows

            ' When this check passes, the rows are filtered; otherwise the next branch copies the
            ' whole table unfiltered.
            If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then
                ''http://stackoverflow.com/questions/15817994/converting-datatable-to-ienumerable-when-rows-are-removed-yet-the-data-is-unch
                Dim dvProjected As IEnumerable(Of DataRow)

                Try
                    ' Each condition is ANDed: a filter left at Nothing or False contributes True,
                    ' so with IsActive True and LocationID 5, a row is kept only if it is active
                    ' and its LOCATIONID is 5. ToList runs the query here, inside the Try, so any
                    ' error from reading rows surfaces at this point.
                    dvProjected = (From row In Me.MasterData Where If(item.IsActive, row.Field(Of Boolean)(Fields.ISACTIVE), True) AndAlso If(item.LocationID Is Nothing, True, row.Field(Of Nullable(Of Integer))(Fields.LOCATIONID) = item.LocationID) AndAlso If(item.StockCageAssetModelID Is Nothing, True, row.Field(Of Nullable(Of Integer))(Fields.STOCKCAGEASSETMODELID) = item.StockCageAssetModelID) AndAlso If(item.StockCageAssetStatusID Is Nothing, True, row.Field(Of Nullable(Of Integer))(Fields.STOCKCAGEASSETSTATUSID) = item.StockCageAssetStatusID) AndAlso If(item.StockCageServiceContractID Is Nothing, True, row.Field(Of Nullable(Of Integer))(Fields.STOCKCAGESERVICECONTRACTID) = item.StockCageServiceContractID) AndAlso If(item.StockCageFailureCategoryID Is Nothing, True, row.Field(Of Nullable(Of Integer))(Fields.STOCKCAGEFAILURECATEGORYID) = item.StockCageFailureCategoryID) AndAlso If(item.StockCageModelGroupID Is Nothing, True, row.Field(Of Nullable(Of Integer))(Fields.STOCKCAGEMODELGROUPID) = item.StockCageModelGroupID) AndAlso If(item.ConsignmentClientID Is Nothing, True, row.Field(Of Nullable(Of Integer))(Fields.CONSIGNMENTCLIENTID) = item.ConsignmentClientID) AndAlso If(item.HandlingUnitStockLocationName Is Nothing, True, (If(row.Field(Of String)(Fields.HANDLINGUNITSTOCKLOCATIONNAME), "")).ToUpper = item.HandlingUnitStockLocationName.ToUpper) AndAlso If(item.StockLocationStockLocationID Is Nothing, True, row.Field(Of Nullable(Of Integer))(Fields.STOCKLOCATIONSTOCKLOCATIONID) = item.StockLocationStockLocationID) AndAlso If(item.AssetTypeID Is Nothing, True, row.Field(Of Nullable(Of Integer))(Fields.ASSETTYPEID) = item.AssetTypeID) AndAlso If(item.StockCageOwnerClientID Is Nothing, True, row.Field(Of Nullable(Of Integer))(Fields.STOCKCAGEOWNERCLIENTID) = item.StockCageOwnerClientID) AndAlso If(item.StockCageReturnReasonID Is Nothing, True, row.Field(Of Nullable(Of Integer))(Fields.STOCKCAGERETURNREASONID) = item.StockCageReturnReasonID) AndAlso If(item.IsInternal = True, row.Field(Of Boolean)(Fields.ISINTERNAL), True) AndAlso If(item.IsStockCageForeignAsset = True, row.Field(Of Boolean)(Fields.ISSTOCKCAGEFOREIGNASSET), True) AndAlso If(item.IsStockCageRepatriation = True, row.Field(Of Boolean)(Fields.ISSTOCKCAGEREPATRIATION), True) Select row).ToList()
                Catch ex As Exception
                    ' Wraps any error from the query in an exception naming this list, with the
                    ' original kept as the inner exception.
                    Throw New Exception("Linq filtering exception for StockLocation_StockCageList", ex)
                End Try

                ' Count and CopyToDataTable read the list built inside the Try. CopyToDataTable
                ' throws on an empty sequence, so when nothing matches, the result is a Clone with
                ' the same columns and no rows.
                If Not dvProjected Is Nothing AndAlso dvProjected.Count > 0 Then
                    ' CopyToDataTable builds a new table, so the result does not share rows with
                    ' this item's MasterData.
                    item.MasterData = dvProjected.CopyToDataTable
                Else
                    item.MasterData = MasterData.Clone
                End If
            Else
                ' Copy duplicates both columns and rows, so later changes to either item's table
                ' do not reach the other.
                item.MasterData = MasterData.Copy
            End If

            ' The caller gets an item whose MasterData is never Nothing when this item's table was
            ' loaded: it holds either the matching rows, an empty table with the same columns, or
            ' a full copy.
            Return item
        End Function

    End Class

End Namespace
