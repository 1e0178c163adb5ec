' Holds the filter values for a movement report query and offers two ways to use them.
' SQLParameters exposes all nineteen filters as input parameters for a database call. ApplyLinq
' derives a new item from one that is already loaded: it copies every filter, overwrites fourteen
' of them with the caller's values, carries over the inherited cache settings, and filters this
' item's MasterData rows in memory with those fourteen values. Both compiler branches import the
' same SqlClient namespace, so the class builds the same way under either target.
#If NetCore Then
Imports Microsoft.Data.SqlClient
#Else
Imports Microsoft.Data.SqlClient
#End If
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.Movement_ReportList

    Partial Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "props"

        ''' <summary>
        ''' This date, AddedToDate, the two stock location name filters and FromLocationID are only
        ''' sent as SQL parameters. ApplyLinq cannot change them and never filters rows on them, so
        ''' a derived item keeps this item's values.
        ''' </summary>
        Public Property AddedFromDate As System.Nullable(Of System.DateTime)

        Public Property AddedToDate As System.Nullable(Of System.DateTime)

        Public Property AddedByUID As System.Nullable(Of Integer)

        Public Property AssetModelID As System.Nullable(Of Integer)

        ''' <summary>
        ''' Nothing means no serial filter in ApplyLinq. A set value matches the whole serial,
        ''' ignoring case, and is not a partial match.
        ''' </summary>
        Public Property AssetSerialNo As System.String

        Public Property AssetTypeID As System.Nullable(Of Integer)

        Public Property ChargeableDispatchOrderID As System.Nullable(Of Integer)

        Public Property ConsignmentClientID As System.Nullable(Of Integer)

        Public Property DispatchOrderID As System.Nullable(Of Integer)

        ''' <summary>
        ''' Goes only into SQLParameters and the copy in ApplyLinq. No in-memory filter reads it.
        ''' </summary>
        Public Property FilterFromStockLocationName As System.String

        Public Property FilterToStockLocationName As System.String

        Public Property FromLocationID As System.Nullable(Of Integer)

        Public Property ManufacturerID As System.Nullable(Of Integer)

        Public Property MovementTypeID As System.Nullable(Of Integer)

        Public Property OwnerClientID As System.Nullable(Of Integer)

        Public Property ReturnReasonID As System.Nullable(Of Integer)

        Public Property ModelGroupID As System.Nullable(Of Integer)

        Public Property WorkflowTypeID As System.Nullable(Of Integer)

        Public Property ServiceContractID As System.Nullable(Of Integer)

#End Region

#Region "SQL load objects"

        ''' <summary>
        ''' Builds a new list on every read, with the nineteen filters in property order. Each
        ''' parameter name matches its property name. Nullable values are boxed with CObj and
        ''' strings are passed as they are. The two dates are typed SqlDbType.Date rather than a
        ''' date-time type.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("AddedFromDate", SqlDbType.Date, ParameterDirection.Input, CObj(Me.AddedFromDate)),
                    ParameterHelper.CreateParameter("AddedToDate", SqlDbType.Date, ParameterDirection.Input, CObj(Me.AddedToDate)),
                    ParameterHelper.CreateParameter("AddedByUID", SqlDbType.Int, ParameterDirection.Input, CObj(Me.AddedByUID)),
                    ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, CObj(Me.AssetModelID)),
                    ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, Me.AssetSerialNo),
                    ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, CObj(Me.AssetTypeID)),
                    ParameterHelper.CreateParameter("ChargeableDispatchOrderID", SqlDbType.Int, ParameterDirection.Input, CObj(Me.ChargeableDispatchOrderID)),
                    ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, CObj(Me.ConsignmentClientID)),
                    ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, CObj(Me.DispatchOrderID)),
                    ParameterHelper.CreateParameter("FilterFromStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, Me.FilterFromStockLocationName),
                    ParameterHelper.CreateParameter("FilterToStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, Me.FilterToStockLocationName),
                    ParameterHelper.CreateParameter("FromLocationID", SqlDbType.Int, ParameterDirection.Input, CObj(Me.FromLocationID)),
                    ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, CObj(Me.ManufacturerID)),
                    ParameterHelper.CreateParameter("MovementTypeID", SqlDbType.Int, ParameterDirection.Input, CObj(Me.MovementTypeID)),
                    ParameterHelper.CreateParameter("OwnerClientID", SqlDbType.Int, ParameterDirection.Input, CObj(Me.OwnerClientID)),
                    ParameterHelper.CreateParameter("ReturnReasonID", SqlDbType.Int, ParameterDirection.Input, CObj(Me.ReturnReasonID)),
                    ParameterHelper.CreateParameter("ModelGroupID", SqlDbType.Int, ParameterDirection.Input, CObj(Me.ModelGroupID)),
                    ParameterHelper.CreateParameter("WorkflowTypeID", SqlDbType.Int, ParameterDirection.Input, CObj(Me.WorkflowTypeID)),
                    ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, CObj(Me.ServiceContractID))
                    }
            End Get
        End Property

#End Region

#Region "Linq load objects"

        ''' <summary>
        ''' Returns a new list holding the same parameters as SQLParameters. Adding to it does not
        ''' change this item.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim newParams As New List(Of SqlParameter)
                newParams.AddRange(Me.SQLParameters)
                Return newParams
            End Get
        End Property

