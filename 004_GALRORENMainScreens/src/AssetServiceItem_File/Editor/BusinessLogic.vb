' Drives the editor screen that lists the files attached to an asset service item. It handles
' button, key and grid events, keeps control permissions in step with whether the data is dirty
' and valid, and saves or closes the dialog. Every member works through the shared Configuration
' in _cfg, reading and changing its Fields, DataBinder, CustomMethods and dialog form. Each add
' button runs a PreNav custom method, opens the file reference editor as a modal dialog, and then
' runs a PostNav custom method unless the dialog was cancelled. Grid edits go through
' Grid_GridChanged, which updates row validity and then calls Main_RefreshControlPermissions.
' RefreshState sets the Add/Edit state and the permissions that depend on it.
Imports GALROREN.Common.Structures
Imports System.ComponentModel
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base
Imports GALROREN.Common.Helpers

Namespace AssetServiceItem_File.Editor
Public Class BusinessLogic

  ''' <summary>
  ''' Shared screen configuration. Apart from the cached state and the cached dirty flag, all the
  ''' state this class reads or changes lives here.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  Friend ReadOnly Property CurrentState As State
    Get
      Return _currentState
    End Get
  End Property
  ''' <summary>
  ''' Set only by RefreshState, so CurrentState holds a useful value only after that method has run.
  ''' </summary>
  Private _currentState As State
  Public Sub New(config As Configuration)
    _cfg = config
  End Sub


  ''' <summary>
  ''' The PreNav custom method must succeed before the dialog opens. If it fails, its message is
  ''' shown when one exists and nothing else happens. If it throws, the exception is logged and the
  ''' flow also stops.
  ''' </summary>
  Public Sub MAIN_ADDVIDEOBUTTON_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      Try
        _cfg.CustomMethodResult = _cfg.CustomMethods.Main_ADDVIDEOBUTTON_PreNav(sender, e)
        If Not _cfg.CustomMethodResult.Success Then
          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          End If
          Exit Sub
        End If
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex)
        Exit Sub
      End Try

      ' Opens the file reference editor modally for this client. The file is named after the item
      ' and points at SourceFilePath, which the PreNav step fills from the camera capture.
      Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.FileRef.Editor.Configuration),
                                                                 New FileRef.Editor.SpawnParameters With {.ClientID = _cfg.Fields.ClientID,
                                                                                                          .FileName = _cfg.Fields.AssetServiceItemFullName,
                                                                                                          .FileSubTypeID = CInt(Common.DAL.Constants.Enums.FileSubType.AssetServiceFile),
                                                                                                          .SourceFilePath = _cfg.Fields.SourceFilePath})
      ' Any result other than Cancel counts as completion, so PostNav receives the dialog's fields
      ' and links the new file.
      If Not (screenResult.Result = DialogResult.Cancel) Then
        Try
          _cfg.CustomMethodResult = _cfg.CustomMethods.Main_ADDVIDEOBUTTON_PostNav(sender, e, screenResult.Fields)
          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          End If
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          Exit Sub
        End Try
      End If
    End With
  End Sub

  ''' <summary>
  ''' Same flow as MAIN_ADDVIDEOBUTTON_Click; only the photo custom methods it calls differ.
  ''' </summary>
  Public Sub MAIN_ADDPHOTOBUTTON_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      Try
        _cfg.CustomMethodResult = _cfg.CustomMethods.Main_ADDPHOTOBUTTON_PreNav(sender, e)
        If Not _cfg.CustomMethodResult.Success Then
          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          End If
          Exit Sub
        End If
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex)
        Exit Sub
      End Try

      Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.FileRef.Editor.Configuration),
                                                                 New FileRef.Editor.SpawnParameters With {.ClientID = _cfg.Fields.ClientID,
                                                                                                          .FileName = _cfg.Fields.AssetServiceItemFullName,
                                                                                                          .FileSubTypeID = CInt(Common.DAL.Constants.Enums.FileSubType.AssetServiceFile),
                                                                                                          .SourceFilePath = _cfg.Fields.SourceFilePath})
      If Not (screenResult.Result = DialogResult.Cancel) Then
        Try
          _cfg.CustomMethodResult = _cfg.CustomMethods.Main_ADDPHOTOBUTTON_PostNav(sender, e, screenResult.Fields)
          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          End If
        Catch ex As Exception
          MainForm.LogCustomMethodException(ex)
          Exit Sub
        End Try
      End If
    End With
  End Sub

  ''' <summary>
  ''' F12 and F11 highlight the save and cancel buttons. Alt+S and Alt+C run their click handlers,
  ''' but only when that button's current permission is Enabled.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)
    Try
      With _cfg
        If e.KeyCode = Keys.F12 Then
          _cfg.Fields.MainSaveButton.Highlight()
        ElseIf e.Alt And e.KeyCode = Keys.S Then
          If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            .Fields.MainSaveButton.Select()
            ' Passes Nothing for sender and event args; the save handler does not read them.
            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
          End If
        ElseIf e.KeyCode = Keys.F11 Then
          _cfg.Fields.MainCancelButton.Highlight()
        ElseIf e.Alt And e.KeyCode = Keys.C Then
          If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            .Fields.MainCancelButton.Select()
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
        End If
      End With
    Catch ex As ScreenDataException
      ' A screen data failure or any other exception marks the screen for abort, and the Finally
      ' block then reports it as a critical error.
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try

    ' Custom key handling runs after the built-in shortcuts, even when those failed. Its own
    ' exceptions are only logged.
    Try
      _cfg.CustomMethods.KeyDown(e)
    Catch ex As Exception
      MainForm.LogCustomMethodException(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Initialises the grid on first use. It then reloads the grid's data when the screen is not yet
  ''' initialised, the grid has unsaved edits, or Grid_DATA reports that it is not valid.
  ''' </summary>
  Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)
    If Not _cfg.Fields.Grid.IsInitialised Then
      _cfg.Fields.Grid.Initialise()
    End If
    If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
      _cfg.DataBinder.Refresh_Grid()
      _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
    End If
  End Sub

  ''' <summary>
  ''' Runs after a grid edit and after a delete. A null row skips the validity update, but
  ''' permissions are still refreshed.
  ''' </summary>
  Public Sub Grid_GridChanged(sender As Object, row As GridRow)
    If Not row Is Nothing Then
      row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
    End If
    Main_RefreshControlPermissions(UserInteractionType.Edit, _cfg.Fields.Grid.Name)
  End Sub

  ''' <summary>
  ''' Routes grid button clicks by name; any other name is ignored.
  ''' </summary>
  Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
    With _cfg.Fields
      Select Case buttonName
        Case "GRID_EXTOPENFILEBUTTON"
          ' Opens the file referenced by the clicked row's FileRefID.
          MainFormHelpers.ViewItem(row.Value(Fields.Grid_Columns.FileRefID))
        Case "GRID_DELETEBUTTON"
          ' A row that was loaded rather than added, yet has no AssetServiceFileID, has nothing to
          ' delete. The user is told and nothing changes.
          If Not .Grid.CurrentRow(False).IsAdded AndAlso .Grid.CurrentRow(False).Value(Fields.Grid_Columns.AssetServiceFileID) Is Nothing Then
            MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
            Exit Sub
          End If

          ' Rows with no ID or a DBNull ID are removed at once. Rows with an ID only toggle their
          ' deleted flag, so a second click restores them.
          If .Grid.CurrentRow(False).Value(Fields.Grid_Columns.AssetServiceFileID) Is Nothing OrElse .Grid.CurrentRow(False).Value(Fields.Grid_Columns.AssetServiceFileID) Is DBNull.Value Then
            .Grid.DeleteCurrentRow()
          Else
            .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED)
          End If

          ' After either change, the grid is marked dirty and Grid_GridChanged recomputes validity
          ' and permissions for whichever row is now current.
          .Grid.RepaintCurrentRow()
          .Grid.IsDirty = True
          Grid_GridChanged(.Grid, .Grid.CurrentRow(False))
      End Select
    End With
  End Sub

  ''' <summary>
  ''' Clicking the error column on a row whose error flag is set shows that row's stored error text,
  ''' or a fallback text when the stored text is empty.
  ''' </summary>
  Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)
    With _cfg.Fields
      If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then
        If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
          MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)), False)
        Else
          MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
        End If
      End If
    End With
  End Sub

  Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
    With _cfg.Fields
      ' this is designed to emulate the behaviour we have setup for on a button click for the  ExtOpenFileButton
      If (Fields.Grid_Columns.ExtOpenFileButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
         (Fields.Grid_Columns.ExtOpenFileButton.ControlPermissions.CurrentPermissionType = PermissionType.Disabled AndAlso Not Fields.Grid_Columns.ExtOpenFileButton.IsDataAction AndAlso Not Fields.Grid_Columns.ExtOpenFileButton.ControlPermissions.IsModal)) Then
        Grid_ButtonClick(sender, "GRID_EXTOPENFILEBUTTON", row)
      End If
    End With
  End Sub

  Private _IsDirty As Boolean
  ''' <summary>
  ''' Recomputes button permissions from the combined dirty state (binder or grid) and from grid
  ''' validity. _IsDirty remembers the last dirty value, so the add buttons, the open-file button
  ''' and, for Reset or Close, the grid's modal permission change only when that value flips.
  ''' </summary>
  Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
    With _cfg.Fields

      Dim IsDirty As Boolean = _cfg.DataBinder.IsDirty
      If _cfg.Fields.Grid.IsDirty Then
        IsDirty = True
      End If

      Dim gridIsValid As Boolean = True
      If Not Grid_IsValid() Then
        gridIsValid = False
      End If

      ' Example: on the first edit, IsDirty becomes True while _IsDirty is False. The add buttons
      ' become ReadOnly and the open-file button Disabled, and later edits leave them alone until
      ' the data is clean again.
      If IsDirty <> _IsDirty Then
        _IsDirty = IsDirty
        Dim mainModalPermission, subModalPermission As PermissionType
        If IsDirty Then
          mainModalPermission = PermissionType.Disabled
          subModalPermission = PermissionType.ReadOnly
        Else
          mainModalPermission = PermissionType.Enabled
          subModalPermission = PermissionType.Enabled
        End If
        ' An Edit interaction never changes the grid's own modal permission, so the user can keep
        ' editing the grid.
        If userInteractionType <> UserInteractionType.Edit Then
          If userInteractionType = UserInteractionType.Reset Then
            .Grid.ControlPermissions.ModalPermissionType = mainModalPermission
          ElseIf userInteractionType = UserInteractionType.Close Then
            .Grid.ControlPermissions.ModalPermissionType = mainModalPermission
          End If
        End If

        .Main_AddVideoButton.ControlPermissions.ModalPermissionType = subModalPermission
        .Main_AddPhotoButton.ControlPermissions.ModalPermissionType = subModalPermission
        Fields.Grid_Columns.ExtOpenFileButton.ControlPermissions.ModalPermissionType = mainModalPermission
      End If

      ' Save is Enabled only when there are pending changes and the grid is valid; otherwise it is
      ' ReadOnly.
      If IsDirty AndAlso gridIsValid Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly
      End If

      ' With pending changes the cancel button reads Cancel, with the ampersand giving the Alt+C
      ' mnemonic. Otherwise it returns to its default caption.
      If Not IsDirty Then
        .MainCancelButton.ResetCaption()
      Else
        .MainCancelButton.Caption = "&Cancel"
      End If
      .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

      'Data input fields should appear greyed out as the save button has been made available and wording on cancel button reset back to EXIT TO MAIN MENU. 
      .Grid.ApplyPermissionType()

    End With
  End Sub
  ''' <summary>
  ''' A ReadOnly grid, or one with no data, is valid. Otherwise any row whose ISVALID column is
  ''' False makes the grid invalid. If no row is invalid and the grid is dirty, the result depends
  ''' on the current row.
  ''' </summary>
  Public Function Grid_IsValid() As Boolean
    With _cfg.Fields
      If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly OrElse .Grid.Data Is Nothing Then
        Return True
      End If
      Dim hasInvalidRow As Boolean = _cfg.Fields.Grid.Data.AsEnumerable.Any(Function(row) Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName))
      If Not hasInvalidRow AndAlso .Grid.IsDirty Then
        Return Grid_RowIsValid(.Grid.CurrentRow(True))
      Else
        Return Not hasInvalidRow
      End If
    End With
  End Function

  ''' <summary>
  ''' A null row counts as invalid; any other row passes.
  ''' </summary>
  Public Function Grid_RowIsValid(row As GridRow) As Boolean
    With _cfg.Fields
      If row Is Nothing Then Return False

      If row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED) Then
        'Deleted rows are always considered valid
        Return True
      Else
        Return True
      End If

    End With
  End Function

#Region "State"
  ''' <summary>
  ''' Add and Edit are opposites: Add while the item has no AssetServiceItemID, and Edit once it has
  ''' one.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.Fields
      Return New State(
        Not .AssetServiceItemID.HasValue,  'Add
        .AssetServiceItemID.HasValue)      'Edit
    End With
  End Function

  ''' <summary>
  ''' Rebuilds the state and the state-based permissions of the save and add buttons. Each button's
  ''' state is reset before being re-applied, so settings from an earlier state do not linger.
  ''' </summary>
  Public Sub RefreshState()
    Try
      With _cfg.Fields
        _currentState = GetState()

        .MainSaveButton.ControlPermissions.ResetState()
        .Main_AddVideoButton.ControlPermissions.ResetState()
        .Main_AddPhotoButton.ControlPermissions.ResetState()

        ' In Add state both add buttons are ReadOnly, because their PostNav steps save files
        ' against an AssetServiceItemID that does not exist yet.
        If _currentState.Add Then
          .Main_AddVideoButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.Add Then
          .Main_AddPhotoButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If

        .Main_AddVideoButton.ControlPermissions.ApplyPermissionType()
        .Main_AddPhotoButton.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()

      End With

    Catch ex As ScreenDataException
      ' Failures mark the screen for abort, and the Finally block reports them, the same way as in
      ' KeyDown.
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Returns early unless the save button is Enabled, because KeyDown also calls this handler
  ''' directly.
  ''' </summary>
  Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
    Dim gridIsValid As Boolean = True

    Dim saveSuccessful As Boolean = True
    With _cfg.Fields
      If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then
        Exit Sub
      End If

      If gridIsValid Then
        If saveSuccessful Then
          ' Saves the grid through the data binder; the result decides which branch runs next.
          saveSuccessful = _cfg.DataBinder.Grid_Save()
        End If
        Dim gridPartialSuccess As Boolean = .Grid.IsPartialSuccess
        If .Grid.HasError Then
          ' Example: with ErrorCount 2, the message begins "2 record(s) could not be saved".
          .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", (.Grid.ErrorCount))
        Else
          .Grid.SaveErrorMessage = Nothing
        End If
      End If

      If gridIsValid AndAlso saveSuccessful Then
        ' On success the dialog either closes with OK, reloads the same item, or resets further
        ' below. IsInitialised is cleared first, which makes RefreshGrids_MainTab reload the grid.
        If _cfg.IsCloseOnSave Then
          _cfg.DialogForm.DialogResult = DialogResult.OK
        ElseIf Not _cfg.IsResetOnSave Then
          _cfg.IsInitialised = False
          ' Copies the item ID into the spawn parameters so the refresh reopens the item that was
          ' just saved.
          _cfg.SpawnParameters.AssetServiceItemID = .AssetServiceItemID
          _cfg.Refresh()
        End If
      ElseIf gridIsValid Then
        ' After a failed save, the grid is reloaded and the stored error message is shown.
        _cfg.DataBinder.Refresh_Grid()
        If .Grid.HasError Then
          MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
        End If
      End If

      ' Reset-on-save refreshes without setting an item ID.
      If gridIsValid AndAlso saveSuccessful AndAlso _cfg.IsResetOnSave Then
        _cfg.IsInitialised = False
        _cfg.Refresh()
      End If
    End With
  End Sub

  ''' <summary>
  ''' Sets Cancel before closing so the caller sees a cancelled result.
  ''' </summary>
  Public Sub CancelButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      _cfg.DialogForm.DialogResult = DialogResult.Cancel
      _cfg.DialogForm.Close()
    End With
  End Sub

#End Region

  Friend Sub Grid_Leave(sender As Object, e As EventArgs)
    With _cfg.Fields
      ' Leaving the grid removes the current new row when that row is invalid.
      If Not .Grid.CurrentRow(False) Is Nothing AndAlso .Grid.CurrentRow(False).IsNewRow AndAlso Not Grid_RowIsValid(.Grid.CurrentRow(False)) Then
        .Grid.DeleteCurrentRow()
      End If
    End With
  End Sub

End Class
End Namespace
