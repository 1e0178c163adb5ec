' Column-name strings for reading pick-list item status rows by name.
Namespace Silos.PickListItemStatus

	Public Module Fields
		Public PICKLISTITEMSTATUSID As String = "PICKLISTITEMSTATUSID"
		Public PICKLISTITEMSTATUSNAME As String = "PICKLISTITEMSTATUSNAME"
End Module

End Namespace