#End Region

#Region "New"

        ''' <summary>
        ''' Leaves every filter Nothing, which suits object-initializer use.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' The arguments come in the same order as the properties and SQLParameters. ApplyLinq
        ''' calls this constructor by position, so reordering the arguments would silently swap
        ''' filters in derived items.
        ''' </summary>
        Public Sub New(AddedFromDate As System.Nullable(Of System.DateTime), AddedToDate As System.Nullable(Of System.DateTime), AddedByUID As System.Nullable(Of Integer), AssetModelID As System.Nullable(Of Integer), AssetSerialNo As System.String, AssetTypeID As System.Nullable(Of Integer), ChargeableDispatchOrderID As System.Nullable(Of Integer), ConsignmentClientID As System.Nullable(Of Integer), DispatchOrderID As System.Nullable(Of Integer), FilterFromStockLocationName As System.String, FilterToStockLocationName As System.String, FromLocationID As System.Nullable(Of Integer), ManufacturerID As System.Nullable(Of Integer), MovementTypeID As System.Nullable(Of Integer), OwnerClientID As System.Nullable(Of Integer), ReturnReasonID As System.Nullable(Of Integer), ModelGroupID As System.Nullable(Of Integer), WorkflowTypeID As System.Nullable(Of Integer), ServiceContractID As System.Nullable(Of Integer))
            Me.AddedFromDate = AddedFromDate
            Me.AddedToDate = AddedToDate
            Me.AddedByUID = AddedByUID
            Me.AssetModelID = AssetModelID
            Me.AssetSerialNo = AssetSerialNo
            Me.AssetTypeID = AssetTypeID
            Me.ChargeableDispatchOrderID = ChargeableDispatchOrderID
            Me.ConsignmentClientID = ConsignmentClientID
            Me.DispatchOrderID = DispatchOrderID
            Me.FilterFromStockLocationName = FilterFromStockLocationName
            Me.FilterToStockLocationName = FilterToStockLocationName
            Me.FromLocationID = FromLocationID
            Me.ManufacturerID = ManufacturerID
            Me.MovementTypeID = MovementTypeID
            Me.OwnerClientID = OwnerClientID
            Me.ReturnReasonID = ReturnReasonID
            Me.ModelGroupID = ModelGroupID
            Me.WorkflowTypeID = WorkflowTypeID
            Me.ServiceContractID = ServiceContractID
        End Sub

#End Region

#Region "apply linq"

        ''' <summary>
        ''' Returns a new item. This item's filters and rows are read but never changed. Every one
        ''' of the fourteen arguments is assigned even when it is Nothing, so passing Nothing clears
        ''' that filter on the new item and skips it in the row filter. For example, if this item
        ''' has OwnerClientID 5 and the call passes Nothing, the result has no owner filter and
        ''' keeps rows of every owner present in MasterData.
        ''' </summary>
        Public Function ApplyLinq(AddedByUID As System.Nullable(Of Integer), AssetModelID As System.Nullable(Of Integer), AssetSerialNo As System.String, AssetTypeID As System.Nullable(Of Integer), ChargeableDispatchOrderID As System.Nullable(Of Integer), ConsignmentClientID As System.Nullable(Of Integer), DispatchOrderID As System.Nullable(Of Integer), ManufacturerID As System.Nullable(Of Integer), MovementTypeID As System.Nullable(Of Integer), OwnerClientID As System.Nullable(Of Integer), ReturnReasonID As System.Nullable(Of Integer), ModelGroupID As System.Nullable(Of Integer), WorkflowTypeID As System.Nullable(Of Integer), ServiceContractID As System.Nullable(Of Integer)) As CacheItem

            ' Copies all nineteen filters first, so the five that are not in this method's
            ' signature carry over from this item.
            Dim newCacheItem As New Movement_ReportList.CacheItem(Me.AddedFromDate, Me.AddedToDate, Me.AddedByUID, Me.AssetModelID, Me.AssetSerialNo, Me.AssetTypeID, Me.ChargeableDispatchOrderID, Me.ConsignmentClientID, Me.DispatchOrderID, Me.FilterFromStockLocationName, Me.FilterToStockLocationName, Me.FromLocationID, Me.ManufacturerID, Me.MovementTypeID, Me.OwnerClientID, Me.ReturnReasonID, Me.ModelGroupID, Me.WorkflowTypeID, Me.ServiceContractID)

            ' apply filters
            newCacheItem.AddedByUID = AddedByUID
            ' These assignments overwrite the copied values unconditionally. The row filter below
            ' reads the new item's values, not this item's.
            newCacheItem.AssetModelID = AssetModelID
            newCacheItem.AssetSerialNo = AssetSerialNo
            newCacheItem.AssetTypeID = AssetTypeID
            newCacheItem.ChargeableDispatchOrderID = ChargeableDispatchOrderID
            newCacheItem.ConsignmentClientID = ConsignmentClientID
            newCacheItem.DispatchOrderID = DispatchOrderID
            newCacheItem.ManufacturerID = ManufacturerID
            newCacheItem.MovementTypeID = MovementTypeID
            newCacheItem.OwnerClientID = OwnerClientID
            newCacheItem.ReturnReasonID = ReturnReasonID
            newCacheItem.ModelGroupID = ModelGroupID
            newCacheItem.WorkflowTypeID = WorkflowTypeID
            newCacheItem.ServiceContractID = ServiceContractID

            ' load all other db settings
            newCacheItem.CacheItemID = CacheItemID
            ' The expiry time is copied, not recomputed from CacheExpiryMins, so the derived item
            ' expires at the same moment as this one.
            newCacheItem.CacheExpiryMins = CacheExpiryMins
            newCacheItem.ExpiryDateTime = ExpiryDateTime
            newCacheItem.ProcName = ProcName
            newCacheItem.RootName = RootName
            newCacheItem.RootDisplayName = RootDisplayName
            newCacheItem.IsMaxRows = IsMaxRows

            ' filter the CachedDS
            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
                ' Declared outside the Try so the result stays visible after the block.
                Dim filterDR As IEnumerable(Of DataRow)
                ' Each clause in the query passes every row when its filter has no value. When the
                ' filter has a value, the clause compares it with the row's nullable column. In
                ' Visual Basic, comparing nullables with = gives Nothing if either side is
                ' Nothing, and the Where clause drops such rows. For example, with OwnerClientID
                ' 7, a row with owner 7 is kept, a row with owner 3 is dropped, and a row with a
                ' null owner is also dropped. For the serial, the column value is joined with ""
                ' so a null serial becomes an empty string before ToUpper instead of failing. Both
                ' sides are upper-cased, so a filter of "ab12" matches a stored "AB12". ToList
                ' forces the query to run here, so errors from row access are raised inside the
                ' Try.
                Try
                    ' apply non null values to filtered rows
                    filterDR = (From row In MasterData Where ((Not newCacheItem.AddedByUID.HasValue) OrElse (newCacheItem.AddedByUID.HasValue AndAlso row.Field(Of Integer?)(GALROREN.Common.DAL.Silos.Movement_ReportList.Fields.ADDEDBYUID) = newCacheItem.AddedByUID)) AndAlso ((Not newCacheItem.AssetModelID.HasValue) OrElse (newCacheItem.AssetModelID.HasValue AndAlso row.Field(Of Integer?)(GALROREN.Common.DAL.Silos.Movement_ReportList.Fields.ASSETMODELID) = newCacheItem.AssetModelID)) AndAlso ((newCacheItem.AssetSerialNo Is Nothing) OrElse (newCacheItem.AssetSerialNo IsNot Nothing AndAlso (row.Field(Of String)(GALROREN.Common.DAL.Silos.Movement_ReportList.Fields.ASSETSERIALNO) & "").ToUpper = newCacheItem.AssetSerialNo.ToUpper)) AndAlso ((Not newCacheItem.AssetTypeID.HasValue) OrElse (newCacheItem.AssetTypeID.HasValue AndAlso row.Field(Of Integer?)(GALROREN.Common.DAL.Silos.Movement_ReportList.Fields.ASSETTYPEID) = newCacheItem.AssetTypeID)) AndAlso ((Not newCacheItem.ChargeableDispatchOrderID.HasValue) OrElse (newCacheItem.ChargeableDispatchOrderID.HasValue AndAlso row.Field(Of Integer?)(GALROREN.Common.DAL.Silos.Movement_ReportList.Fields.CHARGEABLEDISPATCHORDERID) = newCacheItem.ChargeableDispatchOrderID)) AndAlso ((Not newCacheItem.ConsignmentClientID.HasValue) OrElse (newCacheItem.ConsignmentClientID.HasValue AndAlso row.Field(Of Integer?)(GALROREN.Common.DAL.Silos.Movement_ReportList.Fields.CONSIGNMENTCLIENTID) = newCacheItem.ConsignmentClientID)) AndAlso ((Not newCacheItem.DispatchOrderID.HasValue) OrElse (newCacheItem.DispatchOrderID.HasValue AndAlso row.Field(Of Integer?)(GALROREN.Common.DAL.Silos.Movement_ReportList.Fields.DISPATCHORDERID) = newCacheItem.DispatchOrderID)) AndAlso ((Not newCacheItem.ManufacturerID.HasValue) OrElse (newCacheItem.ManufacturerID.HasValue AndAlso row.Field(Of Integer?)(GALROREN.Common.DAL.Silos.Movement_ReportList.Fields.MANUFACTURERID) = newCacheItem.ManufacturerID)) AndAlso ((Not newCacheItem.MovementTypeID.HasValue) OrElse (newCacheItem.MovementTypeID.HasValue AndAlso row.Field(Of Integer?)(GALROREN.Common.DAL.Silos.Movement_ReportList.Fields.MOVEMENTTYPEID) = newCacheItem.MovementTypeID)) AndAlso ((Not newCacheItem.OwnerClientID.HasValue) OrElse (newCacheItem.OwnerClientID.HasValue AndAlso row.Field(Of Integer?)(GALROREN.Common.DAL.Silos.Movement_ReportList.Fields.OWNERCLIENTID) = newCacheItem.OwnerClientID)) AndAlso ((Not newCacheItem.ReturnReasonID.HasValue) OrElse (newCacheItem.ReturnReasonID.HasValue AndAlso row.Field(Of Integer?)(GALROREN.Common.DAL.Silos.Movement_ReportList.Fields.RETURNREASONID) = newCacheItem.ReturnReasonID)) AndAlso ((Not newCacheItem.ModelGroupID.HasValue) OrElse (newCacheItem.ModelGroupID.HasValue AndAlso row.Field(Of Integer?)(GALROREN.Common.DAL.Silos.Movement_ReportList.Fields.MODELGROUPID) = newCacheItem.ModelGroupID)) AndAlso ((Not newCacheItem.WorkflowTypeID.HasValue) OrElse (newCacheItem.WorkflowTypeID.HasValue AndAlso row.Field(Of Integer?)(GALROREN.Common.DAL.Silos.Movement_ReportList.Fields.WORKFLOWTYPEID) = newCacheItem.WorkflowTypeID)) AndAlso ((Not newCacheItem.ServiceContractID.HasValue) OrElse (newCacheItem.ServiceContractID.HasValue AndAlso row.Field(Of Integer?)(GALROREN.Common.DAL.Silos.Movement_ReportList.Fields.SERVICECONTRACTID) = newCacheItem.ServiceContractID))
                                   Select row).ToList()
                Catch ex As Exception
                    ' Wraps any failure from the query, such as a missing column or a column whose
                    ' type cannot be read as Integer? or String. The original exception is kept as
                    ' the inner exception.
                    Throw New Exception("Linq filtering exception for Movement_ReportList", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so an empty result falls back to
                ' Clone, which keeps the column schema with no rows. Count and CopyToDataTable
                ' read the list, so the filter is evaluated once, inside the Try.
                If filterDR IsNot Nothing AndAlso filterDR.Count > 0 Then newCacheItem.MasterData = filterDR.CopyToDataTable Else newCacheItem.MasterData = MasterData.Clone
            Else
                ' DataTable.Copy duplicates both the schema and the rows. The new item therefore
                ' gets its own table and does not share this item's table, so later changes to one
                ' do not affect the other.
                newCacheItem.MasterData = MasterData.Copy
            End If
            ' The result has its own MasterData in all three cases: the filtered copy, the empty
            ' clone, or the full copy.
            Return newCacheItem

        End Function

#End Region

    End Class

End Namespace
