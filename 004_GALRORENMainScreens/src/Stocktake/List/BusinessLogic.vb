' Handles the events of the stocktake list screen: keyboard shortcuts, the grid's edit button and
' row double-click, the filter panel buttons, and changes to each filter control. All of them work
' through the Configuration passed to the constructor and through Grid_DATA.CacheItem, which every
' filter change and both filter buttons set to Nothing so the next refresh rebuilds the grid. A
' filter change recomputes whether the Filter button is allowed, clears the cache and, once the
' screen is initialised, hides the results until Filter is clicked again. The Filter button checks
' the date range, sets IsFilterButtonClicked and calls _cfg.Refresh. Clear resets the controls and
' refreshes with that flag off.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Base

Namespace Stocktake.List
    Public Class BusinessLogic

#Region "Declarations"

        ''' <summary>
        ''' The screen configuration gives access to the fields, the data binder, the initialisation
        ''' and filter flags and the abort state. Every handler here reads or changes it, so it is
        ''' set once in the constructor and never replaced.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#End Region

#Region "Constructors"

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

        ''' <summary>
        ''' Opens the details screen with empty spawn parameters. Because no StocktakeID is set, the
        ''' details screen opens for a new stocktake, whereas the grid's edit button passes the ID
        ''' of the row.
        ''' </summary>
        Public Sub ADDSTOCKTAKEBUTTON_Click(sender As Object, e As EventArgs)
            Dim fields = _cfg.Fields

            Dim p As New Details.SpawnParameters
            App.MainForm.OpenScreen(GetType(Details.Configuration), p, False)
        End Sub

#Region "Control Permissions"

        ''' <summary>
        ''' Dispatches the screen's keyboard shortcuts. Each matched key returns at once, so no
        ''' later branch is checked for it. Any exception marks the screen for abort, and the
        ''' Finally block then reports a critical error.
        ''' </summary>
        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
            Try
                Dim fields = _cfg.Fields

                ' F11 and Alt+C are matched only to stop processing here; this handler takes no
                ' action for them.
                If e.KeyCode = Keys.F11 Then
                    Return
                End If

                If e.Alt And e.KeyCode = Keys.C Then
                    Return
                End If

                ' A zero width for the expanded filter panel column means the panel is collapsed.
                ' In that case F4 highlights the expand button; otherwise it highlights the
                ' collapse button.
                If e.KeyCode = Keys.F4 Then
                    'Display the expand/collapse buttons
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
                    Return
                End If

                ' Alt+F acts only when the Filter button's current permission is Full. The change
                ' handlers below move that permission between Full and Denied according to
                ' Filters_IsValid. The button is selected first so focus matches a mouse click,
                ' and the click handler is called with Nothing arguments because it reads neither
                ' argument.
                If e.Alt And e.KeyCode = Keys.F Then
                    If fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                        fields.FilterPanelFilterButton.Select()
                        _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                    Return
                End If

                ' Alt+L follows the same pattern as Alt+F, selecting the Clear button and calling
                ' its handler only when that button's permission is Full.
                If e.Alt And e.KeyCode = Keys.L Then
                    If fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Full Then
                        fields.FilterPanelClearButton.Select()
                        _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If
                    Return
                End If


            Catch cacheEx As GALROREN.Common.Structures.ScreenDataException
                ' A ScreenDataException carries its own parameter text and user-facing message,
                ' which are passed on. Any other exception is passed on with no extra details.
                _cfg.SetAbortAndClose(cacheEx, cacheEx.Message, cacheEx.ParameterText, cacheEx.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally
                ' This runs whether or not an exception occurred here, so an abort flagged earlier
                ' on the configuration is also reported at this point.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region "Grid Methods"

        ''' <summary>
        ''' Initialises the grid on first use, then reloads it only when needed rather than on every
        ''' tab visit.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

            'the grids must be refreshed if it is the very first screen load

            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If

            ' A reload happens when the screen is not yet initialised, when the grid is marked
            ' dirty, or when Grid_DATA is not valid. For example, after a filter change has set
            ' Grid_DATA.CacheItem to Nothing, a later tab visit takes this branch. After the
            ' reload the grid's dependency permission is set to Full.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Grid()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Full
            End If


        End Sub

        ''' <summary>
        ''' Handles buttons inside grid rows, identified by the column name. A row with no
        ''' StocktakeID value opens nothing.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)

            Dim fields = _cfg.Fields

            Select Case buttonName

                Case fields.Grid_Columns.EditStocktakeButton.Name

                    If row.Value(Fields.Grid_Columns.StocktakeID) IsNot Nothing Then

                        ' The row's StocktakeID goes into the spawn parameters, so the details
                        ' screen opens on that existing stocktake.
                        Dim spawnParams As New Details.SpawnParameters With {.StocktakeID = row.Value(Fields.Grid_Columns.StocktakeID)}
                        App.MainForm.OpenScreen(GetType(Details.Configuration), spawnParams, False)

                    End If

            End Select

        End Sub
        ''' <summary>
        ''' A double-click acts as a click on the edit button, but only in two cases. The button's
        ''' permission must be Full, or it must be Restricted while the button is neither a data
        ''' action nor modal. In every other case the double-click is ignored.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
            Dim fields = _cfg.Fields

            If (fields.Grid_Columns.EditStocktakeButton.ControlPermissions.CurrentPermissionType = PermissionType.Full) OrElse (fields.Grid_Columns.EditStocktakeButton.ControlPermissions.CurrentPermissionType = PermissionType.Restricted AndAlso
            fields.Grid_Columns.EditStocktakeButton.IsDataAction = False AndAlso
            fields.Grid_Columns.EditStocktakeButton.ControlPermissions.IsModal = False) Then

                ' Reusing the button handler keeps the double-click on the same path and the same
                ' ID checks as a click on the edit button.
                Grid_ButtonClick(sender, fields.Grid_Columns.EditStocktakeButton.Name, row)
            End If

        End Sub
