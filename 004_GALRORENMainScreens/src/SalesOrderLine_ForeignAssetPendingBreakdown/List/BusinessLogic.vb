' Handles the user actions of a filtered list screen: filter controls, keyboard shortcuts, the
' grid tab refresh, the grid row buttons and an Excel export of the current filter values. Every
' handler works through the shared configuration `_cfg` and the shared grid cache
' `Grid_DATA.CacheItem`. A filter change clears that cache, hides the content panel once the
' screen is initialised and calls `RefreshState`. The Filter button clears the cache, sets
' `IsFilterButtonClicked` and calls `_cfg.Refresh`, and the grid tab reloads its data whenever the
' cache is no longer valid. `RefreshState` then derives the export button's permission from
' whether cached grid data exists.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.SalesOrderLine_ForeignAssetPendingBreakdown.List.Fields.Grid_Columns

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Panels.RatioPanel
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security.PermissionType

Imports Telerik.WinControls.UI

Namespace SalesOrderLine_ForeignAssetPendingBreakdown.List
	Public Class BusinessLogic

#Region "Declarations"

		''' <summary>
		''' Configuration set once by the constructor; each handler reads its controls through
		''' `Fields` and reports failures through `SetAbortAndClose`.
		''' </summary>
		Private ReadOnly _cfg As SalesOrderLine_ForeignAssetPendingBreakdown.List.Configuration

		''' <summary>
		''' Snapshot produced by the most recent `RefreshState` call.
		''' </summary>
		Private _currentState As State

		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property

		'Override default constructor to instantiate custom Configuration parameter
		Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

#End Region

#Region "Toolbar Button Events"
		''' <summary>
		''' Exports using the filter values as they currently stand, not the ones used for the last
		''' grid load. `OpenAsExcel` returning False shows the report's own error text. Exceptions
		''' are logged and shown but do not abort the screen.
		''' </summary>
		Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				Try
					' The sales order is passed as the hidden `Fields.SalesOrderID` set by the
					' selector dialog, not the selector's display text. The arguments are
					' positional, so their order must match the report constructor.
					Dim report As New RalnoRo.Reporting.Helpers.ReportHelper(New GALROREN.Common.Reports.SalesOrderLine_ForeignAssetPendingBreakdown.Excel.Report(.ConsignmentClientIDFilterComboBox.SelectedValue,
																																			.ForeignAssetStatusIDFilterComboBox.SelectedValue,
																																			.SalesOrderID,
																																			.AssetTypeIDFilterComboBox.SelectedValue,
																																			.AssetSerialNoFilterTextBox.Value,
																																			.LocationIDFilterComboBox.SelectedValue))
					If Not report.OpenAsExcel() Then
						MessageBoxHelper.ShowOK(report.ErrorMessage)
					End If
				Catch ex As CacheItemException
					' CacheItemException shows its user message. Any other exception is logged and
					' shows its own message.
					MainForm.LogCustomMethodException(ex)
					MessageBoxHelper.ShowOK(ex.UserErrorMessage)
				Catch ex As Exception
					MainForm.LogCustomMethodException(ex)
					MessageBoxHelper.ShowOK(ex.Message)
				End Try
			End With
		End Sub

#End Region

#Region "Form Events"
		''' <summary>
		''' Any exception in a shortcut marks the screen for abort, and the Finally block then
		''' raises the critical screen error.
		''' </summary>
		Public Sub KeyDown(e As KeyEventArgs)
			Try
				With _cfg
					'We purposely declare these keys to catch them before anything else, so when anything else
					'performs a .Select() action it doesn't set off the filter button

					'F11 ("Maximise")
					If e.KeyCode = Keys.F11 Then
						'Do nothing, will lead to ContentPanel.MouseDoubleClick
					ElseIf e.Alt And e.KeyCode = Keys.C Then
						'Do nothing, will lead to ContentPanel.KeyDown
					ElseIf e.KeyCode = Keys.F4 Then
						' A zero-width expanded filter column means the panel is collapsed, so F4
						' highlights the expand button. Any other width highlights the collapse
						' button.
						If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0F Then
							_cfg.Fields.FilterPanelExpandButton.Highlight()
						Else
							_cfg.Fields.FilterPanelCollapseButton.Highlight()
						End If
					ElseIf e.Alt And e.KeyCode = Keys.F Then
						' The shortcut runs only while the button's current permission is Allow.
						' For example, when `Filters_IsValid` has disabled the button, Alt+F does
						' nothing.
						If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Allow Then
							' Focus moves to the button before its click handler runs, as it would
							' for a mouse click.
							.Fields.FilterPanelFilterButton.Select()
							.BusinessLogic.FilterButton_Click(Nothing, Nothing)
						End If
					ElseIf e.Alt And e.KeyCode = Keys.L Then
						If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = Allow Then
							.Fields.FilterPanelClearButton.Select()
							.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
						End If
					End If
				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
