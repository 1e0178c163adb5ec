Imports RalnoRo.WinForms.Constants
Imports GALROREN.Common.Constants
Imports GALROREN.Common.Enums
Imports GALROREN.Common.DAL.Silos
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.Reporting.Interfaces
Imports GALROREN.Common.Reports.ClientInvoice
Imports GALROREN.Common.Helpers.DateTimeExtensionMethods
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Reports.PurchaseOrder_SalesReport
Imports GALROREN.Common.Helpers.APSV
Imports RalnoRo.WinForms.Controls.ComboBoxes

Namespace ClientInvoice.List
    ''' <summary>
    ''' Event handlers for the client invoice list screen. It also holds the invoice-reference
    ''' "super filter" state: while the reference box has text, every other filter is cleared and
    ''' locked, and its earlier value is kept so it can be put back.
    ''' </summary>
    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' True from the moment the reference box goes from empty to non-empty until it is empty
        ''' again or ResetSuperFilterValues runs. It makes sure the snapshot below is taken only on
        ''' that first change, not on every keystroke.
        ''' </summary>
        Private _isInvoiceRefSuperFilterActive As Boolean
        ''' <summary>
        ''' Snapshot of each other filter, taken when the reference box first gets text and written
        ''' back when it is emptied. Each stays Nothing until the first snapshot, and
        ''' ResetSuperFilterValues sets it back to Nothing.
        ''' </summary>
        Private _ClientIDLockValue As System.Nullable(Of System.Int32)
        Private _InvoiceTypeIDLockValue As System.Nullable(Of System.Int32)
        Private _ClientInvoiceGroupTypeIDLockValue As System.Nullable(Of System.Int32)
        Private _SalesOrderIDLockValue As System.Nullable(Of System.Int32)
        Private _ClientInvoiceGroupIDLockValue As System.Nullable(Of System.Int32)
        Private _FilterInvoiceStatusIDLockValue As System.Nullable(Of System.Int32)
        Private _StatementDateFromLockValue As System.Nullable(Of Date)
        Private _StatementDateToLockValue As System.Nullable(Of Date)
        Private _InvoiceDateFromLockValue As System.Nullable(Of Date)
        Private _InvoiceDateToLockValue As System.Nullable(Of Date)

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Public Sub ADDCLIENTINVOICE_SALESORDERBUTTON_Click(sender As Object, e As System.EventArgs)
            With _cfg.Fields

                'Add ClientInvoice_SalesOrder
                Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.ClientInvoice_SalesOrder.Editor.Configuration),
                                                                           New Screens.ClientInvoice_SalesOrder.Editor.SpawnParameters)
                ' Refresh also runs on Cancel when HasRowVersionValidation is set, so a cancelled
                ' dialog can still reload the list. Focus moves to the first filter only on OK.
                If screenResult.Result <> System.Windows.Forms.DialogResult.Cancel OrElse screenResult.HasRowVersionValidation Then _cfg.Refresh()
                If screenResult.Result = System.Windows.Forms.DialogResult.OK Then _cfg.SelectFirstFilter()

            End With
        End Sub

        Public Sub ADDCLIENTINVOICE_CLIENTINVOICEGROUPBUTTON_Click(sender As Object, e As System.EventArgs)
            With _cfg.Fields

                'Add ClientInvoice_ClientInvoiceGroup
                Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.ClientInvoice_ClientInvoiceGroup.Editor.Configuration),
                                                                           New Screens.ClientInvoice_ClientInvoiceGroup.Editor.SpawnParameters)
                ' Same rule as the sales order add button: refresh unless cancelled without
                ' row-version validation, and refocus the filters only on OK.
                If screenResult.Result <> System.Windows.Forms.DialogResult.Cancel OrElse screenResult.HasRowVersionValidation Then _cfg.Refresh()
                If screenResult.Result = System.Windows.Forms.DialogResult.OK Then _cfg.SelectFirstFilter()

            End With
        End Sub

        Public Sub ADDCLIENTINVOICE_MANUALBUTTON_Click(sender As Object, e As System.EventArgs)
            With _cfg.Fields

                ' Unlike the other add buttons, this one does not refresh the list. If the editor
                ' was not cancelled and returned an ID, the new invoice opens in the Details
                ' screen. With no ID, nothing else happens.
                Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.ClientInvoice_Manual.Editor.Configuration),
                                                                           New Screens.ClientInvoice_Manual.Editor.SpawnParameters)
                With CType(screenResult.Fields, Screens.ClientInvoice_Manual.Editor.Fields)
                    If screenResult.Result <> System.Windows.Forms.DialogResult.Cancel Then
                        If .ClientInvoiceID.HasValue Then
                            'Edit the Client Invoice we just added
                            Dim newClientInvoiceID = .ClientInvoiceID
                            MainForm.OpenScreen(GetType(GALROREN.Main.Screens.ClientInvoice.Details.Configuration),
                                            New GALROREN.Main.Screens.ClientInvoice.Details.SpawnParameters With {.ClientInvoiceID = newClientInvoiceID}, False)
                        End If
                    End If
                End With
            End With
        End Sub

        Public Sub ClientInvoice_RefreshButton_Click(sender As Object, e As System.EventArgs)
            With _cfg.Fields
                Try
                    ' The work is done by CustomMethods. Any exception is only logged, so the user
                    ' sees nothing if it fails.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.ClientInvoice_RefreshButton_Click(sender, e)
                    If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                Catch ex As System.Exception
                    MainForm.LogCustomMethodException(ex)
                End Try
            End With
        End Sub

        Public Sub ExportToExcelButton_Click(sender As Object, e As System.EventArgs)
            With _cfg.Fields
                Try
                    ' Reads the live filter controls, not the values last used to load the grid.
                    ' The sales order is passed as the stored ID (.SalesOrderID), not the
                    ' selector's display text. The arguments are positional, so their order must
                    ' match the Report constructor.
                    Dim reportHelper = New ReportHelper(New GALROREN.Common.Reports.ClientInvoice.Excel.Report(.InvoiceRefFilterTextBox.Value, .ClientIDFilterComboBox.SelectedValue, .InvoiceTypeIDFilterComboBox.SelectedValue, .ClientInvoiceGroupTypeIDFilterComboBox.SelectedValue, .SalesOrderID, .ClientInvoiceGroupIDFilterComboBox.SelectedValue, .FilterInvoiceStatusIDFilterComboBox.SelectedValue, .StatementDateFromFilterDatePicker.Value, .StatementDateToFilterDatePicker.Value, .InvoiceDateFromFilterDatePicker.Value, .InvoiceDateToFilterDatePicker.Value))
                    If Not reportHelper.OpenAsExcel Then MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
                Catch ex As GALROREN.Common.Structures.CacheItemException
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                    Exit Sub
                Catch ex As System.Exception
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(ex.Message)
                    Exit Sub 'Message Shown
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Screen-level keyboard shortcuts. Any exception closes the screen through
        ''' SetAbortAndClose and the Finally block.
        ''' </summary>
        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
            Try

                With _cfg
                    'F1 is reserved for the HelpButton
                    If e.KeyCode = System.Windows.Forms.Keys.F1 Then Exit Sub

                    'AltC is reserved for the ConfigDrawer
                    If e.Alt And e.KeyCode = System.Windows.Forms.Keys.C Then Exit Sub

                    'If F4 is pressed then Expand or Collapse the FilterPanel
                    If e.KeyCode = System.Windows.Forms.Keys.F4 Then
                        ' A width of 0 for the expanded filter panel column means the panel is
                        ' collapsed, so F4 highlights the expand button; otherwise it highlights
                        ' the collapse button.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Exit Sub
                    End If

                    'ALT+F Refreshes the filtered result
                    If e.Alt And e.KeyCode = System.Windows.Forms.Keys.F Then
                        ' The shortcut honours the Filter button's permission. Without Normal
                        ' permission the key does nothing, and Exit Sub still stops further
                        ' checks.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal Then
                            ' Selecting the button first moves focus off the current filter
                            ' control, so its Leave handler (such as the date range checks below)
                            ' runs before filtering.
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If

                    'ALT+L Clears the filter
                    If e.Alt And e.KeyCode = System.Windows.Forms.Keys.L Then
                        ' Same permission rule as ALT+F, applied to the Clear button.
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Exit Sub
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)
                Exit Sub
            Finally 'Place any cleanup code here that should ALWAYS run
                'Abort just closes the screen, Rollback rolls back all changes made so far in this screen's context
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub RefreshGrids_GridTab(sender As Object, e As System.EventArgs)
            With _cfg
                ' The grid is initialised lazily, on the first refresh of its tab.
                If Not .Fields.Grid.IsInitialised Then .Fields.Grid.Initialise()
                ' Setting Grid_DATA.CacheItem to Nothing in the filter handlers is what sends a
                ' later refresh into this reload branch.
                If Not .IsInitialised OrElse .Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
                    .DataBinder.Refresh_Grid()
                    ' The grid is marked usable only after its data has been bound.
                    .Fields.Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                End If
            End With
        End Sub

#Region "Grid Events"

        ''' <summary>
        ''' Handles buttons inside grid rows. Only GRID_EDITCLIENTINVOICEBUTTON is acted on; any
        ''' other name does nothing.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                Select Case buttonName
                    'Place code to handle self-selecting button events here
                    Case "GRID_EDITCLIENTINVOICEBUTTON"
                        ' Rows with no ClientInvoiceID are ignored rather than opening Details
                        ' with an empty ID.
                        If row.Value(Fields.Grid_Columns.ClientInvoiceID) IsNot Nothing Then
                            ' Edit ClientInvoice.Details screen
                            App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.ClientInvoice.Details.Configuration),
                                           New GALROREN.Main.Screens.ClientInvoice.Details.SpawnParameters With {.ClientInvoiceID = row.Value(Fields.Grid_Columns.ClientInvoiceID)}, False)
                        End If
                End Select
            End With
        End Sub

        ''' <summary>
        ''' A double-click counts as pressing the edit button, but only when that button could be
        ''' used.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                'Place a Select case in here to select which column button to press
                'when a user DoubleClicks on the Grid Row

                If Fields.Grid_Columns.EditClientInvoiceButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal OrElse
               (Fields.Grid_Columns.EditClientInvoiceButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly AndAlso Not Fields.Grid_Columns.EditClientInvoiceButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditClientInvoiceButton.ControlPermissions.IsModal) Then
                    Grid_ButtonClick(sender, "GRID_EDITCLIENTINVOICEBUTTON", row)
                End If

            End With
        End Sub

#End Region 'Grid Events

#Region "Panel Filter Events"

        'Performs additional validation before activating the Filter Panel's Filter Button
        Public Sub FilterButton_Click(sender As Object, e As System.EventArgs)
            With _cfg.Fields

                ' All validation messages are collected and shown together in one box.
                Dim errors As New List(Of String)

                'Put any additional Filter validations that prevents the screen reloading here

                If (.StatementDateFromFilterDatePicker.Value > .StatementDateToFilterDatePicker.Value) = True Then
                    errors.Add("'Statement Date From' cannot be after 'Statement Date To'")
                End If

                If (.InvoiceDateFromFilterDatePicker.Value > .InvoiceDateToFilterDatePicker.Value) = True Then
                    errors.Add("'Invoice Date From' cannot be after 'Invoice Date To'")
                End If

                ' On any error the grid is neither cleared nor refreshed, and the current results
                ' stay as they are.
                If errors.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors))
                    Exit Sub
                End If

                'The Grid's CacheItem is invalid so it will reload
                Grid_DATA.CacheItem = Nothing

                ' Set before Refresh. Every filter change handler sets it back to False.
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' Resets every filter and reloads. The order of steps matters because clearing some
        ''' controls fires their change handlers.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As Object, e As System.EventArgs)
            With _cfg.Fields

                'Force a Filter Read
                Grid_DATA.CacheItem = Nothing

                ' The parameters the screen was opened with are replaced by fresh ones as part of
                ' the clear.
                _cfg.SpawnParameters = New SpawnParameters

                ' Must run before the reference box is cleared. If that clear fires
                ' InvoiceRefFilterTextBox_TextChanged, the restore then writes these emptied lock
                ' values back, not stale ones.
                ResetSuperFilterValues()

                .InvoiceRefFilterTextBox.Value = Nothing
                ' Clearing the client may fire its change handler, which also clears the sales
                ' order and the invoice group list.
                .ClientIDFilterComboBox.SelectedValue = Nothing
                .InvoiceTypeIDFilterComboBox.SelectedValue = Nothing
                .ClientInvoiceGroupTypeIDFilterComboBox.SelectedValue = Nothing
                .SalesOrderID = Nothing
                .SalesOrderIDFilterSelector.Value = Nothing
                .ClientInvoiceGroupIDFilterComboBox.SelectedValue = Nothing
                ' The status filter resets to -2, not Nothing. It is set after the reference box
                ' is cleared so the restore in its TextChanged handler cannot overwrite it.
                .FilterInvoiceStatusIDFilterComboBox.SelectedValue = -2
                .StatementDateFromFilterDatePicker.Value = Nothing
                .StatementDateToFilterDatePicker.Value = Nothing
                .InvoiceDateFromFilterDatePicker.Value = Nothing
                .InvoiceDateToFilterDatePicker.Value = Nothing
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub


