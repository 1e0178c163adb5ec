Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Drawing.Printing
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Tabs
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Security
Imports System.Windows.Forms

Namespace ClientPrice.List
	Public Class BusinessLogic
		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property
		Private _currentState As State
		Private ReadOnly _cfg As Configuration

		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

		''' <summary>
		''' Custom Method: ADDCLIENTPRICEBUTTON_Click
		''' </summary>
		Public Sub ADDCLIENTPRICEBUTTON_Click(sender As Object, e As System.EventArgs)
			' All six combo filters are passed as defaults for the new price. The date and
			' checkbox filters are not.
			With _cfg.Fields
				'Custom Code
				Dim local = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters() With {.AssetModelID = _cfg.Fields.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeID = _cfg.Fields.AssetTypeIDFilterComboBox.SelectedValue, .ClientID = _cfg.Fields.ClientIDFilterComboBox.SelectedValue, .HazardGroupID = _cfg.Fields.HazardGroupIDFilterComboBox.SelectedValue, .InvoiceLineTypeID = _cfg.Fields.InvoiceLineTypeIDFilterComboBox.SelectedValue, .SmartMeterGroupID = _cfg.Fields.SmartMeterGroupIDFilterComboBox.SelectedValue})
				' The screen reloads only when there are no unsaved grid edits, so a reload never
				' discards them. It also needs the dialog to have changed something or to have hit
				' row-version validation, which means the stored data may differ from what is
				' shown.
				If Not _cfg.DataBinder.IsDirty AndAlso (local.Result <> System.Windows.Forms.DialogResult.Cancel OrElse local.HasRowVersionValidation) Then
					_cfg.Refresh
				End If
				' After a cancelled dialog, focus returns to the first filter.
				If local.Result = System.Windows.Forms.DialogResult.Cancel Then
					_cfg.SelectFirstFilter
				End If
			End With
		End Sub

		''' <summary>
		''' Custom Method: ADDCLIENTPRICEITEMBUTTON_Click
		''' </summary>
		Public Sub ADDCLIENTPRICEITEMBUTTON_Click(sender As Object, e As System.EventArgs)
			With _cfg.Fields
				Try
				'Custom Code
					_cfg.CustomMethodResult = _cfg.CustomMethods.ADDCLIENTPRICEITEMBUTTON_PreNav(sender, e)

					' The pre-navigation hook can veto opening the item editor, showing its
					' message if it has one. An exception in the hook is logged and also stops the
					' dialog opening.
					If Not _cfg.CustomMethodResult.Success Then
						If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
						Exit Sub
					End If
				Catch ex As Exception
					MainForm.LogCustomMethodException(ex)
					Exit Sub
				End Try

				' Only the client, invoice line type and asset type filters are passed to the item
				' editor.
				Dim local = App.MainForm.OpenDialog(GetType(ClientPriceItem.Editor.Configuration), New ClientPriceItem.Editor.SpawnParameters() With {.AssetTypeID = _cfg.Fields.AssetTypeIDFilterComboBox.SelectedValue, .ClientID = _cfg.Fields.ClientIDFilterComboBox.SelectedValue, .InvoiceLineTypeID = _cfg.Fields.InvoiceLineTypeIDFilterComboBox.SelectedValue})
				If Not _cfg.DataBinder.IsDirty AndAlso (local.Result <> System.Windows.Forms.DialogResult.Cancel OrElse local.HasRowVersionValidation) Then
					_cfg.Refresh
				End If
				If local.Result = System.Windows.Forms.DialogResult.Cancel Then
					_cfg.SelectFirstFilter
				End If
			End With
		End Sub

		''' <summary>
		''' Export report to Excel
		''' </summary>
		Public Sub ExportToExcelButton_Click(sender As Object, e As System.EventArgs)
            With _cfg.Fields
                Try

                    ' The report takes the current values of the filter controls, which may differ
                    ' from the filters behind the displayed rows. The argument order must match
                    ' the report constructor, and IsChecked.Value needs both checkboxes to hold a
                    ' value.
                    Dim reportHelper = New RalnoRo.Reporting.Helpers.ReportHelper(
                        New Common.Reports.ClientPrice.Custom.Report( 'Params
							.FromDateFilterDatePicker.Value,
       						.ClientIDFilterComboBox.SelectedValue,
       						.InvoiceLineTypeIDFilterComboBox.SelectedValue,
       						.AssetTypeIDFilterComboBox.SelectedValue,
       						.SmartMeterGroupIDFilterComboBox.SelectedValue,
       						.HazardGroupIDFilterComboBox.SelectedValue,
       						.AssetModelIDFilterComboBox.SelectedValue,
       						.HasClientPriceItemFilterCheckBox.IsChecked.Value,
       						.HasNoClientPriceItemFilterCheckBox.IsChecked.Value))

                    ' When the workbook cannot be opened, the helper's ErrorMessage is shown and
                    ' nothing else happens.
                    If Not reportHelper.OpenAsExcel() Then
                        MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
                        Exit Sub
                    End If
                Catch ex As CacheItemException
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                    Exit Sub
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(ex.Message)
                    Exit Sub
                End Try
            End With
		End Sub

		''' <summary>
		'''  <para>This is called when the screen's control receives a key press event.</para>
		''' </summary>
		''' <param name="e">The <see cref="System.Windows.Forms.KeyEventArgs"/> instance containing the event data.</param>
		Public Sub KeyDown(e As KeyEventArgs)
			Try
				With _cfg

					' F12 and F11 only move focus to the save or cancel button and do not press
					' it, so no permission check is needed. Alt-S and Alt-C check permission and
					' then call the handler.
					If e.KeyCode = Keys.F12 Then

						' F12 Save
						' we don't disable the key based on permissions because we do not want them being unable to see record data

						If .Fields.Tabs.SelectedTab = "Grid" Then
							.Fields.GridSaveButton.Select()
						End If
						' End of F12

					ElseIf (e.Alt) And (e.KeyCode = Keys.S) Then

						' Alt-S Save
						If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							'just fire the associates event
							If .Fields.Tabs.SelectedTab = "Grid" Then
								.Fields.GridSaveButton.Select()
								.BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
							End If
						End If
						' End of Alt-S

					ElseIf e.KeyCode = Keys.F11 Then

						' F11 Cancel
						If .Fields.Tabs.SelectedTab = "Grid" Then
							.Fields.GridCancelButton.Select()
						End If
						' End of F11

					ElseIf (e.Alt) And (e.KeyCode = Keys.C) Then

						' Alt-C Cancel
						If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							If .Fields.Tabs.SelectedTab = "Grid" Then
								'just fire the associates event
								.Fields.GridCancelButton.Select()
								.BusinessLogic.CancelButton_Click(Nothing, Nothing)
							End If
						End If
						' End of Alt-C
					ElseIf e.KeyCode = Keys.F4 Then

						' F4 Expand/Collapse Filter Panel 
						If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
							.Fields.FilterPanelExpandButton.Highlight()
						Else
							.Fields.FilterPanelCollapseButton.Highlight()
						End If


					ElseIf (e.Alt) And (e.KeyCode = Keys.F) Then

						' Alt-F Filter
						If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							.Fields.FilterPanelFilterButton.Select()
							.BusinessLogic.FilterButton_Click(Nothing, Nothing)
						End If
						' End of Alt-F


					ElseIf (e.Alt) And (e.KeyCode = Keys.L) Then

						' Alt-L Clear
						If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							.Fields.FilterPanelClearButton.Select()
							.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
						End If
					End If
					' End of Alt-L

				End With

			Catch ex As ScreenDataException
			_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				' Both catch blocks mark the screen to abort. The critical-error handler runs only
				' once that flag is set.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

        ''' <summary>
        '''  <para>Grid Refresh Logic</para>
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Public Sub RefreshGrids_GridTab(sender As Object, e As System.EventArgs)
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
            ' The reload is skipped only when the screen is initialised, the grid has no edits and
            ' the cached grid data is still valid. The grid is initialised first so these checks
            ' and the reload act on a ready control.
            If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid Then Exit Sub
            _cfg.DataBinder.Refresh_Grid()

            ' Once data is bound, the grid's dependency permission is set to enabled.
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
        End Sub

		Public Sub Grid_GridChanged(sender As Object, row As GridRow)
			If row IsNot Nothing Then
				' The row's verdict is stored in the COLUMN_ISVALID column so Grid_IsValid can
				' scan every row for that flag without re-running the rule on each one.
				row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
			End If

            ' Permissions are recalculated after every grid change, so the save and cancel buttons
            ' follow each edit.
            Grid_RefreshControlPermissions(UserInteractionType.Editing, _cfg.Fields.Grid.Name)
        End Sub

        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, ByVal row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case Fields.Grid_Columns.AddClientPriceButton.Name
                        'custom code
                        If row.Value(Fields.Grid_Columns.ClientPriceID) IsNot Nothing Then
							Dim screen = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters() With {.ClientPriceID = row.Value(Fields.Grid_Columns.ClientPriceID)})
							If screen.Result <> System.Windows.Forms.DialogResult.Cancel OrElse screen.HasRowVersionValidation Then _cfg.Refresh
						End If
                    Case Fields.Grid_Columns.EditClientPriceButton.Name
                        'custom code	
                        If row.Value(Fields.Grid_Columns.ClientPriceID) IsNot Nothing Then
							' Details opens as a separate screen rather than a dialog, so nothing
							' here waits for it or reloads afterwards.
							App.MainForm.OpenScreen(GetType(Details.Configuration), New Details.SpawnParameters() With {.AssetModelID = row.Value(Fields.Grid_Columns.AssetModelID), .AssetTypeID = row.Value(Fields.Grid_Columns.AssetTypeID), .ClientID = row.Value(Fields.Grid_Columns.ClientID), .ClientPriceID = row.Value(Fields.Grid_Columns.ClientPriceID), .HazardGroupID = row.Value(Fields.Grid_Columns.HazardGroupID), .InvoiceLineTypeID = row.Value(Fields.Grid_Columns.InvoiceLineTypeID), .SmartMeterGroupID = row.Value(Fields.Grid_Columns.SmartMeterGroupID)})
						End If
				End Select
			End With
		End Sub

		Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)
			With _cfg.Fields
				'Check we're on the correct button column
				If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then
					If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
						MessageBoxHelper.ShowOK(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT))

					Else
						MessageBoxHelper.ShowOK("The error message could not be retrieved")

					End If
				End If
			End With
		End Sub

		Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
			With _cfg.Fields
				' A double-click opens details only for rows with HasClientPrice. The edit button
				' must be enabled, or readable while being neither a data action nor modal.
				If ((Fields.Grid_Columns.EditClientPriceButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse (Fields.Grid_Columns.EditClientPriceButton.ControlPermissions.CurrentPermissionType = PermissionType.Readable AndAlso Not Fields.Grid_Columns.EditClientPriceButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditClientPriceButton.ControlPermissions.IsModal)) AndAlso CBool(row.Value(Fields.Grid_Columns.HasClientPrice))) Then

					Grid_ButtonClick(sender, Fields.Grid_Columns.EditClientPriceButton.Name, row)
				End If

			End With
		End Sub

        Public Sub FilterButton_Click(sender As Object, e As System.EventArgs)
            With _cfg.Fields
                ' Dropping the cache before Refresh means the grid is not rebuilt from the
                ' previous result.
                Grid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True

                'Refresh
                _cfg.Refresh()

			End With
		End Sub

		Public Sub ClearFilterButton_Click(sender As Object, e As System.EventArgs)
			With _cfg.Fields
				Grid_DATA.CacheItem = Nothing

				'Clear Data in spawn parameters
				_cfg.SpawnParameters = New SpawnParameters

				'Clear GUI components
				.FromDateFilterDatePicker.Value = APSV.SysDate
                    .ClientIDFilterComboBox.SelectedValue = Nothing
                    .InvoiceLineTypeIDFilterComboBox.SelectedValue = Nothing
                    .AssetTypeIDFilterComboBox.SelectedValue = Nothing
                    .SmartMeterGroupIDFilterComboBox.SelectedValue = Nothing
                    .HazardGroupIDFilterComboBox.SelectedValue = Nothing
                    .AssetModelIDFilterComboBox.SelectedValue = Nothing
                    .HasClientPriceItemFilterCheckBox.IsChecked = True
                    .HasNoClientPriceItemFilterCheckBox.IsChecked = False

                ' With this reset, the cleared screen is not treated as having run a filter.
                _cfg.IsFilterButtonClicked = False

				'Refresh
				_cfg.Refresh()
			End With
		End Sub

		Public Sub CollapseFilterButton_Click(sender As Object, e As System.EventArgs)
			App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
			' After collapsing, focus moves to the first control in the content panel, so that
			' panel must hold at least one control.
			_cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
		End Sub

		Public Sub ExpandFilterButton_Click(sender As Object, e As System.EventArgs)
			App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
			_cfg.SelectFirstFilter()
		End Sub

		Public Sub FromDateFilterDatePicker_ValueChanged(sender As Object, e As System.EventArgs)
			Try
				With _cfg.Fields

					'Enable or Disable the filter button according to the validity of the field values
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
					End If

					' Any filter change drops the cached rows. After start-up it also hides the
					' content and resets IsFilterButtonClicked, so nothing is shown until Filter
					' is pressed again. During initialisation the values are being loaded, so the
					' content is left alone.
					Grid_DATA.CacheItem = Nothing
						'Clear List Data when non-dotted field changes have been made, so the displayed records aren't based on the previous filters
                        If _cfg.IsInitialised Then

                            _cfg.IsFilterButtonClicked = False

                            'Clear List Data when non-dotted field changes have been made, so the displayed records aren't based on the previous filters
                            _cfg.SetContentPanelVisibility(False)
                        End If

					' This must run after the cache is cleared, because GetState reads CacheItem.
					' With no cache, add-item and export become disabled.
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
		Public Sub ClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
			Try
				With _cfg.Fields

					'Enable or Disable the filter button according to the validity of the field values
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
					End If

					Grid_DATA.CacheItem = Nothing
						'Clear List Data when non-dotted field changes have been made, so the displayed records aren't based on the previous filters
                        If _cfg.IsInitialised Then

                            _cfg.IsFilterButtonClicked = False

                            'Clear List Data when non-dotted field changes have been made, so the displayed records aren't based on the previous filters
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
		Public Sub InvoiceLineTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
			Try
				With _cfg.Fields

					'Enable or Disable the filter button according to the validity of the field values
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
					End If

					Grid_DATA.CacheItem = Nothing
						'Clear List Data when non-dotted field changes have been made, so the displayed records aren't based on the previous filters
                        If _cfg.IsInitialised Then

                            _cfg.IsFilterButtonClicked = False

                            'Clear List Data when non-dotted field changes have been made, so the displayed records aren't based on the previous filters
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
		Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
			Try
				With _cfg.Fields

					'Enable or Disable the filter button according to the validity of the field values
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
					End If

					Grid_DATA.CacheItem = Nothing
						'Clear List Data when non-dotted field changes have been made, so the displayed records aren't based on the previous filters
                        If _cfg.IsInitialised Then

                            _cfg.IsFilterButtonClicked = False

                            'Clear List Data when non-dotted field changes have been made, so the displayed records aren't based on the previous filters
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
		Public Sub SmartMeterGroupIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
			Try
				With _cfg.Fields

					'Enable or Disable the filter button according to the validity of the field values
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
					End If

					' Smart meter group, hazard group and model are mutually exclusive: picking
					' one clears the other two. Clearing them raises their own handlers, which
					' then see Nothing and clear nothing back, so there is no loop.
					If .SmartMeterGroupIDFilterComboBox.SelectedValue.HasValue Then .HazardGroupIDFilterComboBox.SelectedValue = Nothing
					If .SmartMeterGroupIDFilterComboBox.SelectedValue.HasValue Then .AssetModelIDFilterComboBox.SelectedValue = Nothing

					Grid_DATA.CacheItem = Nothing
						'Clear List Data when non-dotted field changes have been made, so the displayed records aren't based on the previous filters
                        If _cfg.IsInitialised Then

                            _cfg.IsFilterButtonClicked = False

                            'Clear List Data when non-dotted field changes have been made, so the displayed records aren't based on the previous filters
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
		Public Sub HazardGroupIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
			Try
				With _cfg.Fields

					'Enable or Disable the filter button according to the validity of the field values
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
					End If

					' Same exclusion as the smart meter group handler. Here a hazard group clears
					' the other two.
					If .HazardGroupIDFilterComboBox.SelectedValue.HasValue Then .SmartMeterGroupIDFilterComboBox.SelectedValue = Nothing
					If .HazardGroupIDFilterComboBox.SelectedValue.HasValue Then .AssetModelIDFilterComboBox.SelectedValue = Nothing

					Grid_DATA.CacheItem = Nothing
						'Clear List Data when non-dotted field changes have been made, so the displayed records aren't based on the previous filters
                        If _cfg.IsInitialised Then

                            _cfg.IsFilterButtonClicked = False

                            'Clear List Data when non-dotted field changes have been made, so the displayed records aren't based on the previous filters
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
		Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
			Try
				With _cfg.Fields

					'Enable or Disable the filter button according to the validity of the field values
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
					End If

					' Same exclusion as the smart meter group handler. Here a model clears the
					' other two.
					If .AssetModelIDFilterComboBox.SelectedValue.HasValue Then .SmartMeterGroupIDFilterComboBox.SelectedValue = Nothing
					If .AssetModelIDFilterComboBox.SelectedValue.HasValue Then .HazardGroupIDFilterComboBox.SelectedValue = Nothing

					Grid_DATA.CacheItem = Nothing
						'Clear List Data when non-dotted field changes have been made, so the displayed records aren't based on the previous filters
                        If _cfg.IsInitialised Then

                            _cfg.IsFilterButtonClicked = False

                            'Clear List Data when non-dotted field changes have been made, so the displayed records aren't based on the previous filters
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
		Public Sub HasClientPriceItemFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)
			Try
				With _cfg.Fields

					'Enable or Disable the filter button according to the validity of the field values
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
					End If

					' The two item checkboxes cannot both be checked, but both may be unchecked.
					' The cleared box's handler sees False and changes nothing back.
					If .HasClientPriceItemFilterCheckBox.IsChecked.ExactMatch(True) Then .HasNoClientPriceItemFilterCheckBox.IsChecked = False
					Grid_DATA.CacheItem = Nothing
						'Clear List Data when non-dotted field changes have been made, so the displayed records aren't based on the previous filters
                        If _cfg.IsInitialised Then

                            _cfg.IsFilterButtonClicked = False

                            'Clear List Data when non-dotted field changes have been made, so the displayed records aren't based on the previous filters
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
		Public Sub HasNoClientPriceItemFilterCheckBox_ToggleStateChanged(sender As Object, e As System.EventArgs)
			Try
				With _cfg.Fields

					'Enable or Disable the filter button according to the validity of the field values
					If _cfg.DataBinder.Filters_IsValid Then
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
					End If

					' Mirror of the rule in the has-item handler: checking this box unchecks the
					' other.
					If .HasNoClientPriceItemFilterCheckBox.IsChecked.ExactMatch(True) Then .HasClientPriceItemFilterCheckBox.IsChecked = False
					Grid_DATA.CacheItem = Nothing
						'Clear List Data when non-dotted field changes have been made, so the displayed records aren't based on the previous filters
                        If _cfg.IsInitialised Then

                            _cfg.IsFilterButtonClicked = False

                            'Clear List Data when non-dotted field changes have been made, so the displayed records aren't based on the previous filters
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
		'''  <para>Validation logic for FromDateFilterDatePicker</para>
		''' </summary>
		''' <remarks>
		''' </remarks>
		Public Sub FromDateFilterDatePicker_Leave(sender As Object, e As System.EventArgs)
			With _cfg.Fields
				' An empty date is left alone. A date outside MinValue..MaxValue is cleared rather
				' than moved to the nearest limit, and the limit is shown as dd/MM/yyyy.
				If .FromDateFilterDatePicker.Value.HasValue AndAlso .FromDateFilterDatePicker.Value < .FromDateFilterDatePicker.MinValue Then
					MessageBoxHelper.ShowOK($"'Price At Date' cannot be before {.FromDateFilterDatePicker.MinValue:dd/MM/yyyy}")
					.FromDateFilterDatePicker.Value = Nothing
				End If

				If .FromDateFilterDatePicker.Value.HasValue AndAlso .FromDateFilterDatePicker.Value > .FromDateFilterDatePicker.MaxValue Then
					MessageBoxHelper.ShowOK($"'Price At Date' cannot be after {.FromDateFilterDatePicker.MaxValue:dd/MM/yyyy}")
					.FromDateFilterDatePicker.Value = Nothing
				End If

			End With
		End Sub

		''' <summary>
		'''	<para>Refresh the control permission state depending on changes made
		''' to the data within the screen</para>
		''' </summary>
		''' <param name="userInteractionType"><see cref="userInteractionType">UserInteractionType</see></param>
		''' <param name="gridName"></param>
		''' <remarks></remarks>
		Public Sub Grid_RefreshControlPermissions(Optional userInteractionType as UserInteractionType = UserInteractionType.None,
		                             Optional ByVal gridName As String = Nothing)

			With _cfg.Fields

				Dim datasetIsModal As Boolean = _cfg.DataBinder.IsDirty
				Dim newPermission As PermissionType
				Dim newButtonPermission As PermissionType

				If _cfg.Fields.Grid.IsDirty Then datasetIsModal = True
				Dim gridIsValid = True
				If Not Grid_IsValid() Then gridIsValid = False
				' Static keeps its value between calls on this instance and starts False, so the
				' shared lock-down block below runs only when the modal state flips. On a first
				' call with no pending edits it does nothing. The save and cancel buttons after
				' the block are recalculated on every call.
				Static datasetWasModal As Boolean

				' While edits are pending, other windows, the menus and the filters become
				' read-only and the action buttons are disabled, so the user cannot leave or
				' re-filter with unsaved changes.
				If datasetIsModal <> datasetWasModal Then

					datasetWasModal = datasetIsModal

					App.MainForm.IsModal = datasetIsModal

					If datasetIsModal Then
						newPermission = PermissionType.Readable
						newButtonPermission = PermissionType.Disabled
					Else
						newPermission = PermissionType.Enabled
						newButtonPermission = PermissionType.Enabled
					End If

					App.MainForm.SetNonActiveWindows(newPermission)
					App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = newPermission
					App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = newPermission
                    .FromDateFilterDatePicker.ControlPermissions.ModalPermissionType = newPermission
                    .ClientIDFilterComboBox.ControlPermissions.ModalPermissionType = newPermission
				    .InvoiceLineTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = newPermission
				    .AssetTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = newPermission
                    .SmartMeterGroupIDFilterComboBox.ControlPermissions.ModalPermissionType = newPermission
                    .HazardGroupIDFilterComboBox.ControlPermissions.ModalPermissionType = newPermission
                    .AssetModelIDFilterComboBox.ControlPermissions.ModalPermissionType = newPermission
                    .HasClientPriceItemFilterCheckBox.ControlPermissions.ModalPermissionType = newPermission
                    .HasNoClientPriceItemFilterCheckBox.ControlPermissions.ModalPermissionType = newPermission

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = newButtonPermission
					.FilterPanelClearButton.ControlPermissions.ModalPermissionType = newButtonPermission

                    .AddClientPriceButton.ControlPermissions.ModalPermissionType = newButtonPermission
                    .AddClientPriceItemButton.ControlPermissions.ModalPermissionType = newButtonPermission
                    .ExportToExcelButton.ControlPermissions.ModalPermissionType = newButtonPermission

                    'Grid
                    Fields.Grid_Columns.AddClientPriceButton.ControlPermissions.ModalPermissionType = newPermission
                    Fields.Grid_Columns.EditClientPriceButton.ControlPermissions.ModalPermissionType = newPermission
                End If

                'Insert save button permissions code
                If datasetIsModal AndAlso gridIsValid Then
                    .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                If datasetIsModal Then
                    .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                .Grid.ApplyPermissionType()

			End With
		End Sub

		''' <summary>
		'''	<para>Checks whether the screen is in a valid state from field and validation perspective</para>
		''' </summary>
		''' <returns>True or False</returns>
		Public Function Grid_IsValid() As Boolean
			With _cfg.Fields

				' A disabled grid or a grid with no data counts as valid, so it never blocks
				' saving.
				If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .Grid.Data Is Nothing Then
					Return True
				End If

				Dim fldGridHasInvalidRow = System.Linq.Enumerable.Any(Of DataRow)(System.Data.DataTableExtensions.AsEnumerable(.Grid.Data), Function(row as System.Data.DataRow) _
						Not row.Field(Of System.Nullable(Of Boolean))(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName))

				' When no row is flagged invalid but the grid holds edits, the current row's own
				' rule decides the result, so a row just edited cannot pass on a stale stored
				' flag.
				If Not fldGridHasInvalidRow AndAlso .Grid.IsDirty Then
					Return Grid_RowIsValid(.Grid.CurrentRow())
				Else
					Return Not fldGridHasInvalidRow
				End If

			End With
		End Function

		''' <summary>
		'''	<para>Checks whether the screen is in a valid state from field and validation perspective</para>
		''' </summary>
		''' <returns>True or False</returns>
		Public Function Grid_RowIsValid(row as GridRow) As Boolean
			With _cfg.Fields

			If row Is Nothing Then
					Return False
				End If


				' A negative markup makes the row invalid, while zero is accepted. A missing row
				' is invalid too.
				If (row.ValidationValue(Fields.Grid_Columns.MarkupPercent) < 0) Then
					Return False
				End If

				Return True

			End With
		End Function

		''' <summary>
		'''	<para>Checks whether we are in a state where we can export</para>
		''' </summary>
		''' <returns>true/false</returns>
		Protected Function GetState() As State
			With _cfg.Fields

				' HasNoGridData is true when there is no cache or its data is empty.
				Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))

			End With
		End Function

		''' <summary>
		'''	<para>Refresh the state of the screen</para>
		''' </summary>
		Public Sub RefreshState()
			Try
				With _cfg.Fields
					_currentState = GetState()
					' Each state permission is reset before it is reapplied, so a button disabled
					' earlier is enabled again once data exists.
					.GridTab.ControlPermissions.ResetState()
					.AddClientPriceItemButton.ControlPermissions.ResetState()
					.ExportToExcelButton.ControlPermissions.ResetState()

					' With no grid rows there is nothing to add items to or export, so both
					' buttons are disabled.
					If _currentState.HasNoGridData Then
						.AddClientPriceItemButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
					End If

					If _currentState.HasNoGridData Then
						.ExportToExcelButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
					End If

					.AddClientPriceItemButton.ControlPermissions.ApplyPermissionType()
					.ExportToExcelButton.ControlPermissions.ApplyPermissionType()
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

		''' <summary>
		'''	<para>Upload the changes made to fields within the Grid to the database (if valid)</para>
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		''' <remarks></remarks>
		Public Sub GridSaveButton_Click(sender As Object, e As System.EventArgs)
			Dim save As Boolean = True
			Dim saveSuccess As Boolean = True

			With _cfg.Fields

				' The permission is checked again here because Alt-S calls this handler directly
				' with Nothing arguments.
				If .GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
					If save Then
						If saveSuccess Then saveSuccess = _cfg.DataBinder.Grid_Save()
						' Example: if three rows fail, the message begins "3 record(s) could not
						' be saved.".
						If .Grid.IsPartialSuccess Then
							.Grid.SaveErrorMessage = $"{.Grid.ErrorCount} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes."
						Else
							.Grid.SaveErrorMessage = Nothing
						End If
					End If

					If save And saveSuccess Then
					_cfg.Refresh()
				ElseIf save Then

                        _cfg.DataBinder.Refresh_Grid()

                        If .Grid.HasError Then
                            MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
                        End If

					End If

				End If
			End With
		End Sub

		Public Sub CancelButton_Click(sender As Object, e As System.EventArgs)
			With _cfg.Fields
				' Cancel reloads the screen rather than undoing changes row by row.
				_cfg.Refresh()
			End With
		End Sub

		''' <summary>
		'''  <para>This is called when the screen leaves a control field</para>
		''' </summary>
		''' <remarks>
		''' </remarks>
		Friend Sub Grid_Leave(sender As Object, e As System.EventArgs)
			With _cfg.Fields
				' Leaving the grid removes the current row only if it is a new row that is itself
				' invalid. The check covers only this row, so an invalid existing row does not
				' remove a valid new current row.
				If .Grid.CurrentRow(False) IsNot Nothing AndAlso .Grid.CurrentRow.IsNewRow AndAlso Not Grid_RowIsValid(.Grid.CurrentRow) Then
					.Grid.DeleteCurrentRow()
				End If
			End With
		End Sub
	End Class
End Namespace
