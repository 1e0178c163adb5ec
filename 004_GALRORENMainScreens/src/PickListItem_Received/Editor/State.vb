' Models whether the editor is adding a new pick list item or editing one that already has an ID,
' and applies that to control permissions. GetState derives the pair from PickListItemID, so
' exactly one of Add and Edit is True. RefreshState stores the state and resets the save button's
' and location text box's state permissions. It then makes the location read-only when editing and
' reapplies both permissions.
Imports RalnoRo.WinForms.Security

Namespace PickListItem_Received.Editor

#Region " State "

  Public Structure State

#Region " Properties "

    Public ReadOnly Property Add As Boolean

    Public ReadOnly Property Edit As Boolean

#End Region

#Region " Constructor "

    Public Sub New(Add As Boolean, Edit As Boolean)
      Me.Add = Add
      Me.Edit = Edit
    End Sub

#End Region

  End Structure

#End Region

  Partial Public Class BusinessLogic

#Region " Methods "

    Protected Function GetState() As State

      With _cfg.Fields

        ' Example: PickListItemID = 5 gives Add False and Edit True, while Nothing gives Add True
        ' and Edit False.
        Return New State(Add:=Not .PickListItemID.HasValue, Edit:=.PickListItemID.HasValue)

      End With
    End Function

    Public Sub RefreshState()

      Try

        With _cfg.Fields

          ' Get the current state.
          _currentState = GetState()

          ' Reset the permissions for our state.
          .MainSaveButton.ControlPermissions.ResetState()

          ' Resetting before the Edit check means that a return to Add state drops any earlier
          ' read-only setting.
          .ItemStockLocationNameTextBox.ControlPermissions.ResetState()

          ' State
          If _currentState.Edit Then .ItemStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

          ' Force refresh of control permissions.
          .ItemStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
          .MainSaveButton.ControlPermissions.ApplyPermissionType()

        End With

      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

#End Region

  End Class

End Namespace
