' Column-name strings for pick list item results; each public field holds its own name as text.
Imports GALROREN.Common

Namespace Silos.PickListItem
	Public Module Fields
		Public PICKLISTID As String = "PICKLISTID"
		Public PICKLISTITEMID As String = "PICKLISTITEMID"
		Public ITEMSTOCKLOCATIONNAME As String = "ITEMSTOCKLOCATIONNAME"
		Public ISUNEXPECTED As String = "ISUNEXPECTED"
	End Module
End Namespace
