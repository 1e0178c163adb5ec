' Describes one cached movement-list query: nineteen optional filter values that become
' stored-procedure input parameters, plus ApplyLinq, which derives a narrower result from rows
' this item already holds in memory. ApplyLinq builds a new item that keeps this item's date
' range, from-location and stock-location-name filters and takes fourteen caller-supplied ID and
' serial filters. It then copies the cache bookkeeping values and filters MasterData row by row. A
' filter left as Nothing matches every row. The new item gets its own DataTable, whether filtered
' rows, an empty copy of the schema or a full copy, and this item's MasterData is not modified.
Imports Microsoft.Data.SqlClient
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Common

Namespace Silos.Movement_List
    ''' <summary>
    ''' Extends the framework cache item, which supplies MasterData and the bookkeeping members
    ''' (CacheItemID, expiry, ProcName, root names, IsMaxRows) that ApplyLinq copies.
    ''' </summary>
    Public Class CacheItem
        Inherits GALROREN.Common.DAL.Framework.CacheItem

#Region "Declarations"
        ''' <summary>
        ''' Date bounds for the query, sent as SqlDbType.Date parameters; Nothing leaves a bound
        ''' unset. ApplyLinq carries them over but never tests rows against them.
        ''' </summary>
        Public Property AddedFromDate As Date?
        Public Property AddedToDate As Date?
        Public Property AssetModelID As Integer?
        ''' <summary>
        ''' ApplyLinq matches this against the whole column value without regard to case, not as a
        ''' substring.
        ''' </summary>
        Public Property AssetSerialNo As String
        Public Property AssetTypeID As Integer?
        Public Property ConsignmentClientID As Integer?
        Public Property ManufacturerID As Integer?
        Public Property MovementTypeID As Integer?
        ''' <summary>
        ''' FromLocationID and the two stock location name filters below travel into derived items
        ''' and SQLParameters but are not applied by the ApplyLinq row filter.
        ''' </summary>
        Public Property FromLocationID As Integer?
        Public Property ChargeableDispatchOrderID As Integer?
        Public Property DispatchOrderID As Integer?
        Public Property AddedByUID As Integer?
        Public Property FilterFromStockLocationName As String
        Public Property FilterToStockLocationName As String
        Public Property CompositeOwnerClientID As Integer?
        Public Property ReturnReasonID As Integer?
        Public Property ModelGroupID As Integer?
        Public Property WorkflowTypeID As Integer?
        Public Property ServiceContractID As Integer?
