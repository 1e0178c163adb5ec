' Handles the user actions of a list screen of sales order lines with confirmed foreign asset
' breakdowns: filter edits, the Filter and Clear buttons, keyboard shortcuts, grid row buttons and
' Excel export. Each filter-change handler re-checks filter validity to enable or lock the Filter
' button, drops the cached grid data, hides the content panel once the screen is initialised, and
' calls RefreshState. FilterButton_Click and ClearFilterButton_Click drop the cache and ask the
' configuration to refresh, while RefreshGrids_GridTab reloads the grid through the data binder
' when needed. RefreshState builds a State from the cached grid data and locks the export button
' when there is none. The filter-change handlers, KeyDown and RefreshState pass failures to
' SetAbortAndClose and raise a screen critical error in Finally.
Imports RalnoRo
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Helpers
Imports GALROREN.Common.Reports.SalesOrderLine_ForeignAssetConfirmedBreakdown
Imports GALROREN.Common
Imports GALROREN.Common.Helpers

Namespace SalesOrderLine_ForeignAssetConfirmedBreakdown.List
Public Class BusinessLogic

    ''' <summary>
    ''' Configuration handed in by the screen. Every handler reaches the fields, data binder, flags
    ''' and panel helpers through it.
    ''' </summary>
    Private ReadOnly _cfg As List.Configuration

    ''' <summary>
    ''' Set only by RefreshState, so CurrentState is Nothing until RefreshState has run once.
    ''' </summary>
    Private _currentState As State
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    ''' <summary>
    ''' Only stores the configuration. No state is computed here.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub
    ''' <summary>
    ''' Builds the report from the live filter control values, not from the cached grid rows, so it
    ''' exports whatever the filters show now. A False result from OpenAsExcel shows the helper's
    ''' own error message. Exceptions are reported in a message box and never close the screen.
    ''' </summary>
    Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            Try
                ' The sales order argument is the SalesOrderID field that the selector dialog
                ' sets, not the name shown in the selector box. The serial number goes in as a
                ' string.
                Dim excelReport = New ReportHelper(New Excel.Report(.OriginatorClientIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue, .ForeignAssetStatusIDFilterComboBox.SelectedValue, .SalesOrderID, .AssetTypeIDFilterComboBox.SelectedValue, CStr(.AssetSerialNoFilterTextBox.Value), .LocationIDFilterComboBox.SelectedValue))
                If Not excelReport.OpenAsExcel(Nothing, Nothing) Then
                    WinForms.Helpers.MessageBoxHelper.ShowOK(excelReport.ErrorMessage, False)
                End If
            Catch ex As Common.Structures.CacheItemException
                ' A cache failure carries a message meant for the user. Any other exception is
                ' logged and its message shown.
                MainForm.LogCustomMethodException(ex)
                WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
                Exit Sub
            Catch ex As Exception
                ' Any other exception is logged and its raw message shown, and the screen stays
                ' open.
                MainForm.LogCustomMethodException(ex)
                MessageBoxHelper.ShowOK(ex.Message)
                Exit Sub
            End Try
        End With
    End Sub
    ''' <summary>
    ''' F11 and Alt+C return without acting. F4 highlights the filter panel button that matches the
    ''' panel's current state. Alt+F and Alt+L act like clicks on Filter and Clear, but only when
    ''' those buttons are enabled.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try
            With _cfg
                If e.KeyCode = Keys.F11 Then 'Maximize
                    Exit Sub
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    Exit Sub
                ElseIf e.KeyCode = Keys.F4 Then
                    ' A filter column width of 0 means the panel is collapsed, so F4 highlights
                    ' the expand button. Otherwise it highlights the collapse button.
                    If WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
                    Exit Sub
                ElseIf e.Alt And e.KeyCode = Keys.F Then
                    ' The permission check keeps the shortcut from getting past a Filter button
                    ' locked as ReadOnly, for example when Filters_IsValid failed. Focus moves to
                    ' the button before its click logic runs through the configuration's
                    ' BusinessLogic.
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled Then
                        .Fields.FilterPanelFilterButton.Select()
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                ElseIf e.Alt And e.KeyCode = Keys.L Then
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled Then
                        .Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If
            End With
        Catch ex As Common.Structures.ScreenDataException
            ' A ScreenDataException passes along its message, parameter text and user message. Any
            ' other exception passes only the exception itself.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Exit Sub
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Exit Sub
        Finally
            ' Tests the configuration's flag rather than whether this call caught anything, so the
            ' critical error fires whenever the screen is marked to abort.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Initialises the grid on first use. It reloads through the data binder when the screen is not
    ''' yet initialised, the grid is dirty or the cached data is not valid, then marks the grid's
    ''' dependency permission as Enabled.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
        If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
        If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
            _cfg.DataBinder.Refresh_Grid()
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled
        End If
    End Sub
    ''' <summary>
    ''' A non-null SalesOrderLineID in the row is the guard for both buttons. Button names other
    ''' than the two handled are ignored.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As WinForms.Controls.Grids.GridRow)
        With _cfg.Fields
            Select Case buttonName
                Case "GRID_EDITASSETBUTTON"
                    If row(Fields.Grid_Columns.SalesOrderLineID) IsNot Nothing Then
                        ' Opens the asset details screen with the row's AssetID converted to a
                        ' nullable integer, so an empty cell is passed as Nothing.
                        WinForms.Base.App.MainForm.OpenScreen(GetType(Screens.Asset.Details.Configuration), New Screens.Asset.Details.SpawnParameters With {.AssetID = CType(row(Fields.Grid_Columns.AssetID), Integer?)}, False)
                    End If
                Case "GRID_EDITSALESORDERBUTTON"
                    If row(Fields.Grid_Columns.SalesOrderLineID) IsNot Nothing Then
                        ' Opens the sales order details screen in the same way, keyed by the row's
                        ' SalesOrderID.
                        WinForms.Base.App.MainForm.OpenScreen(GetType(SalesOrder.Details.Configuration), New SalesOrder.Details.SpawnParameters With {.SalesOrderID = CType(row(Fields.Grid_Columns.SalesOrderID), Integer?)}, False)
                    End If
            End Select
        End With
    End Sub
    ''' <summary>
    ''' Dropping the cache makes the refresh fetch fresh data. The flag tells the configuration that
    ''' the user asked for results.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            Grid_DATA.CacheItem = Nothing
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()
        End With
    End Sub
    ''' <summary>
    ''' Resets the spawn parameters so the refresh does not re-apply the values the screen was
    ''' opened with. The flag is set to False so no results are requested.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            Grid_DATA.CacheItem = Nothing
            _cfg.SpawnParameters = New SpawnParameters
            .OriginatorClientIDFilterComboBox.SelectedValue = Nothing
            .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
            .ForeignAssetStatusIDFilterComboBox.SelectedValue = Nothing
            ' The sales order filter is held twice, as the ID and as the selector's display text,
            ' so both are cleared.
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
    ''' Collapses the panel, then moves focus starting from the first child control of the content
    ''' panel.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
        WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(WinForms.Constants.View.CONTENT_PANEL, Nothing).Controls(0), True)
    End Sub
    ''' <summary>
    ''' Expands the panel, then focuses the first filter control.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
        WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectFirstFilter()
    End Sub
    ''' <summary>
    ''' Opens the sales order selector scoped to the chosen consignment client. Any result other
    ''' than Cancel copies both the ID and the display name from the dialog's fields. Cancel leaves
    ''' both unchanged.
    ''' </summary>
    Public Sub SalesOrderIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            Dim MySelectorResult = WinForms.Base.App.MainForm.OpenDialog(GetType(Screens.SalesOrder.Selector.Configuration), New Screens.SalesOrder.Selector.SpawnParameters With {.Main_ConsignmentClientID = _cfg.Fields.ConsignmentClientIDFilterComboBox.SelectedValue, .SalesOrderID = Nothing})
            If MySelectorResult.Result <> DialogResult.Cancel Then
                .SalesOrderID = CType(MySelectorResult.Fields, SalesOrder.Selector.Fields).SalesOrderID
                .SalesOrderIDFilterSelector.Value = CType(MySelectorResult.Fields, SalesOrder.Selector.Fields).SalesOrderFullName
            End If
        End With
    End Sub
    ''' <summary>
    ''' Sets the pattern that every filter-change handler follows. The Filter button's modal
    ''' permission follows Filters_IsValid, and the cache is dropped so old rows cannot stand for
    ''' new filters. After initialisation, the filter flag is reset and content hidden so results
    ''' reappear only through Filter. RefreshState then runs.
    ''' </summary>
    Public Sub OriginatorClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.ReadOnly
                End If
                ' With the cache gone, GetState reports no grid data, so RefreshState locks Export
                ' until new data is cached.
                Grid_DATA.CacheItem = Nothing
                ' Skipped before initialisation, so filter values set while the screen loads do
                ' not hide the content or reset the flag.
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Exit Sub
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Exit Sub
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern, plus a dependency: changing the consignment client clears the sales order
    ''' filter, because the selector dialog is opened with that client.
    ''' </summary>
    Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.ReadOnly
                End If
                'Filter Dependancies
                .SalesOrderID = Nothing
                .SalesOrderIDFilterSelector.Value = Nothing
                ' The selector button is enabled only when a consignment client is chosen, since
                ' SalesOrderIDFilterSelector_Button_Click passes that client to the dialog.
                If .ConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then
                    .SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled
                Else
                    .SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.ReadOnly
                End If
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Exit Sub
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Exit Sub
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as the originator handler, with no dependent filters.
    ''' </summary>
    Public Sub ForeignAssetStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.ReadOnly
                End If
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Exit Sub
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Exit Sub
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Runs on changes to the selector's display text and follows the shared filter-change pattern.
    ''' </summary>
    Public Sub SalesOrderIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.ReadOnly
                End If
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Exit Sub
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Exit Sub
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Same filter-change pattern for the asset type filter.
    ''' </summary>
    Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.ReadOnly
                End If
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Exit Sub
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Exit Sub
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Runs on each text change of the serial number box, so every keystroke drops the cache and,
    ''' after initialisation, hides the content.
    ''' </summary>
    Public Sub AssetSerialNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.ReadOnly
                End If
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Exit Sub
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Exit Sub
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern, and also copies the chosen location, which may be Nothing, to
    ''' FilterAutoPopulateHelper before the cache is dropped.
    ''' </summary>
    Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.ReadOnly
                End If
                GALROREN.Common.Helpers.FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
                RefreshState()
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Exit Sub
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Exit Sub
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' HasNoGridData is True when there is no cache item or its data is empty according to IsEmpty.
    ''' For example, just after FilterButton_Click sets the cache to Nothing, it is True.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(Grid_DATA.CacheItem Is Nothing OrElse IsEmpty(Grid_DATA.CacheItem.Data))
        End With
    End Function
    ''' <summary>
    ''' Resets each control's state permission before applying the new one. Because of this, an
    ''' Export button locked earlier is unlocked once data is cached again. The grid tab is reset
    ''' and applied with no state-specific change.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                _currentState = GetState()
                .GridTab.ControlPermissions.ResetState()
                .ExportReportButton.ControlPermissions.ResetState()

                ' With no data to export, the export button is made read-only for this state.
                If _currentState.HasNoGridData Then
                    .ExportReportButton.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.ReadOnly
                End If
                .ExportReportButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Exit Sub
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)
            Exit Sub
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

End Class
End Namespace
