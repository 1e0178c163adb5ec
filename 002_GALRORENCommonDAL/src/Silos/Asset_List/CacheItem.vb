' Holds one set of asset-list filter values on top of a framework cache item, and turns them
' either into SQL parameters or into an in-memory filter over rows already cached. The properties
' are the only store of filter state. SQLParameters reads them to build a fresh parameter list.
' ApplyLinq copies them into a new item, replaces most of them with its arguments, and narrows a
' copy of MasterData to the rows that pass every filter that is set. The item ApplyLinq is called
' on keeps its own MasterData table unchanged, because each branch gives the returned item a table
' of its own: the matches, an empty table with the same columns, or a full copy.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient

Namespace Silos.Asset_List
    ''' <summary>
    ''' Extends the framework cache item with the asset-list filters. The base members used here are
    ''' MasterData, which is read as a DataTable, and the cache metadata that ApplyLinq carries
    ''' over: CacheItemID, CacheExpiryMins, ExpiryDateTime, ProcName, RootName, RootDisplayName and
    ''' IsMaxRows.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' For the nullable and string filters, Nothing means ApplyLinq puts no restriction on that
        ''' column, and a value means the row must equal it.
        ''' </summary>
        Public Property AssetModelID As Integer?
        Public Property AssetSerialNo As String
        Public Property AssetTypeID As Integer?
        Public Property LocationID As Integer?
        ''' <summary>
        ''' Overloads hides a base-class member with the same name, and every use in this class
        ''' reads this property, including the parameter list and the row filter.
        ''' </summary>
        Public Overloads Property ManufactureYear As Integer?
        ''' <summary>
        ''' The two delivery dates, FilterAssetStatusID, FilterServiceTypeID and
        ''' FilterAssetMatchTypeID are sent as SQL parameters. They are not arguments of ApplyLinq
        ''' and are not checked in its row filter, so a clone keeps whatever values the source item
        ''' had for them.
        ''' </summary>
        Public Property DeliveryFromDate As Date?
        Public Property DeliveryToDate As Date?
        Public Property FilterAssetStatusID As Integer?
        Public Property ManufacturerID As Integer?
        Public Property BadgeClientID As Integer?
        Public Property LabelClientID As Integer?
        ''' <summary>
        ''' The Boolean flags act as one-sided switches: False applies no restriction, and True
        ''' keeps only rows whose matching column is true. Setting both IsInStorage and
        ''' IsNotInStorage to True keeps only rows where both columns are true.
        ''' </summary>
        Public Property IsInStorage As Boolean
        Public Property IsNotInStorage As Boolean
        Public Property SalesOrderID As Integer?
        Public Property ConsignmentClientID As Integer?
        Public Property ServiceContractID As Integer?
        Public Property FilterServiceTypeID As Integer?
        Public Property HasNoManufactureYear As Boolean
        Public Property CriticalFailureCategoryID As Integer?
        Public Property InStockHandlingUnitStockLocationName As String
        Public Property InStockStockLocationStockLocationID As Integer?
        Public Property FilterAssetMatchTypeID As Integer?
        Public Property InStockStockLocationName As String
        Public Property InStockStockLocationNo As Integer?
        Public Property CompositeOwnerClientID As Integer?
        Public Property ReturnReasonID As Integer?
        Public Property ModelGroupID As Integer?
        Public Property WorkflowTypeID As Integer?
        ''' <summary>
        ''' Builds a new list on every read, with one Input parameter per filter property in
        ''' declaration order, 28 in all. Boolean flags are passed as Bit values even when False.
        ''' Nullable and string values are passed as they stand, so how Nothing is sent depends on
        ''' ParameterHelper.CreateParameter.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                ' The array literal is turned into a List, so a caller can add to or change the
                ' result without affecting what the next read returns.
                Return {
                    ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
                    ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo),
                    ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                    ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, LocationID),
                    ParameterHelper.CreateParameter("ManufactureYear", SqlDbType.Int, ParameterDirection.Input, ManufactureYear),
                    ParameterHelper.CreateParameter("DeliveryFromDate", SqlDbType.Date, ParameterDirection.Input, DeliveryFromDate),
                    ParameterHelper.CreateParameter("DeliveryToDate", SqlDbType.Date, ParameterDirection.Input, DeliveryToDate),
                    ParameterHelper.CreateParameter("FilterAssetStatusID", SqlDbType.Int, ParameterDirection.Input, FilterAssetStatusID),
                    ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID),
                    ParameterHelper.CreateParameter("BadgeClientID", SqlDbType.Int, ParameterDirection.Input, BadgeClientID),
                    ParameterHelper.CreateParameter("LabelClientID", SqlDbType.Int, ParameterDirection.Input, LabelClientID),
                    ParameterHelper.CreateParameter("IsInStorage", SqlDbType.Bit, ParameterDirection.Input, IsInStorage),
                    ParameterHelper.CreateParameter("IsNotInStorage", SqlDbType.Bit, ParameterDirection.Input, IsNotInStorage),
                    ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID),
                    ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
                    ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID),
                    ParameterHelper.CreateParameter("FilterServiceTypeID", SqlDbType.Int, ParameterDirection.Input, FilterServiceTypeID),
                    ParameterHelper.CreateParameter("HasNoManufactureYear", SqlDbType.Bit, ParameterDirection.Input, HasNoManufactureYear),
                    ParameterHelper.CreateParameter("CriticalFailureCategoryID", SqlDbType.Int, ParameterDirection.Input, CriticalFailureCategoryID),
                    ParameterHelper.CreateParameter("InStockHandlingUnitStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, InStockHandlingUnitStockLocationName),
                    ParameterHelper.CreateParameter("InStockStockLocationStockLocationID", SqlDbType.Int, ParameterDirection.Input, InStockStockLocationStockLocationID),
                    ParameterHelper.CreateParameter("FilterAssetMatchTypeID", SqlDbType.Int, ParameterDirection.Input, FilterAssetMatchTypeID),
                    ParameterHelper.CreateParameter("InStockStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, InStockStockLocationName),
                    ParameterHelper.CreateParameter("InStockStockLocationNo", SqlDbType.Int, ParameterDirection.Input, InStockStockLocationNo),
                    ParameterHelper.CreateParameter("CompositeOwnerClientID", SqlDbType.Int, ParameterDirection.Input, CompositeOwnerClientID),
                    ParameterHelper.CreateParameter("ReturnReasonID", SqlDbType.Int, ParameterDirection.Input, ReturnReasonID),
                    ParameterHelper.CreateParameter("ModelGroupID", SqlDbType.Int, ParameterDirection.Input, ModelGroupID),
                    ParameterHelper.CreateParameter("WorkflowTypeID", SqlDbType.Int, ParameterDirection.Input, WorkflowTypeID)
                }.ToList()
            End Get
        End Property
        ''' <summary>
        ''' Returns a separate list holding the parameters that SQLParameters just built. Because
        ''' SQLParameters creates new parameter objects on each read, each read of this property
        ''' also yields new objects.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property
        ''' <summary>
        ''' Leaves every nullable and string filter as Nothing and every flag as False, which
        ''' ApplyLinq treats as no restriction at all.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Sets all 28 filters by position in declaration order, and ApplyLinq relies on this to
        ''' copy every filter of the source item before overriding some of them. Many arguments
        ''' share the type Integer?, so swapping two of them, such as ManufacturerID and
        ''' BadgeClientID, compiles without error. The argument order must therefore follow the
        ''' property order.
        ''' </summary>
        Public Sub New(ByVal AssetModelID As Integer?, ByVal AssetSerialNo As String, ByVal AssetTypeID As Integer?, ByVal LocationID As Integer?, ByVal ManufactureYear As Integer?, ByVal DeliveryFromDate As Date?, ByVal DeliveryToDate As Date?, ByVal FilterAssetStatusID As Integer?, ByVal ManufacturerID As Integer?, ByVal BadgeClientID As Integer?, ByVal LabelClientID As Integer?, ByVal IsInStorage As Boolean, ByVal IsNotInStorage As Boolean, ByVal SalesOrderID As Integer?, ByVal ConsignmentClientID As Integer?, ByVal ServiceContractID As Integer?, ByVal FilterServiceTypeID As Integer?, ByVal HasNoManufactureYear As Boolean, ByVal CriticalFailureCategoryID As Integer?, ByVal InStockHandlingUnitStockLocationName As String, ByVal InStockStockLocationStockLocationID As Integer?, ByVal FilterAssetMatchTypeID As Integer?, ByVal InStockStockLocationName As String, ByVal InStockStockLocationNo As Integer?, ByVal CompositeOwnerClientID As Integer?, ByVal ReturnReasonID As Integer?, ByVal ModelGroupID As Integer?, ByVal WorkflowTypeID As Integer?)
            Me.AssetModelID = AssetModelID
            Me.AssetSerialNo = AssetSerialNo
            Me.AssetTypeID = AssetTypeID
            Me.LocationID = LocationID
            Me.ManufactureYear = ManufactureYear
            Me.DeliveryFromDate = DeliveryFromDate
            Me.DeliveryToDate = DeliveryToDate
            Me.FilterAssetStatusID = FilterAssetStatusID
            Me.ManufacturerID = ManufacturerID
            Me.BadgeClientID = BadgeClientID
            Me.LabelClientID = LabelClientID
            Me.IsInStorage = IsInStorage
            Me.IsNotInStorage = IsNotInStorage
            Me.SalesOrderID = SalesOrderID
            Me.ConsignmentClientID = ConsignmentClientID
            Me.ServiceContractID = ServiceContractID
            Me.FilterServiceTypeID = FilterServiceTypeID
            Me.HasNoManufactureYear = HasNoManufactureYear
            Me.CriticalFailureCategoryID = CriticalFailureCategoryID
            Me.InStockHandlingUnitStockLocationName = InStockHandlingUnitStockLocationName
            Me.InStockStockLocationStockLocationID = InStockStockLocationStockLocationID
            Me.FilterAssetMatchTypeID = FilterAssetMatchTypeID
            Me.InStockStockLocationName = InStockStockLocationName
            Me.InStockStockLocationNo = InStockStockLocationNo
            Me.CompositeOwnerClientID = CompositeOwnerClientID
            Me.ReturnReasonID = ReturnReasonID
            Me.ModelGroupID = ModelGroupID
            Me.WorkflowTypeID = WorkflowTypeID
        End Sub
        ''' <summary>
        ''' Returns a new item filtered from this item's cached rows instead of from the database.
        ''' The arguments replace 23 of the filters outright, so passing Nothing clears a filter
        ''' even if this item had it set. For example, if this item has LocationID 5 and the call
        ''' passes LocationID Nothing and ManufacturerID 3, the clone keeps rows with ManufacturerID
        ''' 3 at any location.
        ''' </summary>
        Public Overloads Function ApplyLinq(ByVal AssetModelID As Integer?, ByVal AssetSerialNo As String, ByVal AssetTypeID As Integer?, ByVal LocationID As Integer?, ByVal ManufactureYear As Integer?, ByVal ManufacturerID As Integer?, ByVal BadgeClientID As Integer?, ByVal LabelClientID As Integer?, ByVal IsInStorage As Boolean, ByVal IsNotInStorage As Boolean, ByVal SalesOrderID As Integer?, ByVal ConsignmentClientID As Integer?, ByVal ServiceContractID As Integer?, ByVal HasNoManufactureYear As Boolean, ByVal CriticalFailureCategoryID As Integer?, ByVal InStockHandlingUnitStockLocationName As String, ByVal InStockStockLocationStockLocationID As Integer?, ByVal InStockStockLocationName As String, ByVal InStockStockLocationNo As Integer?, ByVal CompositeOwnerClientID As Integer?, ByVal ReturnReasonID As Integer?, ByVal ModelGroupID As Integer?, ByVal WorkflowTypeID As Integer?) As CacheItem
            ' The constructor copies every filter from Me, and the With block then overwrites the
            ' 23 that were passed in. On the right side, an unqualified name resolves to the
            ' method parameter where one exists and otherwise to this item's inherited cache
            ' member. The clone therefore shares this item's expiry, procedure and root names.
            Dim clone As CacheItem = New CacheItem(Me.AssetModelID, Me.AssetSerialNo, Me.AssetTypeID, Me.LocationID, Me.ManufactureYear, Me.DeliveryFromDate, Me.DeliveryToDate, Me.FilterAssetStatusID, Me.ManufacturerID, Me.BadgeClientID, Me.LabelClientID, Me.IsInStorage, Me.IsNotInStorage, Me.SalesOrderID, Me.ConsignmentClientID, Me.ServiceContractID, Me.FilterServiceTypeID, Me.HasNoManufactureYear, Me.CriticalFailureCategoryID, Me.InStockHandlingUnitStockLocationName, Me.InStockStockLocationStockLocationID, Me.FilterAssetMatchTypeID, Me.InStockStockLocationName, Me.InStockStockLocationNo, Me.CompositeOwnerClientID, Me.ReturnReasonID, Me.ModelGroupID, Me.WorkflowTypeID) With {
                    .AssetModelID = AssetModelID,
                    .AssetSerialNo = AssetSerialNo,
                    .AssetTypeID = AssetTypeID,
                    .LocationID = LocationID,
                    .ManufactureYear = ManufactureYear,
                    .ManufacturerID = ManufacturerID,
                    .BadgeClientID = BadgeClientID,
                    .LabelClientID = LabelClientID,
                    .IsInStorage = IsInStorage,
                    .IsNotInStorage = IsNotInStorage,
                    .SalesOrderID = SalesOrderID,
                    .ConsignmentClientID = ConsignmentClientID,
                    .ServiceContractID = ServiceContractID,
                    .HasNoManufactureYear = HasNoManufactureYear,
                    .CriticalFailureCategoryID = CriticalFailureCategoryID,
                    .InStockHandlingUnitStockLocationName = InStockHandlingUnitStockLocationName,
                    .InStockStockLocationStockLocationID = InStockStockLocationStockLocationID,
                    .InStockStockLocationName = InStockStockLocationName,
                    .InStockStockLocationNo = InStockStockLocationNo,
                    .CompositeOwnerClientID = CompositeOwnerClientID,
                    .ReturnReasonID = ReturnReasonID,
                    .ModelGroupID = ModelGroupID,
                    .WorkflowTypeID = WorkflowTypeID,
                    .CacheItemID = CacheItemID,
                    .CacheExpiryMins = CacheExpiryMins,
                    .ExpiryDateTime = ExpiryDateTime,
                    .ProcName = ProcName,
                    .RootName = RootName,
                    .RootDisplayName = RootDisplayName,
                    .IsMaxRows = IsMaxRows
                }
            ' Rows are filtered only when the parameter list has entries; otherwise the clone gets
            ' a full copy of the cached rows.
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                Dim selected As IEnumerable(Of DataRow)
                Try
                    ' Each clause has the form "filter not set OrElse row matches", and OrElse
                    ' short-circuits, so a row column is read only for filters that are set.
                    ' Strings compare case-insensitively through ToUpper, with a null cell treated
                    ' as "". A filter of "ab12" keeps a row holding "AB12", and a filter of ""
                    ' keeps rows whose cell is null or empty. An integer filter that is set does
                    ' not keep a row whose cell is null, because the comparison with a null does
                    ' not yield True. ToList runs the query right here, so any error surfaces
                    ' inside the Try.
                    selected = (From row In MasterData
                               Where (Not clone.AssetModelID.HasValue OrElse (clone.AssetModelID.HasValue AndAlso row.Field(Of Integer?)(Fields.ASSETMODELID) = clone.AssetModelID)) AndAlso
                               (clone.AssetSerialNo Is Nothing OrElse (clone.AssetSerialNo IsNot Nothing AndAlso If(row.Field(Of String)(Fields.ASSETSERIALNO), "").ToUpper = clone.AssetSerialNo.ToUpper)) AndAlso
                               (Not clone.AssetTypeID.HasValue OrElse (clone.AssetTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.ASSETTYPEID) = clone.AssetTypeID)) AndAlso
                               (Not clone.LocationID.HasValue OrElse (clone.LocationID.HasValue AndAlso row.Field(Of Integer?)(Fields.LOCATIONID) = clone.LocationID)) AndAlso
                               (Not clone.ManufactureYear.HasValue OrElse (clone.ManufactureYear.HasValue AndAlso row.Field(Of Integer?)(Fields.MANUFACTUREYEAR) = clone.ManufactureYear)) AndAlso
                               (Not clone.ManufacturerID.HasValue OrElse (clone.ManufacturerID.HasValue AndAlso row.Field(Of Integer?)(Fields.MANUFACTURERID) = clone.ManufacturerID)) AndAlso
                               (Not clone.BadgeClientID.HasValue OrElse (clone.BadgeClientID.HasValue AndAlso row.Field(Of Integer?)(Fields.BADGECLIENTID) = clone.BadgeClientID)) AndAlso
                               (Not clone.LabelClientID.HasValue OrElse (clone.LabelClientID.HasValue AndAlso row.Field(Of Integer?)(Fields.LABELCLIENTID) = clone.LabelClientID)) AndAlso
                               (Not clone.IsInStorage OrElse (clone.IsInStorage AndAlso row.Field(Of Boolean)(Fields.ISINSTORAGE))) AndAlso
                               (Not clone.IsNotInStorage OrElse (clone.IsNotInStorage AndAlso row.Field(Of Boolean)(Fields.ISNOTINSTORAGE))) AndAlso
                               (Not clone.SalesOrderID.HasValue OrElse (clone.SalesOrderID.HasValue AndAlso row.Field(Of Integer?)(Fields.SALESORDERID) = clone.SalesOrderID)) AndAlso
                               (Not clone.ConsignmentClientID.HasValue OrElse (clone.ConsignmentClientID.HasValue AndAlso row.Field(Of Integer?)(Fields.CONSIGNMENTCLIENTID) = clone.ConsignmentClientID)) AndAlso
                               (Not clone.ServiceContractID.HasValue OrElse (clone.ServiceContractID.HasValue AndAlso row.Field(Of Integer?)(Fields.SERVICECONTRACTID) = clone.ServiceContractID)) AndAlso
                               (Not clone.HasNoManufactureYear OrElse (clone.HasNoManufactureYear AndAlso row.Field(Of Boolean)(Fields.HASNOMANUFACTUREYEAR))) AndAlso
                               (Not clone.CriticalFailureCategoryID.HasValue OrElse (clone.CriticalFailureCategoryID.HasValue AndAlso row.Field(Of Integer?)(Fields.CRITICALFAILURECATEGORYID) = clone.CriticalFailureCategoryID)) AndAlso
                               (clone.InStockHandlingUnitStockLocationName Is Nothing OrElse (clone.InStockHandlingUnitStockLocationName IsNot Nothing AndAlso If(row.Field(Of String)(Fields.INSTOCKHANDLINGUNITSTOCKLOCATIONNAME), "").ToUpper = clone.InStockHandlingUnitStockLocationName.ToUpper)) AndAlso
                               (Not clone.InStockStockLocationStockLocationID.HasValue OrElse (clone.InStockStockLocationStockLocationID.HasValue AndAlso row.Field(Of Integer?)(Fields.INSTOCKSTOCKLOCATIONSTOCKLOCATIONID) = clone.InStockStockLocationStockLocationID)) AndAlso
                               (clone.InStockStockLocationName Is Nothing OrElse (clone.InStockStockLocationName IsNot Nothing AndAlso If(row.Field(Of String)(Fields.INSTOCKSTOCKLOCATIONNAME), "").ToUpper = clone.InStockStockLocationName.ToUpper)) AndAlso
                               (Not clone.InStockStockLocationNo.HasValue OrElse (clone.InStockStockLocationNo.HasValue AndAlso row.Field(Of Integer?)(Fields.INSTOCKSTOCKLOCATIONNO) = clone.InStockStockLocationNo)) AndAlso
                               (Not clone.CompositeOwnerClientID.HasValue OrElse (clone.CompositeOwnerClientID.HasValue AndAlso row.Field(Of Integer?)(Fields.COMPOSITEOWNERCLIENTID) = clone.CompositeOwnerClientID)) AndAlso
                               (Not clone.ReturnReasonID.HasValue OrElse (clone.ReturnReasonID.HasValue AndAlso row.Field(Of Integer?)(Fields.RETURNREASONID) = clone.ReturnReasonID)) AndAlso
                               (Not clone.ModelGroupID.HasValue OrElse (clone.ModelGroupID.HasValue AndAlso row.Field(Of Integer?)(Fields.MODELGROUPID) = clone.ModelGroupID)) AndAlso
                               (Not clone.WorkflowTypeID.HasValue OrElse (clone.WorkflowTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.WORKFLOWTYPEID) = clone.WorkflowTypeID))
                               Select row).ToList()
                Catch ex As Exception
                    ' Any error raised while the query runs is rethrown with this message, keeping
                    ' the original as the inner exception. Examples are a Fields column name
                    ' missing from MasterData, or a null in a Boolean column whose flag is set.
                    Throw New Exception("Linq filtering exception for Asset_List", ex)
                End Try
                ' The query has already run inside the Try block above, so this Count and the
                ' CopyToDataTable call only read the list.
                If selected IsNot Nothing AndAlso selected.Count > 0 Then
                    ' CopyToDataTable builds a new table from the matching rows, taking its
                    ' columns from the source rows.
                    clone.MasterData = selected.CopyToDataTable
                Else
                    ' CopyToDataTable throws on an empty sequence, so when nothing matches, the
                    ' clone gets an empty table with the same columns through DataTable.Clone.
                    ' Callers can then read zero rows instead of handling an exception.
                    clone.MasterData = MasterData.Clone
                End If
            Else
                ' Copy duplicates both the columns and the rows, so later changes to the clone's
                ' table do not reach this item's MasterData.
                clone.MasterData = MasterData.Copy
            End If
            ' The caller receives the clone, and this item's filters and MasterData are left as
            ' they were before the call.
            Return clone
        End Function
    End Class
End Namespace
