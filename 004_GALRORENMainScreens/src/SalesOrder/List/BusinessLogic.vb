' Runs the sales-order list screen: it reacts to the filter panel, the grid buttons, the keyboard
' shortcuts and the Excel export, and it shows, hides and reloads the grid through the
' Configuration passed in. Each filter change handler follows the same steps. It re-checks whether
' the filters are valid to enable the Filter button, drops the cached grid data, hides the content
' panel once the screen is initialised, and calls RefreshState so the Export button tracks whether
' grid data exists. Typing in the free-text search box locks the other filters. Their values are
' saved in the lock fields and restored when the text is cleared. Most handlers send failures to
' SetAbortAndClose, and a Finally block reports a critical screen error whenever the abort flag is
' set.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Structures

Namespace SalesOrder.List

	''' <summary>
	''' Handles events and screen state for the list screen. It holds no data of its own beyond the
	''' current State and the saved filter values used while the text search is active.
	''' </summary>
	Public Class BusinessLogic

		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' State built by GetState during the last RefreshState. It stays Nothing until
		''' RefreshState first runs.
		''' </summary>
		Private _currentState As State
		''' <summary>
		''' True while the search text box holds text and the other filters are blanked and locked.
		''' It makes the snapshot into the lock fields happen only on the first keystroke, so later
		''' keystrokes do not overwrite the saved values with the blanked ones.
		''' </summary>
		Private _isDBSearchTextSuperFilterActive As Boolean
		''' <summary>
		''' The lock fields below hold each filter's value from the moment the search text went from
		''' empty to non-empty. They are written back to the controls when the text is cleared, and
		''' reset by ResetSuperFilterValues.
		''' </summary>
		Private _SalesOrderLoadIDLockValue As Integer?
		Private _FilterSalesOrderStatusIDLockValue As Integer?
		Private _ConsignmentClientIDLockValue As Integer?
		Private _OriginatorClientIDLockValue As Integer?
		Private _LocationIDLockValue As Integer?
		Private _SalesOrderTypeIDLockValue As Integer?
		Private _ClientInvoiceGroupTypeIDLockValue As Integer?
		Private _ClientInvoiceGroupIDLockValue As Integer?
		Private _DeliveryFromDateLockValue As Date?
		Private _DeliveryToDateLockValue As Date?
		''' <summary>
		''' Non-nullable, unlike the other lock fields, so an unset checkbox is kept as False.
		''' </summary>
		Private _IsChargeableLockValue As Boolean

		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

		Public Sub ADDSALESORDERBUTTON_Click(sender As Object, e As EventArgs)

			With _cfg.Fields

				' Opens the sales-order editor as a modal dialog with default spawn parameters,
				' meaning no existing order.
				Dim oResult As ScreenResult = App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.SalesOrder.Editor.Configuration), New GALROREN.Main.Screens.SalesOrder.Editor.SpawnParameters)
				Dim fields As GALROREN.Main.Screens.SalesOrder.Editor.Fields = oResult.Fields

				' Both checks are needed. A dialog that was not cancelled may still leave
				' SalesOrderID empty, and the details screen is only opened for an order that has
				' an ID. The list itself is not refreshed here.
				If oResult.Result <> DialogResult.Cancel AndAlso fields.SalesOrderID.HasValue Then
					MainForm.OpenScreen(GetType(GALROREN.Main.Screens.SalesOrder.Details.Configuration), New GALROREN.Main.Screens.SalesOrder.Details.SpawnParameters With {.SalesOrderID = fields.SalesOrderID})
				End If

			End With

		End Sub

		Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)

			With _cfg.Fields
				Try
					' Builds the Excel report from the live values in the filter controls, not
					' from the last applied filter, so edits the user has not yet applied with
					' Filter are included. The load filter passes the stored SalesOrderLoadID, not
					' the selector's display text.
					Dim oReportHelper As New ReportHelper(New GALROREN.Common.Reports.SalesOrder.Excel.Report(.DBSearchTextFilterTextBox.Value,
																	.SalesOrderLoadID,
																	.FilterSalesOrderStatusIDFilterComboBox.SelectedValue,
																	.ConsignmentClientIDFilterComboBox.SelectedValue,
																	.OriginatorClientIDFilterComboBox.SelectedValue,
																	.LocationIDFilterComboBox.SelectedValue,
																	.SalesOrderTypeIDFilterComboBox.SelectedValue,
																	.ClientInvoiceGroupTypeIDFilterComboBox.SelectedValue,
																	.ClientInvoiceGroupIDFilterComboBox.SelectedValue,
																	.DeliveryFromDateFilterDatePicker.Value,
																	.DeliveryToDateFilterDatePicker.Value,
																	.IsChargeableFilterCheckBox.IsChecked.Value))


					' OpenAsExcel reports failure by returning False and filling ErrorMessage, not
					' by throwing, so both paths need handling.
					If Not oReportHelper.OpenAsExcel Then
						MessageBoxHelper.ShowOK(oReportHelper.ErrorMessage)
					End If
				Catch cti As CacheItemException
					MainForm.LogCustomMethodException(cti)
					MessageBoxHelper.ShowOK(cti.UserErrorMessage)
					Exit Sub
				Catch ex As Exception
					MainForm.LogCustomMethodException(ex)
					MessageBoxHelper.ShowOK(ex.Message)
					Exit Sub
				End Try

			End With

		End Sub

		''' <summary>
		''' Screen-level keyboard shortcuts. F11 and Alt+C are caught and do nothing here. F4 points
		''' out the filter panel toggle, and Alt+F and Alt+L run Filter and Clear as if clicked.
		''' </summary>
		Public Sub KeyDown(e As KeyEventArgs)

			Try
				With _cfg

					If e.KeyCode = Keys.F11 Then
						Exit Sub
					ElseIf e.Alt And e.KeyCode = Keys.C Then
						Exit Sub
					ElseIf e.KeyCode = Keys.F4 Then
						' A width of 0 for the expanded filter panel column means the panel is
						' collapsed, so the Expand button is highlighted. Otherwise the Collapse
						' button is.
						If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
							_cfg.Fields.FilterPanelExpandButton.Highlight()
						Else
							_cfg.Fields.FilterPanelCollapseButton.Highlight()
						End If
						Exit Sub
					ElseIf e.Alt And e.KeyCode = Keys.F Then
						' The shortcut obeys the button's current permission, so Alt+F does
						' nothing when the Filter button is disabled, for example while
						' Filters_IsValid fails.
						If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
							' Moves focus to the button before calling the handler that a click
							' would run, passing Nothing for sender and event args.
							.Fields.FilterPanelFilterButton.Select()
							.BusinessLogic.FilterButton_Click(Nothing, Nothing)
						End If
						Exit Sub
					ElseIf e.Alt And e.KeyCode = Keys.L Then
						If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
							.Fields.FilterPanelClearButton.Select()
							.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
						End If
						Exit Sub
					End If

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				' Runs whether or not this call threw, so an abort flag that was already set on
				' the configuration also triggers the critical error here.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try

		End Sub

		''' <summary>
		''' Initialises the grid lazily the first time its tab needs refreshing, then reloads it
		''' only when needed.
		''' </summary>
		Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

			If Not _cfg.Fields.Grid.IsInitialised Then
				_cfg.Fields.Grid.Initialise()
			End If

			' Reloads when the screen has not finished initialising, the grid is marked dirty, or
			' the cached grid data is not valid. Filter changes clear that cache, so the next
			' visit to the tab reloads.
			If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then

				_cfg.DataBinder.Refresh_Grid()

				' Marks the grid as usable for permission purposes only after a refresh has bound
				' data to it.
				_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled

			End If

		End Sub

		''' <summary>
		''' Sends a grid button press, identified by its name string, to the matching screen. Names
		''' that do not match are ignored.
		''' </summary>
		Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)

			With _cfg.Fields

				Select Case buttonName

					Case "GRID_EDITSALESORDER_DELIVERYBUTTON"
						' Rows with no SalesOrderID, such as rows with an empty key cell, are
						' skipped.
						If row.Value(Fields.Grid_Columns.SalesOrderID) IsNot Nothing Then
							Dim oResult As ScreenResult = App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.SalesOrder_Delivery.Editor.Configuration), New GALROREN.Main.Screens.SalesOrder_Delivery.Editor.SpawnParameters With {.SalesOrderID = row.Value(Fields.Grid_Columns.SalesOrderID)})
							' The list is refreshed when the delivery editor was not cancelled,
							' and also when a cancelled dialog reports row-version validation.
							' That keeps the grid from showing stale row data after a concurrent
							' change.
							If oResult.Result <> DialogResult.Cancel OrElse oResult.HasRowVersionValidation Then
								_cfg.Refresh()
							End If
						End If

					Case "GRID_EDITSALESORDERBUTTON"
						If row.Value(Fields.Grid_Columns.SalesOrderID) IsNot Nothing Then
							' Opens the order details screen without waiting and without
							' refreshing the list.
							App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.SalesOrder.Details.Configuration), New GALROREN.Main.Screens.SalesOrder.Details.SpawnParameters With {.SalesOrderID = row.Value(Fields.Grid_Columns.SalesOrderID)})
						End If

				End Select

			End With

		End Sub

		''' <summary>
		''' A double-click acts like the row's Edit button, but only when that button could be used.
		''' </summary>
		Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)

			With _cfg.Fields

				' Runs when the Edit column is Enabled, or when it is ReadOnly and is neither a
				' data action nor modal. In every other case, including Disabled, the double-click
				' does nothing.
				If Fields.Grid_Columns.EditSalesOrderButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled OrElse
					(Fields.Grid_Columns.EditSalesOrderButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadOnly AndAlso
					  Not Fields.Grid_Columns.EditSalesOrderButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditSalesOrderButton.ControlPermissions.IsModal) Then
					Grid_ButtonClick(sender, "GRID_EDITSALESORDERBUTTON", row)
				End If

			End With

		End Sub

		''' <summary>
		''' Applies the filters. It checks the date range first, then clears the cached grid data
		''' and asks the configuration to refresh.
		''' </summary>
		Public Sub FilterButton_Click(sender As Object, e As EventArgs)

			With _cfg.Fields

				Dim oErrorList As New List(Of String)

				Dim dDeliveryFromDate As Date? = .DeliveryFromDateFilterDatePicker.Value
				Dim dDeliveryToDate As Date? = .DeliveryToDateFilterDatePicker.Value
				' Lifted comparison of nullable dates: if either date is empty the result is
				' Nothing, which If treats as False, so an open-ended range passes. For example,
				' From 10/05 and To 05/05 fails and adds the message, while From 10/05 with no To
				' date passes.
				If dDeliveryFromDate > dDeliveryToDate Then oErrorList.Add("'Arrival From Date' cannot be after 'Arrival To Date'")

				' Errors are collected in a list so that more checks can show all their messages
				' in one box, one per line. Nothing is refreshed when any check fails.
				If oErrorList.Count > 0 Then
					MessageBoxHelper.ShowOK(String.Join(vbNewLine, oErrorList))
					Exit Sub
				End If

				' Dropping the cache forces the following refresh to fetch data for the new filter
				' values.
				Grid_DATA.CacheItem = Nothing
				_cfg.IsFilterButtonClicked = True

				_cfg.Refresh()

			End With

		End Sub

		''' <summary>
		''' Returns every filter to its starting value and refreshes, with IsFilterButtonClicked set
		''' to False.
		''' </summary>
		Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

			With _cfg.Fields

				Grid_DATA.CacheItem = Nothing
				' Replaces the spawn parameters with defaults, so values the screen was opened
				' with are not applied again on refresh.
				_cfg.SpawnParameters = New SpawnParameters
				' Runs before the search box is blanked. If blanking it raises
				' DBSearchTextFilterTextBox_TextChanged, the restore branch there copies these
				' now-empty lock values rather than an old snapshot.
				ResetSuperFilterValues()

				.DBSearchTextFilterTextBox.Value = Nothing

				' The load filter is kept in two places, the stored ID and the selector's display
				' text, and both must be cleared.
				.SalesOrderLoadID = Nothing
				.SalesOrderLoadIDFilterSelector.Value = Nothing

				' The status filter is reset to -2 rather than Nothing, unlike the other combos.
				.FilterSalesOrderStatusIDFilterComboBox.SelectedValue = -2

				.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing

				.OriginatorClientIDFilterComboBox.SelectedValue = Nothing

				.LocationIDFilterComboBox.SelectedValue = Nothing

				.SalesOrderTypeIDFilterComboBox.SelectedValue = Nothing

				.ClientInvoiceGroupTypeIDFilterComboBox.SelectedValue = Nothing

				.ClientInvoiceGroupIDFilterComboBox.SelectedValue = Nothing

				.DeliveryFromDateFilterDatePicker.Value = Nothing

				.DeliveryToDateFilterDatePicker.Value = Nothing

				' Set to an explicit False instead of Nothing, so the checkbox keeps a value and
				' the IsChecked.Value read in the export does not throw.
				.IsChargeableFilterCheckBox.IsChecked = New Boolean?(False)


				_cfg.IsFilterButtonClicked = False

				_cfg.Refresh()

			End With

		End Sub

		''' <summary>
		''' Collapses the filter panel, then moves focus into the content area so it does not stay
		''' on a control that is now hidden.
		''' </summary>
		Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

			App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

			' The content panel is found by its constant id and cast to TableLayoutPanel. Focus
			' moves forward starting from its first child control.
			_cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)

		End Sub

		Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

			App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

			' After expanding, focus goes to the first filter control so the user can type
			' straight away.
			_cfg.SelectFirstFilter()

		End Sub

		''' <summary>
		''' Opens the load picker with no load preselected. On confirm it stores the chosen ID,
		''' which drives filtering and the report, and shows the load number as the selector's text.
		''' </summary>
		Public Sub SalesOrderLoadIDFilterSelector_Button_Click(sender As Object, e As EventArgs)

			With _cfg.Fields

				Dim oResult As ScreenResult = App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.SalesOrderLoad.Selector.Configuration), New GALROREN.Main.Screens.SalesOrderLoad.Selector.SpawnParameters With {.SalesOrderLoadID = Nothing})
				If oResult.Result <> DialogResult.Cancel Then
					Dim oFields As GALROREN.Main.Screens.SalesOrderLoad.Selector.Fields = oResult.Fields
					.SalesOrderLoadID = oFields.SalesOrderLoadID
					.SalesOrderLoadIDFilterSelector.Value = oFields.LoadNo
				End If

			End With

		End Sub

		''' <summary>
		''' Besides the steps shared by every filter handler, this one locks and unlocks the other
		''' filters as the search text appears and disappears.
		''' </summary>
		Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)

			Try
				With _cfg.Fields

					'ENABLE/DISABLE THE FILTER BUTTON
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
					End If


					'UPDATE THE SUPER FITLER PARAMS AND LOCK VALUES
					If .DBSearchTextFilterTextBox.Value Is Nothing Then
						_isDBSearchTextSuperFilterActive = False
						.SalesOrderLoadID = _SalesOrderLoadIDLockValue
						.FilterSalesOrderStatusIDFilterComboBox.SelectedValue = _FilterSalesOrderStatusIDLockValue
						.ConsignmentClientIDFilterComboBox.SelectedValue = _ConsignmentClientIDLockValue
						.OriginatorClientIDFilterComboBox.SelectedValue = _OriginatorClientIDLockValue
						.LocationIDFilterComboBox.SelectedValue = _LocationIDLockValue
						.SalesOrderTypeIDFilterComboBox.SelectedValue = _SalesOrderTypeIDLockValue
						.ClientInvoiceGroupTypeIDFilterComboBox.SelectedValue = _ClientInvoiceGroupTypeIDLockValue
						.ClientInvoiceGroupIDFilterComboBox.SelectedValue = _ClientInvoiceGroupIDLockValue
						.DeliveryFromDateFilterDatePicker.Value = _DeliveryFromDateLockValue
						.DeliveryToDateFilterDatePicker.Value = _DeliveryToDateLockValue
						.IsChargeableFilterCheckBox.IsChecked = _IsChargeableLockValue
						.SalesOrderLoadIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
						.SalesOrderLoadIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
						.FilterSalesOrderStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
						.ConsignmentClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
						.OriginatorClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
						.LocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
						.SalesOrderTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
						.ClientInvoiceGroupTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
						.ClientInvoiceGroupIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
						.DeliveryFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
						.DeliveryToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
						.IsChargeableFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled


					Else
						' Runs only on the change from empty to non-empty text. For example, with
						' location 7 chosen, typing "A" saves 7 and blanks the combo. Typing "AB"
						' skips this block, so 7 is kept. Clearing the text then puts 7 back.
						If Not _isDBSearchTextSuperFilterActive Then
							_isDBSearchTextSuperFilterActive = True
							_SalesOrderLoadIDLockValue = .SalesOrderLoadID
							_FilterSalesOrderStatusIDLockValue = .FilterSalesOrderStatusIDFilterComboBox.SelectedValue
							_ConsignmentClientIDLockValue = .ConsignmentClientIDFilterComboBox.SelectedValue
							_OriginatorClientIDLockValue = .OriginatorClientIDFilterComboBox.SelectedValue
							_LocationIDLockValue = .LocationIDFilterComboBox.SelectedValue
							_SalesOrderTypeIDLockValue = .SalesOrderTypeIDFilterComboBox.SelectedValue
							_ClientInvoiceGroupTypeIDLockValue = .ClientInvoiceGroupTypeIDFilterComboBox.SelectedValue
							_ClientInvoiceGroupIDLockValue = .ClientInvoiceGroupIDFilterComboBox.SelectedValue
							_DeliveryFromDateLockValue = .DeliveryFromDateFilterDatePicker.Value
							_DeliveryToDateLockValue = .DeliveryToDateFilterDatePicker.Value
							_IsChargeableLockValue = .IsChargeableFilterCheckBox.IsChecked
							.SalesOrderLoadID = Nothing
							.FilterSalesOrderStatusIDFilterComboBox.SelectedValue = Nothing
							.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
							.OriginatorClientIDFilterComboBox.SelectedValue = Nothing
							.LocationIDFilterComboBox.SelectedValue = Nothing
							.SalesOrderTypeIDFilterComboBox.SelectedValue = Nothing
							.ClientInvoiceGroupTypeIDFilterComboBox.SelectedValue = Nothing
							.ClientInvoiceGroupIDFilterComboBox.SelectedValue = Nothing
							.DeliveryFromDateFilterDatePicker.Value = Nothing
							.DeliveryToDateFilterDatePicker.Value = Nothing
							.IsChargeableFilterCheckBox.IsChecked = New Boolean?(False)
							' The load selector's text becomes ReadOnly while its picker button
							' becomes Disabled, so no new load can be picked while the text search
							' is active.
							.SalesOrderLoadIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
							.SalesOrderLoadIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Disabled
							.FilterSalesOrderStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
							.ConsignmentClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
							.OriginatorClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
							.LocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
							.SalesOrderTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
							.ClientInvoiceGroupTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
							.ClientInvoiceGroupIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
							.DeliveryFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
							.DeliveryToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
							.IsChargeableFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.ReadOnly
						End If
					End If
					' trigger our dependent filters

					_cfg.DataBinder.SalesOrderLoadIDFilterSelector_SetDisplayValue()

					Grid_DATA.CacheItem = Nothing

					' Only after initialisation: value changes made while the screen is still
					' being set up do not hide the content panel or reset the clicked flag.
					' Afterwards, any change hides the results until Filter is pressed again.
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

					' The cache was cleared above, so this disables the Export button until the
					' grid is reloaded.
					RefreshState()

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try

		End Sub

		''' <summary>
		''' The load selector, status, originator, location, type, invoice group type, invoice
		''' group, both dates and chargeable handlers all run only the shared steps: Filter button
		''' validity, cache clear, content hide and RefreshState.
		''' </summary>
		Public Sub SalesOrderLoadIDFilterSelector_TextChanged(sender As Object, e As EventArgs)

			Try
				With _cfg.Fields

					'ENABLE/DISABLE THE FILTER BUTTON
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
					End If


					Grid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

					RefreshState()

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try

		End Sub

		Public Sub FilterSalesOrderStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

			Try
				With _cfg.Fields

					'ENABLE/DISABLE THE FILTER BUTTON
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
					End If


					Grid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

					RefreshState()

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try

		End Sub

		''' <summary>
		''' The consignment client drives the invoice group list. The group is always cleared, then
		''' either reloaded for the chosen client or emptied and made read-only.
		''' </summary>
		Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

			Try
				With _cfg.Fields

					'ENABLE/DISABLE THE FILTER BUTTON
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
					End If


					' trigger our dependent filters


					If .ConsignmentClientIDFilterComboBox.SelectedValue Is Nothing Then
						.ClientInvoiceGroupIDFilterComboBox.SelectedValue = Nothing
					End If


					If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
						.ClientInvoiceGroupIDFilterComboBox.SelectedValue = Nothing
					End If

					.ClientInvoiceGroupIDFilterComboBox.SelectedValue = Nothing


					If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then

						' Invoice groups are fetched for the selected consignment client only. A
						' failed fetch is turned into a ScreenDataException, which the Catch below
						' sends to SetAbortAndClose.
						FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM = GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceGroup.Get(.ConsignmentClientIDFilterComboBox.SelectedValue)

						If Not FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM.Success Then
							Throw New ScreenDataException(FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM, False, False)
						End If


						' Events are suppressed while the group combo is repopulated, so refilling
						' its items does not run
						' ClientInvoiceGroupIDFilterComboBox_SelectedValueChanged partway through
						' this handler.
						WFSV.IsSuppressEvents = True

						.ClientInvoiceGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM.Data,
													GALROREN.Common.DAL.Silos.ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPID,
													GALROREN.Common.DAL.Silos.ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPNAME)

						WFSV.IsSuppressEvents = False
						' The group combo can be used only once it holds groups for a chosen
						' client.
						.ClientInvoiceGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
					Else

						' With no consignment client, the group list is emptied and the combo made
						' read-only, since groups are only listed for a chosen client.
						.ClientInvoiceGroupIDFilterComboBox.Clear()
						.ClientInvoiceGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly

					End If

					Grid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

					RefreshState()

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try

		End Sub

		Public Sub OriginatorClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

			Try
				With _cfg.Fields

					'ENABLE/DISABLE THE FILTER BUTTON
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
					End If


					Grid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

					RefreshState()

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try

		End Sub

		Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

			Try
				With _cfg.Fields

					'ENABLE/DISABLE THE FILTER BUTTON
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
					End If


					' trigger our dependent filters
					GALROREN.Common.Helpers.FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue


					Grid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

					RefreshState()

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try

		End Sub

		Public Sub SalesOrderTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

			Try
				With _cfg.Fields

					'ENABLE/DISABLE THE FILTER BUTTON
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
					End If


					Grid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

					RefreshState()

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try

		End Sub

		Public Sub ClientInvoiceGroupTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

			Try
				With _cfg.Fields

					'ENABLE/DISABLE THE FILTER BUTTON
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
					End If


					Grid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

					RefreshState()

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try

		End Sub

		Public Sub ClientInvoiceGroupIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

			Try
				With _cfg.Fields

					'ENABLE/DISABLE THE FILTER BUTTON
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
					End If


					Grid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

					RefreshState()

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try

		End Sub

		Public Sub DeliveryFromDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

			Try
				With _cfg.Fields

					'ENABLE/DISABLE THE FILTER BUTTON
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
					End If


					Grid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

					RefreshState()

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try

		End Sub

		Public Sub DeliveryToDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

			Try
				With _cfg.Fields

					'ENABLE/DISABLE THE FILTER BUTTON
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
					End If


					Grid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

					RefreshState()

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try

		End Sub

		Public Sub IsChargeableFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

			Try
				With _cfg.Fields

					'ENABLE/DISABLE THE FILTER BUTTON
					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
					End If


					Grid_DATA.CacheItem = Nothing

					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

					RefreshState()

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try

		End Sub

		''' <summary>
		''' Runs when focus leaves the From date. A date outside the picker's MinValue and MaxValue
		''' is reported and cleared, not clamped.
		''' </summary>
		Public Sub DeliveryFromDateFilterDatePicker_Leave(sender As Object, e As EventArgs)

			With _cfg.Fields

				' Both bounds checks skip an empty value. Once the first check clears the date,
				' the second check is skipped as well.
				If .DeliveryFromDateFilterDatePicker.Value IsNot Nothing AndAlso .DeliveryFromDateFilterDatePicker.Value < .DeliveryFromDateFilterDatePicker.MinValue Then
					MessageBoxHelper.ShowOK($"'Arrival From Date' cannot be before {.DeliveryFromDateFilterDatePicker.MinValue:dd/MM/yyyy}")
					.DeliveryFromDateFilterDatePicker.Value = Nothing
				End If

				If .DeliveryFromDateFilterDatePicker.Value IsNot Nothing AndAlso .DeliveryFromDateFilterDatePicker.Value > .DeliveryFromDateFilterDatePicker.MaxValue Then
					MessageBoxHelper.ShowOK($"'Arrival From Date' cannot be after {.DeliveryFromDateFilterDatePicker.MaxValue:dd/MM/yyyy}")
					.DeliveryFromDateFilterDatePicker.Value = Nothing
				End If

			End With

		End Sub

		''' <summary>
		''' Applies the same bounds rule to the To date as DeliveryFromDateFilterDatePicker_Leave
		''' applies to the From date.
		''' </summary>
		Public Sub DeliveryToDateFilterDatePicker_Leave(sender As Object, e As EventArgs)

			With _cfg.Fields

				If .DeliveryToDateFilterDatePicker.Value IsNot Nothing AndAlso .DeliveryToDateFilterDatePicker.Value < .DeliveryToDateFilterDatePicker.MinValue Then
					MessageBoxHelper.ShowOK($"'Arrival To Date' cannot be before {.DeliveryToDateFilterDatePicker.MinValue:dd/MM/yyyy}")
					.DeliveryToDateFilterDatePicker.Value = Nothing
				End If

				If .DeliveryToDateFilterDatePicker.Value IsNot Nothing AndAlso .DeliveryToDateFilterDatePicker.Value > .DeliveryToDateFilterDatePicker.MaxValue Then
					MessageBoxHelper.ShowOK($"'Arrival To Date' cannot be after {.DeliveryToDateFilterDatePicker.MaxValue:dd/MM/yyyy}")
					.DeliveryToDateFilterDatePicker.Value = Nothing
				End If

			End With

		End Sub

		''' <summary>
		''' Gives other screen classes the state computed by the last RefreshState, without
		''' recomputing it.
		''' </summary>
		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property


		''' <summary>
		''' Forgets any saved filter snapshot, ends the text search mode and unlocks every filter
		''' control. The values in the controls are left alone.
		''' </summary>
		Friend Sub ResetSuperFilterValues()

			With _cfg.Fields

				_isDBSearchTextSuperFilterActive = False
				_SalesOrderLoadIDLockValue = Nothing
				_FilterSalesOrderStatusIDLockValue = Nothing
				_ConsignmentClientIDLockValue = Nothing
				_OriginatorClientIDLockValue = Nothing
				_LocationIDLockValue = Nothing
				_SalesOrderTypeIDLockValue = Nothing
				_ClientInvoiceGroupTypeIDLockValue = Nothing
				_ClientInvoiceGroupIDLockValue = Nothing
				_DeliveryFromDateLockValue = Nothing
				_DeliveryToDateLockValue = Nothing
				' False, not Nothing, because this lock field is a non-nullable Boolean.
				_IsChargeableLockValue = False

				.SalesOrderLoadIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
				' The picker button is unlocked along with its selector, which undoes the Disabled
				' state set when the text search began.
				.SalesOrderLoadIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
				.FilterSalesOrderStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
				.ConsignmentClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
				.OriginatorClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
				.LocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
				.SalesOrderTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
				.ClientInvoiceGroupTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
				.ClientInvoiceGroupIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
				.DeliveryFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
				.DeliveryToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled
				.IsChargeableFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = Security.PermissionType.Enabled

			End With

		End Sub

		''' <summary>
		''' Grid data counts as absent when no cache item is loaded or its data is empty. Every
		''' filter handler clears the cache, so after any filter change this reports no data until
		''' the grid reloads.
		''' </summary>
		Protected Function GetState() As State

			With _cfg.Fields

				Return New State(Grid_DATA.CacheItem Is Nothing OrElse
								 GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))

			End With

		End Function

		''' <summary>
		''' Recomputes the screen state and rebuilds the Export button and grid tab permissions from
		''' it. It is called after each filter change.
		''' </summary>
		Public Sub RefreshState()

			Try
				With _cfg.Fields
					_currentState = Me.GetState

					'Start - enable any buttons or other control in their maximum (most permissive) state
					.GridTab.ControlPermissions.ResetState()
					.ExportReportButton.ControlPermissions.ResetState()

					If _currentState.HasNoGridData Then
						' Only the Export button depends on state. It is disabled when there is no
						' grid data, so an empty or stale list cannot be exported.
						.ExportReportButton.ControlPermissions.StatePermissionType = Security.PermissionType.Disabled
					End If

					'Now apply permissions from the most permissive state
					.ExportReportButton.ControlPermissions.ApplyPermissionType()
					.GridTab.ControlPermissions.ApplyPermissionType()

				End With


			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

			End Try

		End Sub

	End Class

End Namespace