#End Region 'Panel Filter Events

#Region "Panel Expand/Collapse Events"

        Public Sub CollapseFilterButton_Click(sender As Object, e As System.EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            ' Focus goes to the first control of the content panel. This assumes that panel holds
            ' at least one control.
            _cfg.SelectNextControl((_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL).Controls(0)), True)
        End Sub

        Public Sub ExpandFilterButton_Click(sender As Object, e As System.EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

#End Region 'Panel Expand/Collapse Events

#Region "CloudControls Events"
        'FilterPanel bound controls events are placed in the correctly named Regions

#Region "FilterPanel Events"

        ''' <summary>
        ''' Opens the sales order selector limited to the selected client. Its button is only
        ''' enabled while a client is chosen.
        ''' </summary>
        Public Sub SalesOrderIDFilterSelector_Button_Click(sender As Object, e As System.EventArgs)
            With _cfg.Fields
                Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.SalesOrder.Selector.Configuration), New GALROREN.Main.Screens.SalesOrder.Selector.SpawnParameters With {.Main_ConsignmentClientID = _cfg.Fields.ClientIDFilterComboBox.SelectedValue, .SalesOrderID = Nothing})
                ' Cancel leaves the current sales order filter as it was.
                If screenResult.Result = System.Windows.Forms.DialogResult.Cancel Then Exit Sub
                Dim selectorFields = CType(screenResult.Fields, GALROREN.Main.Screens.SalesOrder.Selector.Fields)
                ' The ID used for filtering and export is kept in Fields.SalesOrderID. The
                ' selector shows only the display name.
                .SalesOrderID = selectorFields.SalesOrderID
                .SalesOrderIDFilterSelector.Value = selectorFields.SalesOrderFullName
            End With
        End Sub

