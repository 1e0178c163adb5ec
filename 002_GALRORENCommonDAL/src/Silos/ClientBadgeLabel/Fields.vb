' Exposes client badge label column names as upper-case strings matching their names.
Namespace Silos.ClientBadgeLabel
Public Module Fields
	Public BADGELABELCLIENTID As String = "BADGELABELCLIENTID"
	Public CLIENTBADGELABELID As String = "CLIENTBADGELABELID"
	Public CLIENTID As String = "CLIENTID"
End Module
End Namespace
