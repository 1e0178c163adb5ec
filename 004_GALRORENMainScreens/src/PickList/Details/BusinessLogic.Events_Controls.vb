' Runs the pick list details screen's control events: tab changes, dialogs for adding items, the
' record status buttons, label printing, Excel export, keyboard shortcuts, item grid buttons and
' double clicks, the item status filter, and edits to header fields. Each status button reads two
' flags that should exclude each other. It then calls either the action or the undo method in the
' sibling partial file. Grid and add buttons open other screens and pass IDs from the current
' record or row through spawn parameters. Header edits set the data binder dirty and then call
' Main_RefreshControlPermissions. Inside the try blocks, failures go to SetAbortAndClose, and each
' Finally escalates to ScreenCriticalError once the abort flag is set.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Forms
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.Reporting
Imports RalnoRo.WinForms.Containers
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Grids
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Reports
Imports GALROREN.Common.Structures
Imports GALROREN.Common.DAL.RalnoRoAPI
Imports RalnoRo.WinForms.Security

Imports GALROREN.Main.Screens.PickListItem_Unexpected
Imports GALROREN.Main.Screens.StockLocation_StockCage
Imports GALROREN.Main.Screens.StockLocation_DispatchPallet
Imports GALROREN.Main.Screens.StockLocation_HandlingUnit
Imports GALROREN.Main.Screens.Details.StockLocations
Imports GALROREN.Main.Screens.Details.PickLists


