' Holds upper-case name strings for DBUserPermission data, each value spelled exactly like its own
' identifier, so code can refer to these names without repeating string literals. They are public
' fields rather than constants, so their values can be reassigned at run time.
Namespace Silos.DBUserPermission
Public Module Fields
  Public DBUSERID As String = "DBUSERID"
  Public ISFULLACCESS As String = "ISFULLACCESS"
  Public ISNOTACCESSDENIED As String = "ISNOTACCESSDENIED"
  Public PERMISSIONTYPEADMINNAME As String = "PERMISSIONTYPEADMINNAME"
  Public PERMISSIONTYPEID As String = "PERMISSIONTYPEID"
  Public PERMISSIONTYPENAME As String = "PERMISSIONTYPENAME"
  Public PROCNAME As String = "PROCNAME"
  Public SECURITYGROUPADMINNAME As String = "SECURITYGROUPADMINNAME"
  Public SECURITYGROUPID As String = "SECURITYGROUPID"
  Public SECURITYGROUPNAME As String = "SECURITYGROUPNAME"
  Public SQLROLENAME As String = "SQLROLENAME"
  Public USERNAME As String = "USERNAME"
  Public USERROLEID As String = "USERROLEID"
  Public USERROLENAME As String = "USERROLENAME"
End Module
End Namespace
