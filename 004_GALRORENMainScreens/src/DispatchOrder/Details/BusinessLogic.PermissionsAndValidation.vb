Imports System.Net.Mail
Imports System.Runtime.CompilerServices
Imports GALROREN.Common
Imports GALROREN.Common.DTO
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Cache
Imports GALROREN.Common.Extensions
Imports GALROREN.DTO
Imports GALROREN.Common.Helpers
Imports RalnoRo.Reporting
Imports GALROREN.Main.Data
Imports GALROREN.Main.Screens.DispatchOrder
Imports GALROREN.Main.Screens.DispatchOrder.Details

Namespace DispatchOrder.Details
	Partial Public Class BusinessLogic

		''' <summary>
		''' Locks or unlocks the rest of the application while the Main tab has unsaved edits, then
		''' sets the Save and Cancel buttons for the current edit state. The gridName argument is
		''' not read here. Callers pass the interaction type so that only the header fields for Add
		''' and View change with the lock.
		''' </summary>
		Public Sub Main_RefreshControlPermissions _
			(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)

			Dim dragView As Fields = _cfg.Fields
			' Main_IsValid runs on every call, even when the dirty state has not changed, so Save
			' tracks each edit as it happens.
			Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
			Dim isValid As Boolean = True

			If Not Main_IsValid() Then isValid = False

			' The Static local keeps its value between calls on the same instance and starts as
			' False. On a first call with a clean binder the block below is skipped, so controls
			' keep whatever permissions they already had.
			Static previousIsDirty As Boolean

			' The heavy work runs only when the dirty state flips. Example: the user types into a
			' clean form, so True <> False and the lock is applied. Typing again gives True = True
			' and nothing is reapplied until a save or cancel brings IsDirty back to False.
			If isDirty <> previousIsDirty Then
				previousIsDirty = isDirty

				App.MainForm.IsModal = isDirty

				Dim nonActiveWindowStatus As RalnoRo.WinForms.Security.PermissionType
				Dim activeWindowStatus As RalnoRo.WinForms.Security.PermissionType

				' When dirty, everything outside the active edit is Disabled and the screen's own
				' action buttons are Hidden. When clean, both go back to Enabled.
				If isDirty Then
					nonActiveWindowStatus = RalnoRo.WinForms.Security.PermissionType.Disabled
					activeWindowStatus = RalnoRo.WinForms.Security.PermissionType.Hidden
				Else
					nonActiveWindowStatus = RalnoRo.WinForms.Security.PermissionType.Enabled
					activeWindowStatus = RalnoRo.WinForms.Security.PermissionType.Enabled
				End If

				' Other open windows, both menus and every other screen tab are disabled together,
				' so the user cannot leave the edit without saving or cancelling.
				App.MainForm.SetNonActiveWindows(nonActiveWindowStatus)

				App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
				App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = nonActiveWindowStatus

				' "Main" is excluded so the tab being edited stays usable while its siblings are
				' locked.
				SetScreenTabModalPermissionType("Main", nonActiveWindowStatus)

				' These actions act on the saved order, so they are hidden while edits are
				' pending.
				dragView.DispatchOrder_CompleteButton.ControlPermissions.ModalPermissionType = activeWindowStatus
				dragView.DispatchOrder_CancelButton.ControlPermissions.ModalPermissionType = activeWindowStatus
				dragView.AddFileRefButton.ControlPermissions.ModalPermissionType = activeWindowStatus
				dragView.EditSalesOrderLine_DispatchApprovalButton.ControlPermissions.ModalPermissionType = activeWindowStatus
				dragView.EditSalesOrderLine_UndoDispatchApprovalButton.ControlPermissions.ModalPermissionType = activeWindowStatus
				dragView.EditDispatchOrder_ProcessingButton.ControlPermissions.ModalPermissionType = activeWindowStatus
				dragView.ExportDispatchOrderReportButton.ControlPermissions.ModalPermissionType = activeWindowStatus

				' Add and View set the same header fields. Edit sets none of them, so in Edit mode
				' these fields keep their current permissions through the lock.
				Select Case userInteractionType
					Case UserInteractionType.Add
						dragView.AvailableToProcessTextTextBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.ChargeableMovementTextTextBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.ClientPORefTextBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.CompletedTextTextBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.ConsignmentClientIDComboBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.DispatchOrderNoTextTextBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.DispatchOrderPriorityIDComboBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.DispatchOrderStatusNameTextBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.DispatchOrderTypeIDComboBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.DispatchToClientIDComboBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.IsRepatriationCheckBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.IsSpecifiedSerialNoCheckBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.LastDispatchedDateTimeTextBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.NotesTextBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.OrderDateTimeDateTimePicker.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.OwnerClientIDComboBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.PickedPercentTextBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.PickingCompleteDateTextBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.DispatchToAddressIDComboBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
					Case UserInteractionType.Edit
					Case UserInteractionType.View
						dragView.AvailableToProcessTextTextBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.ChargeableMovementTextTextBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.ClientPORefTextBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.CompletedTextTextBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.ConsignmentClientIDComboBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.DispatchOrderNoTextTextBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.DispatchOrderPriorityIDComboBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.DispatchOrderStatusNameTextBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.DispatchOrderTypeIDComboBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.DispatchToClientIDComboBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.IsRepatriationCheckBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.IsSpecifiedSerialNoCheckBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.LastDispatchedDateTimeTextBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.NotesTextBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.OrderDateTimeDateTimePicker.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.OwnerClientIDComboBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.PickedPercentTextBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.PickingCompleteDateTextBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.DispatchToAddressIDComboBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
				End Select

				' The Main tab's own action buttons follow the same hide-while-dirty rule as the
				' toolbar actions above.
				dragView.Main_EditDispatchOrder_AvailableToProcessButton.ControlPermissions.ModalPermissionType = activeWindowStatus

				dragView.Main_ViewMovementButton.ControlPermissions.ModalPermissionType = activeWindowStatus
				dragView.Main_EditAddressButton.ControlPermissions.ModalPermissionType = activeWindowStatus

				dragView.Main_AddDispatchOrderAssetTypeButton.ControlPermissions.ModalPermissionType = activeWindowStatus
				' The grid column buttons use nonActiveWindowStatus, so they are Disabled rather
				' than Hidden while dirty. They are reached through the Fields type rather than
				' the dragView instance.
				Fields.DispatchOrderAssetTypeGrid_Columns.EditSalesOrderLine_DispatchApprovalButton.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
				Fields.DispatchOrderAssetTypeGrid_Columns.ViewAssetsButton.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
				Fields.DispatchOrderAssetTypeGrid_Columns.EditDispatchOrderAssetTypeButton.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
			End If

			' Save shows only when there is something to save and it passes validation. Dirty but
			' invalid, clean but valid, and clean and invalid all hide it.
			If isDirty AndAlso isValid Then
				dragView.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
			Else
				dragView.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
			End If

			' Cancel also stays available for a new, unsaved order (no DispatchOrderID), so the
			' user can back out of an Add even before typing anything.
			If (isDirty) OrElse (dragView.DispatchOrderID Is Nothing) Then
				dragView.MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
			Else
				dragView.MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
			End If

			' The grid is refreshed on every call, not only when the dirty state changes.
			dragView.DispatchOrderAssetTypeGrid.ApplyPermissionType()

			dragView = Nothing

		End Sub

		''' <summary>
		''' Does the same lock-and-button work as Main_RefreshControlPermissions, but for the file
		''' tab. It has its own Static dirty flag, so the two tabs track their transitions
		''' separately.
		''' </summary>
		Public Sub DispatchOrderFile_RefreshControlPermissions _
			(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)

			Dim dragView As Fields = _cfg.Fields
			Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

			' Unsaved edits in the file grid count as dirty even when the data binder is clean, so
			' editing grid rows alone is enough to lock the window.
			If _cfg.Fields.DispatchOrderFileGrid.IsDirty Then
				isDirty = True
			End If

			Dim isValid As Boolean = True

			' File validity depends on grid rows rather than header fields. See
			' DispatchOrderFileGrid_IsValid.
			If Not DispatchOrderFileGrid_IsValid() Then isValid = False

			Static previousIsDirty As Boolean

			' Only a change of dirty state reapplies the lock. This flag is separate from the one
			' in Main_RefreshControlPermissions.
			If isDirty <> previousIsDirty Then
				previousIsDirty = isDirty

				App.MainForm.IsModal = isDirty

				Dim nonActiveWindowStatus As RalnoRo.WinForms.Security.PermissionType
				Dim activeWindowStatus As RalnoRo.WinForms.Security.PermissionType

				If isDirty Then
					nonActiveWindowStatus = RalnoRo.WinForms.Security.PermissionType.Disabled
					activeWindowStatus = RalnoRo.WinForms.Security.PermissionType.Hidden
				Else
					nonActiveWindowStatus = RalnoRo.WinForms.Security.PermissionType.Enabled
					activeWindowStatus = RalnoRo.WinForms.Security.PermissionType.Enabled
				End If

				App.MainForm.SetNonActiveWindows(nonActiveWindowStatus)

				App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
				App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = nonActiveWindowStatus

				' "DispatchOrderFile" is excluded, so the file tab stays active and the other five
				' tabs follow nonActiveWindowStatus.
				SetScreenTabModalPermissionType("DispatchOrderFile", nonActiveWindowStatus)

				dragView.DispatchOrder_CompleteButton.ControlPermissions.ModalPermissionType = activeWindowStatus
				dragView.DispatchOrder_CancelButton.ControlPermissions.ModalPermissionType = activeWindowStatus
				dragView.AddFileRefButton.ControlPermissions.ModalPermissionType = activeWindowStatus
				dragView.EditSalesOrderLine_DispatchApprovalButton.ControlPermissions.ModalPermissionType = activeWindowStatus
				dragView.EditSalesOrderLine_UndoDispatchApprovalButton.ControlPermissions.ModalPermissionType = activeWindowStatus
				dragView.EditDispatchOrder_ProcessingButton.ControlPermissions.ModalPermissionType = activeWindowStatus
				dragView.ExportDispatchOrderReportButton.ControlPermissions.ModalPermissionType = activeWindowStatus

				' Add touches only the file list box, Edit touches only the grid, and View touches
				' both.
				Select Case userInteractionType
					Case UserInteractionType.Add
						dragView.FileListBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
					Case UserInteractionType.Edit
						dragView.DispatchOrderFileGrid.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
					Case UserInteractionType.View
						dragView.DispatchOrderFileGrid.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
						dragView.FileListBox.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
				End Select

				' The download and view column buttons are disabled while the file tab has pending
				' edits and re-enabled when it is clean.
				Fields.DispatchOrderFileGrid_Columns.DownloadFileButton.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
				Fields.DispatchOrderFileGrid_Columns.ViewFileButton.ControlPermissions.ModalPermissionType = nonActiveWindowStatus
			End If

			' Same Save rule as the Main tab: dirty and valid shows it, anything else hides it.
			If isDirty AndAlso isValid Then
				dragView.DispatchOrderFileSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
			Else
				dragView.DispatchOrderFileSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
			End If

			' Cancel shows while dirty or when the order has not been saved yet.
			If (isDirty) OrElse (dragView.DispatchOrderID Is Nothing) Then
				dragView.DispatchOrderFileCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
			Else
				dragView.DispatchOrderFileCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
			End If

			' The file grid is refreshed on every call so that row-level permissions are current.
			dragView.DispatchOrderFileGrid.ApplyPermissionType()

			dragView = Nothing

		End Sub

		''' <summary>
		''' Sets one permission on all six screen tabs except the one whose name matches
		''' excludeScreenTab. Names are compared as exact strings, so a name that matches none of
		''' the six sets every tab, including the caller's own.
		''' </summary>
		Friend Sub SetScreenTabModalPermissionType(ByVal excludeScreenTab As String, ByVal permissionType As RalnoRo.WinForms.Security.PermissionType)

			Dim dragView As Fields = _cfg.Fields

			' Each tab is tested on its own rather than through Else branches, so exactly one tab
			' is skipped when the name matches.
			If excludeScreenTab <> "Main" Then
				dragView.MainTab.ControlPermissions.ModalPermissionType = permissionType
			End If
			If excludeScreenTab <> "SalesOrderLine" Then
				dragView.SalesOrderLineTab.ControlPermissions.ModalPermissionType = permissionType
			End If
			If excludeScreenTab <> "DispatchOrderStockLocation_StockCage" Then
				dragView.DispatchOrderStockLocation_StockCageTab.ControlPermissions.ModalPermissionType = permissionType
			End If
			If excludeScreenTab <> "StockLocation_DispatchPallet" Then
				dragView.StockLocation_DispatchPalletTab.ControlPermissions.ModalPermissionType = permissionType
			End If
			If excludeScreenTab <> "DispatchLoadOrder" Then
				dragView.DispatchLoadOrderTab.ControlPermissions.ModalPermissionType = permissionType
			End If
			If excludeScreenTab <> "DispatchOrderFile" Then
				dragView.DispatchOrderFileTab.ControlPermissions.ModalPermissionType = permissionType
			End If

			dragView = Nothing
		End Sub

		''' <summary>
		''' Reports whether the Main tab's required header fields are filled in. It returns at the
		''' first missing value, so callers learn only that something is missing, not which field.
		''' </summary>
		Public Function Main_IsValid() As Boolean
			Dim dragView = _cfg.Fields

			' A client PO reference of Nothing fails the check. Whether an empty text value counts
			' as Nothing depends on the control.
			If dragView.ClientPORefTextBox.Value Is Nothing Then Return False
			If dragView.DispatchOrderPriorityIDComboBox.SelectedValue Is Nothing Then Return False
			If dragView.DispatchOrderTypeIDComboBox.SelectedValue Is Nothing Then Return False
			If dragView.DispatchToClientIDComboBox.SelectedValue Is Nothing Then Return False
			' The owner client is required only for repatriation orders. For example, with
			' repatriation checked and no owner selected the result is False; with it unchecked,
			' the owner may be blank.
			Dim repat = dragView.IsRepatriationCheckBox.IsChecked
			If repat AndAlso dragView.OwnerClientIDComboBox.SelectedValue Is Nothing Then Return False

			' A dispatch-to address is always required, whatever the repatriation setting.
			If dragView.DispatchToAddressIDComboBox.SelectedValue Is Nothing Then Return False

			Return True
		End Function

		''' <summary>
		''' Decides whether the file grid may be saved. Flagged rows are checked first, then the
		''' current row if the grid has unsaved edits.
		''' </summary>
		Public Function DispatchOrderFileGrid_IsValid() As Boolean
			Dim dragView = _cfg.Fields

			' A hidden grid or one with no data table counts as valid, so it never blocks Save.
			If (dragView.DispatchOrderFileGrid.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden OrElse dragView.DispatchOrderFileGrid.Data Is Nothing) Then Return True

			' Scans every row of the backing table for an IsValid value of False, so one flagged
			' row anywhere makes the whole grid invalid.
			Dim anyInvalid = _
				dragView.DispatchOrderFileGrid.Data.AsEnumerable().Any(Function(row) row.Field(Of Boolean?)(Fields.DispatchOrderFileGrid_Columns.COLUMN_ISVALID.ColumnName) = False)

			' With no flagged rows and pending grid edits, the result is decided by the current
			' row alone. For example, a dirty grid with no current row returns False.
			If anyInvalid = False AndAlso dragView.DispatchOrderFileGrid.IsDirty Then
				Return DispatchOrderFileGrid_RowIsValid(dragView.DispatchOrderFileGrid.CurrentRow)
			Else
				' Either at least one row is flagged (False) or the grid is clean with no flags
				' (True).
				Return anyInvalid = False
			End If

		End Function

		''' <summary>
		''' Row-level check for the file grid. It rejects only a missing row.
		''' </summary>
		Public Function DispatchOrderFileGrid_RowIsValid(row As GridRow) As Boolean
			Dim dragView = _cfg.Fields

			' A Nothing row is invalid, which makes a dirty grid with no current row unsaveable.
			If row Is Nothing Then Return False
			Dim isDeleted = CBool(row.ValidationValue(Fields.DispatchOrderFileGrid_Columns.COLUMN_ISDELETED))

			Return True
		End Function

		''' <summary>
		''' Builds a State snapshot from the current field values and the cached grid data.
		''' </summary>
		Protected Function GetState() As State
			Dim dragView = _cfg.Fields
			' The 24 arguments are positional, so their order must match the State constructor
			' exactly. Swapping two Boolean expressions compiles without error but changes which
			' condition each flag reports. A grid with no cache item counts the same as an empty
			' one.
			Return _
				New State(dragView.DispatchOrderID Is Nothing, _
				          GreaterThan(dragView.DispatchedAssetCount, 0), _
				          dragView.DispatchOrderID IsNot Nothing, _
				          ExactMatch(dragView.HasDispatchOrderImport, True), _
				          ExactMatch(dragView.HasActiveDispatchPallet, False), _
				          dragView.ConsignmentClientIDComboBox.SelectedValue Is Nothing, _
				          ExactMatch(dragView.HasNoDispatchOrderImport, True), _
				          DispatchOrderStockLocation_StockCageGrid_DATA.CacheItem Is Nothing OrElse IsEmpty(DispatchOrderStockLocation_StockCageGrid_DATA.CacheItem.Data), _
				          ExactMatch(dragView.HasMovement, False), _
				          SalesOrderLineGrid_DATA.CacheItem Is Nothing OrElse IsEmpty(SalesOrderLineGrid_DATA.CacheItem.Data), _
				          StockLocation_DispatchPalletGrid_DATA.CacheItem Is Nothing OrElse IsEmpty(StockLocation_DispatchPalletGrid_DATA.CacheItem.Data), _
				          ExactMatch(dragView.HasNoUndoDispatchApprovalImport, True), _
				          ExactMatch(dragView.HasUndoDispatchApprovalImport, True), _
				          ExactMatch(dragView.IsCancelled, True), _
				          ExactMatch(dragView.IsComplete, True), _
				          ExactMatch(dragView.IsAvailableToProcess, False), _
				          ExactMatch(dragView.IsRepatriationCheckBox.IsChecked, False), _
				          ExactMatch(dragView.IsSpecifiedSerialNoCheckBox.IsChecked, False), _
				          ExactMatch(dragView.IsSpecifiedSerialNoCheckBox.IsChecked, False) AndAlso ExactMatch(dragView.MaxAssetCount, 0), _
				          ExactMatch(dragView.IsSingle, True), _
				          ExactMatch(dragView.IsSpecifiedSerialNoCheckBox.IsChecked, True), _
				          GreaterThan(dragView.TotalAssetCount, 0), _
				          ExactMatch(dragView.StockLocation_DispatchPalletCount, 0), _
				          ExactMatch(dragView.TotalAssetCount, 0))
		End Function
	End Class

End Namespace
