' Handles the events of a filterable list screen of asset pre-check-in items. It covers the filter
' panel's text boxes, combo boxes and date pickers, the Filter and Clear buttons, lazy loading of
' the grid when its tab is shown, opening an asset's details from a grid row, Excel export of the
' filtered data and keyboard shortcuts. Everything goes through the Configuration passed to the
' constructor, which supplies the fields, the data binder, Refresh and the abort-and-close
' handling. Two shared caches, Grid_DATA and AssetPreCheckInItem_ExportGrid_DATA, are emptied
' whenever a filter changes or the filter is applied or cleared. RefreshState then rebuilds the
' State from those caches, and that State decides whether the Excel export button is hidden.
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Reports.AssetPreCheckIn_FullList.Excel
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Screens.Asset.Details


Namespace AssetPreCheckInItem_Full.List

	Public Class BusinessLogic

		''' <summary>
		''' Set once in the constructor. Every handler reaches the screen's controls, binder and
		''' error handling through this object.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Replaced only by RefreshState, which stores the result of GetState here. CurrentState
		''' exposes it read-only.
		''' </summary>
		Private _currentState As State

		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property

		''' <summary>
		''' Stores the screen configuration. No other setup happens here, so handlers depend on _cfg
		''' already holding its fields.
		''' </summary>
		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

#Region "Tab Events"

		''' <summary>
		''' A tab change does no work of its own and hands straight over to the configuration's
		''' Refresh.
		''' </summary>
		Friend Sub TabChanged(ByVal sender As Object, ByVal e As EventArgs)
			_cfg.Refresh()
		End Sub

		''' <summary>
		''' Builds a Report from the current value of each filter control, passed by position.
		''' Reordering these arguments would silently send a value into the wrong report filter. A
		''' False result from OpenAsExcel is reported with the helper's ErrorMessage and is not
		''' thrown.
		''' </summary>
		Public Sub ExportToExcelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

			With _cfg.Fields

				Try

					Dim reportHelper As New ReportHelper(
						New Report(
							.AssetSerialNoFilterTextBox.Value,
							.FilterAssetPreCheckInStatusIDFilterComboBox.SelectedValue,
							.AddedFromDateFilterDatePicker.Value,
							.AddedToDateFilterDatePicker.Value,
							.AddedByUIDFilterComboBox.SelectedValue,
							.ConsignmentClientIDFilterComboBox.SelectedValue,
							.TrackingCodeFilterTextBox.Value,
							.ReturnReasonIDFilterComboBox.SelectedValue,
							.CheckedInFromDateFilterDatePicker.Value,
							.CheckedInToDateFilterDatePicker.Value,
							.CheckedInByUIDFilterComboBox.SelectedValue,
							.AssetTypeIDFilterComboBox.SelectedValue,
							.AssetModelIDFilterComboBox.SelectedValue))

					If reportHelper.OpenAsExcel() = False Then
						MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
					End If

				Catch ex As CacheItemException
					' Cache failures are logged like any other exception, but the user sees the
					' exception's UserErrorMessage rather than its raw Message.
					MainForm.LogCustomMethodException(ex)
					MessageBoxHelper.ShowOK(ex.UserErrorMessage)
				Catch ex As Exception
					' Other exceptions are logged; the user sees their message.
					MainForm.LogCustomMethodException(ex)
					MessageBoxHelper.ShowOK(ex.Message)
				End Try

			End With

		End Sub

		''' <summary>
		''' Shortcut dispatcher. F11 and Alt+C return early. F4 highlights the expand or collapse
		''' button. Alt+F and Alt+L act as the Filter and Clear buttons. Any failure is routed into
		''' the configuration's abort-and-close path instead of escaping the key event.
		''' </summary>
		Public Sub KeyDown(ByVal e As KeyEventArgs)

			Try

				With _cfg

					' F11 is left untouched here, and Alt+C just below; both exit before any
					' shortcut branch can act.
					If e.KeyCode = Keys.F11 Then
						Exit Sub
					End If

					If e.Alt = True Then

						If e.KeyCode = Keys.C Then
							Exit Sub
						End If

					End If

					If e.KeyCode = Keys.F4 Then

						' Comparing Width to Nothing with = tests it against its type's default
						' value. A collapsed expanded-filter column therefore highlights the
						' expand button, and any other width highlights the collapse button.
						If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = Nothing Then
							.Fields.FilterPanelExpandButton.Highlight()
						Else
							.Fields.FilterPanelCollapseButton.Highlight()
						End If

						Exit Sub
					End If

					If e.Alt = True Then

						If e.KeyCode = Keys.F Then

							' The shortcut fires only when the button itself is Editable, so it
							' cannot do more than the user's permissions allow. Focus moves to the
							' button first, then the click handler runs with Nothing arguments,
							' which it does not read.
							If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then

								.Fields.FilterPanelFilterButton.Select()
								.BusinessLogic.FilterButton_Click(Nothing, Nothing)

							End If

							Exit Sub

						ElseIf e.KeyCode = Keys.L Then

							' Same permission gate as Alt+F, applied to the Clear button.
							' ClearFilterButton_Click also ignores its sender and event arguments.
							If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable Then

								.Fields.FilterPanelClearButton.Select()
								.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)

							End If

							Exit Sub

						End If

					End If

				End With

			Catch ex As ScreenDataException
				' ScreenDataException carries extra text (ParameterText and UserErrorMessage) that
				' is handed on. Any other exception is passed on alone.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				' Runs on every exit path. It escalates to a critical screen error only when an
				' abort was flagged.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