#Region "Filter Events InvoiceRefFilterTextBox"

        ''' <summary>
        ''' Drives the invoice-reference super filter. The empty-to-full change saves and locks the
        ''' other filters; full-to-empty puts them back and unlocks them.
        ''' </summary>
        Public Sub InvoiceRefFilterTextBox_TextChanged(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields

                    'Invalidate (ie clear out) the current filter results when a filter value changes
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    If .InvoiceRefFilterTextBox.Value Is Nothing Then
                        _isInvoiceRefSuperFilterActive = False
                        'InvoiceRefFilterTextBox is EMPTY

                        .ClientIDFilterComboBox.SelectedValue = _ClientIDLockValue
                        .InvoiceTypeIDFilterComboBox.SelectedValue = _InvoiceTypeIDLockValue
                        .ClientInvoiceGroupTypeIDFilterComboBox.SelectedValue = _ClientInvoiceGroupTypeIDLockValue
                        ' Only the ID is put back here; the selector text is rebuilt at
                        ' SalesOrderIDFilterSelector_SetDisplayValue below.
                        .SalesOrderID = _SalesOrderIDLockValue
                        .ClientInvoiceGroupIDFilterComboBox.SelectedValue = _ClientInvoiceGroupIDLockValue
                        .FilterInvoiceStatusIDFilterComboBox.SelectedValue = _FilterInvoiceStatusIDLockValue
                        .StatementDateFromFilterDatePicker.Value = _StatementDateFromLockValue
                        .StatementDateToFilterDatePicker.Value = _StatementDateToLockValue
                        .InvoiceDateFromFilterDatePicker.Value = _InvoiceDateFromLockValue
                        .InvoiceDateToFilterDatePicker.Value = _InvoiceDateToLockValue

                        ' Lifts only the super-filter lock. Dependency permissions, such as the
                        ' group combo needing a client, still apply on their own.
                        .ClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                        .InvoiceTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                        .ClientInvoiceGroupTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                        .SalesOrderIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                        .SalesOrderIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                        .ClientInvoiceGroupIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                        .FilterInvoiceStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                        .StatementDateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                        .StatementDateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                        .InvoiceDateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                        .InvoiceDateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                    Else
                        ' Later keystrokes skip this block. Without the guard, the second
                        ' keystroke would save the already-cleared values and lose what the user
                        ' had set.
                        If _isInvoiceRefSuperFilterActive = False Then
                            _isInvoiceRefSuperFilterActive = True
                            'InvoiceRefFilterTextBox is EMPTY to FULL
                            _ClientIDLockValue = .ClientIDFilterComboBox.SelectedValue
                            _InvoiceTypeIDLockValue = .InvoiceTypeIDFilterComboBox.SelectedValue
                            _ClientInvoiceGroupTypeIDLockValue = .ClientInvoiceGroupTypeIDFilterComboBox.SelectedValue
                            _SalesOrderIDLockValue = .SalesOrderID
                            _ClientInvoiceGroupIDLockValue = .ClientInvoiceGroupIDFilterComboBox.SelectedValue
                            _FilterInvoiceStatusIDLockValue = .FilterInvoiceStatusIDFilterComboBox.SelectedValue
                            _StatementDateFromLockValue = .StatementDateFromFilterDatePicker.Value
                            _StatementDateToLockValue = .StatementDateToFilterDatePicker.Value
                            _InvoiceDateFromLockValue = .InvoiceDateFromFilterDatePicker.Value
                            _InvoiceDateToLockValue = .InvoiceDateToFilterDatePicker.Value

                            .ClientIDFilterComboBox.SelectedValue = Nothing
                            .InvoiceTypeIDFilterComboBox.SelectedValue = Nothing
                            .ClientInvoiceGroupTypeIDFilterComboBox.SelectedValue = Nothing
                            .SalesOrderID = Nothing
                            .ClientInvoiceGroupIDFilterComboBox.SelectedValue = Nothing
                            ' The status is cleared to Nothing here, whereas the Clear button sets
                            ' -2. Emptying the box puts back whatever it held before.
                            .FilterInvoiceStatusIDFilterComboBox.SelectedValue = Nothing
                            .StatementDateFromFilterDatePicker.Value = Nothing
                            .StatementDateToFilterDatePicker.Value = Nothing
                            .InvoiceDateFromFilterDatePicker.Value = Nothing
                            .InvoiceDateToFilterDatePicker.Value = Nothing

                            .ClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                            .InvoiceTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                            .ClientInvoiceGroupTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                            .SalesOrderIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                            ' The selector button is Disabled rather than ReadOnly like the other
                            ' filters, so no sales order can be picked while locked.
                            .SalesOrderIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                            .ClientInvoiceGroupIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                            .FilterInvoiceStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                            .StatementDateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                            .StatementDateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                            .InvoiceDateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                            .InvoiceDateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                        End If

                    End If

                    ' Both branches change only .SalesOrderID, so the selector text is rebuilt
                    ' from it here.
                    _cfg.DataBinder.SalesOrderIDFilterSelector_SetDisplayValue()

                    'Invalidate (ie clear out) the results for all Tabs when the Filter Criteria changes
                    Grid_DATA.CacheItem = Nothing

                    'Hide the (expanded) ContentPanel if we have already loaded it (once) and then clicked the Filter Clear Button
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Exit Sub
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)
                Exit Sub
            Finally 'Place any cleanup code here that should ALWAYS run
                'Abort just closes the screen, Rollback rolls back all changes made so far in this screen's context
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region 'Filter Events InvoiceRefFilterTextBox


