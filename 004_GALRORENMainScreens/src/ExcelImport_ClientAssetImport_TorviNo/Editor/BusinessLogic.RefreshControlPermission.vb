Option Strict On
Option Explicit On

Imports Fields = GALROREN.Main.Screens.ExcelImport_ClientAssetImport_TorviNo.Editor.Fields
Namespace ExcelImport_ClientAssetImport_TorviNo.Editor
Partial Public Class BusinessLogic

#Region "Code inserted by the Developer in this section gets to the database first."

#End Region

#Region "Code inserted by the Developer in this section gets to the database last."

    ''' <summary>
    ''' Both flags start True and nothing here changes them. So at modal level the save and cancel
    ''' buttons always get ReadWrite.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
        Dim fields = _cfg.Fields 'for more readable code
        ' A Static local in an instance method keeps its value between calls on the same object
        ' and starts False, so on the first call the check below copies True into it.
        Static previousIsEnabled As Boolean
        Dim isEnabled As Boolean = True
        Dim isSaveAllowed As Boolean = True

        ' Later calls find both values equal and skip the assignment.
        If isEnabled <> previousIsEnabled Then
            previousIsEnabled = isEnabled
        End If

        ' Save gets ReadOnly only when either flag is False; the comparison with False reads the
        ' same as testing isSaveAllowed directly.
        If isEnabled AndAlso isSaveAllowed <> False Then
            fields.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
        Else
            fields.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        End If
        ' Cancel's modal permission is set without reading either flag.
        fields.MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
    End Sub

#End Region

End Class
End Namespace
