' Decides whether the editor's save and cancel buttons can be used, from the data binder's dirty
' flag and a check that a pick list ID and a stock location name are both present.
' Main_RefreshControlPermissions calls Main_IsValid, then allows saving only when the screen is
' both changed and valid. The cancel button stays fully permitted, and only its caption changes
' with dirtiness.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security

Namespace PickListItem_Received.Editor

  Partial Public Class BusinessLogic

    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

      Static stateIsDirty As Boolean

      Dim screenFields As Fields = _cfg.Fields
      Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
      Dim valid As Boolean = True

      ' Check if screen is valid.
      If Not Main_IsValid() Then valid = False

      ' Track dirty state when it changes.
      If isDirty <> stateIsDirty Then

        stateIsDirty = isDirty

      End If

      ' Save Button
      If isDirty AndAlso valid Then
        ' Example: a valid record that has not been edited leaves Save denied until the location
        ' text changes.
        screenFields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Full
      Else
        screenFields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Denied
      End If

      ' Cancel Button
      If Not isDirty Then
        screenFields.MainCancelButton.ResetCaption()
      Else
        screenFields.MainCancelButton.Caption = "&Cancel"
      End If
      screenFields.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Full

    End Sub

    Public Function Main_IsValid() As Boolean

      With _cfg.Fields

        If Not .PickListID.HasValue Then Return False

        If .ItemStockLocationNameTextBox.Value Is Nothing Then Return False

        Return True

      End With

    End Function

  End Class

End Namespace