#Region "Filter Events ClientIDFilterComboBox"

        ''' <summary>
        ''' A client change resets everything that depends on the client: the sales order, the
        ''' selector button and the invoice group list.
        ''' </summary>
        Public Sub ClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields

                    'Invalidate (ie clear out) the current filter results when a filter value changes
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    ' The sales order is always dropped, because it was chosen from orders limited
                    ' to the previous client.
                    .SalesOrderID = Nothing
                    .SalesOrderIDFilterSelector.Value = Nothing

                    'Enable SalesOrderID filter selector button
                    If .ClientIDFilterComboBox.SelectedValue.HasValue Then
                        .SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                    Else
                        .SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    ' The group is cleared before the list is reloaded, so a group from another
                    ' client cannot stay selected.
                    .ClientInvoiceGroupIDFilterComboBox.SelectedValue = Nothing
                    'Fill ClientInvoiceGroupIDFilterComboBox filter combo box depends on ClientID filter combo box
                    If .ClientIDFilterComboBox.SelectedValue.HasValue Then
                        'DATA: Fill dependent filter combo box on the Filters Tab
                        FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM = APSV.DataLayer.ClientInvoiceGroup.Get(.ClientIDFilterComboBox.SelectedValue, False)
                        'Validate that the search succeeded, if not throw an error
                        If Not FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM)
                        'DATA BIND: Fill dependent filter combo box on the Filter Panel
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                        ' Events are suppressed while the combo is filled, so loading the list
                        ' does not fire ClientInvoiceGroupIDFilterComboBox_SelectedValueChanged.
                        .ClientInvoiceGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPID, GALROREN.Common.DAL.Silos.ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPNAME)
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                        .ClientInvoiceGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                    Else
                        ' With no client the group list is emptied and made read-only, since
                        ' groups are loaded per client.
                        .ClientInvoiceGroupIDFilterComboBox.Clear()
                        .ClientInvoiceGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
                    End If

                    'Invalidate (ie clear out) the results for all Tabs when the Filter Criteria changes
                    Grid_DATA.CacheItem = Nothing

                    'Hide the (expanded) ContentPanel if we have already loaded it (once) and then clicked the Filter Clear Button
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Exit Sub
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)
                Exit Sub
            Finally 'Place any cleanup code here that should ALWAYS run
                'Abort just closes the screen, Rollback rolls back all changes made so far in this screen's context
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region 'Filter Events ClientIDFilterComboBox