#End Region


#Region "Refresh Grid Based On Tab Select Event"

		''' <summary>
		''' Runs when the grid tab is selected. The grid is initialised once, before any data
		''' binding. Data is reloaded only when the screen is not yet initialised, the grid is dirty
		''' or Grid_DATA is no longer valid. Otherwise the grid keeps its current rows.
		''' </summary>
		Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)

			With _cfg

				If .Fields.Grid.IsInitialised = False Then
					.Fields.Grid.Initialise()
				End If

				If .IsInitialised = False OrElse .Fields.Grid.IsDirty OrElse Grid_DATA.IsValid = False Then
					' The grid's dependency permission becomes Editable only after a reload, so it
					' stays unchanged when the cached data is reused.
					.DataBinder.Refresh_Grid()
					.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Editable
				End If

			End With

		End Sub

#End Region

#Region "GridRowDoubleClick Events"

		''' <summary>
		''' Only the edit-asset button is handled. Any other button name falls through the Select
		''' with no effect. A row whose AssetID cell is Nothing opens nothing.
		''' </summary>
		Public Sub Grid_ButtonClick(ByVal sender As System.Object, ByVal buttonName As String, ByVal row As GridRow)

			With _cfg.Fields

				Select Case buttonName

				Case .Grid_Columns.EditAssetButton.Name
					' The guard tests the same AssetID column that the details screen is given.
					If row(.Grid_Columns.AssetID) Is Nothing = False Then
						' Opens the asset details screen through the main form, passing the row's
						' AssetID in a new SpawnParameters.
						App.MainForm.OpenScreen(GetType(Asset.Details.Configuration), New Asset.Details.SpawnParameters() With {.AssetID = row(_cfg.Fields.Grid_Columns.AssetID)})
					End If

				End Select
			End With
		End Sub


		''' <summary>
		''' A double-click acts as the edit-asset button only when two conditions both hold. First,
		''' the button is Editable, or it is Viewable while being neither a data action nor modal.
		''' Second, the row's HasSalesOrderLineID cell is true. For example, a Viewable button with
		''' IsDataAction True does nothing, even on a row with a sales order line.
		''' </summary>
		Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

			With _cfg.Fields


				If ((.Grid_Columns.EditAssetButton.ControlPermissions.CurrentPermissionType = PermissionType.Editable) OrElse
					(.Grid_Columns.EditAssetButton.ControlPermissions.CurrentPermissionType = PermissionType.Viewable AndAlso
					 .Grid_Columns.EditAssetButton.IsDataAction = False AndAlso
					 .Grid_Columns.EditAssetButton.ControlPermissions.IsModal = False)) AndAlso
					(row(.Grid_Columns.HasSalesOrderLineID)) Then

					' The button's own Name is passed so that the Select Case in Grid_ButtonClick
					' matches its edit-asset branch.
					Grid_ButtonClick(sender, .Grid_Columns.EditAssetButton.Name, row)


				End If

			End With

		End Sub

#End Region

#Region "Filter Button Events"

		''' <summary>
		''' Validates both date ranges before applying the filter. All problems are collected and
		''' shown in one message box, one per line. For example, a From date after its To date adds
		''' that range's message and stops the click. Equal From and To dates pass.
		''' </summary>
		Public Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

			With _cfg.Fields

				Dim invalidErrors As New List(Of String)


				If (.AddedFromDateFilterDatePicker.Value <= .AddedToDateFilterDatePicker.Value) = False Then
					invalidErrors.Add("'Pre Check In Date From' cannot be after 'Pre Check In Date To'")
				End If

				If (.CheckedInFromDateFilterDatePicker.Value <= .CheckedInToDateFilterDatePicker.Value) = False Then
					invalidErrors.Add("'Check In Date From' cannot be after 'Check In Date To'")
				End If


				If invalidErrors.Count > 0 Then
					MessageBoxHelper.ShowOK(String.Join(vbNewLine, invalidErrors))
					Exit Sub
				End If

				' Both caches are emptied so the next load queries with the current filter values
				' rather than reusing old rows.
				Grid_DATA.CacheItem = Nothing

				AssetPreCheckInItem_ExportGrid_DATA.CacheItem = Nothing


				' The flag is set before Refresh runs, so Refresh sees that the filter was
				' applied.
				_cfg.IsFilterButtonClicked = True
				_cfg.Refresh()

			End With

		End Sub

		''' <summary>
		''' Empties both caches, replaces the spawn parameters with a new default instance and sets
		''' every filter control to Nothing. It then clears the applied-filter flag before
		''' refreshing the screen.
		''' </summary>
		Public Sub ClearFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

			With _cfg.Fields

				Grid_DATA.CacheItem = Nothing

				AssetPreCheckInItem_ExportGrid_DATA.CacheItem = Nothing

				_cfg.SpawnParameters = New SpawnParameters()

				.AssetSerialNoFilterTextBox.Value = Nothing
				.FilterAssetPreCheckInStatusIDFilterComboBox.SelectedValue = Nothing
				.AddedFromDateFilterDatePicker.Value = Nothing
				.AddedToDateFilterDatePicker.Value = Nothing
				.AddedByUIDFilterComboBox.SelectedValue = Nothing
				.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
				.TrackingCodeFilterTextBox.Value = Nothing
				.ReturnReasonIDFilterComboBox.SelectedValue = Nothing
				.CheckedInFromDateFilterDatePicker.Value = Nothing
				.CheckedInToDateFilterDatePicker.Value = Nothing
				.CheckedInByUIDFilterComboBox.SelectedValue = Nothing
				.AssetTypeIDFilterComboBox.SelectedValue = Nothing
				.AssetModelIDFilterComboBox.SelectedValue = Nothing

				_cfg.IsFilterButtonClicked = False

				_cfg.Refresh()

			End With

		End Sub

		''' <summary>
		''' Collapses the filter panel, then moves focus into the content panel, starting from that
		''' panel's first child. The content panel must be a TableLayoutPanel with at least one
		''' control, or the cast and the index fail.
		''' </summary>
		Public Sub CollapseFilterButton_Click(sender As System.Object, e As System.EventArgs)

			App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

			_cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)

		End Sub

		''' <summary>
		''' Expands the filter panel and puts focus on the first filter control.
		''' </summary>
		Public Sub ExpandFilterButton_Click(sender As System.Object, e As System.EventArgs)

			App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

			_cfg.SelectFirstFilter()
		End Sub

		''' <summary>
		''' Body shared by each filter-change handler. The Filter button is shown only while the
		''' binder's Filters_IsValid passes. Both caches are emptied. Once the screen is
		''' initialised, the applied flag is cleared and the content panel hidden, so old results
		''' are never shown next to edited filters. RefreshState then recomputes the export button
		''' from the now-empty caches.
		''' </summary>
		Public Sub AssetSerialNoFilterTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

			Try
				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
					End If

					Grid_DATA.CacheItem = Nothing

					AssetPreCheckInItem_ExportGrid_DATA.CacheItem = Nothing


					' The IsInitialised guard stops values set during screen setup from hiding the
					' content panel.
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
		''' Same steps as the serial-number handler, run when the status selection changes.
		''' </summary>
		Public Sub FilterAssetPreCheckInStatusIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

			Try
				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
					End If

					Grid_DATA.CacheItem = Nothing

					AssetPreCheckInItem_ExportGrid_DATA.CacheItem = Nothing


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
		''' Same steps as the serial-number handler, for the pre-check-in From date. Range checking
		''' against the picker's limits happens separately in its Leave handler.
		''' </summary>
		Public Sub AddedFromDateFilterDatePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

			Try
				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
					End If

					Grid_DATA.CacheItem = Nothing

					AssetPreCheckInItem_ExportGrid_DATA.CacheItem = Nothing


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
		''' Same steps as the serial-number handler, for the pre-check-in To date.
		''' </summary>
		Public Sub AddedToDateFilterDatePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

			Try
				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
					End If

					Grid_DATA.CacheItem = Nothing

					AssetPreCheckInItem_ExportGrid_DATA.CacheItem = Nothing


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
		''' Same steps as the serial-number handler, for the added-by user selection.
		''' </summary>
		Public Sub AddedByUIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

			Try
				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
					End If

					Grid_DATA.CacheItem = Nothing

					AssetPreCheckInItem_ExportGrid_DATA.CacheItem = Nothing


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
		''' Same steps as the serial-number handler, for the consignment client selection.
		''' </summary>
		Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

			Try
				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
					End If

					Grid_DATA.CacheItem = Nothing

					AssetPreCheckInItem_ExportGrid_DATA.CacheItem = Nothing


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
		''' Same steps as the serial-number handler, run on each text change of the tracking code.
		''' </summary>
		Public Sub TrackingCodeFilterTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

			Try
				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
					End If

					Grid_DATA.CacheItem = Nothing

					AssetPreCheckInItem_ExportGrid_DATA.CacheItem = Nothing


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
		''' Same steps as the serial-number handler, for the return reason selection.
		''' </summary>
		Public Sub ReturnReasonIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

			Try
				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
					End If

					Grid_DATA.CacheItem = Nothing

					AssetPreCheckInItem_ExportGrid_DATA.CacheItem = Nothing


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
		''' Same steps as the serial-number handler, for the check-in From date.
		''' </summary>
		Public Sub CheckedInFromDateFilterDatePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

			Try
				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
					End If

					Grid_DATA.CacheItem = Nothing

					AssetPreCheckInItem_ExportGrid_DATA.CacheItem = Nothing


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
		''' Same steps as the serial-number handler, for the check-in To date.
		''' </summary>
		Public Sub CheckedInToDateFilterDatePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

			Try
				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
					End If

					Grid_DATA.CacheItem = Nothing

					AssetPreCheckInItem_ExportGrid_DATA.CacheItem = Nothing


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
		''' Same steps as the serial-number handler, for the checked-in-by user selection.
		''' </summary>
		Public Sub CheckedInByUIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

			Try
				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
					End If

					Grid_DATA.CacheItem = Nothing

					AssetPreCheckInItem_ExportGrid_DATA.CacheItem = Nothing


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
		''' Same steps as the serial-number handler, for the asset type selection.
		''' </summary>
		Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

			Try
				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
					End If

					Grid_DATA.CacheItem = Nothing

					AssetPreCheckInItem_ExportGrid_DATA.CacheItem = Nothing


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
		''' Same steps as the serial-number handler, for the asset model selection.
		''' </summary>
		Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

			Try
				With _cfg.Fields

					If _cfg.DataBinder.Filters_IsValid() Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Editable
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
					End If

					Grid_DATA.CacheItem = Nothing

					AssetPreCheckInItem_ExportGrid_DATA.CacheItem = Nothing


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

#End Region

#Region "DateTimePicker Expanded Leave Events"


#Region "Add Expected Date Time Pickers"

		''' <summary>
		''' On leaving the picker, a value outside its MinValue..MaxValue is reported with the
		''' broken bound formatted as dd/MM/yyyy, and the value is cleared. An empty value is never
		''' checked.
		''' </summary>
		Public Sub AddedFromDateFilterDatePicker_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)


			With _cfg.Fields

				If .AddedFromDateFilterDatePicker.Value IsNot Nothing AndAlso .AddedFromDateFilterDatePicker.Value < .AddedFromDateFilterDatePicker.MinValue Then
					MessageBoxHelper.ShowOK(String.Format("'Pre Check In Date From' cannot be before {0:dd/MM/yyyy}", .AddedFromDateFilterDatePicker.MinValue))
					.AddedFromDateFilterDatePicker.Value = Nothing
				End If

				' Value is read again here, so a value already cleared by the lower-bound check
				' skips this upper-bound test. For example, a date one day below MinValue gives
				' exactly one message.
				If .AddedFromDateFilterDatePicker.Value IsNot Nothing AndAlso .AddedFromDateFilterDatePicker.Value > .AddedFromDateFilterDatePicker.MaxValue Then
					MessageBoxHelper.ShowOK(String.Format("'Pre Check In Date From' cannot be after {0:dd/MM/yyyy}", .AddedFromDateFilterDatePicker.MaxValue))
					.AddedFromDateFilterDatePicker.Value = Nothing
				End If

			End With

		End Sub

		''' <summary>
		''' Same bound checks for the pre-check-in To picker, using that picker's own limits.
		''' </summary>
		Public Sub AddedToDateFilterDatePicker_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)


			With _cfg.Fields

				If .AddedToDateFilterDatePicker.Value IsNot Nothing AndAlso .AddedToDateFilterDatePicker.Value < .AddedToDateFilterDatePicker.MinValue Then
					MessageBoxHelper.ShowOK(String.Format("'Pre Check In Date To' cannot be before {0:dd/MM/yyyy}", .AddedToDateFilterDatePicker.MinValue))
					.AddedToDateFilterDatePicker.Value = Nothing
				End If

				If .AddedToDateFilterDatePicker.Value IsNot Nothing AndAlso .AddedToDateFilterDatePicker.Value > .AddedToDateFilterDatePicker.MaxValue Then
					MessageBoxHelper.ShowOK(String.Format("'Pre Check In Date To' cannot be after {0:dd/MM/yyyy}", .AddedToDateFilterDatePicker.MaxValue))
					.AddedToDateFilterDatePicker.Value = Nothing
				End If

			End With

		End Sub

#End Region

#Region "Check In Expected Date Time Pickers"

		''' <summary>
		''' Same bound checks for the check-in From picker. These limits do not depend on the To
		''' picker. The From/To order is checked only when Filter is clicked.
		''' </summary>
		Public Sub CheckedInFromDateFilterDatePicker_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)


			With _cfg.Fields

				If .CheckedInFromDateFilterDatePicker.Value IsNot Nothing AndAlso .CheckedInFromDateFilterDatePicker.Value < .CheckedInFromDateFilterDatePicker.MinValue Then
					MessageBoxHelper.ShowOK(String.Format("'Check In Date From' cannot be before {0:dd/MM/yyyy}", .CheckedInFromDateFilterDatePicker.MinValue))
					.CheckedInFromDateFilterDatePicker.Value = Nothing
				End If

				If .CheckedInFromDateFilterDatePicker.Value IsNot Nothing AndAlso .CheckedInFromDateFilterDatePicker.Value > .CheckedInFromDateFilterDatePicker.MaxValue Then
					MessageBoxHelper.ShowOK(String.Format("'Check In Date From' cannot be after {0:dd/MM/yyyy}", .CheckedInFromDateFilterDatePicker.MaxValue))
					.CheckedInFromDateFilterDatePicker.Value = Nothing
				End If

			End With

		End Sub

		''' <summary>
		''' Same bound checks for the check-in To picker.
		''' </summary>
		Public Sub CheckedInToDateFilterDatePicker_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)


			With _cfg.Fields

				If .CheckedInToDateFilterDatePicker.Value IsNot Nothing AndAlso .CheckedInToDateFilterDatePicker.Value < .CheckedInToDateFilterDatePicker.MinValue Then
					MessageBoxHelper.ShowOK(String.Format("'Check In Date To' cannot be before {0:dd/MM/yyyy}", .CheckedInToDateFilterDatePicker.MinValue))
					.CheckedInToDateFilterDatePicker.Value = Nothing
				End If

				If .CheckedInToDateFilterDatePicker.Value IsNot Nothing AndAlso .CheckedInToDateFilterDatePicker.Value > .CheckedInToDateFilterDatePicker.MaxValue Then
					MessageBoxHelper.ShowOK(String.Format("'Check In Date To' cannot be after {0:dd/MM/yyyy}", .CheckedInToDateFilterDatePicker.MaxValue))
					.CheckedInToDateFilterDatePicker.Value = Nothing
				End If

			End With

		End Sub

