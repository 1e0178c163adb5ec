' Drives a filterable list of stock location movements: a filter panel, a results grid with
' navigation buttons, an export button and keyboard shortcuts. Every filter change handler
' recomputes whether the Filter button may be used from DataBinder.Filters_IsValid, drops the
' cached grid data in Grid_DATA, hides the results once the screen is initialised, and calls
' RefreshState, which rebuilds the State from that cache and enables or disables export. The
' Filter button validates the date range, marks the filter as applied and asks the configuration
' to refresh, while Clear resets every filter and the super filter state. Typing an item stock
' location name acts as a super filter: the other filters' values are saved into the lock fields,
' cleared and made read-only, then written back when the name is emptied. All shared state lives
' in the injected configuration, the Grid_DATA and FILTER_PANEL_DATA caches, and the lock fields
' below.
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Screens
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Helpers.WinForms
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.APSV
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.DAL
Imports GALROREN.Common.Extensions

Namespace StockLocationMovement.List

    ''' <summary>
    ''' Holds the logic for one screen instance: the configuration it was built with, the last
    ''' computed State, and the values saved while the item stock location name super filter is
    ''' active.
    ''' </summary>
    Public Class BusinessLogic

#Region "Declarations"

        ''' <summary>
        ''' Set once by the constructor; every handler reaches the screen's controls (Fields), data
        ''' binding, refresh flags and abort handling through it.
        ''' </summary>
        Private ReadOnly _cfg As GALROREN.Main.Screens.StockLocationMovement.List.Configuration

        ''' <summary>
        ''' Exposes the State last stored by RefreshState; it does not recompute anything, so it
        ''' reflects the grid cache as it was at the last RefreshState call.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return Me._currentState
            End Get
        End Property

        ''' <summary>
        ''' Written only by RefreshState, from GetState.
        ''' </summary>
        Private _currentState As State

        ''' <summary>
        ''' True from the first non-empty name typed into the item stock location name filter until
        ''' that box is emptied or ResetSuperFilterValues runs. It makes the save-and-lock branch
        ''' run only once per activation, so later keystrokes do not overwrite the saved values with
        ''' the already cleared ones.
        ''' </summary>
        Private _isItemStockLocationNameSuperFilterActive As Boolean

        ''' <summary>
        ''' Saved value of each other filter, taken when the super filter becomes active and written
        ''' back when it is emptied. Nullable types let an unset filter round-trip as Nothing
        ''' instead of becoming zero.
        ''' </summary>
        Private _MovementTypeIDLockValue As Integer?
        Private _ItemStockLocationTypeIDLockValue As Integer?
        Private _FromLocationIDLockValue As Integer?
        Private _FromStockLocationStockLocationIDLockValue As Integer?
        ''' <summary>
        ''' Text filters are saved as strings; Nothing means the box was empty when the super filter
        ''' took over.
        ''' </summary>
        Private _FromHandlingUnitStockLocationNameLockValue As String
        Private _ToLocationIDLockValue As Integer?
        Private _ToStockLocationStockLocationIDLockValue As Integer?
        Private _ToHandlingUnitStockLocationNameLockValue As String
        Private _PickListRefLockValue As String
        Private _StocktakeRefLockValue As String
        Private _DispatchOrderNoLockValue As Integer?
        Private _ConsignmentClientIDLockValue As Integer?
        Private _StockCageOwnerClientIDLockValue As Integer?
        ''' <summary>
        ''' A plain Boolean, so an unset check box is saved and restored as False;
        ''' ResetSuperFilterValues assigning Nothing to it also yields False by language rules.
        ''' </summary>
        Private _IsInternalLockValue As Boolean
        Private _AddedByUIDLockValue As Integer?
        Private _AddedFromDateLockValue As Date?
        Private _AddedToDateLockValue As Date?

#End Region

        ''' <summary>
        ''' Only stores the configuration; the super filter starts inactive with every lock field at
        ''' Nothing or False, and CurrentState stays unset until RefreshState first runs.
        ''' </summary>
        Public Sub New(ByVal config As GALROREN.Main.Screens.StockLocationMovement.List.Configuration)
            _cfg = config
        End Sub

#Region "Custom Methods"

        ''' <summary>
        ''' 'CustomMethodCall' ...
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Public Sub ExportStockLocationMovementReportButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

            Dim f = _cfg.Fields

            Try

                ' Runs the export through the custom methods. A user message is shown when the
                ' result has one. Exceptions are logged and shown, not escalated, so a failed export
                ' leaves the screen open, unlike the other handlers here, which abort it.
                _cfg.CustomMethodResult = _cfg.CustomMethods.ExportStockLocationMovementReportButton_Click(sender, e)

                If _cfg.CustomMethodResult.HasMessage Then
                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                End If

            Catch ex As Exception
                MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "ExportStockLocationMovementReportButton_Click")
                MessageBoxHelper.ShowOK(ex.Message)
            End Try

        End Sub