#End Region 'FilterPanel Events
#End Region   'CloudControls Events 

#Region "InvoiceTypeIDFilterComboBox"

        ''' <summary>
        ''' Same pattern as the other plain filter handlers: recheck the Filter button, drop the
        ''' cached grid result, and hide the content panel once the screen is initialised.
        ''' </summary>
        Public Sub InvoiceTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields

                    'Invalidate (ie clear out) the current filter results when a filter value changes
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    'Invalidate (ie clear out) the results for all Tabs when the Filter Criteria changes
                    Grid_DATA.CacheItem = Nothing

                    'Hide the (expanded) ContentPanel if we have already loaded it (once) and then clicked the Filter Clear Button
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Exit Sub
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)
                Exit Sub
            Finally 'Place any cleanup code here that should ALWAYS run
                'Abort just closes the screen, Rollback rolls back all changes made so far in this screen's context
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region 'Filter Events InvoiceTypeIDFilterComboBox 

#Region "ClientInvoiceGroupTypeIDFilterComboBox"

        ''' <summary>
        ''' Same pattern as InvoiceTypeIDFilterComboBox_SelectedValueChanged.
        ''' </summary>
        Public Sub ClientInvoiceGroupTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields

                    'Invalidate (ie clear out) the current filter results when a filter value changes
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    'Invalidate (ie clear out) the results for all Tabs when the Filter Criteria changes
                    Grid_DATA.CacheItem = Nothing

                    'Hide the (expanded) ContentPanel if we have already loaded it (once) and then clicked the Filter Clear Button
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Exit Sub
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)
                Exit Sub
            Finally 'Place any cleanup code here that should ALWAYS run
                'Abort just closes the screen, Rollback rolls back all changes made so far in this screen's context
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region 'Filter Events ClientInvoiceGroupTypeIDFilterComboBox 

#Region "SalesOrderIDFilterSelector"

        ''' <summary>
        ''' Same pattern. It fires on display text changes, including those made by
        ''' SalesOrderIDFilterSelector_SetDisplayValue.
        ''' </summary>
        Public Sub SalesOrderIDFilterSelector_TextChanged(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields

                    'Invalidate (ie clear out) the current filter results when a filter value changes
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    'Invalidate (ie clear out) the results for all Tabs when the Filter Criteria changes
                    Grid_DATA.CacheItem = Nothing

                    'Hide the (expanded) ContentPanel if we have already loaded it (once) and then clicked the Filter Clear Button
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Exit Sub
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)
                Exit Sub
            Finally 'Place any cleanup code here that should ALWAYS run
                'Abort just closes the screen, Rollback rolls back all changes made so far in this screen's context
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region 'Filter Events SalesOrderIDFilterSelector 

#Region "ClientInvoiceGroupIDFilterComboBox"

        ''' <summary>
        ''' Same pattern as InvoiceTypeIDFilterComboBox_SelectedValueChanged.
        ''' </summary>
        Public Sub ClientInvoiceGroupIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields

                    'Invalidate (ie clear out) the current filter results when a filter value changes
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    'Invalidate (ie clear out) the results for all Tabs when the Filter Criteria changes
                    Grid_DATA.CacheItem = Nothing

                    'Hide the (expanded) ContentPanel if we have already loaded it (once) and then clicked the Filter Clear Button
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Exit Sub
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)
                Exit Sub
            Finally 'Place any cleanup code here that should ALWAYS run
                'Abort just closes the screen, Rollback rolls back all changes made so far in this screen's context
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region 'Filter Events ClientInvoiceGroupIDFilterComboBox 