#End Region

#End Region

#Region "State logic"

		''' <summary>
		''' Builds the State from one Boolean, True only when both caches are Nothing. For example,
		''' a loaded grid cache with an empty export cache gives False.
		''' </summary>
		Protected Function GetState() As State
			With _cfg.Fields

				Return New State(Grid_DATA.CacheItem Is Nothing AndAlso
				(AssetPreCheckInItem_ExportGrid_DATA.CacheItem Is Nothing))

			End With
		End Function

		''' <summary>
		''' Stores a fresh State, then resets and reapplies permissions on the grid tab and the
		''' export button. The export button is hidden for this state when HasInvalidGrid is set.
		''' Each control is reset, optionally given a state permission, then applied, in that order.
		''' </summary>
		Public Sub RefreshState()

			Try
				With _cfg.Fields

					_currentState = GetState()

					.GridTab.ControlPermissions.ResetState()

					.ExportToExcelButton.ControlPermissions.ResetState()


					If _currentState.HasInvalidGrid Then
						.ExportToExcelButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
					End If

					.ExportToExcelButton.ControlPermissions.ApplyPermissionType()


					' The grid tab gets no state-specific permission, so it is only reset and
					' reapplied.
					.GridTab.ControlPermissions.ApplyPermissionType()

				End With

			Catch ex As ScreenDataException
				' Errors while applying permissions use the same abort-and-close handling as the
				' other handlers.
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

#End Region


	End Class

End Namespace
