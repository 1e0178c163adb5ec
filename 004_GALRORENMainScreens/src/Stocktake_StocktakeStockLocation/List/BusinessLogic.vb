' Runs a filtered list screen of stock locations for one stocktake. Filter handlers reload the
' dependent combo lists, drop the cached grid data, hide the content panel and recompute screen
' state, so nothing shows until the filter button triggers `_cfg.Refresh`. Grid handlers tick rows
' and flag them as changed, which makes the grid dirty. `Grid_RefreshControlPermissions` turns
' that into a modal state that locks filters and menus until save or cancel. Every handler works
' through the configuration object given to the constructor, and most of them send errors to
' `SetAbortAndClose`, with a Finally block raising the critical-screen error when the abort flag
' is set.
Imports System.ComponentModel
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports GALROREN.Common.Constants
Imports GALROREN.Common.DAL.CustomStoredProcedures
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Helpers
Imports GALROREN.Main.Screens.SalesOrder.Selector
Imports GALROREN.Main.Screens.StockLocation_StockCage.Details
Imports Silos_StockLocation_StockLocationList = GALROREN.Common.DAL.Silos.StockLocation_StockLocationList
Imports Silos_Stocktake_SimpleList = GALROREN.Common.DAL.Silos.Stocktake_SimpleList
Imports Silos_DispatchOrder_SimpleList = GALROREN.Common.DAL.Silos.DispatchOrder_SimpleList
Imports Silos_ServiceContract_SimpleList = GALROREN.Common.DAL.Silos.ServiceContract_SimpleList

Namespace Stocktake_StocktakeStockLocation.List
''' <summary>
''' Holds no data of its own beyond the configuration and the last state computed by `RefreshState`;
''' every read and write of a control goes through `_cfg.Fields`.
''' </summary>
Public Class BusinessLogic

    ''' <summary>
    ''' Assigned once in the constructor and never replaced. It is the shared hub for Fields,
    ''' DataBinder, CustomMethods, the refresh entry point and screen-wide flags such as
    ''' IsInitialised, IsFilterButtonClicked and IsAbortAndClose.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Written only by `RefreshState`. `RefreshState_Grid` builds its own State from `GetState` and
    ''' leaves this field untouched, so `CurrentState` can lag behind the grid-level state.
    ''' </summary>
    Private _currentState As State

    ''' <summary>
    ''' Read-only view of the state stored by the last `RefreshState` call; other screen classes in
    ''' this assembly read it instead of rebuilding it.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

#Region "Constructors"

    ''' <summary>
    ''' The same configuration instance is also reached back through `_cfg.BusinessLogic`, so calls
    ''' made that way land on a BusinessLogic object held by the configuration.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region "Events"