#Region "FilterInvoiceStatusIDFilterComboBox"

        ''' <summary>
        ''' Same pattern as InvoiceTypeIDFilterComboBox_SelectedValueChanged.
        ''' </summary>
        Public Sub FilterInvoiceStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields

                    'Invalidate (ie clear out) the current filter results when a filter value changes
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    'Invalidate (ie clear out) the results for all Tabs when the Filter Criteria changes
                    Grid_DATA.CacheItem = Nothing

                    'Hide the (expanded) ContentPanel if we have already loaded it (once) and then clicked the Filter Clear Button
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Exit Sub
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)
                Exit Sub
            Finally 'Place any cleanup code here that should ALWAYS run
                'Abort just closes the screen, Rollback rolls back all changes made so far in this screen's context
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region 'Filter Events FilterInvoiceStatusIDFilterComboBox 

#Region "StatementDateFromFilterDatePicker"

        ''' <summary>
        ''' Same pattern as InvoiceTypeIDFilterComboBox_SelectedValueChanged.
        ''' </summary>
        Public Sub StatementDateFromFilterDatePicker_ValueChanged(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields

                    'Invalidate (ie clear out) the current filter results when a filter value changes
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    'Invalidate (ie clear out) the results for all Tabs when the Filter Criteria changes
                    Grid_DATA.CacheItem = Nothing

                    'Hide the (expanded) ContentPanel if we have already loaded it (once) and then clicked the Filter Clear Button
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Exit Sub
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)
                Exit Sub
            Finally 'Place any cleanup code here that should ALWAYS run
                'Abort just closes the screen, Rollback rolls back all changes made so far in this screen's context
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region 'Filter Events StatementDateFromFilterDatePicker 