#End Region

#Region "Tab Events"
		''' <summary>
		''' The grid is initialised lazily on first display. Data is reloaded when the screen is not
		''' yet initialised, the grid is dirty, or the cached data is invalid, such as after a
		''' filter handler cleared `CacheItem`.
		''' </summary>
		Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
			If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

			If Not _cfg.IsInitialised OrElse
			   _cfg.Fields.Grid.IsDirty OrElse
			   Not Grid_DATA.IsValid Then
				_cfg.DataBinder.Refresh_Grid()
				_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Allow
			End If
		End Sub
#End Region

#Region " Grid Events"

		''' <summary>
		''' Both buttons do nothing for a row without a `SalesOrderLineID` value. Otherwise they
		''' open the matching details screen for the row's key.
		''' </summary>
		Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
			With _cfg.Fields
				Select Case buttonName
					Case GRID_EDITASSETBUTTON
						If row.Value(Fields.Grid_Columns.SalesOrderLineID) IsNot Nothing Then
							App.MainForm.OpenScreen(
								GetType(Asset.Details.Configuration),
								New Asset.Details.SpawnParameters With {.AssetID = row.Value(Fields.Grid_Columns.AssetID)})
						End If

					Case GRID_EDITSALESORDERBUTTON
						If row.Value(Fields.Grid_Columns.SalesOrderLineID) IsNot Nothing Then
							App.MainForm.OpenScreen(
								GetType(GALROREN.Main.Screens.SalesOrder.Details.Configuration),
								New GALROREN.Main.Screens.SalesOrder.Details.SpawnParameters With {.SalesOrderID = row.Value(Fields.Grid_Columns.SalesOrderID)})
						End If

				End Select
			End With
		End Sub

#End Region

#Region "Filter Events"

		''' <summary>
		''' Clearing the cache first makes `_cfg.Refresh` fetch fresh data with the current filters
		''' rather than reuse the previous result.
		''' </summary>
		Public Sub FilterButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				Grid_DATA.CacheItem = Nothing
				_cfg.IsFilterButtonClicked = True
				_cfg.Refresh()
			End With
		End Sub

		''' <summary>
		''' Spawn parameters are replaced so the refresh does not reapply the values the screen was
		''' opened with. The hidden sales order ID is cleared along with its display text, and the
		''' flag is reset so the cleared screen is not treated as a filtered result.
		''' </summary>
		Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				Grid_DATA.CacheItem = Nothing
				_cfg.SpawnParameters = New SpawnParameters()
				.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
				.ForeignAssetStatusIDFilterComboBox.SelectedValue = Nothing
				.SalesOrderID = Nothing
				.SalesOrderIDFilterSelector.Value = Nothing
				.AssetTypeIDFilterComboBox.SelectedValue = Nothing
				.AssetSerialNoFilterTextBox.Value = Nothing
				.LocationIDFilterComboBox.SelectedValue = Nothing
				_cfg.IsFilterButtonClicked = False
				_cfg.Refresh()
			End With
		End Sub

		''' <summary>
		''' After collapsing, focus moves forward from the first control of the content panel.
		''' </summary>
		Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
			App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
			_cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
		End Sub

		Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
			App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
			_cfg.SelectFirstFilter()
		End Sub

		''' <summary>
		''' The selector dialog is scoped to the currently chosen consignment client. Any result
		''' other than Cancel stores the chosen ID in `Fields.SalesOrderID` and shows the order's
		''' full name in the selector.
		''' </summary>
		Public Sub SalesOrderIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				Dim r As ScreenResult = App.MainForm.OpenDialog(
					GetType(SalesOrder.Selector.Configuration),
					New SalesOrder.Selector.SpawnParameters With {.Main_ConsignmentClientID = _cfg.Fields.ConsignmentClientIDFilterComboBox.SelectedValue,
																  .SalesOrderID = Nothing})

				If r.Result <> Windows.Forms.DialogResult.Cancel Then
					.SalesOrderID = CType(r.Fields, SalesOrder.Selector.Fields).SalesOrderID
					.SalesOrderIDFilterSelector.Value = CType(r.Fields, SalesOrder.Selector.Fields).SalesOrderFullName
				End If
			End With
		End Sub

