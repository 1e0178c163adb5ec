' Runs a filtered list screen: it reacts to filter-panel edits, keyboard shortcuts and grid
' buttons, reloads the grid, opens linked detail screens and exports the filtered rows to Excel.
' Any filter edit clears the shared Grid_DATA.CacheItem, which is the grid's loaded data. Once the
' screen is initialised, the edit also resets the filter-clicked flag and hides the content panel.
' RefreshState then rebuilds State from that cache and enables or disables Export to match. Rows
' reappear only after FilterButton_Click or ClearFilterButton_Click calls _cfg.Refresh. Failures
' in most handlers mark the configuration to abort, and each Finally block raises the critical
' screen error.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Structures
Imports RalnoRo.WinForms.Base
Imports constView = RalnoRo.WinForms.Constants.View
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.Reporting.Helpers
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Reports.SalesOrderLine_RepatSuggestedOwnerBreakdown.Excel
Imports RalnoRo.WinForms.Layout.Screens

Namespace SalesOrderLine_RepatBreakdown.List
''' <summary>
''' Keeps no data of its own apart from the configuration and the last computed State. Controls, the
''' data binder, spawn parameters and the abort flags are all reached through _cfg.
''' </summary>
Public Class BusinessLogic

#Region "Properties"

	''' <summary>
	''' Screen configuration given at construction. Every handler reads Fields, DataBinder and the
	''' IsInitialised and IsFilterButtonClicked flags through it.
	''' </summary>
	Private ReadOnly _cfg As Configuration
	''' <summary>
	''' Written only by RefreshState, so it stays Nothing until RefreshState first runs.
	''' </summary>
	Private _currentState As State

	Friend ReadOnly Property CurrentState As State
		Get
			Return _currentState
		End Get
	End Property

#End Region

#Region " Constructor "

	Public Sub New(config As Configuration)
		_cfg = config
	End Sub

#End Region

#Region "Public Methods"

	''' <summary>
	''' Builds the report from the filter controls' current values, not from the rows shown in the
	''' grid. The arguments must stay in the order the Report constructor declares.
	''' </summary>
	Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)
		With _cfg.Fields
			Try
				Dim _reportHelper As New ReportHelper(New Report(.CompositeOwnerClientIDFilterComboBox.SelectedValue,
																				.RepatAssetStatusIDFilterComboBox.SelectedValue,
																				.ReturnReasonIDFilterComboBox.SelectedValue,
																				.AssetTypeIDFilterComboBox.SelectedValue,
																				.ModelGroupIDFilterComboBox.SelectedValue,
																				CStr(.AssetSerialNoFilterTextBox.Value),
																				.LocationIDFilterComboBox.SelectedValue,
																				.ConsignmentClientIDFilterComboBox.SelectedValue,
																				.SalesOrderID,
																				.DestructionApprovedFromDateFilterDatePicker.Value,
																				.DestructionApprovedToDateFilterDatePicker.Value))
				' A True result needs no further action. Only a False result is handled, by
				' showing the helper's ErrorMessage.
				If _reportHelper.OpenAsExcel Then
				Else
					MessageBoxHelper.ShowOK(_reportHelper.ErrorMessage)
				End If
			Catch ce As CacheItemException
				Call MainForm.LogCustomMethodException(ce)
				MessageBoxHelper.ShowOK(ce.UserErrorMessage)
			Catch ex As Exception
				Call MainForm.LogCustomMethodException(ex)
				MessageBoxHelper.ShowOK(ex.Message)
			End Try
		End With
	End Sub

	''' <summary>
	''' Each matched shortcut ends with Exit Sub. Keys that match no branch fall through and do
	''' nothing here.
	''' </summary>
	Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)

		Try

			With _cfg

				' F11 and Alt+C are recognised but return at once, so this method takes no action
				' for them.
				If e.KeyCode = Keys.F11 Then
					Exit Sub
				ElseIf e.Alt And e.KeyCode = Keys.C Then
					Exit Sub
				ElseIf e.KeyCode = Keys.F4 Then
					' A width of 0 for the expanded filter panel's column means the panel is
					' collapsed, so F4 highlights the expand button; otherwise it highlights the
					' collapse button. F4 only highlights and never toggles the panel.
					If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(constView.EXPANDED_FILTER_PANEL).Width = 0 Then
						_cfg.Fields.FilterPanelExpandButton.Highlight()
					Else
						_cfg.Fields.FilterPanelCollapseButton.Highlight()
					End If
					Exit Sub
				ElseIf e.Alt And e.KeyCode = Keys.F Then
					' Alt+F runs the filter only while the Filter button's current permission is
					' Enabled, so the shortcut obeys the same permission as a click. Focus moves
					' to the button first.
					If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
						.Fields.FilterPanelFilterButton.Select()
						.BusinessLogic.FilterButton_Click(Nothing, Nothing)
					End If
					Exit Sub
				ElseIf e.Alt And e.KeyCode = Keys.L Then
					' Alt+L follows the same rule for the Clear button and calls
					' ClearFilterButton_Click.
					If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
						.Fields.FilterPanelClearButton.Select()
						.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
					End If
					Exit Sub
				End If

			End With

		Catch sde As ScreenDataException
			' A ScreenDataException passes its message, parameter text and user message to
			' SetAbortAndClose. The Finally block then raises the critical error whichever catch
			' ran.
			Call _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	''' <summary>
	''' Initialises the grid the first time this tab is shown. After that it reloads only when the
	''' screen is not yet initialised, the grid is dirty, or Grid_DATA reports it is not valid.
	''' </summary>
	Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

		If Not _cfg.Fields.Grid.IsInitialised Then
			_cfg.Fields.Grid.Initialise()
		End If

		If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
			_cfg.DataBinder.Refresh_Grid()
			' The grid's dependency permission is set to Enabled only after a reload.
			_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
		End If

	End Sub

	''' <summary>
	''' Selects a button by its name string. Each case opens a details screen, not as a dialog, and
	''' unknown names do nothing.
	''' </summary>
	Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

		With _cfg.Fields
			Select Case buttonName
				Case "GRID_EDITASSETBUTTON"
					' Every case goes ahead only when the row's SalesOrderLineID is set. This case
					' then opens the asset screen with the row's AssetID.
					If row.Value(Fields.Grid_Columns.SalesOrderLineID) Is Nothing = False Then
						RalnoRo.WinForms.Base.App.MainForm.OpenScreen(
							GetType(Asset.Details.Configuration),
							New Asset.Details.SpawnParameters With {
								.AssetID = row.Value(Fields.Grid_Columns.AssetID)
							},
							False
						)
					End If
				Case "GRID_EDITSALESORDERBUTTON"
					' Same guard; the sales order screen receives the row's SalesOrderID.
					If row.Value(Fields.Grid_Columns.SalesOrderLineID) Is Nothing = False Then
						RalnoRo.WinForms.Base.App.MainForm.OpenScreen(
							GetType(SalesOrder.Details.Configuration),
							New SalesOrder.Details.SpawnParameters With {
								.SalesOrderID = row.Value(Fields.Grid_Columns.SalesOrderID)
							},
							False
						)
					End If
				Case "GRID_EDITDISPATCHORDERBUTTON"
					' Same guard; the dispatch order screen receives the row's DispatchOrderID.
					If row.Value(Fields.Grid_Columns.SalesOrderLineID) Is Nothing = False Then
						RalnoRo.WinForms.Base.App.MainForm.OpenScreen(
							GetType(DispatchOrder.Details.Configuration),
							New DispatchOrder.Details.SpawnParameters With {
								.DispatchOrderID = row.Value(Fields.Grid_Columns.DispatchOrderID)
							},
							False
						)
					End If
			End Select
		End With

	End Sub

	''' <summary>
	''' A double-click acts as the edit-asset button when the first dropdown item is Enabled. It
	''' also does so when that item is Hidden but is neither a data action nor modal. In any other
	''' case, such as Disabled, the double-click is ignored.
	''' </summary>
	Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
		With _cfg.Fields
			If Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems.Item(0).ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
					(Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems.Item(0).ControlPermissions.CurrentPermissionType = PermissionType.Hidden AndAlso
					 Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems.Item(0).IsDataAction AndAlso
					 Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems.Item(0).ControlPermissions.IsModal) Then
				Grid_ButtonClick(sender, "GRID_EDITASSETBUTTON", row)
			End If
		End With
	End Sub

	''' <summary>
	''' Checks that the date range is in order, then clears the grid cache, sets the filter-clicked
	''' flag and refreshes the screen so the grid reloads. Example: From 10/03 and To 05/03 gives
	''' From &gt; To, so the message is shown and nothing is refreshed. Equal dates pass.
	''' </summary>
	Public Sub FilterButton_Click(sender As Object, e As EventArgs)

		With _cfg.Fields

			' Every collected message is joined with newlines into a single message box.
			Dim errors As New List(Of String)

			If .DestructionApprovedFromDateFilterDatePicker.Value > .DestructionApprovedToDateFilterDatePicker.Value Then errors.Add("'Destruction Approved Date From' cannot be after 'Destruction Approved Date To'")

			If errors.Count > 0 Then
				MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors))
			Else
				' The cache is cleared before Refresh so that rows from the previous filter are
				' not shown again.
				Grid_DATA.CacheItem = Nothing
				_cfg.IsFilterButtonClicked = True
				_cfg.Refresh()
			End If

		End With

	End Sub

	''' <summary>
	''' Clears every filter, including the SalesOrderID behind the selector and its display text. It
	''' also replaces SpawnParameters with a new default instance, then refreshes.
	''' </summary>
	Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

		With _cfg.Fields
			Grid_DATA.CacheItem = Nothing
			_cfg.SpawnParameters = New SpawnParameters
			.CompositeOwnerClientIDFilterComboBox.SelectedValue = Nothing
			.RepatAssetStatusIDFilterComboBox.SelectedValue = Nothing
			.ReturnReasonIDFilterComboBox.SelectedValue = Nothing
			.AssetTypeIDFilterComboBox.SelectedValue = Nothing
			.ModelGroupIDFilterComboBox.SelectedValue = Nothing
			.AssetSerialNoFilterTextBox.Value = Nothing
			.LocationIDFilterComboBox.SelectedValue = Nothing
			.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
			.SalesOrderID = Nothing
			.SalesOrderIDFilterSelector.Value = Nothing
			.DestructionApprovedFromDateFilterDatePicker.Value = Nothing
			.DestructionApprovedToDateFilterDatePicker.Value = Nothing
			' The flag ends False here, the opposite of FilterButton_Click, before the same
			' Refresh call.
			_cfg.IsFilterButtonClicked = False
			_cfg.Refresh()
		End With

	End Sub

	Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

		RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
		' After collapsing, focus moves past the first child of the content panel. The CType
		' assumes that panel is a TableLayoutPanel with at least one control.
		_cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(constView.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)

	End Sub

	Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

		RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
		' After expanding, focus goes to the first filter control.
		_cfg.SelectFirstFilter()

	End Sub

	Public Sub SalesOrderIDFilterSelector_Button_Click(sender As Object, e As EventArgs)

		With _cfg.Fields

			' The picker is limited to the consignment client chosen in the filter, and no sales
			' order is preselected.
			Dim result = RalnoRo.WinForms.Base.App.MainForm.OpenDialog(
				GetType(SalesOrder.Selector.Configuration),
				New SalesOrder.Selector.SpawnParameters With {
					.Main_ConsignmentClientID = _cfg.Fields.ConsignmentClientIDFilterComboBox.SelectedValue,
					.SalesOrderID = Nothing
				}
			)
			' Any result other than Cancel stores the chosen ID and shows its full name in the
			' selector. Cancel leaves both unchanged.
			If result.Result <> DialogResult.Cancel Then
				.SalesOrderID = DirectCast(result.Fields, SalesOrder.Selector.Fields).SalesOrderID
				.SalesOrderIDFilterSelector.Value = CType(result.Fields, SalesOrder.Selector.Fields).SalesOrderFullName
			End If

		End With

	End Sub

	''' <summary>
	''' The model group list depends on both the asset type and this owner client. So every owner
	''' change clears the model group, and the list is reloaded only when both values are set.
	''' Example: asset type set and owner cleared leads to the Else branch, which empties and hides
	''' the model group combo.
	''' </summary>
	Public Sub CompositeOwnerClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

		Try

			With _cfg.Fields

				' The Filter button's modal permission follows DataBinder.Filters_IsValid. Every
				' filter handler below repeats this check first.
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				.ModelGroupIDFilterComboBox.SelectedValue = Nothing
				If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And .CompositeOwnerClientIDFilterComboBox.SelectedValue IsNot Nothing Then
					FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = APSV.DataLayer.ModelGroup.Get(
																	Nothing,
																	Nothing,
																	.AssetTypeIDFilterComboBox.SelectedValue,
																	.CompositeOwnerClientIDFilterComboBox.SelectedValue
																)
					' A failed lookup becomes a ScreenDataException, which the catch below turns
					' into an abort of the screen.
					If Not FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM)
					' IsSuppressEvents stays True only around the Initialize call. The combo is
					' filled with ModelGroupID as the value and ModelGroupName as the display
					' text.
					WFSV.IsSuppressEvents = True
					.ModelGroupIDFilterComboBox.Initialize(
						FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data,
						ModelGroup.Fields.ModelGroupID,
						ModelGroup.Fields.ModelGroupName
					)
					WFSV.IsSuppressEvents = False
					.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
				Else
					.ModelGroupIDFilterComboBox.Clear()
					.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Hidden
				End If

				' Any filter edit drops the loaded rows. On an initialised screen it also clears
				' the flag and hides the content panel, so old results stay hidden until the
				' filter runs again.
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

				' The cache is now Nothing, so RefreshState finds no grid data and disables
				' Export.
				Call RefreshState()

			End With

		Catch sde As ScreenDataException
			Call _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	''' <summary>
	''' Same validation, cache clearing and state refresh as the other filter handlers. No other
	''' control depends on this one.
	''' </summary>
	Public Sub RepatAssetStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

		Try

			With _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

				Call RefreshState()

			End With

		Catch sde As ScreenDataException
			Call _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	''' <summary>
	''' Same pattern as the status handler. No dependent controls.
	''' </summary>
	Public Sub ReturnReasonIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

		Try

			With _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

				Call RefreshState()

			End With

		Catch sde As ScreenDataException
			Call _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	''' <summary>
	''' Mirrors the owner client handler, because the model group list needs both the asset type and
	''' the owner client.
	''' </summary>
	Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

		Try

			With _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				.ModelGroupIDFilterComboBox.SelectedValue = Nothing
				If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And .CompositeOwnerClientIDFilterComboBox.SelectedValue IsNot Nothing Then
					FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = APSV.DataLayer.ModelGroup.Get(
																	Nothing,
																	Nothing,
																	.AssetTypeIDFilterComboBox.SelectedValue,
																	.CompositeOwnerClientIDFilterComboBox.SelectedValue
																)
					If Not FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM)
					WFSV.IsSuppressEvents = True
					.ModelGroupIDFilterComboBox.Initialize(
						FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data,
						ModelGroup.Fields.ModelGroupID,
						ModelGroup.Fields.ModelGroupName
					)
					WFSV.IsSuppressEvents = False
					.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
				Else
					.ModelGroupIDFilterComboBox.Clear()
					.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Hidden
				End If

				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

				Call RefreshState()

			End With

		Catch sde As ScreenDataException
			Call _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	''' <summary>
	''' Changing the model group affects no other control, only validation, the cache and the state.
	''' </summary>
	Public Sub ModelGroupIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

		Try

			With _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

				Call RefreshState()

			End With

		Catch sde As ScreenDataException
			Call _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	''' <summary>
	''' Runs on every text change, so each keystroke drops the grid data and disables Export until
	''' the filter is run again.
	''' </summary>
	Public Sub AssetSerialNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)

		Try

			With _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

				Call RefreshState()

			End With

		Catch sde As ScreenDataException
			Call _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

		Try

			With _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				' The only handler here that also writes its value to
				' FilterAutoPopulateHelper.LocationID.
				FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue

				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

				Call RefreshState()

			End With

		Catch sde As ScreenDataException
			Call _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

		Try

			With _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				' The sales order picker is filtered by this client, so changing the client clears
				' the chosen sales order ID and text. It also enables the selector button.
				.SalesOrderID = Nothing
				.SalesOrderIDFilterSelector.Value = Nothing
				.SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

				Call RefreshState()

			End With

		Catch sde As ScreenDataException
			Call _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	''' <summary>
	''' Fires when the selector text changes, including when the picker or the client handler sets
	''' it.
	''' </summary>
	Public Sub SalesOrderIDFilterSelector_TextChanged(sender As Object, e As EventArgs)

		Try

			With _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

				Call RefreshState()

			End With

		Catch sde As ScreenDataException
			Call _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	''' <summary>
	''' Changing a value only clears data. Date order is checked in FilterButton_Click, and the
	''' Min/Max bounds are checked on Leave.
	''' </summary>
	Public Sub DestructionApprovedFromDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

		Try

			With _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

				Call RefreshState()

			End With

		Catch sde As ScreenDataException
			Call _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	''' <summary>
	''' Same pattern for the To date.
	''' </summary>
	Public Sub DestructionApprovedToDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

		Try

			With _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

				Call RefreshState()

			End With

		Catch sde As ScreenDataException
			Call _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
		Catch ex As Exception
			Call _cfg.SetAbortAndClose(ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

	''' <summary>
	''' Runs when focus leaves the From date. A date outside MinValue..MaxValue shows the bound as
	''' dd/MM/yyyy and clears the picker. Example: MinValue 01/01/2000 and an entry of 31/12/1999
	''' gives "cannot be before 01/01/2000" and sets Value to Nothing, so the second check is
	''' skipped.
	''' </summary>
	Public Sub DestructionApprovedFromDateFilterDatePicker_Leave(sender As Object, e As EventArgs)

		With _cfg.Fields

			If .DestructionApprovedFromDateFilterDatePicker.Value IsNot Nothing AndAlso
					.DestructionApprovedFromDateFilterDatePicker.Value < .DestructionApprovedFromDateFilterDatePicker.MinValue Then
				MessageBoxHelper.ShowOK(String.Format("'Destruction Approved Date From' cannot be before {0:dd/MM/yyyy}", .DestructionApprovedFromDateFilterDatePicker.MinValue))
				.DestructionApprovedFromDateFilterDatePicker.Value = Nothing
			End If
			If .DestructionApprovedFromDateFilterDatePicker.Value IsNot Nothing AndAlso
					.DestructionApprovedFromDateFilterDatePicker.Value > .DestructionApprovedFromDateFilterDatePicker.MaxValue Then
				MessageBoxHelper.ShowOK(String.Format("'Destruction Approved Date From' cannot be after {0:dd/MM/yyyy}", .DestructionApprovedFromDateFilterDatePicker.MaxValue))
				.DestructionApprovedFromDateFilterDatePicker.Value = Nothing
			End If

		End With

	End Sub

	''' <summary>
	''' The same bound checks and clearing for the To date.
	''' </summary>
	Public Sub DestructionApprovedToDateFilterDatePicker_Leave(sender As Object, e As EventArgs)

		With _cfg.Fields

			If .DestructionApprovedToDateFilterDatePicker.Value IsNot Nothing AndAlso
					.DestructionApprovedToDateFilterDatePicker.Value < .DestructionApprovedToDateFilterDatePicker.MinValue Then
				MessageBoxHelper.ShowOK(String.Format("'Destruction Approved Date To' cannot be before {0:dd/MM/yyyy}", .DestructionApprovedToDateFilterDatePicker.MinValue))
				.DestructionApprovedToDateFilterDatePicker.Value = Nothing
			End If
			If .DestructionApprovedToDateFilterDatePicker.Value IsNot Nothing AndAlso
					.DestructionApprovedToDateFilterDatePicker.Value > .DestructionApprovedToDateFilterDatePicker.MaxValue Then
				MessageBoxHelper.ShowOK(String.Format("'Destruction Approved Date To' cannot be after {0:dd/MM/yyyy}", .DestructionApprovedToDateFilterDatePicker.MaxValue))
				.DestructionApprovedToDateFilterDatePicker.Value = Nothing
			End If

		End With

	End Sub

#End Region

#Region "State"

	''' <summary>
	''' The flag passed to State, read back as HasNoGridData, is True when there is no cache item or
	''' its Data is empty. Examples are right after any filter edit, or a filter that returned zero
	''' rows.
	''' </summary>
	Protected Function GetState() As State

		Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))

	End Function

	''' <summary>
	''' Rebuilds State, then resets, adjusts and applies permissions for the grid tab and the Export
	''' button. Reset comes first so each call starts from the default before Export may be
	''' disabled, and Apply comes last so the result takes effect.
	''' </summary>
	Public Sub RefreshState()

		Try
			With _cfg.Fields
				_currentState = GetState()

				' The grid tab is reset and applied without any state-based change of its own.
				.GridTab.ControlPermissions.ResetState()
				.ExportReportButton.ControlPermissions.ResetState()
				' With no grid data, Export's state permission becomes Disabled. With data, it
				' keeps whatever the reset left.
				If _currentState.HasNoGridData Then
					.ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
				End If
				.ExportReportButton.ControlPermissions.ApplyPermissionType()
				.GridTab.ControlPermissions.ApplyPermissionType()
			End With
		Catch sde As ScreenDataException
			' Failures here abort the screen the same way the filter handlers do.
			Call _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
		Catch exc As Exception
			Call _cfg.SetAbortAndClose(exc)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

#End Region

End Class
End Namespace