#Region "StatementDateToFilterDatePicker"

        ''' <summary>
        ''' Same pattern as InvoiceTypeIDFilterComboBox_SelectedValueChanged.
        ''' </summary>
        Public Sub StatementDateToFilterDatePicker_ValueChanged(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields

                    'Invalidate (ie clear out) the current filter results when a filter value changes
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    'Invalidate (ie clear out) the results for all Tabs when the Filter Criteria changes
                    Grid_DATA.CacheItem = Nothing

                    'Hide the (expanded) ContentPanel if we have already loaded it (once) and then clicked the Filter Clear Button
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Exit Sub
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)
                Exit Sub
            Finally 'Place any cleanup code here that should ALWAYS run
                'Abort just closes the screen, Rollback rolls back all changes made so far in this screen's context
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region 'Filter Events StatementDateToFilterDatePicker 

#Region "InvoiceDateFromFilterDatePicker"

        ''' <summary>
        ''' Same pattern as InvoiceTypeIDFilterComboBox_SelectedValueChanged.
        ''' </summary>
        Public Sub InvoiceDateFromFilterDatePicker_ValueChanged(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields

                    'Invalidate (ie clear out) the current filter results when a filter value changes
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    'Invalidate (ie clear out) the results for all Tabs when the Filter Criteria changes
                    Grid_DATA.CacheItem = Nothing

                    'Hide the (expanded) ContentPanel if we have already loaded it (once) and then clicked the Filter Clear Button
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Exit Sub
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)
                Exit Sub
            Finally 'Place any cleanup code here that should ALWAYS run
                'Abort just closes the screen, Rollback rolls back all changes made so far in this screen's context
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region 'Filter Events InvoiceDateFromFilterDatePicker 