#End Region

#Region "Screen Methods"

        ''' <summary>
        ''' Handles Key Down Events on the Screen.
        ''' </summary>
        ''' <param name="e"></param>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

            ' Most shortcuts below either highlight a panel button or simulate a button click;
            ' every path ends with Exit Sub, so only one action runs per key press.
            Try

                'The reason for this is that the with Alt G the filterpanel actually scrolls the grid, with ALt C the filter panel will collapse.

                With _cfg

                    If e.KeyCode = Keys.F11 Then Exit Sub

                    If e.Alt And e.KeyCode = Keys.C Then Exit Sub

                    ' F4 toggles the filter panel: a zero-width expanded-filter column means the
                    ' panel is collapsed, so the expand button is highlighted, otherwise the
                    ' collapse button. The width test has to come first because the following
                    ' ElseIf catches every remaining F4.
                    If e.KeyCode = Keys.F4 AndAlso App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Exit Sub
                    ElseIf e.KeyCode = Keys.F4 Then
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.F Then
                        ' Alt+F only acts when the Filter button is Available, so a filter set
                        ' that Filters_IsValid rejected (which disables the button) cannot be run
                        ' from the keyboard either. Selecting the button first moves focus off the
                        ' current filter control, so that control loses focus before the filter
                        ' runs.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Available Then
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub

                    ElseIf e.Alt And e.KeyCode = Keys.L Then
                        ' Alt+L mirrors Alt+F for the Clear button, again gated on that button's
                        ' current permission.
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Available Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub

                    End If

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "KeyDown")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "KeyDown")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#Region "GridTab"

        ''' <summary>
        ''' Lazily initialises the grid, then reloads it when the screen has not finished
        ''' initialising, the grid is marked dirty, or Grid_DATA reports itself invalid. The grid's
        ''' dependency permission is set to Available only after a reload, so it is switched on only
        ''' once data has been bound through this path.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(ByVal sender As System.Object, ByVal e As System.EventArgs)

            With _cfg

                If Not .Fields.Grid.IsInitialised Then .Fields.Grid.Initialise()

                If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
                    _cfg.DataBinder.Refresh_Grid()
                    _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Available
                End If

            End With

        End Sub

#End Region

#Region "Grid"

        ''' <summary>
        ''' Dispatches on the button name string the grid reports, so these Case strings must match
        ''' the names the grid columns use. Rows without a MovementID are ignored by every case.
        ''' </summary>
        Public Sub Grid_ButtonClick(ByVal sender As System.Object, ByVal buttonName As System.String, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)

            Dim f = _cfg.Fields

            Select Case buttonName
                Case "GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON"

                    If row.Value(f.Grid_Columns.MovementID) IsNot Nothing Then

                        ' The four type flags are tested independently, not with ElseIf, so a row
                        ' with more than one flag set opens one screen per set flag. For example,
                        ' a row with only IsHandlingUnit True opens just the handling unit details
                        ' for its ItemStockLocationID.
                        If CType(row.Value(f.Grid_Columns.IsStockCage), Boolean) Then
                            App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.StockLocation_StockCage.Details.Configuration), New GALROREN.Main.Screens.StockLocation_StockCage.Details.SpawnParameters() With {.StockLocationID = row.Value(f.Grid_Columns.ItemStockLocationID)}, False)
                        End If

                        ' The final False argument is passed to every OpenScreen call in this
                        ' method.
                        If CType(row.Value(f.Grid_Columns.IsHandlingUnit), Boolean) Then
                            App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.StockLocation_HandlingUnit.Details.Configuration), New GALROREN.Main.Screens.StockLocation_HandlingUnit.Details.SpawnParameters() With {.StockLocationID = row.Value(f.Grid_Columns.ItemStockLocationID)}, False)
                        End If

                        ' Delivery pallets open the sales order screen on its delivery pallet tab,
                        ' keyed by SalesOrderID rather than the stock location ID.
                        If CType(row.Value(f.Grid_Columns.IsDeliveryPallet), Boolean) Then
                            App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.SalesOrder.Details.Configuration), New GALROREN.Main.Screens.SalesOrder.Details.SpawnParameters() With {.IsStockLocation_DeliveryPalletTab = True, .SalesOrderID = row.Value(f.Grid_Columns.SalesOrderID)}, False)
                        End If

                        ' Dispatch pallets open the dispatch order screen on its dispatch pallet
                        ' tab, keyed by DispatchOrderID.
                        If CType(row.Value(f.Grid_Columns.IsDispatchPallet), Boolean) Then
                            App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.DispatchOrder.Details.Configuration), New GALROREN.Main.Screens.DispatchOrder.Details.SpawnParameters() With {.DispatchOrderID = row.Value(f.Grid_Columns.DispatchOrderID), .IsStockLocation_DispatchPalletTab = True}, False)
                        End If

                    End If

                ' The guard tests MovementID, but the screen opened is keyed by the row's
                ' PickListID.
                Case "GRID_EDITPICKLISTBUTTON"

                    If row.Value(f.Grid_Columns.MovementID) IsNot Nothing Then
                        App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.PickList.Details.Configuration), New GALROREN.Main.Screens.PickList.Details.SpawnParameters() With {.PickListID = row.Value(f.Grid_Columns.PickListID)}, False)
                    End If

                ' Opens the stocktake screen on its stocktake item tab, keyed by the row's
                ' StocktakeID.
                Case "GRID_EDITSTOCKTAKEBUTTON"

                    If row.Value(f.Grid_Columns.MovementID) IsNot Nothing Then
                        App.MainForm.OpenScreen(GetType(GALROREN.Main.Screens.Stocktake.Details.Configuration), New GALROREN.Main.Screens.Stocktake.Details.SpawnParameters() With {.IsStocktakeItemTab = True, .StocktakeID = row.Value(f.Grid_Columns.StocktakeID)}, False)
                    End If

            End Select

        End Sub

        ''' <summary>
        ''' A double-click acts like the stock cage edit button, and only when that button could be
        ''' used: it is Available, or it is ReadOnly but neither a data action nor under a modal
        ''' restriction, which still allows viewing. No other grid button is triggered by a
        ''' double-click.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(ByVal sender As System.Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)
            Dim f = _cfg.Fields
            If f.Grid_Columns.EditStockLocation_StockCageButton.ControlPermissions.CurrentPermissionType = PermissionType.Available OrElse (f.Grid_Columns.EditStockLocation_StockCageButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not f.Grid_Columns.EditStockLocation_StockCageButton.IsDataAction AndAlso Not f.Grid_Columns.EditStockLocation_StockCageButton.ControlPermissions.IsModal) Then
                Grid_ButtonClick(sender, "GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON", row)
            End If
        End Sub

