' Drives the filter panel, results grid and row actions of an asset list screen through the
' Configuration passed to the constructor, whose Fields holds the controls. Each filter change
' handler rechecks filter validity, rebuilds dependent combo boxes from data-layer lookups, drops
' the cached grid data, hides the results, and ends with RefreshState. RefreshState takes a State
' snapshot through GetState and reapplies control permissions from it. Filter, Clear and their Alt
' shortcuts refresh the screen, and grid buttons or double clicks open detail screens. Failures in
' RefreshState, KeyDown and the filter change handlers go to SetAbortAndClose, and their Finally
' blocks pass an aborted screen to ScreenCriticalError.
Option Explicit On
Option Infer Off

Imports GALROREN.Common
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Policies
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Constants
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Security
Imports System.Windows.Forms
Imports GALROREN.Common.Interfaces.Templates
Imports RalnoRo.WinForms.Controls.Interfaces
Imports RalnoRo.WinForms.Controls.TogglingButtons
Imports RalnoRo.WinForms.Controls.DateTimePickers


Namespace Asset.List

	''' <summary>
	''' Holds only the configuration reference and the latest State snapshot. Control values, cache
	''' items and flags such as IsFilterButtonClicked and IsInitialised live on the configuration or
	''' on shared holders like Grid_DATA and FILTER_PANEL_DATA, so the order in which handlers touch
	''' them is what keeps the screen consistent.
	''' </summary>
	Public Class BusinessLogic


#Region "State"
		''' <summary>
		''' Holds the snapshot computed by GetState during the most recent RefreshState.
		''' RefreshState assigns it through the property's implicit backing field _currentState, so
		''' only code outside this class sees it as read-only.
		''' </summary>
		Friend ReadOnly Property CurrentState As State

		''' <summary>
		''' Builds the State from six Booleans read off the live controls, in this order: no grid
		''' data (no cache item, or its Data is empty by GeneralHelpers.IsEmpty), an empty stock
		''' location name filter, no location selected, then three workflow-type checks. Each
		''' workflow-type check is True only when a workflow type is selected, that type's data row
		''' has its flag column (ISCONSIGNMENTASSET, ISFOREIGNASSET or ISREPATASSET) matching True,
		''' and a paired combo is empty.
		''' </summary>
		Protected Function GetState() As State

			Dim F As Fields = _cfg.Fields

			' AndAlso short-circuits, so SelectedDataRow is read only when a workflow type is
			' selected. The pairings are: the consignment flag with an empty service contract
			' combo, the foreign flag with an empty consignment client combo, and the repat flag
			' with an empty composite owner combo. Example: a selected workflow type whose row has
			' ISFOREIGNASSET = True, with no consignment client chosen, makes the fifth argument
			' True. The fourth and sixth arguments depend on their own flags and combos.
			Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data),
			 F.InStockStockLocationNameFilterTextBox.Value Is Nothing,
			 Not F.LocationIDFilterComboBox.SelectedValue.HasValue,
			 (F.WorkflowTypeIDFilterComboBox.SelectedValue.HasValue AndAlso GeneralHelpers.ExactMatch(Of Boolean)(F.WorkflowTypeIDFilterComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.WorkflowType.Fields.ISCONSIGNMENTASSET), True)) AndAlso Not F.ServiceContractIDFilterComboBox.SelectedValue.HasValue,
			 (F.WorkflowTypeIDFilterComboBox.SelectedValue.HasValue AndAlso GeneralHelpers.ExactMatch(Of Boolean)(F.WorkflowTypeIDFilterComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.WorkflowType.Fields.ISFOREIGNASSET), True)) AndAlso Not F.ConsignmentClientIDFilterComboBox.SelectedValue.HasValue,
			 (F.WorkflowTypeIDFilterComboBox.SelectedValue.HasValue AndAlso GeneralHelpers.ExactMatch(Of Boolean)(F.WorkflowTypeIDFilterComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.WorkflowType.Fields.ISREPATASSET), True)) AndAlso Not F.CompositeOwnerClientIDFilterComboBox.SelectedValue.HasValue)

		End Function


		''' <summary>
		''' Recomputes the snapshot and re-derives the Grid tab's control permissions in three
		''' phases: reset every affected control, lower permissions where a State condition calls
		''' for it, then apply them all. The filter change handlers call this as the last step
		''' inside their own Try. This method catches its own exceptions, so a failure here is
		''' handled here and never reaches the caller's Catch.
		''' </summary>
		Public Sub RefreshState()

			Try

				Dim F As Fields = _cfg.Fields

				'================================================================================================================================

				'--- GRID TAB
				_currentState = GetState()

				' Resetting first means a permission lowered by an earlier call does not persist
				' once its condition stops holding. The tab is reset before its children here and
				' applied after them at the end.
				F.GridTab.ControlPermissions.ResetState()

				F.InStockHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ResetState()
				F.InStockStockLocationNameFilterTextBox.ControlPermissions.ResetState()
				F.InStockStockLocationNoFilterTextBox.ControlPermissions.ResetState()
				F.ModelGroupIDFilterComboBox.ControlPermissions.ResetState()
				F.ExportAssetsReportButton.ControlPermissions.ResetState()

				' StockLocationName
				If _currentState.HasNoLocationIDFilter Then F.InStockHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.StatePermissionType = PermissionType.View

				' StockLocationName
				If _currentState.HasNoLocationIDFilter Then F.InStockStockLocationNameFilterTextBox.ControlPermissions.StatePermissionType = PermissionType.View

				' InStockStockLocationNo
				If _currentState.HasNoInStockStockLocationNameFilter Then F.InStockStockLocationNoFilterTextBox.ControlPermissions.StatePermissionType = PermissionType.View

				' Each of the three workflow-type rules can set the model group combo to View, and
				' none sets it back, so any one True condition is enough. The combo stays editable
				' only when all three are False. Example: a repat workflow type with no composite
				' owner chosen, while the other two conditions are False, still leaves the combo
				' at View.
				If _currentState.WorkflowTypeFilter_IsConsignmentAssetAndNoServiceContract Then F.ModelGroupIDFilterComboBox.ControlPermissions.StatePermissionType = PermissionType.View
				If _currentState.WorkflowTypeFilter_IsForeignAssetAndNoConsignmentClient Then F.ModelGroupIDFilterComboBox.ControlPermissions.StatePermissionType = PermissionType.View
				If _currentState.WorkflowTypeFilter_IsRepatAssetAndNoOwnerClient Then F.ModelGroupIDFilterComboBox.ControlPermissions.StatePermissionType = PermissionType.View

				' While there is no grid data the export button is disabled, not shown read-only.
				' Every filter change clears Grid_DATA.CacheItem before calling this method, so
				' export stays disabled after any filter edit until RefreshState runs again with
				' data cached.
				If _currentState.HasNoGridData Then F.ExportAssetsReportButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

				'================================================================================================================================

				' GRID TAB
				F.InStockHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
				F.InStockStockLocationNameFilterTextBox.ControlPermissions.ApplyPermissionType()
				F.InStockStockLocationNoFilterTextBox.ControlPermissions.ApplyPermissionType()
				F.ModelGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()
				F.ExportAssetsReportButton.ControlPermissions.ApplyPermissionType()

				' The tab's own permissions are applied last, after each child control has had its
				' permissions applied, mirroring the reset at the start where the tab went first.
				F.GridTab.ControlPermissions.ApplyPermissionType()

			Catch ex As ScreenDataException
				' A ScreenDataException carries its own parameter text and user-facing message,
				' which are passed on. Other exceptions reach SetAbortAndClose with those slots
				' left Nothing. The method name string records where the failure happened.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "RefreshState")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "RefreshState")
			Finally
				' Runs on every exit, not only after a catch. An abort flag already raised on the
				' configuration before this call therefore also triggers ScreenCriticalError here.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