Namespace PickList.Details

  Partial Public Class BusinessLogic

    ''' <summary>
    ''' Every tab switch triggers a full configuration Refresh rather than a reload limited to the
    ''' chosen tab.
    ''' </summary>
    Friend Sub TabChanged(sender As Object, e As EventArgs)
      '###UC_CUSTOM - 56ec794d-5bb0-4ef8-83ab-948409f65881 - Start
      _cfg.Refresh
      '###UC_CUSTOM - 56ec794d-5bb0-4ef8-83ab-948409f65881 - Stop
    End Sub

    ''' <summary>
    ''' Opens the plain item editor as a dialog, tied to this pick list through PickListID.
    ''' Afterwards the screen is refreshed whether the dialog was saved or cancelled. The refresh is
    ''' skipped only while the data binder is dirty, so reloaded data cannot overwrite header edits
    ''' that have not been saved.
    ''' </summary>
    Public Sub PICKLISTITEM_ADDPICKLISTITEMBUTTON_Click(sender As Object, e As EventArgs)
      '###UC_CUSTOM - d14d443e-f934-459f-be8c-cfdd0aa071b9 - Start
      Dim f As Fields = _cfg.Fields
      Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult

      ' The editor receives only the parent pick list ID, so any item it creates belongs to the
      ' record shown here.
      Dim spawnParameters As New Screens.PickListItem.Editor.SpawnParameters

      ' Populate spawn parameters
      spawnParameters.PickListID = _cfg.Fields.PickListID

      ' OpenDialog takes the editor's Configuration type plus parameters typed as
      ' ISpawnParameters, which is why the concrete parameters object is cast to that interface.
      result = App.MainForm.OpenDialog(GetType(Screens.PickListItem.Editor.Configuration), DirectCast(spawnParameters, RalnoRo.WinForms.Interfaces.ISpawnParameters))
      ' Checking the dirty flag keeps unsaved edits to the header fields alive across the dialog.
      If Not _cfg.DataBinder.IsDirty Then
        _cfg.Refresh()
      End If
      '###UC_CUSTOM - d14d443e-f934-459f-be8c-cfdd0aa071b9 - Stop
    End Sub

    ''' <summary>
    ''' Follows the same flow as the plain add button but opens the received-item editor.
    ''' RefreshState disables this button while the list is open, aborted, cancelled or complete.
    ''' </summary>
    Public Sub PICKLISTITEM_ADDPICKLISTITEM_RECEIVEDBUTTON_Click(sender As Object, e As EventArgs)
      '###UC_CUSTOM - 896b4a72-518e-412b-8ae9-5b3b920c6306 - Start
      Dim f As Fields = _cfg.Fields
      Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult

      Dim spawnParameters As New Screens.PickListItem_Received.Editor.SpawnParameters

      ' Populate spawn parameters
      spawnParameters.PickListID = _cfg.Fields.PickListID

      result = App.MainForm.OpenDialog(GetType(Screens.PickListItem_Received.Editor.Configuration), DirectCast(spawnParameters, RalnoRo.WinForms.Interfaces.ISpawnParameters))
      If Not _cfg.DataBinder.IsDirty Then
        _cfg.Refresh()
      End If
      '###UC_CUSTOM - 896b4a72-518e-412b-8ae9-5b3b920c6306 - Stop
    End Sub

    ''' <summary>
    ''' Follows the same flow with the unexpected-item editor and IsUnexpected set to True. Unlike
    ''' the two add buttons above, this one refreshes only when the dialog result calls for it.
    ''' </summary>
    Public Sub PICKLISTITEM_ADDPICKLISTITEM_UNEXPECTEDBUTTON_Click(sender As Object, e As EventArgs)
      '###UC_CUSTOM - 07917121-f5d2-4c33-a49f-a7c207bb9dee - Start
      Dim f As Fields = _cfg.Fields
      Dim result As RalnoRo.WinForms.Layout.Screens.ScreenResult

      Dim spawnParameters As New Screens.PickListItem_Unexpected.Editor.SpawnParameters

      ' Populate spawn parameters
      spawnParameters.IsUnexpected = True
      spawnParameters.PickListID = _cfg.Fields.PickListID

      result = App.MainForm.OpenDialog(GetType(Screens.PickListItem_Unexpected.Editor.Configuration), DirectCast(spawnParameters, RalnoRo.WinForms.Interfaces.ISpawnParameters))
      If Not _cfg.DataBinder.IsDirty Then
        ' A Cancel result skips the refresh unless the result reports row-version validation. For
        ' example, Cancel with HasRowVersionValidation False leaves the screen alone, Cancel with
        ' it True refreshes, and any non-Cancel result refreshes.
        If result.Result <> Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation Then
          _cfg.Refresh()
        End If
      End If
      '###UC_CUSTOM - 07917121-f5d2-4c33-a49f-a7c207bb9dee - Stop
    End Sub


    ''' <summary>
    ''' One button both cancels the list and undoes a cancel. BoolCount counts how many of the two
    ''' flags are True, and only a count of exactly one leads to an action. For example,
    ''' IsNotCancelled True with IsCancelled False gives 1 and calls PickList_Cancel. Both False
    ''' gives 0 and produces the "no valid action" message. Both True gives 2 and produces the "more
    ''' than one" message.
    ''' </summary>
    Public Sub PickList_CancelButton_Click(sender As Object, e As EventArgs)
      '###UC_CUSTOM - e9517e07-b3f5-4a47-b08f-dccc12fa12af - Start
      With _cfg.Fields
        Dim a_IsNotCancelled As Boolean = .IsNotCancelled.Value
        Dim b_IsCancelled As Boolean = .IsCancelled.Value
        Dim actionCount As Integer = GeneralHelpers.BoolCount(a_IsNotCancelled, b_IsCancelled)

        ' When the flags are inconsistent, neither action runs. The problem is logged as a screen
        ' runtime error and also shown to the user.
        If actionCount <> 1 Then
          Dim message As String = String.Empty
          If actionCount = 0 Then message = "There is no valid action for this button"
          If actionCount > 1 Then message = "There is more than one valid action for this button"
          MainForm.LogScreenRuntimeError(message)

          MessageBoxHelper.ShowOK(message, False)
          Return
        End If

        ' The count check above guarantees that exactly one of these two lines fires.
        If a_IsNotCancelled Then _cfg.BusinessLogic.PickList_Cancel()
        If b_IsCancelled Then _cfg.BusinessLogic.PickList_Cancel_Undo()
      End With
      '###UC_CUSTOM - e9517e07-b3f5-4a47-b08f-dccc12fa12af - Stop
    End Sub

    ''' <summary>
    ''' Uses the same toggle pattern as the cancel button: IsNotAborted leads to PickList_Abort and
    ''' IsAborted leads to PickList_Abort_Undo.
    ''' </summary>
    Public Sub PickList_AbortButton_Click(sender As Object, e As EventArgs)
      '###UC_CUSTOM - bece4e74-f830-4ff0-89da-46d8ef7cbff4 - Start
      With _cfg.Fields
        Dim a_IsNotAborted As Boolean = .IsNotAborted.Value
        Dim b_IsAborted As Boolean = .IsAborted.Value
        Dim actionCount As Integer = GeneralHelpers.BoolCount(a_IsNotAborted, b_IsAborted)

        If actionCount <> 1 Then
          Dim message As String = String.Empty
          If actionCount = 0 Then message = "There is no valid action for this button"
          If actionCount > 1 Then message = "There is more than one valid action for this button"
          MainForm.LogScreenRuntimeError(message)

          MessageBoxHelper.ShowOK(message, False)
          Return
        End If

        If a_IsNotAborted Then _cfg.BusinessLogic.PickList_Abort()
        If b_IsAborted Then _cfg.BusinessLogic.PickList_Abort_Undo()
      End With
      '###UC_CUSTOM - bece4e74-f830-4ff0-89da-46d8ef7cbff4 - Stop
    End Sub

    ''' <summary>
    ''' The two flags here are IsOpen and IsOutbound. An open list is confirmed, and an outbound
    ''' list has its confirmation undone through PickListConfirm_Undo. A list that is neither, or
    ''' both, gets the error message instead.
    ''' </summary>
    Public Sub PickList_ConfirmButton_Click(sender As Object, e As EventArgs)
      '###UC_CUSTOM - 1f6b7b1e-0b00-48b4-aa62-b999f087437c - Start
      With _cfg.Fields
        Dim a_IsOpen As Boolean = .IsOpen.Value
        Dim b_IsOutbound As Boolean = .IsOutbound.Value
        Dim actionCount As Integer = GeneralHelpers.BoolCount(a_IsOpen, b_IsOutbound)

        If actionCount <> 1 Then
          Dim message As String = String.Empty
          If actionCount = 0 Then message = "There is no valid action for this button"
          If actionCount > 1 Then message = "There is more than one valid action for this button"
          MainForm.LogScreenRuntimeError(message)

          MessageBoxHelper.ShowOK(message, False)
          Return
        End If

        If a_IsOpen Then _cfg.BusinessLogic.PickList_Confirm()
        If b_IsOutbound Then _cfg.BusinessLogic.PickListConfirm_Undo()
      End With
      '###UC_CUSTOM - 1f6b7b1e-0b00-48b4-aa62-b999f087437c - Stop
    End Sub

    ''' <summary>
    ''' Uses the same toggle pattern: IsNotComplete completes the list and IsComplete undoes
    ''' completion.
    ''' </summary>
    Public Sub PickList_CompleteButton_Click(sender As Object, e As EventArgs)
      '###UC_CUSTOM - a1db5f5e-9848-4d0d-be97-62ebf54dd610 - Start
      With _cfg.Fields
        Dim a_IsNotComplete As Boolean = .IsNotComplete.Value
        Dim b_IsComplete As Boolean = .IsComplete.Value
        Dim actionCount As Integer = GeneralHelpers.BoolCount(a_IsNotComplete, b_IsComplete)

        If actionCount <> 1 Then
          Dim message As String = String.Empty
          If actionCount = 0 Then message = "There is no valid action for this button"
          If actionCount > 1 Then message = "There is more than one valid action for this button"
          MainForm.LogScreenRuntimeError(message)

          MessageBoxHelper.ShowOK(message, False)
          Return
        End If

        If a_IsNotComplete Then _cfg.BusinessLogic.PickList_Complete()
        If b_IsComplete Then _cfg.BusinessLogic.PickList_Complete_Undo()
      End With
      '###UC_CUSTOM - a1db5f5e-9848-4d0d-be97-62ebf54dd610 - Stop
    End Sub

    ''' <summary>
    ''' Hands the work to CustomMethods and keeps the returned result on the configuration. A
    ''' message box appears only when that result reports HasMessage.
    ''' </summary>
    Public Sub PrintLabelButton_Click(sender As Object, e As EventArgs)
      '###UC_CUSTOM - 4f6438f2-1496-4b92-9a5e-2e6d93db3b78 - Start
      Dim f As Fields = _cfg.Fields

      Try
        _cfg.CustomMethodResult = _cfg.CustomMethods.PrintLabelButton_Click(sender, e)
        If _cfg.CustomMethodResult.HasMessage _
          Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
      Catch ex As Exception
        ' An exception here is only logged. The screen is not flagged to abort, so the
        ' Finally-based escalation used by the other handlers does not apply.
        MainForm.LogCustomMethodException(ex)
      End Try

      '###UC_CUSTOM - 4f6438f2-1496-4b92-9a5e-2e6d93db3b78 - Stop
    End Sub

    ''' <summary>
    ''' Builds an Excel report of this list's items filtered by PickListID and titles it from the
    ''' reference text box. For example, the reference PL100 gives "PL100 Transfer Items Report".
    ''' </summary>
    Public Sub PickListItem_ExportPickListItemListButton_Click(sender As Object, e As EventArgs)
      '###UC_CUSTOM - 13777665-2e36-4cd7-9dd5-250342356589 - Start
      Dim f As Fields = _cfg.Fields
      Dim excelReportHelper As RalnoRo.Reporting.Helpers.ReportHelper

      Try
        excelReportHelper = New RalnoRo.Reporting.Helpers.ReportHelper(New GALROREN.Common.Reports.PickListItem.Excel.Report($"{f.PickListRefTextBox.Value} Transfer Items Report", f.PickListID))
        ' OpenAsExcel reports failure by returning False rather than throwing, so its ErrorMessage
        ' has to be shown explicitly.
        If Not excelReportHelper.OpenAsExcel(Nothing, Nothing) Then
          MessageBoxHelper.ShowOK(excelReportHelper.ErrorMessage, False)
        End If
      Catch ce As CacheItemException
        ' A cache failure is logged and its user message is shown. Any other exception is logged
        ' and its message shown.
        MainForm.LogCustomMethodException(ce)
        MessageBoxHelper.ShowOK(ce.UserErrorMessage, False)
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex)
        MessageBoxHelper.ShowOK(ex.Message)
      End Try
      '###UC_CUSTOM - 13777665-2e36-4cd7-9dd5-250342356589 - Stop
    End Sub

    ''' <summary>
    ''' Maps keyboard shortcuts. F7 and F8 move focus between controls. F12 and F11 only focus the
    ''' Save and Cancel buttons, while Alt+S and Alt+C also press them. All four of those apply only
    ''' when the Main tab is selected.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
      Try
        With _cfg
          '###UC_AFTERKEYDOWN - 6b199f1e-0a25-45b7-baf0-f748b98def18 - Start

          If e.KeyCode = Keys.F7 Then
            ' The second argument chooses the direction: False for F7 and True for F8.
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

          ElseIf e.KeyCode = Keys.F8 Then
            _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

          ElseIf e.KeyCode = Keys.F12 Then
            If _cfg.Fields.Tabs.SelectedTab = "Main" Then
              _cfg.Fields.MainSaveButton.Select()
            End If

          ElseIf e.Alt And e.KeyCode = Keys.S Then
            ' This requires the Save button's current permission to be Available, so the shortcut
            ' cannot save while the button itself is disabled. Main_RefreshControlPermissions
            ' disables it when the data is clean or invalid.
            If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Available AndAlso _cfg.Fields.Tabs.SelectedTab = "Main" Then
              _cfg.Fields.MainSaveButton.Select()
              ' Passing Nothing for sender and e works because MainSaveButton_Click reads neither.
              ' That method checks the same permission again before saving.
              _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
            End If

          ElseIf e.KeyCode = Keys.F11 Then
            If _cfg.Fields.Tabs.SelectedTab = "Main" Then
              _cfg.Fields.MainCancelButton.Select()
            End If

          ElseIf e.Alt And e.KeyCode = Keys.C Then
            ' Applies the same permission and tab gate to cancelling. CancelButton_Click either
            ' closes a new record or refreshes an existing one.
            If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Available AndAlso _cfg.Fields.Tabs.SelectedTab = "Main" Then
              _cfg.Fields.MainCancelButton.Select()
              _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If

          End If
          '###UC_AFTERKEYDOWN - 6b199f1e-0a25-45b7-baf0-f748b98def18 - Stop

        End With

      Catch defEx As ScreenDataException
        ' A ScreenDataException supplies its message, parameter text and user message for the
        ' abort. Any other exception passes only itself.
        _cfg.SetAbortAndClose(defEx, defEx.Message, defEx.ParameterText, defEx.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Finally
        ' Finally runs on success as well. The IsAbortAndClose flag alone decides whether the
        ' screen is escalated as a critical error.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' The item grid is refreshed only when no screen-wide tab filter refresh is running and no
    ''' filter event is pending. With valid filters, the grid is initialised on first use, its menu
    ''' permissions are recomputed, and its data reloads when needed. With invalid filters, the grid
    ''' is cleared and disabled.
    ''' </summary>
    Public Sub RefreshGrids_PickListItemTab(sender As Object, e As EventArgs)
      If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub
      ' The tally is raised by the status filter handler while it clears cached rows. That handler
      ' calls this method itself once the tally is lowered again.
      If _cfg.TabFilterEventTally.HasEvents Then Exit Sub
      If _cfg.DataBinder.PickListItemTabFilters_IsValid Then
        If Not _cfg.Fields.PickListItemGrid.IsInitialised Then _cfg.Fields.PickListItemGrid.Initialise()
        _cfg.BusinessLogic.RefreshState_PickListItemGrid
        ' Any one of these conditions forces a reload: the screen is not yet initialised, the grid
        ' is dirty, or the grid's cached data is not valid. An initialised screen with a clean
        ' grid and valid data keeps its rows.
        If (Not _cfg.IsInitialised) OrElse _cfg.Fields.PickListItemGrid.IsDirty OrElse (Not PickListItemGrid_DATA.IsValid) Then
          _cfg.DataBinder.Refresh_PickListItemGrid
          ' Re-enables the grid after a reload, lifting the Disabled dependency that the
          ' invalid-filter branch may have set.
          _cfg.Fields.PickListItemGrid.ControlPermissions.DependencyPermissionType = PermissionType.Available
        End If
      Else
        ' When the filters are invalid, the grid's rows are removed and the grid is disabled.
        ' Nothing is loaded until the filters become valid again.
        _cfg.Fields.PickListItemGrid.Clear
        _cfg.Fields.PickListItemGrid.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
      End If
    End Sub

    ''' <summary>
    ''' Applies the same lazy initialise and conditional reload to the movements grid. This grid has
    ''' no filter guards and is never cleared or disabled here.
    ''' </summary>
    Public Sub RefreshGrids_StockLocationMovementTab(sender As Object, e As EventArgs)
      If Not _cfg.Fields.StockLocationMovementGrid.IsInitialised Then _cfg.Fields.StockLocationMovementGrid.Initialise()
      If (Not _cfg.IsInitialised) OrElse _cfg.Fields.StockLocationMovementGrid.IsDirty OrElse (Not StockLocationMovementGrid_DATA.IsValid) Then
        _cfg.DataBinder.Refresh_StockLocationMovementGrid
        _cfg.Fields.StockLocationMovementGrid.ControlPermissions.DependencyPermissionType = PermissionType.Available
      End If
    End Sub

    ''' <summary>
    ''' Recomputes the permissions of dropdown menu items 0 to 3 in the item grid from the current
    ''' record state. Each item is reset, then disabled by any matching flag, then applied. Items 0
    ''' and 1 are disabled when the list is aborted, cancelled, complete, inbound or outbound. Item
    ''' 2 is disabled when it is aborted, cancelled, complete or open. Item 3 is disabled when it is
    ''' aborted, cancelled or complete. For example, a list that is only open keeps items 0, 1 and 3
    ''' and loses item 2.
    ''' </summary>
    Public Sub RefreshState_PickListItemGrid()
      Dim f As Fields
      Dim gridState As State

      Try
        f = _cfg.Fields
        gridState = GetState()
        ' Resetting first is needed because the rules below can only set Disabled. Without the
        ' reset, a disable from an earlier state would persist after the state changed.
        f.PickListItemGrid.ControlPermissions.ResetState
        Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.ResetState
        Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.ResetState
        Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.ResetState
        Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(3).ControlPermissions.ResetState
        If gridState.IsAborted Then Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.StatePermissionType = PermissionType.Disabled
        If gridState.IsCancelled Then Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.StatePermissionType = PermissionType.Disabled
        If gridState.IsComplete Then Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.StatePermissionType = PermissionType.Disabled
        If gridState.IsInbound Then Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.StatePermissionType = PermissionType.Disabled
        If gridState.IsOutbound Then Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.StatePermissionType = PermissionType.Disabled
        If gridState.IsAborted Then Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.StatePermissionType = PermissionType.Disabled
        If gridState.IsCancelled Then Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.StatePermissionType = PermissionType.Disabled
        If gridState.IsComplete Then Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.StatePermissionType = PermissionType.Disabled
        If gridState.IsInbound Then Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.StatePermissionType = PermissionType.Disabled
        If gridState.IsOutbound Then Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.StatePermissionType = PermissionType.Disabled
        If gridState.IsAborted Then Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.StatePermissionType = PermissionType.Disabled
        If gridState.IsCancelled Then Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.StatePermissionType = PermissionType.Disabled
        If gridState.IsComplete Then Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.StatePermissionType = PermissionType.Disabled
        If gridState.IsOpen Then Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.StatePermissionType = PermissionType.Disabled
        If gridState.IsAborted Then Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(3).ControlPermissions.StatePermissionType = PermissionType.Disabled
        If gridState.IsCancelled Then Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(3).ControlPermissions.StatePermissionType = PermissionType.Disabled
        If gridState.IsComplete Then Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(3).ControlPermissions.StatePermissionType = PermissionType.Disabled
        ' State values are set first and applied last, the same reset, set and apply order that
        ' RefreshState uses.
        Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.ApplyPermissionType
        Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.ApplyPermissionType
        Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(2).ControlPermissions.ApplyPermissionType
        Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(3).ControlPermissions.ApplyPermissionType

      Catch defEx As ScreenDataException
        _cfg.SetAbortAndClose(defEx, defEx.Message, defEx.ParameterText, defEx.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try

    End Sub

    ''' <summary>
    ''' Routes a grid button by its name string. The first four names run row-level abort and
    ''' missing actions and their undos. The rest open detail screens for the row's stock location
    ''' or sales order. A name that matches no case does nothing.
    ''' </summary>
    Public Sub PickListItemGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

      With _cfg.Fields
        Select Case buttonName

          Case "PICKLISTITEMGRID_PICKLISTITEM_ABORTBUTTON"
            _cfg.BusinessLogic.PickListItem_Abort(row)
          Case "PICKLISTITEMGRID_PICKLISTITEM_ABORT_UNDOBUTTON"
            _cfg.BusinessLogic.PickListItem_Abort_Undo(row)
          Case "PICKLISTITEMGRID_PICKLISTITEM_MISSINGBUTTON"
            _cfg.BusinessLogic.PickListItem_Missing(row)
          Case "PICKLISTITEMGRID_PICKLISTITEM_MISSING_UNDOBUTTON"
            _cfg.BusinessLogic.PickListItem_Missing_Undo(row)

          Case "PICKLISTITEMGRID_EDITSTOCKLOCATION_HANDLINGUNITBUTTON"

            ' Rows whose PickListID cell is Nothing open no screen. The check reads PickListID,
            ' while the ID passed on comes from ItemStockLocationID.
            If row.Value(Fields.PickListItemGrid_Columns.PickListID) Is Nothing Then Exit Sub

            Dim spawnParameters As New Screens.StockLocation_HandlingUnit.Details.SpawnParameters

            ' DirectCast succeeds only if the cell holds a boxed Integer or Nothing. A value of
            ' any other type throws InvalidCastException, and no handler in this method catches
            ' it.
            spawnParameters.StockLocationID = DirectCast(row.Value(Fields.PickListItemGrid_Columns.ItemStockLocationID), System.Nullable(Of Integer))

            App.MainForm.OpenScreen(GetType(Screens.StockLocation_HandlingUnit.Details.Configuration), DirectCast(spawnParameters, RalnoRo.WinForms.Interfaces.ISpawnParameters), False)

          Case "PICKLISTITEMGRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON"

            ' Applies the same PickListID guard and stock location ID handover, this time for the
            ' stock cage details screen.
            If row.Value(Fields.PickListItemGrid_Columns.PickListID) Is Nothing Then Exit Sub

            Dim spawnParameters As New Screens.StockLocation_StockCage.Details.SpawnParameters

            spawnParameters.StockLocationID = DirectCast(row.Value(Fields.PickListItemGrid_Columns.ItemStockLocationID), System.Nullable(Of Integer))

            App.MainForm.OpenScreen(GetType(Screens.StockLocation_StockCage.Details.Configuration), DirectCast(spawnParameters, RalnoRo.WinForms.Interfaces.ISpawnParameters), False)

          Case "PICKLISTITEMGRID_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON"

            ' Applies the same guard and handover for the dispatch pallet details screen.
            If row.Value(Fields.PickListItemGrid_Columns.PickListID) Is Nothing Then Exit Sub

            Dim spawnParameters As New Screens.StockLocation_DispatchPallet.Details.SpawnParameters

            spawnParameters.StockLocationID = DirectCast(row.Value(Fields.PickListItemGrid_Columns.ItemStockLocationID), System.Nullable(Of Integer))

            App.MainForm.OpenScreen(GetType(Screens.StockLocation_DispatchPallet.Details.Configuration), DirectCast(spawnParameters, RalnoRo.WinForms.Interfaces.ISpawnParameters), False)

          Case "PICKLISTITEMGRID_EDITSALESORDERBUTTON"

            ' The sales order screen receives the row's SalesOrderID together with the
            ' IsStockLocation_DeliveryPalletTab flag set to True.
            If row.Value(Fields.PickListItemGrid_Columns.PickListID) Is Nothing Then Exit Sub

            Dim spawnParameters As New Screens.SalesOrder.Details.SpawnParameters
            spawnParameters.IsStockLocation_DeliveryPalletTab = True
            spawnParameters.SalesOrderID = DirectCast(row.Value(Fields.PickListItemGrid_Columns.SalesOrderID), System.Nullable(Of Integer))

            App.MainForm.OpenScreen(GetType(Screens.SalesOrder.Details.Configuration), DirectCast(spawnParameters, RalnoRo.WinForms.Interfaces.ISpawnParameters), False)

        End Select
      End With

    End Sub

    ''' <summary>
    ''' A double click behaves like the stock cage edit button, but only under two conditions.
    ''' Dropdown item 5 must be Available, or DataActionOnly on an item that is neither a data
    ''' action nor modal. The row's IsStockCage value must also be True. CBool turns a Nothing cell
    ''' into False, so rows without the flag ignore the double click.
    ''' </summary>
    Friend Sub PickListItemGrid_RowDoubleClick(sender As Object, row As GridRow)
      With _cfg.Fields
        If (Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(5).ControlPermissions.CurrentPermissionType = PermissionType.Available OrElse (Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(5).ControlPermissions.CurrentPermissionType = PermissionType.DataActionOnly AndAlso Not Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(5).IsDataAction AndAlso Not Fields.PickListItemGrid_Columns.GridDropdownButton.DropDownButtonMenuItems(5).ControlPermissions.IsModal)) AndAlso CBool(row.Value(Fields.PickListItemGrid_Columns.IsStockCage)) Then
          PickListItemGrid_ButtonClick(sender, "PICKLISTITEMGRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON", row)
        End If
      End With
    End Sub

    ''' <summary>
    ''' Changing the item status filter discards the grid's cached data and then reloads the grid
    ''' once. The increment and decrement around the clear mark a filter event as in progress, which
    ''' RefreshGrids_PickListItemTab checks through HasEvents.
    ''' </summary>
    Public Sub PickListItem_PickListItemStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try

        With _cfg.Fields
          _cfg.TabFilterEventTally.Increment

          ' With CacheItem set to Nothing, GetState also reports the grid as having no data, so
          ' the export button stays disabled until rows are loaded again.
          PickListItemGrid_DATA.CacheItem = Nothing

          _cfg.TabFilterEventTally.Decrement
          _cfg.BusinessLogic.RefreshGrids_PickListItemTab(sender, e)

        End With

      Catch defEx As ScreenDataException
        _cfg.SetAbortAndClose(defEx, defEx.Message, defEx.ParameterText, defEx.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Choosing a from-location clears the dependent stock location and reloads its list for the
    ''' new location. Clearing the location instead leaves the stock location combo DataFieldOnly.
    ''' Either way, the screen is marked dirty and the permissions are recomputed.
    ''' </summary>
    Public Sub FromLocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try

        With _cfg.Fields
          ' Clearing first stops a stock location that belongs to the previous location from
          ' staying selected.
          .FromStockLocationIDComboBox.SelectedValue = Nothing
          If .FromLocationIDComboBox.SelectedValue IsNot Nothing Then
            _cfg.Fields.FromStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Available
            ' The first argument is True only while the record is new, meaning PickListID has no
            ' value. The list is filtered by the location just selected.
            SCREENDATA.FromStockLocationIDComboBox_CACHEITEM = APSV.DataLayer.StockLocation_StockLocationList.Get(Not _cfg.Fields.PickListID.HasValue, _cfg.Fields.FromLocationIDComboBox.SelectedValue, Nothing, False, Nothing, Nothing)
            ' A failed load throws ScreenDataException. The Catch below turns it into an abort and
            ' close of the screen.
            If Not SCREENDATA.FromStockLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.FromStockLocationIDComboBox_CACHEITEM, False, False)
            ' Events are suppressed around Initialize, so filling the combo does not run
            ' FromStockLocationIDComboBox_SelectedValueChanged part way through the load.
            WFSV.IsSuppressEvents = True
            _cfg.Fields.FromStockLocationIDComboBox.Initialize(SCREENDATA.FromStockLocationIDComboBox_CACHEITEM.Data, Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONID, Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)
            WFSV.IsSuppressEvents = False

          Else
            _cfg.Fields.FromStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.DataFieldOnly
          End If

          ' The dirty flag is set in both branches. Main_RefreshControlPermissions reads it to
          ' lock the rest of the application and to decide whether Save is enabled.
          _cfg.DataBinder.IsDirty = True

          ' Save becomes Available only once Main_IsValid sees all four location combos filled.
          Main_RefreshControlPermissions(UserInteractionType.ControlAction, Nothing)

        End With

      Catch defEx As ScreenDataException
        _cfg.SetAbortAndClose(defEx, defEx.Message, defEx.ParameterText, defEx.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Every text change marks the record dirty and recomputes permissions. The first keystroke is
    ''' enough to lock the other windows.
    ''' </summary>
    Public Sub NotesTextBox_TextChanged(sender As Object, e As EventArgs)
      Try

        With _cfg.Fields

          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(UserInteractionType.ControlAction, Nothing)

        End With

      Catch defEx As ScreenDataException
        _cfg.SetAbortAndClose(defEx, defEx.Message, defEx.ParameterText, defEx.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Mirrors the from-location handler for the destination: it clears the destination stock
    ''' location, reloads that list for the chosen location or restricts it, then marks the screen
    ''' dirty.
    ''' </summary>
    Public Sub ToLocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try

        With _cfg.Fields
          .ToStockLocationIDComboBox.SelectedValue = Nothing
          If .ToLocationIDComboBox.SelectedValue IsNot Nothing Then
            _cfg.Fields.ToStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Available
            SCREENDATA.ToStockLocationIDComboBox_CACHEITEM = APSV.DataLayer.StockLocation_StockLocationList.Get(Not _cfg.Fields.PickListID.HasValue, _cfg.Fields.ToLocationIDComboBox.SelectedValue, Nothing, False, Nothing, Nothing)
            If Not SCREENDATA.ToStockLocationIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ToStockLocationIDComboBox_CACHEITEM, False, False)
            WFSV.IsSuppressEvents = True
            _cfg.Fields.ToStockLocationIDComboBox.Initialize(SCREENDATA.ToStockLocationIDComboBox_CACHEITEM.Data, Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONID, Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)
            WFSV.IsSuppressEvents = False

          Else
            _cfg.Fields.ToStockLocationIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.DataFieldOnly
          End If

          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(UserInteractionType.ControlAction, Nothing)

        End With

      Catch defEx As ScreenDataException
        _cfg.SetAbortAndClose(defEx, defEx.Message, defEx.ParameterText, defEx.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Treats vehicle registration edits like notes edits: the screen is marked dirty and
    ''' permissions are recomputed.
    ''' </summary>
    Public Sub VehicleRegTextBox_TextChanged(sender As Object, e As EventArgs)
      Try

        With _cfg.Fields

          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(UserInteractionType.ControlAction, Nothing)

        End With

      Catch defEx As ScreenDataException
        _cfg.SetAbortAndClose(defEx, defEx.Message, defEx.ParameterText, defEx.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Selecting a from stock location only marks the screen dirty. The new value counts toward
    ''' Main_IsValid at the next permission refresh.
    ''' </summary>
    Public Sub FromStockLocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try

        With _cfg.Fields

          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(UserInteractionType.ControlAction, Nothing)

        End With

      Catch defEx As ScreenDataException
        _cfg.SetAbortAndClose(defEx, defEx.Message, defEx.ParameterText, defEx.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Handles the destination stock location the same way. It is also reached after the
    ''' to-location handler sets this combo to Nothing, unless events are suppressed at that point.
    ''' </summary>
    Public Sub ToStockLocationIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try

        With _cfg.Fields

          _cfg.DataBinder.IsDirty = True

          Main_RefreshControlPermissions(UserInteractionType.ControlAction, Nothing)

        End With

      Catch defEx As ScreenDataException
        _cfg.SetAbortAndClose(defEx, defEx.Message, defEx.ParameterText, defEx.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub


  End Class

End Namespace
