' Holds a read-only set of Boolean flags for the details screen: whether it is adding or editing,
' whether an import exists or is pending, whether the valid and invalid import grids hold data,
' and the claim ownership answer. All flags are set together through the constructor and cannot be
' changed afterwards.
Namespace RepatAssetAction.Details

	Public Structure State

		Public ReadOnly Property Add As Boolean
		Public ReadOnly Property Edit As Boolean
		Public ReadOnly Property HasImport As Boolean
		Public ReadOnly Property HasNoPendingImport As Boolean
		Public ReadOnly Property HasNoRepatAssetAction_InvalidImportGridData As Boolean
		Public ReadOnly Property HasNoRepatAssetAction_ValidImportGridData As Boolean
		Public ReadOnly Property HasNoRepatAssetActionImport_InvalidImport As Boolean
		Public ReadOnly Property HasNoRepatAssetActionImport_ValidImport As Boolean
		Public ReadOnly Property NotClaimOwnershipYNAnswer_IsYes As Boolean

		''' <summary>
		''' Every argument is a Boolean and is copied unchanged, so positional calls must follow
		''' this exact order, because the compiler will not catch two swapped flags; a default State
		''' has every flag False.
		''' </summary>
		Public Sub New(
			      Add As Boolean,
		   Edit As Boolean,
		   HasImport As Boolean,
		   HasNoPendingImport As Boolean,
		   HasNoRepatAssetAction_InvalidImportGridData As Boolean,
		   HasNoRepatAssetAction_ValidImportGridData As Boolean,
		   HasNoRepatAssetActionImport_InvalidImport As Boolean,
		   HasNoRepatAssetActionImport_ValidImport As Boolean,
	 NotClaimOwnershipYNAnswer_IsYes As Boolean
)
			Me.Add = Add
			Me.Edit = Edit
			Me.HasImport = HasImport
			Me.HasNoPendingImport = HasNoPendingImport
			Me.HasNoRepatAssetAction_InvalidImportGridData = HasNoRepatAssetAction_InvalidImportGridData
			Me.HasNoRepatAssetAction_ValidImportGridData = HasNoRepatAssetAction_ValidImportGridData
			Me.HasNoRepatAssetActionImport_InvalidImport = HasNoRepatAssetActionImport_InvalidImport
			Me.HasNoRepatAssetActionImport_ValidImport = HasNoRepatAssetActionImport_ValidImport
			Me.NotClaimOwnershipYNAnswer_IsYes = NotClaimOwnershipYNAnswer_IsYes
		End Sub

	End Structure 'State

End Namespace