#End Region ' "State"


		''' <summary>
		''' Set once in the constructor and never replaced. Every handler reaches the controls
		''' through _cfg.Fields and shares screen flags such as IsInitialised, IsFilterButtonClicked
		''' and IsAbortAndClose through it.
		''' </summary>
		Private ReadOnly _cfg As Configuration

#Region "Constructor"
		''' <summary>
		''' Only stores the configuration. Nothing is read from it yet, so its Fields need not be in
		''' place when this runs.
		''' </summary>
		Public Sub New(ByVal config As Configuration)

			_cfg = config

		End Sub
#End Region ' "Constructor"


#Region "Custom Action Methods"

		''' <summary>
		''' Unlike the other handlers, a failure here is logged and shown, and the screen stays
		''' open. A message box also shows any message the custom method returns.
		''' </summary>
		Public Sub ExportAssetsReportButton_Click(ByVal sender As Object,
		                                          ByVal e As EventArgs)

			Dim F As Fields = _cfg.Fields

			Try

				' The result is kept on the configuration rather than in a local, and HasMessage
				' and UserMessage are read from that shared slot. A box is shown only when the
				' custom method reports a message.
				_cfg.CustomMethodResult = _cfg.CustomMethods.ExportAssetsReportButton_Click(sender, e)
				If _cfg.CustomMethodResult.HasMessage Then RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)

			Catch ex As Exception
				' The failure is logged and its message shown, and the screen is not aborted. This
				' catch covers both the custom method call and the result message box.
				MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "ExportAssetsReportButton_Click")
				MessageBoxHelper.ShowOK(ex.Message)
			End Try

		End Sub

#End Region ' "Custom Action Methods"


#Region "FORM Actions"

		''' <summary>
		''' Handles three shortcuts and ignores every other key. F4 highlights a filter panel
		''' toggle. Alt+F runs the filter and Alt+L clears the filters, each only when its button
		''' currently has Modify permission.
		''' </summary>
		Public Sub KeyDown(ByVal e As KeyEventArgs)

			Try

				With _cfg

					' A zero width for the expanded filter panel's column means the panel is
					' collapsed, so the expand button is highlighted. Any other width highlights
					' the collapse button instead.
					If e.KeyCode = Keys.F4 Then
						'--- Highlight the expand or collapse button of the filter panel.
						If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
							_cfg.Fields.FilterPanelExpandButton.Highlight()
						Else
							_cfg.Fields.FilterPanelCollapseButton.Highlight()
						End If
					ElseIf e.Alt And e.KeyCode = Keys.F Then
						' FILTER Button
						If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Modify Then
							' In VB, = binds tighter than And, so e.Alt And e.KeyCode = Keys.F
							' reads as e.Alt And (e.KeyCode = Keys.F), a Boolean And of two
							' values. Selecting the button first moves focus onto it, as a mouse
							' click would. The handler then runs with Nothing for sender and e,
							' which FilterButton_Click does not use.
							.Fields.FilterPanelFilterButton.Select()
							.BusinessLogic.FilterButton_Click(Nothing, Nothing)
						End If
					ElseIf e.Alt And e.KeyCode = Keys.L Then
						' CLEAR Button
						If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Modify Then
							.Fields.FilterPanelClearButton.Select()
							' Clear runs only when its button has Modify permission, so the
							' shortcut cannot bypass a disabled or read-only button.
							' ClearFilterButton_Click also ignores its Nothing arguments.
							.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
						End If
					End If

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "KeyDown")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "KeyDown")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub


		''' <summary>
		''' Initialises the grid on first use. It reloads the grid's data when the screen is not yet
		''' initialised, the grid is marked dirty, or Grid_DATA reports its data as not valid;
		''' otherwise the existing rows stay. There is no Try here, so an exception from
		''' Refresh_Grid propagates to whatever raised the event.
		''' </summary>
		Public Sub RefreshGrids_GridTab(ByVal sender As Object,
		                                ByVal e As EventArgs)

			If Not _cfg.Fields.Grid.IsInitialised Then
				_cfg.Fields.Grid.Initialise()
			End If

			' Example: returning to the tab on an initialised screen, with a clean grid and valid
			' cached data, does nothing beyond the one-time initialise check.
			If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
				_cfg.DataBinder.Refresh_Grid()

				' The grid's dependency permission is raised to Modify only after a reload. When
				' no reload is needed, it keeps whatever value it already had.
				_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Modify
			End If

		End Sub

		''' <summary>
		''' Dispatches on the button name string, which must match the grid's button names exactly.
		''' Any other name falls through the Select Case and does nothing. Both cases ignore rows
		''' whose AssetID cell is Nothing. There is no Try here, so a failure while opening a screen
		''' reaches the caller.
		''' </summary>
		Public Sub Grid_ButtonClick(sender As Object,
		                            buttonName As String,
		                            row As GridRow)

			Dim F As Fields = _cfg.Fields

			Select Case buttonName

				Case "GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON"

					' The stock layer and dispatch layer checks are independent Ifs, not ElseIf. A
					' row with both flags True opens both the stock cage screen and the dispatch
					' pallet screen, and a row with neither flag opens nothing.
					If row.Value(Fields.Grid_Columns.AssetID) IsNot Nothing Then
						'Editing Stock Layer - so we open Stock Location - Stock Cage Screen: Edit Modal
						If CBool(row.Value(Fields.Grid_Columns.IsStockLayer)) Then
							' DirectCast to Integer? accepts only a boxed Integer or Nothing in
							' the cell; any other stored type throws InvalidCastException. The
							' stock cage screen receives the row's stock cage location ID, not the
							' AssetID checked above.
							App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.StockLocation_StockCage.Details.Configuration),
							                        New StockLocation_StockCage.Details.SpawnParameters With
							                        {.StockLocationID = DirectCast(row.Value(Fields.Grid_Columns.InStockStockCageStockLocationID), Integer?)},
							                        False)
						End If
						'Editing Dispatch Layer - so we open Stock Location - Dispatch Pallet Screen: Edit Modal
						If CBool(row.Value(Fields.Grid_Columns.IsDispatchLayer)) Then
							' Same shape as the stock cage branch, but keyed on the dispatch
							' pallet location ID column and opening the dispatch pallet details
							' screen.
							App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.StockLocation_DispatchPallet.Details.Configuration),
							                        New StockLocation_DispatchPallet.Details.SpawnParameters With
							                        {.StockLocationID = DirectCast(row.Value(Fields.Grid_Columns.InStockDispatchPalletStockLocationID), Integer?)},
							                        False)
						End If
					End If

				Case "GRID_EDITASSETBUTTON"

					If row.Value(Fields.Grid_Columns.AssetID) IsNot Nothing Then
						' Opens the asset details screen for the clicked row's AssetID.
						' Grid_RowDoubleClick reuses this case by passing the same button name.
						App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.Asset.Details.Configuration),
						                        New Asset.Details.SpawnParameters With
						                        {.AssetID = DirectCast(row.Value(Fields.Grid_Columns.AssetID), Integer?)},
						                        False)
					End If

			End Select


		End Sub

		''' <summary>
		''' Treats a double click as a press of the edit asset button, but only when that button's
		''' current permission would allow it. Modify qualifies. View qualifies only if the button
		''' is neither a data action nor modal. Any other permission type does nothing. Example:
		''' with View, IsDataAction False and IsModal False, the asset details screen opens; with
		''' View and IsModal True, nothing happens.
		''' </summary>
		Friend Sub Grid_RowDoubleClick(sender As Object,
		                               row As GridRow)

			Dim F As Fields = _cfg.Fields

			If Fields.Grid_Columns.EditAssetButton.ControlPermissions.CurrentPermissionType = PermissionType.Modify OrElse
			   (Fields.Grid_Columns.EditAssetButton.ControlPermissions.CurrentPermissionType = PermissionType.View AndAlso
			    Not Fields.Grid_Columns.EditAssetButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditAssetButton.ControlPermissions.IsModal) Then

				Grid_ButtonClick(sender, "GRID_EDITASSETBUTTON", row)

			End If

		End Sub

		''' <summary>
		''' Checks the date range before applying the filters. Example: From 10/03 with To 09/03
		''' adds the message and exits without refreshing. Equal dates pass, because only a strictly
		''' later From date is rejected, and a missing date on either side skips the check. Messages
		''' collect in a list and appear together, one per line, in a single box.
		''' </summary>
		Public Sub FilterButton_Click(sender As Object,
		                              e As EventArgs)

			Dim F As Fields = _cfg.Fields

			Dim errorMessages As New List(Of String)()

			If F.DeliveryFromDateFilterDatePicker.Value.HasValue AndAlso F.DeliveryToDateFilterDatePicker.Value.HasValue AndAlso
			   F.DeliveryFromDateFilterDatePicker.Value > F.DeliveryToDateFilterDatePicker.Value Then

				errorMessages.Add("'Consignment Arrival From Date' cannot be after 'Consignment Arrival To Date'")

			End If

			If errorMessages.Count > 0 Then
				RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorMessages), False)
				Exit Sub
			Else
				' apply filters
				'--- Update the screen context to the current filters.
				Grid_DATA.CacheItem = Nothing
				' Clearing the cache before Refresh makes the next load fetch rows for the current
				' filters instead of reusing old ones. Setting IsFilterButtonClicked True here is
				' the counterpart of the filter change handlers and ClearFilterButton_Click, which
				' set it False.
				_cfg.IsFilterButtonClicked = True
				_cfg.Refresh()
			End If

		End Sub

		''' <summary>
		''' Resets the whole filter panel, then refreshes. It clears the cached grid data, the spawn
		''' parameters, every filter control and the filter-applied flag. SpawnParameters is
		''' replaced with a new default instance, so any values the screen was opened with are
		''' dropped from the configuration.
		''' </summary>
		Public Sub ClearFilterButton_Click(sender As Object,
		                                   e As EventArgs)

			Dim F As Fields = _cfg.Fields

			' The cache is dropped before the controls are cleared and before Refresh, so nothing
			' shown afterwards comes from the previous filters.
			Grid_DATA.CacheItem = Nothing
			_cfg.SpawnParameters = New SpawnParameters

			F.AssetSerialNoFilterTextBox.Value = Nothing
			F.LocationIDFilterComboBox.SelectedValue = Nothing
			F.InStockStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
			F.InStockHandlingUnitStockLocationNameFilterTextBox.Value = Nothing
			F.InStockStockLocationNameFilterTextBox.Value = Nothing
			F.InStockStockLocationNoFilterTextBox.Value = Nothing
			F.AssetTypeIDFilterComboBox.SelectedValue = Nothing
			F.AssetModelIDFilterComboBox.SelectedValue = Nothing
			F.CompositeOwnerClientIDFilterComboBox.SelectedValue = Nothing
			F.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
			' F.SalesOrderID and the selector's Value are cleared together because
			' SalesOrderIDFilterSelector_Button_Click sets them as a pair: the ID and its
			' displayed full name.
			F.SalesOrderID = Nothing
			F.SalesOrderIDFilterSelector.Value = Nothing

			F.ServiceContractIDFilterComboBox.SelectedValue = Nothing
			F.WorkflowTypeIDFilterComboBox.SelectedValue = Nothing
			F.ModelGroupIDFilterComboBox.SelectedValue = Nothing
			F.ManufacturerIDFilterComboBox.SelectedValue = Nothing
			F.BadgeClientIDFilterComboBox.SelectedValue = Nothing
			F.LabelClientIDFilterComboBox.SelectedValue = Nothing
			F.ManufactureYearFilterComboBox.SelectedValue = Nothing
			F.FilterAssetStatusIDFilterComboBox.SelectedValue = Nothing

			F.ReturnReasonIDFilterComboBox.SelectedValue = Nothing

			F.FilterAssetMatchTypeIDFilterComboBox.SelectedValue = Nothing
			F.FilterServiceTypeIDFilterComboBox.SelectedValue = Nothing
			F.CriticalFailureCategoryIDFilterComboBox.SelectedValue = Nothing
			F.DeliveryFromDateFilterDatePicker.Value = Nothing
			F.DeliveryToDateFilterDatePicker.Value = Nothing
			' The three check boxes hold Booleans, so they are reset to False rather than Nothing.
			' This leaves both storage boxes unchecked, a state the mutual-exclusion handlers
			' below allow.
			F.HasNoManufactureYearFilterCheckBox.IsChecked = False
			F.IsInStorageFilterCheckBox.IsChecked = False
			F.IsNotInStorageFilterCheckBox.IsChecked = False

			' The flag is set False before Refresh, the reverse of FilterButton_Click. After a
			' clear, the screen is therefore refreshed with the same flag value it has after any
			' single filter change.
			_cfg.IsFilterButtonClicked = False
			_cfg.Refresh()

		End Sub

		''' <summary>
		''' Collapses the filter panel, then moves focus forward from the first child of the content
		''' panel. The CType expects the panel found under CONTENT_PANEL to be a TableLayoutPanel
		''' with at least one child control. Otherwise the cast or Controls(0) throws, and no Try
		''' here catches it.
		''' </summary>
		Public Sub CollapseFilterButton_Click(sender As Object,
		                                      e As EventArgs)

			'--- Collapse filter panel.
			App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

			'--- Set focus to first control.
			_cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.
			  FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)

		End Sub

		''' <summary>
		''' Expands the filter panel, then puts focus on the first visible filter through
		''' SelectFirstFilter, so keyboard entry starts on the panel just opened.
		''' </summary>
		Public Sub ExpandFilterButton_Click(sender As Object,
		                                    e As EventArgs)

			'--- Expand filter panel.
			App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

			'--- Select first visible control on filter panel.
			_cfg.SelectFirstFilter()

		End Sub

		''' <summary>
		''' Opens the sales order selector as a dialog, passing the current consignment client,
		''' Nothing included, and a Nothing sales order. On acceptance it copies back both the
		''' selected ID and its display name.
		''' </summary>
		Public Sub SalesOrderIDFilterSelector_Button_Click(sender As Object,
		                                                   e As EventArgs)

			Dim F As Fields = _cfg.Fields

			Dim spawnParameters As New Screens.SalesOrder.Selector.SpawnParameters() With
			{
			   .Main_ConsignmentClientID = _cfg.Fields.ConsignmentClientIDFilterComboBox.SelectedValue,
			   .SalesOrderID = Nothing
			}

			Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.SalesOrder.Selector.Configuration), spawnParameters)

			' Only Cancel is rejected. OK and any other DialogResult both copy the selector's
			' fields.
			If result.Result <> DialogResult.Cancel Then

				Dim selectorFields As Screens.SalesOrder.Selector.Fields = CType(result.Fields, Screens.SalesOrder.Selector.Fields)

				' The ID and the text are written separately: F.SalesOrderID holds the ID, while
				' the selector control only shows SalesOrderFullName.
				F.SalesOrderID = selectorFields.SalesOrderID
				F.SalesOrderIDFilterSelector.Value = selectorFields.SalesOrderFullName

			End If

		End Sub

