' Names of the CurrentVersion fields, held as module-level strings.
Namespace Silos.CurrentVersion
Public Module Fields

	Public BUILDVERSION As String = "BUILDVERSION"
	Public MAJORVERSION As String = "MAJORVERSION"
	Public MINORVERSION As String = "MINORVERSION"

End Module
End Namespace
