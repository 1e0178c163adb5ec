' Backs a service contract list screen: it reacts to the filter controls, grid buttons, toolbar
' buttons and shortcut keys, and it keeps the export button's permission in step with whether grid
' data is cached. Every filter change follows the same path: re-check the filters, drop the cached
' grid data, hide the content panel once the screen is initialised, then call RefreshState. The
' Filter and Clear buttons also drop the cache and then call _cfg.Refresh to reload. All work goes
' through the Configuration passed to the constructor, which holds the fields, the data binder and
' the abort flag. Error handlers record failures on that Configuration, and each Finally block
' checks its abort flag to raise a critical screen error.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Base.App
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports GALROREN.Main.Screens.ServiceContract.Details
Imports GALROREN.Main.Screens.ServiceContract.Editor
Imports GALROREN.Main.Screens.ServiceContractAssignment.Details

Namespace ServiceContract.List


    ''' <summary>
    ''' Holds the event logic for the screen and keeps no data of its own beyond the Configuration
    ''' and the last computed State.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' Every handler reaches the controls, the data binder and the screen flags through this
        ''' object, so it must be set before any event is wired.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' As a read-only auto property, this is written only through its implicit backing field
        ''' _currentState, which RefreshState sets.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State 'Use This Property Instead Of Calling GetState() Function Directly In Methods!!
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Opens the editor dialog with the current filter values filled in, then shows the new
        ''' contract's details screen.
        ''' </summary>
        Public Sub ADDSERVICECONTRACTBUTTON_Click(sender As System.Object, e As System.EventArgs)

            With _cfg.Fields
                ' Copies the three filter combo values into the editor, so a contract added from a
                ' filtered list starts with the same client, service type and asset type.
                Dim spawn = New Editor.SpawnParameters With {.AssetTypeID = _cfg.Fields.AssetTypeIDFilterComboBox.SelectedValue, .ClientID = _cfg.Fields.ClientIDFilterComboBox.SelectedValue, .ServiceTypeID = _cfg.Fields.ServiceTypeIDFilterComboBox.SelectedValue}
                ' OpenDialog returns both the dialog result and the editor's fields, which are
                ' read below to find the saved contract.
                Dim result = App.MainForm.OpenDialog(GetType(Editor.Configuration), spawn)


                With DirectCast(result.Fields, Screens.ServiceContract.Editor.Fields)
                    If result.Result <> DialogResult.Cancel Then
                        ' The details screen opens only if the dialog was not cancelled and the
                        ' editor produced a ServiceContractID; if it has none, nothing further
                        ' happens.
                        If .ServiceContractID.HasValue Then
                            Dim detailsSpawnParameters As Details.SpawnParameters = New Screens.ServiceContract.Details.SpawnParameters()
                            detailsSpawnParameters.ServiceContractID = .ServiceContractID
                            MainForm.OpenScreen(GetType(Screens.ServiceContract.Details.Configuration), detailsSpawnParameters, False)
                        End If
                    End If
                End With


            End With

        End Sub
        ''' <summary>
        ''' Builds the Excel report from the same five filter values the grid uses, so the export
        ''' matches what the filters select rather than what the grid last showed.
        ''' </summary>
        Public Sub ExportReportButton_Click(sender As System.Object, e As System.EventArgs)

            With _cfg.Fields

                Try

                    Dim report = New RalnoRo.Reporting.Helpers.ReportHelper(New Common.Reports.ServiceContract.Excel.Report(.ClientIDFilterComboBox.SelectedValue, .ServiceTypeIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .IsDefaultFilterCheckBox.IsChecked, .IsActiveFilterCheckBox.IsChecked))
                    ' OpenAsExcel reports failure through its return value, and in that case the
                    ' helper's ErrorMessage is shown to the user.
                    If Not report.OpenAsExcel(Nothing, Nothing) Then MessageBoxHelper.ShowOK(report.ErrorMessage, False)

                Catch ex As Common.Structures.CacheItemException
                    ' A cache failure is logged and its user-facing message is shown instead of
                    ' the raw exception text.
                    MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceContract\ServiceContract.List\BusinessLogic.vb", "ExportReportButton_Click")
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
                    Return
                Catch exception As Exception
                    ' Any other failure is logged and shows the exception's own message, so an
                    ' export error never closes the screen.
                    MainForm.LogCustomMethodException(exception, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ServiceContract\ServiceContract.List\BusinessLogic.vb", "ExportReportButton_Click")
                    MessageBoxHelper.ShowOK(exception.Message)
                    Return
                End Try

            End With
        End Sub
        ''' <summary>
        ''' Handles the screen's shortcut keys; each handled key returns at once so later checks
        ''' never see it.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            Try

                With _cfg
                    ' F11 and Alt+C are left for other handlers to process and are not treated as
                    ' screen shortcuts here.
                    If (e.KeyCode = Keys.F11) Then Return
                    If (e.Alt And e.KeyCode = Keys.C) Then Return
                    ' X DONT MODIFY
                    If e.KeyCode = Keys.F4 Then
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then 'Filter Panel is collapsed when Width = 0
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        ' F4 only highlights the matching expand or collapse button; the panel
                        ' itself changes when that button is clicked.
                        Return
                    End If
                    ' X DONT MODIFY
                    If e.Alt And e.KeyCode = Keys.F Then ' F For Filter Button
                        ' The shortcut runs only when the Filter button has Full permission, so a
                        ' key press cannot get past a button that is read-only or restricted.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Full Then
                            ' Moves focus to the button before running its click logic, as a mouse
                            ' click would.
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Return
                    End If
                    ' X DONT MODIFY
                    If e.Alt And e.KeyCode = Keys.L Then 'L for Clear Filter Button
                        ' Same permission gate as Alt+F, applied to the Clear Filter button.
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Full Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Return
                    End If

                End With

            Catch ex As Common.Structures.ScreenDataException
                ' A ScreenDataException carries its own parameter text and user message into the
                ' abort record, while other exceptions pass Nothing for these.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "BusinessLogic.vb", "KeyDown")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "BusinessLogic.vb", "KeyDown")
            Finally
                ' Finally runs on success too; the abort flag set by either Catch decides whether
                ' the screen is failed.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Runs when the grid tab is shown and reloads the grid only when needed.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields
                ' Initialises the grid lazily on first use, so the first Refresh_Grid call always
                ' finds the grid ready.
                If Not .Grid.IsInitialised Then .Grid.Initialise()

                ' Reloads while the screen is still initialising, after the grid was marked dirty,
                ' or once the cached data is no longer valid; otherwise the grid keeps its current
                ' rows.
                If (Not _cfg.IsInitialised OrElse .Grid.IsDirty OrElse Not Grid_DATA.IsValid) Then
                    _cfg.DataBinder.Refresh_Grid()
                    ' After a reload, the dependency permission returns to Full so a restriction
                    ' from earlier data does not carry over.
                    .Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Full ' Reset DEPENDENCY PERMISSIONS TYPE
                End If

            End With
        End Sub
        ''' <summary>
        ''' Handles grid row buttons by name; names are upper-cased before comparing, so case does
        ''' not matter, and unknown names are ignored.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As System.Object, ByVal buttonName As String, row As GridRow)
            With _cfg.Fields
                Select Case buttonName.ToUpper
                    Case "GRID_VIEWSERVICECONTRACTASSIGNMENTBUTTON"
                        ' Rows without a ServiceContractID are ignored, so a new or empty row
                        ' cannot open a screen.
                        If row.Value(Fields.Grid_Columns.ServiceContractID) IsNot Nothing Then

                            ' Passes the row's asset type, client and contract to the assignment
                            ' details screen.
                            Dim spawn As Screens.ServiceContractAssignment.Details.SpawnParameters = New Screens.ServiceContractAssignment.Details.SpawnParameters()
                            spawn.AssetTypeID = row.Value(Fields.Grid_Columns.AssetTypeID)
                            spawn.ClientID = row.Value(Fields.Grid_Columns.ClientID)
                            spawn.ServiceContractID = row.Value(Fields.Grid_Columns.ServiceContractID)
                            App.MainForm.OpenScreen(GetType(Screens.ServiceContractAssignment.Details.Configuration), spawn, False)
                        End If
                    ' Editing opens the contract details screen for that row, the same screen the
                    ' add flow opens after saving.
                    Case "GRID_EDITSERVICECONTRACTBUTTON"
                        If row.Value(Fields.Grid_Columns.ServiceContractID) IsNot Nothing Then

                            Dim spawn As Details.SpawnParameters = New Screens.ServiceContract.Details.SpawnParameters()
                            spawn.ServiceContractID = row.Value(Fields.Grid_Columns.ServiceContractID)
                            App.MainForm.OpenScreen(GetType(Screens.ServiceContract.Details.Configuration), spawn, False)
                        End If
                End Select


            End With
        End Sub
        ''' <summary>
        ''' Routes a double-click through the edit button's logic so both share the same checks.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As System.Object, ByVal row As GridRow)

            With _cfg.Fields
                ' Double-click edits when the edit button has Full permission, or when it is
                ' Restricted but neither a data action nor modal; any other state does nothing.
                If Fields.Grid_Columns.EditServiceContractButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Full OrElse (Fields.Grid_Columns.EditServiceContractButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Restricted AndAlso Not Fields.Grid_Columns.EditServiceContractButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditServiceContractButton.ControlPermissions.IsModal) Then
                    Grid_ButtonClick(sender, "GRID_EDITSERVICECONTRACTBUTTON", row)
                End If

            End With
        End Sub
        ''' <summary>
        ''' Drops the cached grid data and marks the filter as applied before refreshing, so the
        ''' refresh loads fresh rows.
        ''' </summary>
        Public Sub FilterButton_Click(sender As System.Object, e As System.EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub
        ''' <summary>
        ''' Restores the default filters and reloads: every combo is emptied, Is Default is cleared,
        ''' Is Active is checked and the search text is cleared.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As System.Object, e As System.EventArgs)

            With _cfg.Fields

                Grid_DATA.CacheItem = Nothing

                ' Replaces the spawn parameters so values passed in when the screen opened no
                ' longer apply after a reset.
                _cfg.SpawnParameters = New SpawnParameters()

                .ClientIDFilterComboBox.SelectedValue = Nothing
                .ServiceTypeIDFilterComboBox.SelectedValue = Nothing
                .AssetTypeIDFilterComboBox.SelectedValue = Nothing
                .IsDefaultFilterCheckBox.IsChecked = False
                ' Is Active resets to checked, not cleared, so the default view lists only active
                ' contracts.
                .IsActiveFilterCheckBox.IsChecked = True

                .DBSearchTextFilterTextBox.Value = Nothing

                ' The reload after clearing is not counted as an applied filter, unlike
                ' FilterButton_Click.
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub
        ''' <summary>
        ''' Collapses the filter panel and then moves focus into the content panel.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As System.Object, e As System.EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            ' Focus goes to the control after the first child of the content panel; the panel must
            ' have at least one child control.
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), System.Windows.Forms.Control).Controls(0), True)
        End Sub
        ''' <summary>
        ''' Expands the filter panel and puts focus on the first filter.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As System.Object, e As System.EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub
        ''' <summary>
        ''' Runs on each client filter change; the four handlers after it share the same body and
        ''' differ only in the name used in their error records.
        ''' </summary>
        Public Sub ClientIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
            Try

                With _cfg.Fields
                    ' The Filter button is allowed only while the data binder accepts the current
                    ' filter values; otherwise it becomes read-only.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Full
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
                    End If
                    ' Clearing the cached data means the grid no longer matches the new filters;
                    ' GetState then reports no data, and RefreshState makes Export read-only.
                    Grid_DATA.CacheItem = Nothing
                    ' During initialisation the content stays as is; once the screen is running,
                    ' old results are hidden until Filter is clicked again.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    ' Called after the cache is cleared, so the export button reflects the
                    ' now-empty cache.
                    RefreshState()
                End With

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "BusinessLogic.vb", "ClientIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "BusinessLogic.vb", "ClientIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Same steps as the client filter handler, run for the service type filter.
        ''' </summary>
        Public Sub ServiceTypeIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
            Try

                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Full
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "BusinessLogic.vb", "ServiceTypeIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "BusinessLogic.vb", "ServiceTypeIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Same steps as the client filter handler, run for the asset type filter.
        ''' </summary>
        Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(sender As System.Object, e As System.EventArgs)
            Try

                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Full
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "BusinessLogic.vb", "AssetTypeIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "BusinessLogic.vb", "AssetTypeIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Same steps as the client filter handler, run when the Is Default check box toggles.
        ''' </summary>
        Public Sub IsDefaultFilterCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
            Try

                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Full
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "BusinessLogic.vb", "IsDefaultFilterCheckBox_ToggleStateChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "BusinessLogic.vb", "IsDefaultFilterCheckBox_ToggleStateChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Same steps as the client filter handler, run when the Is Active check box toggles.
        ''' </summary>
        Public Sub IsActiveFilterCheckBox_ToggleStateChanged(sender As System.Object, e As System.EventArgs)
            Try

                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Full
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "BusinessLogic.vb", "IsActiveFilterCheckBox_ToggleStateChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "BusinessLogic.vb", "IsActiveFilterCheckBox_ToggleStateChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
        ''' <summary>
        ''' Same steps as the client filter handler, run on each text change in the search box.
        ''' </summary>
        Public Sub DBSearchTextFilterTextBox_TextChanged(sender As System.Object, e As System.EventArgs)
            Try

                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Full
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadOnly
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "BusinessLogic.vb", "DBSearchTextFilterTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "BusinessLogic.vb", "DBSearchTextFilterTextBox_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Builds the State from one flag that is True when no cache item exists or its Data is
        ''' empty.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                ' Example: after a filter change sets CacheItem to Nothing, the flag is True
                ' without reading Data; with a cache item whose Data is empty, IsEmpty makes it
                ' True as well.
                Return New State(Grid_DATA.CacheItem Is Nothing OrElse Common.Helpers.GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
            End With
        End Function
        ''' <summary>
        ''' Recomputes the State and rebuilds the state permissions of the grid tab and the export
        ''' button.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    ' Stored in the backing field so other code can read CurrentState without
                    ' building a new State.
                    _currentState = GetState()
                    'Reset the permissions to zero
                    .GridTab.ControlPermissions.ResetState()
                    ' Resetting first clears a ReadOnly left from an earlier call, so Export
                    ' becomes usable again once data is cached.
                    .ExportReportButton.ControlPermissions.ResetState()

                    ' With no grid data there is nothing to export, so only the export button is
                    ' limited; the grid tab stays as reset.
                    If _currentState.HasNoGridData Then
                        .ExportReportButton.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    End If

                    ' Apply runs after the state permission is set, so each control shows the
                    ' combined result of its permissions.
                    .ExportReportButton.ControlPermissions.ApplyPermissionType()

                    .GridTab.ControlPermissions.ApplyPermissionType()

                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "BusinessLogic.vb", "RefreshState")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "BusinessLogic.vb", "RefreshState")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
    End Class

End Namespace
