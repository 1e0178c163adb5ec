' String keys naming the Title fields TITLEID and TITLENAME.
Namespace Silos.Title
Public Module Fields

	Public TITLEID As String = "TITLEID"
	Public TITLENAME As String = "TITLENAME"
End Module
End Namespace