#Region "Grid & Filter Events"

    ''' <summary>
    ''' Ticks every row and flags it as changed, then marks the grid dirty so the save and cancel
    ''' buttons open up. When the grid data is empty or missing, the only effect is the hourglass
    ''' being shown and hidden.
    ''' </summary>
    Public Sub SelectAllButton_Click(sender As Object, e As EventArgs)


        With _cfg.Fields

            RalnoRo.WinForms.Helpers.MousePointerHelper.ShowUIHourGlass()

            If GeneralHelpers.IsNotEmpty(.Grid.Data) Then

                ' Loops over the rows of the bound DataTable rather than the visible grid rows, so
                ' rows hidden by grid-side sorting or paging are flagged too.
                For Each row As DataRow In .Grid.Data.Rows
                    ' Both columns are set: IsSelected is the visible tick, and COLUMN_HASCHANGED
                    ' is what the filter below counts.
                    row.SetField(Fields.Grid_Columns.IsSelected.ColumnName, True)
                    row.SetField(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, True)
                Next

                ' After the loop every row carries the changed flag, so for a non-empty table this
                ' count equals the row count and the branch is always taken. For example, 5 rows
                ' give a count of 5.
                If GeneralHelpers.Filter(.Grid.Data, Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, True).Rows.Count > 0 Then
                    .Grid.IsDirty = True
                    ' Passing DataChange makes the permission refresh switch filters, menus and
                    ' buttons but leave the grid's own modal permission untouched.
                    _cfg.BusinessLogic.Grid_RefreshControlPermissions(UserInteractionType.DataChange, .Grid.Name)
                End If
            End If

            RalnoRo.WinForms.Helpers.MousePointerHelper.HideUIHourGlass()

        End With

    End Sub

    ''' <summary>
    ''' Hands the click to the custom-method layer. A result carrying a message is shown in an OK
    ''' box. Any exception is logged instead of going to the abort path, so the screen stays open
    ''' after a failure here.
    ''' </summary>
    Public Sub RefreshStockLocation_StockCageMixedAssetButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            Try
                ' The result replaces whatever earlier custom-method result was held on
                ' `_cfg.CustomMethodResult`.
                _cfg.CustomMethodResult = _cfg.CustomMethods.RefreshStockLocation_StockCageMixedAssetButton_Click(sender, e)

                If _cfg.CustomMethodResult.HasMessage Then

                    MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)

                End If
            Catch ex As Exception

                MainForm.LogCustomMethodException(ex)

            End Try

        End With

    End Sub

    ''' <summary>
    ''' Maps keyboard shortcuts. F12 and F11 only move focus to Save or Cancel on the Grid tab.
    ''' Alt+S and Alt+C also run the action, but only when that button is Active and the Grid tab is
    ''' selected. F4 highlights expand or collapse, and Alt+F and Alt+L run Filter and Clear when
    ''' those buttons are Active.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)

        Try

            With _cfg

                ' The branches are chained with ElseIf, so one key event triggers at most one
                ' shortcut; F12 is tested before Alt+S.
                If e.KeyCode = Keys.F12 Then

                    ' The tab is compared by its text "Grid"; any other selected tab makes F12 do
                    ' nothing.
                    If .Fields.Tabs.SelectedTab = "Grid" Then

                        _cfg.Fields.GridSaveButton.Select()
                    End If

                ElseIf e.Alt And e.KeyCode = Keys.S Then

                    ' Checking the button's current permission makes the shortcut obey the same
                    ' rules as the mouse. While Save is Inactive, for example with a clean or
                    ' invalid grid, Alt+S does nothing.
                    If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Active AndAlso .Fields.Tabs.SelectedTab = "Grid" Then

                        .Fields.GridSaveButton.Select()
                        ' Called with Nothing for both arguments. `GridSaveButton_Click` does not
                        ' use them and checks the Active permission again before saving.
                        .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                    End If

                ElseIf e.KeyCode = Keys.F11 Then

                    If .Fields.Tabs.SelectedTab = "Grid" Then

                        _cfg.Fields.GridCancelButton.Select()
                    End If

                ElseIf e.Alt And e.KeyCode = Keys.C Then

                    If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Active AndAlso .Fields.Tabs.SelectedTab = "Grid" Then

                        .Fields.GridCancelButton.Select()
                        ' `CancelButton_Click` only calls `_cfg.Refresh`; no rows are saved on
                        ' this path.
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If

                ElseIf e.KeyCode = Keys.F4 Then

                    ' A zero-width expanded-filter column means the panel is collapsed, so the
                    ' expand button is highlighted; otherwise the collapse button is.
                    If (App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0) Then

                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else

                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If
                ElseIf e.Alt And e.KeyCode = Keys.F Then

                    ' Unlike F12 and F11, the filter shortcuts do not depend on the selected tab,
                    ' only on the button being Active.
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Active Then

                        .Fields.FilterPanelFilterButton.Select()
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.Alt And e.KeyCode = Keys.L Then

                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Active Then

                        .Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If

                End If

            End With

        Catch ex As ScreenDataException

            ' A ScreenDataException passes its message, parameter text and user message on; any
            ' other exception is handed over alone in the next Catch.
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally

            ' The Finally runs on both the normal and the Catch paths, so whichever path set the
            ' abort flag, the critical-error handler is called once from here.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' Refreshes the Grid tab. The grid control is initialised on first use and the grid state is
    ''' recalculated. Data is reloaded only when the screen is not yet initialised, the grid has
    ''' unsaved edits, or the cached grid data has been marked invalid.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As System.EventArgs)

        ' Initialise is guarded by IsInitialised, so it runs only on the first visit to the tab.
        If _cfg.Fields.Grid.IsInitialised = False Then

            _cfg.Fields.Grid.Initialise()
        End If

        ' State runs before the reload check, so the Hidden or Inactive settings from
        ' `RefreshState_Grid` are in place whether or not data is fetched.
        _cfg.BusinessLogic.RefreshState_Grid()

        ' OrElse stops at the first true test. On an uninitialised screen the grid's dirty flag
        ' and the cache validity are not read.
        If _cfg.IsInitialised = False OrElse _cfg.Fields.Grid.IsDirty OrElse Grid_DATA.IsValid = False Then

            _cfg.DataBinder.Refresh_Grid()

            ' The dependency permission becomes Active only after a reload; when no reload is
            ' needed it is left as it was.
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Active

        End If

    End Sub

    ''' <summary>
    ''' Recomputes grid-level permissions from a fresh State. With no stocktake chosen in the
    ''' filter, the grid is Hidden and its IsSelected column Inactive; otherwise both keep what
    ''' ResetState gives them.
    ''' </summary>
    Public Sub RefreshState_Grid()

        Try

            With _cfg.Fields

                Dim gridState As State = GetState()

                ' Resetting first clears a Hidden or Inactive left by an earlier call, so choosing
                ' a stocktake brings the grid and the tick column back.
                .Grid.ControlPermissions.ResetState()
                Fields.Grid_Columns.IsSelected.ControlPermissions.ResetState()

                If gridState.HasNoStocktakeIDFilter Then

                    .Grid.ControlPermissions.StatePermissionType = PermissionType.Hidden

                End If

                If gridState.HasNoStocktakeIDFilter Then

                    Fields.Grid_Columns.IsSelected.ControlPermissions.StatePermissionType = PermissionType.Inactive

                End If

                ' Only the column applies its permission here. The grid's own state change takes
                ' effect when `Grid.ApplyPermissionType` runs, for example at the end of
                ' `Grid_RefreshControlPermissions`.
                Fields.Grid_Columns.IsSelected.ControlPermissions.ApplyPermissionType()

            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' When focus leaves the grid, an unfinished new row that is invalid is removed rather than
    ''' kept.
    ''' </summary>
    Friend Sub Grid_Leave(sender As Object, e As EventArgs)

        With _cfg.Fields

            ' The null test comes first, so IsNewRow and `Grid_RowIsValid` are never reached with
            ' a missing current row.
            If .Grid.CurrentRow IsNot Nothing AndAlso .Grid.CurrentRow.IsNewRow AndAlso Grid_RowIsValid(.Grid.CurrentRow) = False Then

                .Grid.DeleteCurrentRow()
            End If

        End With

    End Sub

    ''' <summary>
    ''' Recalculates the stocktake totals for the screen's StocktakeID through the data layer. On
    ''' failure it shows the user message and returns False; non-validation failures are also
    ''' logged, while validation failures are only shown.
    ''' </summary>
    Friend Function PostSave() As Boolean

        With _cfg.Fields


            Dim retProcResult As ProcResult
            ' Starts True, so a successful call returns True with no further checks.
            Dim postSaveOK As Boolean = True

            'Update the totals of the stocktake
            retProcResult = APSV.DataLayer.Stocktake_CalcTotals.Execute(.StocktakeID)

            'Check the returned result
            If Not retProcResult.Success Then

                postSaveOK = False

                If retProcResult.IsNotValidation Then MainForm.LogScreenProcResultError(retProcResult)

                MessageBoxHelper.ShowOK(retProcResult.UserErrorMessage())

            End If

            ' The result reflects only the totals recalculation, not whether the grid rows
            ' themselves were saved.
            Return postSaveOK

        End With

    End Function

#End Region

#Region "Grid Cell Events"

    ''' <summary>
    ''' Writes the row's validity into COLUMN_ISVALID, which `Grid_IsValid` later scans, then
    ''' re-evaluates permissions as a data change. A null row skips the flag update but still
    ''' triggers the refresh.
    ''' </summary>
    Public Sub Grid_GridChanged(sender As Object, row As Grids.GridRow)

        If row IsNot Nothing Then

            row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)

        End If

        Grid_RefreshControlPermissions(UserInteractionType.DataChange, _cfg.Fields.Grid.Name)

    End Sub

    ''' <summary>
    ''' Keeps the selection rule. Editing any column other than IsSelected ticks the row; unticking
    ''' IsSelected clears the row's changed flag. When no row is left ticked, the grid stops being
    ''' dirty, so Save and Cancel go back to Inactive.
    ''' </summary>
    Public Sub Grid_CellValueChanged(sender As Object, column As Grids.GridColumn, row As Grids.GridRow)

        With _cfg.Fields

            ' Validity and permissions are refreshed before the selection logic below, so this
            ' refresh sees the old selection; the empty-selection branch then refreshes a second
            ' time.
            Grid_GridChanged(sender, row)

            If column Is Fields.Grid_Columns.IsSelected Then

                ' Example: a row ticked by Select All has IsSelected and COLUMN_HASCHANGED both
                ' True. Unticking it sets COLUMN_HASCHANGED to False as well, so it is no longer
                ' counted as changed.
                If row.Value(Fields.Grid_Columns.IsSelected) = False Then

                    row.Value(Fields.Grid_Columns.COLUMN_HASCHANGED) = False

                End If

            Else

                ' An edit to any other cell of an unticked row ticks it, so the edited row joins
                ' the selected set.
                row.Value(Fields.Grid_Columns.IsSelected) = True

            End If

            ' Filter returns the rows whose IsSelected is True. If three rows were ticked and the
            ' last of them is unticked, the set is empty, IsDirty is cleared and the permissions
            ' drop out of the modal state.
            If GeneralHelpers.IsEmpty(GeneralHelpers.Filter(.Grid.Data, Fields.Grid_Columns.IsSelected.ColumnName, True)) Then

                .Grid.IsDirty = False
                _cfg.BusinessLogic.Grid_RefreshControlPermissions(UserInteractionType.DataChange, .Grid.Name)

            End If

        End With

    End Sub

    ''' <summary>
    ''' Dispatches grid button clicks by name. Only the edit-stock-cage button is handled: it opens
    ''' the cage details screen for the row's StockCageStockLocationID, and any other name falls
    ''' through with no action.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As Grids.GridRow)

        With _cfg.Fields

            Select Case buttonName

                Case "GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON"

                    ' A row without a cage location id opens nothing; the id is passed unchanged
                    ' to the new screen's spawn parameters.
                    If row.Value(Fields.Grid_Columns.StockCageStockLocationID) IsNot Nothing Then

                        ' OpenScreen is used rather than OpenDialog, so the result of the details
                        ' screen is not read back here.
                        App.MainForm.OpenScreen(GetType(StockLocation_StockCage.Details.Configuration), New StockLocation_StockCage.Details.SpawnParameters With {.StockLocationID = row.Value(Fields.Grid_Columns.StockCageStockLocationID)})

                    End If

            End Select

        End With

    End Sub

    ''' <summary>
    ''' A click on the error-button column of a row flagged with an error shows that row's saved
    ''' error text. Clicks on other columns, or on rows without the flag, do nothing.
    ''' </summary>
    Friend Sub Grid_RowClick(sender As Object, column As Grids.GridColumn, row As Grids.GridRow)

        With _cfg.Fields

            If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG) Then

                ' An empty error text gets a fixed fallback message instead of an empty box.
                If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then

                    MessageBoxHelper.ShowOK(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT))
                Else
                    MessageBoxHelper.ShowOK("The error message could not be retrieved")
                End If
            End If

        End With

    End Sub

    ''' <summary>
    ''' Double-click acts as the edit button. It fires when the button is Active, or when it is
    ''' Hidden but is neither a data action nor modal, so the shortcut can still work while the
    ''' button column is hidden. An Inactive button blocks it.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(ByVal sender As System.Object, ByVal row As RalnoRo.WinForms.Controls.Grids.GridRow)


        With _cfg.Fields

            If Fields.Grid_Columns.EditStockLocation_StockCageButton.ControlPermissions.CurrentPermissionType = PermissionType.Active OrElse (Fields.Grid_Columns.EditStockLocation_StockCageButton.ControlPermissions.CurrentPermissionType = PermissionType.Hidden AndAlso Not Fields.Grid_Columns.EditStockLocation_StockCageButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditStockLocation_StockCageButton.ControlPermissions.IsModal) Then

                ' Routes through `Grid_ButtonClick` with the button's name, so the missing-id
                ' check there also applies to double-clicks.
                Grid_ButtonClick(sender, "GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON", row)

            End If

        End With


    End Sub

#End Region

#Region "Filter Panel ButtonEvents"

    ''' <summary>
    ''' Dropping the cached grid data forces the next refresh to fetch rows again.
    ''' IsFilterButtonClicked records that the filters were applied on purpose before `_cfg.Refresh`
    ''' rebuilds the screen.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            Grid_DATA.CacheItem = Nothing  'reset cache
            _cfg.IsFilterButtonClicked = True

            _cfg.Refresh()

        End With

    End Sub


    ''' <summary>
    ''' Restores every filter to its default. Location and stocktake go back to the screen's own
    ''' LocationID and StocktakeID, and the text boxes and the other combos are blanked.
    ''' HasMixedAsset and IsNotInternal are ticked and the other mixed flags cleared.
    ''' IsFilterButtonClicked is set False before the refresh.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            Grid_DATA.CacheItem = Nothing  'reset cache
            _cfg.SpawnParameters = New SpawnParameters ' Reset spawn params to set filters to default.

            ' If the location change handler runs on this assignment, it clears and reloads the
            ' stocktake combo, so the stocktake value has to be set after location, as it is two
            ' lines below.
            .LocationIDFilterComboBox.SelectedValue = _cfg.Fields.LocationID
            .StockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
            .StocktakeIDFilterComboBox.SelectedValue = _cfg.Fields.StocktakeID
            .HandlingUnitStockLocationNameFilterTextBox.Value = Nothing
            .StockLocationNameFilterTextBox.Value = Nothing
            .FilterConsignmentClientIDFilterComboBox.SelectedValue = Nothing
            ' The sales order filter is held twice, as the id in FilterSalesOrderID and as display
            ' text in the selector, so both are cleared.
            .FilterSalesOrderID = Nothing
            .FilterSalesOrderIDFilterSelector.Value = Nothing
            .FilterDispatchOrderIDFilterComboBox.SelectedValue = Nothing
            .FilterServiceContractIDFilterComboBox.SelectedValue = Nothing
            .FilterAssetSerialNoFilterTextBox.Value = Nothing
            ' HasMixedAsset is ticked by default and the nine mixed boxes below it are unticked,
            ' which matches what its toggle handler enforces when it is ticked.
            .HasMixedAssetFilterCheckBox.IsChecked = True
            .HasMixedOwnerClientFilterCheckBox.IsChecked = False
            .HasMixedConsignmentClientFilterCheckBox.IsChecked = False
            .HasMixedServiceContractFilterCheckBox.IsChecked = False
            .HasMixedAssetTypeFilterCheckBox.IsChecked = False
            .HasMixedAssetModelFilterCheckBox.IsChecked = False
            .HasMixedAssetStatusFilterCheckBox.IsChecked = False
            .HasMixedFailureCategoryFilterCheckBox.IsChecked = False
            .HasMixedForeignAssetFilterCheckBox.IsChecked = False
            .HasMixedRepatriationFilterCheckBox.IsChecked = False
            .IsNotInternalFilterCheckBox.IsChecked = True

            _cfg.IsFilterButtonClicked = False
            _cfg.Refresh()

        End With

    End Sub

    ''' <summary>
    ''' Collapses the filter panel, then moves keyboard focus to the first control of the content
    ''' panel so focus does not stay in the hidden filters.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

        Dim filterParentPanel As TableLayoutPanel = _cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL)

        _cfg.SelectNextControl(filterParentPanel.Controls(0), True)

    End Sub

    ''' <summary>
    ''' Expands the filter panel and puts keyboard focus on the first filter control.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectFirstFilter()

    End Sub

#End Region

#Region "FilterChanged"

    ''' <summary>
    ''' Opens the sales order selector as a dialog, limited to the chosen consignment client. On any
    ''' result other than Cancel it stores the chosen id in FilterSalesOrderID and the order's full
    ''' name as the selector text. A cancelled dialog leaves both unchanged.
    ''' </summary>
    Public Sub FilterSalesOrderIDFilterSelector_Button_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            Dim result As ScreenResult

            result = App.MainForm.OpenDialog(GetType(SalesOrder.Selector.Configuration), New SalesOrder.Selector.SpawnParameters With {.Main_ConsignmentClientID = _cfg.Fields.FilterConsignmentClientIDFilterComboBox.SelectedValue, .SalesOrderID = Nothing})

            If result.Result <> DialogResult.Cancel Then

                ' The fields object of the result is cast to the selector's Fields type, so the
                ' dialog must return that type whenever it does not cancel.
                .FilterSalesOrderID = CType(result.Fields, SalesOrder.Selector.Fields).SalesOrderID
                .FilterSalesOrderIDFilterSelector.Value = CType(result.Fields, SalesOrder.Selector.Fields).SalesOrderFullName

            End If

        End With


    End Sub