#End Region

#Region "Panel Events"

        ''' <summary>
        ''' Handles Buttons from the FilterPanel.ButtonPanel (Filter and Clear).
        ''' SELECT:
        ''' FilterButton_Click()
        ''' ClearFilterButton_Click()
        ''' CollapseFilterButton_Click()
        ''' ExpandFilterButton_Click()
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' Collects every rule violation into one list so the user sees them together in a
            ' single message, joined by new lines.
            Dim f = _cfg.Fields
            Dim validationErrors As New List(Of String)

            ' The dates are nullable, so when either picker is empty the comparison yields
            ' Nothing, which If treats as False and adds no error. For example, from 10/05 with to
            ' 01/05 adds the error; from 10/05 with no to date does not.
            If f.AddedFromDateFilterDatePicker.Value > f.AddedToDateFilterDatePicker.Value Then validationErrors.Add("'From Date' cannot be after 'To Date'")

            If validationErrors.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbNewLine, validationErrors), False)
            Else
                ' The cache is dropped and the applied flag set before Refresh is called, so the
                ' refresh runs without the old grid data and with the flag already True.
                Grid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End If
        End Sub

        ''' <summary>
        ''' Resets the screen to an unfiltered state and refreshes it with the applied flag False.
        ''' </summary>
        Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim f = _cfg.Fields

            ' Dropping the cached grid data and replacing SpawnParameters with a fresh instance
            ' discards both the previous results and any parameters the screen was opened with.
            Grid_DATA.CacheItem = Nothing
            _cfg.SpawnParameters = New SpawnParameters
            ' Must run before the controls are cleared: if setting the name box to Nothing raises
            ' its TextChanged handler, its restore branch then writes back these already cleared
            ' lock values instead of the saved ones.
            ResetSuperFilterValues()

            ' Each assignment may raise that control's own change handler; FromLocation is cleared
            ' before its child list, so the child's handler sees an empty parent.
            f.MovementTypeIDFilterComboBox.SelectedValue = Nothing
            f.ItemStockLocationTypeIDFilterComboBox.SelectedValue = Nothing
            f.FromLocationIDFilterComboBox.SelectedValue = Nothing
            f.FromStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
            f.FromHandlingUnitStockLocationNameFilterTextBox.Value = Nothing
            f.ToLocationIDFilterComboBox.SelectedValue = Nothing
            f.ToStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
            f.ToHandlingUnitStockLocationNameFilterTextBox.Value = Nothing
            f.ItemStockLocationNameFilterTextBox.Value = Nothing
            f.PickListRefFilterTextBox.Value = Nothing
            f.StocktakeRefFilterTextBox.Value = Nothing
            f.DispatchOrderNoFilterTextBox.Value = Nothing
            f.ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
            f.StockCageOwnerClientIDFilterComboBox.SelectedValue = Nothing
            f.IsInternalFilterCheckBox.IsChecked = False
            f.AddedByUIDFilterComboBox.SelectedValue = Nothing
            f.AddedFromDateFilterDatePicker.Value = Nothing
            f.AddedToDateFilterDatePicker.Value = Nothing

            ' Set explicitly at the end so the refresh runs with the flag False even if no change
            ' handler fired during the clearing above.
            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()
        End Sub

        ''' <summary>
        ''' Collapses the panel, then moves focus into the content panel, starting from its first
        ''' control, so keyboard focus does not stay on a hidden filter.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

            _cfg.SelectNextControl(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing).Controls(0), True)
        End Sub

        ''' <summary>
        ''' Expands the panel, then puts focus on the first filter so the user can type straight
        ''' away.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

            _cfg.SelectFirstFilter()
        End Sub

