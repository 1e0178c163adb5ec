' Holds eight read-only flags describing the editor's current situation. All of them are set
' together through the single constructor. Because the structure cannot be changed after it is
' built, a new value is needed whenever any flag changes.
Namespace SalesOrderLine_DispatchOrderProcessing.Editor
	Public Structure State
		Public ReadOnly Property Add As Boolean
		Public ReadOnly Property Edit As Boolean
		Public ReadOnly Property HasAssetID As Boolean
		Public ReadOnly Property HasNoSalesOrderLineID As Boolean
		Public ReadOnly Property HasNoSuggestedStockLocationID As Boolean
		''' <summary>
		''' Stored independently of HasNoSuggestedStockLocationID. The constructor does not force
		''' the two to be opposites.
		''' </summary>
		Public ReadOnly Property HasSuggestedStockLocationID As Boolean
		Public ReadOnly Property IsGasRegulatorAndNotIsAssetDispatchOrderAvailableToProcess As Boolean
		Public ReadOnly Property IsGasRegulatorAndNotNewParentStockLocationName_IsInternal As Boolean

		Public Sub New(Add As Boolean, Edit As Boolean, HasAssetID As Boolean, HasNoSalesOrderLineID As Boolean, HasNoSuggestedStockLocationID As Boolean, HasSuggestedStockLocationID As Boolean, IsGasRegulatorAndNotIsAssetDispatchOrderAvailableToProcess As Boolean, IsGasRegulatorAndNotNewParentStockLocationName_IsInternal As Boolean)
			Me.Add = Add 
			Me.Edit = Edit 
			Me.HasAssetID = HasAssetID 
			Me.HasNoSalesOrderLineID = HasNoSalesOrderLineID 
			Me.HasNoSuggestedStockLocationID = HasNoSuggestedStockLocationID 
			Me.HasSuggestedStockLocationID = HasSuggestedStockLocationID 
			Me.IsGasRegulatorAndNotIsAssetDispatchOrderAvailableToProcess = IsGasRegulatorAndNotIsAssetDispatchOrderAvailableToProcess 
			Me.IsGasRegulatorAndNotNewParentStockLocationName_IsInternal = IsGasRegulatorAndNotNewParentStockLocationName_IsInternal 
		End Sub
	End Structure
End Namespace
