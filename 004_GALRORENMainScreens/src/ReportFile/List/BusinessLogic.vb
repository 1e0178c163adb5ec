' Drives a list screen of report files: keyboard shortcuts, filter panel controls, the grid tab
' refresh, grid row buttons and the report file actions. Every handler works through the shared
' Configuration, which holds the screen's fields, data binder, state flags and Refresh. Changing
' any filter clears the cached grid data, resets IsFilterButtonClicked and hides the content panel
' until Filter is clicked again. Filter then sets the flag and refreshes. Grid buttons are
' dispatched by name to remove or reset actions, which save through the data layer and then
' refresh. Errors in the guarded handlers are recorded with SetAbortAndClose and shown in the
' Finally block through ScreenCriticalError.
Option Strict Off
Option Explicit On
Option Infer Off
Option Compare Binary

Imports RalnoRo.Reporting.Base
Imports RalnoRo.Reporting.Operators
Imports RalnoRo.Reporting.Structures
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures


Namespace ReportFile.List
	Public Class BusinessLogic
		''' <summary>
		''' Shared screen state handed in at construction; every handler reads its fields, flags and
		''' data binder from here.
		''' </summary>
		Private ReadOnly _cfg As Configuration


		Public Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

#Region "Generate Report Files Button"
		''' <summary>
		''' Shows the confirmation and result messages through GenerateReportFiles, reached via the
		''' configuration's BusinessLogic reference. The Boolean it returns is ignored here.
		''' </summary>
		Public Sub GenerateReportFilesButton_Click(ByVal sender As Object, ByVal e As EventArgs)
			Dim Fields As Fields = _cfg.Fields

			_cfg.BusinessLogic.GenerateReportFiles()
		End Sub
#End Region

#Region "Key Down"
		''' <summary>
		''' Handles the screen's keyboard shortcuts
		''' </summary>
		Public Sub KeyDown(ByVal e As KeyEventArgs)
			Try
				Dim Fields As Fields = _cfg.Fields

				'=========================================================================================
				' (F12) and (Alt-C) are not handled by this screen
				'=========================================================================================
				If e.KeyCode = Keys.F12 Then
					' Returning early leaves these keys for handling elsewhere, so none of the
					' checks below react to them.
					Exit Sub
				End If

				If e.Alt And e.KeyCode = Keys.C Then
					Exit Sub
				End If

				'=========================================================================================
				' (F4) Highlight the filter panel expand or collapse button
				' (Alt-F) Filter, (Alt-L) Clear filter
				'=========================================================================================
				If e.KeyCode = Keys.F4 Then
					'--------------------------------------------------------------------------------------------
					' Ok, lets see which button is visible so that we know which one to highlight
					'--------------------------------------------------------------------------------------------
					With WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL)
						' A zero-width expanded filter column means the panel is collapsed, so the
						' expand button is highlighted; otherwise the collapse button is.
						If .Width = 0 Then
							Fields.FilterPanelExpandButton.Highlight()
						Else
							Fields.FilterPanelCollapseButton.Highlight()
						End If
					End With

					Exit Sub
				End If

				If e.Alt And e.KeyCode = Keys.F Then
					' The shortcut does nothing unless the Filter button is currently enabled, so
					' the keyboard cannot run a filter the user could not click.
					If Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
						' Selecting the button moves focus off the current filter control first,
						' so that control's Leave handling runs before the filter is applied.
						Fields.FilterPanelFilterButton.Select()
					Else
						Exit Sub
					End If

					_cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
					Exit Sub
				End If

				If e.Alt And e.KeyCode = Keys.L Then
					If Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
						Fields.FilterPanelClearButton.Select()
					Else
						Exit Sub
					End If

					_cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
					Exit Sub
				End If

			Catch obex As ScreenDataException
				' Passes the screen-specific parameter text and user message along so the critical
				' error display can show them.
				_cfg.SetAbortAndClose(obex, obex.Message, obex.ParameterText, obex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				'--------------------------------------------------------------------------------------------
				' Display any errors
				'--------------------------------------------------------------------------------------------
				If _cfg.IsAbortAndClose Then
					' Runs for both caught cases and for any abort flag already set, so errors
					' from called handlers are shown here as well.
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

#End Region

#Region "Tab Refreshes"
		''' <summary>
		''' Initialises the grid on first use, then reloads it only when needed: on the first load,
		''' when the grid is dirty, or when the cached grid data is no longer valid. For example, a
		''' filter change clears Grid_DATA.CacheItem, which is expected to make IsValid false so the
		''' next tab refresh reloads the grid.
		''' </summary>
		Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
			Dim Fields As Fields = _cfg.Fields

			If Not Fields.Grid.IsInitialised Then
				Fields.Grid.Initialise()
			End If

			If Not _cfg.IsInitialised OrElse Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
				_cfg.DataBinder.Refresh_Grid()

				' The grid is enabled through its dependency permission only after its data has
				' been loaded.
				Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
			End If
		End Sub


#End Region

#Region "Grid Event Handlers"
		''' <summary>
		''' Dispatches on the grid button's name. A name not listed below is ignored.
		''' </summary>
		Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
			Dim Fields As Fields = _cfg.Fields

			Select Case buttonName
				Case "GRID_VIEWFILEBUTTON"
					' Opens the item whose ID is in the row's FileRefID column.
					MainFormHelpers.ViewItem(row.Value(Fields.Grid_Columns.FileRefID))

				Case "GRID_REMOVEFILEBUTTON"
					_cfg.BusinessLogic.RemoveReportFile(row)

				Case "GRID_RESETINACTIVEREPORTBUTTON"
					_cfg.BusinessLogic.ResetInactiveReportFile(row)
			End Select
		End Sub

		''' <summary>
		''' Treats the first dropdown menu item as the row's default action. It runs only if that
		''' item is enabled or modal, is not a data action, is not itself modal, and the row has a
		''' file reference. Its ActionName goes through Grid_ButtonClick, so it must match one of
		''' the button names handled there.
		''' </summary>
		Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
			Dim Fields As Fields = _cfg.Fields

			With Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0)
				If (.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled OrElse .ControlPermissions.CurrentPermissionType = Security.PermissionType.Modal) AndAlso
				 Not .IsDataAction AndAlso Not .ControlPermissions.IsModal AndAlso row.Value(Fields.Grid_Columns.HasFileRef) Then
					Grid_ButtonClick(sender, Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ActionName, row)
				End If
			End With
		End Sub

