' Holds an immutable set of Boolean flags describing the asset editor's mode and which fields are
' required or already present. The constructor copies each argument, by position, into the backing
' field of the matching read-only auto-property, and nothing here combines or checks the flags. As
' a `Structure`, a default-constructed `State` has every flag `False`.
Namespace StocktakeAsset.Editor
Public Structure State

#Region " Constructors "
	''' <summary>
	''' All eighteen parameters are `Boolean` and positional, so two swapped arguments still
	''' compile. Named arguments at the call site keep them matched. Nothing here stops `Add` and
	''' `Edit` from being both `True` or both `False`.
	''' </summary>
	Public Sub New(Add As Boolean,
				   Edit As Boolean,
				   HasNoAssetID As Boolean,
				   HasNoStocktakeAssetFile As Boolean,
				   HasStocktakeItemStatusID As Boolean,
				   HasSuggestedStockLocationID As Boolean,
				   IsDispatchPalletAssetWithReSort As Boolean,
				   IsGasRegulatorAndNotForDispatchLayer As Boolean,
				   IsGasRegulatorAndNotReSortParentStockLocationName_IsInternal As Boolean,
				   IsInternalStockCageReq As Boolean,
				   IsNotAllFoundInAssetAudit As Boolean,
				   IsNotAssetModelReq As Boolean,
				   IsNotBadgeClientReq As Boolean,
				   IsNotCompositeModuleSerialNoReq As Boolean,
				   IsNotLabelClientReq As Boolean,
				   IsNotManufacturerSerialNoReq As Boolean,
				   IsNotStockLayerRequired As Boolean,
				   IsStockCageAssetWithoutReSort As Boolean
				   )

		' `ReadOnly` auto-properties can only be assigned inside the constructor, through their
		' `_`-prefixed backing fields, as done here.
		_Add = Add
		_Edit = Edit
		_HasNoAssetID = HasNoAssetID
		_HasNoStocktakeAssetFile = HasNoStocktakeAssetFile
		_HasStocktakeItemStatusID = HasStocktakeItemStatusID
		_HasSuggestedStockLocationID = HasSuggestedStockLocationID
		_IsDispatchPalletAssetWithReSort = IsDispatchPalletAssetWithReSort
		_IsGasRegulatorAndNotForDispatchLayer = IsGasRegulatorAndNotForDispatchLayer
		_IsGasRegulatorAndNotReSortParentStockLocationName_IsInternal = IsGasRegulatorAndNotReSortParentStockLocationName_IsInternal
		_IsInternalStockCageReq = IsInternalStockCageReq
		_IsNotAllFoundInAssetAudit = IsNotAllFoundInAssetAudit
		' Flags named `IsNot...Req` are negated: `True` means the field is not required.
		_IsNotAssetModelReq = IsNotAssetModelReq
		_IsNotBadgeClientReq = IsNotBadgeClientReq
		_IsNotCompositeModuleSerialNoReq = IsNotCompositeModuleSerialNoReq
		_IsNotLabelClientReq = IsNotLabelClientReq
		_IsNotManufacturerSerialNoReq = IsNotManufacturerSerialNoReq
		_IsNotStockLayerRequired = IsNotStockLayerRequired
		_IsStockCageAssetWithoutReSort = IsStockCageAssetWithoutReSort

	End Sub
#End Region

#Region " Props "
	''' <summary>
	''' There are no setters. To change any flag, build a new `State` with all eighteen values.
	''' </summary>
	Public ReadOnly Property Add As Boolean
	Public ReadOnly Property Edit As Boolean
	Public ReadOnly Property HasNoAssetID As Boolean
	Public ReadOnly Property HasNoStocktakeAssetFile As Boolean
	Public ReadOnly Property HasStocktakeItemStatusID As Boolean
	Public ReadOnly Property HasSuggestedStockLocationID As Boolean
	Public ReadOnly Property IsDispatchPalletAssetWithReSort As Boolean
	Public ReadOnly Property IsGasRegulatorAndNotForDispatchLayer As Boolean
	Public ReadOnly Property IsGasRegulatorAndNotReSortParentStockLocationName_IsInternal As Boolean
	Public ReadOnly Property IsInternalStockCageReq As Boolean
	Public ReadOnly Property IsNotAllFoundInAssetAudit As Boolean
	Public ReadOnly Property IsNotAssetModelReq As Boolean
	Public ReadOnly Property IsNotBadgeClientReq As Boolean
	Public ReadOnly Property IsNotCompositeModuleSerialNoReq As Boolean
	Public ReadOnly Property IsNotLabelClientReq As Boolean
	Public ReadOnly Property IsNotManufacturerSerialNoReq As Boolean
	Public ReadOnly Property IsNotStockLayerRequired As Boolean
	Public ReadOnly Property IsStockCageAssetWithoutReSort As Boolean
#End Region

End Structure
End Namespace
