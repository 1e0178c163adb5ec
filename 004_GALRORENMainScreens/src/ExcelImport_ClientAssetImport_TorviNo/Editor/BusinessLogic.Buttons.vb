Option Strict On
Option Explicit On

Imports GALROREN.Common.Structures
Imports Fields = GALROREN.Main.Screens.ExcelImport_ClientAssetImport_TorviNo.Editor.Fields
Namespace ExcelImport_ClientAssetImport_TorviNo.Editor
Partial Public Class BusinessLogic

#Region "Save Button"

    Public Sub MainSaveButton_Click(sender As Object, e As System.EventArgs)

        Const doHide As Integer = 1
        Const doReset As Integer = 1 << 1
        Dim fields = _cfg.Fields 'for more readable code

        ' Ignored unless save is ReadWrite. When the import fails, the method exits and the screen
        ' stays open.
        If fields.MainSaveButton.ControlPermissions.CurrentPermissionType <> RalnoRo.WinForms.Security.PermissionType.ReadWrite Then Exit Sub

        Dim successful = _cfg.BusinessLogic.Main_PreSave_Action()
        If Not successful Then Exit Sub

        ' Both bits are always set, so both blocks below are evaluated. With IsCloseOnSave and
        ' IsResetOnSave both true, the dialog result is set to OK and the reset refresh still
        ' runs.
        Dim action As Integer = doHide Or doReset

        If CBool(action And doHide) Then
            If _cfg.IsCloseOnSave Then
                ' Setting the DialogResult to OK triggers the Screen close
                _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
            ElseIf _cfg.IsResetOnSave = False Then
                ' Reset the initialised flag, retain the current client
                ' and refresh the current record
                _cfg.IsInitialised = False
                ' Keeps the chosen client so the refreshed screen opens on it again.
                _cfg.SpawnParameters.ClientID = fields.ClientID
                _cfg.Refresh()
            End If
        End If

        If CBool(action And doReset) AndAlso _cfg.IsResetOnSave Then
            ' Reset the initialised flag and refresh the screen
            _cfg.IsInitialised = False
            _cfg.Refresh()
        End If

    End Sub

#End Region

#Region "Cancel Button"

    Public Sub CancelButton_Click(sender As Object, e As System.EventArgs)
        Dim fields = _cfg.Fields 'for more readable code

        _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
        _cfg.DialogForm.Close()
    End Sub

#End Region

End Class
End Namespace
