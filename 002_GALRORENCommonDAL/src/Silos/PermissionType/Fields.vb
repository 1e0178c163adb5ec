' Column names of the permission-type result set. ApplyLinq in CacheItem reads ISNOTREADONLY and
' PERMISSIONTYPEID by these names when it filters cached rows.
Namespace Silos.PermissionType

	Public Module Fields
		Public ADMINNAME As String = "ADMINNAME"
		Public ISACCESSDENIED As String = "ISACCESSDENIED"
		Public ISFULLACCESS As String = "ISFULLACCESS"
		Public ISNOTACCESSDENIED As String = "ISNOTACCESSDENIED"
		Public ISNOTREADONLY As String = "ISNOTREADONLY"
		Public ISREADONLY As String = "ISREADONLY"
		Public PERMISSIONTYPEID As String = "PERMISSIONTYPEID"
		Public PERMISSIONTYPENAME As String = "PERMISSIONTYPENAME"
End Module

End Namespace