#End Region

        ''' <summary>
        ''' Builds a new list on every read, one Input parameter per filter property in declaration
        ''' order. A Nothing property value is handed to ParameterHelper.CreateParameter as is, and
        ''' that helper decides how it is sent.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Return New List(Of SqlParameter) From
                {
                    ParameterHelper.CreateParameter("AddedFromDate", SqlDbType.Date, ParameterDirection.Input, AddedFromDate),
                    ParameterHelper.CreateParameter("AddedToDate", SqlDbType.Date, ParameterDirection.Input, AddedToDate),
                    ParameterHelper.CreateParameter("AssetModelID", SqlDbType.Int, ParameterDirection.Input, AssetModelID),
                    ParameterHelper.CreateParameter("AssetSerialNo", SqlDbType.VarChar, ParameterDirection.Input, AssetSerialNo),
                    ParameterHelper.CreateParameter("AssetTypeID", SqlDbType.Int, ParameterDirection.Input, AssetTypeID),
                    ParameterHelper.CreateParameter("ConsignmentClientID", SqlDbType.Int, ParameterDirection.Input, ConsignmentClientID),
                    ParameterHelper.CreateParameter("ManufacturerID", SqlDbType.Int, ParameterDirection.Input, ManufacturerID),
                    ParameterHelper.CreateParameter("MovementTypeID", SqlDbType.Int, ParameterDirection.Input, MovementTypeID),
                    ParameterHelper.CreateParameter("FromLocationID", SqlDbType.Int, ParameterDirection.Input, FromLocationID),
                    ParameterHelper.CreateParameter("ChargeableDispatchOrderID", SqlDbType.Int, ParameterDirection.Input, ChargeableDispatchOrderID),
                    ParameterHelper.CreateParameter("DispatchOrderID", SqlDbType.Int, ParameterDirection.Input, DispatchOrderID),
                    ParameterHelper.CreateParameter("AddedByUID", SqlDbType.Int, ParameterDirection.Input, AddedByUID),
                    ParameterHelper.CreateParameter("FilterFromStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, FilterFromStockLocationName),
                    ParameterHelper.CreateParameter("FilterToStockLocationName", SqlDbType.VarChar, ParameterDirection.Input, FilterToStockLocationName),
                    ParameterHelper.CreateParameter("CompositeOwnerClientID", SqlDbType.Int, ParameterDirection.Input, CompositeOwnerClientID),
                    ParameterHelper.CreateParameter("ReturnReasonID", SqlDbType.Int, ParameterDirection.Input, ReturnReasonID),
                    ParameterHelper.CreateParameter("ModelGroupID", SqlDbType.Int, ParameterDirection.Input, ModelGroupID),
                    ParameterHelper.CreateParameter("WorkflowTypeID", SqlDbType.Int, ParameterDirection.Input, WorkflowTypeID),
                    ParameterHelper.CreateParameter("ServiceContractID", SqlDbType.Int, ParameterDirection.Input, ServiceContractID)
                }
            End Get
        End Property

        ''' <summary>
        ''' Returns a separate list filled from a fresh SQLParameters call, so callers can add to or
        ''' remove from it without affecting anyone else's list.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim prms As New List(Of SqlParameter)
                prms.AddRange(SQLParameters)

                Return prms
            End Get
        End Property

        Public Sub New()
            ' for serialisation
        End Sub

        ''' <summary>
        ''' Sets every filter property. The inherited cache members are left for the caller to fill,
        ''' as ApplyLinq does after calling this.
        ''' </summary>
        Public Sub New(
  ByVal AddedFromDate As Date?,
  ByVal AddedToDate As Date?,
  ByVal AssetModelID As Integer?,
  ByVal AssetSerialNo As String,
  ByVal AssetTypeID As Integer?,
  ByVal ConsignmentClientID As Integer?,
  ByVal ManufacturerID As Integer?,
  ByVal MovementTypeID As Integer?,
  ByVal FromLocationID As Integer?,
  ByVal ChargeableDispatchOrderID As Integer?,
  ByVal DispatchOrderID As Integer?,
  ByVal AddedByUID As Integer?,
  ByVal FilterFromStockLocationName As String,
  ByVal FilterToStockLocationName As String,
  ByVal CompositeOwnerClientID As Integer?,
  ByVal ReturnReasonID As Integer?,
  ByVal ModelGroupID As Integer?,
  ByVal WorkflowTypeID As Integer?,
  ByVal ServiceContractID As Integer?
)
            Me.AddedFromDate = AddedFromDate
            Me.AddedToDate = AddedToDate
            Me.AssetModelID = AssetModelID
            Me.AssetSerialNo = AssetSerialNo
            Me.AssetTypeID = AssetTypeID
            Me.ConsignmentClientID = ConsignmentClientID
            Me.ManufacturerID = ManufacturerID
            Me.MovementTypeID = MovementTypeID
            Me.FromLocationID = FromLocationID
            Me.ChargeableDispatchOrderID = ChargeableDispatchOrderID
            Me.DispatchOrderID = DispatchOrderID
            Me.AddedByUID = AddedByUID
            Me.FilterFromStockLocationName = FilterFromStockLocationName
            Me.FilterToStockLocationName = FilterToStockLocationName
            Me.CompositeOwnerClientID = CompositeOwnerClientID
            Me.ReturnReasonID = ReturnReasonID
            Me.ModelGroupID = ModelGroupID
            Me.WorkflowTypeID = WorkflowTypeID
            Me.ServiceContractID = ServiceContractID
        End Sub

        ''' <summary>
        ''' The parameters shadow the same-named properties, so inside this method a bare
        ''' AssetModelID means the argument and Me.AssetModelID means the property. The five filters
        ''' with no parameter (the two dates, FromLocationID and the two stock location names)
        ''' resolve to this item's properties.
        ''' </summary>
        Public Function ApplyLinq(
  ByVal AssetModelID As Integer?,
  ByVal AssetSerialNo As String,
  ByVal AssetTypeID As Integer?,
  ByVal ConsignmentClientID As Integer?,
  ByVal ManufacturerID As Integer?,
  ByVal MovementTypeID As Integer?,
  ByVal ChargeableDispatchOrderID As Integer?,
  ByVal DispatchOrderID As Integer?,
  ByVal AddedByUID As Integer?,
  ByVal CompositeOwnerClientID As Integer?,
  ByVal ReturnReasonID As Integer?,
  ByVal ModelGroupID As Integer?,
  ByVal WorkflowTypeID As Integer?,
  ByVal ServiceContractID As Integer?
) As CacheItem

            ' The constructor first receives this item's values for all nineteen filters. The
            ' lines below then overwrite fourteen of them with the arguments, so only the five
            ' unshadowed ones survive from Me.
            Dim item As CacheItem = New CacheItem(
  AddedFromDate,
  AddedToDate,
  Me.AssetModelID,
  Me.AssetSerialNo,
  Me.AssetTypeID,
  Me.ConsignmentClientID,
  Me.ManufacturerID,
  Me.MovementTypeID,
  FromLocationID,
  Me.ChargeableDispatchOrderID,
  Me.DispatchOrderID,
  Me.AddedByUID,
  FilterFromStockLocationName,
  FilterToStockLocationName,
  Me.CompositeOwnerClientID,
  Me.ReturnReasonID,
  Me.ModelGroupID,
  Me.WorkflowTypeID,
  Me.ServiceContractID
)
            ' A Nothing argument clears that filter rather than keeping this item's value. For
            ' example, passing Nothing for AssetTypeID when Me.AssetTypeID is 5 gives a result not
            ' filtered by asset type.
            item.AssetModelID = AssetModelID
            item.AssetSerialNo = AssetSerialNo
            item.AssetTypeID = AssetTypeID
            item.ConsignmentClientID = ConsignmentClientID
            item.ManufacturerID = ManufacturerID
            item.MovementTypeID = MovementTypeID
            item.ChargeableDispatchOrderID = ChargeableDispatchOrderID
            item.DispatchOrderID = DispatchOrderID
            item.AddedByUID = AddedByUID
            item.CompositeOwnerClientID = CompositeOwnerClientID
            item.ReturnReasonID = ReturnReasonID
            item.ModelGroupID = ModelGroupID
            item.WorkflowTypeID = WorkflowTypeID
            item.ServiceContractID = ServiceContractID

            ' Identity, expiry, procedure and root names and IsMaxRows are copied unchanged, so
            ' the derived item reports the same source query and expiry as this one.
            item.CacheItemID = Me.CacheItemID
            item.CacheExpiryMins = Me.CacheExpiryMins
            item.ExpiryDateTime = Me.ExpiryDateTime
            item.ProcName = Me.ProcName
            item.RootName = Me.RootName
            item.RootDisplayName = Me.RootDisplayName
            item.IsMaxRows = Me.IsMaxRows

            ' Filter the Datatable according to the filtering criteria provided
            If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
                Dim filteredRows As IEnumerable(Of DataRow)
                Try
                    ' Each condition passes when its filter is Nothing. Otherwise Integer?
                    ' equality yields Nothing when the row column is null, and Where treats that
                    ' as False, so those rows drop out: with AssetTypeID 5, rows holding 5, 7 and
                    ' null keep only the first. Serial numbers compare upper-cased, with a null
                    ' column counted as an empty string, so filter ab12 matches AB12. ToList runs
                    ' the query inside the Try, so cast or missing-column errors from Field
                    ' surface here instead of later.
                    filteredRows = (From row In Me.MasterData
                                   Where (item.AssetModelID Is Nothing OrElse row.Field(Of Integer?)(Fields.ASSETMODELID) = item.AssetModelID) AndAlso
                                  (item.AssetSerialNo Is Nothing OrElse If(row.Field(Of String)(Fields.ASSETSERIALNO), "").ToUpper() = item.AssetSerialNo.ToUpper()) AndAlso
                                  (item.AssetTypeID Is Nothing OrElse row.Field(Of Integer?)(Fields.ASSETTYPEID) = item.AssetTypeID) AndAlso
                                  (item.ConsignmentClientID Is Nothing OrElse row.Field(Of Integer?)(Fields.CONSIGNMENTCLIENTID) = item.ConsignmentClientID) AndAlso
                                  (item.ManufacturerID Is Nothing OrElse row.Field(Of Integer?)(Fields.MANUFACTURERID) = item.ManufacturerID) AndAlso
                                  (item.MovementTypeID Is Nothing OrElse row.Field(Of Integer?)(Fields.MOVEMENTTYPEID) = item.MovementTypeID) AndAlso
                                  (item.ChargeableDispatchOrderID Is Nothing OrElse row.Field(Of Integer?)(Fields.CHARGEABLEDISPATCHORDERID) = item.ChargeableDispatchOrderID) AndAlso
                                  (item.DispatchOrderID Is Nothing OrElse row.Field(Of Integer?)(Fields.DISPATCHORDERID) = item.DispatchOrderID) AndAlso
                                  (item.AddedByUID Is Nothing OrElse row.Field(Of Integer?)(Fields.ADDEDBYUID) = item.AddedByUID) AndAlso
                                  (item.CompositeOwnerClientID Is Nothing OrElse row.Field(Of Integer?)(Fields.COMPOSITEOWNERCLIENTID) = item.CompositeOwnerClientID) AndAlso
                                  (item.ReturnReasonID Is Nothing OrElse row.Field(Of Integer?)(Fields.RETURNREASONID) = item.ReturnReasonID) AndAlso
                                  (item.ModelGroupID Is Nothing OrElse row.Field(Of Integer?)(Fields.MODELGROUPID) = item.ModelGroupID) AndAlso
                                  (item.WorkflowTypeID Is Nothing OrElse row.Field(Of Integer?)(Fields.WORKFLOWTYPEID) = item.WorkflowTypeID) AndAlso
                                  (item.ServiceContractID Is Nothing OrElse row.Field(Of Integer?)(Fields.SERVICECONTRACTID) = item.ServiceContractID)
                                   Select row).ToList()
                Catch ex As Exception
                    ' Adds the list name to the message and keeps the original error as
                    ' InnerException.
                    Throw New Exception("Linq filtering exception for Movement_List", ex)
                End Try
                ' CopyToDataTable throws on an empty sequence, so a filter that matches no rows
                ' takes the Clone branch instead.
                If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
                    item.MasterData = filteredRows.CopyToDataTable
                Else
                    ' Clone copies columns and constraints without rows, so callers still get the
                    ' expected schema when nothing matched.
                    item.MasterData = Me.MasterData.Clone
                End If
            Else
                ' Copy duplicates both schema and rows, so the new item does not share a table
                ' with this one.
                item.MasterData = Me.MasterData.Copy
            End If

            ' The caller gets the new item; this item's filters and MasterData are left as they
            ' were.
            Return item
        End Function

    End Class
End Namespace