#End Region


#Region "FilterChanged"

    ''' <summary>
    ''' Cascades the location choice. The stock-location and stocktake combos are cleared, then
    ''' either reloaded for the new location and made Active, or emptied and hidden when no location
    ''' is chosen. The grid cache is then dropped and state recomputed.
    ''' </summary>
    Public Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                ' The Filter button is usable only while the data binder reports every filter
                ' valid. Each filter handler below repeats this check, so the button tracks the
                ' latest filter change.
                If _cfg.DataBinder.Filters_IsValid() Then

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active

                Else

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Inactive

                End If

                ' Cleared before the reload, so a stock location belonging to the previous
                ' location cannot stay selected.
                .StockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing


                If .LocationIDFilterComboBox.SelectedValue.HasValue Then


                    ' The list result is kept in FILTER_PANEL_DATA as well as bound to the combo.
                    ' A failed result is raised as ScreenDataException, which ends in
                    ' SetAbortAndClose below.
                    FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM = APSV.DataLayer.StockLocation_StockLocationList.Get(False, .LocationIDFilterComboBox.SelectedValue)

                    If Not FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM.Success Then

                        Throw New ScreenDataException(FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM)

                    End If

                    ' The suppress flag is raised only around Initialize and lowered straight
                    ' after, so the permission change that follows runs with it cleared.
                    WFSV.IsSuppressEvents = True
                    .StockLocationStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM.Data, Silos_StockLocation_StockLocationList.Fields.STOCKLOCATIONID, Silos_StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)
                    WFSV.IsSuppressEvents = False

                    .StockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Active

                Else

                    .StockLocationStockLocationIDFilterComboBox.Clear()
                    ' Hidden rather than Inactive: with no location the stock-location combo is
                    ' not shown at all.
                    .StockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Hidden

                End If

                ' The stocktake list also depends on location and follows the same clear,
                ' reload-or-hide steps.
                .StocktakeIDFilterComboBox.SelectedValue = Nothing

                If .LocationIDFilterComboBox.SelectedValue.HasValue Then


                    FILTER_PANEL_DATA.StocktakeID_CACHEITEM = APSV.DataLayer.Stocktake_SimpleList.Get(.LocationIDFilterComboBox.SelectedValue)

                    If Not FILTER_PANEL_DATA.StocktakeID_CACHEITEM.Success Then

                        Throw New ScreenDataException(FILTER_PANEL_DATA.StocktakeID_CACHEITEM)

                    End If

                    WFSV.IsSuppressEvents = True
                    .StocktakeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StocktakeID_CACHEITEM.Data, Silos_Stocktake_SimpleList.Fields.STOCKTAKEID, Silos_Stocktake_SimpleList.Fields.STOCKTAKEFULLREF)
                    WFSV.IsSuppressEvents = False

                    .StocktakeIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Active

                Else

                    .StocktakeIDFilterComboBox.Clear()
                    .StocktakeIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Hidden
                End If


                ' Any filter change drops the cached grid rows, so results from the old filter
                ' values are not reused.
                Grid_DATA.CacheItem = Nothing

                ' During initial setup the content panel is left alone. Afterwards, a filter
                ' change hides the grid until Filter is clicked.
                If _cfg.IsInitialised Then

                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)

                End If

                ' `RefreshState` recomputes HasNoStocktakeIDFilter from the new stocktake value;
                ' because the stocktake was just cleared, Select All becomes Inactive.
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

    ''' <summary>
    ''' Has no dependent lists. It re-checks filter validity, drops the grid cache, hides the
    ''' content once the screen is initialised, and recomputes state.
    ''' </summary>
    Public Sub StockLocationStockLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active

                Else

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Inactive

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

    ''' <summary>
    ''' Choosing or clearing a stocktake changes HasNoStocktakeIDFilter, so the `RefreshState` call
    ''' below can switch Select All between its base permission and Inactive.
    ''' </summary>
    Public Sub StocktakeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active

                Else

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Inactive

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

    ''' <summary>
    ''' Handles a text filter. It fires on each text change and repeats the validity, cache and
    ''' content-visibility steps on every keystroke.
    ''' </summary>
    Public Sub HandlingUnitStockLocationNameFilterTextBox_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active

                Else

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Inactive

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

    ''' <summary>
    ''' Same steps as the other text filter: validity check, cache drop, content hidden after
    ''' initialisation, then state.
    ''' </summary>
    Public Sub StockLocationNameFilterTextBox_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active

                Else

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Inactive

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

    ''' <summary>
    ''' The consignment client drives three dependants. The sales order filter is cleared, and its
    ''' picker button is enabled only when a client is chosen. The dispatch-order and
    ''' service-contract combos are reloaded for that client, or emptied and hidden without one.
    ''' </summary>
    Public Sub FilterConsignmentClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active

                Else

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Inactive

                End If

                ' Clean the dependant controls:
                .FilterSalesOrderID = Nothing
                .FilterSalesOrderIDFilterSelector.Value = Nothing
                ' When no client is chosen the picker button is set Inactive, not Hidden, so it
                ' stays visible but cannot open the selector.
                If .FilterConsignmentClientIDFilterComboBox.SelectedValue.HasValue Then

                    .FilterSalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Active
                Else

                    .FilterSalesOrderIDFilterSelector_Button.ControlPermissions.DependencyPermissionType = PermissionType.Inactive

                End If

                .FilterDispatchOrderIDFilterComboBox.SelectedValue = Nothing

                ' Tests IsNot Nothing where the check above uses HasValue; for a Nullable value
                ' both mean a client is selected.
                If .FilterConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then


                    ' The second argument True is passed to the dispatch-order list query as it
                    ' stands.
                    FILTER_PANEL_DATA.FilterDispatchOrderID_CACHEITEM = APSV.DataLayer.DispatchOrder_SimpleList.Get(_cfg.Fields.FilterConsignmentClientIDFilterComboBox.SelectedValue, True)

                    If Not FILTER_PANEL_DATA.FilterDispatchOrderID_CACHEITEM.Success Then

                        Throw New ScreenDataException(FILTER_PANEL_DATA.FilterDispatchOrderID_CACHEITEM)

                    End If

                    WFSV.IsSuppressEvents = True
                    .FilterDispatchOrderIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterDispatchOrderID_CACHEITEM.Data, Silos_DispatchOrder_SimpleList.Fields.DISPATCHORDERID, Silos_DispatchOrder_SimpleList.Fields.DISPATCHORDERFULLNAME)
                    WFSV.IsSuppressEvents = False

                    .FilterDispatchOrderIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Active

                Else

                    .FilterDispatchOrderIDFilterComboBox.Clear()
                    .FilterDispatchOrderIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Hidden

                End If

                .FilterServiceContractIDFilterComboBox.SelectedValue = Nothing

                If .FilterConsignmentClientIDFilterComboBox.SelectedValue IsNot Nothing Then


                    ' Only the fourth argument, the client, is supplied; the first three are
                    ' passed as Nothing.
                    FILTER_PANEL_DATA.FilterServiceContractID_CACHEITEM = APSV.DataLayer.ServiceContract_SimpleList.Get(Nothing, Nothing, Nothing, _cfg.Fields.FilterConsignmentClientIDFilterComboBox.SelectedValue)

                    If Not FILTER_PANEL_DATA.FilterServiceContractID_CACHEITEM.Success Then

                        Throw New ScreenDataException(FILTER_PANEL_DATA.FilterServiceContractID_CACHEITEM)

                    End If

                    WFSV.IsSuppressEvents = True
                    .FilterServiceContractIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterServiceContractID_CACHEITEM.Data, Silos_ServiceContract_SimpleList.Fields.SERVICECONTRACTID, Silos_ServiceContract_SimpleList.Fields.SERVICECONTRACTNAME)
                    WFSV.IsSuppressEvents = False

                    .FilterServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Active

                Else

                    .FilterServiceContractIDFilterComboBox.Clear()
                    .FilterServiceContractIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Hidden

                End If

                ' The grid cache is dropped only after all three dependants are rebuilt, so a
                ' ScreenDataException above skips it and goes straight to the abort path.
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

    ''' <summary>
    ''' Fires when the sales order selector text changes, including the changes made by the picker
    ''' dialog and by the client handler. It repeats the usual validity, cache, visibility and state
    ''' steps.
    ''' </summary>
    Public Sub FilterSalesOrderIDFilterSelector_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active

                Else

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Inactive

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

    ''' <summary>
    ''' The dispatch-order filter has no dependants; a change only re-validates, drops the cache and
    ''' recomputes state.
    ''' </summary>
    Public Sub FilterDispatchOrderIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active

                Else

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Inactive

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

    ''' <summary>
    ''' The service-contract filter has no dependants either and runs the same steps as the
    ''' dispatch-order handler.
    ''' </summary>
    Public Sub FilterServiceContractIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active

                Else

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Inactive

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

    ''' <summary>
    ''' Handles the serial-number text filter. Each keystroke re-validates, drops the grid cache and
    ''' hides the content once the screen is initialised.
    ''' </summary>
    Public Sub FilterAssetSerialNoFilterTextBox_TextChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active

                Else

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Inactive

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

    ''' <summary>
    ''' HasMixedAsset excludes the nine other mixed boxes: ticking it unticks each of them, and
    ''' unticking it leaves them alone. ConsignmentClient, ServiceContract, AssetType, AssetModel
    ''' and AssetStatus untick HasMixedAsset when ticked; OwnerClient, FailureCategory, ForeignAsset
    ''' and Repatriation do not.
    ''' </summary>
    Public Sub HasMixedAssetFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active

                Else

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Inactive

                End If

                ' Each check re-reads HasMixedAsset. If unticking a box runs that box's handler,
                ' the handler acts only when its own box is ticked, so HasMixedAsset stays True
                ' through the sequence.
                If .HasMixedAssetFilterCheckBox.IsChecked = True Then
                    .HasMixedOwnerClientFilterCheckBox.IsChecked = False
                End If

                If .HasMixedAssetFilterCheckBox.IsChecked = True Then
                    .HasMixedConsignmentClientFilterCheckBox.IsChecked = False
                End If

                If .HasMixedAssetFilterCheckBox.IsChecked = True Then
                    .HasMixedServiceContractFilterCheckBox.IsChecked = False
                End If

                If .HasMixedAssetFilterCheckBox.IsChecked = True Then
                    .HasMixedAssetTypeFilterCheckBox.IsChecked = False
                End If

                If .HasMixedAssetFilterCheckBox.IsChecked = True Then
                    .HasMixedAssetModelFilterCheckBox.IsChecked = False
                End If

                If .HasMixedAssetFilterCheckBox.IsChecked = True Then
                    .HasMixedAssetStatusFilterCheckBox.IsChecked = False
                End If

                If .HasMixedAssetFilterCheckBox.IsChecked = True Then
                    .HasMixedFailureCategoryFilterCheckBox.IsChecked = False
                End If

                If .HasMixedAssetFilterCheckBox.IsChecked = True Then
                    .HasMixedForeignAssetFilterCheckBox.IsChecked = False
                End If

                If .HasMixedAssetFilterCheckBox.IsChecked = True Then
                    .HasMixedRepatriationFilterCheckBox.IsChecked = False
                End If
                ' The cache is dropped after the other boxes change, so one reload later covers
                ' the whole combination.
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

    ''' <summary>
    ''' Unlike the consignment-client box, ticking this one does not untick HasMixedAsset, so both
    ''' can end up ticked together.
    ''' </summary>
    Public Sub HasMixedOwnerClientFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active

                Else

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Inactive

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

    ''' <summary>
    ''' Ticking this box unticks HasMixedAsset; unticking it changes no other box.
    ''' </summary>
    Public Sub HasMixedConsignmentClientFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active

                Else

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Inactive

                End If

                If .HasMixedConsignmentClientFilterCheckBox.IsChecked = True Then
                    .HasMixedAssetFilterCheckBox.IsChecked = False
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

    ''' <summary>
    ''' Ticking this box unticks HasMixedAsset, the same rule as the consignment-client box.
    ''' </summary>
    Public Sub HasMixedServiceContractFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active

                Else

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Inactive

                End If

                If .HasMixedServiceContractFilterCheckBox.IsChecked = True Then
                    .HasMixedAssetFilterCheckBox.IsChecked = False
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

    ''' <summary>
    ''' Ticking the asset-type box unticks HasMixedAsset; the other mixed boxes are not touched.
    ''' </summary>
    Public Sub HasMixedAssetTypeFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active

                Else

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Inactive

                End If

                If .HasMixedAssetTypeFilterCheckBox.IsChecked = True Then
                    .HasMixedAssetFilterCheckBox.IsChecked = False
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

    ''' <summary>
    ''' Ticking the asset-model box unticks HasMixedAsset, then the usual cache and state steps run.
    ''' </summary>
    Public Sub HasMixedAssetModelFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active

                Else

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Inactive

                End If

                If .HasMixedAssetModelFilterCheckBox.IsChecked = True Then
                    .HasMixedAssetFilterCheckBox.IsChecked = False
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

    ''' <summary>
    ''' Ticking the asset-status box unticks HasMixedAsset, following the same rule as the
    ''' asset-type and asset-model boxes.
    ''' </summary>
    Public Sub HasMixedAssetStatusFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active

                Else

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Inactive

                End If

                If .HasMixedAssetStatusFilterCheckBox.IsChecked = True Then
                    .HasMixedAssetFilterCheckBox.IsChecked = False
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

    ''' <summary>
    ''' The failure-category box does not untick HasMixedAsset; a change only re-validates, drops
    ''' the cache and recomputes state.
    ''' </summary>
    Public Sub HasMixedFailureCategoryFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active

                Else

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Inactive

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

    ''' <summary>
    ''' The foreign-asset box also leaves HasMixedAsset alone when ticked.
    ''' </summary>
    Public Sub HasMixedForeignAssetFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active

                Else

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Inactive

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

    ''' <summary>
    ''' The repatriation box does not touch HasMixedAsset; only the shared filter-change steps run.
    ''' </summary>
    Public Sub HasMixedRepatriationFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active

                Else

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Inactive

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

    ''' <summary>
    ''' IsNotInternal is independent of the mixed boxes. It is ticked by default in
    ''' `ClearFilterButton_Click`, and a change runs the shared steps.
    ''' </summary>
    Public Sub IsNotInternalFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)

        Try

            With _cfg.Fields

                If _cfg.DataBinder.Filters_IsValid() Then

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Active

                Else

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Inactive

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

#End Region

#End Region

#Region "Methods"

    ''' <summary>
    '''   Apply permission type to controls on this screen.
    '''   This method is called each time a change is made in the screen.
    ''' </summary>
    Public Sub Grid_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

        ' Controls keep separate modal, state and dependency permission types. This method sets
        ' only the modal type, while `RefreshState` and the filter handlers set the others.
        With _cfg.Fields

            ' A Static local keeps the last applied modal state between calls on this instance and
            ' starts False. The block below therefore runs only when the modal state flips, not on
            ' every call.
            Static isModal As Boolean
            ' The screen is modal when the data binder reports unsaved changes or the grid itself
            ' is dirty.
            Dim newIsModal As Boolean = _cfg.DataBinder.IsDirty
            Dim newIsModalInactive As PermissionType
            Dim newIsModalActive As PermissionType
            Dim newIsValid As Boolean = True

            If _cfg.Fields.Grid.IsDirty Then

                newIsModal = True
            End If

            If Grid_IsValid() = False Then

                newIsValid = False
            End If

            ' Example: the first edit makes the grid dirty, so newIsModal is True against a stored
            ' False. Filters, menus and other windows become Hidden, and the filter, clear and
            ' refresh buttons become Inactive. Later edits skip this block because both values are
            ' True.
            If newIsModal <> isModal Then

                isModal = newIsModal
                App.MainForm.IsModal = newIsModal

                ' While modal, controls that must not be used are Hidden and action buttons are
                ' greyed to Inactive. Leaving the modal state restores both to Active.
                If newIsModal Then
                    newIsModalInactive = PermissionType.Hidden
                    newIsModalActive = PermissionType.Inactive
                Else
                    newIsModalInactive = PermissionType.Active
                    newIsModalActive = PermissionType.Active
                End If

                ' Other open windows get the same Hidden or Active value as the filters, so they
                ' cannot be used while this grid has pending changes.
                App.MainForm.SetNonActiveWindows(newIsModalInactive)

                'state independent filters
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = newIsModalInactive
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = newIsModalInactive
                .LocationIDFilterComboBox.ControlPermissions.ModalPermissionType = newIsModalInactive
                .StockLocationStockLocationIDFilterComboBox.ControlPermissions.ModalPermissionType = newIsModalInactive
                .StocktakeIDFilterComboBox.ControlPermissions.ModalPermissionType = newIsModalInactive
                .HandlingUnitStockLocationNameFilterTextBox.ControlPermissions.ModalPermissionType = newIsModalInactive
                .StockLocationNameFilterTextBox.ControlPermissions.ModalPermissionType = newIsModalInactive
                .FilterConsignmentClientIDFilterComboBox.ControlPermissions.ModalPermissionType = newIsModalInactive
                .FilterSalesOrderIDFilterSelector.ControlPermissions.ModalPermissionType = newIsModalInactive
                .FilterSalesOrderIDFilterSelector_Button.ControlPermissions.ModalPermissionType = newIsModalActive
                .FilterDispatchOrderIDFilterComboBox.ControlPermissions.ModalPermissionType = newIsModalInactive
                .FilterServiceContractIDFilterComboBox.ControlPermissions.ModalPermissionType = newIsModalInactive
                .FilterAssetSerialNoFilterTextBox.ControlPermissions.ModalPermissionType = newIsModalInactive
                .HasMixedAssetFilterCheckBox.ControlPermissions.ModalPermissionType = newIsModalInactive
                .HasMixedOwnerClientFilterCheckBox.ControlPermissions.ModalPermissionType = newIsModalInactive
                .HasMixedConsignmentClientFilterCheckBox.ControlPermissions.ModalPermissionType = newIsModalInactive
                .HasMixedServiceContractFilterCheckBox.ControlPermissions.ModalPermissionType = newIsModalInactive
                .HasMixedAssetTypeFilterCheckBox.ControlPermissions.ModalPermissionType = newIsModalInactive
                .HasMixedAssetModelFilterCheckBox.ControlPermissions.ModalPermissionType = newIsModalInactive
                .HasMixedAssetStatusFilterCheckBox.ControlPermissions.ModalPermissionType = newIsModalInactive
                .HasMixedFailureCategoryFilterCheckBox.ControlPermissions.ModalPermissionType = newIsModalInactive
                .HasMixedForeignAssetFilterCheckBox.ControlPermissions.ModalPermissionType = newIsModalInactive
                .HasMixedRepatriationFilterCheckBox.ControlPermissions.ModalPermissionType = newIsModalInactive
                .IsNotInternalFilterCheckBox.ControlPermissions.ModalPermissionType = newIsModalInactive



                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = newIsModalActive
                .FilterPanelClearButton.ControlPermissions.ModalPermissionType = newIsModalActive
                .RefreshStockLocation_StockCageMixedAssetButton.ControlPermissions.ModalPermissionType = newIsModalActive


                ' A DataChange leaves the grid's own modal permission as it is. SelectFilter and
                ' SelectGrid both set it to the Hidden or Active value.
                If userInteractionType <> UserInteractionType.DataChange Then

                    If userInteractionType = UserInteractionType.SelectFilter Then

                        .Grid.ControlPermissions.ModalPermissionType = newIsModalInactive

                    ElseIf userInteractionType = UserInteractionType.SelectGrid Then

                        .Grid.ControlPermissions.ModalPermissionType = newIsModalInactive

                    End If

                End If

                ' The edit-cage button column goes Hidden while modal. `Grid_RowDoubleClick` can
                ' still run the edit for a Hidden button that is neither a data action nor modal.
                Fields.Grid_Columns.EditStockLocation_StockCageButton.ControlPermissions.ModalPermissionType = newIsModalInactive

            End If

            ' Save and Cancel are set on every call from the stored flag. Save needs the modal
            ' state and a valid grid, Cancel needs only the modal state. Example: a dirty grid
            ' with one row whose COLUMN_ISVALID is False gives Save Inactive and Cancel Active.
            If isModal AndAlso newIsValid Then


                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Active

            Else
                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Inactive
            End If



            If isModal Then
                .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Active

            Else
                .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Inactive
            End If

            ' The grid applies its permissions last, after every value above has been set.
            .Grid.ApplyPermissionType()

        End With

    End Sub

    ''' <summary>
    ''' An Inactive grid or missing data counts as valid. Otherwise the grid is invalid when any
    ''' row's COLUMN_ISVALID is False. If all rows are flagged valid and the grid is dirty, the
    ''' current row decides.
    ''' </summary>
    Public Function Grid_IsValid() As Boolean

        With _cfg.Fields

            If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Inactive OrElse .Grid.Data Is Nothing Then

                Return True

            Else

                ' COLUMN_ISVALID is filled by `Grid_GridChanged`, so rows that have never been
                ' edited keep whatever value they were loaded with.
                Dim anyInvalid As Boolean = .Grid.Data.AsEnumerable().Any(Function(row As DataRow) Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName))

                If Not anyInvalid AndAlso .Grid.IsDirty Then

                    ' `Grid_RowIsValid` returns False only for a missing row, so here the result
                    ' is False only when there is no current row.
                    Return Grid_RowIsValid(.Grid.CurrentRow(True))

                Else

                    Return (Not anyInvalid)

                End If

            End If

        End With

    End Function

    ''' <summary>
    ''' Row validity here is a presence check: any non-null row is valid. `Grid_GridChanged` stores
    ''' this result in COLUMN_ISVALID, and `Grid_Leave` uses it to drop unfinished new rows.
    ''' </summary>
    Public Function Grid_RowIsValid(row As RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean

        With _cfg.Fields

            If row Is Nothing Then

                Return False

            Else

                Return True

            End If

        End With

    End Function

#Region "State"

    ''' <summary>
    ''' Builds a State from three flags in constructor order: whether the screen has a LocationID,
    ''' whether the cached grid data is missing or empty, and whether no stocktake is chosen in the
    ''' filter. Example: LocationID set, cache Nothing and a stocktake chosen give (True, True,
    ''' False).
    ''' </summary>
    Protected Function GetState() As State

        With _cfg.Fields

            Return New State(.LocationID.HasValue,
                             Grid_DATA.CacheItem Is Nothing OrElse
                             GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data),
                             Not .StocktakeIDFilterComboBox.SelectedValue.HasValue
                             )

        End With

    End Function

    ''' <summary>
    ''' Stores a fresh State in `_currentState` and re-derives three controls. The location filter
    ''' is hidden when the screen already has a LocationID, and Select All is Inactive when there is
    ''' no grid data or no stocktake filter. The grid tab is reset and reapplied with no state rule
    ''' of its own.
    ''' </summary>
    Public Sub RefreshState()

        Try

            With _cfg.Fields

                _currentState = GetState()

                ' Resetting first stops permissions from an earlier state lingering; after a
                ' stocktake is chosen and data loaded, Select All returns to its base permission.
                .GridTab.ControlPermissions.ResetState()
                .LocationIDFilterComboBox.ControlPermissions.ResetState()
                .SelectAllButton.ControlPermissions.ResetState()

                ' A screen opened with a fixed LocationID hides the location filter, because that
                ' value is already decided.
                If _currentState.HasLocationID Then

                    .LocationIDFilterComboBox.ControlPermissions.StatePermissionType = PermissionType.Hidden

                End If

                If _currentState.HasNoGridData Then

                    .SelectAllButton.ControlPermissions.StatePermissionType = PermissionType.Inactive

                End If

                ' This and the previous check set the same Inactive value independently, so Select
                ' All is usable only when grid data exists and a stocktake is chosen.
                If _currentState.HasNoStocktakeIDFilter Then

                    .SelectAllButton.ControlPermissions.StatePermissionType = PermissionType.Inactive

                End If

                ' ApplyPermissionType runs after all rules are set, so each control changes at
                ' most once per call.
                .LocationIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .SelectAllButton.ControlPermissions.ApplyPermissionType()
                .GridTab.ControlPermissions.ApplyPermissionType()

            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex)

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' Saves grid changes through the data binder, but only while the Save button is Active. When
    ''' the grid reports partial success, `PostSave` recalculates the stocktake totals. Full success
    ''' refreshes the whole screen; otherwise the grid is reloaded and a failure message with the
    ''' error count is shown.
    ''' </summary>
    Public Sub GridSaveButton_Click(sender As Object, e As EventArgs)

        Dim validationOK As Boolean = True
        Dim saveOK As Boolean = True
        Dim partialSuccess As Boolean = False

        With _cfg.Fields

            If .GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Active Then

                If validationOK Then

                    If saveOK Then

                        saveOK = _cfg.DataBinder.Grid_Save()

                    End If

                    ' Partial success is read from the grid after the save call, whatever value
                    ' the binder returned.
                    If .Grid.IsPartialSuccess Then partialSuccess = True

                    If .Grid.HasError Then

                        ' Example: 2 failed rows give "2 record(s) could not be saved...". The
                        ' text is kept on the grid and shown further down only on the failure
                        ' path.
                        .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)

                    Else
                        .Grid.SaveErrorMessage = Nothing

                    End If


                End If

                ' Totals are recalculated before the screen refresh or grid reload, so the
                ' reloaded data includes the new totals.
                If partialSuccess Then _cfg.BusinessLogic.PostSave()

                If validationOK And saveOK Then

                    'refresh the screen so the grids update correctly
                    _cfg.Refresh()

                Else

                    If validationOK Then

                        ' The grid is reloaded before the message box, so the error icons the
                        ' message refers to are on screen when it appears.
                        _cfg.DataBinder.Refresh_Grid()

                        If .Grid.HasError Then

                            'display error messages
                            MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)

                        End If

                    End If

                End If

            End If

        End With

    End Sub

#End Region


    ''' <summary>
    ''' Cancel saves and checks nothing itself; it relies entirely on `_cfg.Refresh` to rebuild the
    ''' screen, which is also what `KeyDown` reaches through Alt+C.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            _cfg.Refresh()

        End With


    End Sub


#End Region


End Class
End Namespace