#End Region

#Region "Filter Event Handlers"
		''' <summary>
		''' Checks the date range before refreshing. On any error it shows all messages joined by
		''' new lines and leaves the flag and cache untouched.
		''' </summary>
		Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
			Dim Fields As Fields = _cfg.Fields
			Dim errors As New List(Of String)

			' Date From cannot be after date to
			If Fields.DateFromFilterDatePicker.Value.HasValue And Fields.DateToFilterDatePicker.Value.HasValue AndAlso
				 Fields.DateFromFilterDatePicker.Value > Fields.DateToFilterDatePicker.Value Then
				errors.Add("'Report End Date From' cannot be after 'Report End Date To'")
			End If

			If errors.Count > 0 Then
				Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)
				Exit Sub
			End If

			' Clearing the cache makes the next refresh fetch fresh data for the new filter
			' values.
			Grid_DATA.CacheItem = Nothing

			' Set before Refresh so the refresh knows the results were requested explicitly.
			_cfg.IsFilterButtonClicked = True
			_cfg.Refresh()
		End Sub

		Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
			Dim Fields As Fields = _cfg.Fields

			Grid_DATA.CacheItem = Nothing

			' Fresh spawn parameters drop any values the screen was opened with, so they do not
			' reapply after the reset.
			_cfg.SpawnParameters = New SpawnParameters

			' Moves back to the first of the current month, then three months earlier. With
			' SysDate on the 17th of May, AddDays(-(17-1)) gives 1 May and AddMonths(-3) gives 1
			' February.
			Fields.DateFromFilterDatePicker.Value = APSV.SysDate?.AddDays(CDbl((APSV.SysDate?.Day - 1) * -1)).AddMonths(-3)
			Fields.DateToFilterDatePicker.Value = APSV.SysDate
			Fields.ClientIDFilterComboBox.SelectedValue = Nothing
			Fields.ReportTypeIDFilterComboBox.SelectedValue = Nothing
			' Defaults to the monthly filter with the weekly one off, keeping exactly one of the
			' pair ticked.
			Fields.IsMonthFilterCheckBox.IsChecked = True
			Fields.IsWeekFilterCheckBox.IsChecked = False
			Fields.IsActiveFilterCheckBox.IsChecked = True

			' Cleared, unlike the Filter button, so the refresh after a reset is not treated as an
			' explicit filter request.
			_cfg.IsFilterButtonClicked = False
			_cfg.Refresh()
		End Sub

		Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

			WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

			' Moves focus to the first control in the content panel so it does not stay on a
			' hidden filter control.
			_cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
		End Sub

		Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)

			WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

			' Focus goes to the first filter so the user can type straight away after expanding.
			_cfg.SelectFirstFilter()
		End Sub

		Public Sub DateFromFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				Dim Fields As Fields = _cfg.Fields

				' The Filter button's modal permission tracks whether the whole filter set is
				' valid after this change.
				If _cfg.DataBinder.Filters_IsValid Then
					Fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
				Else
					Fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing

				' If screen not initialised, we can't display the details
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

			Catch obex As ScreenDataException
				_cfg.SetAbortAndClose(obex, obex.Message, obex.ParameterText, obex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				'--------------------------------------------------------------------------------------------
				' Display any errors
				'--------------------------------------------------------------------------------------------
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		Public Sub DateToFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				Dim Fields As Fields = _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid Then
					Fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
				Else
					Fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing

				' If screen not initialised, we can't display the details
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

			Catch obex As ScreenDataException
				_cfg.SetAbortAndClose(obex, obex.Message, obex.ParameterText, obex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				'--------------------------------------------------------------------------------------------
				' Display any errors
				'--------------------------------------------------------------------------------------------
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' Same handling as the date pickers: update the Filter button's permission, drop the cache
		''' and hide stale results.
		''' </summary>
		Public Sub ClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				Dim Fields As Fields = _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid Then
					Fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
				Else
					Fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing

				' If screen not initialised, we can't display the details
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

			Catch obex As ScreenDataException
				_cfg.SetAbortAndClose(obex, obex.Message, obex.ParameterText, obex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				'--------------------------------------------------------------------------------------------
				' Display any errors
				'--------------------------------------------------------------------------------------------
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		Public Sub ReportTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				Dim Fields As Fields = _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid Then
					Fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
				Else
					Fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing

				' If screen not initialised, we can't display the details
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

			Catch obex As ScreenDataException
				_cfg.SetAbortAndClose(obex, obex.Message, obex.ParameterText, obex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				'--------------------------------------------------------------------------------------------
				' Display any errors
				'--------------------------------------------------------------------------------------------
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		Public Sub IsMonthFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				Dim Fields As Fields = _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid Then
					Fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
				Else
					Fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
				End If

				' Keeps the month and week boxes opposite each other. Unticking Month ticks Week,
				' and ticking Month unticks Week, so exactly one period type stays selected.
				If Not Fields.IsMonthFilterCheckBox.IsChecked = True Then
					Fields.IsWeekFilterCheckBox.IsChecked = True
				End If

				If Fields.IsMonthFilterCheckBox.IsChecked = True Then
					Fields.IsWeekFilterCheckBox.IsChecked = False
				End If

				Grid_DATA.CacheItem = Nothing

				' If screen not initialised, we can't display the details
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

			Catch obex As ScreenDataException
				_cfg.SetAbortAndClose(obex, obex.Message, obex.ParameterText, obex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				'--------------------------------------------------------------------------------------------
				' Display any errors
				'--------------------------------------------------------------------------------------------
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		Public Sub IsWeekFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				Dim Fields As Fields = _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid Then
					Fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
				Else
					Fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
				End If

				' Mirror of the month handler. Unticking Week ticks Month, and ticking Week
				' unticks Month.
				If Not Fields.IsWeekFilterCheckBox.IsChecked = True Then
					Fields.IsMonthFilterCheckBox.IsChecked = True
				End If

				If Fields.IsWeekFilterCheckBox.IsChecked = True Then
					Fields.IsMonthFilterCheckBox.IsChecked = False
				End If

				Grid_DATA.CacheItem = Nothing

				' If screen not initialised, we can't display the details
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

			Catch obex As ScreenDataException
				_cfg.SetAbortAndClose(obex, obex.Message, obex.ParameterText, obex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				'--------------------------------------------------------------------------------------------
				' Display any errors
				'--------------------------------------------------------------------------------------------
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		Public Sub IsActiveFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				Dim Fields As Fields = _cfg.Fields

				If _cfg.DataBinder.Filters_IsValid Then
					Fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
				Else
					Fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
				End If

				Grid_DATA.CacheItem = Nothing

				' If screen not initialised, we can't display the details
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If

			Catch obex As ScreenDataException
				_cfg.SetAbortAndClose(obex, obex.Message, obex.ParameterText, obex.UserErrorMessage)

			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)

			Finally
				'--------------------------------------------------------------------------------------------
				' Display any errors
				'--------------------------------------------------------------------------------------------
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' Checks the typed date against the picker's allowed range when focus leaves. It reports
		''' the bound as dd/MM/yyyy and clears the value.
		''' </summary>
		Public Sub DateFromFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
			Dim Fields As Fields = _cfg.Fields

			If Fields.DateFromFilterDatePicker.Value.HasValue _
			 AndAlso Fields.DateFromFilterDatePicker.Value < Fields.DateFromFilterDatePicker.MinValue Then
				Helpers.MessageBoxHelper.ShowOK($"'Report End Date From' cannot be before {Fields.DateFromFilterDatePicker.MinValue:dd/MM/yyyy}", False)
				Fields.DateFromFilterDatePicker.Value = Nothing
			End If

			' After a too-early value has been cleared, HasValue is false, so this check is
			' skipped and only one message is shown.
			If Fields.DateFromFilterDatePicker.Value.HasValue _
			 AndAlso Fields.DateFromFilterDatePicker.Value > Fields.DateFromFilterDatePicker.MaxValue Then
				Helpers.MessageBoxHelper.ShowOK($"'Report End Date From' cannot be after {Fields.DateFromFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
				Fields.DateFromFilterDatePicker.Value = Nothing
			End If

		End Sub

		''' <summary>
		''' Same range check as Date From, applied to the Date To picker.
		''' </summary>
		Public Sub DateToFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
			Dim Fields As Fields = _cfg.Fields

			If Fields.DateToFilterDatePicker.Value.HasValue _
			 AndAlso Fields.DateToFilterDatePicker.Value < Fields.DateToFilterDatePicker.MinValue Then
				Helpers.MessageBoxHelper.ShowOK($"'Report End Date To' cannot be before {Fields.DateToFilterDatePicker.MinValue:dd/MM/yyyy}", False)
				Fields.DateToFilterDatePicker.Value = Nothing
			End If

			If Fields.DateToFilterDatePicker.Value.HasValue _
			 AndAlso Fields.DateToFilterDatePicker.Value > Fields.DateToFilterDatePicker.MaxValue Then
				Helpers.MessageBoxHelper.ShowOK($"'Report End Date To' cannot be after {Fields.DateToFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
				Fields.DateToFilterDatePicker.Value = Nothing
			End If

		End Sub
#End Region

#Region "Functions"
		''' <summary>
		''' Asks for confirmation, then queues the fixed scheduled job 178 for immediate execution.
		''' Returns False when the user declines or the call fails.
		''' </summary>
		Friend Function GenerateReportFiles() As Boolean
			Dim Fields As Fields = _cfg.Fields
			Dim Message As String

			Message = "Are you sure you want to run the 'Generate Report Files' process?"

			If Not String.IsNullOrEmpty(Message) AndAlso MessageBoxHelper.ShowYesNo(Message) = DialogResult.No Then
				Return False
			End If

			Dim Success As Boolean = True
			Dim result As Common.DAL.Framework.ProcResult

			result = APSV.DataLayer.DBSchedule_Immediate.Execute(178, Nothing)

			If Not result.Success Then
				Success = False
				' Every failure is shown to the user, but only failures that are not validation
				' errors are also logged.
				If result.IsNotValidation Then
					MainForm.LogScreenProcResultError(result)
				End If
				Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
			End If

			If Success Then
				' The job has only been queued at this point, not run, so the message says it was
				' queued.
				Helpers.MessageBoxHelper.ShowOK("The 'Generate Report Files' process has been queued for execution by the Job Manager Service", False)
			End If

			Return Success
		End Function

		''' <summary>
		''' Clears the row's file reference by saving Nothing as the FileRefID for its ReportFileID,
		''' after confirmation.
		''' </summary>
		Friend Function RemoveReportFile(row As GridRow) As Boolean
			Dim Fields As Fields = _cfg.Fields
			Dim Message As String

			Message = "Are you sure you want to remove this Report File?"

			If Not String.IsNullOrEmpty(Message) AndAlso MessageBoxHelper.ShowYesNo(Message) = DialogResult.No Then
				Return False
			End If

			Dim Success As Boolean = True
			Dim result As Common.DAL.Framework.ProcResult

			result = APSV.DataLayer.ReportFile_FileRefID.Save(Nothing, row.Value(Fields.Grid_Columns.ReportFileID))
			If Not result.Success Then
				Success = False
				If result.IsNotValidation Then
					MainForm.LogScreenProcResultError(result)
				End If
				Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
			End If

			' The grid is refreshed whether or not the save succeeded, so the rows reflect the
			' stored state.
			_cfg.Refresh()

			Return Success
		End Function

		''' <summary>
		''' Marks the row's report file active again without asking for confirmation. It reports
		''' failures the same way as RemoveReportFile and refreshes either way.
		''' </summary>
		Friend Function ResetInactiveReportFile(row As GridRow) As Boolean
			Dim Fields As Fields = _cfg.Fields

			Dim Success As Boolean = True
			Dim result As Common.DAL.Framework.ProcResult

			result = APSV.DataLayer.ReportFile_IsActive.Save(True, row.Value(Fields.Grid_Columns.ReportFileID))
			If Not result.Success Then
				Success = False
				If result.IsNotValidation Then
					MainForm.LogScreenProcResultError(result)
				End If
				Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage, False)
			End If

			_cfg.Refresh()

			Return Success
		End Function

#End Region

	End Class
End Namespace
