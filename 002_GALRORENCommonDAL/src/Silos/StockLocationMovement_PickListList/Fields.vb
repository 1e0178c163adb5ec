' Public string fields for pick-list movement field names, each holding its own name in upper
' case, so callers avoid literal strings.
Namespace Silos.StockLocationMovement_PickListList
Public Module Fields


#Region " Public Fields "

	Public ADDEDTEXT As String = "ADDEDTEXT"
	Public FROMLOCATIONNAME As String = "FROMLOCATIONNAME"
	Public FROMSTOCKLOCATIONSTOCKLOCATIONNAME As String = "FROMSTOCKLOCATIONSTOCKLOCATIONNAME"
	Public ITEMSTOCKLOCATIONNAME As String = "ITEMSTOCKLOCATIONNAME"
	Public MOVEMENTID As String = "MOVEMENTID"
	Public MOVEMENTTYPENAME As String = "MOVEMENTTYPENAME"
	Public PICKLISTID As String = "PICKLISTID"
	Public TOLOCATIONNAME As String = "TOLOCATIONNAME"
	Public TOSTOCKLOCATIONSTOCKLOCATIONNAME As String = "TOSTOCKLOCATIONSTOCKLOCATIONNAME"

#End Region

End Module
End Namespace
