' Runs a list screen that filters sales order line check-in changes, shows them in a grid and
' exports them to Excel. Each filter control's change handler works out whether the Filter button
' is allowed, drops the cached grid data, hides the content panel once the screen is initialised,
' and calls RefreshState. The Filter button checks the date range, sets IsFilterButtonClicked and
' calls _cfg.Refresh, while Clear resets every filter and the spawn parameters first. RefreshState
' builds a State from the grid cache, so export is enabled only while cached data exists. Several
' handlers send exceptions to SetAbortAndClose and end in ScreenCriticalError when the
' configuration is flagged to abort.
Imports System.ComponentModel
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.WinForms.Attributes
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Combos
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Panels
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Layout.Screens
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Interfaces
Imports GALROREN.Common.Structures

Namespace SalesOrderLine_CheckInChange.List
Partial Public Class BusinessLogic

#Region " Member Variables "
	''' <summary>
	''' Screen configuration shared by every handler; it gives access to the fields, the data
	''' binder, the spawn parameters and the screen flags, and is set once in the constructor.
	''' </summary>
	Private ReadOnly _cfg As Configuration
	''' <summary>
	''' Replaced only by RefreshState; it stays Nothing until RefreshState first runs.
	''' </summary>
	Private _currentState As State

	Friend ReadOnly Property CurrentState() As State
		Get
			Return _currentState
		End Get
	End Property
#End Region ' Member Variables

#Region " Constructor "
	Public Sub New(ByVal config As Configuration)

		_cfg = config

	End Sub
#End Region ' Constructor

#Region " Control Event Handlers "
	''' <summary>
	''' Builds the Excel report from the current filter values. The sales order comes from
	''' Fields.SalesOrderID, not from the selector's display text. Failures show a message but do
	''' not abort the screen, unlike the change handlers.
	''' </summary>
	Public Sub ExportReportButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

		With _cfg.Fields

			Try

				Dim helper As New ReportHelper(New GALROREN.Common.Reports.SalesOrderLine_CheckInChanges.Excel.Report(
				 .ConsignmentClientIDFilterComboBox.SelectedValue,
				 .SalesOrderID,
				 .CheckedInDateFromFilterDatePicker.Value,
				 .CheckedInDateToFilterDatePicker.Value,
				 .IsServiceContractDiffFilterCheckBox.IsChecked.Value))

				' OpenAsExcel returns False on failure and leaves the reason in ErrorMessage, so
				' that case is reported without an exception.
				If Not helper.OpenAsExcel(Nothing, Nothing) Then
					MessageBoxHelper.ShowOK(helper.ErrorMessage, False)
				End If

			Catch ce As CacheItemException
				' CacheItemException is caught before the general Exception so that its
				' user-facing message is shown instead of the raw exception text.
				MainForm.LogCustomMethodException(ce)
				MessageBoxHelper.ShowOK(ce.UserErrorMessage, False)
				Return
			Catch ex As Exception
				MainForm.LogCustomMethodException(ex)
				MessageBoxHelper.ShowOK(ex.Message, False)
				Return
			End Try

		End With

	End Sub

	''' <summary>
	''' Keyboard shortcuts for the screen. F11 and Alt+C are swallowed with no action. F4 hints at
	''' the expand or collapse button. Alt+F and Alt+L run Filter and Clear only while those buttons
	''' are Active. In VB the = binds tighter than And, so each test reads as Alt pressed And the
	''' key matching. Other keys fall through untouched.
	''' </summary>
	Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
		Try
			With _cfg

				If e.KeyCode = Keys.F11 Then
					' Ignore the F11 key
					Return

				ElseIf e.Alt And e.KeyCode = Keys.C Then
					Return

				ElseIf e.KeyCode = Keys.F4 Then
					' A zero-width expanded filter column means the panel is collapsed, so the
					' expand button is highlighted; otherwise the collapse button is.
					If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
						_cfg.Fields.FilterPanelExpandButton.Highlight()
					Else
						_cfg.Fields.FilterPanelCollapseButton.Highlight()
					End If
					Return

				ElseIf e.Alt And e.KeyCode = Keys.F Then
					If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Active Then
						.Fields.FilterPanelFilterButton.Select()
						' The click handler is called directly with Nothing arguments, so the
						' shortcut goes through the same date validation and refresh as a mouse
						' click.
						.BusinessLogic.FilterButton_Click(Nothing, Nothing)
					End If
					Return

				ElseIf e.Alt And e.KeyCode = Keys.L Then
					If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Active Then
						.Fields.FilterPanelClearButton.Select()
						.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
					End If
					Return

				End If

			End With

		Catch ce As ScreenDataException
			' Only records the abort; the Finally block acts on IsAbortAndClose, so errors from
			' either catch reach ScreenCriticalError.
			_cfg.SetAbortAndClose(ce, ce.Message, ce.ParameterText, ce.UserErrorMessage, Nothing)

		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

		Finally
			If _cfg.IsAbortAndClose Then
				My.Forms.MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	''' <summary>
	''' Initialises the grid the first time it is needed. It reloads the grid only when the screen
	''' is not yet initialised, the grid is dirty or the cached grid data is no longer valid, and it
	''' marks the grid's dependency permission Active after a reload.
	''' </summary>
	Public Sub RefreshGrids_GridTab(ByVal sender As System.Object, ByVal e As System.EventArgs)
		If Not _cfg.Fields.Grid.IsInitialised Then
			_cfg.Fields.Grid.Initialise()
		End If
		If (Not _cfg.IsInitialised) OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
			_cfg.DataBinder.Refresh_Grid()
			_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Active
		End If
	End Sub

	''' <summary>
	''' Opens a details screen for the clicked row. Both buttons do nothing when the row has no
	''' SalesOrderLineID value. Unknown button names are ignored by the Select Case.
	''' </summary>
	Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)

		With _cfg.Fields
			Select Case buttonName
				Case "GRID_EDITSALESORDERBUTTON"
					If row.Value(Fields.Grid_Columns.SalesOrderLineID) Is Nothing Then Exit Sub
					' Opens the sales order details on its sales order line tab, keyed by the
					' row's SalesOrderID.
					App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.SalesOrder.Details.Configuration), New GALROREN.Main.Screens.SalesOrder.Details.SpawnParameters With {
							.IsSalesOrderLineTab = True,
							.SalesOrderID = row.Value(Fields.Grid_Columns.SalesOrderID)
					}, False)

				Case "GRID_EDITASSETBUTTON"
					If row.Value(Fields.Grid_Columns.SalesOrderLineID) Is Nothing Then Exit Sub
					App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.Asset.Details.Configuration), New GALROREN.Main.Screens.Asset.Details.SpawnParameters With {
							.AssetID = row.Value(Fields.Grid_Columns.AssetID)
					}, False)

			End Select
		End With

	End Sub

	''' <summary>
	''' Checks the filters before a search. The errors list lets further messages be joined with
	''' line breaks into a single message box.
	''' </summary>
	Public Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

		With _cfg.Fields

			Dim errors As New List(Of String)

			'Ensure that DateFrom is Less than Date To
			If .CheckedInDateFromFilterDatePicker.Value > .CheckedInDateToFilterDatePicker.Value Then errors.Add("'Checked In Date From' cannot be after 'Checked In Date To'")

			' Any error stops here, so the cache and the IsFilterButtonClicked flag stay
			' unchanged. Example: From 10/03 and To 01/03 adds the date message and returns. If
			' either date is Nothing, the nullable comparison gives Nothing, which counts as
			' False, so no error is raised.
			If errors.Count > 0 Then
				MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)
				Exit Sub
			End If

			' clear any outstanding item from the cache
			Grid_DATA.CacheItem = Nothing

		End With

		' The flag is set before Refresh so the refresh runs with it already True.
		_cfg.IsFilterButtonClicked = True
		_cfg.Refresh()

	End Sub

	''' <summary>
	''' Resets the screen to no filters. The cache is cleared and SpawnParameters is replaced with a
	''' new instance, so values the screen was opened with are discarded as well.
	''' </summary>
	Public Sub ClearFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

		With _cfg.Fields

			' clear any outstanding item from the cache
			Grid_DATA.CacheItem = Nothing
			_cfg.SpawnParameters = New SpawnParameters

			.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
			' Both the stored ID and the selector's display text are cleared, keeping the two in
			' step.
			.SalesOrderID = Nothing
			.SalesOrderIDFilterSelector.Value = Nothing
			.CheckedInDateFromFilterDatePicker.Value = Nothing
			.CheckedInDateToFilterDatePicker.Value = Nothing
			.IsServiceContractDiffFilterCheckBox.IsChecked = False
		End With

		' Cleared before Refresh so the refresh does not treat the reset as a filter request.
		_cfg.IsFilterButtonClicked = False
		_cfg.Refresh()

	End Sub

	Public Sub CollapseFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

		' After collapsing the filter panel, focus moves to the first control of the content
		' panel.
		App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

		_cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing).Controls(0), True)

	End Sub

	Public Sub ExpandFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

		' After expanding the filter panel, focus moves to the first filter.
		App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

		_cfg.SelectFirstFilter()

	End Sub

	Public Sub SalesOrderIDFilterSelector_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

		With _cfg.Fields
			' The sales order picker is limited to the currently selected consignment client. Any
			' result other than Cancel copies the chosen order's ID into Fields.SalesOrderID and
			' its full name into the selector text.
			Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.SalesOrder.Selector.Configuration), New GALROREN.Main.Screens.SalesOrder.Selector.SpawnParameters With {
				.Main_ConsignmentClientID = _cfg.Fields.ConsignmentClientIDFilterComboBox.SelectedValue,
				.SalesOrderID = Nothing
			})

			If result.Result <> DialogResult.Cancel Then
				.SalesOrderID = CType(result.Fields, GALROREN.Main.Screens.SalesOrder.Selector.Fields).SalesOrderID
				.SalesOrderIDFilterSelector.Value = CType(result.Fields, GALROREN.Main.Screens.SalesOrder.Selector.Fields).SalesOrderFullName
			End If
		End With

	End Sub
#End Region ' Control Event Handlers

#Region " Other Event Handlers "
	''' <summary>
	''' A new client invalidates the chosen sales order, so the order is cleared, and the order
	''' picker button is enabled only while a client is selected. After initialisation, results are
	''' hidden and the filter flag is reset, so rows from the old filters are not shown.
	''' </summary>
	Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Try
			With _cfg.Fields
				' Filters_IsValid decides the Filter button's modal permission on every change, so
				' the button always reflects the latest filter values.
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If
				.SalesOrderID = Nothing
				.SalesOrderIDFilterSelector.Value = Nothing
				If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
					.SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Active
				Else
					.SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
				End If
				Grid_DATA.CacheItem = Nothing
				' Skipped before initialisation, so setting up the controls does not hide the
				' content panel or reset the flag.
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()
			End With
		Catch ce As ScreenDataException
			_cfg.SetAbortAndClose(ce, ce.Message, ce.ParameterText, ce.UserErrorMessage, Nothing)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then
				My.Forms.MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	''' <summary>
	''' Same pattern as the client handler, minus the order reset: re-check the filters, drop the
	''' cache, hide stale results and refresh the state.
	''' </summary>
	Public Sub SalesOrderIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
		Try
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()
			End With
		Catch ce As ScreenDataException
			_cfg.SetAbortAndClose(ce, ce.Message, ce.ParameterText, ce.UserErrorMessage, Nothing)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then
				My.Forms.MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	''' <summary>
	''' Applies the shared filter-change steps when the From date changes.
	''' </summary>
	Public Sub CheckedInDateFromFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
		Try
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()
			End With
		Catch ce As ScreenDataException
			_cfg.SetAbortAndClose(ce, ce.Message, ce.ParameterText, ce.UserErrorMessage, Nothing)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then
				My.Forms.MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	''' <summary>
	''' Applies the shared filter-change steps when the To date changes.
	''' </summary>
	Public Sub CheckedInDateToFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
		Try
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()
			End With
		Catch ce As ScreenDataException
			_cfg.SetAbortAndClose(ce, ce.Message, ce.ParameterText, ce.UserErrorMessage, Nothing)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then
				My.Forms.MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	''' <summary>
	''' Applies the shared filter-change steps when the service contract checkbox is toggled.
	''' </summary>
	Public Sub IsServiceContractDiffFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
		Try
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				End If
				Grid_DATA.CacheItem = Nothing
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
				RefreshState()
			End With
		Catch ce As ScreenDataException
			_cfg.SetAbortAndClose(ce, ce.Message, ce.ParameterText, ce.UserErrorMessage, Nothing)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then
				My.Forms.MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

	''' <summary>
	''' On leaving the From date picker, a value outside the picker's MinValue or MaxValue is
	''' reported with the limit shown as dd/MM/yyyy and then cleared. An empty value skips both
	''' checks through HasValue.
	''' </summary>
	Public Sub CheckedInDateFromFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)

		With _cfg.Fields

			If .CheckedInDateFromFilterDatePicker.Value.HasValue AndAlso .CheckedInDateFromFilterDatePicker.Value < .CheckedInDateFromFilterDatePicker.MinValue Then
				MessageBoxHelper.ShowOK(String.Format("'Checked In Date From' cannot be before {0:dd/MM/yyyy}", .CheckedInDateFromFilterDatePicker.MinValue), False)
				.CheckedInDateFromFilterDatePicker.Value = Nothing
			End If

			' After the first check clears the value, HasValue is False, so the same date never
			' triggers both messages.
			If .CheckedInDateFromFilterDatePicker.Value.HasValue AndAlso .CheckedInDateFromFilterDatePicker.Value > .CheckedInDateFromFilterDatePicker.MaxValue Then
				MessageBoxHelper.ShowOK(String.Format("'Checked In Date From' cannot be after {0:dd/MM/yyyy}", .CheckedInDateFromFilterDatePicker.MaxValue), False)
				.CheckedInDateFromFilterDatePicker.Value = Nothing
			End If
		End With

	End Sub

	''' <summary>
	''' Applies the same range check and clearing to the To date picker, using its own limits.
	''' </summary>
	Public Sub CheckedInDateToFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)

		With _cfg.Fields

			If .CheckedInDateToFilterDatePicker.Value.HasValue AndAlso .CheckedInDateToFilterDatePicker.Value < .CheckedInDateToFilterDatePicker.MinValue Then
				MessageBoxHelper.ShowOK(String.Format("'Checked In Date To' cannot be before {0:dd/MM/yyyy}", .CheckedInDateToFilterDatePicker.MinValue), False)
				.CheckedInDateToFilterDatePicker.Value = Nothing
			End If

			If .CheckedInDateToFilterDatePicker.Value.HasValue AndAlso .CheckedInDateToFilterDatePicker.Value > .CheckedInDateToFilterDatePicker.MaxValue Then
				MessageBoxHelper.ShowOK(String.Format("'Checked In Date To' cannot be after {0:dd/MM/yyyy}", .CheckedInDateToFilterDatePicker.MaxValue), False)
				.CheckedInDateToFilterDatePicker.Value = Nothing
			End If
		End With
	End Sub
#End Region ' Other Event Handlers

#Region " Other Functions "
	''' <summary>
	''' HasNoGridData is True when there is no cache item, or when GeneralHelpers.IsEmpty reports
	''' that its Data is empty.
	''' </summary>
	Protected Function GetState() As State

		With _cfg.Fields
			Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
		End With

	End Function

	''' <summary>
	''' Recomputes _currentState and reapplies permissions. Resetting first means a Disabled state
	''' set earlier does not persist once grid data exists. Export is disabled only when there is no
	''' grid data, and ApplyPermissionType makes each change take effect.
	''' </summary>
	Public Sub RefreshState()
		Try
			With _cfg.Fields
				_currentState = GetState()

				.GridTab.ControlPermissions.ResetState()
				.ExportReportButton.ControlPermissions.ResetState()
				If _currentState.HasNoGridData Then .ExportReportButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
				.ExportReportButton.ControlPermissions.ApplyPermissionType()

				.GridTab.ControlPermissions.ApplyPermissionType()

			End With
		Catch ce As ScreenDataException
			_cfg.SetAbortAndClose(ce, ce.Message, ce.ParameterText, ce.UserErrorMessage, Nothing)
		Catch ex As Exception
			_cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
		Finally
			If _cfg.IsAbortAndClose Then
				My.Forms.MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub
#End Region ' Other Functions

End Class
End Namespace