#Region "InvoiceDateToFilterDatePicker"

        ''' <summary>
        ''' Same pattern as InvoiceTypeIDFilterComboBox_SelectedValueChanged.
        ''' </summary>
        Public Sub InvoiceDateToFilterDatePicker_ValueChanged(sender As Object, e As System.EventArgs)
            Try

                With _cfg.Fields

                    'Invalidate (ie clear out) the current filter results when a filter value changes
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If

                    'Invalidate (ie clear out) the results for all Tabs when the Filter Criteria changes
                    Grid_DATA.CacheItem = Nothing

                    'Hide the (expanded) ContentPanel if we have already loaded it (once) and then clicked the Filter Clear Button
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
                Exit Sub
            Catch ex As System.Exception
                _cfg.SetAbortAndClose(ex)
                Exit Sub
            Finally 'Place any cleanup code here that should ALWAYS run
                'Abort just closes the screen, Rollback rolls back all changes made so far in this screen's context
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region 'Filter Events InvoiceDateToFilterDatePicker 

        ''' <summary>
        ''' Checks the date against the picker's MinValue and MaxValue when focus leaves. A date out
        ''' of range is reported and then blanked, not clamped.
        ''' </summary>
        Public Sub StatementDateFromFilterDatePicker_Leave(sender As Object, e As System.EventArgs)
            With _cfg.Fields
                If .StatementDateFromFilterDatePicker.Value.HasValue Then
                    If .StatementDateFromFilterDatePicker.Value < .StatementDateFromFilterDatePicker.MinValue Then
                        MessageBoxHelper.ShowOK(String.Format("'Statement Date From' cannot be before {0:dd/MM/yyyy}", .StatementDateFromFilterDatePicker.MinValue))
                        .StatementDateFromFilterDatePicker.Value = Nothing
                    End If
                End If

                ' HasValue is checked again because the check above may have blanked the date.
                If .StatementDateFromFilterDatePicker.Value.HasValue Then
                    If .StatementDateFromFilterDatePicker.Value > .StatementDateFromFilterDatePicker.MaxValue Then
                        MessageBoxHelper.ShowOK(String.Format("'Statement Date From' cannot be after {0:dd/MM/yyyy}", .StatementDateFromFilterDatePicker.MaxValue))
                        .StatementDateFromFilterDatePicker.Value = Nothing
                    End If
                End If

            End With
        End Sub

        ''' <summary>
        ''' Same rule as StatementDateFromFilterDatePicker_Leave, for the To date.
        ''' </summary>
        Public Sub StatementDateToFilterDatePicker_Leave(sender As Object, e As System.EventArgs)
            With _cfg.Fields
                If .StatementDateToFilterDatePicker.Value.HasValue Then
                    If .StatementDateToFilterDatePicker.Value < .StatementDateToFilterDatePicker.MinValue Then
                        MessageBoxHelper.ShowOK(String.Format("'Statement Date To' cannot be before {0:dd/MM/yyyy}", .StatementDateToFilterDatePicker.MinValue))
                        .StatementDateToFilterDatePicker.Value = Nothing
                    End If
                End If

                If .StatementDateToFilterDatePicker.Value.HasValue Then
                    If .StatementDateToFilterDatePicker.Value > .StatementDateToFilterDatePicker.MaxValue Then
                        MessageBoxHelper.ShowOK(String.Format("'Statement Date To' cannot be after {0:dd/MM/yyyy}", .StatementDateToFilterDatePicker.MaxValue))
                        .StatementDateToFilterDatePicker.Value = Nothing
                    End If
                End If

            End With
        End Sub

        ''' <summary>
        ''' Same rule as StatementDateFromFilterDatePicker_Leave, for the invoice From date.
        ''' </summary>
        Public Sub InvoiceDateFromFilterDatePicker_Leave(sender As Object, e As System.EventArgs)
            With _cfg.Fields
                If .InvoiceDateFromFilterDatePicker.Value.HasValue Then
                    If .InvoiceDateFromFilterDatePicker.Value < .InvoiceDateFromFilterDatePicker.MinValue Then
                        MessageBoxHelper.ShowOK(String.Format("'Invoice Date From' cannot be before {0:dd/MM/yyyy}", .InvoiceDateFromFilterDatePicker.MinValue))
                        .InvoiceDateFromFilterDatePicker.Value = Nothing
                    End If
                End If

                If .InvoiceDateFromFilterDatePicker.Value.HasValue Then
                    If .InvoiceDateFromFilterDatePicker.Value > .InvoiceDateFromFilterDatePicker.MaxValue Then
                        MessageBoxHelper.ShowOK(String.Format("'Invoice Date From' cannot be after {0:dd/MM/yyyy}", .InvoiceDateFromFilterDatePicker.MaxValue))
                        .InvoiceDateFromFilterDatePicker.Value = Nothing
                    End If
                End If

            End With
        End Sub

        ''' <summary>
        ''' Same rule as StatementDateFromFilterDatePicker_Leave, for the invoice To date.
        ''' </summary>
        Public Sub InvoiceDateToFilterDatePicker_Leave(sender As Object, e As System.EventArgs)
            With _cfg.Fields
                If .InvoiceDateToFilterDatePicker.Value.HasValue Then
                    If .InvoiceDateToFilterDatePicker.Value < .InvoiceDateToFilterDatePicker.MinValue Then
                        MessageBoxHelper.ShowOK(String.Format("'Invoice Date To' cannot be before {0:dd/MM/yyyy}", .InvoiceDateToFilterDatePicker.MinValue))
                        .InvoiceDateToFilterDatePicker.Value = Nothing
                    End If
                End If

                If .InvoiceDateToFilterDatePicker.Value.HasValue Then
                    If .InvoiceDateToFilterDatePicker.Value > .InvoiceDateToFilterDatePicker.MaxValue Then
                        MessageBoxHelper.ShowOK(String.Format("'Invoice Date To' cannot be after {0:dd/MM/yyyy}", .InvoiceDateToFilterDatePicker.MaxValue))
                        .InvoiceDateToFilterDatePicker.Value = Nothing
                    End If
                End If

            End With
        End Sub

        ''' <summary>
        ''' Drops the saved lock values and unlocks every filter control. It does not change any
        ''' control's value; callers clear or set the values themselves.
        ''' </summary>
        Friend Sub ResetSuperFilterValues()
            With _cfg.Fields

                _isInvoiceRefSuperFilterActive = False
                _ClientIDLockValue = Nothing
                _InvoiceTypeIDLockValue = Nothing
                _ClientInvoiceGroupTypeIDLockValue = Nothing
                _SalesOrderIDLockValue = Nothing
                _ClientInvoiceGroupIDLockValue = Nothing
                _FilterInvoiceStatusIDLockValue = Nothing
                _StatementDateFromLockValue = Nothing
                _StatementDateToLockValue = Nothing
                _InvoiceDateFromLockValue = Nothing
                _InvoiceDateToLockValue = Nothing

                .ClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                .InvoiceTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                .ClientInvoiceGroupTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                .SalesOrderIDFilterSelector.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                .SalesOrderIDFilterSelector_Button.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                .ClientInvoiceGroupIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                .FilterInvoiceStatusIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                .StatementDateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                .StatementDateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                .InvoiceDateFromFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal
                .InvoiceDateToFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal

            End With
        End Sub

    End Class
End Namespace
