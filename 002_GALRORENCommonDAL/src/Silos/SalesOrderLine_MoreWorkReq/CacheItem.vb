Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_MoreWorkReq

    ''' <summary>
    ''' Cache entry for one filter set of the sales order lines needing more work. CheckedInDate and the two status filters are applied by the procedure only; the others are also narrowed in memory by ApplyLinq.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region " Declarations "

        ''' <summary>
        ''' Each property is both a procedure parameter and, except for CheckedInDate and the two
        ''' Filter properties, an in-memory filter in ApplyLinq.
        ''' </summary>
        Public Property AssetModelID As Integer?
        Public Property AssetSerialNo As String
        Public Property AssetTypeID As Integer?
        ''' <summary>
        ''' Sent as SqlDbType.Date, so only the date part of the value goes to the procedure.
        ''' </summary>
        Public Property CheckedInDate As Date?
        Public Property CompositeOwnerClientID As Integer?
        Public Property ConsignmentClientID As Integer?
        ''' <summary>
        ''' ApplyLinq copies this value and FilterAssetStatusID from the source item, and its
        ''' arguments cannot change them.
        ''' </summary>
        Public Property FilterAssetMatchTypeID As Integer?
        Public Property FilterAssetStatusID As Integer?
        Public Property InStockHandlingUnitStockLocationName As String
        Public Property InStockStockLocationName As String
        Public Property InStockStockLocationNo As Integer?
        Public Property InStockStockLocationStockLocationID As Integer?
        Public Property LocationID As Integer?
        Public Property ManufacturerID As Integer?
        Public Property ReturnReasonID As Integer?
        Public Property ModelGroupID As Integer?
        Public Property WorkflowTypeID As Integer?
        Public Property ServiceContractID As Integer?

#End Region

#Region " Properties "

        ''' <summary>
        ''' Built new on each read, in the procedure's order. Its 18 entries mean LinqParameters
        ''' always has a count of 18.
        ''' </summary>
        Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From {
                    ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, Me.AssetModelID),
                    ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, Me.AssetSerialNo),
                    ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, Me.AssetTypeID),
                    ParameterHelper.CreateParameter("CheckedInDate", SqlDbType.Date, ParameterDirection.Input, Me.CheckedInDate),
                    ParameterHelper.CreateParameter("CompositeOwnerClientID", SqlDbType.Int, ParameterDirection.Input, Me.CompositeOwnerClientID),
                    ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, Me.ConsignmentClientID),
                    ParameterHelper.CreateParameter("FilterAssetMatchTypeID", SqlDbType.Int, ParameterDirection.Input, Me.FilterAssetMatchTypeID),
                    ParameterHelper.CreateParameter("FilterAssetStatusID", SqlDbType.Int, ParameterDirection.Input, Me.FilterAssetStatusID),
                    ParameterHelper.CreateParameter("InStockHandlingUnitStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, Me.InStockHandlingUnitStockLocationName),
                    ParameterHelper.CreateParameter("InStockStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, Me.InStockStockLocationName),
                    ParameterHelper.CreateParameter("InStockStockLocationNo", SqlDbType.Int, ParameterDirection.Input, Me.InStockStockLocationNo),
                    ParameterHelper.CreateParameter("InStockStockLocationStockLocationID", SqlDbType.Int, ParameterDirection.Input, Me.InStockStockLocationStockLocationID),
                    ParameterHelper.CreateParameter("LocationID", SqlDbType.Int, ParameterDirection.Input, Me.LocationID),
                    ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, Me.ManufacturerID),
                    ParameterHelper.CreateParameter("ReturnReasonID", SqlDbType.Int, ParameterDirection.Input, Me.ReturnReasonID),
                    ParameterHelper.CreateParameter("ModelGroupID", SqlDbType.Int, ParameterDirection.Input, Me.ModelGroupID),
                    ParameterHelper.CreateParameter("WorkflowTypeID", SqlDbType.Int, ParameterDirection.Input, Me.WorkflowTypeID),
                    ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, Me.ServiceContractID)
                }
            End Get
        End Property

        ''' <summary>
        ''' A separate list holding the same 18 entries as SQLParameters. ApplyLinq checks its count
        ''' before it filters.
        ''' </summary>
        Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
            Get
                Dim Params As New List(Of SqlParameter)
                Params.AddRange(SQLParameters)
                Return Params
            End Get
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' Leaves all 18 filters Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Sets all 18 filters. ApplyLinq also calls this to copy an item's filters.
        ''' </summary>
        Public Sub New(AssetModelID As Integer?, AssetSerialNo As String, AssetTypeID As Integer?, CheckedInDate As Date?, CompositeOwnerClientID As Integer?, ConsignmentClientID As Integer?, FilterAssetMatchTypeID As Integer?, FilterAssetStatusID As Integer?, InStockHandlingUnitStockLocationName As String, InStockStockLocationName As String, InStockStockLocationNo As Integer?, InStockStockLocationStockLocationID As Integer?, LocationID As Integer?, ManufacturerID As Integer?, ReturnReasonID As Integer?, ModelGroupID As Integer?, WorkflowTypeID As Integer?, ServiceContractID As Integer?)
            Me.AssetModelID = AssetModelID
            Me.AssetSerialNo = AssetSerialNo
            Me.AssetTypeID = AssetTypeID
            Me.CheckedInDate = CheckedInDate
            Me.CompositeOwnerClientID = CompositeOwnerClientID
            Me.ConsignmentClientID = ConsignmentClientID
            Me.FilterAssetMatchTypeID = FilterAssetMatchTypeID
            Me.FilterAssetStatusID = FilterAssetStatusID
            Me.InStockHandlingUnitStockLocationName = InStockHandlingUnitStockLocationName
            Me.InStockStockLocationName = InStockStockLocationName
            Me.InStockStockLocationNo = InStockStockLocationNo
            Me.InStockStockLocationStockLocationID = InStockStockLocationStockLocationID
            Me.LocationID = LocationID
            Me.ManufacturerID = ManufacturerID
            Me.ReturnReasonID = ReturnReasonID
            Me.ModelGroupID = ModelGroupID
            Me.WorkflowTypeID = WorkflowTypeID
            Me.ServiceContractID = ServiceContractID
        End Sub

        ''' <summary>
        ''' Returns a new item whose rows are the subset of this item's MasterData that matches the
        ''' given filters; this item and its table are not changed. A Nothing argument means no
        ''' filter for that field. Example: rows with LocationID 1, 2 and 2, filtered with
        ''' LocationID 2 and all else Nothing, give a two-row table.
        ''' </summary>
        Public Function ApplyLinq(AssetModelID As Integer?, AssetSerialNo As String, AssetTypeID As Integer?, CompositeOwnerClientID As Integer?, ConsignmentClientID As Integer?, InStockHandlingUnitStockLocationName As String, InStockStockLocationName As String, InStockStockLocationNo As Integer?, InStockStockLocationStockLocationID As Integer?, LocationID As Integer?, ManufacturerID As Integer?, ReturnReasonID As Integer?, ModelGroupID As Integer?, WorkflowTypeID As Integer?, ServiceContractID As Integer?) As CacheItem
            ' Starts as a copy of this item's filters, so CheckedInDate and the two Filter
            ' properties carry over unchanged.
            Dim CacheItemInstance As New CacheItem(Me.AssetModelID, Me.AssetSerialNo, Me.AssetTypeID, Me.CheckedInDate, Me.CompositeOwnerClientID, Me.ConsignmentClientID, Me.FilterAssetMatchTypeID, Me.FilterAssetStatusID, Me.InStockHandlingUnitStockLocationName, Me.InStockStockLocationName, Me.InStockStockLocationNo, Me.InStockStockLocationStockLocationID, Me.LocationID, Me.ManufacturerID, Me.ReturnReasonID, Me.ModelGroupID, Me.WorkflowTypeID, Me.ServiceContractID)

            ' The in-memory filters are replaced by the arguments. A filter that was set on this
            ' item but passed as Nothing is therefore dropped from the new item.
            CacheItemInstance.AssetModelID = AssetModelID
            CacheItemInstance.AssetSerialNo = AssetSerialNo
            CacheItemInstance.AssetTypeID = AssetTypeID
            CacheItemInstance.CompositeOwnerClientID = CompositeOwnerClientID
            CacheItemInstance.ConsignmentClientID = ConsignmentClientID
            CacheItemInstance.InStockHandlingUnitStockLocationName = InStockHandlingUnitStockLocationName
            CacheItemInstance.InStockStockLocationName = InStockStockLocationName
            CacheItemInstance.InStockStockLocationNo = InStockStockLocationNo
            CacheItemInstance.InStockStockLocationStockLocationID = InStockStockLocationStockLocationID
            CacheItemInstance.LocationID = LocationID
            CacheItemInstance.ManufacturerID = ManufacturerID
            CacheItemInstance.ReturnReasonID = ReturnReasonID
            CacheItemInstance.ModelGroupID = ModelGroupID
            CacheItemInstance.WorkflowTypeID = WorkflowTypeID
            CacheItemInstance.ServiceContractID = ServiceContractID

            ' Cache identity, expiry, procedure names and IsMaxRows come from the source item, so
            ' CacheExists on the new item's ID finds the source entry.
            CacheItemInstance.CacheItemID = Me.CacheItemID
            CacheItemInstance.CacheExpiryMins = Me.CacheExpiryMins
            CacheItemInstance.ExpiryDateTime = Me.ExpiryDateTime
            CacheItemInstance.ProcName = Me.ProcName
            CacheItemInstance.RootName = Me.RootName
            CacheItemInstance.RootDisplayName = Me.RootDisplayName
            CacheItemInstance.IsMaxRows = Me.IsMaxRows

            ' The count is 18 whenever the property is read, so the filter branch is the one
            ' taken.
            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim filteredRows As IEnumerable(Of DataRow)
                Try
                    ' Integer filters compare nullable values: a row whose column is null fails a
                    ' set filter because the comparison gives Nothing. Strings must match exactly,
                    ' ignoring case because both sides are upper-cased, and a null column counts
                    ' as empty text. A null MasterData or a missing column throws here. ToList
                    ' runs the query inside the Try, so such errors are wrapped here rather than
                    ' at the later Count.
                    filteredRows = (From row In Me.MasterData
                                   Where (If(CacheItemInstance.AssetModelID Is Nothing, True, row.Field(Of Integer?)(Fields.ASSETMODELID) = CacheItemInstance.AssetModelID)) _
                                   AndAlso (CacheItemInstance.AssetSerialNo Is Nothing OrElse If(row.Field(Of String)(Fields.ASSETSERIALNO), "").ToUpper = CacheItemInstance.AssetSerialNo.ToUpper) _
                                   AndAlso (If(CacheItemInstance.AssetTypeID Is Nothing, True, row.Field(Of Integer?)(Fields.ASSETTYPEID) = CacheItemInstance.AssetTypeID)) _
                                   AndAlso (If(CacheItemInstance.CompositeOwnerClientID Is Nothing, True, row.Field(Of Integer?)(Fields.COMPOSITEOWNERCLIENTID) = CacheItemInstance.CompositeOwnerClientID)) _
                                   AndAlso (If(CacheItemInstance.ConsignmentClientID Is Nothing, True, row.Field(Of Integer?)(Fields.CONSIGNMENTCLIENTID) = CacheItemInstance.ConsignmentClientID)) _
                                   AndAlso (CacheItemInstance.InStockHandlingUnitStockLocationName Is Nothing OrElse If(row.Field(Of String)(Fields.INSTOCKHANDLINGUNITSTOCKLOCATIONNAME), "").ToUpper = CacheItemInstance.InStockHandlingUnitStockLocationName.ToUpper) _
                                   AndAlso (CacheItemInstance.InStockStockLocationName Is Nothing OrElse If(row.Field(Of String)(Fields.INSTOCKSTOCKLOCATIONNAME), "").ToUpper = CacheItemInstance.InStockStockLocationName.ToUpper) _
                                   AndAlso (If(CacheItemInstance.InStockStockLocationNo Is Nothing, True, row.Field(Of Integer?)(Fields.INSTOCKSTOCKLOCATIONNO) = CacheItemInstance.InStockStockLocationNo)) _
                                   AndAlso (If(CacheItemInstance.InStockStockLocationStockLocationID Is Nothing, True, row.Field(Of Integer?)(Fields.INSTOCKSTOCKLOCATIONSTOCKLOCATIONID) = CacheItemInstance.InStockStockLocationStockLocationID)) _
                                   AndAlso (If(CacheItemInstance.LocationID Is Nothing, True, row.Field(Of Integer?)(Fields.LOCATIONID) = CacheItemInstance.LocationID)) _
                                   AndAlso (If(CacheItemInstance.ManufacturerID Is Nothing, True, row.Field(Of Integer?)(Fields.MANUFACTURERID) = CacheItemInstance.ManufacturerID)) _
                                   AndAlso (If(CacheItemInstance.ReturnReasonID Is Nothing, True, row.Field(Of Integer?)(Fields.RETURNREASONID) = CacheItemInstance.ReturnReasonID)) _
                                   AndAlso (If(CacheItemInstance.ModelGroupID Is Nothing, True, row.Field(Of Integer?)(Fields.MODELGROUPID) = CacheItemInstance.ModelGroupID)) _
                                   AndAlso (If(CacheItemInstance.WorkflowTypeID Is Nothing, True, row.Field(Of Integer?)(Fields.WORKFLOWTYPEID) = CacheItemInstance.WorkflowTypeID)) _
                                   AndAlso (If(CacheItemInstance.ServiceContractID Is Nothing, True, row.Field(Of Integer?)(Fields.SERVICECONTRACTID) = CacheItemInstance.ServiceContractID))
                                   Select row).ToList()
                Catch Ex As Exception
                    ' The original error is kept as the inner exception.
                    Throw New Exception("Linq filtering exception for SalesOrderLine_MoreWorkReq", Ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so it is called only when at least
                ' one row matched.
                If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
                    CacheItemInstance.MasterData = filteredRows.CopyToDataTable
                Else
                    ' Clone copies only the columns, so a filter that matches nothing returns an
                    ' empty table with the full schema.
                    CacheItemInstance.MasterData = Me.MasterData.Clone
                End If
            Else
                ' Copy duplicates both schema and rows, so the new item never shares a table with
                ' the cache.
                CacheItemInstance.MasterData = Me.MasterData.Copy
            End If

            ' The caller owns this new item; it is not added to any cache list.
            Return CacheItemInstance

        End Function

#End Region

    End Class

End Namespace
