' Runs the user-facing logic of a sales order line report screen: filter panel edits, keyboard
' shortcuts, running or clearing the filter, and two export buttons. Each filter change re-checks
' whether the filter can run, rebuilds the dependent lists, drops the cached grid data, hides
' stale results and then calls RefreshState. RefreshState builds a State from the selected client
' and the cached grid data, and enables the export buttons only when both are present. Every
' handler works through the shared Configuration, reading and writing its Fields, DataBinder and
' flags such as IsInitialised, IsFilterButtonClicked and IsAbortAndClose. The change handlers,
' KeyDown and RefreshState turn any exception into an abort-and-close of the screen.
Imports System.Windows.Forms
Imports GALROREN.Common
Imports GALROREN.Common.DAL.ScreenSPs
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Screen_Data_Definitions
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Helpers
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Enums
Imports RalnoRo.WinForms.Events
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings

Namespace SalesOrderLine_Report.Details

''' <summary>
''' Event sink for one screen instance. Each public Sub is wired to a control event and reads the
''' screen's controls through _cfg.Fields.
''' </summary>
Public Class BusinessLogic

	''' <summary>
	''' Shared screen context that supplies controls, the data binder, custom methods and the abort
	''' and filter flags. It is set once in the constructor.
	''' </summary>
	Private ReadOnly _cfg As Configuration
	''' <summary>
	''' Last State computed by RefreshState. It stays Nothing until RefreshState first runs, so
	''' CurrentState should not be read before then.
	''' </summary>
	Private _currentState As State

	Public Sub New(config As Configuration)
		_cfg = config
	End Sub


	''' <summary>
	''' Passes the export to the screen's custom method. The result is kept on _cfg, and its
	''' message, if there is one, is shown without closing the screen.
	''' </summary>
	Public Sub ExportSalesOrderLine_AssetSummaryButton_Click(sender As Object, e As EventArgs)
		Dim f As Fields = _cfg.Fields

		Try
			' Storing the result on _cfg keeps the outcome of the last custom call readable after
			' this handler returns.
			_Cfg.CustomMethodResult = _cfg.CustomMethods.ExportSalesOrderLine_AssetSummaryButton_Click(sender, e)
			If (_Cfg.CustomMethodResult.HasMessage) Then Call MessageBoxHelper.ShowOK(_Cfg.CustomMethodResult.UserMessage, False)
		Catch ex As Exception
			' Export failures are logged and shown, and the screen stays open, unlike the
			' filter handlers, which abort and close.
			Call MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Report\SalesOrderLine_Report.Details\BusinessLogic.vb", "ExportSalesOrderLine_AssetSummaryButton_Click")
			MessageBoxHelper.ShowOK(ex.Message)
		End Try
	End Sub


	''' <summary>
	''' Same flow as the summary export, but it calls the breakdown custom method.
	''' </summary>
	Public Sub ExportSalesOrderLine_AssetBreakdownButton_Click(sender As Object, e As EventArgs)
		Dim f As Fields = _cfg.Fields

		Try
			_Cfg.CustomMethodResult = _cfg.CustomMethods.ExportSalesOrderLine_AssetBreakdownButton_Click(sender, e)
			If (_Cfg.CustomMethodResult.HasMessage) Then Call MessageBoxHelper.ShowOK(_Cfg.CustomMethodResult.UserMessage, False)
		Catch ex As Exception
			' The method name passed here tags the log entry with this handler.
			Call MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\SalesOrderLine_Report\SalesOrderLine_Report.Details\BusinessLogic.vb", "ExportSalesOrderLine_AssetBreakdownButton_Click")
			MessageBoxHelper.ShowOK(ex.Message)
		End Try
	End Sub

#Region " Form Generated Code "

	''' <summary>
	''' Maps shortcuts to filter panel actions. F4 highlights whichever expand or collapse button
	''' applies, Alt+F runs the filter and Alt+L clears it.
	''' </summary>
	Public Sub KeyDown(e As KeyEventArgs)

		Try
			With _cfg
				If (e.KeyCode = Keys.F11) Then
				ElseIf (e.Alt = True And e.KeyCode = Keys.C) Then
				ElseIf (e.KeyCode = Keys.F4) Then
					' A width of zero means the expanded filter panel is hidden. In that case the
					' expand button is the one that applies.
					If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
						Call _cfg.Fields.FilterPanelExpandButton.Highlight
					Else
						Call _cfg.Fields.FilterPanelCollapseButton.Highlight
					End If
				ElseIf (e.Alt = True And e.KeyCode = Keys.F) Then
					' The shortcut obeys the same permission as the button. When the filter is
					' invalid, Alt+F does nothing instead of bypassing the disabled state.
					If (_cfg.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) Then
						_cfg.Fields.FilterPanelFilterButton.Select
						' The button is selected first so that focus leaves the current filter
						' control before the handler reads the filter values.
						Call _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
					End If
				ElseIf (e.Alt = True And e.KeyCode = Keys.L) Then
					If (_cfg.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) Then
						_cfg.Fields.FilterPanelClearButton.Select
						Call _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
					End If
				End If
			End With
		Catch ex As GALROREN.Common.Structures.ScreenDataException
			' A ScreenDataException carries its parameter text and user message, so the abort can
			' report the failing data call.
			Call _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			' The abort flag is checked in Finally so that a critical error is raised once,
			' whichever branch set it.
			If (_cfg.IsAbortAndClose) Then Call MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub


	''' <summary>
	''' Called when the summary tab is shown. It reloads the grid only when needed, so switching
	''' tabs does not query again while the data is current.
	''' </summary>
	Public Sub RefreshGrids_SalesOrderLine_Summary_ReportTab(sender As Object, e As EventArgs)
		' The grid is initialised lazily on first display, before any refresh tries to bind data
		' to it.
		If Not _cfg.Fields.SalesOrderLine_Summary_ReportGrid.IsInitialised Then _cfg.Fields.SalesOrderLine_Summary_ReportGrid.Initialise()

		' A reload happens if the screen is still loading, the grid was marked dirty, or the
		' cached grid data is no longer valid. Any one of these is enough.
		If Not _cfg.IsInitialised OrElse _cfg.Fields.SalesOrderLine_Summary_ReportGrid.IsDirty OrElse Not SalesOrderLine_Summary_ReportGrid_DATA.IsValid Then

			_cfg.DataBinder.Refresh_SalesOrderLine_Summary_ReportGrid()

			' The grid becomes usable only after data has been bound to it.
			_cfg.Fields.SalesOrderLine_Summary_ReportGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
		End If


	End Sub


	''' <summary>
	''' Checks both date ranges, then runs the filtered refresh. Every range error is collected
	''' first, so the user sees all of them in one message.
	''' </summary>
	Public Sub FilterButton_Click(sender As Object, e As EventArgs)
		Dim f As Fields = _cfg.Fields

		Dim msg As New List(Of String)

		' A From date later than its To date is rejected. For example, From on the 10th and To on
		' the 1st of the same month adds this message. An empty bound adds no message.
		If (f.CheckedInDateFromFilterDatePicker.Value > f.CheckedInDateToFilterDatePicker.Value) Then
			msg.Add("'Checked In Date From' cannot be after 'Checked In Date To'")
		End If
		If (f.ActualDeliveryDateFromFilterDatePicker.Value > f.ActualDeliveryDateToFilterDatePicker.Value) Then
			msg.Add("'Arrival Date From' cannot be after 'Arrival Date To'")
		End If
		' With any error the handler returns before touching the cache or flags, so the grid keeps
		' its previous state.
		If (msg.Count > 0) Then
			Call MessageBoxHelper.ShowOK(String.Join(vbCrLf, msg), False)
			Return
		End If

		' Dropping the cached rows makes GetState report no data until the refresh loads new rows.
		' This keeps the export buttons disabled meanwhile.
		SalesOrderLine_Summary_ReportGrid_DATA.CacheItem = Nothing
		' This flag tells the refresh that the user asked for filtered results, as opposed to the
		' initial load.
		_cfg.IsFilterButtonClicked = True
		_cfg.Refresh()
	End Sub

	Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
		Dim f As Fields = _cfg.Fields

		' The cache is cleared before the controls are reset, so no code that runs on those
		' changes can see rows from the old filter.
		SalesOrderLine_Summary_ReportGrid_DATA.CacheItem = Nothing
		' A fresh SpawnParameters object discards any values the screen was opened with, so the
		' refresh does not reapply them.
		_cfg.SpawnParameters = New GALROREN.Main.Screens.SalesOrderLine_Report.Details.SpawnParameters
		f.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
		f.AssetTypeIDFilterComboBox.SelectedValue = Nothing
		f.AssetModelIDFilterComboBox.SelectedValue = Nothing
		f.FilterServiceTypeIDFilterComboBox.SelectedValue = Nothing
		f.FilterServiceContractIDFilterComboBox.SelectedValue = Nothing
		' The hidden ID and the visible selector text are cleared together. This keeps them in
		' agreement, as the selector dialog sets both.
		f.FilterSalesOrderID = Nothing
		f.FilterSalesOrderIDFilterSelector.Value = Nothing
		' The default window is one month back to the system date. AddMonths clamps the day, so
		' the 31st maps to the last day of a shorter previous month. If SysDate is Nothing, the ?.
		' operator leaves From empty.
		f.CheckedInDateFromFilterDatePicker.Value = APSV.SysDate?.AddMonths(-1)
		f.CheckedInDateToFilterDatePicker.Value = APSV.SysDate
		f.ActualDeliveryDateFromFilterDatePicker.Value = Nothing
		f.ActualDeliveryDateToFilterDatePicker.Value = Nothing

		' Unlike FilterButton_Click, this resets the flag, so the refresh after clearing is not
		' treated as a user-run filter.
		_cfg.IsFilterButtonClicked = False
		_cfg.Refresh()
	End Sub

	Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

		' Collapses the filter panel and then moves focus into the content area, so that focus
		' does not stay on a hidden filter control.
		Call App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
		' This needs the content panel to be a TableLayoutPanel with at least one control. Focus
		' moves forward from its first child.
		Call _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)

	End Sub

	Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
		' Focus goes to the first filter once the panel is open again.
		Call App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
		Call _cfg.SelectFirstFilter()
	End Sub

	''' <summary>
	''' Opens the sales order picker as a modal dialog. The picker is scoped to the client currently
	''' chosen in the filter.
	''' </summary>
	Public Sub FilterSalesOrderIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
		Dim f As Fields = _cfg.Fields

		' The client is passed so the picker lists only that client's orders. SalesOrderID is left
		' empty so nothing is preselected.
		Dim scr_result As ScreenResult = App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.SalesOrder.Selector.Configuration), New GALROREN.Main.Screens.SalesOrder.Selector.SpawnParameters With {.Main_ConsignmentClientID = _cfg.Fields.ConsignmentClientIDFilterComboBox.SelectedValue, .SalesOrderID = Nothing})
		' Any result other than Cancel is taken as a choice. The ID is stored for filtering and
		' the full name is shown to the user.
		If scr_result.Result <> DialogResult.Cancel Then
			f.FilterSalesOrderID = CType(scr_result.Fields, GALROREN.Main.Screens.SalesOrder.Selector.Fields).SalesOrderID
			f.FilterSalesOrderIDFilterSelector.Value = CType(scr_result.Fields, GALROREN.Main.Screens.SalesOrder.Selector.Fields).SalesOrderFullName
		End If

	End Sub

	''' <summary>
	''' A client change affects the contracts and the sales order, because both depend on the
	''' client. Those choices are reset here before the common invalidation steps.
	''' </summary>
	Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg
				Dim f As Fields = .Fields
				' Filter validity is re-checked on every change. ModalPermissionType is the layer
				' that enables or disables the Filter button and the Alt+F shortcut.
				If (.DataBinder.Filters_IsValid) Then
					f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				' The contract selection is cleared first, because a contract chosen for the
				' previous client may not exist in the new list.
				f.FilterServiceContractIDFilterComboBox.SelectedValue = Nothing


				' Contracts are filtered by asset type, service type and client together. The list
				' is loaded only when all three are chosen, and otherwise it is emptied and
				' disabled.
				If (
				 f.AssetTypeIDFilterComboBox.SelectedValue.HasValue _
				 AndAlso f.ConsignmentClientIDFilterComboBox.SelectedValue.HasValue _
				 AndAlso f.FilterServiceTypeIDFilterComboBox.SelectedValue.HasValue
			 ) Then
					FILTER_PANEL_DATA.FilterServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, f.AssetTypeIDFilterComboBox.SelectedValue, f.FilterServiceTypeIDFilterComboBox.SelectedValue, f.ConsignmentClientIDFilterComboBox.SelectedValue)
					' A failed lookup becomes a ScreenDataException, which the catch below turns
					' into an abort-and-close.
					If (Not FILTER_PANEL_DATA.FilterServiceContractID_CACHEITEM.Success) Then Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.FilterServiceContractID_CACHEITEM)
					' Events are suppressed while the list is filled, so loading items does not
					' fire the contract change handler partway through.
					WFSV.IsSuppressEvents = True
					f.FilterServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterServiceContractID_CACHEITEM.Data, ServiceContract_SimpleList.Fields.SERVICECONTRACTID, ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
					WFSV.IsSuppressEvents = False
					f.FilterServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
				Else
					f.FilterServiceContractIDFilterComboBox.Clear()
					f.FilterServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
				End If

				' Sales orders belong to a client, so a client change discards the chosen order.
				' The selector button works only when a client is set.
				f.FilterSalesOrderID = Nothing
				f.FilterSalesOrderIDFilterSelector.Value = Nothing
				If (f.ConsignmentClientIDFilterComboBox.SelectedValue.HasValue) Then
					f.FilterSalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
				Else
					f.FilterSalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
				End If

				' Any filter change makes the cached grid rows stale. Dropping them also disables
				' the exports through GetState.
				SalesOrderLine_Summary_ReportGrid_DATA.CacheItem = Nothing
				' While the screen is still loading, the content panel and flag are left alone.
				' After that, results are hidden until the filter is run again.
				If (.IsInitialised) Then
					.IsFilterButtonClicked = False
					.SetContentPanelVisibility(False)
				End If
				' RefreshState runs last, so it sees the cleared cache and the new client value.
				Call RefreshState()
			End With
		Catch ex As GALROREN.Common.Structures.ScreenDataException
			Call _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			If (_cfg.IsAbortAndClose) Then Call MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' A change of asset type rebuilds the asset model list, because models belong to a type.
	''' Contracts depend on the type too, so they are rebuilt in the same way as on a client change.
	''' </summary>
	Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg
				Dim f As Fields = .Fields
				If (.DataBinder.Filters_IsValid) Then
					f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				' The model selection is cleared first, so a model from the old type cannot stay
				' selected.
				f.AssetModelIDFilterComboBox.SelectedValue = Nothing
				If (f.AssetTypeIDFilterComboBox.SelectedValue.HasValue) Then
					' Models are loaded only for a chosen type. The list is filled with events
					' suppressed, for the same reason as the contract list.
					FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, f.AssetTypeIDFilterComboBox.SelectedValue, False)
					If (Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success) Then Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)
					WFSV.IsSuppressEvents = True
					f.AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, AssetModel_SimpleList.Fields.ASSETMODELID, AssetModel_SimpleList.Fields.ASSETMODELNAME)
					WFSV.IsSuppressEvents = False
					f.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
				Else
					f.AssetModelIDFilterComboBox.Clear()
					f.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
				End If

				' The contract list is rebuilt with the same three-way rule as on a client or
				' service type change.
				f.FilterServiceContractIDFilterComboBox.SelectedValue = Nothing
				If (
				 f.AssetTypeIDFilterComboBox.SelectedValue.HasValue _
				 AndAlso f.ConsignmentClientIDFilterComboBox.SelectedValue.HasValue _
				 AndAlso f.FilterServiceTypeIDFilterComboBox.SelectedValue.HasValue
			 ) Then
					FILTER_PANEL_DATA.FilterServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, f.AssetTypeIDFilterComboBox.SelectedValue, f.FilterServiceTypeIDFilterComboBox.SelectedValue, f.ConsignmentClientIDFilterComboBox.SelectedValue)
					If (Not FILTER_PANEL_DATA.FilterServiceContractID_CACHEITEM.Success) Then Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.FilterServiceContractID_CACHEITEM)
					WFSV.IsSuppressEvents = True
					f.FilterServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterServiceContractID_CACHEITEM.Data, ServiceContract_SimpleList.Fields.SERVICECONTRACTID, ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
					WFSV.IsSuppressEvents = False
					f.FilterServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
				Else
					f.FilterServiceContractIDFilterComboBox.Clear()
					f.FilterServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
				End If


				SalesOrderLine_Summary_ReportGrid_DATA.CacheItem = Nothing
				If (.IsInitialised) Then
					.IsFilterButtonClicked = False
					.SetContentPanelVisibility(False)
				End If
				Call RefreshState()
			End With
		Catch ex As GALROREN.Common.Structures.ScreenDataException
			Call _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			If (_cfg.IsAbortAndClose) Then Call MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' Nothing depends on the model, so only the common steps run here: re-check validity, drop the
	''' cache, hide the results and refresh the state.
	''' </summary>
	Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg
				Dim f As Fields = .Fields
				If (.DataBinder.Filters_IsValid) Then
					f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				SalesOrderLine_Summary_ReportGrid_DATA.CacheItem = Nothing
				If (.IsInitialised) Then
					.IsFilterButtonClicked = False
					.SetContentPanelVisibility(False)
				End If

				Call RefreshState()
			End With
		Catch ex As GALROREN.Common.Structures.ScreenDataException
			Call _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			If (_cfg.IsAbortAndClose) Then Call MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' The service type is one of the three contract keys. The contract list is rebuilt here with
	''' the same rule as in the client and asset type handlers.
	''' </summary>
	Public Sub FilterServiceTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg
				Dim f As Fields = .Fields
				If (.DataBinder.Filters_IsValid) Then
					f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				f.FilterServiceContractIDFilterComboBox.SelectedValue = Nothing
				If (
				 f.AssetTypeIDFilterComboBox.SelectedValue.HasValue _
				 AndAlso f.ConsignmentClientIDFilterComboBox.SelectedValue.HasValue _
				 AndAlso f.FilterServiceTypeIDFilterComboBox.SelectedValue.HasValue
			 ) Then
					FILTER_PANEL_DATA.FilterServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, f.AssetTypeIDFilterComboBox.SelectedValue, f.FilterServiceTypeIDFilterComboBox.SelectedValue, f.ConsignmentClientIDFilterComboBox.SelectedValue)
					If (Not FILTER_PANEL_DATA.FilterServiceContractID_CACHEITEM.Success) Then Throw New GALROREN.Common.Structures.ScreenDataException(FILTER_PANEL_DATA.FilterServiceContractID_CACHEITEM)
					WFSV.IsSuppressEvents = True
					f.FilterServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterServiceContractID_CACHEITEM.Data, ServiceContract_SimpleList.Fields.SERVICECONTRACTID, ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
					WFSV.IsSuppressEvents = False
					f.FilterServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
				Else
					f.FilterServiceContractIDFilterComboBox.Clear()
					f.FilterServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
				End If


				SalesOrderLine_Summary_ReportGrid_DATA.CacheItem = Nothing
				If (.IsInitialised) Then
					.IsFilterButtonClicked = False
					.SetContentPanelVisibility(False)
				End If

				Call RefreshState()
			End With
		Catch ex As GALROREN.Common.Structures.ScreenDataException
			Call _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			If (_cfg.IsAbortAndClose) Then Call MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' The contract is a leaf filter, so only the common invalidation steps run.
	''' </summary>
	Public Sub FilterServiceContractIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg
				Dim f As Fields = .Fields
				If (.DataBinder.Filters_IsValid) Then
					f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				SalesOrderLine_Summary_ReportGrid_DATA.CacheItem = Nothing
				If (.IsInitialised) Then
					.IsFilterButtonClicked = False
					.SetContentPanelVisibility(False)
				End If

				Call RefreshState()
			End With
		Catch ex As GALROREN.Common.Structures.ScreenDataException
			Call _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			If (_cfg.IsAbortAndClose) Then Call MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' This fires when the selector text changes, including when other handlers clear it, so the
	''' grid is also invalidated then.
	''' </summary>
	Public Sub FilterSalesOrderIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
		Try
			With _cfg
				Dim f As Fields = .Fields
				If (.DataBinder.Filters_IsValid) Then
					f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				SalesOrderLine_Summary_ReportGrid_DATA.CacheItem = Nothing
				If (.IsInitialised) Then
					.IsFilterButtonClicked = False
					.SetContentPanelVisibility(False)
				End If

				Call RefreshState()
			End With
		Catch ex As GALROREN.Common.Structures.ScreenDataException
			Call _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			If (_cfg.IsAbortAndClose) Then Call MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' Date changes run only the common invalidation steps. The From/To order is checked later by
	''' FilterButton_Click.
	''' </summary>
	Public Sub CheckedInDateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg
				Dim f As Fields = .Fields
				If (.DataBinder.Filters_IsValid) Then
					f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				SalesOrderLine_Summary_ReportGrid_DATA.CacheItem = Nothing
				If (.IsInitialised) Then
					.IsFilterButtonClicked = False
					.SetContentPanelVisibility(False)
				End If

				Call RefreshState()
			End With
		Catch ex As GALROREN.Common.Structures.ScreenDataException
			Call _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			If (_cfg.IsAbortAndClose) Then Call MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' Same steps as the Checked In From handler.
	''' </summary>
	Public Sub CheckedInDateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg
				Dim f As Fields = .Fields
				If (.DataBinder.Filters_IsValid) Then
					f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				SalesOrderLine_Summary_ReportGrid_DATA.CacheItem = Nothing
				If (.IsInitialised) Then
					.IsFilterButtonClicked = False
					.SetContentPanelVisibility(False)
				End If

				Call RefreshState()
			End With
		Catch ex As GALROREN.Common.Structures.ScreenDataException
			Call _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			If (_cfg.IsAbortAndClose) Then Call MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' Same steps as the other date handlers. These pickers set the Arrival range.
	''' </summary>
	Public Sub ActualDeliveryDateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg
				Dim f As Fields = .Fields
				If (.DataBinder.Filters_IsValid) Then
					f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				SalesOrderLine_Summary_ReportGrid_DATA.CacheItem = Nothing
				If (.IsInitialised) Then
					.IsFilterButtonClicked = False
					.SetContentPanelVisibility(False)
				End If

				Call RefreshState()
			End With
		Catch ex As GALROREN.Common.Structures.ScreenDataException
			Call _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			If (_cfg.IsAbortAndClose) Then Call MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' Same steps as the Arrival From handler.
	''' </summary>
	Public Sub ActualDeliveryDateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg
				Dim f As Fields = .Fields
				If (.DataBinder.Filters_IsValid) Then
					f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					f.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				SalesOrderLine_Summary_ReportGrid_DATA.CacheItem = Nothing
				If (.IsInitialised) Then
					.IsFilterButtonClicked = False
					.SetContentPanelVisibility(False)
				End If

				Call RefreshState()
			End With
		Catch ex As GALROREN.Common.Structures.ScreenDataException
			Call _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			If (_cfg.IsAbortAndClose) Then Call MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' Checks the typed date against the picker's own limits when focus leaves. An out-of-range
	''' value is shown with the limit in dd/MM/yyyy form and then cleared.
	''' </summary>
	Public Sub CheckedInDateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)
		Dim f As Fields = _cfg.Fields

		' The IsNot Nothing check lets an empty picker pass. It also means that once the first
		' check clears the value, the upper-limit check below is skipped.
		If (f.CheckedInDateFromFilterDatePicker.Value IsNot Nothing AndAlso f.CheckedInDateFromFilterDatePicker.Value < f.CheckedInDateFromFilterDatePicker.MinValue) Then
			Call MessageBoxHelper.ShowOK($"'Checked In Date From' cannot be before {f.CheckedInDateFromFilterDatePicker.MinValue:dd/MM/yyyy}", False)
			f.CheckedInDateFromFilterDatePicker.Value = Nothing
		End If

		If (f.CheckedInDateFromFilterDatePicker.Value IsNot Nothing AndAlso f.CheckedInDateFromFilterDatePicker.Value > f.CheckedInDateFromFilterDatePicker.MaxValue) Then
			Call MessageBoxHelper.ShowOK($"'Checked In Date From' cannot be after {f.CheckedInDateFromFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
			f.CheckedInDateFromFilterDatePicker.Value = Nothing
		End If
	End Sub

	''' <summary>
	''' Same limit checks as the Checked In From picker.
	''' </summary>
	Public Sub CheckedInDateToFilterDatePicker_Leave(sender As Object, e As EventArgs)
		Dim f As Fields = _cfg.Fields

		If (f.CheckedInDateToFilterDatePicker.Value IsNot Nothing AndAlso f.CheckedInDateToFilterDatePicker.Value < f.CheckedInDateToFilterDatePicker.MinValue) Then
			Call MessageBoxHelper.ShowOK($"'Checked In Date To' cannot be before {f.CheckedInDateToFilterDatePicker.MinValue:dd/MM/yyyy}", False)
			f.CheckedInDateToFilterDatePicker.Value = Nothing
		End If

		If (f.CheckedInDateToFilterDatePicker.Value IsNot Nothing AndAlso f.CheckedInDateToFilterDatePicker.Value > f.CheckedInDateToFilterDatePicker.MaxValue) Then
			Call MessageBoxHelper.ShowOK($"'Checked In Date To' cannot be after {f.CheckedInDateToFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
			f.CheckedInDateToFilterDatePicker.Value = Nothing
		End If
	End Sub

	''' <summary>
	''' Same limit checks. The message text calls this field Arrival.
	''' </summary>
	Public Sub ActualDeliveryDateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)
		Dim f As Fields = _cfg.Fields

		If (f.ActualDeliveryDateFromFilterDatePicker.Value IsNot Nothing AndAlso f.ActualDeliveryDateFromFilterDatePicker.Value < f.ActualDeliveryDateFromFilterDatePicker.MinValue) Then
			Call MessageBoxHelper.ShowOK($"'Arrival Date From' cannot be before {f.ActualDeliveryDateFromFilterDatePicker.MinValue:dd/MM/yyyy}", False)
			f.ActualDeliveryDateFromFilterDatePicker.Value = Nothing
		End If

		If (f.ActualDeliveryDateFromFilterDatePicker.Value IsNot Nothing AndAlso f.ActualDeliveryDateFromFilterDatePicker.Value > f.ActualDeliveryDateFromFilterDatePicker.MaxValue) Then
			Call MessageBoxHelper.ShowOK($"'Arrival Date From' cannot be after {f.ActualDeliveryDateFromFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
			f.ActualDeliveryDateFromFilterDatePicker.Value = Nothing
		End If
	End Sub

	''' <summary>
	''' Same limit checks as the Arrival From picker.
	''' </summary>
	Public Sub ActualDeliveryDateToFilterDatePicker_Leave(sender As Object, e As EventArgs)
		Dim f As Fields = _cfg.Fields

		If (f.ActualDeliveryDateToFilterDatePicker.Value IsNot Nothing AndAlso f.ActualDeliveryDateToFilterDatePicker.Value < f.ActualDeliveryDateToFilterDatePicker.MinValue) Then
			Call MessageBoxHelper.ShowOK($"'Arrival Date To' cannot be before {f.ActualDeliveryDateToFilterDatePicker.MinValue:dd/MM/yyyy}", False)
			f.ActualDeliveryDateToFilterDatePicker.Value = Nothing
		End If

		If (f.ActualDeliveryDateToFilterDatePicker.Value IsNot Nothing AndAlso f.ActualDeliveryDateToFilterDatePicker.Value > f.ActualDeliveryDateToFilterDatePicker.MaxValue) Then
			Call MessageBoxHelper.ShowOK($"'Arrival Date To' cannot be after {f.ActualDeliveryDateToFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
			f.ActualDeliveryDateToFilterDatePicker.Value = Nothing
		End If
	End Sub

#End Region

#Region "State Management"

	''' <summary>
	''' Reduces the screen to two flags: no client is selected, and there are no grid rows. A
	''' missing cache counts the same as an empty one.
	''' </summary>
	Protected Function GetState() As State
		Dim f As Fields = _cfg.Fields

		' OrElse keeps Data from being read when the cache is Nothing.
		Return New State(
						Not f.ConsignmentClientIDFilterComboBox.SelectedValue.HasValue,
						SalesOrderLine_Summary_ReportGrid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(SalesOrderLine_Summary_ReportGrid_DATA.CacheItem.Data)
				)
	End Function

	''' <summary>
	''' Exposes the state that RefreshState computed most recently.
	''' </summary>
	Friend ReadOnly Property CurrentState As State
		Get
			Return _currentState
		End Get
	End Property

	''' <summary>
	''' Recomputes the state and reapplies permissions. Each control is reset first, then state
	''' rules mark it disabled, then the result is applied.
	''' </summary>
	Public Sub RefreshState()
		Try
			Dim f As Fields = _cfg.Fields
			_currentState = GetState()

			' Resetting first clears any state restriction from the last call. Without it, a
			' button disabled once would stay disabled after its condition cleared.
			f.SalesOrderLine_Summary_ReportTab.ControlPermissions.ResetState()
			f.ExportSalesOrderLine_AssetSummaryButton.ControlPermissions.ResetState()
			f.ExportSalesOrderLine_AssetBreakdownButton.ControlPermissions.ResetState()


			' Both export buttons need a client and grid rows, so either missing condition
			' disables them. For example, with a client chosen but an empty result, both stay
			' disabled.
			If (CurrentState.HasNoConsignmentClientIDFilter) Then f.ExportSalesOrderLine_AssetSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
			If (CurrentState.HasNoSalesOrderLine_Summary_ReportGridData) Then f.ExportSalesOrderLine_AssetSummaryButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
			If (CurrentState.HasNoConsignmentClientIDFilter) Then f.ExportSalesOrderLine_AssetBreakdownButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
			If (CurrentState.HasNoSalesOrderLine_Summary_ReportGridData) Then f.ExportSalesOrderLine_AssetBreakdownButton.ControlPermissions.StatePermissionType = PermissionType.Disabled


			' Applying turns the separate permission layers (modal, dependency, state) into the
			' control's actual enabled state.
			f.ExportSalesOrderLine_AssetSummaryButton.ControlPermissions.ApplyPermissionType()
			f.ExportSalesOrderLine_AssetBreakdownButton.ControlPermissions.ApplyPermissionType()
			f.SalesOrderLine_Summary_ReportTab.ControlPermissions.ApplyPermissionType()

		Catch ex As GALROREN.Common.Structures.ScreenDataException
			Call _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			If (_cfg.IsAbortAndClose) Then Call MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

#End Region

End Class

End Namespace
