' Bundles four read-only flags into one value: whether the grid has no data, and three
' workflow-type filter conditions, each named after a workflow case paired with an empty companion
' filter. Values are fixed at construction.
Namespace Asset_MissingStockLocationID.List
    ''' <summary>
    ''' Structure that holds the screen state
    ''' </summary>
    Public Structure State
        Public ReadOnly Property HasNoGridData() As Boolean
        Public ReadOnly Property WorkflowTypeFilter_IsConsignmentAssetAndNoServiceContract() As Boolean
        Public ReadOnly Property WorkflowTypeFilter_IsForeignAssetAndNoConsignmentClient() As Boolean
        Public ReadOnly Property WorkflowTypeFilter_IsRepatAssetAndNoOwnerClient() As Boolean

        ''' <summary>
        ''' Parameters share the property names. The assignments therefore target the
        ''' underscore-prefixed backing fields of the auto-properties, which have no setters.
        ''' </summary>
        Public Sub New(ByVal HasNoGridData As Boolean, ByVal WorkflowTypeFilter_IsConsignmentAssetAndNoServiceContract As Boolean, ByVal WorkflowTypeFilter_IsForeignAssetAndNoConsignmentClient As Boolean, ByVal WorkflowTypeFilter_IsRepatAssetAndNoOwnerClient As Boolean)
            _HasNoGridData = HasNoGridData
            _WorkflowTypeFilter_IsConsignmentAssetAndNoServiceContract = WorkflowTypeFilter_IsConsignmentAssetAndNoServiceContract
            _WorkflowTypeFilter_IsForeignAssetAndNoConsignmentClient = WorkflowTypeFilter_IsForeignAssetAndNoConsignmentClient
            _WorkflowTypeFilter_IsRepatAssetAndNoOwnerClient = WorkflowTypeFilter_IsRepatAssetAndNoOwnerClient
        End Sub
    End Structure
End Namespace
