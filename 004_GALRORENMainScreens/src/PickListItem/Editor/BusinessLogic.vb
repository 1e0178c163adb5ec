' Drives the editor dialog's behaviour: keyboard shortcuts, text edits, validation, Save/Cancel
' permissions and the save sequence. Configuration supplies every collaborator through _cfg, and
' Controller attaches the Click, TextChanged and EnterKeyPressed handlers here. A text edit marks
' the DataBinder dirty and recomputes permissions, so Save becomes usable only when the data is
' both dirty and valid. Save then runs DataBinder.Main_PreSave, CustomMethods.Main_PreSave and
' DataBinder.Main_Save in that order. Handlers route failures into SetAbortAndClose and, when the
' abort flag is set afterwards, raise a screen critical error.
Imports GALROREN.Common
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Dropdown
Imports RalnoRo.WinForms.Keys
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers

Namespace PickListItem.Editor
  Public Class BusinessLogic

    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Set by RefreshState from GetState and exposed through CurrentState.
    ''' </summary>
    Private _currentState As State
    ''' <summary>
    ''' Last dirty value seen by Main_RefreshControlPermissions, kept in step with
    ''' DataBinder.IsDirty.
    ''' </summary>
    Private _isDirty As Boolean

    Friend ReadOnly Property CurrentState As State
      Get
        Return _currentState
      End Get
    End Property

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' F7 and F8 move focus backward and forward through tab stops, wrapping at the ends. F12 and
    ''' F11 only highlight Save and Cancel. Alt+S and Alt+C select and invoke those buttons, but
    ''' only when the button's current permission is Editable.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
      Try
        With _cfg
          If e.KeyCode = Keys.F7 Then
            _cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl, Control), False)
          ElseIf e.KeyCode = Keys.F8 Then
            _cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl, Control), True)
          ElseIf e.KeyCode = Keys.F12 Then
            _cfg.Fields.MainSaveButton.Highlight()
          ElseIf e.Alt And e.KeyCode = Keys.S Then
            If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
              _cfg.Fields.MainSaveButton.Select()
              _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If
          ElseIf e.KeyCode = Keys.F11 Then
            _cfg.Fields.MainCancelButton.Highlight()
          ElseIf e.Alt And e.KeyCode = Keys.C Then
            If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then
              _cfg.Fields.MainCancelButton.Select()
              _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
          End If
        End With
      Catch ex As Common.Structures.ScreenDataException
        ' A ScreenDataException carries its own message, parameter text and user message into the
        ' abort; any other exception passes Nothing for them.
        _cfg.SetAbortAndClose(
        ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
        "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickListItem\PickListItem.Editor\BusinessLogic.vb",
        "KeyDown")
      Catch ex As Exception
        _cfg.SetAbortAndClose(
        ex, Nothing, Nothing, Nothing, Nothing,
        "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickListItem\PickListItem.Editor\BusinessLogic.vb",
        "KeyDown")
      Finally
        ' Checked in Finally, so both catch paths, and an abort flag set by the called code, end
        ' in a screen critical error.
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Enter in the text box goes through CustomMethods.SaveButtonClick, which clicks Save only
    ''' when the DataBinder is dirty. The normal MainSaveButton_Click path and its checks therefore
    ''' still apply.
    ''' </summary>
    Public Sub ItemStockLocationNameTextBox_EnterKeyPressed(sender As Object, e As EventArgs)
      Try
        _cfg.CustomMethods.SaveButtonClick(sender, e)
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(
        ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
        "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickListItem\PickListItem.Editor\BusinessLogic.vb",
        "ItemStockLocationNameTextBox_EnterKeyPressed")
      Catch ex As Exception
        _cfg.SetAbortAndClose(
        ex, Nothing, Nothing, Nothing, Nothing,
        "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickListItem\PickListItem.Editor\BusinessLogic.vb",
        "ItemStockLocationNameTextBox_EnterKeyPressed")
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    Public Sub ItemStockLocationNameTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          ' Marking dirty first matters, because Main_RefreshControlPermissions reads IsDirty to
          ' decide whether Save becomes Editable.
          _cfg.DataBinder.IsDirty = True
          Me.Main_RefreshControlPermissions(UserInteractionType.Edited)
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(
        ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
        "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickListItem\PickListItem.Editor\BusinessLogic.vb",
        "ItemStockLocationNameTextBox_TextChanged")
      Catch ex As Exception
        _cfg.SetAbortAndClose(
        ex, Nothing, Nothing, Nothing, Nothing,
        "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickListItem\PickListItem.Editor\BusinessLogic.vb",
        "ItemStockLocationNameTextBox_TextChanged")
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Recomputes the modal permissions of Save and Cancel from the DataBinder's dirty flag and
    ''' Main_IsValid. For example, dirty data with a PickListID and a non-Nothing text value gives
    ''' Save Editable and Cancel captioned "&amp;Cancel". Clean data gives Save AccessDenied and
    ''' Cancel's default caption. Cancel stays Editable in every case, so the dialog can always be
    ''' closed.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
      With _cfg.Fields
        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

        Dim isValid As Boolean = True

        ' If the screen or control is valid and _cfg.DataBinder.IsDirty then set permission type
        If Not Me.Main_IsValid Then
          isValid = False
        End If

        ' Screen Level permissions
        If isDirty <> _isDirty Then
          _isDirty = isDirty
        End If
        If isDirty AndAlso
        isValid <> False Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.AccessDenied
        End If

        ' Cancel / Close
        If Not isDirty Then
          .MainCancelButton.ResetCaption()
        Else
          .MainCancelButton.Caption = "&Cancel"
        End If
        .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
      End With
    End Sub

    ''' <summary>
    ''' Valid only when PickListID has a value and the text box Value is not Nothing.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
      With _cfg.Fields
        If Not .PickListID.HasValue Then
          Return False
        End If

        If .ItemStockLocationNameTextBox.Value Is Nothing Then
          Return False
        End If

        Return True
      End With
    End Function

    ''' <summary>
    ''' Exactly one of Add and Edit is true: a missing PickListItemID means a new item, and a
    ''' present one means an edit.
    ''' </summary>
    Protected Function GetState() As State
      With _cfg.Fields
        Dim add As Boolean = Not .PickListItemID.HasValue
        Dim edit As Boolean = .PickListItemID.HasValue
        Return New State(Add:=add, Edit:=edit)
      End With
    End Function

    Public Sub RefreshState()
      Try
        With _cfg.Fields
          _currentState = Me.GetState

          ' The order is reset, then set, then apply. In Edit mode the location text box becomes
          ' ReadOnly; in Add mode it keeps whatever the reset leaves.
          .MainSaveButton.ControlPermissions.ResetState()
          .ItemStockLocationNameTextBox.ControlPermissions.ResetState()

          If _currentState.Edit Then
            .ItemStockLocationNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
          End If

          .ItemStockLocationNameTextBox.ControlPermissions.ApplyPermissionType()
          .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
      Catch ex As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(
        ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing,
        "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickListItem\PickListItem.Editor\BusinessLogic.vb",
        "RefreshState")
      Catch ex As Exception
        _cfg.SetAbortAndClose(
        ex, Nothing, Nothing, Nothing, Nothing,
        "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickListItem\PickListItem.Editor\BusinessLogic.vb",
        "RefreshState")
      Finally
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Saves only when Save is Editable and DataBinder.Main_PreSave returns True. If the custom
    ''' pre-save is unsuccessful, its user message is shown (if any) and the method returns without
    ''' saving; an exception there is logged and also stops the save. After a successful Main_Save,
    ''' IsCloseOnSave sets the dialog result to OK. With the defaults left by ShowScreen
    ''' (IsCloseOnSave False, IsResetOnSave True), the first block does nothing and the second
    ''' reinitialises and refreshes once.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
      Dim isValid As Boolean = True

      If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable AndAlso
      _cfg.DataBinder.Main_PreSave Then

        Try
          _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
          If Not _cfg.CustomMethodResult.Success Then
            If _cfg.CustomMethodResult.HasMessage Then
              MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            End If
            ' Abort if custom logic not valid
            Return
          End If
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\PickListItem\PickListItem.Editor\BusinessLogic.vb", "MainSaveButton_Click")
          Return
        End Try

        Dim success As Boolean = _cfg.DataBinder.Main_Save()

        If success And isValid Then
          If _cfg.IsCloseOnSave Then
            _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
          Else
            If Not _cfg.IsResetOnSave Then
              _cfg.IsInitialised = False
              _cfg.Refresh()
            End If
          End If
        End If

        If success And isValid AndAlso _cfg.IsResetOnSave Then
          _cfg.IsInitialised = False
          _cfg.Refresh()
        End If

      End If
    End Sub

    ''' <summary>
    ''' Sets the Cancel result before closing, so the caller sees DialogResult.Cancel.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        _cfg.DialogForm.DialogResult = DialogResult.Cancel
        _cfg.DialogForm.Close()
      End With
    End Sub
  End Class

End Namespace
