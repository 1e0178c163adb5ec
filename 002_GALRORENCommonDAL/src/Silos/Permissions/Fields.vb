' Column names of the rows returned by the permissions procedures. ApplyLinq reads USERROLEID to
' filter cached rows by role, so each name must match its column in the result set.
Namespace Silos.Permissions
Public Module Fields
	Public DBUSERID As String = "DBUSERID"
	Public PERMISSIONTYPEID As String = "PERMISSIONTYPEID"
	Public PERMISSIONTYPENAME As String = "PERMISSIONTYPENAME"
	Public SECURITYGROUPID As String = "SECURITYGROUPID"
	Public SECURITYGROUPNAME As String = "SECURITYGROUPNAME"
	Public SQLROLENAME As String = "SQLROLENAME"
	Public USERNAME As String = "USERNAME"
	Public USERROLEADMINNAME As String = "USERROLEADMINNAME"
	Public USERROLEID As String = "USERROLEID"
	Public USERROLENAME As String = "USERROLENAME"
	Public ISNOTACCESSDENIED As String = "ISNOTACCESSDENIED"
End Module
End Namespace
