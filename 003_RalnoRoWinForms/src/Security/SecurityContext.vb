' Resolves a security group's permission from the permission rows given at construction, using the
' first row whose SecurityGroupName matches.
Imports System.Runtime.CompilerServices

Namespace Security

Public Class SecurityContext

    Private _permissionsTable As DataTable

    Public Sub New(permissionsData As DataTable)
        _permissionsTable = permissionsData
    End Sub

    Public Function GetPermissionType(securityGroupName As String, Optional elevateReadOnlyToFullAccess As Boolean = False) As PermissionType

        '0 = Access Denied
        '1 = Full Access
        '2 = ReadOnly
        Dim permissionTypeId = (From r In _permissionsTable Where r.Field(Of String)("SecurityGroupName") = securityGroupName Select r.Field(Of Int32)("PermissionTypeID")).FirstOrDefault()
        Dim retVal As PermissionType = PermissionType.AccessDenied

        ' A missing group yields 0 from FirstOrDefault and is denied. A value of 2 becomes
        ' FullAccess only when elevation is requested, and any other value is cast straight to the
        ' enum.
        If permissionTypeId = 0 Then
            retVal = PermissionType.AccessDenied
        ElseIf permissionTypeId = 2 And elevateReadOnlyToFullAccess = True Then
            retVal = PermissionType.FullAccess
        Else
            retVal = CType(permissionTypeId, PermissionType)
        End If

        Return retVal

    End Function


End Class

End Namespace
