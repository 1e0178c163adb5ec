' Holds column-name strings, each equal to its own field name, for reading this result set by
' name. They are public variables, not constants, so any code can reassign them at run time.
Namespace Silos.Permissions_Web

    Public Module Fields
        Public DBUSERID As String = "DBUSERID"
        Public ISNOTACCESSDENIED As String = "ISNOTACCESSDENIED"
        Public PERMISSIONTYPEID As String = "PERMISSIONTYPEID"
        Public PERMISSIONTYPENAME As String = "PERMISSIONTYPENAME"
        Public SECURITYGROUPNAME As String = "SECURITYGROUPNAME"
        Public SECURITYGROUPID As String = "SECURITYGROUPID"
        Public SQLROLENAME As String = "SQLROLENAME"
        Public USERNAME As String = "USERNAME"
        Public USERROLEADMINNAME As String = "USERROLEADMINNAME"
        Public USERROLEID As String = "USERROLEID"
        Public USERROLENAME As String = "USERROLENAME"
    End Module

End Namespace