#End Region

#Region "Filter Button Methods"

        ''' <summary>
        ''' Validates the filters, then either shows all errors in one message or refreshes the
        ''' screen with the filters applied.
        ''' </summary>
        Public Sub FilterButton_Click(sender As Object, e As EventArgs)
            Dim fields = _cfg.Fields

            Dim errorMessages As New List(Of String)

            ' Example: From 10/03/2024 and To 01/03/2024 adds this error, so a message is shown
            ' and no refresh happens.
            If fields.DateFromFilterDatePicker.Value > fields.DateToFilterDatePicker.Value Then
                errorMessages.Add("'Stocktake Date From' cannot be after 'Stocktake Date To'")
            End If

            If errorMessages.Count > 0 Then
                ' Errors are collected in a list and joined with line breaks, so further checks
                ' can add their own lines to the same message.
                MessageBoxHelper.ShowOK(String.Join(vbNewLine, errorMessages), False)
            Else
                ' Clearing the cache before refreshing makes the grid reload with the current
                ' filters instead of reusing earlier rows. The flag records that the user asked
                ' for the results.
                Grid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End If
        End Sub

        ''' <summary>
        ''' Resets every filter to its default value and refreshes the screen. The status filter
        ''' resets to 1 rather than to empty, while all other filters become empty.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
            Dim fields = _cfg.Fields
            Grid_DATA.CacheItem = Nothing
            ' Replacing the spawn parameters drops any values the screen was opened with, so they
            ' are not applied again on refresh.
            _cfg.SpawnParameters = New SpawnParameters
            fields.StocktakeRefFilterTextBox.Value = Nothing
            fields.LocationIDFilterComboBox.SelectedValue = Nothing
            fields.StocktakeTypeIDFilterComboBox.SelectedValue = Nothing
            fields.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
            fields.StocktakeStatusIDFilterComboBox.SelectedValue = 1
            fields.DateFromFilterDatePicker.Value = Nothing
            fields.DateToFilterDatePicker.Value = Nothing
            ' The flag is cleared before the refresh, so this refresh is not treated as an
            ' explicit filter request.
            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()
        End Sub

        ''' <summary>
        ''' Collapses the filter panel, then moves focus to the first control of the content panel
        ''' so the keyboard does not stay on hidden filters.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls.Item(0), True)
        End Sub

        ''' <summary>
        ''' Expands the filter panel and puts focus on the first filter control.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' Every filter change handler follows this pattern. It sets the Filter button's modal
        ''' permission from Filters_IsValid, clears the cached grid data, and, once the screen is
        ''' initialised, clears the filter flag and hides the content panel. The results shown then
        ''' never disagree with the filters on screen.
        ''' </summary>
        Public Sub StocktakeRefFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                Dim fields = _cfg.Fields

                'Set the control permissions for the filter button, based on the validity of the filter controls
                If _cfg.DataBinder.Filters_IsValid Then
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Denied
                End If

                'Clear the Grid so that the whole grid is refreshed when InitialGridStates is called
                Grid_DATA.CacheItem = Nothing

                ' Before initialisation these steps are skipped, so filter values set while the
                ' screen loads leave the flag and the panel visibility unchanged.
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            Catch cacheEx As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(cacheEx, cacheEx.Message, cacheEx.ParameterText, cacheEx.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Follows the shared filter change pattern, and also copies the selected location into
        ''' FilterAutoPopulateHelper.LocationID.
        ''' </summary>
        Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Dim fields = _cfg.Fields

                'Set the control permissions for the filter button, based on the validity of the filter controls
                If _cfg.DataBinder.Filters_IsValid Then
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Denied
                End If

                'Dependent objects reading this object need this updated to set their control permissions accordingly
                FilterAutoPopulateHelper.LocationID = fields.LocationIDFilterComboBox.SelectedValue

                'Clear the Grid so that the whole grid is refreshed when InitialGridStates is called
                Grid_DATA.CacheItem = Nothing

                ' As in the other handlers, hiding the content panel is done only after
                ' initialisation.
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            Catch cacheEx As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(cacheEx, cacheEx.Message, cacheEx.ParameterText, cacheEx.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same pattern for the stocktake type filter: permission check, cache clear, and results
        ''' hidden once the screen is initialised.
        ''' </summary>
        Public Sub StocktakeTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Dim fields = _cfg.Fields

                'Set the control permissions for the filter button, based on the validity of the filter controls
                If _cfg.DataBinder.Filters_IsValid Then
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Denied
                End If

                'Clear the Grid so that the whole grid is refreshed when InitialGridStates is called
                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            Catch cacheEx As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(cacheEx, cacheEx.Message, cacheEx.ParameterText, cacheEx.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' Same pattern for the consignment client filter. Unlike the location filter, it does not
        ''' update FilterAutoPopulateHelper.
        ''' </summary>
        Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Dim fields = _cfg.Fields


                'Set the control permissions for the filter button, based on the validity of the filter controls
                If _cfg.DataBinder.Filters_IsValid Then
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Denied
                End If

                'Clear the Grid so that the whole grid is refreshed when InitialGridStates is called
                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            Catch cacheEx As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(cacheEx, cacheEx.Message, cacheEx.ParameterText, cacheEx.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' Same pattern for the status filter. Resetting this filter to 1 in
        ''' ClearFilterButton_Click changes the same control.
        ''' </summary>
        Public Sub StocktakeStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                Dim fields = _cfg.Fields

                'Set the control permissions for the filter button, based on the validity of the filter controls
                If _cfg.DataBinder.Filters_IsValid Then
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Denied
                End If

                'Clear the Grid so that the whole grid is refreshed when InitialGridStates is called
                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            Catch cacheEx As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(cacheEx, cacheEx.Message, cacheEx.ParameterText, cacheEx.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' Same pattern for the start date. The From/To order is checked only when Filter is
        ''' clicked, not here.
        ''' </summary>
        Public Sub DateFromFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                Dim fields = _cfg.Fields

                'Set the control permissions for the filter button, based on the validity of the filter controls
                If _cfg.DataBinder.Filters_IsValid Then
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Denied
                End If

                'Clear the Grid so that the whole grid is refreshed when InitialGridStates is called
                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            Catch cacheEx As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(cacheEx, cacheEx.Message, cacheEx.ParameterText, cacheEx.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub


        ''' <summary>
        ''' Same pattern for the end date filter.
        ''' </summary>
        Public Sub DateToFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                Dim fields = _cfg.Fields

                'Set the control permissions for the filter button, based on the validity of the filter controls
                If _cfg.DataBinder.Filters_IsValid Then
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Full
                Else
                    fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Denied
                End If

                'Clear the Grid so that the whole grid is refreshed when InitialGridStates is called
                Grid_DATA.CacheItem = Nothing

                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If

            Catch cacheEx As GALROREN.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(cacheEx, cacheEx.Message, cacheEx.ParameterText, cacheEx.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' When focus leaves the start date, a date outside the picker's range is reported with the
        ''' bound formatted as dd/MM/yyyy, and the value is cleared.
        ''' </summary>
        Public Sub DateFromFilterDatePicker_Leave(sender As Object, e As EventArgs)
            Dim fields = _cfg.Fields

            ' Example: with MinValue 01/01/2000, a typed 15/06/1999 shows "cannot be before
            ' 01/01/2000" and clears the value.
            If fields.DateFromFilterDatePicker.Value IsNot Nothing AndAlso
                fields.DateFromFilterDatePicker.Value < fields.DateFromFilterDatePicker.MinValue Then

                MessageBoxHelper.ShowOK($"'Stocktake Date From' cannot be before {fields.DateFromFilterDatePicker.MinValue:dd/MM/yyyy}", False)
                fields.DateFromFilterDatePicker.Value = Nothing
            End If

            ' If the first check cleared the value, the IsNot Nothing guard skips this one, so at
            ' most one message is shown.
            If fields.DateFromFilterDatePicker.Value IsNot Nothing AndAlso
                fields.DateFromFilterDatePicker.Value > fields.DateFromFilterDatePicker.MaxValue Then

                MessageBoxHelper.ShowOK($"'Stocktake Date From' cannot be after {fields.DateFromFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
                fields.DateFromFilterDatePicker.Value = Nothing
            End If

        End Sub

        ''' <summary>
        ''' Applies the same range checks to the end date, each with its own message and the value
        ''' cleared.
        ''' </summary>
        Public Sub DateToFilterDatePicker_Leave(sender As Object, e As EventArgs)
            Dim fields = _cfg.Fields

            If fields.DateToFilterDatePicker.Value IsNot Nothing AndAlso
                fields.DateToFilterDatePicker.Value < fields.DateToFilterDatePicker.MinValue Then

                MessageBoxHelper.ShowOK($"'Stocktake Date To' cannot be before {fields.DateToFilterDatePicker.MinValue:dd/MM/yyyy}", False)
                fields.DateToFilterDatePicker.Value = Nothing
            End If

            ' If the value was cleared just above, this check is skipped, so the user sees one
            ' message at most.
            If fields.DateToFilterDatePicker.Value IsNot Nothing AndAlso
                fields.DateToFilterDatePicker.Value > fields.DateToFilterDatePicker.MaxValue Then

                MessageBoxHelper.ShowOK($"'Stocktake Date To' cannot be after {fields.DateToFilterDatePicker.MaxValue:dd/MM/yyyy}", False)
                fields.DateToFilterDatePicker.Value = Nothing
            End If

        End Sub

#End Region

    End Class

End Namespace
