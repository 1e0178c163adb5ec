Namespace Security

    ''' <summary>
    ''' The permission a control or screen runs under. The values rise with the restriction, so the
    ''' highest of several layers is the one that applies (ControlPermissionHelper); 1 and 2 are the
    ''' database's Full Access and ReadOnly IDs (SecurityContext).
    ''' </summary>
    Public Enum PermissionType
        FullAccess = 1
        [ReadOnly] = 2
        AccessDenied = 3
    End Enum

End Namespace
