' Drives a dispatch-order processing details screen: it opens the editor dialogs and linked
' screens, handles keyboard shortcuts and the filter panel, loads two grids on demand, and sets
' which tabs and action buttons are visible. Every member works through the one shared
' Configuration, which supplies the fields, data binder, custom-method hooks and screen flags.
' Event handlers change filter values or clear the two grid cache items, then call either the
' configuration's Refresh or RefreshState. RefreshState takes a State snapshot from GetState,
' resets each control's permissions, marks controls Hidden when a condition holds, and then
' applies the result. Screen data exceptions and other exceptions in the handlers are sent to
' SetAbortAndClose, and the screen is closed as a critical error once the abort flag is set.
Option Explicit On
Option Infer Off
Option Strict On

Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Layout.Screens
Imports RalnoRo.WinForms.Security

Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Helpers.APSV.DataLayer
Imports GALROREN.Common.Structures
Imports GALROREN.Common.Structures.Enums
Imports GALROREN.Main.Screens.DispatchOrder_Processing.Details
Imports GALROREN.Main.Screens.SalesOrderLine_DispatchOrderProcessing.Editor
Imports GALROREN.Main.Screens.StockLocation_DispatchPallet.Details
Imports GALROREN.Main.Screens.StockLocation_DispatchOrderProcessing.Editor
Imports GALROREN.Main.Screens.StockLocation_StockCage.Details

Namespace DispatchOrder_Processing.Details
Public Class BusinessLogic
    ''' <summary>
    ''' Set once in the constructor. Every field, grid, data binder and custom hook used below is
    ''' reached through this configuration.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The latest snapshot built by GetState inside RefreshState. CurrentState exposes it read-only
    ''' within the assembly, so it reflects only the most recent RefreshState call.
    ''' </summary>
    Private _currentState As State

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    ''' <summary>
    ''' Any tab switch triggers a full screen refresh. The sender and event arguments are not used.
    ''' </summary>
    Friend Sub TabChanged(sender As Object, e As EventArgs)
        _cfg.Refresh()
    End Sub

