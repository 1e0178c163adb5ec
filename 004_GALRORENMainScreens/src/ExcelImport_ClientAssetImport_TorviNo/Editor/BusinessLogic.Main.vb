Option Strict On
Option Explicit On

Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Helpers
Imports Fields = GALROREN.Main.Screens.ExcelImport_ClientAssetImport_TorviNo.Editor.Fields
Namespace ExcelImport_ClientAssetImport_TorviNo.Editor
Partial Public Class BusinessLogic

#Region "State Variables"

    ''' <summary>
    ''' The two flags are always opposites, both taken from whether ClientID has a value.
    ''' </summary>
    Protected Function GetState() As State
        Dim fields = _cfg.Fields 'for more readable code
        Return New State(
                        Add:=Not fields.ClientID.HasValue,
                        Edit:=fields.ClientID.HasValue)
    End Function

#End Region

#Region "Code inserted by the Developer in this section gets to the database first."

#End Region

#Region "Code inserted by the Developer in this section gets to the database last."

    Friend Sub PostInitialise_Action()
        Dim fields = _cfg.Fields 'for more readable code

        ' Both buttons start as ReadWrite at runtime level. The pre-save action lowers them while
        ' the import runs.
        fields.MainSaveButton.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
        fields.MainCancelButton.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
    End Sub

    Friend Function Main_PreSave_Action() As Boolean
        Dim fields = _cfg.Fields 'for more readable code
        Dim customMethods = _cfg.CustomMethods 'for more readable code

        ' Because we change the cursor type it's neccessary for us to do the UIHelper stuff before we try anything else
        MousePointerHelper.ShowUIHourGlass()

        'disable the save button
        fields.MainSaveButton.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        ' Both buttons are made ReadOnly and applied before Import runs. The click handler and the
        ' Alt shortcuts check for ReadWrite, so they refuse to start a second import while
        ' DoEvents processes input.
        fields.MainCancelButton.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
        fields.MainSaveButton.ControlPermissions.ApplyPermissionType()
        fields.MainCancelButton.ControlPermissions.ApplyPermissionType()

        Dim result = customMethods.Import()

        ' Because we change the cursor type it's neccessary for us to do the UIHelper stuff before we try anything else
        MousePointerHelper.HideUIHourGlass()

        If Not result.Success AndAlso result.HasMessage Then MessageBoxHelper.ShowOK(result.UserMessage, False)
        ' Buttons are restored only on failure, so the user can retry or cancel. On success they
        ' stay ReadOnly while the save click closes or refreshes the screen. An import with
        ' invalid rows still counts as success here.
        If Not result.Success Then
            fields.MainSaveButton.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
            fields.MainCancelButton.ControlPermissions.RuntimePermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
            fields.MainSaveButton.ControlPermissions.ApplyPermissionType()
            fields.MainCancelButton.ControlPermissions.ApplyPermissionType()
        End If
        Return result.Success
    End Function

#End Region

End Class

End Namespace
