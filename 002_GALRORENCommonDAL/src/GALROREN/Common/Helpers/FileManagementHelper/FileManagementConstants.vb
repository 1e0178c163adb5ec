' Outcomes a file management operation can report; OK is zero, the enum's default.
Imports GALROREN.Common.DAL
Namespace Global.GALROREN.Common.Helpers.FileManagementHelper
Public Module FileManagementConstants

    Public Enum FILE_MANAGEMENT_RESULT
        OK
        CONNECTION_ERROR
        OPERATION_FAILED
        FILE_NOT_FOUND
        FILE_EXISTS
    End Enum

End Module
End Namespace
