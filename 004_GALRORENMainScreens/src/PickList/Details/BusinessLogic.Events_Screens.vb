' Works out which controls on the pick list screen are usable and carries out the record's status
' actions. Main_RefreshControlPermissions turns the data binder's dirty flag into an
' application-wide modal lock and gates Save and Cancel. RefreshState takes a State snapshot
' through GetState and applies disable rules to each control in reset, set and apply order. The
' save and cancel handlers go through the data binder. Each status or item action calls one data
' layer procedure with an undo flag, reports failures and then refreshes the configuration.
' Traffic light colours and tab captions come from the loaded record.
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

Imports GALROREN.Main.Screens.PickList.Editor
Imports GALROREN.Main.Screens.StockLocation_StockCage
Imports GALROREN.Main.Screens.StockLocation_DispatchPallet
Imports GALROREN.Main.Screens.StockLocation_HandlingUnit
Imports GALROREN.Main.Screens.Details.StockLocations
Imports GALROREN.Main.Screens.Details.PickLists


Namespace PickList.Details

  Partial Public Class BusinessLogic

    ''' <summary>
    ''' Holds the last dirty value that was pushed to the application. Global lock changes happen
    ''' only when the flag flips. It starts False, so a first call on clean data changes nothing
    ''' globally.
    ''' </summary>
    Private _lastIsDirty As Boolean

    ''' <summary>
    ''' Recomputes the permissions that depend on unsaved changes. When the dirty flag flips, it
    ''' changes the main form's IsModal, the other windows, the menus, the non-Main tabs and the
    ''' status buttons together. On every call, it sets Save from the dirty and valid flags and
    ''' Cancel from the dirty flag and whether the record is new.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(interactionType As UserInteractionType, Optional gridName As String = Nothing)
      Dim screenPermissionType As PermissionType
      Dim buttonPermissionType As PermissionType

      With _cfg.Fields
        Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
        Dim isValid As Boolean = True

        If Not Main_IsValid() Then isValid = False

        ' For example, on the first edit isDirty is True and _lastIsDirty is False. The app
        ' becomes modal, other windows, menus and the non-Main tabs go DataFieldOnly, and the
        ' status buttons go Disabled. Later edits skip this block. The first call after the binder
        ' is clean again restores Available.
        If isDirty <> _lastIsDirty Then
          _lastIsDirty = isDirty
          App.MainForm.IsModal = isDirty
          If isDirty Then
            screenPermissionType = PermissionType.DataFieldOnly
            buttonPermissionType = PermissionType.Disabled
          Else
            screenPermissionType = PermissionType.Available
            buttonPermissionType = PermissionType.Available
          End If
          App.MainForm.SetNonActiveWindows(screenPermissionType)
          App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = screenPermissionType
          App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = screenPermissionType
          ' Main is excluded so that the tab being edited stays usable while the other tabs are
          ' locked.
          SetScreenTabModalPermissionType("Main", screenPermissionType)
          .PickList_CancelButton.ControlPermissions.ModalPermissionType = buttonPermissionType
          .PickList_AbortButton.ControlPermissions.ModalPermissionType = buttonPermissionType
          .PickList_ConfirmButton.ControlPermissions.ModalPermissionType = buttonPermissionType
          .PickList_CompleteButton.ControlPermissions.ModalPermissionType = buttonPermissionType
          .PrintLabelButton.ControlPermissions.ModalPermissionType = buttonPermissionType
        End If

        ' Save requires both conditions. For example, a dirty record with no destination stock
        ' location keeps Save disabled.
        If isDirty AndAlso isValid Then
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Available
        Else
          .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ' A new record, with no PickListID, keeps Cancel available even when clean, because
        ' CancelButton_Click then closes the screen.
        If isDirty OrElse .PickListID Is Nothing Then
          .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Available
        Else
          .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If
      End With
    End Sub

    ''' <summary>
    ''' Gives every screen tab except the named one the modal permission type. A name that matches
    ''' none of the three tabs sets all of them.
    ''' </summary>
    Friend Sub SetScreenTabModalPermissionType(excludeScreenTab As String, modalPermissionType As PermissionType)
      With _cfg.Fields
        If excludeScreenTab <> "Main" Then .MainTab.ControlPermissions.ModalPermissionType = modalPermissionType
        If excludeScreenTab <> "PickListItem" Then .PickListItemTab.ControlPermissions.ModalPermissionType = modalPermissionType
        If excludeScreenTab <> "StockLocationMovement" Then .StockLocationMovementTab.ControlPermissions.ModalPermissionType = modalPermissionType
      End With
    End Sub

    ''' <summary>
    ''' A record is valid only when all four location combos have a value. The ElseIf chain stops at
    ''' the first empty combo, but the result is the same whichever one is empty.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
      Dim isValid As Boolean

      With _cfg.Fields
        If Not .FromLocationIDComboBox.SelectedValue.HasValue Then
          isValid = False
        ElseIf Not .ToLocationIDComboBox.SelectedValue.HasValue Then
          isValid = False
        ElseIf Not .FromStockLocationIDComboBox.SelectedValue.HasValue Then
          isValid = False
        ElseIf Not .ToStockLocationIDComboBox.SelectedValue.HasValue Then
          isValid = False
        Else
          isValid = True
        End If
      End With

      Return isValid
    End Function

    ''' <summary>
    ''' Builds the State snapshot from the fields. The arguments are positional and must follow the
    ''' State constructor's parameter order. HasPickListItem is tested against False and against
    ''' True separately, giving two flags rather than one flag and its negation. The fourth argument
    ''' is True when the item grid's cache item is Nothing or holds empty data.
    ''' </summary>
    Protected Function GetState() As State
      With _cfg.Fields
        Return New State(Not .PickListID.HasValue,
                         .PickListID.HasValue,
                         GeneralHelpers.ExactMatch(.HasPickListItem, False),
                         PickListItemGrid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(PickListItemGrid_DATA.CacheItem.Data),
                         GeneralHelpers.ExactMatch(.HasPickListItem, True),
                         GeneralHelpers.ExactMatch(.IsAborted, True),
                         GeneralHelpers.ExactMatch(.IsCancelled, True),
                         GeneralHelpers.ExactMatch(.IsComplete, True),
                         GeneralHelpers.ExactMatch(.IsInbound, True),
                         GeneralHelpers.ExactMatch(.IsLocked, True),
                         GeneralHelpers.ExactMatch(.IsOpen, True),
                         GeneralHelpers.ExactMatch(.IsOutbound, True))
      End With
    End Function

    ''' <summary>
    ''' Rebuilds the state-driven permissions of the tabs, header fields and buttons, and is skipped
    ''' while a tab filter refresh is running. Every control is reset, then restricted by any
    ''' matching state flag, then applied. No rule sets Available, so the restrictions add up. For
    ''' example, Cancel stays enabled only on an existing, unlocked list with no items that is not
    ''' aborted, complete, inbound or outbound. A cancelled list keeps the button, so the cancel can
    ''' be undone.
    ''' </summary>
    Public Sub RefreshState()
      Dim f As Fields

      Try
        If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub
        f = _cfg.Fields
        ' The snapshot is stored in _currentState, which the CurrentState property exposes.
        _currentState = GetState()
        f.MainTab.ControlPermissions.ResetState
        f.PickListItemTab.ControlPermissions.ResetState
        f.StockLocationMovementTab.ControlPermissions.ResetState
        If f.Tabs.SelectedTab = f.MainTab.Name Then f.MainTab.ControlPermissions.ResetState
        If f.Tabs.SelectedTab = f.MainTab.Name Then f.MainSaveButton.ControlPermissions.ResetState
        If f.Tabs.SelectedTab = f.PickListItemTab.Name Then f.PickListItemTab.ControlPermissions.ResetState
        If f.Tabs.SelectedTab = f.StockLocationMovementTab.Name Then f.StockLocationMovementTab.ControlPermissions.ResetState
        f.FromLocationIDComboBox.ControlPermissions.ResetState
        f.NotesTextBox.ControlPermissions.ResetState
        f.ToLocationIDComboBox.ControlPermissions.ResetState
        f.VehicleRegTextBox.ControlPermissions.ResetState
        f.FromStockLocationIDComboBox.ControlPermissions.ResetState
        f.ToStockLocationIDComboBox.ControlPermissions.ResetState
        f.PickListItem_PickListItemStatusIDFilterComboBox.ControlPermissions.ResetState
        f.PickList_CancelButton.ControlPermissions.ResetState
        f.PickList_AbortButton.ControlPermissions.ResetState
        f.PickList_ConfirmButton.ControlPermissions.ResetState
        f.PickList_CompleteButton.ControlPermissions.ResetState
        f.PrintLabelButton.ControlPermissions.ResetState
        f.PickListItem_AddPickListItemButton.ControlPermissions.ResetState
        f.PickListItem_AddPickListItem_ReceivedButton.ControlPermissions.ResetState
        f.PickListItem_AddPickListItem_UnexpectedButton.ControlPermissions.ResetState
        f.PickListItem_ExportPickListItemListButton.ControlPermissions.ResetState
        ' Once a record is saved, or is aborted, cancelled or complete, its from and to locations
        ' can no longer be changed. Notes and vehicle registration are locked only in the three
        ' terminal states.
        If _currentState.Edit Then f.FromLocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.IsAborted Then f.FromLocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.IsCancelled Then f.FromLocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.IsComplete Then f.FromLocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.Edit Then f.FromStockLocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.IsAborted Then f.FromStockLocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.IsCancelled Then f.FromStockLocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.IsComplete Then f.FromStockLocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.IsAborted Then f.NotesTextBox.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.IsCancelled Then f.NotesTextBox.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.IsComplete Then f.NotesTextBox.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.Edit Then f.ToLocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.IsAborted Then f.ToLocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.IsCancelled Then f.ToLocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.IsComplete Then f.ToLocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.Edit Then f.ToStockLocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.IsAborted Then f.ToStockLocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.IsCancelled Then f.ToStockLocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.IsComplete Then f.ToStockLocationIDComboBox.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.IsAborted Then f.VehicleRegTextBox.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.IsCancelled Then f.VehicleRegTextBox.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.IsComplete Then f.VehicleRegTextBox.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        ' The item and movement tabs are disabled for a new record. If one of them is selected,
        ' the selection moves to the default tab, so a disabled tab does not stay selected.
        If _currentState.Add Then f.PickListItemTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.Add AndAlso f.Tabs.SelectedTab = f.PickListItemTab.Name Then f.Tabs.SelectDefaultTab(False)
        If _currentState.Add Then f.StockLocationMovementTab.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.Add AndAlso f.Tabs.SelectedTab = f.StockLocationMovementTab.Name Then f.Tabs.SelectDefaultTab(False)
        If _currentState.IsAborted Then f.MainTab.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        ' The Save button's state restriction is applied only while the Main tab is the selected
        ' tab.
        If _currentState.IsAborted AndAlso f.Tabs.SelectedTab = f.MainTab.Name Then f.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.IsAborted Then f.PickListItemTab.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.IsCancelled Then f.MainTab.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.IsCancelled AndAlso f.Tabs.SelectedTab = f.MainTab.Name Then f.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.IsCancelled Then f.PickListItemTab.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.IsComplete Then f.MainTab.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.IsComplete AndAlso f.Tabs.SelectedTab = f.MainTab.Name Then f.MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.IsComplete Then f.PickListItemTab.ControlPermissions.StatePermissionType = PermissionType.DataFieldOnly
        If _currentState.Add Then f.PickList_CancelButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.HasPickListItem Then f.PickList_CancelButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsAborted Then f.PickList_CancelButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsComplete Then f.PickList_CancelButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsInbound Then f.PickList_CancelButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsLocked Then f.PickList_CancelButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsOutbound Then f.PickList_CancelButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        ' Abort is not disabled by IsAborted, which lets the same button undo an abort. It does
        ' need at least one item.
        If _currentState.Add Then f.PickList_AbortButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.HasNoPickListItem Then f.PickList_AbortButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsCancelled Then f.PickList_AbortButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsComplete Then f.PickList_AbortButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsInbound Then f.PickList_AbortButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsLocked Then f.PickList_AbortButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsOutbound Then f.PickList_AbortButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        ' Confirm is not disabled by IsOutbound, because PickList_ConfirmButton_Click uses that
        ' state to undo the confirmation.
        If _currentState.Add Then f.PickList_ConfirmButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.HasNoPickListItem Then f.PickList_ConfirmButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsAborted Then f.PickList_ConfirmButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsCancelled Then f.PickList_ConfirmButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsComplete Then f.PickList_ConfirmButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsInbound Then f.PickList_ConfirmButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsLocked Then f.PickList_ConfirmButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        ' Complete is disabled while the list is open or outbound. It is therefore usable only
        ' when inbound, or when already complete in order to undo.
        If _currentState.Add Then f.PickList_CompleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsAborted Then f.PickList_CompleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsCancelled Then f.PickList_CompleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsLocked Then f.PickList_CompleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsOpen Then f.PickList_CompleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsOutbound Then f.PickList_CompleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        ' Label printing is allowed from open or outbound states, but not for new records,
        ' terminal states or inbound lists.
        If _currentState.Add Then f.PrintLabelButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsAborted Then f.PrintLabelButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsCancelled Then f.PrintLabelButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsComplete Then f.PrintLabelButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsInbound Then f.PrintLabelButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        ' The plain add button works only before the list is inbound or outbound. The received and
        ' unexpected add buttons are the opposite: they are disabled while the list is open.
        If _currentState.IsAborted Then f.PickListItem_AddPickListItemButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsCancelled Then f.PickListItem_AddPickListItemButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsComplete Then f.PickListItem_AddPickListItemButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsInbound Then f.PickListItem_AddPickListItemButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsOutbound Then f.PickListItem_AddPickListItemButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsAborted Then f.PickListItem_AddPickListItem_ReceivedButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsCancelled Then f.PickListItem_AddPickListItem_ReceivedButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsComplete Then f.PickListItem_AddPickListItem_ReceivedButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsOpen Then f.PickListItem_AddPickListItem_ReceivedButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsAborted Then f.PickListItem_AddPickListItem_UnexpectedButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsCancelled Then f.PickListItem_AddPickListItem_UnexpectedButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsComplete Then f.PickListItem_AddPickListItem_UnexpectedButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.IsOpen Then f.PickListItem_AddPickListItem_UnexpectedButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        ' Export needs items on the record and loaded grid data. Clearing the grid cache through
        ' the status filter disables the button as well.
        If _currentState.HasNoPickListItem Then f.PickListItem_ExportPickListItemListButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        If _currentState.HasNoPickListItemGridData Then f.PickListItem_ExportPickListItemListButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
        ' Applying comes after every rule has been set, so each control takes its final combined
        ' permission in one step.
        f.FromLocationIDComboBox.ControlPermissions.ApplyPermissionType
        f.NotesTextBox.ControlPermissions.ApplyPermissionType
        f.ToLocationIDComboBox.ControlPermissions.ApplyPermissionType
        f.VehicleRegTextBox.ControlPermissions.ApplyPermissionType
        f.FromStockLocationIDComboBox.ControlPermissions.ApplyPermissionType
        f.ToStockLocationIDComboBox.ControlPermissions.ApplyPermissionType
        f.PickListItem_PickListItemStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType
        f.PickList_CancelButton.ControlPermissions.ApplyPermissionType
        f.PickList_AbortButton.ControlPermissions.ApplyPermissionType
        f.PickList_ConfirmButton.ControlPermissions.ApplyPermissionType
        f.PickList_CompleteButton.ControlPermissions.ApplyPermissionType
        f.PrintLabelButton.ControlPermissions.ApplyPermissionType
        f.PickListItem_AddPickListItemButton.ControlPermissions.ApplyPermissionType
        f.PickListItem_AddPickListItem_ReceivedButton.ControlPermissions.ApplyPermissionType
        f.PickListItem_AddPickListItem_UnexpectedButton.ControlPermissions.ApplyPermissionType
        f.PickListItem_ExportPickListItemListButton.ControlPermissions.ApplyPermissionType
        f.MainTab.ControlPermissions.ApplyPermissionType
        f.PickListItemTab.ControlPermissions.ApplyPermissionType
        f.StockLocationMovementTab.ControlPermissions.ApplyPermissionType
        If f.Tabs.SelectedTab = f.MainTab.Name Then f.MainTab.ControlPermissions.ApplyPermissionType
        If f.Tabs.SelectedTab = f.MainTab.Name Then f.MainSaveButton.ControlPermissions.ApplyPermissionType
        If f.Tabs.SelectedTab = f.PickListItemTab.Name Then f.PickListItemTab.ControlPermissions.ApplyPermissionType
        If f.Tabs.SelectedTab = f.StockLocationMovementTab.Name Then f.StockLocationMovementTab.ControlPermissions.ApplyPermissionType

      Catch defEx As ScreenDataException
        _cfg.SetAbortAndClose(defEx, defEx.Message, defEx.ParameterText, defEx.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' The permission is checked again because the Alt+S shortcut calls this method directly.
    ''' Saving happens only if Main_PreSave passes. The configuration is refreshed only if Main_Save
    ''' returns True.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
      Dim doRefresh As Boolean = True

      If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Available Then
        If _cfg.DataBinder.Main_PreSave Then
          If _cfg.DataBinder.Main_Save And doRefresh Then
            _cfg.Refresh
          End If
        End If
      End If
    End Sub

    ''' <summary>
    ''' A new record is discarded and the screen closed. An existing record is reloaded through
    ''' Refresh instead.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
      If _cfg.Fields.PickListID Is Nothing Then
        _cfg.DataBinder.IsDirty = False
        ' IsDirty must be cleared before this call. The call then sees a flip from True to False
        ' and lifts the app-wide modal lock before the screen closes.
        Main_RefreshControlPermissions(UserInteractionType.Abort, Nothing)
        MainForm.CloseScreen(_cfg)
      Else
        _cfg.Refresh
      End If

    End Sub

    Friend Sub ApplyTrafficLight()
      With _cfg.Fields
        ' Assigning Nothing to a Color gives Color.Empty, which clears any colour left from an
        ' earlier record before the new one is applied.
        .PickListStatusNameTextBox.ForeColor = Nothing
        .PickListStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)
        ' Without a TrafficLightID, the status text box keeps the default foreground and the
        ' background for index 12.
        If .TrafficLightID IsNot Nothing Then
          .PickListStatusNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(.TrafficLightID.Value)
          .PickListStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(.TrafficLightID.Value)
        End If
        .PickListStatusNameTextBox.ControlPermissions.ApplyPermissionType
      End With
    End Sub

    ''' <summary>
    ''' Tab captions show counts from the loaded record once it exists. For example, a
    ''' PICKLISTITEMCOUNT of 3 gives "Transfer Items (3)". A Nothing count joins as an empty string
    ''' and gives "Transfer Items ()". New records show plain captions.
    ''' </summary>
    Friend Sub ApplyTabCount()
      With _cfg.Fields
        If .PickListID IsNot Nothing Then
          .Tabs.SetCaption("PickListItem", "Transfer Items (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PickList.Fields.PICKLISTITEMCOUNT, True) & ")")
          .Tabs.SetCaption("StockLocationMovement", "Item Movements (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.PickList.Fields.STOCKLOCATIONMOVEMENTCOUNT, True) & ")")
        Else
          .Tabs.SetCaption("PickListItem", "Transfer Items")
          .Tabs.SetCaption("StockLocationMovement", "Item Movements")
        End If
      End With
    End Sub

    ''' <summary>
    ''' Aborts the pick list by running the abort procedure with the undo flag False. On failure it
    ''' returns False after showing the procedure's user message. The other status and item
    ''' functions below follow the same shape with a different procedure or flag.
    ''' </summary>
    Friend Function PickList_Abort() As Boolean
      With _cfg.Fields
        Dim result As Boolean = True

        Dim procResult As ProcResult

        procResult = APSV.DataLayer.PickList_Abort.Execute(.PickListID, False)
        If Not procResult.Success Then
          result = False
          ' Validation failures are shown to the user but not logged. Only failures that are not
          ' validation failures are logged as errors.
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
        End If

        ' Refresh runs on success and failure alike, so the screen shows the stored status even
        ' after a rejected action.
        _cfg.Refresh

        Return result
      End With

    End Function

    ''' <summary>
    ''' Runs the same abort procedure with the undo flag True, reversing an abort.
    ''' </summary>
    Friend Function PickList_Abort_Undo() As Boolean
      With _cfg.Fields
        Dim result As Boolean = True

        Dim procResult As ProcResult

        procResult = APSV.DataLayer.PickList_Abort.Execute(.PickListID, True)
        If Not procResult.Success Then
          result = False
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
        End If

        _cfg.Refresh

        Return result
      End With

    End Function

    ''' <summary>
    ''' Cancels the list through the cancel procedure with the undo flag False.
    ''' </summary>
    Friend Function PickList_Cancel() As Boolean
      With _cfg.Fields
        Dim result As Boolean = True

        Dim procResult As ProcResult

        procResult = APSV.DataLayer.PickList_Cancel.Execute(.PickListID, False)
        If Not procResult.Success Then
          result = False
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
        End If

        _cfg.Refresh

        Return result
      End With

    End Function

    ''' <summary>
    ''' Runs the cancel procedure with the undo flag True to reverse a cancel.
    ''' </summary>
    Friend Function PickList_Cancel_Undo() As Boolean
      With _cfg.Fields
        Dim result As Boolean = True

        Dim procResult As ProcResult

        procResult = APSV.DataLayer.PickList_Cancel.Execute(.PickListID, True)
        If Not procResult.Success Then
          result = False
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
        End If

        _cfg.Refresh

        Return result
      End With

    End Function

    ''' <summary>
    ''' Completes the list. The Complete button reaches this method only while IsNotComplete is set.
    ''' </summary>
    Friend Function PickList_Complete() As Boolean
      With _cfg.Fields
        Dim result As Boolean = True

        Dim procResult As ProcResult

        procResult = APSV.DataLayer.PickList_Complete.Execute(.PickListID, False)
        If Not procResult.Success Then
          result = False
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
        End If

        _cfg.Refresh

        Return result
      End With

    End Function

    ''' <summary>
    ''' Runs the complete procedure with the undo flag True to reverse completion.
    ''' </summary>
    Friend Function PickList_Complete_Undo() As Boolean
      With _cfg.Fields
        Dim result As Boolean = True

        Dim procResult As ProcResult

        procResult = APSV.DataLayer.PickList_Complete.Execute(.PickListID, True)
        If Not procResult.Success Then
          result = False
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
        End If

        _cfg.Refresh

        Return result
      End With

    End Function

    ''' <summary>
    ''' Confirms an open list through the confirm procedure.
    ''' </summary>
    Friend Function PickList_Confirm() As Boolean
      With _cfg.Fields
        Dim result As Boolean = True

        Dim procResult As ProcResult

        procResult = APSV.DataLayer.PickList_Confirm.Execute(.PickListID, False)
        If Not procResult.Success Then
          result = False
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
        End If

        _cfg.Refresh

        Return result
      End With

    End Function

    ''' <summary>
    ''' Runs the confirm procedure with the undo flag True. The Confirm button reaches this method
    ''' while the list is outbound.
    ''' </summary>
    Friend Function PickListConfirm_Undo() As Boolean
      With _cfg.Fields
        Dim result As Boolean = True

        Dim procResult As ProcResult

        procResult = APSV.DataLayer.PickList_Confirm.Execute(.PickListID, True)
        If Not procResult.Success Then
          result = False
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
        End If

        _cfg.Refresh

        Return result
      End With

    End Function

    ''' <summary>
    ''' Item-level actions take PickListItemID from the clicked grid row rather than from the
    ''' header. The cast fails if the cell holds anything other than an Integer or Nothing.
    ''' </summary>
    Friend Function PickListItem_Abort(row As GridRow) As Boolean
      With _cfg.Fields
        Dim result As Boolean = True

        Dim procResult As ProcResult

        procResult = APSV.DataLayer.PickListItem_Abort.Execute(DirectCast(row.Value(Fields.PickListItemGrid_Columns.PickListItemID), System.Nullable(Of Integer)), False)
        If Not procResult.Success Then
          result = False
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
        End If

        _cfg.Refresh

        Return result
      End With

    End Function

    ''' <summary>
    ''' Runs the item abort procedure with the undo flag True for the clicked row.
    ''' </summary>
    Friend Function PickListItem_Abort_Undo(row As GridRow) As Boolean
      With _cfg.Fields
        Dim result As Boolean = True

        Dim procResult As ProcResult

        procResult = APSV.DataLayer.PickListItem_Abort.Execute(DirectCast(row.Value(Fields.PickListItemGrid_Columns.PickListItemID), System.Nullable(Of Integer)), True)
        If Not procResult.Success Then
          result = False
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
        End If

        _cfg.Refresh

        Return result
      End With

    End Function

    ''' <summary>
    ''' Marks the row's item as missing through the missing procedure.
    ''' </summary>
    Friend Function PickListItem_Missing(row As GridRow) As Boolean
      With _cfg.Fields
        Dim result As Boolean = True

        Dim procResult As ProcResult

        procResult = APSV.DataLayer.PickListItem_Missing.Execute(DirectCast(row.Value(Fields.PickListItemGrid_Columns.PickListItemID), System.Nullable(Of Integer)), False)
        If Not procResult.Success Then
          result = False
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
        End If

        _cfg.Refresh

        Return result
      End With

    End Function

    ''' <summary>
    ''' Runs the missing procedure with the undo flag True to reverse the row's missing mark.
    ''' </summary>
    Friend Function PickListItem_Missing_Undo(row As GridRow) As Boolean
      With _cfg.Fields
        Dim result As Boolean = True

        Dim procResult As ProcResult

        procResult = APSV.DataLayer.PickListItem_Missing.Execute(DirectCast(row.Value(Fields.PickListItemGrid_Columns.PickListItemID), System.Nullable(Of Integer)), True)
        If Not procResult.Success Then
          result = False
          If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
          MessageBoxHelper.ShowOK(procResult.UserErrorMessage(Nothing, Nothing), False)
        End If

        _cfg.Refresh

        Return result
      End With

    End Function

  End Class

End Namespace
