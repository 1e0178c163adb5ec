' Handles the user actions of a list screen that summarises client invoice lines: filter panel
' edits, the Filter and Clear buttons, keyboard shortcuts, grid row buttons, an Excel export and a
' custom refresh hook. All work goes through the Configuration passed to the constructor. Its
' Fields hold the controls, its DataBinder loads the grid and checks the filters, and the shared
' Grid_DATA and FILTER_PANEL_DATA holders carry the loaded grid data and the filter drop-down
' lists. Every filter change handler revalidates the filters, empties the grid cache and then
' calls RefreshState, which disables the export button while there is no grid data. Failures in
' the filter, keyboard and state handlers go to SetAbortAndClose, and each Finally block hands the
' screen to MainForm.ScreenCriticalError once the configuration is flagged to abort.
Imports RalnoRo.Reporting
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports GALROREN.Common
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers

Namespace ClientInvoiceLine_Summary.List
    ''' <summary>
    ''' Event handlers for one screen. Each handler reads and writes controls through _cfg.Fields,
    ''' so a handler can only run once the configuration has created its fields.
    ''' </summary>
    Public Class BusinessLogic
        ''' <summary>
        ''' Configuration shared with the rest of the screen. It is set once in the constructor, and
        ''' every handler uses it to reach fields, the data binder, abort flags and custom methods.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Last State built by RefreshState. It stays Nothing until RefreshState has run once, and
        ''' each call replaces it with a new instance instead of updating it.
        ''' </summary>
        Private _currentState As State
        ''' <summary>
        ''' Read-only view of _currentState for the rest of the assembly. It reflects the grid data
        ''' only as of the latest RefreshState call, not live.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        ''' <summary>
        ''' Only stores the configuration. No control is touched here, so construction does not
        ''' depend on the fields existing yet.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        Public Sub RefreshClientInvoiceLineButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Try
                    ' The refresh work itself is delegated to the configuration's CustomMethods.
                    ' The returned result is kept on the configuration, and a message box appears
                    ' only when that result reports a message.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.RefreshClientInvoiceLineButton_Click(sender, e)
                    If _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                Catch custom_ex As Exception
                    ' A failing custom method is only logged under this method's name and is never
                    ' shown to the user, so the screen stays open and silent.
                    MainForm.LogCustomMethodException(custom_ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceLine_Summary\ClientInvoiceLine_Summary.List\BusinessLogic.vb", "RefreshClientInvoiceLineButton_Click")
                End Try
            End With
        End Sub

        Public Sub ExportClientInvoiceLine_SummaryButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Try
                    ' The report takes thirteen arguments read straight from the filter controls,
                    ' not from the grid rows. The invoice is passed as the ClientInvoiceID kept in
                    ' Fields, not as the reference text shown in the selector.
                    Dim reporthelper = New ReportHelper(New Common.Reports.ClientInvoiceLine_Summary.Excel.Report(
                        .ClientIDFilterComboBox.SelectedValue,
                        .ProcessedFromDateFilterDatePicker.Value,
                        .ProcessedToDateFilterDatePicker.Value,
                        .InvoiceLineTypeIDFilterComboBox.SelectedValue,
                        .ClientInvoiceID,
                        .HazardousBatteryConsignmentClientIDFilterComboBox.SelectedValue,
                        .AssetTypeIDFilterComboBox.SelectedValue,
                        .AssetModelIDFilterComboBox.SelectedValue,
                        .SmartMeterGroupIDFilterComboBox.SelectedValue,
                        .HazardGroupIDFilterComboBox.SelectedValue,
                        .ClientPriceIDFilterComboBox.SelectedValue,
                        .HasClientPriceFilterCheckBox.IsChecked.Value,
                        .HasNoClientPriceFilterCheckBox.IsChecked.Value))
                    ' OpenAsExcel reports failure through its Boolean result, not an exception, so
                    ' the helper's ErrorMessage has to be shown here or the failure would go
                    ' unnoticed.
                    If Not reporthelper.OpenAsExcel() Then
                        MessageBoxHelper.ShowOK(reporthelper.ErrorMessage)
                    End If

                Catch custom_ex As Structures.CacheItemException
                    ' This clause must stay before the general Exception clause, because VB tests
                    ' Catch clauses in order and the general one would otherwise take it. This
                    ' branch shows the exception's UserErrorMessage rather than its raw message.
                    MainForm.LogCustomMethodException(custom_ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceLine_Summary\ClientInvoiceLine_Summary.List\BusinessLogic.vb", "ExportClientInvoiceLine_SummaryButton_Click")
                    MessageBoxHelper.ShowOK(custom_ex.UserErrorMessage)
                    Exit Sub
                Catch custom_ex As Exception
                    ' Any other failure is logged and its raw message shown. Unlike the filter
                    ' handlers, an export error does not flag the screen to abort.
                    MainForm.LogCustomMethodException(custom_ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\ClientInvoiceLine_Summary\ClientInvoiceLine_Summary.List\BusinessLogic.vb", "ExportClientInvoiceLine_SummaryButton_Click")
                    MessageBoxHelper.ShowOK(custom_ex.Message)
                    Exit Sub
                End Try
            End With
        End Sub

#Region " Form Methods"

        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            ' Shortcuts act only when the target button's permission is exactly CanEdit. Any
            ' exception here flags the screen for abort, just as the filter handlers do.
            Try
                With _cfg
                    'NOTE: Enables Alt+KeyStroke Access Keys - Do not write 'Select Case e.KeyCode' below this!
                    If e.KeyCode = 122 Then
                        ' Key code 122 is left to other handling and ends this method at once.
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        ' Alt+C also returns without action. These early exits sit first so those
                        ' keys never reach the branches below.
                        Exit Sub
                    ElseIf e.KeyCode = Keys.F4 Then ' F4: Toggle Filter Panel Expand/Collapse 
                        ' A width of 0 for the expanded filter panel column counts as collapsed.
                        ' Highlight is then called on the expand button; otherwise it is called on
                        ' the collapse button.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                    ElseIf e.Alt And e.KeyCode = Keys.F Then ' Alt+F: Filter
                        ' FilterButton_Click never reads its sender or event arguments, so calling
                        ' it with Nothing from a shortcut runs the same validation and refresh as
                        ' a mouse click. Focus is moved to the button first.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.CanEdit Then
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.Alt And e.KeyCode = Keys.L Then ' Alt+L: Clear
                        ' Same pattern for Clear, gated on the Clear button's own permission, so
                        ' the shortcut does nothing while that button is below CanEdit.
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.CanEdit Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch ex As Structures.ScreenDataException
                ' A ScreenDataException carries a message, parameter text and a user message,
                ' which are all passed on. Other exceptions are handed over alone.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Finally runs even when nothing was thrown, so an abort flag already set on the
                ' configuration also triggers the critical error here.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region " Grid Methods"

        Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As System.EventArgs)
            ' The grid is initialised lazily, only the first time the grid tab refreshes.
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

            ' Data is reloaded under three conditions: the screen is not yet initialised, the grid
            ' reports itself dirty, or Grid_DATA is no longer valid. When none holds, the grid
            ' keeps its current rows.
            If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Grid()
                ' Each reload raises the grid's dependency permission to CanEdit. Nothing in this
                ' class lowers it again.
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.CanEdit
            End If
        End Sub

        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                ' Grid buttons are dispatched by name. A name that matches neither case falls
                ' through the Select Case and has no effect.
                Select Case buttonName
                    Case "GRID_VIEWCLIENTINVOICELINEBUTTON"
                        ' A row whose ClientID cell is Nothing is ignored, so no screen opens for
                        ' it.
                        If row.Value(.Grid_Columns.ClientID) Is Nothing Then Exit Sub

                        ' The invoice line list is spawned with the row's client, invoice,
                        ' processed date, line type, asset, group, consignment client and price
                        ' values.
                        App.MainForm.OpenScreen(GetType(ClientInvoiceLine.List.Configuration), New ClientInvoiceLine.List.SpawnParameters() With
                                      {
                                        .ClientID = row.Value(Fields.Grid_Columns.ClientID),
                                        .ClientInvoiceID = row.Value(Fields.Grid_Columns.ClientInvoiceID),
                                        .ProcessedDate = row.Value(Fields.Grid_Columns.ProcessedDate),
                                        .InvoiceLineTypeID = row.Value(Fields.Grid_Columns.InvoiceLineTypeID),
                                        .AssetTypeID = row.Value(Fields.Grid_Columns.AssetTypeID),
                                        .AssetModelID = row.Value(Fields.Grid_Columns.AssetModelID),
                                        .SmartMeterGroupID = row.Value(Fields.Grid_Columns.SmartMeterGroupID),
                                        .HazardGroupID = row.Value(Fields.Grid_Columns.HazardGroupID),
                                        .HazardousBatteryConsignmentClientID = row.Value(Fields.Grid_Columns.HazardousBatteryConsignmentClientID),
                                        .ClientPriceID = row.Value(Fields.Grid_Columns.ClientPriceID)
                                      }, False)

                    Case "GRID_VIEWCLIENTPRICEBUTTON"
                        ' Same ClientID guard as the invoice line view.
                        If row.Value(.Grid_Columns.ClientID) Is Nothing Then Exit Sub

                        ' Only client, invoice line type and date are passed here, and the row's
                        ' ProcessedDate becomes the price list's FromDate.
                        App.MainForm.OpenScreen(GetType(ClientPrice.List.Configuration), New ClientPrice.List.SpawnParameters() With
                                      {
                                        .ClientID = row.Value(Fields.Grid_Columns.ClientID),
                                        .InvoiceLineTypeID = row.Value(Fields.Grid_Columns.InvoiceLineTypeID),
                                        .FromDate = row.Value(Fields.Grid_Columns.ProcessedDate)
                                      }, False)

                End Select
            End With
        End Sub

        ' Row event called by Windows Form
        Friend Sub Grid_RowDoubleClick(sender As Object, row As RalnoRo.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                ' A double-click reuses the invoice line button path, and so its ClientID guard.
                ' It fires only when the first dropdown menu item is CanEdit, or is CanExecute
                ' while being neither a data action nor modal. In every other case the
                ' double-click does nothing.
                If (.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = Security.PermissionType.CanEdit) OrElse
                         (.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.CurrentPermissionType = Security.PermissionType.CanExecute AndAlso
                         Not (.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).IsDataAction OrElse .Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(0).ControlPermissions.IsModal)) Then Grid_ButtonClick(sender, "GRID_VIEWCLIENTINVOICELINEBUTTON", row)
            End With

        End Sub

#End Region

#Region " FilterPanel Methods"

        Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                'Client-side validation
                Dim error_messages As List(Of String) = New List(Of String)

                ' The only cross-field rule checked is that From may not be later than To.
                ' Messages are gathered in a list and shown together, one per line.
                If .ProcessedFromDateFilterDatePicker.Value > .ProcessedToDateFilterDatePicker.Value Then error_messages.Add("'From Date' cannot be after 'To Date'")

                If error_messages.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbNewLine, error_messages))
                    ' A failed validation returns before anything is reset, so the grid cache and
                    ' the filter-applied flag keep their previous values.
                    Exit Sub
                End If

                ' The cache is emptied before Refresh. GetState treats a missing cache item as no
                ' grid data until something loads it again.
                Grid_DATA.CacheItem = Nothing

                ' The flag is True only after this explicit filter. Every filter change handler
                ' and Clear set it back to False.
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub

        Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                ' Clear discards the cached grid data and replaces the spawn parameters with a new
                ' default instance before it resets each filter control.
                Grid_DATA.CacheItem = Nothing
                _cfg.SpawnParameters = New SpawnParameters()

                .ClientIDFilterComboBox.SelectedValue = Nothing
                ' From is reset to the first day of the current month. If SysDate is the 17th, (17
                ' - 1) * -1 gives -16 days, which lands on the 1st; on the 1st itself the offset
                ' is 0.
                .ProcessedFromDateFilterDatePicker.Value = APSV.SysDate.Value.AddDays((APSV.SysDate.Value.Day - 1) * -1)
                ' To is reset to SysDate itself. From is then never later than To, so the default
                ' range passes the check in FilterButton_Click.
                .ProcessedToDateFilterDatePicker.Value = APSV.SysDate
                .InvoiceLineTypeIDFilterComboBox.SelectedValue = Nothing
                ' The invoice filter is held twice, as the ID in Fields and as the text in the
                ' selector, so both must be cleared together.
                .ClientInvoiceID = Nothing
                .ClientInvoiceIDFilterSelector.Value = Nothing
                .HazardousBatteryConsignmentClientIDFilterComboBox.SelectedValue = Nothing
                .AssetTypeIDFilterComboBox.SelectedValue = Nothing
                .AssetModelIDFilterComboBox.SelectedValue = Nothing
                .SmartMeterGroupIDFilterComboBox.SelectedValue = Nothing
                .HazardGroupIDFilterComboBox.SelectedValue = Nothing
                .ClientPriceIDFilterComboBox.SelectedValue = Nothing
                ' Both price checkboxes are cleared, leaving neither price condition active.
                .HasClientPriceFilterCheckBox.IsChecked = False
                .HasNoClientPriceFilterCheckBox.IsChecked = False

                ' After Clear the filter counts as not applied, unlike after FilterButton_Click,
                ' before the configuration refreshes.
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

        ' Submit events called by Windows Form
        Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Collapse Filter Panel
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            ' After collapsing, focus is passed through SelectNextControl, starting from the first
            ' child control of the content panel.
            _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL).Controls(0), True)
        End Sub

        Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Expand Filter Panel
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            ' After expanding, focus moves to the first filter control.
            _cfg.SelectFirstFilter()
        End Sub

        Public Sub ClientInvoiceIDFilterSelector_Button_Click(ByVal sender As Object, e As EventArgs)
            With _cfg.Fields
                ' The invoice selector dialog opens scoped to the client chosen in the filter,
                ' with no invoice preselected.
                Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.ClientInvoice.Selector.Configuration), New GALROREN.Main.Screens.ClientInvoice.Selector.SpawnParameters() With {.Main_ClientID = _cfg.Fields.ClientIDFilterComboBox.SelectedValue, .ClientInvoiceID = Nothing})

                ' Any result other than Cancel is accepted. The dialog's Fields are cast to the
                ' selector's Fields type to read the chosen ID and its InvoiceRef text.
                If result.Result <> Windows.Forms.DialogResult.Cancel Then
                    .ClientInvoiceID = CType(result.Fields, ClientInvoice.Selector.Fields).ClientInvoiceID
                    .ClientInvoiceIDFilterSelector.Value = CType(result.Fields, ClientInvoice.Selector.Fields).InvoiceRef
                End If
            End With
        End Sub

        Public Sub ClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' Each filter handler first rechecks the whole filter set through
                    ' DataBinder.Filters_IsValid. It then enables or blocks the Filter button, so
                    ' the button matches the latest combination.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.CanEdit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.CannotExecute
                    End If

                    ' A client change discards any chosen invoice, because the selector is opened
                    ' scoped to the client and the old choice may not belong to the new one.
                    .ClientInvoiceID = Nothing
                    .ClientInvoiceIDFilterSelector.Value = Nothing

                    ' The invoice selector button can be used only while a client is chosen.
                    If .ClientIDFilterComboBox.SelectedValue IsNot Nothing Then
                        .ClientInvoiceIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.CanEdit
                    Else
                        .ClientInvoiceIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.CannotExecute
                    End If

                    ' The price filter is cleared before its list is rebuilt, since the client is
                    ' one of the price lookup's arguments.
                    .ClientPriceIDFilterComboBox.SelectedValue = Nothing

                    ' Prices are loaded only when both the client and the invoice line type are
                    ' set. The query also narrows by asset model, asset type, hazard group and
                    ' smart meter group, with whatever values they hold now. Without a line type,
                    ' for example, the price combo is cleared and drops to CanExecute.
                    If .ClientIDFilterComboBox.SelectedValue IsNot Nothing And .InvoiceLineTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                        FILTER_PANEL_DATA.ClientPriceID_CACHEITEM = APSV.DataLayer.ClientPrice_SimpleList.Get(.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ClientIDFilterComboBox.SelectedValue, .HazardGroupIDFilterComboBox.SelectedValue, .InvoiceLineTypeIDFilterComboBox.SelectedValue, .SmartMeterGroupIDFilterComboBox.SelectedValue)
                        ' A failed lookup becomes a ScreenDataException, which the Catch below
                        ' turns into an abort of the screen.
                        If Not FILTER_PANEL_DATA.ClientPriceID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientPriceID_CACHEITEM)
                        ' WFSV.IsSuppressEvents is raised only around Initialize and lowered
                        ' straight after, so only the list population sits inside that window.
                        WFSV.IsSuppressEvents = True
                        .ClientPriceIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientPriceID_CACHEITEM.Data, DAL.Silos.ClientPrice_SimpleList.Fields.CLIENTPRICEID, DAL.Silos.ClientPrice_SimpleList.Fields.CLIENTPRICEREF)
                        WFSV.IsSuppressEvents = False
                        .ClientPriceIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.CanEdit
                    Else
                        .ClientPriceIDFilterComboBox.Clear()
                        .ClientPriceIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.CanExecute
                    End If

                    ' Clear Grid Cache
                    Grid_DATA.CacheItem = Nothing

                    ' Pass Filters to Grid
                    If _cfg.IsInitialised Then
                        ' Once the screen is initialised, a filter change marks the filter as not
                        ' applied and lets the configuration recompute content panel visibility.
                        ' While the screen is not initialised this step is skipped.
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility()
                    End If

                    ' RefreshState runs last, after the cache has been emptied, so the export
                    ' button becomes CannotExecute until grid data is loaded again.
                    Me.RefreshState()
                End With
            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Same abort hand-off as every other filter handler.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub ProcessedFromDateFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' A date change rebuilds no dependent list. It only revalidates, empties the
                    ' grid cache and refreshes state.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.CanEdit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.CannotExecute
                    End If

                    ' Clear Grid Cache
                    Grid_DATA.CacheItem = Nothing

                    ' Pass Filters to Grid
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility()
                    End If

                    Me.RefreshState()
                End With
            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub ProcessedToDateFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' Mirrors the From date handler step for step.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.CanEdit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.CannotExecute
                    End If

                    ' Clear Grid Cache
                    Grid_DATA.CacheItem = Nothing

                    ' Pass Filters to Grid
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility()
                    End If

                    Me.RefreshState()
                End With
            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub InvoiceLineTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' The invoice line type is the second value the price lookup needs. Changing
                    ' it rebuilds or clears the price filter just as a client change does, but
                    ' leaves the chosen invoice alone.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.CanEdit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.CannotExecute
                    End If

                    .ClientPriceIDFilterComboBox.SelectedValue = Nothing

                    If .ClientIDFilterComboBox.SelectedValue IsNot Nothing And .InvoiceLineTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                        FILTER_PANEL_DATA.ClientPriceID_CACHEITEM = APSV.DataLayer.ClientPrice_SimpleList.Get(.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ClientIDFilterComboBox.SelectedValue, .HazardGroupIDFilterComboBox.SelectedValue, .InvoiceLineTypeIDFilterComboBox.SelectedValue, .SmartMeterGroupIDFilterComboBox.SelectedValue)
                        If Not FILTER_PANEL_DATA.ClientPriceID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientPriceID_CACHEITEM)
                        WFSV.IsSuppressEvents = True
                        .ClientPriceIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientPriceID_CACHEITEM.Data, DAL.Silos.ClientPrice_SimpleList.Fields.CLIENTPRICEID, DAL.Silos.ClientPrice_SimpleList.Fields.CLIENTPRICEREF)
                        WFSV.IsSuppressEvents = False
                        .ClientPriceIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.CanEdit
                    Else
                        .ClientPriceIDFilterComboBox.Clear()
                        .ClientPriceIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.CanExecute
                    End If

                    ' Clear Grid Cache
                    Grid_DATA.CacheItem = Nothing

                    ' Pass Filters to Grid
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility()
                    End If

                    Me.RefreshState()
                End With
            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub ClientInvoiceIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' Only revalidates, empties the grid cache and refreshes state. The stored
                    ' ClientInvoiceID is not read or changed here.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.CanEdit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.CannotExecute
                    End If

                    ' Clear Grid Cache
                    Grid_DATA.CacheItem = Nothing

                    ' Pass Filters to Grid
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility()
                    End If

                    Me.RefreshState()
                End With
            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub HazardousBatteryConsignmentClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' This consignment client is not an argument of the price lookup, so unlike
                    ' the main client it leaves the price list untouched.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.CanEdit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.CannotExecute
                    End If

                    ' Clear Grid Cache
                    Grid_DATA.CacheItem = Nothing

                    ' Pass Filters to Grid
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility()
                    End If

                    Me.RefreshState()
                End With
            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.CanEdit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.CannotExecute
                    End If

                    ' Asset model depends on asset type, so it is reset and reloaded first. The
                    ' price list is rebuilt afterwards, so its query sees the asset model as it
                    ' stands after this reset.
                    .AssetModelIDFilterComboBox.SelectedValue = Nothing

                    If .AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                        ' Asset models are requested for the chosen type only, with the first and
                        ' third arguments fixed at Nothing and False.
                        FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, False)
                        If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)
                        WFSV.IsSuppressEvents = True
                        .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID, DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)
                        WFSV.IsSuppressEvents = False
                        .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.CanEdit
                    Else
                        ' With no asset type, the asset model list is emptied and its dependency
                        ' permission drops to CanExecute.
                        .AssetModelIDFilterComboBox.Clear()
                        .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.CanExecute
                    End If

                    ' Asset type is also a price lookup argument, so the price filter is reset and
                    ' rebuilt as in the client handler.
                    .ClientPriceIDFilterComboBox.SelectedValue = Nothing

                    If .ClientIDFilterComboBox.SelectedValue IsNot Nothing And .InvoiceLineTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                        FILTER_PANEL_DATA.ClientPriceID_CACHEITEM = APSV.DataLayer.ClientPrice_SimpleList.Get(.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ClientIDFilterComboBox.SelectedValue, .HazardGroupIDFilterComboBox.SelectedValue, .InvoiceLineTypeIDFilterComboBox.SelectedValue, .SmartMeterGroupIDFilterComboBox.SelectedValue)
                        If Not FILTER_PANEL_DATA.ClientPriceID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientPriceID_CACHEITEM)
                        WFSV.IsSuppressEvents = True
                        .ClientPriceIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientPriceID_CACHEITEM.Data, DAL.Silos.ClientPrice_SimpleList.Fields.CLIENTPRICEID, DAL.Silos.ClientPrice_SimpleList.Fields.CLIENTPRICEREF)
                        WFSV.IsSuppressEvents = False
                        .ClientPriceIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.CanEdit
                    Else
                        .ClientPriceIDFilterComboBox.Clear()
                        .ClientPriceIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.CanExecute
                    End If

                    ' Clear Grid Cache
                    Grid_DATA.CacheItem = Nothing

                    ' Pass Filters to Grid
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility()
                    End If

                    Me.RefreshState()
                End With
            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.CanEdit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.CannotExecute
                    End If

                    ' Asset model feeds the price lookup, so the price filter is rebuilt. No other
                    ' list depends on it.
                    .ClientPriceIDFilterComboBox.SelectedValue = Nothing

                    If .ClientIDFilterComboBox.SelectedValue IsNot Nothing And .InvoiceLineTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                        FILTER_PANEL_DATA.ClientPriceID_CACHEITEM = APSV.DataLayer.ClientPrice_SimpleList.Get(.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ClientIDFilterComboBox.SelectedValue, .HazardGroupIDFilterComboBox.SelectedValue, .InvoiceLineTypeIDFilterComboBox.SelectedValue, .SmartMeterGroupIDFilterComboBox.SelectedValue)
                        If Not FILTER_PANEL_DATA.ClientPriceID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientPriceID_CACHEITEM)
                        WFSV.IsSuppressEvents = True
                        .ClientPriceIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientPriceID_CACHEITEM.Data, DAL.Silos.ClientPrice_SimpleList.Fields.CLIENTPRICEID, DAL.Silos.ClientPrice_SimpleList.Fields.CLIENTPRICEREF)
                        WFSV.IsSuppressEvents = False
                        .ClientPriceIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.CanEdit
                    Else
                        .ClientPriceIDFilterComboBox.Clear()
                        .ClientPriceIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.CanExecute
                    End If

                    ' Clear Grid Cache
                    Grid_DATA.CacheItem = Nothing

                    ' Pass Filters to Grid
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility()
                    End If

                    Me.RefreshState()
                End With
            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub SmartMeterGroupIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.CanEdit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.CannotExecute
                    End If

                    ' Smart meter group is a price lookup argument, so the same price rebuild
                    ' follows.
                    .ClientPriceIDFilterComboBox.SelectedValue = Nothing

                    If .ClientIDFilterComboBox.SelectedValue IsNot Nothing And .InvoiceLineTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                        FILTER_PANEL_DATA.ClientPriceID_CACHEITEM = APSV.DataLayer.ClientPrice_SimpleList.Get(.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ClientIDFilterComboBox.SelectedValue, .HazardGroupIDFilterComboBox.SelectedValue, .InvoiceLineTypeIDFilterComboBox.SelectedValue, .SmartMeterGroupIDFilterComboBox.SelectedValue)
                        If Not FILTER_PANEL_DATA.ClientPriceID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientPriceID_CACHEITEM)
                        WFSV.IsSuppressEvents = True
                        .ClientPriceIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientPriceID_CACHEITEM.Data, DAL.Silos.ClientPrice_SimpleList.Fields.CLIENTPRICEID, DAL.Silos.ClientPrice_SimpleList.Fields.CLIENTPRICEREF)
                        WFSV.IsSuppressEvents = False
                        .ClientPriceIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.CanEdit
                    Else
                        .ClientPriceIDFilterComboBox.Clear()
                        .ClientPriceIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.CanExecute
                    End If

                    ' Clear Grid Cache
                    Grid_DATA.CacheItem = Nothing

                    ' Pass Filters to Grid
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility()
                    End If

                    Me.RefreshState()
                End With
            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub HazardGroupIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.CanEdit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.CannotExecute
                    End If

                    ' Hazard group is a price lookup argument too, so the price list is reset and
                    ' rebuilt in the same way.
                    .ClientPriceIDFilterComboBox.SelectedValue = Nothing

                    If .ClientIDFilterComboBox.SelectedValue IsNot Nothing And .InvoiceLineTypeIDFilterComboBox.SelectedValue IsNot Nothing Then
                        FILTER_PANEL_DATA.ClientPriceID_CACHEITEM = APSV.DataLayer.ClientPrice_SimpleList.Get(.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ClientIDFilterComboBox.SelectedValue, .HazardGroupIDFilterComboBox.SelectedValue, .InvoiceLineTypeIDFilterComboBox.SelectedValue, .SmartMeterGroupIDFilterComboBox.SelectedValue)
                        If Not FILTER_PANEL_DATA.ClientPriceID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientPriceID_CACHEITEM)
                        WFSV.IsSuppressEvents = True
                        .ClientPriceIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientPriceID_CACHEITEM.Data, DAL.Silos.ClientPrice_SimpleList.Fields.CLIENTPRICEID, DAL.Silos.ClientPrice_SimpleList.Fields.CLIENTPRICEREF)
                        WFSV.IsSuppressEvents = False
                        .ClientPriceIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.CanEdit
                    Else
                        .ClientPriceIDFilterComboBox.Clear()
                        .ClientPriceIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.CanExecute
                    End If

                    ' Clear Grid Cache
                    Grid_DATA.CacheItem = Nothing

                    ' Pass Filters to Grid
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility()
                    End If

                    Me.RefreshState()
                End With
            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub ClientPriceIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    ' A change to the price filter itself rebuilds nothing. It only revalidates,
                    ' empties the cache and refreshes state.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.CanEdit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.CannotExecute
                    End If

                    ' Clear Grid Cache
                    Grid_DATA.CacheItem = Nothing

                    ' Pass Filters to Grid
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility()
                    End If

                    Me.RefreshState()
                End With
            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub HasClientPriceFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.CanEdit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.CannotExecute
                    End If

                    ' The two price checkboxes exclude each other. Ticking Has Client Price
                    ' unticks Has No Client Price, while unticking it leaves the other box
                    ' unchanged.
                    If .HasClientPriceFilterCheckBox.IsChecked = True Then .HasNoClientPriceFilterCheckBox.IsChecked = False

                    ' Clear Grid Cache
                    Grid_DATA.CacheItem = Nothing

                    ' Pass Filters to Grid
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility()
                    End If

                    Me.RefreshState()
                End With
            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub HasNoClientPriceFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.CanEdit
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.CannotExecute
                    End If

                    ' Mirror of the rule above, so at most one of the two price boxes stays
                    ' ticked.
                    If .HasNoClientPriceFilterCheckBox.IsChecked = True Then .HasClientPriceFilterCheckBox.IsChecked = False

                    ' Clear Grid Cache
                    Grid_DATA.CacheItem = Nothing

                    ' Pass Filters to Grid
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility()
                    End If

                    Me.RefreshState()
                End With
            Catch ex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#Region " Leave Handlers"

        Public Sub ProcessedFromDateFilterDatePicker_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                ' When focus leaves the From date, a value outside the picker's MinValue and
                ' MaxValue is reported, with the limit formatted as dd/MM/yyyy. The value is then
                ' cleared rather than clamped, and an empty value is left alone.
                If .ProcessedFromDateFilterDatePicker.Value IsNot Nothing Then
                    If .ProcessedFromDateFilterDatePicker.Value < .ProcessedFromDateFilterDatePicker.MinValue Then
                        MessageBoxHelper.ShowOK($"'From Date' cannot be before {.ProcessedFromDateFilterDatePicker.MinValue:dd/MM/yyyy}")
                        .ProcessedFromDateFilterDatePicker.Value = Nothing
                    End If
                End If

                ' The value is tested for Nothing again because the minimum check above may have
                ' just cleared it, in which case the maximum check is skipped.
                If .ProcessedFromDateFilterDatePicker.Value IsNot Nothing Then
                    If .ProcessedFromDateFilterDatePicker.Value > .ProcessedFromDateFilterDatePicker.MaxValue Then
                        MessageBoxHelper.ShowOK($"'From Date' cannot be after {.ProcessedFromDateFilterDatePicker.MaxValue:dd/MM/yyyy}")
                        .ProcessedFromDateFilterDatePicker.Value = Nothing
                    End If
                End If
            End With
        End Sub

        Public Sub ProcessedToDateFilterDatePicker_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                ' Same range rule for the To date: report the limit, then clear the value.
                If .ProcessedToDateFilterDatePicker.Value IsNot Nothing Then
                    If .ProcessedToDateFilterDatePicker.Value < .ProcessedToDateFilterDatePicker.MinValue Then
                        MessageBoxHelper.ShowOK($"'To Date' cannot be before {.ProcessedToDateFilterDatePicker.MinValue:dd/MM/yyyy}")
                        .ProcessedToDateFilterDatePicker.Value = Nothing
                    End If
                End If

                ' Guarded again for a value that the minimum check just cleared.
                If .ProcessedToDateFilterDatePicker.Value IsNot Nothing Then
                    If .ProcessedToDateFilterDatePicker.Value > .ProcessedToDateFilterDatePicker.MaxValue Then
                        MessageBoxHelper.ShowOK($"'To Date' cannot be after {.ProcessedToDateFilterDatePicker.MaxValue:dd/MM/yyyy}")
                        .ProcessedToDateFilterDatePicker.Value = Nothing
                    End If
                End If
            End With
        End Sub

#End Region

#End Region

#Region " State Methods"

        Protected Function GetState() As State
            With _cfg.Fields
                ' No grid data means either no cache item at all, as after any filter change or
                ' Clear, or a cache item whose Data IsEmpty reports as empty.
                Return New State(hasNoGridData:=Grid_DATA.CacheItem Is Nothing OrElse IsEmpty(Grid_DATA.CacheItem.Data))
            End With
        End Function

        Public Sub RefreshState()
            Try
                ' The state is rebuilt from the cache before any permission is touched, so
                ' CurrentState and the permissions applied below agree.
                With _cfg.Fields
                    ' Load existing State
                    _currentState = GetState()

                    ' Manually Reset State because you cannot implement bindings which decide Permission State
                    .GridTab.ControlPermissions.ResetState()
                    ' Both controls are reset on every call, so only the current HasNoGridData
                    ' result decides the export button. With no data its state type becomes
                    ' CannotExecute before the permissions are applied; with data it keeps the
                    ' reset base.
                    .ExportClientInvoiceLine_SummaryButton.ControlPermissions.ResetState()

                    ' Set Control State Base Permission Type
                    If _currentState.HasNoGridData Then .ExportClientInvoiceLine_SummaryButton.ControlPermissions.StatePermissionType = Security.PermissionType.CannotExecute

                    ' Apply Control State Permission Types
                    .ExportClientInvoiceLine_SummaryButton.ControlPermissions.ApplyPermissionType()

                    ' Apply Control Permissions to Controls
                    .GridTab.ControlPermissions.ApplyPermissionType()
                End With
            Catch ex As Structures.ScreenDataException
                ' Errors while applying permissions abort the screen the same way as in the filter
                ' handlers.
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
