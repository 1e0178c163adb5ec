' Holds whether the grid has no data. The value is fixed at construction.
Namespace ClientInvoiceSummaryLine_PendingList.List
Public Structure State

	ReadOnly Property HasNoGridData As Boolean
	Sub New(ByVal HasNoGridData As Boolean)
		_HasNoGridData = HasNoGridData
	End Sub

End Structure
End Namespace
