' Drives a conveyor asset list screen: filter editing and validation, loading the grid, opening
' the editor dialog for a row, exporting to Excel and keyboard shortcuts. All state is reached
' through the shared Configuration `_cfg`: its Fields (controls), DataBinder,
' `IsFilterButtonClicked` and `IsInitialised` flags, plus the shared `Grid_DATA.CacheItem`. Any
' filter edit clears the cached grid data, hides the content panel once the screen is initialised
' and calls RefreshState, which rebuilds State and disables export while no data is cached. The
' filter button validates the dates, then sets the flag and calls `_cfg.Refresh`; the grid tab
' reloads through the DataBinder only when its data is stale.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Reports.ConveyorAsset.Excel
Imports GALROREN.Common.Structures
Imports RalnoRo.Reporting.Helpers

Namespace ConveyorAsset.List
Public Class BusinessLogic

    '------------------------------------------------------------------------------------------------------
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Assigned only by RefreshState, so it reflects the cache as of the last RefreshState call
    ''' rather than live data.
    ''' </summary>
    Private _currentState As State
    '------------------------------------------------------------------------------------------------------


    '------------------------------------------------------------------------------------------------------
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    '------------------------------------------------------------------------------------------------------
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    '------------------------------------------------------------------------------------------------------
    Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)

        ' The report takes the filter controls' current values, not the values used when the grid
        ' was last loaded, so the export can differ from what is shown if filters were edited
        ' since.
        With _cfg.Fields

            Try
                Dim reportHelper As New ReportHelper(New Report(.DateFromFilterDatePicker.Value, .DateToFilterDatePicker.Value, .FilterConveyorStatusIDFilterComboBox.SelectedValue, CStr(.DBSearchTextFilterTextBox.Value)))

                ' A False return is a handled failure carrying its own ErrorMessage; thrown errors
                ' are dealt with by the Catch blocks below instead.
                If reportHelper.OpenAsExcel() = False Then
                    MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
                End If

            Catch ex As CacheItemException
                MainForm.LogCustomMethodException(ex)
                MessageBoxHelper.ShowOK(ex.UserErrorMessage)

            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                MessageBoxHelper.ShowOK(ex.Message)

            End Try

        End With

    End Sub

    '------------------------------------------------------------------------------------------------------
    Public Sub KeyDown(e As KeyEventArgs)

        Try
            With _cfg

                ' F11 and Alt+C return before any other branch, so no other action runs for them
                ' here.
                If e.KeyCode = Keys.F11 Then
                    Exit Sub

                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    Exit Sub

                ElseIf e.KeyCode = Keys.F4 Then

                    ' A zero-width expanded filter column means the panel is collapsed, so the
                    ' expand button is highlighted; any other width highlights the collapse
                    ' button.
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
                    Exit Sub

                ElseIf e.Alt And e.KeyCode = Keys.F Then

                    ' The shortcut only acts when the filter button itself is allowed, so a key
                    ' press cannot bypass a disabled button.
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Allowed Then
                        .Fields.FilterPanelFilterButton.Select()
                        ' Called with Nothing for sender and e, so FilterButton_Click must not
                        ' depend on either argument.
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub

                ElseIf e.Alt And e.KeyCode = Keys.L Then

                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Allowed Then
                        .Fields.FilterPanelClearButton.Select()
                        ' Same rule as Alt+F: ClearFilterButton_Click is invoked directly and must
                        ' work without sender or e.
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
            ' Checked in Finally so a screen marked for abort is reported whether it was flagged
            ' by either Catch above or was already flagged before this handler ran.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    '------------------------------------------------------------------------------------------------------
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

        ' The grid is initialised lazily on the first tab refresh, before any reload is attempted.
        If _cfg.Fields.Grid.IsInitialised = False Then
            _cfg.Fields.Grid.Initialise()
        End If

        ' A reload happens when any one of three things holds: the screen has not finished
        ' initialising, the grid is marked dirty, or the cached data is no longer valid. Otherwise
        ' the existing rows are kept.
        If (_cfg.IsInitialised = False) OrElse (_cfg.Fields.Grid.IsDirty) OrElse (Grid_DATA.IsValid = False) Then

            _cfg.DataBinder.Refresh_Grid()

            ' The grid's dependency permission is only set to allowed after a successful reload;
            ' if Refresh_Grid throws, this line is skipped.
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Allowed

        End If

    End Sub

    '------------------------------------------------------------------------------------------------------
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
        With _cfg.Fields

            ' Only the edit button name is handled; any other button name falls through and does
            ' nothing.
            Select Case buttonName

                Case "GRID_EDITCONVEYORASSETBUTTON"
                    ' Rows without a ConveyorAssetID are ignored, so the editor is never opened
                    ' without an ID.
                    If Not row.Value(.Grid_Columns.ConveyorAssetID) Is Nothing Then
                        Dim Result As RalnoRo.WinForms.Layout.Screens.ScreenResult

                        Dim spawnParams As New ConveyorAsset.Editor.SpawnParameters() With {
                                .ConveyorAssetID = DirectCast(row.Value(_cfg.Fields.Grid_Columns.ConveyorAssetID), Integer?)}

                        Result = App.MainForm.OpenDialog(GetType(ConveyorAsset.Editor.Configuration), spawnParams)

                        ' The list reloads whenever the dialog was not cancelled. It also reloads
                        ' on Cancel if the result reports row-version validation.
                        If Result.Result <> DialogResult.Cancel OrElse Result.HasRowVersionValidation Then
                            _cfg.Refresh()
                        End If

                    End If
            End Select

        End With

    End Sub

    '------------------------------------------------------------------------------------------------------
    Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
        With _cfg.Fields

            ' Double-click opens the editor only when the edit button is allowed, or read-only and
            ' neither a data action nor modal. The row's IsNotSuccess value must also be true.
            If ((.Grid_Columns.EditConveyorAssetButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Allowed) OrElse
                (.Grid_Columns.EditConveyorAssetButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly] AndAlso
                 Not .Grid_Columns.EditConveyorAssetButton.IsDataAction AndAlso .Grid_Columns.EditConveyorAssetButton.ControlPermissions.IsModal = False)) AndAlso
                (row.Value(.Grid_Columns.IsNotSuccess)) Then

                ' Reuses the button path so the null-ID check and refresh rule apply to
                ' double-clicks too.
                Grid_ButtonClick(sender, "GRID_EDITCONVEYORASSETBUTTON", row)
            End If

        End With

    End Sub

    '------------------------------------------------------------------------------------------------------
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            Dim validationErrors As New List(Of String)

            ' Example: From 10/03 and To 05/03 adds the message, and the grid is not refreshed.
            If (.DateFromFilterDatePicker.Value > .DateToFilterDatePicker.Value) Then
                validationErrors.Add("'Date From' cannot be after 'Date To'")
            End If

            If validationErrors.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationErrors))

            Else

                ' Clearing the cache before Refresh forces the grid to load from the current
                ' filters instead of reusing old rows.
                Grid_DATA.CacheItem = Nothing

                ' Set before Refresh so the refresh sees that an explicit filter request was made.
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()

            End If

        End With

    End Sub

    '------------------------------------------------------------------------------------------------------
    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            Grid_DATA.CacheItem = Nothing

            ' Fresh spawn parameters drop any values the screen was opened with, so the cleared
            ' state does not reapply them.
            _cfg.SpawnParameters = New SpawnParameters

            ' Both dates reset to the same system date, which passes the From-not-after-To check
            ' in FilterButton_Click.
            .DateFromFilterDatePicker.Value = APSV.SysDate
            .DateToFilterDatePicker.Value = APSV.SysDate
            .FilterConveyorStatusIDFilterComboBox.SelectedValue = Nothing
            .DBSearchTextFilterTextBox.Value = Nothing

            ' Reset before Refresh, mirroring FilterButton_Click, which sets the flag to True
            ' before refreshing.
            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()

        End With

    End Sub

    '------------------------------------------------------------------------------------------------------
    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        ' Focus moves into the content panel's first control; this relies on that panel holding at
        ' least one control.
        _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL).Controls(0))

    End Sub

    '------------------------------------------------------------------------------------------------------
    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        ' Focus goes to the first filter so the user can type immediately after expanding.
        _cfg.SelectFirstFilter()

    End Sub

    '------------------------------------------------------------------------------------------------------
    Public Sub DateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields

                ' The DataBinder decides filter validity; only the modal permission layer of the
                ' filter button is changed, leaving its other permission layers untouched.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Allowed
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                ' Dropping the cache makes GetState report no data, so the RefreshState below
                ' disables Export until the filter is run again.
                Grid_DATA.CacheItem = Nothing

                ' Skipped before initialisation, so filter values set during setup neither clear
                ' the flag nor hide the content panel.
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

    '------------------------------------------------------------------------------------------------------
    Public Sub DateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields

                ' Same steps as the Date From handler: validity, cache reset, hide content when
                ' initialised, then state refresh.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Allowed
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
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

    '------------------------------------------------------------------------------------------------------
    Public Sub FilterConveyorStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields

                ' Same sequence as the date handlers; a status change invalidates the loaded rows
                ' in the same way.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Allowed
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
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

    '------------------------------------------------------------------------------------------------------
    Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)

        Try
            With _cfg.Fields

                ' Fires on every text change, so each keystroke clears the cache and disables
                ' Export until the filter is run again.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Allowed
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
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

    '------------------------------------------------------------------------------------------------------
    Public Sub DateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)

        With _cfg.Fields

            ' Out-of-range dates are cleared after the message rather than clamped, leaving the
            ' picker empty.
            If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso
                CDate(.DateFromFilterDatePicker.Value) < .DateFromFilterDatePicker.MinValue Then

                MessageBoxHelper.ShowOK(String.Format("'Date From' cannot be before {0:dd/MM/yyyy}", .DateFromFilterDatePicker.MinValue))
                .DateFromFilterDatePicker.Value = Nothing
            End If

            ' The IsNot Nothing guard means a value cleared by the minimum check above is not
            ' tested again against the maximum.
            If .DateFromFilterDatePicker.Value IsNot Nothing AndAlso
                CDate(.DateFromFilterDatePicker.Value) > .DateFromFilterDatePicker.MaxValue Then

                MessageBoxHelper.ShowOK(String.Format("'Date From' cannot be after {0:dd/MM/yyyy}", .DateFromFilterDatePicker.MaxValue))
                .DateFromFilterDatePicker.Value = Nothing
            End If
        End With

    End Sub

    '------------------------------------------------------------------------------------------------------
    Public Sub DateToFilterDatePicker_Leave(sender As Object, e As EventArgs)

        With _cfg.Fields

            ' Same bounds rule as DateFromFilterDatePicker_Leave, applied to the Date To picker's
            ' own minimum and maximum.
            If .DateToFilterDatePicker.Value IsNot Nothing AndAlso
                CDate(.DateToFilterDatePicker.Value) < .DateToFilterDatePicker.MinValue Then

                MessageBoxHelper.ShowOK(String.Format("'Date To' cannot be before {0:dd/MM/yyyy}", .DateToFilterDatePicker.MinValue))
                .DateToFilterDatePicker.Value = Nothing
            End If

            If .DateToFilterDatePicker.Value IsNot Nothing AndAlso
                CDate(.DateToFilterDatePicker.Value) > .DateToFilterDatePicker.MaxValue Then

                MessageBoxHelper.ShowOK(String.Format("'Date To' cannot be after {0:dd/MM/yyyy}", .DateToFilterDatePicker.MaxValue))
                .DateToFilterDatePicker.Value = Nothing
            End If
        End With

    End Sub

    '------------------------------------------------------------------------------------------------------
    Protected Function GetState() As State

        With _cfg.Fields

            ' OrElse short-circuits, so Data is only read when a cache item exists; a missing item
            ' and an empty one both count as no data.
            Dim value As New State(HasNoGridData:=(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data)))

            Return value

        End With

    End Function

    '------------------------------------------------------------------------------------------------------
    Public Sub RefreshState()
        Try
            With _cfg.Fields

                _currentState = GetState()

                ' Permissions are reset before the state is set, so a Disabled set on an earlier
                ' call does not persist once data returns.
                .GridTab.ControlPermissions.ResetState()

                .ExportReportButton.ControlPermissions.ResetState()

                ' Example: after a filter edit CacheItem is Nothing, HasNoGridData is True and
                ' Export becomes disabled; after a load with rows, it stays at its reset
                ' permission.
                If _currentState.HasNoGridData Then
                    .ExportReportButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                End If

                ' The new state takes effect only when ApplyPermissionType runs, so it must follow
                ' the state assignment.
                .ExportReportButton.ControlPermissions.ApplyPermissionType()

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

    '------------------------------------------------------------------------------------------------------
End Class
End Namespace
