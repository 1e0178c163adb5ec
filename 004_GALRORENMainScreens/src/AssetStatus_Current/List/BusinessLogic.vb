' Handles user actions on the current asset status list screen: exporting a PDF report, keyboard
' shortcuts, grid refresh and drill-down, and the filter panel. Every handler works through the
' shared Configuration held in _cfg, reading filter controls from its Fields, loading the grid
' through its DataBinder and calling its Refresh. Changing any filter re-checks filter validity to
' set the Filter button's permission and drops the cached grid data in Grid_DATA. Once the screen
' is initialised, a filter change also clears IsFilterButtonClicked and hides the content panel
' until the user filters again. The Filter button validates the date ranges before clearing the
' cache and refreshing, while the Clear button resets every filter and the spawn parameters.
' Errors in the key and filter-change handlers are recorded with SetAbortAndClose and, when that
' marks the screen for abort, passed on to MainForm.ScreenCriticalError.
Option Strict On
Option Explicit On
Option Infer Off

#Region "Imports"

Imports System.Collections.Generic
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Scrollers
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

#End Region

Namespace AssetStatus_Current.List


''' <summary>
''' Event logic for the screen; it holds no state of its own beyond the Configuration, so every
''' decision reads the current control values and flags from _cfg at the moment the event fires.
''' </summary>
Public Class BusinessLogic

#Region "Constructors"

	''' <summary>
	''' Stores the screen configuration that every handler below reads its fields, data binder and
	''' flags from; it must be the configuration of the screen whose events are wired here.
	''' </summary>
	Public Sub New(ByVal config As Configuration)
		_cfg = config
	End Sub

#End Region