#Region "Buttons"

    ''' <summary>
    ''' The custom pre-navigation hook runs first and can veto the dialog. If it reports failure,
    ''' its message is shown only when it has one, and the dialog is not opened. The editor dialog
    ''' then receives the current location, dispatch order, stock cage ID and name filter text.
    ''' </summary>
    Public Sub ADDSALESORDERLINE_DISPATCHORDERPROCESSINGBUTTON_Click(sender As Object, e As EventArgs)

        With _cfg.Fields
            Try
                ' The hook's result is stored on the configuration, not in a local, so it stays
                ' available after this call returns.
                _cfg.CustomMethodResult = _cfg.CustomMethods.ADDSALESORDERLINE_DISPATCHORDERPROCESSINGBUTTON_PreNav(sender, e)
                If Not _cfg.CustomMethodResult.Success Then
                    If _cfg.CustomMethodResult.HasMessage Then
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                    End If
                    Exit Sub
                End If
            Catch ex As Exception
                ' An exception from the hook is logged and navigation is abandoned. Because Exit
                ' Sub leaves the method, the final Refresh does not run either.
                MainForm.LogCustomMethodException(ex)
                Exit Sub
            End Try

            ' The dialog's ScreenResult is discarded. This handler refreshes no matter how the
            ' editor was closed.
            App.MainForm.OpenDialog(GetType(SalesOrderLine_DispatchOrderProcessing.Editor.Configuration), New SalesOrderLine_DispatchOrderProcessing.Editor.SpawnParameters With {
                                    .CurrentStockCageStockLocationName = CStr(_cfg.Fields.StockCageStockLocationNameFilterTextBox.Value),
                                    .LocationID = _cfg.Fields.LocationID,
                                    .LocationName = _cfg.Fields.LocationName,
                                    .ScreenDispatchOrderID = _cfg.Fields.DispatchOrderID,
                                    .ScreenStockCageStockLocationID = _cfg.Fields.StockCageStockLocationID
                                                                    })

        End With

        ' The refresh also runs after a cancelled dialog, so any rows the editor saved appear in
        ' the grids.
        _cfg.Refresh()
    End Sub

    ''' <summary>
    ''' Unlike the sales-order-line button, this handler has no custom pre-navigation hook. It uses
    ''' the dialog's result to decide between refreshing and refocusing the filters.
    ''' </summary>
    Public Sub ADDSTOCKLOCATION_DISPATCHORDERPROCESSINGBUTTON_Click(sender As Object, e As EventArgs)

        With _cfg.Fields
            Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(StockLocation_DispatchOrderProcessing.Editor.Configuration), New StockLocation_DispatchOrderProcessing.Editor.SpawnParameters With {
                                                        .DispatchOrderID = _cfg.Fields.DispatchOrderID,
                                                        .StockCageStockLocationID = _cfg.Fields.StockCageStockLocationID
                                         })

            ' A cancelled dialog normally skips the refresh. If the dialog reports a row-version
            ' validation, the screen reloads anyway. For example, Cancel with
            ' HasRowVersionValidation True both refreshes here and selects the first filter below.
            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                _cfg.Refresh()
            End If

            ' On cancel, focus goes back to the first filter control.
            If result.Result = DialogResult.Cancel Then
                _cfg.SelectFirstFilter()
            End If
        End With

    End Sub

    ''' <summary>
    ''' Delegates to StockLocation_EmptyStockCage through the configuration's BusinessLogic
    ''' instance, not through Me. The Boolean success result is discarded.
    ''' </summary>
    Public Sub EmptyStockCageButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            _cfg.BusinessLogic.StockLocation_EmptyStockCage()
        End With
    End Sub

#End Region

#Region "Screen Methods"

    ''' <summary>
    ''' Screen-level key handling. The keys handled here are F11, Alt+C, F4, Alt+F and Alt+L. Each
    ''' of them leaves through Exit Sub inside the Try, so the Finally still runs but the custom
    ''' KeyDown hook at the end is never reached for those keys. Every other key passes straight
    ''' through to the hook.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
        Try
            With _cfg

                'Ignore any Scan In commands
                If e.KeyCode = Keys.F11 Then Exit Sub

                'Ignore any Dock commmand
                If e.Alt And e.KeyCode = Keys.C Then Exit Sub

                ' F4 highlights whichever filter-panel toggle applies. A zero-width
                ' expanded-filter column means the panel is collapsed, so the expand button is
                ' highlighted; otherwise the collapse button is.
                If e.KeyCode = Keys.F4 Then
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(View.EXPANDED_FILTER_PANEL).Width = 0 Then
                        _cfg.Fields.FilterPanelExpandButton.Highlight()
                    Else
                        _cfg.Fields.FilterPanelCollapseButton.Highlight()
                    End If

                    Exit Sub
                End If

                ' Alt+F and Alt+L act only while the matching button is currently Enabled.
                ' Selecting the button first moves focus to it, and then its click handler runs
                ' with Nothing arguments. The non-short-circuit And evaluates both operands, which
                ' is harmless here.
                If e.Alt And e.KeyCode = Keys.F Then
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.FilterPanelFilterButton.Select()
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If

                If e.Alt And e.KeyCode = Keys.L Then
                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If
            End With
        Catch sdex As ScreenDataException
            ' A ScreenDataException passes its parameter text and user message along. Any other
            ' exception aborts with only the exception itself.
            _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' The Finally checks the abort flag on the configuration, so a flag already set before
            ' this call also ends in the critical-error handling.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
        ' The custom hook runs in its own Try, so a failure there is only logged and never aborts
        ' the screen.
        Try
            _cfg.CustomMethods.KeyDown(e)
        Catch ex As Exception
            MainForm.LogCustomMethodException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Initialises the main grid lazily on first use. It reloads the grid's data when the screen is
    ''' not yet initialised, when the grid is dirty, or when the cached grid data is no longer
    ''' valid. Each reload also marks the grid's dependency permission Enabled.
    ''' </summary>
    Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)

        If Not _cfg.Fields.Grid.IsInitialised Then
            _cfg.Fields.Grid.Initialise()
        End If

        If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
            _cfg.DataBinder.Refresh_Grid()
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
        End If

    End Sub

    ''' <summary>
    ''' Returns immediately while a tab-filter refresh is running or while filter events are still
    ''' counted in the tally. This stops a batch of filter changes from reloading the grid once per
    ''' change.
    ''' </summary>
    Public Sub RefreshGrids_Movement_DispatchOrderProcessedTab(sender As Object, e As EventArgs)
        If _cfg.IsScreenTabFilterRefreshInProgress OrElse _cfg.TabFilterEventTally.HasEvents Then
            Exit Sub
        End If

        ' The grid follows the same lazy initialise and reload rule as the main grid, but only
        ' while the tab filters are valid.
        If _cfg.DataBinder.Movement_DispatchOrderProcessedTabFilters_IsValid Then
            If Not _cfg.Fields.Movement_DispatchOrderProcessedGrid.IsInitialised Then
                _cfg.Fields.Movement_DispatchOrderProcessedGrid.Initialise()
            End If

            If Not _cfg.IsInitialised OrElse _cfg.Fields.Movement_DispatchOrderProcessedGrid.IsDirty OrElse Not Movement_DispatchOrderProcessedGrid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Movement_DispatchOrderProcessedGrid()
                _cfg.Fields.Movement_DispatchOrderProcessedGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If
        Else
            ' With invalid tab filters, the grid's rows are cleared and the grid is hidden through
            ' its dependency permission until the filters become valid again.
            _cfg.Fields.Movement_DispatchOrderProcessedGrid.Clear()
            _cfg.Fields.Movement_DispatchOrderProcessedGrid.ControlPermissions.DependencyPermissionType = PermissionType.Hidden
        End If
    End Sub


    ''' <summary>
    ''' Routes grid button clicks by name, so this string must match the button name the grid sends
    ''' exactly. The stock cage screen opens on its asset tab only when the row has a stock layer
    ''' location ID. Unknown button names fall through and nothing happens.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
        With _cfg.Fields
            Select Case buttonName
                Case "GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON"
                    If row(.Grid_Columns.StockLayerStockLocationID) IsNot Nothing Then
                        App.MainForm.OpenScreen(GetType(StockLocation_StockCage.Details.Configuration), New StockLocation_StockCage.Details.SpawnParameters With {
                                .Asset_StockLayerStockLocationID = CType(row(_cfg.Fields.Grid_Columns.StockLayerStockLocationID), Integer?),
                                .IsAssetTab = True,
                                .StockLocationID = CType(row(_cfg.Fields.Grid_Columns.StockCageStockLocationID), Integer?)
                            })
                    End If

            End Select
        End With
    End Sub

    ''' <summary>
    ''' Requires a movement ID on the row. The two layer flags are tested separately, not as
    ''' If/Else. A row with both IsToDispatchLayer and IsToStockLayer True opens both the dispatch
    ''' pallet screen and the stock cage screen, each using the destination location and its parent.
    ''' </summary>
    Public Sub Movement_DispatchOrderProcessedGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
        With _cfg.Fields
            Select Case buttonName
                Case "MOVEMENT_DISPATCHORDERPROCESSEDGRID_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON"
                    If row(.Movement_DispatchOrderProcessedGrid_Columns.MovementID) IsNot Nothing Then
                        If CBool(row(.Movement_DispatchOrderProcessedGrid_Columns.IsToDispatchLayer)) Then
                            App.MainForm.OpenScreen(GetType(StockLocation_DispatchPallet.Details.Configuration), New StockLocation_DispatchPallet.Details.SpawnParameters With {
                                .Asset_DispatchLayerStockLocationID = CType(row(_cfg.Fields.Movement_DispatchOrderProcessedGrid_Columns.ToStockLocationID), Integer?),
                                .IsAssetTab = True,
                                .StockLocationID = CType(row(_cfg.Fields.Movement_DispatchOrderProcessedGrid_Columns.ToParentStockLocationID), Integer?)
                            })
                        End If

                        If CBool(row(.Movement_DispatchOrderProcessedGrid_Columns.IsToStockLayer)) Then
                            App.MainForm.OpenScreen(GetType(StockLocation_StockCage.Details.Configuration), New StockLocation_StockCage.Details.SpawnParameters With {
                                .Asset_StockLayerStockLocationID = CType(row(_cfg.Fields.Movement_DispatchOrderProcessedGrid_Columns.ToStockLocationID), Integer?),
                                .IsAssetTab = True,
                                .StockLocationID = CType(row(_cfg.Fields.Movement_DispatchOrderProcessedGrid_Columns.ToParentStockLocationID), Integer?)
                            })
                        End If

                    End If
            End Select
        End With
    End Sub

    ''' <summary>
    ''' A double-click acts like the edit button when that button is Enabled. It also acts when the
    ''' button is ReadOnly, provided the button is neither a data action nor modal. The row's
    ''' IsNotEmpty value must also be True. Example: ReadOnly, IsDataAction False, IsModal False and
    ''' IsNotEmpty True opens the stock cage screen.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
        With _cfg.Fields
            If (.Grid_Columns.EditStockLocation_StockCageButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse (.Grid_Columns.EditStockLocation_StockCageButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not .Grid_Columns.EditStockLocation_StockCageButton.IsDataAction AndAlso Not .Grid_Columns.EditStockLocation_StockCageButton.ControlPermissions.IsModal)) AndAlso
                CBool(row(.Grid_Columns.IsNotEmpty)) Then
                Grid_ButtonClick(sender, "GRID_EDITSTOCKLOCATION_STOCKCAGEBUTTON", row)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same permission rule as the main grid's double-click, but with no row content check.
    ''' Row-level checks happen in Movement_DispatchOrderProcessedGrid_ButtonClick.
    ''' </summary>
    Friend Sub Movement_DispatchOrderProcessedGrid_RowDoubleClick(sender As Object, row As GridRow)
        With _cfg.Fields
            If (.Movement_DispatchOrderProcessedGrid_Columns.EditStockLocation_DispatchPalletButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse (.Movement_DispatchOrderProcessedGrid_Columns.EditStockLocation_DispatchPalletButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not .Movement_DispatchOrderProcessedGrid_Columns.EditStockLocation_DispatchPalletButton.IsDataAction AndAlso Not .Movement_DispatchOrderProcessedGrid_Columns.EditStockLocation_DispatchPalletButton.ControlPermissions.IsModal)) Then
                Movement_DispatchOrderProcessedGrid_ButtonClick(sender, "MOVEMENT_DISPATCHORDERPROCESSEDGRID_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON", row)
            End If
        End With
    End Sub
