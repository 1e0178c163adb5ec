' Holds seven flags about the list screen's grid and filter conditions. The flags record an
' invalid grid, an empty grid, a missing location or stock location name filter, and three
' workflow type filter cases that each lack a related filter value. Values are fixed when the
' structure is built.
Namespace SalesOrderLine_MoreWorkReq.List
    Public Structure State
        Public ReadOnly Property HasInvalidGrid As Boolean
        Public ReadOnly Property HasNoGridData As Boolean
        Public ReadOnly Property HasNoInStockStockLocationNameFilter As Boolean
        Public ReadOnly Property HasNoLocationIDFilter As Boolean
        Public ReadOnly Property WorkflowTypeFilter_IsConsignmentAssetAndNoServiceContract As Boolean
        Public ReadOnly Property WorkflowTypeFilter_IsForeignAssetAndNoConsignmentClient As Boolean
        Public ReadOnly Property WorkflowTypeFilter_IsRepatAssetAndNoOwnerClient As Boolean

        ''' <summary>
        ''' Read-only auto-properties can be assigned only here, so every flag is set once, in
        ''' parameter order. A default State, made without this constructor, has every flag False.
        ''' </summary>
        Public Sub New(ByVal HasInvalidGrid As Boolean, ByVal HasNoGridData As Boolean, ByVal HasNoInStockStockLocationNameFilter As Boolean, ByVal HasNoLocationIDFilter As Boolean, ByVal WorkflowTypeFilter_IsConsignmentAssetAndNoServiceContract As Boolean, ByVal WorkflowTypeFilter_IsForeignAssetAndNoConsignmentClient As Boolean, ByVal WorkflowTypeFilter_IsRepatAssetAndNoOwnerClient As Boolean)
            Me.HasInvalidGrid = HasInvalidGrid
            Me.HasNoGridData = HasNoGridData
            Me.HasNoInStockStockLocationNameFilter = HasNoInStockStockLocationNameFilter
            Me.HasNoLocationIDFilter = HasNoLocationIDFilter
            Me.WorkflowTypeFilter_IsConsignmentAssetAndNoServiceContract = WorkflowTypeFilter_IsConsignmentAssetAndNoServiceContract
            Me.WorkflowTypeFilter_IsForeignAssetAndNoConsignmentClient = WorkflowTypeFilter_IsForeignAssetAndNoConsignmentClient
            Me.WorkflowTypeFilter_IsRepatAssetAndNoOwnerClient = WorkflowTypeFilter_IsRepatAssetAndNoOwnerClient
        End Sub
    End Structure
End Namespace