#Region "Filter OnChanged"

		''' <summary>
		''' The filter handlers below share these steps. They re-check `Filters_IsValid` to enable
		''' or disable the Filter button and drop the cached grid data. Once the screen is
		''' initialised, they also hide the content and reset the filter-clicked flag so results are
		''' not shown against filters that have changed since. `RefreshState` then sees an empty
		''' cache.
		''' </summary>
		Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Allow
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Disabled
					End If

					' A previously chosen sales order is cleared whenever the client changes. The
					' selector button stays enabled only while a client is selected, because the
					' dialog is scoped by client.
					.SalesOrderID = Nothing
					.SalesOrderIDFilterSelector.Value = Nothing
					If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
						.SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Allow
					Else
						.SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Disabled
					End If

					Grid_DATA.CacheItem = Nothing
					' Before initialisation, only the cache is cleared; the flag and panel
					' visibility are left as they are.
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
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' Same steps as the client handler, without the sales order reset.
		''' </summary>
		Public Sub ForeignAssetStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Allow
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Disabled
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
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

		''' <summary>
		''' Same steps as the other filters, run when the selector's text changes.
		''' </summary>
		Public Sub SalesOrderIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Allow
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Disabled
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
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

		''' <summary>
		''' Same steps as the other filters.
		''' </summary>
		Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Allow
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Disabled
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
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

		''' <summary>
		''' Runs on every text change, so each keystroke clears the cache and hides the content
		''' panel.
		''' </summary>
		Public Sub AssetSerialNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Allow
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Disabled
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
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

		Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Allow
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Disabled
					End If

					' The chosen location is also copied to `FilterAutoPopulateHelper.LocationID`,
					' which lives outside this screen's configuration.
					FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue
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
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End Sub

#End Region

#End Region

#Region "Screen Display State"
		''' <summary>
		''' `HasNoGridData` is True when the cache is Nothing or its data is empty. For example,
		''' right after any filter change the cache is Nothing, so the state reports no data.
		''' </summary>
		Protected Function GetState() As State
			With _cfg.Fields
				Return New State(Grid_DATA.CacheItem Is Nothing OrElse IsEmpty(Grid_DATA.CacheItem.Data))
			End With
		End Function

		''' <summary>
		''' Permissions are reset before the state rule is applied, so a Disable from an earlier
		''' call does not persist once grid data exists.
		''' </summary>
		Public Sub RefreshState()
			Try
				With _cfg.Fields
					_currentState = GetState()

					'Reset the permissions
					.GridTab.ControlPermissions.ResetState()
					.ExportReportButton.ControlPermissions.ResetState()

					'Sort out permissions from the current state
					If _currentState.HasNoGridData Then
						' Export is disabled while there is no grid data, such as between a filter
						' change and the next grid load.
						.ExportReportButton.ControlPermissions.StatePermissionType = Disable
					End If

					'Apply changes
					.ExportReportButton.ControlPermissions.ApplyPermissionType()
					' The grid tab has no state rule of its own; resetting and applying it
					' re-evaluates its other permission layers.
					.GridTab.ControlPermissions.ApplyPermissionType()
				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub
#End Region

	End Class

End Namespace