#End Region

#Region "Filter Panel"

    ''' <summary>
    ''' Clearing both cache items makes the next refresh reload both grids from the data layer
    ''' instead of reusing cached rows. The clicked flag is set before Refresh so the refresh can
    ''' see it.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            ' Clear the Screen cache item on a filter click.
            Grid_DATA.CacheItem = Nothing
            Movement_DispatchOrderProcessedGrid_DATA.CacheItem = Nothing
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Restores the filters to their defaults: an empty name filter and both movement checkboxes
    ''' ticked. It also drops the filter-clicked flag before refreshing.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields

            ' Clear the Screen cache item on a filter clear.
            Grid_DATA.CacheItem = Nothing
            Movement_DispatchOrderProcessedGrid_DATA.CacheItem = Nothing
            ' A fresh SpawnParameters replaces the one the screen was opened with, so values
            ' passed in when the screen was spawned no longer apply after a clear.
            _cfg.SpawnParameters = New SpawnParameters

            .StockCageStockLocationNameFilterTextBox.Value = Nothing
            .Movement_DispatchOrderProcessed_IsCurrentUserFilterCheckBox.IsChecked = True
            .Movement_DispatchOrderProcessed_IsRecentFilterCheckBox.IsChecked = True

            _cfg.IsFilterButtonClicked = False

            _cfg.Refresh()
        End With
    End Sub


    ''' <summary>
    ''' After collapsing, focus moves to the first control in the content panel. Controls.Item(0)
    ''' requires that panel to be a TableLayoutPanel holding at least one control.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
        ' Call the main form to collapse the expanded filter panel
        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

        ' Set the focus to the first control in the CONTENT_PANEL
        _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(View.CONTENT_PANEL), TableLayoutPanel).Controls.Item(0), True)
    End Sub


    ''' <summary>
    ''' The expand call receives the same content-showing flag as collapse. Focus then goes to the
    ''' first filter control.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
        ' Call the main form to expand the filter panel
        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

        ' Set the focus to the first filter control
        _cfg.SelectFirstFilter()
    End Sub

#End Region

#Region "Grid Filters"

    ''' <summary>
    ''' The Filter button's modal permission follows filter validity: Enabled when the filters pass
    ''' validation, Hidden otherwise. Both grid caches are cleared on every keystroke.
    ''' </summary>
    Public Sub StockCageStockLocationNameFilterTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                'Disable the Filter Button if Filters are invalid.  Else, Enable it.
                If _cfg.DataBinder.Filters_IsValid() Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Hidden
                End If

                ' Clear the Screen cache item on a filter change.
                Grid_DATA.CacheItem = Nothing
                Movement_DispatchOrderProcessedGrid_DATA.CacheItem = Nothing

                ' Only clear the grids if it is in an already initialised state
                '  The filtertextchange event gets called before initialisation of the screen
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False
                    _cfg.SetContentPanelVisibility(False)
                End If
            End With

            ' Recalculates tab and button visibility from the new filter state.
            RefreshState()
        Catch sdex As ScreenDataException
            _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Only the movement grid's cache is cleared, so the main grid keeps its data. The tally is
    ''' incremented and decremented around the change. If no other filter events are pending, the
    ''' tally is balanced again by the time RefreshGrids_Movement_DispatchOrderProcessedTab runs, so
    ''' the grid reloads at once.
    ''' </summary>
    Public Sub Movement_DispatchOrderProcessed_IsCurrentUserFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.TabFilterEventTally.Increment()

                Movement_DispatchOrderProcessedGrid_DATA.CacheItem = Nothing
                _cfg.TabFilterEventTally.Decrement()

                _cfg.BusinessLogic.RefreshGrids_Movement_DispatchOrderProcessedTab(sender, e)

            End With
        Catch sdex As ScreenDataException
            _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the current-user checkbox handler: the movement cache is cleared and the movement
    ''' grid is reloaded straight away when no other filter events are pending.
    ''' </summary>
    Public Sub Movement_DispatchOrderProcessed_IsRecentFilterCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.TabFilterEventTally.Increment()

                Movement_DispatchOrderProcessedGrid_DATA.CacheItem = Nothing
                _cfg.TabFilterEventTally.Decrement()

                _cfg.BusinessLogic.RefreshGrids_Movement_DispatchOrderProcessedTab(sender, e)

            End With
        Catch sdex As ScreenDataException
            _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region

#Region "State Helper"
    ''' <summary>
    ''' Builds the snapshot that RefreshState works from. The constructor arguments are positional,
    ''' so their order must match State's constructor. The inputs are: whether both grid caches are
    ''' empty, whether the stock cage ID is missing, and exact matches of IsEmpty to True and of
    ''' IsActive, IsValid and IsWholeStockCage to False.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(Grid_DATA.CacheItem Is Nothing AndAlso
                             Movement_DispatchOrderProcessedGrid_DATA.CacheItem Is Nothing,
                             Not .StockCageStockLocationID.HasValue,
                             GeneralHelpers.ExactMatch(.IsEmpty, True),
                             GeneralHelpers.ExactMatch(.IsActive, False),
                             GeneralHelpers.ExactMatch(.IsValid, False),
                             GeneralHelpers.ExactMatch(.IsWholeStockCage, False)
                             )
        End With
    End Function

    ''' <summary>
    ''' Returns immediately during a tab-filter refresh. Every control's state permission is reset
    ''' first. Each condition below can only set Hidden and never re-enables a control, so for each
    ''' control the conditions combine as an OR. Example: with no stock cage ID, both tabs and all
    ''' three buttons end up hidden.
    ''' </summary>
    Public Sub RefreshState()
        Try
            If _cfg.IsScreenTabFilterRefreshInProgress Then
                Exit Sub
            End If

            With _cfg.Fields

                _currentState = GetState()

                .MainTab.ControlPermissions.ResetState()
                .Movement_DispatchOrderProcessedTab.ControlPermissions.ResetState()
                If .Tabs.SelectedTab = .MainTab.Name Then
                    .MainTab.ControlPermissions.ResetState()
                End If

                If .Tabs.SelectedTab = .Movement_DispatchOrderProcessedTab.Name Then
                    .Movement_DispatchOrderProcessedTab.ControlPermissions.ResetState()
                End If

                .AddSalesOrderLine_DispatchOrderProcessingButton.ControlPermissions.ResetState()
                .AddStockLocation_DispatchOrderProcessingButton.ControlPermissions.ResetState()
                .EmptyStockCageButton.ControlPermissions.ResetState()

                ' Hiding the selected tab also moves the selection to the default tab, so the user
                ' is never left on a hidden tab. The same pattern repeats for each tab and
                ' condition below.
                If _currentState.HasNoStockCageStockLocationID Then
                    .MainTab.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If .Tabs.SelectedTab = .MainTab.Name Then
                        .Tabs.SelectDefaultTab()
                    End If
                End If

                If _currentState.HasNoStockCageStockLocationID Then
                    .Movement_DispatchOrderProcessedTab.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If .Tabs.SelectedTab = .Movement_DispatchOrderProcessedTab.Name Then
                        .Tabs.SelectDefaultTab()
                    End If
                End If

                If _currentState.IsNotValid Then
                    .MainTab.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If .Tabs.SelectedTab = .MainTab.Name Then
                        .Tabs.SelectDefaultTab()
                    End If
                End If

                If _currentState.IsNotValid Then
                    .Movement_DispatchOrderProcessedTab.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If .Tabs.SelectedTab = .Movement_DispatchOrderProcessedTab.Name Then
                        .Tabs.SelectDefaultTab()
                    End If
                End If

                ' The Add Sales Order Line button is hidden when any of four conditions holds: the
                ' grid-cache state check, no stock cage ID, not active, or not valid.
                If _currentState.HasInvalidGrid() Then
                    .AddSalesOrderLine_DispatchOrderProcessingButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If

                If _currentState.HasNoStockCageStockLocationID Then
                    .AddSalesOrderLine_DispatchOrderProcessingButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If

                If _currentState.IsNotActive() Then
                    .AddSalesOrderLine_DispatchOrderProcessingButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If

                If _currentState.IsNotValid Then
                    .AddSalesOrderLine_DispatchOrderProcessingButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If

                ' The Add Stock Location button has two extra conditions. It is also hidden when
                ' the cage is empty or is not a whole stock cage.
                If _currentState.HasInvalidGrid() Then
                    .AddStockLocation_DispatchOrderProcessingButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If

                If _currentState.HasNoStockCageStockLocationID Then
                    .AddStockLocation_DispatchOrderProcessingButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If

                If _currentState.IsEmpty Then
                    .AddStockLocation_DispatchOrderProcessingButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If

                If _currentState.IsNotActive Then
                    .AddStockLocation_DispatchOrderProcessingButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If

                If _currentState.IsNotValid Then
                    .AddStockLocation_DispatchOrderProcessingButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If

                If _currentState.IsNotWholeStockCage Then
                    .AddStockLocation_DispatchOrderProcessingButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If

                ' The Empty Stock Cage button uses the same four conditions as Add Sales Order
                ' Line.
                If _currentState.HasInvalidGrid() Then
                    .EmptyStockCageButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If

                If _currentState.HasNoStockCageStockLocationID Then
                    .EmptyStockCageButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If

                If _currentState.IsNotActive() Then
                    .EmptyStockCageButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If

                If _currentState.IsNotValid Then
                    .EmptyStockCageButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                End If


                ' Permissions are applied only after every condition has been evaluated, so each
                ' control's final visibility is set once from the combined result.
                .AddSalesOrderLine_DispatchOrderProcessingButton.ControlPermissions.ApplyPermissionType()
                .AddStockLocation_DispatchOrderProcessingButton.ControlPermissions.ApplyPermissionType()
                .EmptyStockCageButton.ControlPermissions.ApplyPermissionType()

                .MainTab.ControlPermissions.ApplyPermissionType()
                .Movement_DispatchOrderProcessedTab.ControlPermissions.ApplyPermissionType()
                If .Tabs.SelectedTab = .MainTab.Name Then
                    .MainTab.ControlPermissions.ApplyPermissionType()
                End If

                If .Tabs.SelectedTab = .Movement_DispatchOrderProcessedTab.Name Then
                    .Movement_DispatchOrderProcessedTab.ControlPermissions.ApplyPermissionType()
                End If

            End With

        Catch sdex As ScreenDataException
            _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
