' Drives a WinForms list screen that filters assets, shows them in a grid and exports the current
' filter values to an Excel report. Each filter control's change handler runs one sequence. It
' recomputes whether the Filter button may be enabled, reloads any dependent combo box lists,
' discards the cached grid result in Grid_DATA.CacheItem, hides the content panel once the screen
' is initialised, and calls RefreshState to reapply state-based permissions. The Filter button
' (after its date check) and the Clear button both finish with _cfg.Refresh, and Alt+F and Alt+L
' reach them from the keyboard. Grid buttons and row double-clicks open other screens for the
' selected row. The handlers share the configuration object, the Grid_DATA and FILTER_PANEL_DATA
' caches and the WFSV.IsSuppressEvents flag, and most of them route failures to SetAbortAndClose,
' whose flag each Finally block checks.
Imports GALROREN.Main.Screens.Asset_MissingStockLocationID.List.Grid_DATA
Imports GALROREN.Main.Screens.Asset_MissingStockLocationID.List.FILTER_PANEL_DATA

Namespace Asset_MissingStockLocationID.List
''' <summary>
''' Keeps no data of its own beyond the configuration reference and the last computed State. Every
''' handler reads and writes the screen's controls through _cfg.Fields, so the class only works once
''' the configuration's fields exist.
''' </summary>
Public Class BusinessLogic

    ''' <summary>
    ''' Reference to the owning screen configuration, which supplies Fields, DataBinder, Refresh and
    ''' the abort-and-close flag. It is ReadOnly and assigned only in the constructor, so one
    ''' instance always serves exactly one configuration.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Only stores the configuration. Controls are not touched here, so the configuration need not
    ''' be fully built yet when this object is created.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Builds the report from the filter controls as they stand now, not from the grid's cached
    ''' rows. RefreshState sets this button to Enabled_Disabled whenever the grid cache is empty or
    ''' cleared, so the export is normally offered only after a filter has produced data.
    ''' </summary>
    Public Sub ExportReportButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            Try
                ' The positional arguments must stay in the report constructor's order: the two
                ' dates, processed-by user, location, asset type, asset model, consignment client,
                ' owner client, service contract, workflow type, model group, asset status, return
                ' reason, then the serial number text.
                Dim reportHelper As New RalnoRo.Reporting.Helpers.ReportHelper(
                    (New GALROREN.Common.Reports.UncagedAsset.Excel.Report(
                        .LastProcessedDateFromFilterDatePicker.Value, .LastProcessedDateToFilterDatePicker.Value,
                        .LastProcessedByUIDFilterComboBox.SelectedValue, .LocationIDFilterComboBox.SelectedValue,
                        .AssetTypeIDFilterComboBox.SelectedValue, .AssetModelIDFilterComboBox.SelectedValue,
                        .ConsignmentClientIDFilterComboBox.SelectedValue, .OwnerClientIDFilterComboBox.SelectedValue, .ServiceContractIDFilterComboBox.SelectedValue,
                        .WorkflowTypeIDFilterComboBox.SelectedValue, .ModelGroupIDFilterComboBox.SelectedValue,
                        .FilterAssetStatusIDFilterComboBox.SelectedValue, .ReturnReasonIDFilterComboBox.SelectedValue,
                        CStr(.AssetSerialNoFilterTextBox.Value))))

                ' OpenAsExcel reports failure through its Boolean result and ErrorMessage rather
                ' than by throwing, so that case shows the message and leaves the screen open.
                If Not reportHelper.OpenAsExcel() Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(reportHelper.ErrorMessage)
                End If

            Catch ex As Common.Structures.CacheItemException
                ' Unlike the filter handlers, export errors are logged and displayed but never
                ' passed to SetAbortAndClose, so a failed export does not close the screen.
                MainForm.LogCustomMethodException(ex)
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(ex.UserErrorMessage)
                Return
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                MessageBoxHelper.ShowOK(ex.Message)
                Return
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Each recognised key combination ends in an early Return, so at most one branch acts per key
    ''' press. Keys matched by none of the branches simply fall through with no action.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
        Try
            ' Everything inside runs under the Try so that a failure in a shortcut handler reaches
            ' the same abort-and-close path as the filter handlers.
            With _cfg
                ' F11 supressed on list screen
                If e.KeyCode = Keys.F11 Then Return
                ' Alt-C supressed on list screen
                If e.Alt And e.KeyCode = Keys.C Then Return
                ' F4 - Expand/Collapse filter panel
                If e.KeyCode = Keys.F4 Then
                    ' A zero-width expanded-filter column means the panel is currently collapsed,
                    ' so F4 highlights the expand button. Any other width highlights the collapse
                    ' button, making F4 act as a toggle.
                    If RalnoRo.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
                    ' Returning here stops the Alt-based checks below from also being evaluated
                    ' for the F4 key.
                    Return
                End If
                ' Alt-F - Filter
                If e.Alt And e.KeyCode = Keys.F Then
                    ' The shortcut only fires when the Filter button's current permission is
                    ' Enabled, so Alt+F can never do what a disabled or half-disabled button would
                    ' refuse.
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                        ' Moving focus to the button first makes the focused control lose focus.
                        ' For a date picker, this runs its Leave range check before the filter is
                        ' applied.
                        .Fields.FilterPanelFilterButton.Select()
                        ' Passes Nothing for sender and arguments. FilterButton_Click does not
                        ' read either, so the shortcut behaves the same as a mouse click.
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                    Return
                End If
                ' Alt-L - Reset
                If e.Alt And e.KeyCode = Keys.L Then
                    ' Same permission gate as Alt+F. Reset is only reachable from the keyboard
                    ' when the Clear button itself is Enabled.
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
                        .Fields.FilterPanelClearButton.Select()
                        ' Invokes the same reset path as clicking Clear, including the final
                        ' _cfg.Refresh.
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If
                    Return
                End If
            End With
        Catch ex As Common.Structures.ScreenDataException
            ' ScreenDataException carries a parameter text and a user message in addition to its
            ' technical message. All three are passed on so the abort path can present them.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return
        Catch ex As Exception
            ' Any other exception goes through the shorter overload with only the exception.
            _cfg.SetAbortAndClose(ex)
            Return
        Finally
            ' Runs after either catch and after the early Returns. The screen is handed to the
            ' main form's critical-error handling only when an abort was actually flagged.
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the grid tab needs its contents and avoids reloading rows that are still current.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)

        With _cfg.Fields
            ' Initialises the grid control once, on first use, before any data is bound into it.
            If _cfg.Fields.Grid.IsInitialised = False Then _cfg.Fields.Grid.Initialise()
            ' Reloads when any one of three conditions holds: the screen is not initialised yet,
            ' the grid has been marked dirty, or the cached grid data is no longer valid.
            ' Otherwise the rows already shown are kept as they are.
            If (_cfg.IsInitialised = False) OrElse (.Grid.IsDirty) OrElse (Grid_DATA.IsValid = False) Then
                _cfg.DataBinder.Refresh_Grid()
                ' The grid's dependency permission is enabled only after a reload. A grid that has
                ' never been loaded keeps whatever dependency permission it started with.
                .Grid.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
            End If
        End With
    End Sub

    ''' <summary>
    ''' Dispatches on the button name string, which must match the grid column's button name
    ''' exactly. An unrecognised name matches no Case and does nothing.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As RalnoRo.WinForms.Controls.Grids.GridRow)
        With _cfg.Fields
            Select Case buttonName
                Case "GRID_EDITSALESORDERLINE_STOCKLAYERSTOCKLOCATIONIDBUTTON"
                    ' Rows whose AssetID cell is Nothing, such as rows with no bound asset, are
                    ' ignored by both buttons.
                    If row.Value(Fields.Grid_Columns.AssetID) IsNot Nothing Then
                        ' Opens the stock location editor as a dialog for the row's sales order
                        ' line. IsCloseOnSave asks the editor to close itself once it has saved.
                        RalnoRo.WinForms.Base.App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.SalesOrderLine_StockLayerStockLocationID.Editor.Configuration),
                                                                          New SalesOrderLine_StockLayerStockLocationID.Editor.SpawnParameters With {
                                                                          .IsCloseOnSave = True,
                                                                          .SalesOrderLineID = DirectCast(row.Value(Fields.Grid_Columns.SalesOrderLineID), Integer?)})
                        ' Refreshes the list once OpenDialog returns, so that a stock location
                        ' saved in the editor can be reflected in this list.
                        _cfg.Refresh()
                    End If
                Case "GRID_EDITASSETBUTTON"
                    If row.Value(Fields.Grid_Columns.AssetID) IsNot Nothing Then
                        ' Opens the asset details screen for the row's AssetID. No refresh
                        ' follows, unlike the dialog branch above.
                        RalnoRo.WinForms.Base.App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.Asset.Details.Configuration),
                                                                          New Asset.Details.SpawnParameters With {
                                                                          .AssetID = DirectCast(row.Value(Fields.Grid_Columns.AssetID), Integer?)})
                    End If
            End Select
        End With

    End Sub

    ''' <summary>
    ''' Makes a double-click behave like pressing the row's edit-asset button, subject to that
    ''' button's permissions.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
        With _cfg.Fields
            ' Acts when the edit button is Enabled. It also acts when the button is Disabled for
            ' reasons other than being a data action or modal, so a plain disabled state does not
            ' block opening the details screen.
            If (.Grid_Columns.EditAssetButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled) OrElse
                (.Grid_Columns.EditAssetButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled AndAlso Not .Grid_Columns.EditAssetButton.IsDataAction AndAlso Not .Grid_Columns.EditAssetButton.ControlPermissions.IsModal) Then
                ' Routes through Grid_ButtonClick with the same name string, so a double-click and
                ' a button press follow a single code path.
                Grid_ButtonClick(sender, "GRID_EDITASSETBUTTON", row)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Checks the filter values, then discards cached rows and asks the configuration to reload
    ''' with the current filters.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            Dim msgList As New List(Of String)
            ' Compares two nullable dates. If either date is Nothing, the comparison yields
            ' Nothing, which If treats as False, so an open-ended range passes. For example, From
            ' 10/03 and To 09/03 adds the message, while From 10/03 with an empty To does not.
            If .LastProcessedDateFromFilterDatePicker.Value > .LastProcessedDateToFilterDatePicker.Value Then msgList.Add("'Last Processed Date From' cannot be after 'Last Processed Date To'")
            ' Messages are gathered into a list so that further checks can be added. Any message
            ' stops the filter from running at all.
            If msgList.Count > 0 Then
                ' All collected messages are shown together, one per line.
                RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbNewLine, msgList))
                Return
            End If
            ' Clearing the cache forces the refresh below to fetch rows for the new filters
            ' instead of reusing the previous result.
            Grid_DATA.CacheItem = Nothing
            ' Marks the current filter values as applied. Every filter change handler sets this
            ' back to False, so it is True only between a Filter click and the next edit.
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Restores every filter to its default, drops the previous result and reloads.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' The cached rows are discarded first, so nothing from the old filter survives into
            ' the reload.
            Grid_DATA.CacheItem = Nothing
            ' Replaces the spawn parameters with a fresh instance, so values the screen was opened
            ' with are not reapplied by the refresh below.
            _cfg.SpawnParameters = New SpawnParameters
            ' The default window runs from one day before the system date to the system date. For
            ' example, a SysDate of 15/03 gives From 14/03 and To 15/03. The ?. operator makes
            ' From Nothing when SysDate is Nothing instead of throwing.
            .LastProcessedDateFromFilterDatePicker.Value = GALROREN.Common.Helpers.APSV.SysDate?.AddDays(-1)
            .LastProcessedDateToFilterDatePicker.Value = GALROREN.Common.Helpers.APSV.SysDate
            ' Users in the Sales role are filtered to their own user ID by default, and everyone
            ' else gets no processed-by filter. CType(Nothing, Integer?) keeps the If result typed
            ' as Integer?; a bare Nothing would be inferred as Integer and become 0.
            .LastProcessedByUIDFilterComboBox.SelectedValue = If(RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserRoleID = Common.DAL.Constants.Enums.DBUserRole.Sales,
                                                        RalnoRo.WinForms.Settings.WFSV.CurrentUser.UserID, CType(Nothing, Integer?))
            .LocationIDFilterComboBox.SelectedValue = Nothing
            ' set AssetTypeID first as changing this selIndex sets up AssetModelIDFilterComboBox and ServiceContractIDFilterComboBox as a dependency of it.
            ' ditto for WorkflowTypeIDFilterComboBox and ModelGroupIDFilterComboBox
            .AssetTypeIDFilterComboBox.SelectedValue = Nothing
            ' Setting each of these values may raise that combo's change handler. Each such
            ' handler clears the grid cache and calls RefreshState, so resetting many filters
            ' repeats that work per control.
            .AssetModelIDFilterComboBox.SelectedValue = Nothing
            .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
            .OwnerClientIDFilterComboBox.SelectedValue = Nothing
            .ServiceContractIDFilterComboBox.SelectedValue = Nothing
            .WorkflowTypeIDFilterComboBox.SelectedValue = Nothing
            .ModelGroupIDFilterComboBox.SelectedValue = Nothing
            .FilterAssetStatusIDFilterComboBox.SelectedValue = Nothing
            .ReturnReasonIDFilterComboBox.SelectedValue = Nothing
            .AssetSerialNoFilterTextBox.Value = Nothing
            ' Marks the reset values as not yet applied by a Filter click before the configuration
            ' reloads.
            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Collapses the filter panel and moves keyboard focus into the content area.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
        With _cfg
            ' Collapse
            RalnoRo.WinForms.Base.App.MainForm.CollapseFilterPanel(.IsContentShowing)
            ' Starts the focus search from the content panel's first child control. Controls(0)
            ' requires the content panel to contain at least one control, or it throws
            ' ArgumentOutOfRangeException.
            .SelectNextControl(.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL).Controls(0), True)
        End With
    End Sub

    ''' <summary>
    ''' Expands the filter panel and places focus on the first filter so the user can type
    ''' immediately.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
        With _cfg
            ' Expand
            RalnoRo.WinForms.Base.App.MainForm.ExpandFilterPanel(.IsContentShowing)
            .SelectFirstFilter()
        End With
    End Sub

    ''' <summary>
    ''' The template that the following change handlers share. The Filter button's modal permission
    ''' follows DataBinder.Filters_IsValid, the cached grid rows are discarded, and once the screen
    ''' is initialised the applied flag is cleared and the content panel hidden. RefreshState then
    ''' recomputes permissions, which disables export because the cache is now empty.
    ''' </summary>
    Public Sub LastProcessedDateFromFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg
                With .Fields
                    ' Filters_IsValid is evaluated after the new value is already in the control,
                    ' so the button reflects the edited filter rather than the previous one.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled_Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    ' During screen initialisation, filter values are set programmatically. This
                    ' guard stops those assignments from hiding the content panel or resetting the
                    ' applied flag.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
            Return
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as the From-date handler, applied to the To date.
    ''' </summary>
    Public Sub LastProcessedDateToFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg
                With .Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled_Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
            Return
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence for the processed-by user combo. It has no dependent lists to reload.
    ''' </summary>
    Public Sub LastProcessedByUIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg
                With .Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled_Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
            Return
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence for the location combo, with one extra step that publishes the selection.
    ''' </summary>
    Public Sub LocationIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg
                With .Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled_Disabled
                    End If
                    ' Stores the selected location in FilterAutoPopulateHelper.LocationID, a
                    ' member reached through the type rather than an instance, so the value is
                    ' visible outside this screen. Nothing is stored when no location is selected.
                    Common.Helpers.FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
            Return
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Cascades the asset type into three dependent combos in a fixed order: the model list, then
    ''' the service contract list, then the model group list. The later lookups read the values the
    ''' earlier steps have just reset.
    ''' </summary>
    Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg
                With .Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled_Disabled
                    End If
                    ' changing this cbo selIndex forces a reload of the model and serviceContract cbo
                    .AssetModelIDFilterComboBox.SelectedValue = Nothing
                    If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                        ' The model list is loaded only when a type is selected, passing Nothing
                        ' as the first argument and the type as the second.
                        FILTER_PANEL_DATA.AssetModelID_CACHEITEM = Common.Helpers.APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue)
                        ' A failed lookup becomes a ScreenDataException carrying the cache item.
                        ' The catch below turns it into an abort and close of the screen.
                        If FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success = False Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM, False)
                        ' Event suppression is switched on only for the Initialize call, so that
                        ' change events raised while the list is repopulated can be ignored by
                        ' code that checks this flag.
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                        .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, Common.DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID, Common.DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                        .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        ' With no type selected, the model combo is emptied and its dependency
                        ' permission disabled, so a model cannot be picked without a type.
                        .AssetModelIDFilterComboBox.Clear()
                        .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If
                    ' changing this cbo selIndex forces a reload of the serviceContract cbo
                    .ServiceContractIDFilterComboBox.SelectedValue = Nothing
                    ' The service contract list is always reloaded, even when the type is Nothing,
                    ' filtered by the type and the consignment client. For example, clearing the
                    ' type still reloads contracts for the selected consignment client.
                    FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, Nothing, .ConsignmentClientIDFilterComboBox.SelectedValue)
                    If FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success = False Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM, False)
                    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                    .ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTID, Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
                    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                    .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled

                    ' changing this cbo selIndex forces a reload of the modelGroup cbo
                    .ModelGroupIDFilterComboBox.SelectedValue = Nothing
                    ' The model group list needs both a type and a workflow type. If either is
                    ' missing, the combo is cleared and disabled instead. And evaluates both
                    ' sides, which is harmless here because neither side has side effects.
                    If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And .WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                        ' The model and service contract arguments were set to Nothing earlier in
                        ' this handler, so the model group list is filtered by type, consignment
                        ' client, owner client and workflow only, unless Initialize reselected
                        ' values.
                        FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = Common.Helpers.APSV.DataLayer.ModelGroup_SimpleList.Get(.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue, False, .OwnerClientIDFilterComboBox.SelectedValue, .ServiceContractIDFilterComboBox.SelectedValue, .WorkflowTypeIDFilterComboBox.SelectedValue)
                        If FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success = False Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM, False)
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                        .ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPID, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPNAME)
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                        .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .ModelGroupIDFilterComboBox.Clear()
                        .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
            Return
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' A model change only affects the model group list, which is rebuilt with the same
    ''' both-type-and-workflow rule used by the type handler.
    ''' </summary>
    Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg
                With .Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled_Disabled
                    End If
                    ' changing this cbo selIndex forces a reload of the modelGroup cbo
                    .ModelGroupIDFilterComboBox.SelectedValue = Nothing
                    ' Both a type and a workflow type must be selected before model groups are
                    ' fetched. Otherwise the combo is cleared and disabled.
                    If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And .WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                        FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = Common.Helpers.APSV.DataLayer.ModelGroup_SimpleList.Get(.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue, False, .OwnerClientIDFilterComboBox.SelectedValue, .ServiceContractIDFilterComboBox.SelectedValue, .WorkflowTypeIDFilterComboBox.SelectedValue)
                        If FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success = False Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM, False)
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                        .ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPID, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPNAME)
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                        .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .ModelGroupIDFilterComboBox.Clear()
                        .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
            Return
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' A consignment client change reloads service contracts, because contracts are filtered by
    ''' consignment client, and then rebuilds the model group list.
    ''' </summary>
    Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg
                With .Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled_Disabled
                    End If
                    ' An empty consignment client clears the model group selection here. The
                    ' unconditional reset further down does the same for a non-empty client.
                    If .ConsignmentClientIDFilterComboBox.SelectedValue Is Nothing Then
                        .ModelGroupIDFilterComboBox.SelectedValue = Nothing
                    End If
                    ' changing this cbo selIndex forces a reload of the serviceContract cbo
                    .ServiceContractIDFilterComboBox.SelectedValue = Nothing
                    ' The contract lookup reuses the current type and the new consignment client,
                    ' mirroring the call in the type handler.
                    FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, Nothing, .ConsignmentClientIDFilterComboBox.SelectedValue)
                    If FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success = False Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM, False)
                    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                    .ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTID, Common.DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
                    RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                    .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    ' changing this cbo selIndex forces a reload of the modelGroup cbo
                    .ModelGroupIDFilterComboBox.SelectedValue = Nothing
                    ' The model group list is rebuilt only when both type and workflow type are
                    ' set, using the service contract that was just reset to Nothing.
                    If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And .WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                        FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = Common.Helpers.APSV.DataLayer.ModelGroup_SimpleList.Get(.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue, False, .OwnerClientIDFilterComboBox.SelectedValue, .ServiceContractIDFilterComboBox.SelectedValue, .WorkflowTypeIDFilterComboBox.SelectedValue)
                        If FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success = False Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM, False)
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                        .ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPID, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPNAME)
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                        .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .ModelGroupIDFilterComboBox.Clear()
                        .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
            Return
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' An owner client change only affects the model group list, since owner client is one of its
    ''' lookup arguments.
    ''' </summary>
    Public Sub OwnerClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg
                With .Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled_Disabled
                    End If
                    If .OwnerClientIDFilterComboBox.SelectedValue Is Nothing Then
                        .ModelGroupIDFilterComboBox.SelectedValue = Nothing
                    End If
                    .ModelGroupIDFilterComboBox.SelectedValue = Nothing
                    ' Same rule as the other cascades: with type and workflow both set the list is
                    ' reloaded, and otherwise it is cleared and disabled.
                    If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And .WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                        FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = Common.Helpers.APSV.DataLayer.ModelGroup_SimpleList.Get(.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue, False, .OwnerClientIDFilterComboBox.SelectedValue, .ServiceContractIDFilterComboBox.SelectedValue, .WorkflowTypeIDFilterComboBox.SelectedValue)
                        If FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success = False Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM, False)
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                        .ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPID, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPNAME)
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                        .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .ModelGroupIDFilterComboBox.Clear()
                        .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
            Return
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' A service contract change rebuilds the model group list, since the contract is one of its
    ''' lookup arguments.
    ''' </summary>
    Public Sub ServiceContractIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg
                With .Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled_Disabled
                    End If
                    If .ServiceContractIDFilterComboBox.SelectedValue Is Nothing Then
                        .ModelGroupIDFilterComboBox.SelectedValue = Nothing
                    End If
                    ' changing this cbo selIndex forces a reload of the modelGroup cbo
                    .ModelGroupIDFilterComboBox.SelectedValue = Nothing
                    ' Reloads model groups with the newly chosen contract when type and workflow
                    ' are both set. Otherwise the combo is cleared and disabled.
                    If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And .WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                        FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = Common.Helpers.APSV.DataLayer.ModelGroup_SimpleList.Get(.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue, False, .OwnerClientIDFilterComboBox.SelectedValue, .ServiceContractIDFilterComboBox.SelectedValue, .WorkflowTypeIDFilterComboBox.SelectedValue)
                        If FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success = False Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM, False)
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                        .ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPID, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPNAME)
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                        .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .ModelGroupIDFilterComboBox.Clear()
                        .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
            Return
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Besides rebuilding the model group list, the workflow type drives GetState. Its selected row
    ''' decides which of the three model-group-disabling conditions apply in RefreshState.
    ''' </summary>
    Public Sub WorkflowTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg
                With .Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled_Disabled
                    End If
                    If .WorkflowTypeIDFilterComboBox.SelectedValue Is Nothing Then
                        .ModelGroupIDFilterComboBox.SelectedValue = Nothing
                    End If
                    If .WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                        .ModelGroupIDFilterComboBox.SelectedValue = Nothing
                    End If
                    .ModelGroupIDFilterComboBox.SelectedValue = Nothing
                    ' Selecting a workflow type while a type is already set is what first enables
                    ' the model group combo. Clearing either one disables it again.
                    If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And .WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                        FILTER_PANEL_DATA.ModelGroupID_CACHEITEM = Common.Helpers.APSV.DataLayer.ModelGroup_SimpleList.Get(.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ConsignmentClientIDFilterComboBox.SelectedValue, False, .OwnerClientIDFilterComboBox.SelectedValue, .ServiceContractIDFilterComboBox.SelectedValue, .WorkflowTypeIDFilterComboBox.SelectedValue)
                        If FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Success = False Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM, False)
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
                        .ModelGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ModelGroupID_CACHEITEM.Data, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPID, Common.DAL.Silos.ModelGroup_SimpleList.Fields.MODELGROUPNAME)
                        RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
                        .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .ModelGroupIDFilterComboBox.Clear()
                        .ModelGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
            Return
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence for the model group combo. It has no further dependents.
    ''' </summary>
    Public Sub ModelGroupIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg
                With .Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled_Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
            Return
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence for the asset status combo.
    ''' </summary>
    Public Sub FilterAssetStatusIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg
                With .Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled_Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
            Return
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence for the return reason combo.
    ''' </summary>
    Public Sub ReturnReasonIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg
                With .Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled_Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
            Return
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every text change, so each keystroke in the serial number box discards the cached
    ''' grid rows and recomputes permissions.
    ''' </summary>
    Public Sub AssetSerialNoFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg
                With .Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled_Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
            Return
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the From date loses focus. A value outside the picker's range is reported and then
    ''' cleared rather than clamped to the nearest limit.
    ''' </summary>
    Public Sub LastProcessedDateFromFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' Check min/max values
            If .LastProcessedDateFromFilterDatePicker.Value.HasValue Then
                ' Written as Not >= so that only a date strictly before MinValue fails. For
                ' example, with a MinValue of 01/01/2000, a value of 31/12/1999 shows "cannot be
                ' before 01/01/2000" and empties the picker.
                If Not .LastProcessedDateFromFilterDatePicker.Value.Value >= .LastProcessedDateFromFilterDatePicker.MinValue Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Last Processed Date From' cannot be before {0:dd/MM/yyyy}", .LastProcessedDateFromFilterDatePicker.MinValue))
                    .LastProcessedDateFromFilterDatePicker.Value = Nothing
                End If
            End If
            ' HasValue is checked again because the block above may have just cleared the value.
            ' This prevents a second message for the same entry.
            If .LastProcessedDateFromFilterDatePicker.Value.HasValue Then
                ' Only a date strictly after MaxValue fails. A date equal to MaxValue is kept.
                If Not .LastProcessedDateFromFilterDatePicker.Value.Value <= .LastProcessedDateFromFilterDatePicker.MaxValue Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Last Processed Date From' cannot be after {0:dd/MM/yyyy}", .LastProcessedDateFromFilterDatePicker.MaxValue))
                    .LastProcessedDateFromFilterDatePicker.Value = Nothing
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same min/max check as the From date, applied to the To date picker with its own limits.
    ''' </summary>
    Public Sub LastProcessedDateToFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' Check min/max values
            If .LastProcessedDateToFilterDatePicker.Value.HasValue Then
                ' A To date before the picker's MinValue is reported and cleared. The cleared
                ' value then leaves the range open-ended in FilterButton_Click's comparison.
                If Not .LastProcessedDateToFilterDatePicker.Value.Value >= .LastProcessedDateToFilterDatePicker.MinValue Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Last Processed Date To' cannot be before {0:dd/MM/yyyy}", .LastProcessedDateToFilterDatePicker.MinValue))
                    .LastProcessedDateToFilterDatePicker.Value = Nothing
                End If
            End If
            ' Rechecked for the same reason as in the From handler, since the first block may
            ' already have cleared the value.
            If .LastProcessedDateToFilterDatePicker.Value.HasValue Then
                If Not .LastProcessedDateToFilterDatePicker.Value.Value <= .LastProcessedDateToFilterDatePicker.MaxValue Then
                    RalnoRo.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("'Last Processed Date To' cannot be after {0:dd/MM/yyyy}", .LastProcessedDateToFilterDatePicker.MaxValue))
                    .LastProcessedDateToFilterDatePicker.Value = Nothing
                End If
            End If
        End With
    End Sub