#Region "Custom Methods - Export Report Button Click"

	''' <summary>
	''' Builds the report from the asset type, consignment client, owner client and service type
	''' filters plus the not-pending-delivery check box, then opens it as a PDF; the date and asset
	''' status, model and manufacturer filters are not passed to the report.
	''' </summary>
	Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)

		' The With block lets the report constructor read the filter controls directly from the
		' screen's Fields.
		With _cfg.Fields

			' Unlike the filter handlers, failures here are reported in a message box and logged,
			' and the screen stays open rather than being aborted.
			Try

				'set defaults
				Dim _parameters As New RalnoRo.Reporting.Helpers.ReportHelper(New Common.Reports.AssetStatus_Current.Custom.Report(.AssetTypeIDFilterComboBox.SelectedValue,
																																		.ConsignmentClientIDFilterComboBox.SelectedValue,
																																		.OwnerClientIDFilterComboBox.SelectedValue,
																																		.ServiceTypeIDFilterComboBox.SelectedValue,
																																		.IsNotPendingDeliveryFilterCheckBox.IsChecked.Value))

				' OpenAsPDF signals failure through its return value rather than throwing, so a
				' False result is shown using the helper's own ErrorMessage.
				If Not _parameters.OpenAsPDF() Then
					MessageBoxHelper.ShowOK(_parameters.ErrorMessage)
				End If

			Catch ex As CacheItemException

				' CacheItemException is caught before the general Exception because VB uses the
				' first matching Catch; reordering would hide its UserErrorMessage behind the raw
				' message.
				MainForm.LogCustomMethodException(ex)

				' The user sees the exception's user-facing text, while the logged exception keeps
				' the full detail.
				MessageBoxHelper.ShowOK(ex.UserErrorMessage)

			Catch ex As Exception

				MainForm.LogCustomMethodException(ex)
				MessageBoxHelper.ShowOK(ex.Message)

			End Try

		End With

	End Sub

#End Region

#Region "Custom Methods - KeyDowns"

	''' <summary>
	''' Screen-level key handler: swallows Esc and Alt+F4, toggles the filter panel on F4, and runs
	''' the Filter or Clear action on Alt+F or Alt+L when that button is enabled.
	''' </summary>
	Public Sub KeyDown(e As KeyEventArgs)

		' Every Exit Sub below still runs the Finally block, so the abort check happens after each
		' key, handled or not.
		Try

			With _cfg

				'prevent default exiting behaviour (Esc)
				If e.KeyCode = Keys.Escape Then Exit Sub

				'prevent default close behaviour (Alt+F4)
				If e.Alt And e.KeyCode = Keys.F4 Then Exit Sub

				'filter button
				If e.KeyCode = Keys.F4 Then

					' A zero-width expanded filter column means the panel is collapsed, so F4 acts
					' on the expand button; any other width acts on the collapse button.
					Dim _filterPanelWidth As Single = App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width

					If _filterPanelWidth = 0 Then
						_cfg.Fields.FilterPanelExpandButton.Highlight()
					Else
						_cfg.Fields.FilterPanelCollapseButton.Highlight()
					End If

					' The Alt+F4 test above must stay before this block, because this F4 test
					' ignores Alt and would otherwise treat Alt+F4 as a filter panel toggle.
					Exit Sub

				End If

				'filter
				If e.Alt And e.KeyCode = Keys.F Then

					With .Fields.FilterPanelFilterButton

						' The shortcut honours the same permission as the button, so a disabled or
						' invalid Filter button cannot be triggered from the keyboard.
						If .ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							.Select()
							' Focus is moved to the button first, then its click handler is called
							' directly; Nothing is passed for sender and e because
							' FilterButton_Click does not read them.
							_cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
						End If

					End With

					Exit Sub

				End If

				'clear
				If e.Alt And e.KeyCode = Keys.L Then

					With .Fields.FilterPanelClearButton

						If .ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							.Select()
							' Same pattern as Alt+F: the Clear action only runs when its button is
							' currently enabled.
							_cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
						End If

					End With

					Exit Sub

				End If

			End With

		Catch ex As ScreenDataException

			' ScreenDataException carries the parameter text and user message, so they are handed
			' to SetAbortAndClose along with the exception.
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception

			_cfg.SetAbortAndClose(ex)

		Finally

			' Only escalates when one of the catches above actually flagged the screen for abort
			' and close.
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

		End Try

	End Sub

#End Region

#Region "Custom Methods - Grid"

	''' <summary>
	''' Runs when the grid tab is shown: initialises the grid on first use, then reloads it only
	''' when the screen is still initialising, the grid is marked dirty, or the cached grid data is
	''' no longer valid; otherwise the existing rows are kept.
	''' </summary>
	Public Sub RefreshGrids_GridTab(ByVal sender As Object,
								   ByVal e As EventArgs)

		' Initialisation has to come before Refresh_Grid, which binds data into the grid.
		If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

		If Not _cfg.IsInitialised OrElse
		   _cfg.Fields.Grid.IsDirty OrElse
		   Not Grid_DATA.IsValid() Then
			_cfg.DataBinder.Refresh_Grid()
			' After a successful reload the grid is enabled as far as its data dependency is
			' concerned.
			_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
		End If

	End Sub

	''' <summary>
	''' Handles grid row buttons by name; only the View Asset button is handled, and other names
	''' fall through with no action.
	''' </summary>
	Public Sub Grid_ButtonClick(ByVal sender As Object,
							   ByVal buttonName As String,
							   ByVal row As GridRow)

		With _cfg.Fields

			Select Case buttonName

				Case Fields.Grid_Columns.ViewAssetButton.Name
					' Rows without an asset status are skipped, so nothing opens for them.
					If row.Value(Fields.Grid_Columns.AssetStatusID) IsNot Nothing Then
						' Opens the asset list screen pre-filtered from this row's model, type,
						' owner, consignment client, status and manufacturer, plus the screen's
						' consignment arrival date range and service type filter; row values are
						' cast to Integer? so empty cells pass through as Nothing.
						App.MainForm.OpenScreen(GetType(Screens.Asset.List.Configuration),
											New Screens.Asset.List.SpawnParameters With {.AssetModelID = CType(row.Value(Fields.Grid_Columns.AssetModelID), Integer?),
																		.AssetTypeID = CType(row.Value(Fields.Grid_Columns.AssetTypeID), Integer?),
																		.CompositeOwnerClientID = CType(row.Value(Fields.Grid_Columns.OwnerClientID), Integer?),
																		.ConsignmentClientID = CType(row.Value(Fields.Grid_Columns.ConsignmentClientID), Integer?),
																		.DeliveryFromDate = _cfg.Fields.ConsignmentArrivalFromDateFilterDatePicker.Value,
																		.DeliveryToDate = _cfg.Fields.ConsignmentArrivalToDateFilterDatePicker.Value,
																		.FilterAssetStatusID = CType(row.Value(Fields.Grid_Columns.AssetStatusID), Integer?),
																		.FilterServiceTypeID = _cfg.Fields.ServiceTypeIDFilterComboBox.SelectedValue,
																		.ManufacturerID = CType(row.Value(Fields.Grid_Columns.ManufacturerID), Integer?)},
										 False)
					End If
			End Select

		End With

	End Sub

	''' <summary>
	''' A double click behaves like pressing View Asset, but only for rows whose HasTotalCount is
	''' true.
	''' </summary>
	Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
		With _cfg.Fields
			' The button counts as usable when enabled, or when merely selectable and it is
			' neither a data action nor modal; CBool of an empty HasTotalCount cell gives False,
			' so such rows are ignored.
			If (Fields.Grid_Columns.ViewAssetButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
				(Fields.Grid_Columns.ViewAssetButton.ControlPermissions.CurrentPermissionType = PermissionType.Selectable _
				AndAlso Not Fields.Grid_Columns.ViewAssetButton.IsDataAction _
				AndAlso Not Fields.Grid_Columns.ViewAssetButton.ControlPermissions.IsModal)) AndAlso
			   CBool(row.Value(Fields.Grid_Columns.HasTotalCount)) Then
				Grid_ButtonClick(sender, Fields.Grid_Columns.ViewAssetButton.Name, row)

			End If
		End With
	End Sub

