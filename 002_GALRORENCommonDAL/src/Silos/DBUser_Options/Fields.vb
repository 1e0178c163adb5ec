' Column-name constants for DBUser_Options, so callers share one spelling for each database field.
Namespace Silos.DBUser_Options
Public Module Fields

	Public DBUSERID As String = "DBUSERID"

	Public ISAUTOCOLLAPSEFILTERPANEL As String = "ISAUTOCOLLAPSEFILTERPANEL"

	Public ISAUTOCOLLAPSELEFTMENU As String = "ISAUTOCOLLAPSELEFTMENU"

	Public HASCHANGELOG As String = "HASCHANGELOG"

	Public DEFAULTLOCATIONID As String = "DEFAULTLOCATIONID"

End Module
End Namespace