#Region " State Management "

    ''' <summary>
    ''' Holds the State computed by the latest RefreshState call. It is overwritten on each refresh
    ''' and never updated anywhere else.
    ''' </summary>
    Private _currentState As State

    ''' <summary>
    ''' Read-only access for other classes in the assembly. It reflects the filters as they were at
    ''' the last RefreshState, not necessarily the values on screen now.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    ''' <summary>
    ''' Derives four flags from the cache and the filters, in constructor order. HasNoGridData is
    ''' set when the cache is Nothing or its data is empty. The other three are consignment-asset
    ''' workflow with no service contract, foreign-asset workflow with no consignment client, and
    ''' repat-asset workflow with no owner client. AndAlso ensures SelectedDataRow is read only when
    ''' a workflow type is selected.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(Grid_DATA.CacheItem Is Nothing OrElse Common.Helpers.GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data),
                                (.WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing AndAlso
                                 Common.Helpers.GeneralHelpers.ExactMatch(.WorkflowTypeIDFilterComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.WorkflowType.Fields.ISCONSIGNMENTASSET), True) AndAlso
                                 .ServiceContractIDFilterComboBox.SelectedValue Is Nothing),
                                (.WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing AndAlso
                                 Common.Helpers.GeneralHelpers.ExactMatch(.WorkflowTypeIDFilterComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.WorkflowType.Fields.ISFOREIGNASSET), True) AndAlso
                                 .ConsignmentClientIDFilterComboBox.SelectedValue Is Nothing),
                                (.WorkflowTypeIDFilterComboBox.SelectedValue IsNot Nothing AndAlso
                                 Common.Helpers.GeneralHelpers.ExactMatch(.WorkflowTypeIDFilterComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.WorkflowType.Fields.ISREPATASSET), True) AndAlso
                                 .OwnerClientIDFilterComboBox.SelectedValue Is Nothing))
        End With
    End Function

    ''' <summary>
    ''' Recomputes the state, then rebuilds the state-based permission of the affected controls.
    ''' Each control's permission is reset, given a state permission where a condition holds, and
    ''' applied.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                ' The state is taken first because every permission decision below reads this
                ' single snapshot.
                _currentState = GetState()
                ' Resetting drops the state permission set by the previous call, so a condition
                ' that no longer holds does not leave a control disabled.
                .GridTab.ControlPermissions.ResetState()

                .ModelGroupIDFilterComboBox.ControlPermissions.ResetState()

                .ExportReportButton.ControlPermissions.ResetState()

                ' Any one of these three conditions is enough to disable the model group combo.
                ' For example, a workflow row marked as a foreign asset with no consignment client
                ' selected disables it, and picking a client re-enables it on the next refresh.
                If _currentState.WorkflowTypeFilter_IsConsignmentAssetAndNoServiceContract Then .ModelGroupIDFilterComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                If _currentState.WorkflowTypeFilter_IsForeignAssetAndNoConsignmentClient Then .ModelGroupIDFilterComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                If _currentState.WorkflowTypeFilter_IsRepatAssetAndNoOwnerClient Then .ModelGroupIDFilterComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled

                ' With no cached rows there is nothing to export, so the export button is set to
                ' Enabled_Disabled until a filter produces data.
                If _currentState.HasNoGridData Then
                    .ExportReportButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled_Disabled
                End If

                ' Apply turns the accumulated reset and state settings into the control's visible
                ' permission. Skipping it would leave the new state permission without effect.
                .ModelGroupIDFilterComboBox.ControlPermissions.ApplyPermissionType()

                .ExportReportButton.ControlPermissions.ApplyPermissionType()
                ' The grid tab is reset and reapplied with no state permission of its own, so it
                ' falls back to whatever its other permission settings allow.
                .GridTab.ControlPermissions.ApplyPermissionType()
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Return
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
            Return
        Finally
            If _cfg.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

#End Region

End Class
End Namespace