#End Region

#Region "Custom Methods - Filter Fields"

	''' <summary>
	''' Checks both date ranges before filtering; if either has a From date later than its To date,
	''' every failed rule is shown in one message and nothing is refreshed.
	''' </summary>
	Public Sub FilterButton_Click(ByVal sender As Object,
								 ByVal e As EventArgs)

		With _cfg.Fields

			Dim _validationMessages As New List(Of String)

			' A comparison involving an empty date gives Nothing, which If treats as false, so an
			' open-ended range passes; for example From 10/05 and To 01/05 adds the first message.
			If .ConsignmentArrivalFromDateFilterDatePicker.Value > .ConsignmentArrivalToDateFilterDatePicker.Value Then _validationMessages.Add("'Consignment Arrival From Date' cannot be after 'Consignment Arrival To Date'")
			If .ProcessingCompleteFromDateFilterDatePicker.Value > .ProcessingCompleteToDateFilterDatePicker.Value Then _validationMessages.Add("'Processing Complete From Date' cannot be after 'Processing Complete To Date'")

			If _validationMessages.Count > 0 Then

				' The messages are joined with Constants.NEW_LINE, so both range errors appear
				' together when both fail.
				MessageBoxHelper.ShowOK(String.Join(Constants.NEW_LINE, _validationMessages))
				Exit Sub

			End If

		End With

		'clear cache
		Grid_DATA.CacheItem = Nothing

		' Set before Refresh so the refresh runs in the filtered state; the filter-change handlers
		' reset it to False.
		_cfg.IsFilterButtonClicked = True

		' The grid cache was dropped just above, so this refresh cannot reuse rows loaded for
		' earlier filters.
		_cfg.Refresh()

	End Sub

	''' <summary>
	''' Resets the screen to an unfiltered state: drops cached grid data, discards any spawn
	''' parameters the screen was opened with, empties every filter control and refreshes.
	''' </summary>
	Public Sub ClearFilterButton_Click(ByVal sender As Object,
									  ByVal e As EventArgs)

		With _cfg.Fields

			'clear cache
			Grid_DATA.CacheItem = Nothing

			'clear state
			_cfg.SpawnParameters = New SpawnParameters

			'set field values
			.AssetStatusIDFilterComboBox.SelectedValue = Nothing
			' The asset type filter is emptied before the asset model filter because the type
			' drives which models are listed.
			.AssetTypeIDFilterComboBox.SelectedValue = Nothing
			.AssetModelIDFilterComboBox.SelectedValue = Nothing
			.ManufacturerIDFilterComboBox.SelectedValue = Nothing
			.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
			.OwnerClientIDFilterComboBox.SelectedValue = Nothing
			.ServiceTypeIDFilterComboBox.SelectedValue = Nothing
			.ConsignmentArrivalFromDateFilterDatePicker.Value = Nothing
			.ConsignmentArrivalToDateFilterDatePicker.Value = Nothing
			.ProcessingCompleteFromDateFilterDatePicker.Value = Nothing
			.ProcessingCompleteToDateFilterDatePicker.Value = Nothing
			' The check box is set to False, not Nothing, so it returns to unchecked rather than
			' an empty state.
			.IsNotPendingDeliveryFilterCheckBox.IsChecked = False

			' Cleared before Refresh so the refresh runs in the unfiltered state, the opposite of
			' FilterButton_Click.
			_cfg.IsFilterButtonClicked = False

			_cfg.Refresh()

		End With

	End Sub

	''' <summary>
	''' Collapses the filter panel, then moves focus forward from the first control of the content
	''' panel so the keyboard focus does not stay in the hidden filters.
	''' </summary>
	Public Sub CollapseFilterButton_Click(ByVal sender As Object,
										 ByVal e As EventArgs)
		App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
		_cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL).Controls(0), True)
	End Sub

	Public Sub ExpandFilterButton_Click(ByVal sender As Object,
									   ByVal e As EventArgs)
		' Expands the filter panel and puts focus on the first filter so the user can type
		' straight away.
		App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
		_cfg.SelectFirstFilter()
	End Sub

	''' <summary>
	''' Sequence shared by every filter-change handler: re-evaluate all filters to enable or block
	''' the Filter button, drop cached grid data, and, once initialised, mark the data as needing a
	''' new filter.
	''' </summary>
	Public Sub AssetStatusIDFilterComboBox_SelectedValueChanged(ByVal sender As Object,
													   ByVal e As EventArgs)

		Try

			With _cfg.Fields

				' Validity is checked across all filters, not just this one, so one change can
				' unblock a button an earlier value had blocked.
				If _cfg.DataBinder.Filters_IsValid() Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.OtherValidationsFailed
				End If

			End With

			' Dropping the cache means rows loaded for the previous filter values are not reused
			' by the next grid refresh.
			Grid_DATA.CacheItem = Nothing

			' Skipped while the screen is still initialising, so setting default filter values
			' during setup does not hide the content panel.
			If _cfg.IsInitialised Then

				'this will set IsFilterButtonClicked back to False
				_cfg.IsFilterButtonClicked = False

				'hide the grid / histo to show the user they have to refresh the data
				_cfg.SetContentPanelVisibility(False)

			End If

		Catch ex As ScreenDataException

			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception

			_cfg.SetAbortAndClose(ex)

		Finally

			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

		End Try

	End Sub

	''' <summary>
	''' Asset type change, which also rebuilds the dependent asset model list before the common
	''' filter-change steps run.
	''' </summary>
	Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object,
													   ByVal e As EventArgs)

		Try

			With _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid() Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.OtherValidationsFailed
				End If

				' The model choice is cleared first, since a model picked for the previous type
				' may not belong to the new one.
				.AssetModelIDFilterComboBox.SelectedValue = Nothing

				If .AssetTypeIDFilterComboBox.SelectedValue.HasValue Then
					' Loads the models for the chosen type into the filter panel cache; a failed
					' result is raised as ScreenDataException and ends in the abort path below.
					FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue)
					If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then
						Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)
					Else
						' Events are flagged as suppressed around Initialize and restored right
						' after, so repopulating the model list is not handled as a user change.
						WFSV.IsSuppressEvents = True
						.AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, AssetModel_SimpleList.Fields.ASSETMODELID, AssetModel_SimpleList.Fields.ASSETMODELNAME)
						WFSV.IsSuppressEvents = False
						.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
					End If
				Else
					' With no type chosen the model list is emptied and disabled, so a model
					' cannot be picked without a type.
					.AssetModelIDFilterComboBox.Clear()
					.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
				End If

			End With

			Grid_DATA.CacheItem = Nothing

			If _cfg.IsInitialised Then

				'this will set IsFilterButtonClicked back to False
				_cfg.IsFilterButtonClicked = False

				'hide the grid / histo to show the user they have to refresh the data
				_cfg.SetContentPanelVisibility(False)

			End If

		Catch ex As ScreenDataException

			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception

			_cfg.SetAbortAndClose(ex)

		Finally

			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

		End Try

	End Sub

	''' <summary>
	''' Asset model change: no dependent lists, only the shared validity, cache and content panel
	''' steps.
	''' </summary>
	Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(ByVal sender As Object,
													   ByVal e As EventArgs)

		Try

			With _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid() Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.OtherValidationsFailed
				End If

			End With

			Grid_DATA.CacheItem = Nothing

			If _cfg.IsInitialised Then

				'this will set IsFilterButtonClicked back to False
				_cfg.IsFilterButtonClicked = False

				'hide the grid / histo to show the user they have to refresh the data
				_cfg.SetContentPanelVisibility(False)

			End If

		Catch ex As ScreenDataException

			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception

			_cfg.SetAbortAndClose(ex)

		Finally

			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

		End Try

	End Sub

	''' <summary>
	''' Manufacturer change: same shared steps as the other filters.
	''' </summary>
	Public Sub ManufacturerIDFilterComboBox_SelectedValueChanged(ByVal sender As Object,
													   ByVal e As EventArgs)

		Try

			With _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid() Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.OtherValidationsFailed
				End If

			End With

			Grid_DATA.CacheItem = Nothing

			If _cfg.IsInitialised Then

				'this will set IsFilterButtonClicked back to False
				_cfg.IsFilterButtonClicked = False

				'hide the grid / histo to show the user they have to refresh the data
				_cfg.SetContentPanelVisibility(False)

			End If

		Catch ex As ScreenDataException

			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception

			_cfg.SetAbortAndClose(ex)

		Finally

			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

		End Try

	End Sub

	''' <summary>
	''' Consignment client change: same shared steps as the other filters.
	''' </summary>
	Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object,
													   ByVal e As EventArgs)

		Try

			With _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid() Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.OtherValidationsFailed
				End If

			End With

			Grid_DATA.CacheItem = Nothing

			If _cfg.IsInitialised Then

				'this will set IsFilterButtonClicked back to False
				_cfg.IsFilterButtonClicked = False

				'hide the grid / histo to show the user they have to refresh the data
				_cfg.SetContentPanelVisibility(False)

			End If

		Catch ex As ScreenDataException

			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception

			_cfg.SetAbortAndClose(ex)

		Finally

			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

		End Try

	End Sub

	''' <summary>
	''' Owner client change: same shared steps as the other filters.
	''' </summary>
	Public Sub OwnerClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object,
													   ByVal e As EventArgs)

		Try

			With _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid() Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.OtherValidationsFailed
				End If

			End With

			Grid_DATA.CacheItem = Nothing

			If _cfg.IsInitialised Then

				'this will set IsFilterButtonClicked back to False
				_cfg.IsFilterButtonClicked = False

				'hide the grid / histo to show the user they have to refresh the data
				_cfg.SetContentPanelVisibility(False)

			End If

		Catch ex As ScreenDataException

			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception

			_cfg.SetAbortAndClose(ex)

		Finally

			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

		End Try

	End Sub

	''' <summary>
	''' Service type change: same shared steps; this value also feeds the report export and the View
	''' Asset drill-down.
	''' </summary>
	Public Sub ServiceTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object,
													   ByVal e As EventArgs)

		Try

			With _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid() Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.OtherValidationsFailed
				End If

			End With

			Grid_DATA.CacheItem = Nothing

			If _cfg.IsInitialised Then

				'this will set IsFilterButtonClicked back to False
				_cfg.IsFilterButtonClicked = False

				'hide the grid / histo to show the user they have to refresh the data
				_cfg.SetContentPanelVisibility(False)

			End If

		Catch ex As ScreenDataException

			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception

			_cfg.SetAbortAndClose(ex)

		Finally

			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

		End Try

	End Sub

	''' <summary>
	''' Consignment arrival From date change; the From/To order is only enforced later by
	''' FilterButton_Click, so here only validity, cache and content panel are updated.
	''' </summary>
	Public Sub ConsignmentArrivalFromDateFilterDatePicker_ValueChanged(ByVal sender As Object,
													   ByVal e As EventArgs)

		Try

			With _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid() Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.OtherValidationsFailed
				End If

			End With

			Grid_DATA.CacheItem = Nothing

			If _cfg.IsInitialised Then

				'this will set IsFilterButtonClicked back to False
				_cfg.IsFilterButtonClicked = False

				'hide the grid / histo to show the user they have to refresh the data
				_cfg.SetContentPanelVisibility(False)

			End If

		Catch ex As ScreenDataException

			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception

			_cfg.SetAbortAndClose(ex)

		Finally

			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

		End Try

	End Sub

	''' <summary>
	''' Consignment arrival To date change: same shared steps as the From date.
	''' </summary>
	Public Sub ConsignmentArrivalToDateFilterDatePicker_ValueChanged(ByVal sender As Object,
													   ByVal e As EventArgs)

		Try

			With _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid() Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.OtherValidationsFailed
				End If

			End With

			Grid_DATA.CacheItem = Nothing

			If _cfg.IsInitialised Then

				'this will set IsFilterButtonClicked back to False
				_cfg.IsFilterButtonClicked = False

				'hide the grid / histo to show the user they have to refresh the data
				_cfg.SetContentPanelVisibility(False)

			End If

		Catch ex As ScreenDataException

			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception

			_cfg.SetAbortAndClose(ex)

		Finally

			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

		End Try

	End Sub

	''' <summary>
	''' Processing complete From date change: same shared steps as the other date filters.
	''' </summary>
	Public Sub ProcessingCompleteFromDateFilterDatePicker_ValueChanged(ByVal sender As Object,
													   ByVal e As EventArgs)

		Try

			With _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid() Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.OtherValidationsFailed
				End If

			End With

			Grid_DATA.CacheItem = Nothing

			If _cfg.IsInitialised Then

				'this will set IsFilterButtonClicked back to False
				_cfg.IsFilterButtonClicked = False

				'hide the grid / histo to show the user they have to refresh the data
				_cfg.SetContentPanelVisibility(False)

			End If

		Catch ex As ScreenDataException

			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception

			_cfg.SetAbortAndClose(ex)

		Finally

			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

		End Try

	End Sub

	''' <summary>
	''' Processing complete To date change: same shared steps as the other date filters.
	''' </summary>
	Public Sub ProcessingCompleteToDateFilterDatePicker_ValueChanged(ByVal sender As Object,
													   ByVal e As EventArgs)

		Try

			With _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid() Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.OtherValidationsFailed
				End If

			End With

			Grid_DATA.CacheItem = Nothing

			If _cfg.IsInitialised Then

				'this will set IsFilterButtonClicked back to False
				_cfg.IsFilterButtonClicked = False

				'hide the grid / histo to show the user they have to refresh the data
				_cfg.SetContentPanelVisibility(False)

			End If

		Catch ex As ScreenDataException

			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception

			_cfg.SetAbortAndClose(ex)

		Finally

			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

		End Try

	End Sub

	''' <summary>
	''' Not-pending-delivery check box change: same shared steps; this value is also passed to the
	''' report export.
	''' </summary>
	Public Sub IsNotPendingDeliveryFilterCheckBox_ToggleStateChanged(ByVal sender As Object,
													   ByVal e As EventArgs)

		Try

			With _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid() Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.OtherValidationsFailed
				End If

			End With

			Grid_DATA.CacheItem = Nothing

			If _cfg.IsInitialised Then

				'this will set IsFilterButtonClicked back to False
				_cfg.IsFilterButtonClicked = False

				'hide the grid / histo to show the user they have to refresh the data
				_cfg.SetContentPanelVisibility(False)

			End If

		Catch ex As ScreenDataException

			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

		Catch ex As Exception

			_cfg.SetAbortAndClose(ex)

		Finally

			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

		End Try

	End Sub

	''' <summary>
	''' On leaving the field, a date outside the picker's MinValue..MaxValue range is reported and
	''' cleared; for example with MinValue 01/01/2000, entering 15/06/1999 shows "cannot be before
	''' 01/01/2000" and empties the field.
	''' </summary>
	Public Sub ConsignmentArrivalFromDateFilterDatePicker_Leave(ByVal sender As Object,
																		 ByVal e As EventArgs)

		With _cfg.Fields

			If .ConsignmentArrivalFromDateFilterDatePicker.Value.HasValue AndAlso .ConsignmentArrivalFromDateFilterDatePicker.Value < .ConsignmentArrivalFromDateFilterDatePicker.MinValue Then
				MessageBoxHelper.ShowOK($"'Consignment Arrival From Date' cannot be before {.ConsignmentArrivalFromDateFilterDatePicker.MinValue:dd/MM/yyyy}")
				.ConsignmentArrivalFromDateFilterDatePicker.Value = Nothing
			End If

			' After the first check clears the value HasValue is false, so at most one of the two
			' messages is shown.
			If .ConsignmentArrivalFromDateFilterDatePicker.Value.HasValue AndAlso .ConsignmentArrivalFromDateFilterDatePicker.Value > .ConsignmentArrivalFromDateFilterDatePicker.MaxValue Then
				MessageBoxHelper.ShowOK($"'Consignment Arrival From Date' cannot be after {.ConsignmentArrivalFromDateFilterDatePicker.MaxValue:dd/MM/yyyy}")
				.ConsignmentArrivalFromDateFilterDatePicker.Value = Nothing
			End If

		End With

	End Sub

	''' <summary>
	''' Same range check as the From date, applied to the consignment arrival To date's own bounds.
	''' </summary>
	Public Sub ConsignmentArrivalToDateFilterDatePicker_Leave(ByVal sender As Object,
																		 ByVal e As EventArgs)

		With _cfg.Fields

			If .ConsignmentArrivalToDateFilterDatePicker.Value.HasValue AndAlso .ConsignmentArrivalToDateFilterDatePicker.Value < .ConsignmentArrivalToDateFilterDatePicker.MinValue Then
				MessageBoxHelper.ShowOK($"'Consignment Arrival To Date' cannot be before {.ConsignmentArrivalToDateFilterDatePicker.MinValue:dd/MM/yyyy}")
				.ConsignmentArrivalToDateFilterDatePicker.Value = Nothing
			End If

			If .ConsignmentArrivalToDateFilterDatePicker.Value.HasValue AndAlso .ConsignmentArrivalToDateFilterDatePicker.Value > .ConsignmentArrivalToDateFilterDatePicker.MaxValue Then
				MessageBoxHelper.ShowOK($"'Consignment Arrival To Date' cannot be after {.ConsignmentArrivalToDateFilterDatePicker.MaxValue:dd/MM/yyyy}")
				.ConsignmentArrivalToDateFilterDatePicker.Value = Nothing
			End If

		End With

	End Sub

	''' <summary>
	''' Same range check, applied to the processing complete From date's own bounds.
	''' </summary>
	Public Sub ProcessingCompleteFromDateFilterDatePicker_Leave(ByVal sender As Object,
																		 ByVal e As EventArgs)

		With _cfg.Fields

			If .ProcessingCompleteFromDateFilterDatePicker.Value.HasValue AndAlso .ProcessingCompleteFromDateFilterDatePicker.Value < .ProcessingCompleteFromDateFilterDatePicker.MinValue Then
				MessageBoxHelper.ShowOK($"'Processing Complete From Date' cannot be before {.ProcessingCompleteFromDateFilterDatePicker.MinValue:dd/MM/yyyy}")
				.ProcessingCompleteFromDateFilterDatePicker.Value = Nothing
			End If

			If .ProcessingCompleteFromDateFilterDatePicker.Value.HasValue AndAlso .ProcessingCompleteFromDateFilterDatePicker.Value > .ProcessingCompleteFromDateFilterDatePicker.MaxValue Then
				MessageBoxHelper.ShowOK($"'Processing Complete From Date' cannot be after {.ProcessingCompleteFromDateFilterDatePicker.MaxValue:dd/MM/yyyy}")
				.ProcessingCompleteFromDateFilterDatePicker.Value = Nothing
			End If

		End With

	End Sub

	''' <summary>
	''' Same range check, applied to the processing complete To date's own bounds; any clearing here
	''' happens before FilterButton_Click compares From and To.
	''' </summary>
	Public Sub ProcessingCompleteToDateFilterDatePicker_Leave(ByVal sender As Object,
																		 ByVal e As EventArgs)

		With _cfg.Fields

			If .ProcessingCompleteToDateFilterDatePicker.Value.HasValue AndAlso .ProcessingCompleteToDateFilterDatePicker.Value < .ProcessingCompleteToDateFilterDatePicker.MinValue Then
				MessageBoxHelper.ShowOK($"'Processing Complete To Date' cannot be before {.ProcessingCompleteToDateFilterDatePicker.MinValue:dd/MM/yyyy}")
				.ProcessingCompleteToDateFilterDatePicker.Value = Nothing
			End If

			If .ProcessingCompleteToDateFilterDatePicker.Value.HasValue AndAlso .ProcessingCompleteToDateFilterDatePicker.Value > .ProcessingCompleteToDateFilterDatePicker.MaxValue Then
				MessageBoxHelper.ShowOK($"'Processing Complete To Date' cannot be after {.ProcessingCompleteToDateFilterDatePicker.MaxValue:dd/MM/yyyy}")
				.ProcessingCompleteToDateFilterDatePicker.Value = Nothing
			End If

		End With

	End Sub

#End Region

#Region "Private Member Variables"

	''' <summary>
	''' The owning screen's configuration, set once in the constructor; it gives every handler the
	''' screen's controls, data binder, flags and abort state.
	''' </summary>
	Private ReadOnly _cfg As Configuration

#End Region

End Class

End Namespace
