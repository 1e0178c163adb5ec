' Holds the filter values for the sales-order-line dispatch approval list. It turns them into SQL
' parameters for a database fetch, and it can narrow an already loaded result table in memory.
' SQLParameters and LinqParameters both give one input parameter per filter property, in
' declaration order. ApplyLinq builds a new item that keeps this item's cache settings but takes
' new filter values, then fills that item's MasterData with only the rows of this item's
' MasterData that pass those values. The source item and its table are only read.
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_DispatchApprovalList


    ''' <summary>
    ''' Each property is one filter, and the class adds SQL and in-memory ways of applying those
    ''' filters to the cache data it inherits.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem
#Region "Properties"
        ''' <summary>
        ''' A Nothing ID or string means that filter is off, and ApplyLinq skips its condition
        ''' entirely.
        ''' </summary>
        Public Property AssetModelID As Integer?
        Public Property AssetSerialNo As String
        Public Property AssetTypeID As Integer?
        Public Property ConsignmentClientID As Integer?
        Public Property OwnerClientID As Integer?
        Public Property SalesOrderID As Integer?
        Public Property ManufacturerID As Integer?
        Public Property LocationID As Integer?
        ''' <summary>
        ''' FilterAssetMatchTypeID, FilterAssetStatusID, DispatchOrderID and IsRepatriation are not
        ''' ApplyLinq parameters and have no clause in its Where, so they reach only the SQL
        ''' parameters and are carried over unchanged when an item is narrowed.
        ''' </summary>
        Public Property FilterAssetMatchTypeID As Integer?
        ''' <summary>
        ''' IsInStorage and IsNotInStorage are independent flags: False means no constraint, and
        ''' True requires the row's column of the same name to be True, so setting both keeps only
        ''' rows where both columns are True.
        ''' </summary>
        Public Property IsInStorage As Boolean
        Public Property IsNotInStorage As Boolean
        Public Property FailureCategoryID As Integer?
        Public Property FilterAssetStatusID As Integer?
        Public Property DispatchOrderID As Integer?
        Public Property HandlingUnitStockLocationName As String
        Public Property RepatAssetDecisionID As Integer?
        Public Property IsRepatriation As Boolean
        Public Property StockLocationName As String
        Public Property ReturnReasonID As Integer?
        Public Property ModelGroupID As Integer?
        Public Property WorkflowTypeID As Integer?
        Public Property ServiceContractID As Integer?
#End Region

#Region "SQLParameters"
        ''' <summary>
        ''' A new list is built on every read, with one Input parameter per property (22 in all),
        ''' each named after its property; flags go as Bit, strings as VarChar and IDs as Int.
        ''' Because each read returns its own list, a caller can add to or alter it without
        ''' affecting later reads.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Return New List(Of Microsoft.Data.SqlClient.SqlParameter) From {
                    ParameterHelper.CreateParameter("AssetModelID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, AssetModelID),
                    ParameterHelper.CreateParameter("AssetSerialNo", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, AssetSerialNo),
                    ParameterHelper.CreateParameter("AssetTypeID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, AssetTypeID),
                    ParameterHelper.CreateParameter("ConsignmentClientID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, ConsignmentClientID),
                    ParameterHelper.CreateParameter("OwnerClientID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, OwnerClientID),
                    ParameterHelper.CreateParameter("SalesOrderID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, SalesOrderID),
                    ParameterHelper.CreateParameter("ManufacturerID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, ManufacturerID),
                    ParameterHelper.CreateParameter("LocationID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, LocationID),
                    ParameterHelper.CreateParameter("FilterAssetMatchTypeID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, FilterAssetMatchTypeID),
                    ParameterHelper.CreateParameter("IsInStorage", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, IsInStorage),
                    ParameterHelper.CreateParameter("IsNotInStorage", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, IsNotInStorage),
                    ParameterHelper.CreateParameter("FailureCategoryID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, FailureCategoryID),
                    ParameterHelper.CreateParameter("FilterAssetStatusID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, FilterAssetStatusID),
                    ParameterHelper.CreateParameter("DispatchOrderID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, DispatchOrderID),
                    ParameterHelper.CreateParameter("HandlingUnitStockLocationName", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, HandlingUnitStockLocationName),
                    ParameterHelper.CreateParameter("RepatAssetDecisionID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, RepatAssetDecisionID),
                    ParameterHelper.CreateParameter("IsRepatriation", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, IsRepatriation),
                    ParameterHelper.CreateParameter("StockLocationName", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, StockLocationName),
                    ParameterHelper.CreateParameter("ReturnReasonID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, ReturnReasonID),
                    ParameterHelper.CreateParameter("ModelGroupID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, ModelGroupID),
                    ParameterHelper.CreateParameter("WorkflowTypeID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, WorkflowTypeID),
                    ParameterHelper.CreateParameter("ServiceContractID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, ServiceContractID)
                }
            End Get
        End Property
#End Region

#Region "Linq Parameters"
        ''' <summary>
        ''' Copies the SQLParameters list into another new list, so it reports the same parameters;
        ''' ApplyLinq reads it only as a guard before filtering in memory.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of Microsoft.Data.SqlClient.SqlParameter)
            Get
                Dim p As New List(Of Microsoft.Data.SqlClient.SqlParameter)
                p.AddRange(SQLParameters)
                Return p
            End Get
        End Property
#End Region

#Region "Constructors"
        ''' <summary>
        ''' Runs only the base constructor, so every filter starts as Nothing or False, which means
        ''' off.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Arguments follow the property order, and ApplyLinq calls this positionally, so adding a
        ''' filter means changing this signature, the call in ApplyLinq and SQLParameters together.
        ''' </summary>
        Public Sub New(ByVal AssetModelID As Integer?,
                       ByVal AssetSerialNo As String,
                       ByVal AssetTypeID As Integer?,
                       ByVal ConsignmentClientID As Integer?,
                       ByVal OwnerClientID As Integer?,
                       ByVal SalesOrderID As Integer?,
                       ByVal ManufacturerID As Integer?,
                       ByVal LocationID As Integer?,
                       ByVal FilterAssetMatchTypeID As Integer?,
                       ByVal IsInStorage As Boolean,
                       ByVal IsNotInStorage As Boolean,
                       ByVal FailureCategoryID As Integer?,
                       ByVal FilterAssetStatusID As Integer?,
                       ByVal DispatchOrderID As Integer?,
                       ByVal HandlingUnitStockLocationName As String,
                       ByVal RepatAssetDecisionID As Integer?,
                       ByVal IsRepatriation As Boolean,
                       ByVal StockLocationName As String,
                       ByVal ReturnReasonID As Integer?,
                       ByVal ModelGroupID As Integer?,
                       ByVal WorkflowTypeID As Integer?,
                       ByVal ServiceContractID As Integer?)
            Me.AssetModelID = AssetModelID : Me.AssetSerialNo = AssetSerialNo : Me.AssetTypeID = AssetTypeID : Me.ConsignmentClientID = ConsignmentClientID : Me.OwnerClientID = OwnerClientID : Me.SalesOrderID = SalesOrderID : Me.ManufacturerID = ManufacturerID : Me.LocationID = LocationID : Me.FilterAssetMatchTypeID = FilterAssetMatchTypeID : Me.IsInStorage = IsInStorage : Me.IsNotInStorage = IsNotInStorage : Me.FailureCategoryID = FailureCategoryID : Me.FilterAssetStatusID = FilterAssetStatusID : Me.DispatchOrderID = DispatchOrderID : Me.HandlingUnitStockLocationName = HandlingUnitStockLocationName : Me.RepatAssetDecisionID = RepatAssetDecisionID : Me.IsRepatriation = IsRepatriation : Me.StockLocationName = StockLocationName : Me.ReturnReasonID = ReturnReasonID : Me.ModelGroupID = ModelGroupID : Me.WorkflowTypeID = WorkflowTypeID : Me.ServiceContractID = ServiceContractID
        End Sub
#End Region

#Region "ApplyLinq"
        ''' <summary>
        ''' The caller's 18 values replace this item's filters rather than merge with them, so
        ''' passing Nothing clears a filter this item had set. Example: this item has LocationID 5
        ''' and the call passes LocationID Nothing and SalesOrderID 12; the in-memory test then
        ''' checks only SalesOrderID 12, though rows still come only from this item's MasterData.
        ''' </summary>
        Public Function ApplyLinq(ByVal AssetModelID As Integer?,
                                  ByVal AssetSerialNo As String,
                                  ByVal AssetTypeID As Integer?,
                                  ByVal ConsignmentClientID As Integer?,
                                  ByVal OwnerClientID As Integer?,
                                  ByVal SalesOrderID As Integer?,
                                  ByVal ManufacturerID As Integer?,
                                  ByVal LocationID As Integer?,
                                  ByVal IsInStorage As Boolean,
                                  ByVal IsNotInStorage As Boolean,
                                  ByVal FailureCategoryID As Integer?,
                                  ByVal HandlingUnitStockLocationName As String,
                                  ByVal RepatAssetDecisionID As Integer?,
                                  ByVal StockLocationName As String,
                                  ByVal ReturnReasonID As Integer?,
                                  ByVal ModelGroupID As Integer?,
                                  ByVal WorkflowTypeID As Integer?,
                                  ByVal ServiceContractID As Integer?) As CacheItem
            ' The four names written without Me. are not parameters of this function, so they bind
            ' to this item's properties; the rest need Me. because same-named parameters shadow
            ' them. Every value is seeded from the current item here before the next statement
            ' overwrites 18 of them.
            Dim newCacheItem As New CacheItem(Me.AssetModelID, Me.AssetSerialNo, Me.AssetTypeID, Me.ConsignmentClientID, Me.OwnerClientID, Me.SalesOrderID, Me.ManufacturerID, Me.LocationID, FilterAssetMatchTypeID, Me.IsInStorage, Me.IsNotInStorage, Me.FailureCategoryID, FilterAssetStatusID, DispatchOrderID, Me.HandlingUnitStockLocationName, Me.RepatAssetDecisionID, IsRepatriation, Me.StockLocationName, Me.ReturnReasonID, Me.ModelGroupID, Me.WorkflowTypeID, Me.ServiceContractID)
            ' Only the filters the caller controls are overwritten; the Where below reads these
            ' values from newCacheItem, not from the arguments.
            newCacheItem.AssetModelID = AssetModelID : newCacheItem.AssetSerialNo = AssetSerialNo : newCacheItem.AssetTypeID = AssetTypeID : newCacheItem.ConsignmentClientID = ConsignmentClientID : newCacheItem.OwnerClientID = OwnerClientID : newCacheItem.SalesOrderID = SalesOrderID : newCacheItem.ManufacturerID = ManufacturerID : newCacheItem.LocationID = LocationID : newCacheItem.IsInStorage = IsInStorage : newCacheItem.IsNotInStorage = IsNotInStorage : newCacheItem.FailureCategoryID = FailureCategoryID : newCacheItem.HandlingUnitStockLocationName = HandlingUnitStockLocationName : newCacheItem.RepatAssetDecisionID = RepatAssetDecisionID : newCacheItem.StockLocationName = StockLocationName : newCacheItem.ReturnReasonID = ReturnReasonID : newCacheItem.ModelGroupID = ModelGroupID : newCacheItem.WorkflowTypeID = WorkflowTypeID : newCacheItem.ServiceContractID = ServiceContractID
            ' Base-class cache values are copied so the narrowed item reports the same cache ID,
            ' expiry, procedure name, root names and max-rows flag as its source.
            newCacheItem.CacheItemID = Me.CacheItemID : newCacheItem.CacheExpiryMins = Me.CacheExpiryMins : newCacheItem.ExpiryDateTime = Me.ExpiryDateTime : newCacheItem.ProcName = Me.ProcName : newCacheItem.RootName = Me.RootName : newCacheItem.RootDisplayName = Me.RootDisplayName : newCacheItem.IsMaxRows = Me.IsMaxRows

            ' When this guard fails, the source table is copied whole with no filtering.
            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim rows As IEnumerable(Of System.Data.DataRow)
                Try
                    ' Each clause is True when its filter is off, so a row must pass every filter
                    ' that is set. Strings compare case-insensitively through ToUpper, with a null
                    ' column read as an empty string so ToUpper is never called on Nothing; a
                    ' filter of "ab-1" matches a column value of "AB-1". The two storage flags
                    ' read their columns as non-nullable Boolean, so a DBNull there makes Field
                    ' throw when that flag is set.
                    rows = (From row In Me.MasterData Where (newCacheItem.AssetModelID Is Nothing OrElse row.Field(Of Integer?)(Fields.AssetModelID) = newCacheItem.AssetModelID) AndAlso
                                                    (newCacheItem.AssetSerialNo Is Nothing OrElse If(row.Field(Of String)(Fields.AssetSerialNo), "").ToUpper = newCacheItem.AssetSerialNo.ToUpper) AndAlso
                                                    (newCacheItem.AssetTypeID Is Nothing OrElse row.Field(Of Integer?)(Fields.AssetTypeID) = newCacheItem.AssetTypeID) AndAlso
                                                    (newCacheItem.ConsignmentClientID Is Nothing OrElse row.Field(Of Integer?)(Fields.ConsignmentClientID) = newCacheItem.ConsignmentClientID) AndAlso
                                                    (newCacheItem.OwnerClientID Is Nothing OrElse row.Field(Of Integer?)(Fields.OwnerClientID) = newCacheItem.OwnerClientID) AndAlso
                                                    (newCacheItem.SalesOrderID Is Nothing OrElse row.Field(Of Integer?)(Fields.SalesOrderID) = newCacheItem.SalesOrderID) AndAlso
                                                    (newCacheItem.ManufacturerID Is Nothing OrElse row.Field(Of Integer?)(Fields.ManufacturerID) = newCacheItem.ManufacturerID) AndAlso
                                                    (newCacheItem.LocationID Is Nothing OrElse row.Field(Of Integer?)(Fields.LocationID) = newCacheItem.LocationID) AndAlso
                                                    (Not newCacheItem.IsInStorage OrElse row.Field(Of Boolean)(Fields.IsInStorage)) AndAlso
                                                    (Not newCacheItem.IsNotInStorage OrElse row.Field(Of Boolean)(Fields.IsNotInStorage)) AndAlso
                                                    (newCacheItem.FailureCategoryID Is Nothing OrElse row.Field(Of Integer?)(Fields.FailureCategoryID) = newCacheItem.FailureCategoryID) AndAlso
                                                    (newCacheItem.HandlingUnitStockLocationName Is Nothing OrElse If(row.Field(Of String)(Fields.HandlingUnitStockLocationName), "").ToUpper = newCacheItem.HandlingUnitStockLocationName.ToUpper) AndAlso
                                                    (newCacheItem.RepatAssetDecisionID Is Nothing OrElse row.Field(Of Integer?)(Fields.RepatAssetDecisionID) = newCacheItem.RepatAssetDecisionID) AndAlso
                                                    (newCacheItem.StockLocationName Is Nothing OrElse If(row.Field(Of String)(Fields.StockLocationName), "").ToUpper = newCacheItem.StockLocationName.ToUpper) AndAlso
                                                    (newCacheItem.ReturnReasonID Is Nothing OrElse row.Field(Of Integer?)(Fields.ReturnReasonID) = newCacheItem.ReturnReasonID) AndAlso
                                                    (newCacheItem.ModelGroupID Is Nothing OrElse row.Field(Of Integer?)(Fields.ModelGroupID) = newCacheItem.ModelGroupID) AndAlso
                                                    (newCacheItem.WorkflowTypeID Is Nothing OrElse row.Field(Of Integer?)(Fields.WorkflowTypeID) = newCacheItem.WorkflowTypeID) AndAlso
                                                    (newCacheItem.ServiceContractID Is Nothing OrElse row.Field(Of Integer?)(Fields.ServiceContractID) = newCacheItem.ServiceContractID) Select row).ToList()
                Catch ex As Exception
                    ' Any failure in the query, such as a missing column or a value Field cannot
                    ' convert, is rethrown with the original kept as InnerException, and no
                    ' partial result is returned.
                    Throw New Exception("Linq filtering exception for SalesOrderLine_DispatchApprovalList", ex)
                End Try

                ' The query has already run inside the Try. Count and CopyToDataTable read the
                ' list.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    ' CopyToDataTable throws on an empty sequence, which is why the Count check
                    ' comes first; the new table takes its columns from the matched rows' table.
                    newCacheItem.MasterData = rows.CopyToDataTable()
                Else
                    ' Clone copies the columns and constraints but no rows, so when nothing
                    ' matches, callers still get a table with the expected schema.
                    newCacheItem.MasterData = Me.MasterData.Clone()
                End If
            Else
                ' Copy duplicates the schema and every row, so later changes to the new item's
                ' table do not reach this item's table.
                newCacheItem.MasterData = Me.MasterData.Copy()
            End If
            ' Only the new item carries the narrowed rows; this item keeps its filters and full
            ' MasterData for further calls.
            Return newCacheItem
        End Function
#End Region
    End Class

End Namespace