#End Region

#Region "Controls"

#Region "Filters"

#Region "Stock Location Movement"

        ''' <summary>
        ''' Every simple filter handler follows the same four steps. The Filter button's modal
        ''' permission follows Filters_IsValid; the cached grid data is dropped so stale results
        ''' cannot be reused; once the screen is initialised the applied flag is cleared and the
        ''' results hidden, so results reappear only after Filter is pressed again; and RefreshState
        ''' runs, which with the cache now Nothing disables export. During initial loading, the
        ''' IsInitialised guard leaves the flag and the panel as the loading code set them.
        ''' </summary>
        Public Sub MovementTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "MovementTypeIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "MovementTypeIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same four steps as the movement type filter.
        ''' </summary>
        Public Sub ItemStockLocationTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "ItemStockLocationTypeIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "ItemStockLocationTypeIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Besides the usual steps, this handler rebuilds the dependent From stock location list
        ''' for the chosen location before the grid cache is dropped.
        ''' </summary>
        Public Sub FromLocationIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    'Update CHILD filter box values
                    If .FromLocationIDFilterComboBox.SelectedValue Is Nothing Then .FromStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
                    ' Whatever the parent now holds, the child selection is cleared, because the
                    ' old choice belonged to the previous parent's list.
                    If .FromLocationIDFilterComboBox.SelectedValue IsNot Nothing Then .FromStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
                    .FromStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
                    'Get CACHED results and REFRESH filter combo box
                    If (.FromLocationIDFilterComboBox.SelectedValue IsNot Nothing) Then
                        ' Loads the stock locations belonging to the selected location, passing
                        ' the selection as the second argument, and keeps the result in
                        ' FILTER_PANEL_DATA. A failed load becomes a ScreenDataException, which
                        ' the catch below turns into abort-and-close.
                        FILTER_PANEL_DATA.FromStockLocationStockLocationID_CACHEITEM = DataLayer.StockLocation_StockLocationList.Get(False, .FromLocationIDFilterComboBox.SelectedValue, Nothing, False, Nothing, Nothing)
                        If Not FILTER_PANEL_DATA.FromStockLocationStockLocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.FromStockLocationStockLocationID_CACHEITEM, False, False)
                        ' Events are suppressed while the list is filled so that repopulating the
                        ' child does not fire its own SelectedValueChanged handler mid-update;
                        ' they are switched back on straight after.
                        Settings.WFSV.IsSuppressEvents = True
                        .FromStockLocationStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FromStockLocationStockLocationID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONID, GALROREN.Common.DAL.Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)
                        Settings.WFSV.IsSuppressEvents = False
                        ' The child becomes editable only while a parent is chosen; the Else
                        ' branch empties it and makes it read-only.
                        .FromStockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Available
                    Else
                        'CLEAR filter combo box
                        .FromStockLocationStockLocationIDFilterComboBox.Clear()
                        .FromStockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "FromLocationIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "FromLocationIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same four steps as the movement type filter; choosing a child location does not touch
        ''' its parent.
        ''' </summary>
        Public Sub FromStockLocationStockLocationIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "FromStockLocationStockLocationIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "FromStockLocationStockLocationIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same four steps, raised on every text change of the From handling unit name.
        ''' </summary>
        Public Sub FromHandlingUnitStockLocationNameFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "FromHandlingUnitStockLocationNameFilterTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "FromHandlingUnitStockLocationNameFilterTextBox_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Mirror of the From location handler for the To side, rebuilding the To stock location
        ''' list in FILTER_PANEL_DATA from the selected To location.
        ''' </summary>
        Public Sub ToLocationIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    'Update CHILD filter box values
                    If .ToLocationIDFilterComboBox.SelectedValue Is Nothing Then .ToStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
                    ' The child selection is cleared whatever the parent holds, since any earlier
                    ' choice belonged to the previous parent's list.
                    If .ToLocationIDFilterComboBox.SelectedValue IsNot Nothing Then .ToStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
                    .ToStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
                    'Get CACHED results and REFRESH filter combo box
                    If (.ToLocationIDFilterComboBox.SelectedValue IsNot Nothing) Then
                        ' A failed load of the To locations becomes a ScreenDataException and ends
                        ' in abort-and-close.
                        FILTER_PANEL_DATA.ToStockLocationStockLocationID_CACHEITEM = DataLayer.StockLocation_StockLocationList.Get(False, .ToLocationIDFilterComboBox.SelectedValue, Nothing, False, Nothing, Nothing)
                        If Not FILTER_PANEL_DATA.ToStockLocationStockLocationID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.ToStockLocationStockLocationID_CACHEITEM, False, False)
                        ' Events stay suppressed only while the list is filled, as on the From
                        ' side.
                        Settings.WFSV.IsSuppressEvents = True
                        .ToStockLocationStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ToStockLocationStockLocationID_CACHEITEM.Data, GALROREN.Common.DAL.Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONID, GALROREN.Common.DAL.Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)
                        Settings.WFSV.IsSuppressEvents = False
                        .ToStockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Available
                    Else
                        'CLEAR filter combo box
                        .ToStockLocationStockLocationIDFilterComboBox.Clear()
                        ' With no To location chosen, the child list is emptied and made
                        ' read-only.
                        .ToStockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "ToLocationIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "ToLocationIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same four steps as the movement type filter.
        ''' </summary>
        Public Sub ToStockLocationStockLocationIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "ToStockLocationStockLocationIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "ToStockLocationStockLocationIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same four steps, raised on every text change of the To handling unit name.
        ''' </summary>
        Public Sub ToHandlingUnitStockLocationNameFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "ToHandlingUnitStockLocationNameFilterTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "ToHandlingUnitStockLocationNameFilterTextBox_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Acts as a super filter with three outcomes. An empty box (Value Is Nothing) restores and
        ''' unlocks the other filters. The first non-empty value saves, clears and locks them. Later
        ''' non-empty values skip both, because the flag is already set. Example: with a movement
        ''' type chosen, typing "A" saves and clears it and locks the panel; typing "AB" changes
        ''' nothing else; deleting all text puts the movement type back.
        ''' </summary>
        Public Sub ItemStockLocationNameFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

            Try

                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Only Nothing counts as empty here; how the text box reports empty text
                    ' decides when this branch runs.
                    If .ItemStockLocationNameFilterTextBox.Value Is Nothing Then

                        _isItemStockLocationNameSuperFilterActive = False

                        'unlock / enable all other filters.

                        .MovementTypeIDFilterComboBox.SelectedValue = _MovementTypeIDLockValue
                        ' Restoring may fire each control's change handler. FromLocation is
                        ' restored before its child, so its handler reloads and clears the child
                        ' list first and the child's saved value is applied afterwards; the To
                        ' pair relies on the same order.
                        .ItemStockLocationTypeIDFilterComboBox.SelectedValue = _ItemStockLocationTypeIDLockValue
                        .FromLocationIDFilterComboBox.SelectedValue = _FromLocationIDLockValue
                        .FromStockLocationStockLocationIDFilterComboBox.SelectedValue = _FromStockLocationStockLocationIDLockValue
                        .FromHandlingUnitStockLocationNameFilterTextBox.Value = _FromHandlingUnitStockLocationNameLockValue
                        .ToLocationIDFilterComboBox.SelectedValue = _ToLocationIDLockValue
                        .ToStockLocationStockLocationIDFilterComboBox.SelectedValue = _ToStockLocationStockLocationIDLockValue
                        .ToHandlingUnitStockLocationNameFilterTextBox.Value = _ToHandlingUnitStockLocationNameLockValue
                        .PickListRefFilterTextBox.Value = _PickListRefLockValue
                        .StocktakeRefFilterTextBox.Value = _StocktakeRefLockValue
                        .DispatchOrderNoFilterTextBox.Value = _DispatchOrderNoLockValue
                        .ConsignmentClientIDFilterComboBox.SelectedValue = _ConsignmentClientIDLockValue
                        .StockCageOwnerClientIDFilterComboBox.SelectedValue = _StockCageOwnerClientIDLockValue
                        .IsInternalFilterCheckBox.IsChecked = _IsInternalLockValue
                        .AddedByUIDFilterComboBox.SelectedValue = _AddedByUIDLockValue
                        .AddedFromDateFilterDatePicker.Value = _AddedFromDateLockValue
                        .AddedToDateFilterDatePicker.Value = _AddedToDateLockValue

                        ' Unlocking only resets the super filter lock slot; dependency permissions
                        ' set by the location handlers, such as a read-only child with no parent,
                        ' are left as they are.
                        .MovementTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
                        .ItemStockLocationTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
                        .FromLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
                        .FromStockLocationStockLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
                        .FromHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
                        .ToLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
                        .ToStockLocationStockLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
                        .ToHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
                        .PickListRefFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
                        .StocktakeRefFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
                        .DispatchOrderNoFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
                        .ConsignmentClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
                        .StockCageOwnerClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
                        .IsInternalFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
                        .AddedByUIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
                        .AddedFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
                        .AddedToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available

                    ElseIf Not _isItemStockLocationNameSuperFilterActive Then

                        ' Set before the controls are cleared, so any change handler raised by the
                        ' clearing already sees the super filter as active.
                        _isItemStockLocationNameSuperFilterActive = True

                        'lock / disable all other filters.

                        _MovementTypeIDLockValue = .MovementTypeIDFilterComboBox.SelectedValue
                        _ItemStockLocationTypeIDLockValue = .ItemStockLocationTypeIDFilterComboBox.SelectedValue
                        _FromLocationIDLockValue = .FromLocationIDFilterComboBox.SelectedValue
                        _FromStockLocationStockLocationIDLockValue = .FromStockLocationStockLocationIDFilterComboBox.SelectedValue
                        _FromHandlingUnitStockLocationNameLockValue = .FromHandlingUnitStockLocationNameFilterTextBox.Value
                        _ToLocationIDLockValue = .ToLocationIDFilterComboBox.SelectedValue
                        _ToStockLocationStockLocationIDLockValue = .ToStockLocationStockLocationIDFilterComboBox.SelectedValue
                        _ToHandlingUnitStockLocationNameLockValue = .ToHandlingUnitStockLocationNameFilterTextBox.Value
                        _PickListRefLockValue = .PickListRefFilterTextBox.Value
                        _StocktakeRefLockValue = .StocktakeRefFilterTextBox.Value
                        _DispatchOrderNoLockValue = .DispatchOrderNoFilterTextBox.Value
                        _ConsignmentClientIDLockValue = .ConsignmentClientIDFilterComboBox.SelectedValue
                        _StockCageOwnerClientIDLockValue = .StockCageOwnerClientIDFilterComboBox.SelectedValue
                        ' The check box is read through .Value to fit the non-nullable Boolean
                        ' lock field.
                        _IsInternalLockValue = .IsInternalFilterCheckBox.IsChecked.Value
                        _AddedByUIDLockValue = .AddedByUIDFilterComboBox.SelectedValue
                        _AddedFromDateLockValue = .AddedFromDateFilterDatePicker.Value
                        _AddedToDateLockValue = .AddedToDateFilterDatePicker.Value

                        ' Clearing FromLocation before its child lets the location handler empty
                        ' the child list and make it read-only before the child itself is set to
                        ' Nothing.
                        .MovementTypeIDFilterComboBox.SelectedValue = Nothing
                        .ItemStockLocationTypeIDFilterComboBox.SelectedValue = Nothing
                        .FromLocationIDFilterComboBox.SelectedValue = Nothing
                        .FromStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
                        .FromHandlingUnitStockLocationNameFilterTextBox.Value = Nothing
                        .ToLocationIDFilterComboBox.SelectedValue = Nothing
                        .ToStockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
                        .ToHandlingUnitStockLocationNameFilterTextBox.Value = Nothing
                        .PickListRefFilterTextBox.Value = Nothing
                        .StocktakeRefFilterTextBox.Value = Nothing
                        .DispatchOrderNoFilterTextBox.Value = Nothing
                        .ConsignmentClientIDFilterComboBox.SelectedValue = Nothing
                        .StockCageOwnerClientIDFilterComboBox.SelectedValue = Nothing
                        .IsInternalFilterCheckBox.IsChecked = False
                        .AddedByUIDFilterComboBox.SelectedValue = Nothing
                        .AddedFromDateFilterDatePicker.Value = Nothing
                        .AddedToDateFilterDatePicker.Value = Nothing

                        ' The lock uses the super filter slot, kept separate from the modal,
                        ' dependency and state slots that other handlers set, so unlocking later
                        ' leaves those other restrictions in place.
                        .MovementTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                        .ItemStockLocationTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                        .FromLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                        .FromStockLocationStockLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                        .FromHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                        .ToLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                        .ToStockLocationStockLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                        .ToHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                        .PickListRefFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                        .StocktakeRefFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                        .DispatchOrderNoFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                        .ConsignmentClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                        .StockCageOwnerClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                        .IsInternalFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                        .AddedByUIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                        .AddedFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly
                        .AddedToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.ReadOnly

                    End If

                    ' The common tail runs in all three branches, including the one that does
                    ' nothing else.
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                    RefreshState()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "ItemStockLocationNameFilterTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "ItemStockLocationNameFilterTextBox_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Same four steps as the movement type filter, on every text change of the pick list
        ''' reference.
        ''' </summary>
        Public Sub PickListRefFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "PickListRefFilterTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "PickListRefFilterTextBox_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same four steps, on every text change of the stocktake reference.
        ''' </summary>
        Public Sub StocktakeRefFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "StocktakeRefFilterTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "StocktakeRefFilterTextBox_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same four steps for the dispatch order number; the range is only enforced when the box
        ''' loses focus.
        ''' </summary>
        Public Sub DispatchOrderNoFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "DispatchOrderNoFilterTextBox_TextChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "DispatchOrderNoFilterTextBox_TextChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same four steps as the movement type filter.
        ''' </summary>
        Public Sub ConsignmentClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "ConsignmentClientIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "ConsignmentClientIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same four steps as the movement type filter.
        ''' </summary>
        Public Sub StockCageOwnerClientIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "StockCageOwnerClientIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "StockCageOwnerClientIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same four steps, on every toggle of the internal check box.
        ''' </summary>
        Public Sub IsInternalFilterCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "IsInternalFilterCheckBox_ToggleStateChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "IsInternalFilterCheckBox_ToggleStateChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same four steps as the movement type filter.
        ''' </summary>
        Public Sub AddedByUIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "AddedByUIDFilterComboBox_SelectedValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "AddedByUIDFilterComboBox_SelectedValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same four steps; the order of the two dates is only checked when Filter is pressed, not
        ''' here.
        ''' </summary>
        Public Sub AddedFromDateFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "AddedFromDateFilterDatePicker_ValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "AddedFromDateFilterDatePicker_ValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same four steps as the From date handler.
        ''' </summary>
        Public Sub AddedToDateFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If
                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "AddedToDateFilterDatePicker_ValueChanged")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "AddedToDateFilterDatePicker_ValueChanged")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#Region "Validate"

        ''' <summary>
        ''' On leaving the box, a value outside MinValue to MaxValue is reported and cleared. The
        ''' second check re-reads Value, so after the first check clears a too-low value the second
        ''' one is skipped. The format prints the bound as a whole number with no separators or
        ''' decimals; a bound of 1 shows "cannot be less than 1". Clearing the value may raise the
        ''' box's TextChanged handler.
        ''' </summary>
        Public Sub DispatchOrderNoFilterTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim f = _cfg.Fields
            If f.DispatchOrderNoFilterTextBox.Value IsNot Nothing AndAlso f.DispatchOrderNoFilterTextBox.Value < f.DispatchOrderNoFilterTextBox.MinValue Then MessageBoxHelper.ShowOK(String.Format("'Dispatch Order No' cannot be less than {0:################0}", f.DispatchOrderNoFilterTextBox.MinValue), False) : f.DispatchOrderNoFilterTextBox.Value = Nothing
            If f.DispatchOrderNoFilterTextBox.Value IsNot Nothing AndAlso f.DispatchOrderNoFilterTextBox.Value > f.DispatchOrderNoFilterTextBox.MaxValue Then MessageBoxHelper.ShowOK(String.Format("'Dispatch Order No' cannot be greater than {0:################0}", f.DispatchOrderNoFilterTextBox.MaxValue), False) : f.DispatchOrderNoFilterTextBox.Value = Nothing
            f = Nothing
        End Sub

        ''' <summary>
        ''' Same range check for the From date. In the format, "/" is the current culture's date
        ''' separator, so a bound of 1 January 2000 shows as 01/01/2000 where the separator is "/".
        ''' </summary>
        Public Sub AddedFromDateFilterDatePicker_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim f = _cfg.Fields
            If f.AddedFromDateFilterDatePicker.Value IsNot Nothing AndAlso f.AddedFromDateFilterDatePicker.Value < f.AddedFromDateFilterDatePicker.MinValue Then MessageBoxHelper.ShowOK(String.Format("'From Date' cannot be before {0:dd/MM/yyyy}", f.AddedFromDateFilterDatePicker.MinValue), False) : f.AddedFromDateFilterDatePicker.Value = Nothing
            If f.AddedFromDateFilterDatePicker.Value IsNot Nothing AndAlso f.AddedFromDateFilterDatePicker.Value > f.AddedFromDateFilterDatePicker.MaxValue Then MessageBoxHelper.ShowOK(String.Format("'From Date' cannot be after {0:dd/MM/yyyy}", f.AddedFromDateFilterDatePicker.MaxValue), False) : f.AddedFromDateFilterDatePicker.Value = Nothing
            f = Nothing
        End Sub

        ''' <summary>
        ''' Same range check for the To date; the order of the From and To dates is left to
        ''' FilterButton_Click.
        ''' </summary>
        Public Sub AddedToDateFilterDatePicker_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim f = _cfg.Fields
            If f.AddedToDateFilterDatePicker.Value IsNot Nothing AndAlso f.AddedToDateFilterDatePicker.Value < f.AddedToDateFilterDatePicker.MinValue Then MessageBoxHelper.ShowOK(String.Format("'To Date' cannot be before {0:dd/MM/yyyy}", f.AddedToDateFilterDatePicker.MinValue), False) : f.AddedToDateFilterDatePicker.Value = Nothing
            If f.AddedToDateFilterDatePicker.Value IsNot Nothing AndAlso f.AddedToDateFilterDatePicker.Value > f.AddedToDateFilterDatePicker.MaxValue Then MessageBoxHelper.ShowOK(String.Format("'To Date' cannot be after {0:dd/MM/yyyy}", f.AddedToDateFilterDatePicker.MaxValue), False) : f.AddedToDateFilterDatePicker.Value = Nothing
            f = Nothing
        End Sub

