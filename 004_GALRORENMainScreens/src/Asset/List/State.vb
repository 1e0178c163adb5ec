' Holds a snapshot of six flags about the Asset list's grid data and filter selections, set once
' through the constructor and read-only afterwards.
Namespace Asset.List
''' <summary>
''' As a Structure, each assignment copies the flags, so a held State does not track later screen
''' changes.
''' </summary>
Public Structure State
  Public ReadOnly Property HasNoGridData As Boolean
  Public ReadOnly Property HasNoInStockStockLocationNameFilter As Boolean
  Public ReadOnly Property HasNoLocationIDFilter As Boolean
  Public ReadOnly Property WorkflowTypeFilter_IsConsignmentAssetAndNoServiceContract As Boolean
  Public ReadOnly Property WorkflowTypeFilter_IsForeignAssetAndNoConsignmentClient As Boolean
  Public ReadOnly Property WorkflowTypeFilter_IsRepatAssetAndNoOwnerClient As Boolean
  Public Sub New(ByVal HasNoGridData As Boolean, ByVal HasNoInStockStockLocationNameFilter As Boolean,
                 ByVal HasNoLocationIDFilter As Boolean, ByVal WorkflowTypeFilter_IsConsignmentAssetAndNoServiceContract As Boolean,
                 ByVal WorkflowTypeFilter_IsForeignAssetAndNoConsignmentClient As Boolean, ByVal WorkflowTypeFilter_IsRepatAssetAndNoOwnerClient As Boolean)
    ' The parameters share the property names, so the compiler-generated backing fields of the
    ' read-only auto-properties are assigned through Me.
    Me._HasNoGridData = HasNoGridData
    Me._HasNoInStockStockLocationNameFilter = HasNoInStockStockLocationNameFilter
    Me._HasNoLocationIDFilter = HasNoLocationIDFilter
    Me._WorkflowTypeFilter_IsConsignmentAssetAndNoServiceContract = WorkflowTypeFilter_IsConsignmentAssetAndNoServiceContract
    Me._WorkflowTypeFilter_IsForeignAssetAndNoConsignmentClient = WorkflowTypeFilter_IsForeignAssetAndNoConsignmentClient
    Me._WorkflowTypeFilter_IsRepatAssetAndNoOwnerClient = WorkflowTypeFilter_IsRepatAssetAndNoOwnerClient
  End Sub
End Structure
End Namespace