#End Region


#Region "FILTER Property-Changed"

		''' <summary>
		''' Shows the steps that every filter change handler below shares, in this order. It re-runs
		''' Filters_IsValid to set the filter button's modal permission to Modify or Disabled, then
		''' drops Grid_DATA.CacheItem. Once the screen is initialised, it clears
		''' IsFilterButtonClicked and hides the content panel. Finally it calls RefreshState. Hiding
		''' the content panel keeps rows loaded under the old filters out of view until Filter is
		''' pressed again.
		''' </summary>
		Public Sub AssetSerialNoFilterTextBox_TextChanged(sender As Object,
		                                                  e As EventArgs)

			Try

				Dim F As Fields = _cfg.Fields
				'--- Validate filters to determine if filtering is permitted.
				If _cfg.DataBinder.Filters_IsValid() Then
					'--- Filtering is permitted when the filters are valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modify

				Else
					'--- Filtering is not permitted when the filters are not valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled

				End If

				Grid_DATA.CacheItem = Nothing 'force the grid to reload the data and redraw the grid

				' The IsInitialised guard leaves the flag and the content panel alone while the
				' screen is still initialising. The cache is cleared and RefreshState runs either
				' way.
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				' RefreshState comes last so that GetState sees the cleared cache. With CacheItem
				' now Nothing, HasNoGridData is True and the export button ends up disabled.
				RefreshState()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "AssetSerialNoFilterTextBox_TextChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "AssetSerialNoFilterTextBox_TextChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Besides the shared steps, clears the three controls that depend on the location and
		''' reloads the stock location combo for the newly chosen location. It also records the
		''' selection on FilterAutoPopulateHelper. A failed lookup throws a ScreenDataException
		''' built from the cache item, which this method's own Catch passes to SetAbortAndClose.
		''' </summary>
		Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object,
		                                                         e As EventArgs)

			Try

				Dim F As Fields = _cfg.Fields
				'--- Validate filters to determine if filtering is permitted.
				If _cfg.DataBinder.Filters_IsValid() Then
					'--- Filtering is permitted when the filters are valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					'--- Filtering is not permitted when the filters are not valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled

				End If

				' Each pair of guarded assignments covers both the HasValue and the not-HasValue
				' case. As a result, the stock location combo, the handling unit location name and
				' the stock location name are all cleared whatever the new location is.
				If Not F.LocationIDFilterComboBox.SelectedValue.HasValue Then F.InStockStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing

				If F.LocationIDFilterComboBox.SelectedValue.HasValue Then F.InStockStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing

				If Not F.LocationIDFilterComboBox.SelectedValue.HasValue Then F.InStockHandlingUnitStockLocationNameFilterTextBox.Value = Nothing

				If F.LocationIDFilterComboBox.SelectedValue.HasValue Then F.InStockHandlingUnitStockLocationNameFilterTextBox.Value = Nothing

				If Not F.LocationIDFilterComboBox.SelectedValue.HasValue Then F.InStockStockLocationNameFilterTextBox.Value = Nothing

				If F.LocationIDFilterComboBox.SelectedValue.HasValue Then F.InStockStockLocationNameFilterTextBox.Value = Nothing

				' The combo is cleared again just before it is reloaded or emptied, so no
				' selection from the previous location's list carries over into the new one.
				F.InStockStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
				If F.LocationIDFilterComboBox.SelectedValue.HasValue Then
					' The location ID is the second argument of the stock location list lookup.
					' The result is stored on FILTER_PANEL_DATA and remains there after this
					' handler returns.
					FILTER_PANEL_DATA.InStockStockLocationStockLocationID_CACHEITEM =
					 Common.Helpers.APSV.DataLayer.StockLocation_StockLocationList.Get(False, F.LocationIDFilterComboBox.SelectedValue, Nothing, False, Nothing, Nothing)
					If Not FILTER_PANEL_DATA.InStockStockLocationStockLocationID_CACHEITEM.Success Then
						Throw New ScreenDataException(FILTER_PANEL_DATA.InStockStockLocationStockLocationID_CACHEITEM, False, False)
					End If
					' The suppression flag is raised only around Initialize, which fills the combo
					' from the lookup data using the STOCKLOCATIONID and STOCKLOCATIONNAME
					' columns.
					WFSV.IsSuppressEvents = True
					F.InStockStockLocationStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.InStockStockLocationStockLocationID_CACHEITEM.Data, Common.DAL.Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONID, Common.DAL.Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)
					WFSV.IsSuppressEvents = False

					' With a location chosen, the stock location combo becomes editable. Without
					' one, it is emptied and set to View, so a stock location can only be picked
					' inside a selected location.
					F.InStockStockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Modify
				Else
					'--- Set combobox permissions to view only.
					F.InStockStockLocationStockLocationIDFilterComboBox.Clear()
					F.InStockStockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.View
				End If

				' Set on every change, including to Nothing when the location is cleared, so the
				' helper mirrors the combo after each successful run of this handler.
				FilterAutoPopulateHelper.LocationID = F.LocationIDFilterComboBox.SelectedValue

				Grid_DATA.CacheItem = Nothing 'force the grid to reload the data and redraw the grid

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "LocationIDFilterComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "LocationIDFilterComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Runs only the shared steps, with no dependent controls to clear or reload.
		''' </summary>
		Public Sub InStockStockLocationStockLocationIDFilterComboBox_SelectedValueChanged(sender As Object,
		                                                                                  e As EventArgs)

			Try

				Dim F As Fields = _cfg.Fields
				'--- Validate filters to determine if filtering is permitted.
				If _cfg.DataBinder.Filters_IsValid() Then
					'--- Filtering is permitted when the filters are valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					'--- Filtering is not permitted when the filters are not valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing 'force the grid to reload the data and redraw the grid

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "InStockStockLocationStockLocationIDFilterComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "InStockStockLocationStockLocationIDFilterComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Runs only the shared steps. RefreshState keeps this text box at View while no location
		''' is selected, through HasNoLocationIDFilter.
		''' </summary>
		Public Sub InStockHandlingUnitStockLocationNameFilterTextBox_TextChanged(sender As Object,
		                                                                         e As EventArgs)

			Try

				Dim F As Fields = _cfg.Fields
				'--- Validate filters to determine if filtering is permitted.
				If _cfg.DataBinder.Filters_IsValid() Then
					'--- Filtering is permitted when the filters are valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					'--- Filtering is not permitted when the filters are not valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing 'force the grid to reload the data and redraw the grid

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "InStockHandlingUnitStockLocationNameFilterTextBox_TextChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "InStockHandlingUnitStockLocationNameFilterTextBox_TextChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Besides the shared steps, clears the layer number box whenever the name changes.
		''' RefreshState sets the layer box to View while the name is empty. Together, these mean a
		''' layer number can only be entered after a name, and it is discarded when the name
		''' changes.
		''' </summary>
		Public Sub InStockStockLocationNameFilterTextBox_TextChanged(sender As Object,
		                                                             e As EventArgs)

			Try

				Dim F As Fields = _cfg.Fields
				'--- Validate filters to determine if filtering is permitted.
				If _cfg.DataBinder.Filters_IsValid() Then
					'--- Filtering is permitted when the filters are valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					'--- Filtering is not permitted when the filters are not valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				' The two guarded lines cover both an empty and a non-empty name, so the layer
				' number is cleared on every name change.
				If F.InStockStockLocationNameFilterTextBox.Value Is Nothing Then F.InStockStockLocationNoFilterTextBox.Value = Nothing
				If F.InStockStockLocationNameFilterTextBox.Value IsNot Nothing Then F.InStockStockLocationNoFilterTextBox.Value = Nothing

				Grid_DATA.CacheItem = Nothing 'force the grid to reload the data and redraw the grid

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "InStockStockLocationNameFilterTextBox_TextChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "InStockStockLocationNameFilterTextBox_TextChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Runs only the shared steps. InStockStockLocationNoFilterTextBox_Leave rejects
		''' out-of-range layer numbers, not this handler.
		''' </summary>
		Public Sub InStockStockLocationNoFilterTextBox_TextChanged(sender As Object,
		                                                           e As EventArgs)

			Try

				Dim F As Fields = _cfg.Fields
				'--- Validate filters to determine if filtering is permitted.
				If _cfg.DataBinder.Filters_IsValid() Then
					'--- Filtering is permitted when the filters are valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					'--- Filtering is not permitted when the filters are not valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing 'force the grid to reload the data and redraw the grid

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "InStockStockLocationNoFilterTextBox_TextChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "InStockStockLocationNoFilterTextBox_TextChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Rebuilds three dependent combos in order: asset models for the chosen type, service
		''' contracts for the chosen consignment client and type, and model groups. Each combo is
		''' first reset to Nothing, then either reloaded and made editable or emptied and set to
		''' View. A failed lookup throws to the Catch below and aborts the screen, so combos later
		''' in the sequence are not rebuilt.
		''' </summary>
		Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(sender As Object,
		                                                          e As EventArgs)

			Try

				Dim F As Fields = _cfg.Fields
				'--- Validate filters to determine if filtering is permitted.
				If _cfg.DataBinder.Filters_IsValid() Then
					'--- Filtering is permitted when the filters are valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					'--- Filtering is not permitted when the filters are not valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				F.AssetModelIDFilterComboBox.SelectedValue = Nothing
				If F.AssetTypeIDFilterComboBox.SelectedValue.HasValue Then
					FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Common.Helpers.APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, F.AssetTypeIDFilterComboBox.SelectedValue, False)

					' A failed model lookup throws before Initialize, so the model combo keeps the
					' Nothing selection set just above.
					If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM, False, False)

					WFSV.IsSuppressEvents = True
					F.AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, Common.DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID, Common.DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)
					WFSV.IsSuppressEvents = False

					F.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Modify
				Else
					' set combobox permissions to view only
					F.AssetModelIDFilterComboBox.Clear()
					F.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.View
				End If

				' The service contract list depends on both the consignment client and the asset
				' type. An asset type change therefore reloads it whenever a consignment client is
				' selected; with no client, the combo stays empty at View.
				F.ServiceContractIDFilterComboBox.SelectedValue = Nothing
				If F.ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then
					FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.Get(F.ConsignmentClientIDFilterComboBox.SelectedValue, F.AssetTypeIDFilterComboBox.SelectedValue, Nothing, Nothing, False, False, False, False)

					If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM, False, False)

					WFSV.IsSuppressEvents = True
					F.ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTID, Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
					WFSV.IsSuppressEvents = False

					F.ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Modify
				Else
					' set combobox permissions to view only
					F.ServiceContractIDFilterComboBox.Clear()
					F.ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.View
				End If

				F.ModelGroupIDFilterComboBox.SelectedValue = Nothing
				' Model groups need both an asset type and a workflow type. And here is the
				' non-short-circuit Boolean And, so both HasValue checks run, giving the same
				' result AndAlso would. Because the model and service contract combos were reset
				' and rebuilt above, the lookup reads their values after that reset. Example: an
				' asset type selected with no workflow type gives False, and the model group combo
				' is emptied and set to View.
				If F.AssetTypeIDFilterComboBox.SelectedValue.HasValue And F.WorkflowTypeIDFilterComboBox.SelectedValue.HasValue Then
					FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = Common.Helpers.APSV.DataLayer.ModelGroup_SimpleList.Get(F.AssetModelIDFilterComboBox.SelectedValue,
					                                                                                                  F.AssetTypeIDFilterComboBox.SelectedValue,
					                                                                                                  F.ConsignmentClientIDFilterComboBox.SelectedValue,
					                                                                                                  False,
					                                                                                                  F.CompositeOwnerClientIDFilterComboBox.SelectedValue,
					                                                                                                  F.ServiceContractIDFilterComboBox.SelectedValue,
					                                                                                                  F.WorkflowTypeIDFilterComboBox.SelectedValue)

					If Not FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM, False, False)

					WFSV.IsSuppressEvents = True
					F.ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPID, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPNAME)
					WFSV.IsSuppressEvents = False

					F.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Modify
				Else
					' set combobox permissions to view only
					F.ModelGroupIDFilterComboBox.Clear()
					F.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.View
				End If


				Grid_DATA.CacheItem = Nothing 'force the grid to reload the data and redraw the grid

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "AssetTypeIDFilterComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "AssetTypeIDFilterComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' A model change affects only model groups, whose lookup takes the model as its first
		''' argument. The service contract combo is left as it is.
		''' </summary>
		Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(sender As Object,
		                                                           e As EventArgs)

			Try

				Dim F As Fields = _cfg.Fields
				'--- Validate filters to determine if filtering is permitted.
				If _cfg.DataBinder.Filters_IsValid() Then
					'--- Filtering is permitted when the filters are valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					'--- Filtering is not permitted when the filters are not valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				' The model group selection is cleared before the reload so that a group chosen
				' under the previous model does not remain. If the asset type or workflow type is
				' missing, the combo is emptied and set to View instead.
				F.ModelGroupIDFilterComboBox.SelectedValue = Nothing
				If F.AssetTypeIDFilterComboBox.SelectedValue.HasValue And F.WorkflowTypeIDFilterComboBox.SelectedValue.HasValue Then
					FILTER_PANEL_DATA.ModelGroupID_CACHEITEM =
					 Common.Helpers.APSV.DataLayer.ModelGroup_SimpleList.Get(F.AssetModelIDFilterComboBox.SelectedValue,
					                                                         F.AssetTypeIDFilterComboBox.SelectedValue,
					                                                         F.ConsignmentClientIDFilterComboBox.SelectedValue,
					                                                         False,
					                                                         F.CompositeOwnerClientIDFilterComboBox.SelectedValue,
					                                                         F.ServiceContractIDFilterComboBox.SelectedValue,
					                                                         F.WorkflowTypeIDFilterComboBox.SelectedValue)


					If Not FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM, False, False)

					WFSV.IsSuppressEvents = True
					F.ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPID, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPNAME)
					WFSV.IsSuppressEvents = False

					F.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Modify
				Else
					' set combobox permissions to view only
					F.ModelGroupIDFilterComboBox.Clear()
					F.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.View
				End If

				Grid_DATA.CacheItem = Nothing 'force the grid to reload the data and redraw the grid

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "AssetModelIDFilterComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "AssetModelIDFilterComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' The owner client is one of the model group criteria, so a change rebuilds the model
		''' group combo in the same way as the model handler. GetState also pairs this combo being
		''' empty with the repat workflow flag.
		''' </summary>
		Public Sub CompositeOwnerClientIDFilterComboBox_SelectedValueChanged(sender As Object,
		                                                                     e As EventArgs)

			Try

				Dim F As Fields = _cfg.Fields
				'--- Validate filters to determine if filtering is permitted.
				If _cfg.DataBinder.Filters_IsValid() Then
					'--- Filtering is permitted when the filters are valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					'--- Filtering is not permitted when the filters are not valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				' An unconditional clear follows the conditional one, so the model group selection
				' is cleared on every owner change, not only when the owner is removed.
				If Not F.CompositeOwnerClientIDFilterComboBox.SelectedValue.HasValue Then F.ModelGroupIDFilterComboBox.SelectedValue = Nothing

				F.ModelGroupIDFilterComboBox.SelectedValue = Nothing
				If F.AssetTypeIDFilterComboBox.SelectedValue.HasValue And F.WorkflowTypeIDFilterComboBox.SelectedValue.HasValue Then
					FILTER_PANEL_DATA.ModelGroupID_CACHEITEM =
					 Common.Helpers.APSV.DataLayer.ModelGroup_SimpleList.Get(F.AssetModelIDFilterComboBox.SelectedValue,
					                                                         F.AssetTypeIDFilterComboBox.SelectedValue,
					                                                         F.ConsignmentClientIDFilterComboBox.SelectedValue,
					                                                         False,
					                                                         F.CompositeOwnerClientIDFilterComboBox.SelectedValue,
					                                                         F.ServiceContractIDFilterComboBox.SelectedValue,
					                                                         F.WorkflowTypeIDFilterComboBox.SelectedValue)

					If Not FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM, False, False)

					WFSV.IsSuppressEvents = True
					F.ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPID, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPNAME)
					WFSV.IsSuppressEvents = False

					F.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Modify
				Else
					' set combobox permissions to view only
					F.ModelGroupIDFilterComboBox.Clear()
					F.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.View
				End If

				Grid_DATA.CacheItem = Nothing 'force the grid to reload the data and redraw the grid

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "CompositeOwnerClientIDFilterComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "CompositeOwnerClientIDFilterComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Changing the consignment client clears the chosen sales order, rebuilds service
		''' contracts for the new client, then rebuilds model groups, which take both the client and
		''' the just-rebuilt service contract value. Example: clearing the client empties the sales
		''' order, empties the service contract combo and sets it to View, then reloads model groups
		''' if an asset type and a workflow type are both set.
		''' </summary>
		Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(sender As Object,
		                                                                  e As EventArgs)

			Try

				Dim F As Fields = _cfg.Fields
				'--- Validate filters to determine if filtering is permitted.
				If _cfg.DataBinder.Filters_IsValid() Then
					'--- Filtering is permitted when the filters are valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					'--- Filtering is not permitted when the filters are not valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				If Not F.ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then F.ModelGroupIDFilterComboBox.SelectedValue = Nothing

				F.SalesOrderID = Nothing
				F.SalesOrderIDFilterSelector.Value = Nothing
				' The sales order button is set to Modify whether or not a client is selected. The
				' selector dialog receives the consignment client value as it stands, Nothing
				' included.
				F.SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Modify

				F.ServiceContractIDFilterComboBox.SelectedValue = Nothing
				' Service contracts are listed only for a selected client. The current asset type,
				' which may be Nothing, is passed as the second criterion.
				If F.ConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then
					FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.Get(F.ConsignmentClientIDFilterComboBox.SelectedValue, F.AssetTypeIDFilterComboBox.SelectedValue, Nothing, Nothing, False, False, False, False)

					If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM, False, False)

					WFSV.IsSuppressEvents = True
					F.ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTID, Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
					WFSV.IsSuppressEvents = False

					F.ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Modify
				Else
					' set combobox permissions to view only
					F.ServiceContractIDFilterComboBox.Clear()
					F.ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.View
				End If

				F.ModelGroupIDFilterComboBox.SelectedValue = Nothing
				If F.AssetTypeIDFilterComboBox.SelectedValue.HasValue And F.WorkflowTypeIDFilterComboBox.SelectedValue.HasValue Then
					FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = Common.Helpers.APSV.DataLayer.ModelGroup_SimpleList.Get(F.AssetModelIDFilterComboBox.SelectedValue, F.AssetTypeIDFilterComboBox.SelectedValue,
					                                                                                                  F.ConsignmentClientIDFilterComboBox.SelectedValue,
					                                                                                                  False,
					                                                                                                  F.CompositeOwnerClientIDFilterComboBox.SelectedValue,
					                                                                                                  F.ServiceContractIDFilterComboBox.SelectedValue,
					                                                                                                  F.WorkflowTypeIDFilterComboBox.SelectedValue)
					If Not FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success Then
						Throw New ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM, False, False)
					End If
					WFSV.IsSuppressEvents = True
					F.ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data,
					                                        Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPID,
					                                        Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPNAME)
					WFSV.IsSuppressEvents = False

					F.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Modify
				Else
					'--- Set combobox permissions to view only.
					F.ModelGroupIDFilterComboBox.Clear()
					F.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.View
				End If

				Grid_DATA.CacheItem = Nothing 'force the grid to reload the data and redraw the grid

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "ConsignmentClientIDFilterComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "ConsignmentClientIDFilterComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Runs only the shared steps. Code in this class writes the displayed text in three
		''' places: the selector button handler, the consignment client handler and the clear
		''' handler.
		''' </summary>
		Public Sub SalesOrderIDFilterSelector_TextChanged(sender As Object,
		                                                  e As EventArgs)

			Try

				Dim F As Fields = _cfg.Fields
				'--- Validate filters to determine if filtering is permitted.
				If _cfg.DataBinder.Filters_IsValid() Then
					'--- Filtering is permitted when the filters are valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					'--- Filtering is not permitted when the filters are not valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing 'force the grid to reload the data and redraw the grid

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "SalesOrderIDFilterSelector_TextChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "SalesOrderIDFilterSelector_TextChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' A service contract is a model group criterion, so a change rebuilds the model group
		''' combo. Whether this combo is empty also feeds GetState's consignment-flag check.
		''' </summary>
		Public Sub ServiceContractIDFilterComboBox_SelectedValueChanged(sender As Object,
		                                                                e As EventArgs)

			Try

				Dim F As Fields = _cfg.Fields
				'--- Validate filters to determine if filtering is permitted.
				If _cfg.DataBinder.Filters_IsValid() Then
					'--- Filtering is permitted when the filters are valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					'--- Filtering is not permitted when the filters are not valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				If Not F.ServiceContractIDFilterComboBox.SelectedValue.HasValue Then F.ModelGroupIDFilterComboBox.SelectedValue = Nothing

				F.ModelGroupIDFilterComboBox.SelectedValue = Nothing
				If F.AssetTypeIDFilterComboBox.SelectedValue.HasValue And F.WorkflowTypeIDFilterComboBox.SelectedValue.HasValue Then
					FILTER_PANEL_DATA.ModelGroupID_CACHEITEM =
					 Common.Helpers.APSV.DataLayer.ModelGroup_SimpleList.Get(F.AssetModelIDFilterComboBox.SelectedValue,
					                                                         F.AssetTypeIDFilterComboBox.SelectedValue,
					                                                         F.ConsignmentClientIDFilterComboBox.SelectedValue,
					                                                         False,
					                                                         F.CompositeOwnerClientIDFilterComboBox.SelectedValue,
					                                                         F.ServiceContractIDFilterComboBox.SelectedValue,
					                                                         F.WorkflowTypeIDFilterComboBox.SelectedValue)

					If Not FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success Then
						Throw New ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM, False, False)
					End If
					WFSV.IsSuppressEvents = True
					F.ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data,
					                                        Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPID,
					                                        Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPNAME)
					WFSV.IsSuppressEvents = False

					F.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Modify
				Else
					'--- Set combobox permissions to view only.
					F.ModelGroupIDFilterComboBox.Clear()
					F.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.View
				End If

				Grid_DATA.CacheItem = Nothing 'force the grid to reload the data and redraw the grid

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "ServiceContractIDFilterComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "ServiceContractIDFilterComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Workflow type is the other required model group criterion. Through its row flags, it
		''' also decides three of the State conditions, so after the model group rebuild
		''' RefreshState may switch that combo to View.
		''' </summary>
		Public Sub WorkflowTypeIDFilterComboBox_SelectedValueChanged(sender As Object,
		                                                             e As EventArgs)

			Try

				Dim F As Fields = _cfg.Fields
				'--- Validate filters to determine if filtering is permitted.
				If _cfg.DataBinder.Filters_IsValid() Then
					'--- Filtering is permitted when the filters are valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					'--- Filtering is not permitted when the filters are not valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				' The two guarded clears and the line after them all set the same value, so the
				' model group selection is cleared whichever way the workflow type changed.
				If Not F.WorkflowTypeIDFilterComboBox.SelectedValue.HasValue Then F.ModelGroupIDFilterComboBox.SelectedValue = Nothing

				If F.WorkflowTypeIDFilterComboBox.SelectedValue.HasValue Then F.ModelGroupIDFilterComboBox.SelectedValue = Nothing

				F.ModelGroupIDFilterComboBox.SelectedValue = Nothing
				' Example: choosing a workflow type while an asset type is already selected
				' reloads model groups with all seven arguments. Choosing one with no asset type
				' leaves the combo empty at View.
				If F.AssetTypeIDFilterComboBox.SelectedValue.HasValue And F.WorkflowTypeIDFilterComboBox.SelectedValue.HasValue Then
					FILTER_PANEL_DATA.ModelGroupID_CACHEITEM =
					 Common.Helpers.APSV.DataLayer.ModelGroup_SimpleList.Get(F.AssetModelIDFilterComboBox.SelectedValue,
					                                                         F.AssetTypeIDFilterComboBox.SelectedValue,
					                                                         F.ConsignmentClientIDFilterComboBox.SelectedValue,
					                                                         False,
					                                                         F.CompositeOwnerClientIDFilterComboBox.SelectedValue,
					                                                         F.ServiceContractIDFilterComboBox.SelectedValue,
					                                                         F.WorkflowTypeIDFilterComboBox.SelectedValue)

					If Not FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success Then
						Throw New ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM, False, False)
					End If
					WFSV.IsSuppressEvents = True
					F.ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data,
					                                        Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPID,
					                                        Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPNAME)
					WFSV.IsSuppressEvents = False

					F.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Modify
				Else
					'--- Set combobox permissions to view only.
					F.ModelGroupIDFilterComboBox.Clear()
					F.ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.View
				End If

				Grid_DATA.CacheItem = Nothing 'force the grid to reload the data and redraw the grid

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "WorkflowTypeIDFilterComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "WorkflowTypeIDFilterComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Runs only the shared steps. No lookup in this class takes the model group as input, so
		''' nothing else is reset or reloaded.
		''' </summary>
		Public Sub ModelGroupIDFilterComboBox_SelectedValueChanged(sender As Object,
		                                                           e As EventArgs)

			Try

				Dim F As Fields = _cfg.Fields
				'--- Validate filters to determine if filtering is permitted.
				If _cfg.DataBinder.Filters_IsValid() Then
					'--- Filtering is permitted when the filters are valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					'--- Filtering is not permitted when the filters are not valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing 'force the grid to reload the data and redraw the grid

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "ModelGroupIDFilterComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "ModelGroupIDFilterComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Runs only the shared steps. The manufacturer is not an input to any other combo's lookup
		''' in this class.
		''' </summary>
		Public Sub ManufacturerIDFilterComboBox_SelectedValueChanged(sender As Object,
		                                                             e As EventArgs)

			Try

				Dim F As Fields = _cfg.Fields
				'--- Validate filters to determine if filtering is permitted.
				If _cfg.DataBinder.Filters_IsValid() Then
					'--- Filtering is permitted when the filters are valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					'--- Filtering is not permitted when the filters are not valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing 'force the grid to reload the data and redraw the grid

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "ManufacturerIDFilterComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "ManufacturerIDFilterComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Runs only the shared steps. A badge client change hides shown results until Filter is
		''' pressed again, like every other filter edit.
		''' </summary>
		Public Sub BadgeClientIDFilterComboBox_SelectedValueChanged(sender As Object,
		                                                            e As EventArgs)

			Try

				Dim F As Fields = _cfg.Fields
				'--- Validate filters to determine if filtering is permitted.
				If _cfg.DataBinder.Filters_IsValid() Then
					'--- Filtering is permitted when the filters are valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					'--- Filtering is not permitted when the filters are not valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing 'force the grid to reload the data and redraw the grid

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "BadgeClientIDFilterComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "BadgeClientIDFilterComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Runs only the shared steps, with no dependent controls.
		''' </summary>
		Public Sub LabelClientIDFilterComboBox_SelectedValueChanged(sender As Object,
		                                                            e As EventArgs)

			Try

				Dim F As Fields = _cfg.Fields
				'--- Validate filters to determine if filtering is permitted.
				If _cfg.DataBinder.Filters_IsValid() Then
					'--- Filtering is permitted when the filters are valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					'--- Filtering is not permitted when the filters are not valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing 'force the grid to reload the data and redraw the grid

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "LabelClientIDFilterComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "LabelClientIDFilterComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Runs only the shared steps. This combo and HasNoManufactureYearFilterCheckBox are
		''' independent here: neither handler clears or checks the other.
		''' </summary>
		Public Sub ManufactureYearFilterComboBox_SelectedValueChanged(sender As Object,
		                                                              e As EventArgs)

			Try

				Dim F As Fields = _cfg.Fields
				'--- Validate filters to determine if filtering is permitted.
				If _cfg.DataBinder.Filters_IsValid() Then
					'--- Filtering is permitted when the filters are valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					'--- Filtering is not permitted when the filters are not valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing 'force the grid to reload the data and redraw the grid

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "ManufactureYearFilterComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "ManufactureYearFilterComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Runs only the shared steps. The status filter is reset to Nothing by
		''' ClearFilterButton_Click, like the other combos.
		''' </summary>
		Public Sub FilterAssetStatusIDFilterComboBox_SelectedValueChanged(sender As Object,
		                                                                  e As EventArgs)

			Try

				Dim F As Fields = _cfg.Fields
				'--- Validate filters to determine if filtering is permitted.
				If _cfg.DataBinder.Filters_IsValid() Then
					'--- Filtering is permitted when the filters are valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					'--- Filtering is not permitted when the filters are not valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing 'force the grid to reload the data and redraw the grid

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "FilterAssetStatusIDFilterComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "FilterAssetStatusIDFilterComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Runs only the shared steps, with no cascade to other controls.
		''' </summary>
		Public Sub ReturnReasonIDFilterComboBox_SelectedValueChanged(sender As Object,
		                                                             e As EventArgs)

			Try

				Dim F As Fields = _cfg.Fields
				'--- Validate filters to determine if filtering is permitted.
				If _cfg.DataBinder.Filters_IsValid() Then
					'--- Filtering is permitted when the filters are valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					'--- Filtering is not permitted when the filters are not valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing 'force the grid to reload the data and redraw the grid

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "ReturnReasonIDFilterComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "ReturnReasonIDFilterComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Runs only the shared steps, with no dependent controls.
		''' </summary>
		Public Sub FilterAssetMatchTypeIDFilterComboBox_SelectedValueChanged(sender As Object,
		                                                                     e As EventArgs)

			Try

				Dim F As Fields = _cfg.Fields
				'--- Validate filters to determine if filtering is permitted.
				If _cfg.DataBinder.Filters_IsValid() Then
					'--- Filtering is permitted when the filters are valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					'--- Filtering is not permitted when the filters are not valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing 'force the grid to reload the data and redraw the grid

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "FilterAssetMatchTypeIDFilterComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "FilterAssetMatchTypeIDFilterComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Runs only the shared steps. The service type filter is separate from the service
		''' contract combo and does not trigger a model group rebuild.
		''' </summary>
		Public Sub FilterServiceTypeIDFilterComboBox_SelectedValueChanged(sender As Object,
		                                                                  e As EventArgs)

			Try

				Dim F As Fields = _cfg.Fields
				'--- Validate filters to determine if filtering is permitted.
				If _cfg.DataBinder.Filters_IsValid() Then
					'--- Filtering is permitted when the filters are valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					'--- Filtering is not permitted when the filters are not valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing 'force the grid to reload the data and redraw the grid

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "FilterServiceTypeIDFilterComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "FilterServiceTypeIDFilterComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Runs only the shared steps, with no dependent controls.
		''' </summary>
		Public Sub CriticalFailureCategoryIDFilterComboBox_SelectedValueChanged(sender As Object,
		                                                                        e As EventArgs)

			Try

				Dim F As Fields = _cfg.Fields
				'--- Validate filters to determine if filtering is permitted.
				If _cfg.DataBinder.Filters_IsValid() Then
					'--- Filtering is permitted when the filters are valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					'--- Filtering is not permitted when the filters are not valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing 'force the grid to reload the data and redraw the grid

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "CriticalFailureCategoryIDFilterComboBox_SelectedValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "CriticalFailureCategoryIDFilterComboBox_SelectedValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Runs only the shared steps. The From/To ordering is not checked on each change:
		''' FilterButton_Click checks it, and the Leave handlers below check each date against its
		''' own limits.
		''' </summary>
		Public Sub DeliveryFromDateFilterDatePicker_ValueChanged(sender As Object,
		                                                         e As EventArgs)

			Try

				Dim F As Fields = _cfg.Fields
				'--- Validate filters to determine if filtering is permitted.
				If _cfg.DataBinder.Filters_IsValid() Then
					'--- Filtering is permitted when the filters are valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					'--- Filtering is not permitted when the filters are not valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing 'force the grid to reload the data and redraw the grid

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "DeliveryFromDateFilterDatePicker_ValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "DeliveryFromDateFilterDatePicker_ValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Mirrors the From date handler. A To date earlier than the From date is accepted here and
		''' rejected only when Filter is pressed.
		''' </summary>
		Public Sub DeliveryToDateFilterDatePicker_ValueChanged(sender As Object,
		                                                       e As EventArgs)

			Try

				Dim F As Fields = _cfg.Fields
				'--- Validate filters to determine if filtering is permitted.
				If _cfg.DataBinder.Filters_IsValid() Then
					'--- Filtering is permitted when the filters are valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					'--- Filtering is not permitted when the filters are not valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing 'force the grid to reload the data and redraw the grid

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "DeliveryToDateFilterDatePicker_ValueChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "DeliveryToDateFilterDatePicker_ValueChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Runs only the shared steps. Checking this box does not clear the manufacture year combo.
		''' </summary>
		Public Sub HasNoManufactureYearFilterCheckBox_ToggleStateChanged(sender As Object,
		                                                                 e As EventArgs)

			Try

				Dim F As Fields = _cfg.Fields
				'--- Validate filters to determine if filtering is permitted.
				If _cfg.DataBinder.Filters_IsValid() Then
					'--- Filtering is permitted when the filters are valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					'--- Filtering is not permitted when the filters are not valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing 'force the grid to reload the data and redraw the grid

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "HasNoManufactureYearFilterCheckBox_ToggleStateChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "HasNoManufactureYearFilterCheckBox_ToggleStateChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Besides the shared steps, keeps the two storage check boxes mutually exclusive. Checking
		''' this one unchecks the other, while unchecking it leaves the other as it is. Through
		''' these two handlers both boxes can end up unchecked, but not both checked.
		''' </summary>
		Public Sub IsInStorageFilterCheckBox_ToggleStateChanged(sender As Object,
		                                                        e As EventArgs)

			Try

				Dim F As Fields = _cfg.Fields
				'--- Validate filters to determine if filtering is permitted.
				If _cfg.DataBinder.Filters_IsValid() Then
					'--- Filtering is permitted when the filters are valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					'--- Filtering is not permitted when the filters are not valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				' If unchecking the other box raises its handler, that handler's guard sees its
				' own box unchecked and changes nothing, so the two handlers cannot keep toggling
				' each other.
				If F.IsInStorageFilterCheckBox.IsChecked Then F.IsNotInStorageFilterCheckBox.IsChecked = False

				Grid_DATA.CacheItem = Nothing 'force the grid to reload the data and redraw the grid

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "IsInStorageFilterCheckBox_ToggleStateChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "IsInStorageFilterCheckBox_ToggleStateChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Mirror of IsInStorageFilterCheckBox_ToggleStateChanged with the two boxes' roles
		''' swapped.
		''' </summary>
		Public Sub IsNotInStorageFilterCheckBox_ToggleStateChanged(sender As Object,
		                                                           e As EventArgs)

			Try

				Dim F As Fields = _cfg.Fields
				'--- Validate filters to determine if filtering is permitted.
				If _cfg.DataBinder.Filters_IsValid() Then
					'--- Filtering is permitted when the filters are valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
				Else
					'--- Filtering is not permitted when the filters are not valid.
					F.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If

				If F.IsNotInStorageFilterCheckBox.IsChecked Then F.IsInStorageFilterCheckBox.IsChecked = False

				Grid_DATA.CacheItem = Nothing 'force the grid to reload the data and redraw the grid

				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "IsNotInStorageFilterCheckBox_ToggleStateChanged")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\Asset\Asset.List\BusinessLogic.vb", "IsNotInStorageFilterCheckBox_ToggleStateChanged")
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

#End Region ' FILTER Property Changed


#Region "Property Leave"

		''' <summary>
		''' Enforces the layer number limits when focus leaves the box. A value below MinValue or
		''' above MaxValue shows a message naming the limit, and the value is cleared. {0:n0}
		''' formats the limit with group separators and no decimals, so 1000 shows as 1,000 under an
		''' English culture. There is no Try, so an exception here reaches the caller.
		''' </summary>
		Public Sub InStockStockLocationNoFilterTextBox_Leave(sender As Object,
		                                                     e As EventArgs)

			Dim F As Fields = _cfg.Fields

			If F.InStockStockLocationNoFilterTextBox.Value IsNot Nothing AndAlso F.InStockStockLocationNoFilterTextBox.Value < F.InStockStockLocationNoFilterTextBox.MinValue Then

				RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Layer' cannot be less than {0:n0}", F.InStockStockLocationNoFilterTextBox.MinValue), False)
				F.InStockStockLocationNoFilterTextBox.Value = Nothing

			End If

			' Runs after the lower-bound check. A value already cleared there fails the IsNot
			' Nothing guard and skips this check.
			If F.InStockStockLocationNoFilterTextBox.Value IsNot Nothing AndAlso F.InStockStockLocationNoFilterTextBox.Value > F.InStockStockLocationNoFilterTextBox.MaxValue Then

				RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Layer' cannot be greater than {0:n0}", F.InStockStockLocationNoFilterTextBox.MaxValue), False)
				F.InStockStockLocationNoFilterTextBox.Value = Nothing

			End If

		End Sub

		''' <summary>
		''' Same pattern for the From date, against the picker's own MinValue and MaxValue. The
		''' ordering against the To date is left to FilterButton_Click. In dd/MM/yyyy the / stands
		''' for the culture's date separator, so 5 March 2021 shows as 05/03/2021 where that
		''' separator is a slash.
		''' </summary>
		Public Sub DeliveryFromDateFilterDatePicker_Leave(ByVal sender As System.Object,
		                                                  ByVal e As EventArgs)


			With _cfg.Fields

				If .DeliveryFromDateFilterDatePicker.Value.HasValue AndAlso
				 .DeliveryFromDateFilterDatePicker.Value < .DeliveryFromDateFilterDatePicker.MinValue Then

					RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Consignment Arrival From Date' cannot be before {0:dd/MM/yyyy}", .DeliveryFromDateFilterDatePicker.MinValue), False)
					.DeliveryFromDateFilterDatePicker.Value = Nothing

				End If

				' Runs after the lower-bound check. A date cleared there has no value and skips
				' this check.
				If .DeliveryFromDateFilterDatePicker.Value.HasValue AndAlso
				 .DeliveryFromDateFilterDatePicker.Value > .DeliveryFromDateFilterDatePicker.MaxValue Then

					RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Consignment Arrival From Date' cannot be after {0:dd/MM/yyyy}", .DeliveryFromDateFilterDatePicker.MaxValue), False)
					.DeliveryFromDateFilterDatePicker.Value = Nothing

				End If

			End With

		End Sub

		''' <summary>
		''' To date counterpart of DeliveryFromDateFilterDatePicker_Leave, with its own limits and
		''' messages. Like the From handler, it has no Try, so an exception here reaches the caller.
		''' </summary>
		Public Sub DeliveryToDateFilterDatePicker_Leave(ByVal sender As System.Object,
		                                                ByVal e As EventArgs)


			With _cfg.Fields

				If .DeliveryToDateFilterDatePicker.Value.HasValue AndAlso
				 .DeliveryToDateFilterDatePicker.Value < .DeliveryToDateFilterDatePicker.MinValue Then

					RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Consignment Arrival To Date' cannot be before {0:dd/MM/yyyy}", .DeliveryToDateFilterDatePicker.MinValue), False)
					.DeliveryToDateFilterDatePicker.Value = Nothing

				End If

				If .DeliveryToDateFilterDatePicker.Value.HasValue AndAlso
				 .DeliveryToDateFilterDatePicker.Value > .DeliveryToDateFilterDatePicker.MaxValue Then

					RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Consignment Arrival To Date' cannot be after {0:dd/MM/yyyy}", .DeliveryToDateFilterDatePicker.MaxValue), False)
					.DeliveryToDateFilterDatePicker.Value = Nothing

				End If

			End With

		End Sub

#End Region

	End Class

End Namespace