#End Region

#End Region

#End Region

        ''' <summary>
        ''' Forgets the saved filter values and unlocks every other filter but leaves the controls'
        ''' current values untouched; the caller decides what they should hold, as
        ''' ClearFilterButton_Click does right after calling this.
        ''' </summary>
        Friend Sub ResetSuperFilterValues()
            Dim f = _cfg.Fields

            _isItemStockLocationNameSuperFilterActive = False

            _MovementTypeIDLockValue = Nothing
            _ItemStockLocationTypeIDLockValue = Nothing
            _FromLocationIDLockValue = Nothing
            _FromStockLocationStockLocationIDLockValue = Nothing
            _FromHandlingUnitStockLocationNameLockValue = Nothing
            _ToLocationIDLockValue = Nothing
            _ToStockLocationStockLocationIDLockValue = Nothing
            _ToHandlingUnitStockLocationNameLockValue = Nothing
            _PickListRefLockValue = Nothing
            _StocktakeRefLockValue = Nothing
            _DispatchOrderNoLockValue = Nothing
            _ConsignmentClientIDLockValue = Nothing
            _StockCageOwnerClientIDLockValue = Nothing
            _IsInternalLockValue = Nothing
            _AddedByUIDLockValue = Nothing
            _AddedFromDateLockValue = Nothing
            _AddedToDateLockValue = Nothing

            f.MovementTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.ItemStockLocationTypeIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.FromLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.FromStockLocationStockLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.FromHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.ToLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.ToStockLocationStockLocationIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.ToHandlingUnitStockLocationNameFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.PickListRefFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.StocktakeRefFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.DispatchOrderNoFilterTextBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.ConsignmentClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.StockCageOwnerClientIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.IsInternalFilterCheckBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.AddedByUIDFilterComboBox.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.AddedFromDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available
            f.AddedToDateFilterDatePicker.ControlPermissions.SuperFilterLockPermissionType = PermissionType.Available

        End Sub

        ''' <summary>
        ''' HasNoGridData is True when no grid data is cached or GeneralHelpers.IsEmpty reports the
        ''' cached data as empty, so after any filter change, which sets the cache to Nothing, it is
        ''' True.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
            End With
        End Function

        ''' <summary>
        ''' Rebuilds the state, then re-derives the export button's availability from it. ResetState
        ''' runs before the state rule so that a Disabled set on an earlier call does not persist
        ''' once data exists; ApplyPermissionType runs last so the combined result reaches the
        ''' controls. Export therefore becomes available only when RefreshState runs while the cache
        ''' holds non-empty data.
        ''' </summary>
        Public Sub RefreshState()

            Try

                With _cfg.Fields

                    _currentState = GetState()

                    ' The grid tab is reset and re-applied alongside export, although no state
                    ' rule for it is set here.
                    .GridTab.ControlPermissions.ResetState()

                    .ExportStockLocationMovementReportButton.ControlPermissions.ResetState()

                    If _currentState.HasNoGridData Then .ExportStockLocationMovementReportButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

                    .ExportStockLocationMovementReportButton.ControlPermissions.ApplyPermissionType()

                    .GridTab.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "RefreshState")
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing, "C:\ProjectsSVN\GALROREN\GALROREN.Main\Screens\Gen\StockLocationMovement\StockLocationMovement.List\BusinessLogic.vb", "RefreshState")
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

    End Class

End Namespace