#End Region

#Region " Methods "
    ''' <summary>
    ''' Marks the current stock cage as empty for the current dispatch order. It returns True on
    ''' success and False when the user declines or the data layer fails.
    ''' </summary>
    Friend Function StockLocation_EmptyStockCage() As Boolean
        With _cfg.Fields
            Const ConfirmationMessage As String = "{0}"
            ' The confirmation text exists only when TotalAssetCount is above zero. Example: a
            ' count of 3 produces a prompt saying 3 missing Asset(s) will be uncaged. With a count
            ' of 0 the text is empty, no prompt is shown, and the cage is emptied straight away.
            Dim HasMissingAssetsText As String = If(.TotalAssetCount > 0, String.Format("Are you sure you want to mark this Stock Cage as empty? {0}* {1} missing Asset(s) will be uncaged", vbNewLine, .TotalAssetCount), "")
            Dim conf As String = String.Format(ConfirmationMessage, HasMissingAssetsText)
            ' Only a No answer cancels. That early return also skips the data-layer call and the
            ' refresh.
            If Not String.IsNullOrEmpty(conf) AndAlso MessageBoxHelper.ShowYesNo(conf) = DialogResult.No Then
                Return False
            End If
            Dim onSuccess As Boolean = True
            ' Runs the data-layer operation with the stock cage ID and dispatch order ID.
            Dim result As ProcResult = GALROREN.Common.Helpers.APSV.DataLayer.StockLocation_EmptyStockCage.Execute(.StockCageStockLocationID, .DispatchOrderID)
            If Not result.Success Then
                onSuccess = False
                ' Validation failures are shown to the user but not logged. Every failure shows
                ' the result's user error message.
                If result.IsNotValidation Then
                    MainForm.LogScreenProcResultError(result)
                End If
                MessageBoxHelper.ShowOK(result.UserErrorMessage())
            End If
            ' The refresh runs on both success and failure, so the screen reflects whatever the
            ' data layer left behind.
            _cfg.Refresh()
            Return onSuccess
        End With
    End Function
#End Region

End Class
End Namespace
