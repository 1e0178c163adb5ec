' Runs the list screen for client invoice lines: its filter panel, results grid, Excel export, row
' buttons and keyboard shortcuts. Every handler works through the configuration held in _cfg,
' reading and writing its Fields controls, its DataBinder and its screen flags. A filter change
' rechecks filter validity, reloads any dependent dropdown lists, drops the cached grid and export
' data, hides the content panel once the screen has loaded, and ends with RefreshState, which
' re-derives the export button's permission from whether grid data is present. The grid is
' reloaded in RefreshGrids_GridTab, while the Filter and Clear buttons and tab changes request a
' screen Refresh. KeyDown, RefreshState and the filter-change handlers turn exceptions into
' SetAbortAndClose and then close the screen through ScreenCriticalError in their Finally blocks.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Layout
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports GALROREN.Common
Imports GALROREN.Common.Extensions
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.DAL
Imports RalnoRo.Form.Interfaces


Namespace ClientInvoiceLine.List

    ''' <summary>
    ''' Holds no data of its own beyond _cfg and CurrentState, so all screen state lives in the
    ''' configuration, its Fields and the data items such as Grid_DATA and FILTER_PANEL_DATA.
    ''' </summary>
    Public Class BusinessLogic

#Region "Properties and Constructors"

        ''' <summary>
        ''' Set once in the constructor and never replaced; each handler reaches the controls, the
        ''' data binder and the flags IsInitialised, IsFilterButtonClicked and IsAbortAndClose
        ''' through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Read-only to other code, but RefreshState writes it through the auto-property's backing
        ''' field _CurrentState. It stays Nothing until RefreshState first runs, so HasNoGridData
        ''' cannot be read before then.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State

        ''' <summary>
        ''' Only stores the configuration; no control or data work happens here.
        ''' </summary>
        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

        ''' <summary>
        ''' Any tab switch triggers the full screen Refresh; nothing here checks which tab became
        ''' active.
        ''' </summary>
        Friend Sub TabChanged(sender As Object, e As EventArgs)
            'Refresh the screen
            _cfg.Refresh()
        End Sub

        ''' <summary>
        ''' Builds the Excel report from the current values of the filter controls, passed as twenty
        ''' positional arguments that must stay in the report constructor's order. The invoice and
        ''' sales order filters pass the hidden ClientInvoiceID and SalesOrderID keys, not the
        ''' selector text. Each change handler clears Grid_DATA.CacheItem before RefreshState, and
        ''' RefreshState disables this button while grid data is absent, which keeps the export tied
        ''' to a loaded grid.
        ''' </summary>
        Public Sub ExportClientInvoiceLineButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Try
                    ' The two price check boxes are passed through IsChecked.Value as plain
                    ' Booleans; ClearFilterButton_Click resets them to False rather than Nothing,
                    ' so after a clear they still have a value to pass.
                    Dim rh As New RalnoRo.Reporting.Helpers.ReportHelper(New GALROREN.Common.Reports.ClientInvoiceLine.Excel.Report(.ClientIDFilterComboBox.SelectedValue, .ClientInvoiceID, .InvoiceLineTypeIDFilterComboBox.SelectedValue, .ProcessedDateFilterDatePicker.Value, .HazardousBatteryConsignmentClientIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .AssetModelIDFilterComboBox.SelectedValue, .SmartMeterGroupIDFilterComboBox.SelectedValue, .HazardGroupIDFilterComboBox.SelectedValue, .ClientPriceIDFilterComboBox.SelectedValue, .HasClientPriceFilterCheckBox.IsChecked.Value, .HasNoClientPriceFilterCheckBox.IsChecked.Value, CStr(.AssetSerialNoFilterTextBox.Value), .ServiceContractIDFilterComboBox.SelectedValue, .SalesOrderID, .ClientInvoiceGroupIDFilterComboBox.SelectedValue, .DispatchOrderNoFilterTextBox.Value, .DispatchLoadNoFilterTextBox.Value, .CertificateNoFilterTextBox.Value, CStr(.StockLocationNameFilterTextBox.Value)))
                    ' OpenAsExcel reports failure by returning False with ErrorMessage filled
                    ' instead of throwing, so that path needs its own message box; exceptions
                    ' raised while building the report reach the Catch blocks below.
                    If Not rh.OpenAsExcel() Then MessageBoxHelper.ShowOK(rh.ErrorMessage)
                Catch cti As CacheItemException
                    ' A CacheItemException is logged and its user message shown. Any other
                    ' exception is logged and its message shown. Unlike the filter handlers, an
                    ' export failure never aborts and closes the screen.
                    MainForm.LogCustomMethodException(cti)
                    MessageBoxHelper.ShowOK(cti.UserErrorMessage)
                    Return
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(ex.Message)
                    Return
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Maps shortcut keys by numeric key code, each matching the Keys value named in the
        ''' comment above its test. In the Alt tests, = binds tighter than And, so each reads as
        ''' e.Alt And (KeyCode = n). Every recognised key returns at once, so later tests do not
        ''' run; F11 and Alt+C return without doing anything.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            Try
                With _cfg
                    'F11
                    If e.KeyCode = 122 Then Return
                    'Alt C
                    If e.Alt And e.KeyCode = 67 Then Return
                    'F4
                    If e.KeyCode = 115 Then
                        ' A zero-width expanded filter column means the filter panel is collapsed,
                        ' so F4 highlights the expand button; any other width highlights the
                        ' collapse button. Only Highlight is called here; the panel is not
                        ' expanded or collapsed.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Return
                    End If
                    'Alt F
                    If e.Alt And e.KeyCode = 70 Then
                        ' The shortcut follows the button's own permission: it runs only while the
                        ' filter button's current permission is Enabled, so when Filters_IsValid
                        ' has disabled the button, Alt+F is disabled too. Focus moves to the
                        ' button first, and the click handler gets Nothing for sender and e, which
                        ' FilterButton_Click does not read.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Return
                    End If
                    'Alt L
                    If e.Alt And e.KeyCode = 76 Then
                        ' Alt+L mirrors Alt+F for the clear button, with the same permission gate
                        ' and the same Nothing arguments, which ClearFilterButton_Click does not
                        ' use.
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Return
                    End If

                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException passes on its parameter text and user message; any other
                ' exception is recorded with SetAbortAndClose's defaults. The Finally test runs on
                ' success as well, so an abort flag that is already set is acted on here too.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Loads the grid on demand. The grid control is initialised only once; its data is
        ''' reloaded when the screen has not finished its first load, when the grid is marked dirty,
        ''' or when Grid_DATA reports itself invalid. If none holds, the grid keeps its current rows
        ''' and permissions.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
            'Initialise grid if not already initialised
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

            If _
                Not _cfg.IsInitialised _
                OrElse _cfg.Fields.Grid.IsDirty _
                OrElse Not Grid_DATA.IsValid _
            Then
                ' The dependency permission is set to Enabled after each reload and is left
                ' unchanged when no reload is needed.
                _cfg.DataBinder.Refresh_Grid()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If

        End Sub

        ''' <summary>
        ''' Dispatches the grid's row buttons by name, opening another screen with the row's key for
        ''' that screen in its spawn parameters. The names are string literals that must match those
        ''' given to the grid's buttons; an unknown name falls to Case Else and does nothing. Each
        ''' case first requires a ClientInvoiceLineID on the row, whichever ID it then passes on.
        ''' </summary>
        Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With _cfg.Fields
                Select Case buttonName

                    Case "GRID_EDITCLIENTINVOICEBUTTON"
                        'Open the Client Invoice Screen
                        If row.Value(Fields.Grid_Columns.ClientInvoiceLineID) Is Nothing Then Exit Select
                        ' OpenScreen takes the target screen's Configuration type plus a
                        ' SpawnParameters object; here the row's ClientInvoiceID selects the
                        ' invoice to show.
                        App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.ClientInvoice.Details.Configuration), New GALROREN.Main.Screens.ClientInvoice.Details.SpawnParameters With {.ClientInvoiceID = row.Value(Fields.Grid_Columns.ClientInvoiceID)})
                    Case "GRID_EDITASSET_AUDITTRAILBUTTON"
                        'Open the Asset Audit Trail Screen
                        If row.Value(Fields.Grid_Columns.ClientInvoiceLineID) Is Nothing Then Exit Select
                        ' The three asset buttons open the same asset details screen with the
                        ' row's AssetID and differ only in the tab flag they set:
                        ' IsSalesOrderLine_AuditTrailTab here, IsAssetStorageTab and IsMovementTab
                        ' in the next two cases. Grid_RowDoubleClick reuses this case by its name.
                        App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.Asset.Details.Configuration), New GALROREN.Main.Screens.Asset.Details.SpawnParameters With {.AssetID = row.Value(Fields.Grid_Columns.AssetID), .IsSalesOrderLine_AuditTrailTab = True})
                    Case "GRID_EDITASSET_ASSETSTORAGEBUTTON"
                        'Open the Asset Storage Screen
                        If row.Value(Fields.Grid_Columns.ClientInvoiceLineID) Is Nothing Then Exit Select
                        App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.Asset.Details.Configuration), New GALROREN.Main.Screens.Asset.Details.SpawnParameters With {.AssetID = row.Value(Fields.Grid_Columns.AssetID), .IsAssetStorageTab = True})
                    Case "GRID_EDITASSET_MOVEMENTBUTTON"
                        'Open the Asset Movement Screen
                        If row.Value(Fields.Grid_Columns.ClientInvoiceLineID) Is Nothing Then Exit Select
                        App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.Asset.Details.Configuration), New GALROREN.Main.Screens.Asset.Details.SpawnParameters With {.AssetID = row.Value(Fields.Grid_Columns.AssetID), .IsMovementTab = True})
                    Case "GRID_EDITDESTRUCTIONCERTIFICATEBUTTON"
                        'Open the Destruction Certificate Screen
                        If row.Value(Fields.Grid_Columns.ClientInvoiceLineID) Is Nothing Then Exit Select
                        ' Uses the row's DestructionCertificateID, so a line without a certificate
                        ' passes an empty key to the details screen.
                        App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.DestructionCertificate.Details.Configuration), New GALROREN.Main.Screens.DestructionCertificate.Details.SpawnParameters With {.DestructionCertificateID = row.Value(Fields.Grid_Columns.DestructionCertificateID)})
                    Case "GRID_EDITSALESORDERBUTTON"
                        'Open the SalesOrder Screen
                        If row.Value(Fields.Grid_Columns.ClientInvoiceLineID) Is Nothing Then Exit Select
                        ' Passes the row's SalesOrderID to the sales order details screen.
                        App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.SalesOrder.Details.Configuration), New GALROREN.Main.Screens.SalesOrder.Details.SpawnParameters With {.SalesOrderID = row.Value(Fields.Grid_Columns.SalesOrderID)})
                    Case "GRID_EDITDISPATCHLOADBUTTON"
                        'Open the DispatchLoad Screen
                        If row.Value(Fields.Grid_Columns.ClientInvoiceLineID) Is Nothing Then Exit Select
                        ' Passes the row's DispatchLoadID to the dispatch load details screen.
                        App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.DispatchLoad.Details.Configuration), New GALROREN.Main.Screens.DispatchLoad.Details.SpawnParameters With {.DispatchLoadID = row.Value(Fields.Grid_Columns.DispatchLoadID)})

                    Case Else

                End Select
            End With

        End Sub

        ''' <summary>
        ''' Makes a double-click act as the audit trail button, but only when the dropdown menu item
        ''' at index 1 may be used and the row is an asset activity.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
            With _cfg.Fields
                ' AndAlso binds tighter than OrElse, so the test reads (item Enabled OrElse (item
                ' ReadOnly AndAlso not a data action AndAlso not modal)) AndAlso row
                ' IsAssetActivity. For example, a ReadOnly item that is neither a data action nor
                ' modal, on a row whose IsAssetActivity is True, opens the audit trail; the same
                ' row with the item Disabled does nothing.
                If (Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.CurrentPermissionType = PermissionType.[ReadOnly] AndAlso Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).IsDataAction AndAlso Not Fields.Grid_Columns.GridDropdownButton.DropDownButtonMenuItems(1).ControlPermissions.IsModal) AndAlso row.Value(Fields.Grid_Columns.IsAssetActivity) Then Grid_ButtonClick(sender, "GRID_EDITASSET_AUDITTRAILBUTTON", row)
            End With
        End Sub

        ''' <summary>
        ''' Starts a filtered load: both cached data items are dropped, IsFilterButtonClicked
        ''' records that the user asked for data, and Refresh rebuilds the screen. The caches are
        ''' cleared before Refresh so that Refresh does not find the results of the previous query.
        ''' </summary>
        Public Sub FilterButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields
                'Invalidate the data items which might be queried
                Grid_DATA.CacheItem = Nothing
                ClientInvoiceLine_ExportGrid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With

        End Sub

        ''' <summary>
        ''' Returns every filter to empty and reloads. SpawnParameters are replaced first, so values
        ''' the screen was opened with are dropped as well. The invoice and sales order filters are
        ''' each cleared twice, once for the hidden ID and once for the selector text, because the
        ''' export reads the ID and the user sees only the text.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields

                'Invalidate the data items which might be queried
                Grid_DATA.CacheItem = Nothing
                ClientInvoiceLine_ExportGrid_DATA.CacheItem = Nothing

                'Reset the SpawnParameters to the defaults
                _cfg.SpawnParameters = New SpawnParameters()

                'Reset the filter controls to the defaults
                .ClientIDFilterComboBox.SelectedValue = Nothing
                .ClientInvoiceID = Nothing
                .ClientInvoiceIDFilterSelector.Value = Nothing
                .InvoiceLineTypeIDFilterComboBox.SelectedValue = Nothing
                .ProcessedDateFilterDatePicker.Value = Nothing
                .HazardousBatteryConsignmentClientIDFilterComboBox.SelectedValue = Nothing
                .AssetTypeIDFilterComboBox.SelectedValue = Nothing
                .AssetModelIDFilterComboBox.SelectedValue = Nothing
                .SmartMeterGroupIDFilterComboBox.SelectedValue = Nothing
                .HazardGroupIDFilterComboBox.SelectedValue = Nothing
                .ClientPriceIDFilterComboBox.SelectedValue = Nothing
                ' The price check boxes go to False, not Nothing, so IsChecked.Value in the export
                ' still has a value to read.
                .HasClientPriceFilterCheckBox.IsChecked = False
                .HasNoClientPriceFilterCheckBox.IsChecked = False
                .AssetSerialNoFilterTextBox.Value = Nothing
                .ServiceContractIDFilterComboBox.SelectedValue = Nothing
                .SalesOrderID = Nothing
                .SalesOrderIDFilterSelector.Value = Nothing
                .ClientInvoiceGroupIDFilterComboBox.SelectedValue = Nothing
                .DispatchOrderNoFilterTextBox.Value = Nothing
                .DispatchLoadNoFilterTextBox.Value = Nothing
                .CertificateNoFilterTextBox.Value = Nothing
                .StockLocationNameFilterTextBox.Value = Nothing

                'Re-set the is filter button clicked and refresh the screen to re-run the data for the grid with no filters
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()

            End With
        End Sub

        ''' <summary>
        ''' After collapsing, focus moves forward from the first control of the content panel, so it
        ''' does not stay in the hidden filter panel. The content panel is cast with DirectCast and
        ''' indexed at Controls(0), so it has to be a TableLayoutPanel holding at least one control.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
        End Sub

        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            ' After expanding, the first filter takes focus, so typing goes straight into the
            ' filter panel.
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' Opens the invoice selector as a dialog scoped to the chosen client. Cancel leaves both
        ''' the hidden ID and the displayed text as they were; otherwise ClientInvoiceID takes the
        ''' chosen key and the selector shows its InvoiceRef. The client handler enables this button
        ''' only when a client is chosen and clears both values whenever the client changes.
        ''' </summary>
        Public Sub ClientInvoiceIDFilterSelector_Button_Click(sender As Object, e As EventArgs)

            With _cfg.Fields
                Dim res As RalnoRo.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.ClientInvoice.Selector.Configuration), New GALROREN.Main.Screens.ClientInvoice.Selector.SpawnParameters With {.Main_ClientID = _cfg.Fields.ClientIDFilterComboBox.SelectedValue, .ClientInvoiceID = Nothing})
                If res.Result = DialogResult.Cancel Then Return
                ' Both values come from the selector's own Fields object, so the cast type must
                ' match the dialog's Configuration type opened above.
                .ClientInvoiceID = CType(res.Fields, GALROREN.Main.Screens.ClientInvoice.Selector.Fields).ClientInvoiceID
                .ClientInvoiceIDFilterSelector.Value = CType(res.Fields, GALROREN.Main.Screens.ClientInvoice.Selector.Fields).InvoiceRef
            End With

        End Sub

        ''' <summary>
        ''' Opens the sales order selector scoped to the hazardous battery consignment client.
        ''' Cancel changes nothing; otherwise SalesOrderID takes the key and the selector shows
        ''' SalesOrderFullName. The consignment client handler enables this button only while that
        ''' client is chosen.
        ''' </summary>
        Public Sub SalesOrderIDFilterSelector_Button_Click(sender As Object, e As EventArgs)

            With _cfg.Fields
                Dim res As RalnoRo.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(GALROREN.Main.Screens.SalesOrder.Selector.Configuration), New GALROREN.Main.Screens.SalesOrder.Selector.SpawnParameters With {.Main_ConsignmentClientID = _cfg.Fields.HazardousBatteryConsignmentClientIDFilterComboBox.SelectedValue, .SalesOrderID = Nothing})
                If res.Result = DialogResult.Cancel Then Return
                .SalesOrderID = CType(res.Fields, GALROREN.Main.Screens.SalesOrder.Selector.Fields).SalesOrderID
                .SalesOrderIDFilterSelector.Value = CType(res.Fields, GALROREN.Main.Screens.SalesOrder.Selector.Fields).SalesOrderFullName
            End With

        End Sub

        ''' <summary>
        ''' The client is the parent of three filters: the invoice selector is emptied and its
        ''' button enabled only when a client is chosen, the client price list is rebuilt when both
        ''' client and invoice line type are set, and the invoice group list is rebuilt for the
        ''' client. The shared tail then drops the caches, hides stale results and refreshes
        ''' permissions.
        ''' </summary>
        Public Sub ClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Validity is checked before the dependent filters are reset, so it sees the
                    ' new client together with the dependent values still held on entry.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    .ClientInvoiceID = Nothing
                    .ClientInvoiceIDFilterSelector.Value = Nothing
                    ' Not x Is Nothing parses as Not (x Is Nothing), the same test as x IsNot
                    ' Nothing.
                    If Not .ClientIDFilterComboBox.SelectedValue Is Nothing Then
                        .ClientInvoiceIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Else
                        .ClientInvoiceIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
                    End If
                    .ClientPriceIDFilterComboBox.SelectedValue = Nothing
                    ' Client prices need both a client and an invoice line type; And evaluates
                    ' both null tests, which has no side effect here. For example, with a client
                    ' chosen and no line type, the price list is cleared and made ReadOnly;
                    ' choosing a line type later rebuilds it in
                    ' InvoiceLineTypeIDFilterComboBox_SelectedValueChanged.
                    If Not .ClientIDFilterComboBox.SelectedValue Is Nothing And Not .InvoiceLineTypeIDFilterComboBox.SelectedValue Is Nothing Then
                        ' The query takes the six filters in the order asset model, asset type,
                        ' client, hazard group, invoice line type, smart meter group, and any
                        ' unset optional filter goes in as Nothing. The same query runs again in
                        ' the asset type, asset model, smart meter group, hazard group and invoice
                        ' line type handlers.
                        FILTER_PANEL_DATA.ClientPriceID_CACHEITEM = APSV.DataLayer.ClientPrice_SimpleList.Get(.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ClientIDFilterComboBox.SelectedValue, .HazardGroupIDFilterComboBox.SelectedValue, .InvoiceLineTypeIDFilterComboBox.SelectedValue, .SmartMeterGroupIDFilterComboBox.SelectedValue)
                        ' A failed fetch throws a ScreenDataException built from the cache item;
                        ' the Catch below turns it into an abort and the Finally closes the
                        ' screen, so a failed lookup closes the screen instead of leaving the old
                        ' list in place.
                        If Not FILTER_PANEL_DATA.ClientPriceID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientPriceID_CACHEITEM)
                        ' Events are suppressed only for the Initialize call, so filling the list
                        ' with its value and display columns is not handled as a user selection;
                        ' they are on again before the permission change.
                        WFSV.IsSuppressEvents = True
                        .ClientPriceIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientPriceID_CACHEITEM.Data, DAL.Silos.ClientPrice_SimpleList.Fields.CLIENTPRICEID, DAL.Silos.ClientPrice_SimpleList.Fields.CLIENTPRICEREF)
                        WFSV.IsSuppressEvents = False
                        .ClientPriceIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Else
                        .ClientPriceIDFilterComboBox.Clear()
                        .ClientPriceIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.[ReadOnly]
                    End If
                    ' The group selection is cleared before its list is rebuilt, so no group from
                    ' another client's list stays chosen.
                    .ClientInvoiceGroupIDFilterComboBox.SelectedValue = Nothing
                    If Not .ClientIDFilterComboBox.SelectedValue Is Nothing Then
                        ' The invoice group list depends only on the client, unlike the price list
                        ' above.
                        FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM = DataLayer.ClientInvoiceGroup.Get(.ClientIDFilterComboBox.SelectedValue)
                        If Not FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM)
                        WFSV.IsSuppressEvents = True
                        .ClientInvoiceGroupIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientInvoiceGroupID_CACHEITEM.Data, DAL.Silos.ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPID, DAL.Silos.ClientInvoiceGroup.Fields.CLIENTINVOICEGROUPNAME)
                        WFSV.IsSuppressEvents = False
                        .ClientInvoiceGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Else
                        .ClientInvoiceGroupIDFilterComboBox.Clear()
                        .ClientInvoiceGroupIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.[ReadOnly]
                    End If
                    'Invalidate the data items which might be queried
                    Grid_DATA.CacheItem = Nothing
                    ' Dropping both items means neither the grid nor the export can use results
                    ' from the previous filters; with Grid_DATA.CacheItem now Nothing, GetState
                    ' reports no grid data and RefreshState disables the export button.
                    ClientInvoiceLine_ExportGrid_DATA.CacheItem = Nothing
                    'If the Screen has already done an initial load, refresh the screen whenever a filter is changed
                    If _cfg.IsInitialised Then
                        ' After the first load, a filter change clears IsFilterButtonClicked and
                        ' hides the content panel, so rows for the old filters are not left on
                        ' view; nothing is queried until Filter is pressed. Before the first load
                        ' only the caches are cleared.
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    ' RefreshState runs last, after the caches are cleared, so the export button's
                    ' permission is judged on an empty grid.
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                ' Same handling as KeyDown: the exception is recorded, and the Finally test closes
                ' the screen.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Only rechecks validity, drops the caches and hides stale results; it neither reads nor
        ''' sets ClientInvoiceID, which is set by the selector dialog and cleared by the client and
        ''' clear handlers.
        ''' </summary>
        Public Sub ClientInvoiceIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    'Set the parent filter button permission type; Enabled if the Filters are all valid, Disabled if not
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'Invalidate the data items which might be queried
                    Grid_DATA.CacheItem = Nothing
                    ClientInvoiceLine_ExportGrid_DATA.CacheItem = Nothing

                    'If the Screen has already done an initial load, refresh the screen whenever a filter is changed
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
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' The invoice line type is the second required input for client prices; when it changes,
        ''' only the client price list is rebuilt, with the same rule and query as the client
        ''' handler.
        ''' </summary>
        Public Sub InvoiceLineTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    ' The selection is cleared before the list is rebuilt or emptied, so no price
                    ' from the previous list stays chosen.
                    .ClientPriceIDFilterComboBox.SelectedValue = Nothing
                    If Not .ClientIDFilterComboBox.SelectedValue Is Nothing And Not .InvoiceLineTypeIDFilterComboBox.SelectedValue Is Nothing Then
                        FILTER_PANEL_DATA.ClientPriceID_CACHEITEM = APSV.DataLayer.ClientPrice_SimpleList.Get(.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ClientIDFilterComboBox.SelectedValue, .HazardGroupIDFilterComboBox.SelectedValue, .InvoiceLineTypeIDFilterComboBox.SelectedValue, .SmartMeterGroupIDFilterComboBox.SelectedValue)
                        If Not FILTER_PANEL_DATA.ClientPriceID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientPriceID_CACHEITEM)
                        WFSV.IsSuppressEvents = True
                        .ClientPriceIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientPriceID_CACHEITEM.Data, DAL.Silos.ClientPrice_SimpleList.Fields.CLIENTPRICEID, DAL.Silos.ClientPrice_SimpleList.Fields.CLIENTPRICEREF)
                        WFSV.IsSuppressEvents = False
                        .ClientPriceIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Else
                        .ClientPriceIDFilterComboBox.Clear()
                        .ClientPriceIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.[ReadOnly]
                    End If
                    'Invalidate the data items which might be queried
                    Grid_DATA.CacheItem = Nothing
                    ClientInvoiceLine_ExportGrid_DATA.CacheItem = Nothing
                    'If the Screen has already done an initial load, refresh the screen whenever a filter is changed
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
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' The processed date has no dependent filters; its range is enforced separately in
        ''' ProcessedDateFilterDatePicker_Leave.
        ''' </summary>
        Public Sub ProcessedDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    'Invalidate the data items which might be queried
                    Grid_DATA.CacheItem = Nothing
                    ClientInvoiceLine_ExportGrid_DATA.CacheItem = Nothing
                    'If the Screen has already done an initial load, refresh the screen whenever a filter is changed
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
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' The consignment client is the parent of the service contract list, shared with asset
        ''' type, and of the sales order selector, whose hidden ID and text are both emptied here.
        ''' </summary>
        Public Sub HazardousBatteryConsignmentClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    .ServiceContractIDFilterComboBox.SelectedValue = Nothing
                    ' Service contracts need both an asset type and a consignment client. The
                    ' query passes Nothing as its first and third arguments and False for its last
                    ' two, so only asset type and consignment client vary; the asset type handler
                    ' runs the same call.
                    If Not .AssetTypeIDFilterComboBox.SelectedValue Is Nothing And Not .HazardousBatteryConsignmentClientIDFilterComboBox.SelectedValue Is Nothing Then
                        FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, Nothing, .HazardousBatteryConsignmentClientIDFilterComboBox.SelectedValue, False, False)
                        If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM)
                        WFSV.IsSuppressEvents = True
                        .ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTID, DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
                        WFSV.IsSuppressEvents = False
                        .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Else
                        .ServiceContractIDFilterComboBox.Clear()
                        .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.[ReadOnly]
                    End If
                    .SalesOrderID = Nothing
                    .SalesOrderIDFilterSelector.Value = Nothing
                    ' The sales order selector button follows the consignment client: Enabled when
                    ' one is chosen, Disabled otherwise, matching the scope
                    ' SalesOrderIDFilterSelector_Button_Click passes to the dialog.
                    If Not .HazardousBatteryConsignmentClientIDFilterComboBox.SelectedValue Is Nothing Then
                        .SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Else
                        .SalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Disabled
                    End If
                    'Invalidate the data items which might be queried
                    Grid_DATA.CacheItem = Nothing
                    ClientInvoiceLine_ExportGrid_DATA.CacheItem = Nothing
                    'If the Screen has already done an initial load, refresh the screen whenever a filter is changed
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
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Asset type feeds three lists in turn: asset models on their own, client prices when
        ''' client and line type are set, and service contracts when a consignment client is set.
        ''' The asset model selection is set to Nothing before the client price query reads it, so a
        ''' new asset type never filters prices by a model from the old type.
        ''' </summary>
        Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    .AssetModelIDFilterComboBox.SelectedValue = Nothing
                    If Not .AssetTypeIDFilterComboBox.SelectedValue Is Nothing Then
                        ' Asset models are queried with Nothing as the first argument and the
                        ' asset type as the second.
                        FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue)
                        If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM)
                        WFSV.IsSuppressEvents = True
                        .AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELID, DAL.Silos.AssetModel_SimpleList.Fields.ASSETMODELNAME)
                        WFSV.IsSuppressEvents = False
                        .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Else
                        .AssetModelIDFilterComboBox.Clear()
                        .AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.[ReadOnly]
                    End If
                    .ClientPriceIDFilterComboBox.SelectedValue = Nothing
                    If Not .ClientIDFilterComboBox.SelectedValue Is Nothing And Not .InvoiceLineTypeIDFilterComboBox.SelectedValue Is Nothing Then
                        FILTER_PANEL_DATA.ClientPriceID_CACHEITEM = APSV.DataLayer.ClientPrice_SimpleList.Get(.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ClientIDFilterComboBox.SelectedValue, .HazardGroupIDFilterComboBox.SelectedValue, .InvoiceLineTypeIDFilterComboBox.SelectedValue, .SmartMeterGroupIDFilterComboBox.SelectedValue)
                        If Not FILTER_PANEL_DATA.ClientPriceID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientPriceID_CACHEITEM)
                        WFSV.IsSuppressEvents = True
                        .ClientPriceIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientPriceID_CACHEITEM.Data, DAL.Silos.ClientPrice_SimpleList.Fields.CLIENTPRICEID, DAL.Silos.ClientPrice_SimpleList.Fields.CLIENTPRICEREF)
                        WFSV.IsSuppressEvents = False
                        .ClientPriceIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Else
                        .ClientPriceIDFilterComboBox.Clear()
                        .ClientPriceIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.[ReadOnly]
                    End If
                    .ServiceContractIDFilterComboBox.SelectedValue = Nothing
                    If Not .AssetTypeIDFilterComboBox.SelectedValue Is Nothing And Not .HazardousBatteryConsignmentClientIDFilterComboBox.SelectedValue Is Nothing Then
                        FILTER_PANEL_DATA.ServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, .AssetTypeIDFilterComboBox.SelectedValue, Nothing, .HazardousBatteryConsignmentClientIDFilterComboBox.SelectedValue, False, False)
                        If Not FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM)
                        WFSV.IsSuppressEvents = True
                        .ServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ServiceContractID_CACHEITEM.Data, DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTID, DAL.Silos.ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
                        WFSV.IsSuppressEvents = False
                        .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Else
                        .ServiceContractIDFilterComboBox.Clear()
                        .ServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.[ReadOnly]
                    End If
                    'Invalidate the data items which might be queried
                    Grid_DATA.CacheItem = Nothing
                    ClientInvoiceLine_ExportGrid_DATA.CacheItem = Nothing
                    'If the Screen has already done an initial load, refresh the screen whenever a filter is changed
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
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' An asset model change affects only the client price list, which takes the model as its
        ''' first query argument.
        ''' </summary>
        Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    .ClientPriceIDFilterComboBox.SelectedValue = Nothing
                    If Not .ClientIDFilterComboBox.SelectedValue Is Nothing And Not .InvoiceLineTypeIDFilterComboBox.SelectedValue Is Nothing Then
                        FILTER_PANEL_DATA.ClientPriceID_CACHEITEM = APSV.DataLayer.ClientPrice_SimpleList.Get(.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ClientIDFilterComboBox.SelectedValue, .HazardGroupIDFilterComboBox.SelectedValue, .InvoiceLineTypeIDFilterComboBox.SelectedValue, .SmartMeterGroupIDFilterComboBox.SelectedValue)
                        If Not FILTER_PANEL_DATA.ClientPriceID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientPriceID_CACHEITEM)
                        WFSV.IsSuppressEvents = True
                        .ClientPriceIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientPriceID_CACHEITEM.Data, DAL.Silos.ClientPrice_SimpleList.Fields.CLIENTPRICEID, DAL.Silos.ClientPrice_SimpleList.Fields.CLIENTPRICEREF)
                        WFSV.IsSuppressEvents = False
                        .ClientPriceIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Else
                        .ClientPriceIDFilterComboBox.Clear()
                        .ClientPriceIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.[ReadOnly]
                    End If
                    'Invalidate the data items which might be queried
                    Grid_DATA.CacheItem = Nothing
                    ClientInvoiceLine_ExportGrid_DATA.CacheItem = Nothing
                    'If the Screen has already done an initial load, refresh the screen whenever a filter is changed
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
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' A smart meter group change affects only the client price list, which takes the group as
        ''' its last query argument.
        ''' </summary>
        Public Sub SmartMeterGroupIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    .ClientPriceIDFilterComboBox.SelectedValue = Nothing
                    If Not .ClientIDFilterComboBox.SelectedValue Is Nothing And Not .InvoiceLineTypeIDFilterComboBox.SelectedValue Is Nothing Then
                        FILTER_PANEL_DATA.ClientPriceID_CACHEITEM = APSV.DataLayer.ClientPrice_SimpleList.Get(.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ClientIDFilterComboBox.SelectedValue, .HazardGroupIDFilterComboBox.SelectedValue, .InvoiceLineTypeIDFilterComboBox.SelectedValue, .SmartMeterGroupIDFilterComboBox.SelectedValue)
                        If Not FILTER_PANEL_DATA.ClientPriceID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientPriceID_CACHEITEM)
                        WFSV.IsSuppressEvents = True
                        .ClientPriceIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientPriceID_CACHEITEM.Data, DAL.Silos.ClientPrice_SimpleList.Fields.CLIENTPRICEID, DAL.Silos.ClientPrice_SimpleList.Fields.CLIENTPRICEREF)
                        WFSV.IsSuppressEvents = False
                        .ClientPriceIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Else
                        .ClientPriceIDFilterComboBox.Clear()
                        .ClientPriceIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.[ReadOnly]
                    End If
                    'Invalidate the data items which might be queried
                    Grid_DATA.CacheItem = Nothing
                    ClientInvoiceLine_ExportGrid_DATA.CacheItem = Nothing
                    'If the Screen has already done an initial load, refresh the screen whenever a filter is changed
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
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' A hazard group change affects only the client price list, which takes the group as its
        ''' fourth query argument.
        ''' </summary>
        Public Sub HazardGroupIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    .ClientPriceIDFilterComboBox.SelectedValue = Nothing
                    If Not .ClientIDFilterComboBox.SelectedValue Is Nothing And Not .InvoiceLineTypeIDFilterComboBox.SelectedValue Is Nothing Then
                        FILTER_PANEL_DATA.ClientPriceID_CACHEITEM = APSV.DataLayer.ClientPrice_SimpleList.Get(.AssetModelIDFilterComboBox.SelectedValue, .AssetTypeIDFilterComboBox.SelectedValue, .ClientIDFilterComboBox.SelectedValue, .HazardGroupIDFilterComboBox.SelectedValue, .InvoiceLineTypeIDFilterComboBox.SelectedValue, .SmartMeterGroupIDFilterComboBox.SelectedValue)
                        If Not FILTER_PANEL_DATA.ClientPriceID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ClientPriceID_CACHEITEM)
                        WFSV.IsSuppressEvents = True
                        .ClientPriceIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ClientPriceID_CACHEITEM.Data, DAL.Silos.ClientPrice_SimpleList.Fields.CLIENTPRICEID, DAL.Silos.ClientPrice_SimpleList.Fields.CLIENTPRICEREF)
                        WFSV.IsSuppressEvents = False
                        .ClientPriceIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Else
                        .ClientPriceIDFilterComboBox.Clear()
                        .ClientPriceIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.[ReadOnly]
                    End If
                    'Invalidate the data items which might be queried
                    Grid_DATA.CacheItem = Nothing
                    ClientInvoiceLine_ExportGrid_DATA.CacheItem = Nothing
                    'If the Screen has already done an initial load, refresh the screen whenever a filter is changed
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
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Client price has no dependent filters, so a change only rechecks validity, drops the
        ''' caches and refreshes state.
        ''' </summary>
        Public Sub ClientPriceIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    'Invalidate the data items which might be queried
                    Grid_DATA.CacheItem = Nothing
                    ClientInvoiceLine_ExportGrid_DATA.CacheItem = Nothing
                    'If the Screen has already done an initial load, refresh the screen whenever a filter is changed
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
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Keeps the two price check boxes from both being ticked at once, then runs the shared
        ''' filter-change tail.
        ''' </summary>
        Public Sub HasClientPriceFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    ' Only ticking clears the other box; unticking leaves it alone. For example,
                    ' ticking this box while the other is ticked unticks the other, and if that
                    ' raises its handler, that handler sees False and does not touch this box, so
                    ' the exchange stops there. Both may end up False, but after either handler
                    ' neither pair can stay both True.
                    If .HasClientPriceFilterCheckBox.IsChecked = True Then
                        .HasNoClientPriceFilterCheckBox.IsChecked = False
                    End If
                    'Invalidate the data items which might be queried
                    Grid_DATA.CacheItem = Nothing
                    ClientInvoiceLine_ExportGrid_DATA.CacheItem = Nothing
                    'If the Screen has already done an initial load, refresh the screen whenever a filter is changed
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
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Mirror of HasClientPriceFilterCheckBox_ToggleStateChanged with the roles of the two
        ''' boxes swapped.
        ''' </summary>
        Public Sub HasNoClientPriceFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    If .HasNoClientPriceFilterCheckBox.IsChecked = True Then
                        .HasClientPriceFilterCheckBox.IsChecked = False
                    End If
                    'Invalidate the data items which might be queried
                    Grid_DATA.CacheItem = Nothing
                    ClientInvoiceLine_ExportGrid_DATA.CacheItem = Nothing
                    'If the Screen has already done an initial load, refresh the screen whenever a filter is changed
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
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Every text change rechecks validity and clears the caches; no query runs here, so typing
        ''' only hides stale results until Filter is pressed.
        ''' </summary>
        Public Sub AssetSerialNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    'Invalidate the data items which might be queried
                    Grid_DATA.CacheItem = Nothing
                    ClientInvoiceLine_ExportGrid_DATA.CacheItem = Nothing
                    'If the Screen has already done an initial load, refresh the screen whenever a filter is changed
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
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Service contract has no dependent filters; only the shared filter-change tail runs.
        ''' </summary>
        Public Sub ServiceContractIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    'Invalidate the data items which might be queried
                    Grid_DATA.CacheItem = Nothing
                    ClientInvoiceLine_ExportGrid_DATA.CacheItem = Nothing
                    'If the Screen has already done an initial load, refresh the screen whenever a filter is changed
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
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Like the invoice selector handler, it leaves SalesOrderID as set by the selector dialog
        ''' or cleared by the consignment client and clear handlers.
        ''' </summary>
        Public Sub SalesOrderIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    'Invalidate the data items which might be queried
                    Grid_DATA.CacheItem = Nothing
                    ClientInvoiceLine_ExportGrid_DATA.CacheItem = Nothing
                    'If the Screen has already done an initial load, refresh the screen whenever a filter is changed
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
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Invoice group has no dependent filters; only the shared filter-change tail runs.
        ''' </summary>
        Public Sub ClientInvoiceGroupIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    'Invalidate the data items which might be queried
                    Grid_DATA.CacheItem = Nothing
                    ClientInvoiceLine_ExportGrid_DATA.CacheItem = Nothing
                    'If the Screen has already done an initial load, refresh the screen whenever a filter is changed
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
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' The number's range is checked only when focus leaves the box, in
        ''' DispatchOrderNoFilterTextBox_Leave, not here.
        ''' </summary>
        Public Sub DispatchOrderNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    'Invalidate the data items which might be queried
                    Grid_DATA.CacheItem = Nothing
                    ClientInvoiceLine_ExportGrid_DATA.CacheItem = Nothing
                    'If the Screen has already done an initial load, refresh the screen whenever a filter is changed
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
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' The range is checked on leave in DispatchLoadNoFilterTextBox_Leave, not on each change.
        ''' </summary>
        Public Sub DispatchLoadNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    'Invalidate the data items which might be queried
                    Grid_DATA.CacheItem = Nothing
                    ClientInvoiceLine_ExportGrid_DATA.CacheItem = Nothing
                    'If the Screen has already done an initial load, refresh the screen whenever a filter is changed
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
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' The range is checked on leave in CertificateNoFilterTextBox_Leave, not on each change.
        ''' </summary>
        Public Sub CertificateNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    'Invalidate the data items which might be queried
                    Grid_DATA.CacheItem = Nothing
                    ClientInvoiceLine_ExportGrid_DATA.CacheItem = Nothing
                    'If the Screen has already done an initial load, refresh the screen whenever a filter is changed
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
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Stock location has no dependent filters; the export passes its value through CStr.
        ''' </summary>
        Public Sub StockLocationNameFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    'Invalidate the data items which might be queried
                    Grid_DATA.CacheItem = Nothing
                    ClientInvoiceLine_ExportGrid_DATA.CacheItem = Nothing
                    'If the Screen has already done an initial load, refresh the screen whenever a filter is changed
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
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' On leaving the picker, an entered date outside MinValue to MaxValue is reported and
        ''' cleared. The upper check runs after the lower one, but once the value has been set to
        ''' Nothing the HasValue test stops it, so at most one message appears.
        ''' </summary>
        Public Sub ProcessedDateFilterDatePicker_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                If .ProcessedDateFilterDatePicker.Value.HasValue AndAlso .ProcessedDateFilterDatePicker.Value < .ProcessedDateFilterDatePicker.MinValue Then
                    ' The bound is formatted as day/month/year; for example a minimum of the first
                    ' of March in a year shows as 01/03 followed by the four-digit year.
                    MessageBoxHelper.ShowOK(String.Format("'Processed Date' cannot be before {0:dd/MM/yyyy}", .ProcessedDateFilterDatePicker.MinValue))
                    .ProcessedDateFilterDatePicker.Value = Nothing
                End If
                If .ProcessedDateFilterDatePicker.Value.HasValue AndAlso .ProcessedDateFilterDatePicker.Value > .ProcessedDateFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Processed Date' cannot be after {0:dd/MM/yyyy}", .ProcessedDateFilterDatePicker.MaxValue))
                    .ProcessedDateFilterDatePicker.Value = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Same range rule as the date picker, for a numeric value: a value below MinValue or above
        ''' MaxValue is reported and cleared, and Nothing skips both checks. The format
        ''' ################0 prints the bound as a whole number with no group separators and at
        ''' least one digit, so a bound of 0 prints as 0.
        ''' </summary>
        Public Sub DispatchOrderNoFilterTextBox_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                If .DispatchOrderNoFilterTextBox.Value IsNot Nothing AndAlso .DispatchOrderNoFilterTextBox.Value < .DispatchOrderNoFilterTextBox.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Dispatch Order No' cannot be less than {0:################0}", .DispatchOrderNoFilterTextBox.MinValue))
                    .DispatchOrderNoFilterTextBox.Value = Nothing
                End If
                If .DispatchOrderNoFilterTextBox.Value IsNot Nothing AndAlso .DispatchOrderNoFilterTextBox.Value > .DispatchOrderNoFilterTextBox.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Dispatch Order No' cannot be greater than {0:################0}", .DispatchOrderNoFilterTextBox.MaxValue))
                    .DispatchOrderNoFilterTextBox.Value = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Same range rule and number format as DispatchOrderNoFilterTextBox_Leave, applied to the
        ''' dispatch load number.
        ''' </summary>
        Public Sub DispatchLoadNoFilterTextBox_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                If .DispatchLoadNoFilterTextBox.Value IsNot Nothing AndAlso .DispatchLoadNoFilterTextBox.Value < .DispatchLoadNoFilterTextBox.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Dispatch Load No' cannot be less than {0:################0}", .DispatchLoadNoFilterTextBox.MinValue))
                    .DispatchLoadNoFilterTextBox.Value = Nothing
                End If
                If .DispatchLoadNoFilterTextBox.Value IsNot Nothing AndAlso .DispatchLoadNoFilterTextBox.Value > .DispatchLoadNoFilterTextBox.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Dispatch Load No' cannot be greater than {0:################0}", .DispatchLoadNoFilterTextBox.MaxValue))
                    .DispatchLoadNoFilterTextBox.Value = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Same range rule and number format as DispatchOrderNoFilterTextBox_Leave; the message
        ''' calls this field the destruction certificate number.
        ''' </summary>
        Public Sub CertificateNoFilterTextBox_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                If .CertificateNoFilterTextBox.Value IsNot Nothing AndAlso .CertificateNoFilterTextBox.Value < .CertificateNoFilterTextBox.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Destruction Certificate No' cannot be less than {0:################0}", .CertificateNoFilterTextBox.MinValue))
                    .CertificateNoFilterTextBox.Value = Nothing
                End If
                If .CertificateNoFilterTextBox.Value IsNot Nothing AndAlso .CertificateNoFilterTextBox.Value > .CertificateNoFilterTextBox.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Destruction Certificate No' cannot be greater than {0:################0}", .CertificateNoFilterTextBox.MaxValue))
                    .CertificateNoFilterTextBox.Value = Nothing
                End If
            End With
        End Sub

#Region "State Maintenance"

        ''' <summary>
        ''' Builds the state from a single flag, True when there is no cached grid item or
        ''' GeneralHelpers.IsEmpty finds its Data empty. OrElse stops before reading Data when
        ''' CacheItem is Nothing, so a cleared cache counts as no data without touching Data.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(Grid_DATA.CacheItem Is Nothing OrElse GALROREN.Common.Helpers.GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
            End With
        End Function

        ''' <summary>
        ''' Recomputes CurrentState and rebuilds the state-based permissions in a fixed order:
        ''' reset, set the rules for the current state, then apply. Without the reset, a Disabled
        ''' set while the grid was empty would persist after data arrives; without the apply, the
        ''' settings would not reach the controls.
        ''' </summary>
        Public Sub RefreshState()

            Try
                With _cfg.Fields

                    'Set the current state
                    _CurrentState = GetState()

                    'Reset all permissions
                    .GridTab.ControlPermissions.ResetState()
                    ' The grid tab is reset and re-applied with no state rule of its own, so only
                    ' its other permission layers decide its final state.
                    .ExportClientInvoiceLineButton.ControlPermissions.ResetState()

                    'Setting the appropriate Control Permissions based on the current state
                    If CurrentState.HasNoGridData Then
                        ' For example, straight after a filter change Grid_DATA.CacheItem is
                        ' Nothing, GetState reports no grid data, and the export button becomes
                        ' Disabled until a reload fills the cache and RefreshState runs again.
                        .ExportClientInvoiceLineButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    'Apply the permissions
                    .ExportClientInvoiceLineButton.ControlPermissions.ApplyPermissionType()
                    .GridTab.ControlPermissions.ApplyPermissionType()
                End With

            Catch sde As ScreenDataException
                ' RefreshState has its own abort handling, so callers that reach it from inside
                ' their own Try still see IsAbortAndClose set when it fails.
                _cfg.SetAbortAndClose(sde, sde.Message, sde.ParameterText, sde.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If (_cfg.IsAbortAndClose) Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

    End Class
End Namespace
