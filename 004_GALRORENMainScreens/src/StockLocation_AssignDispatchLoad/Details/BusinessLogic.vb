' Drives a screen that assigns dispatch pallets to a dispatch load. It handles filter changes,
' grid edits, keyboard shortcuts, save, cancel and a bulk "assign all" action. Each filter change
' re-checks whether the filters are valid, drops the cached grid data, hides stale results and
' rebuilds the screen state; the grid is only reloaded through _cfg.Refresh once the Filter button
' is pressed. Grid edits recompute row validity and call Main_RefreshControlPermissions, which
' locks the rest of the application while unsaved changes exist and unlocks it when they are gone.
' Shared state includes Grid_DATA.CacheItem, _cfg.IsFilterButtonClicked and a per-instance static
' dirty flag inside the permission method.
Imports RalnoRo
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Base.Forms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures

Namespace StockLocation_AssignDispatchLoad.Details

    ''' <summary>
    ''' Every handler reaches the screen's controls, data binder and refresh logic through _cfg. The
    ''' only state this class keeps itself is the last computed State and the dirty flag held inside
    ''' Main_RefreshControlPermissions.
    ''' </summary>
    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Replaced on each RefreshState call; its Add and HasNoGridData values decide which
        ''' buttons are disabled by state.
        ''' </summary>
        Private _currentState As State

        ''' <summary>
        ''' Reflects the state from the most recent RefreshState, not a live reading of the fields.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        ''' <summary>
        ''' Only stores the configuration; no controls are touched here.
        ''' </summary>
        Sub New(config As Configuration)
            _cfg = config
        End Sub

#Region " Control Triggers "

        ''' <summary>
        ''' Opens the dispatch load details screen for this screen's DispatchLoadID. RefreshState
        ''' disables the button when there is no DispatchLoadID, and Main_RefreshControlPermissions
        ''' disables it while the screen is dirty.
        ''' </summary>
        Sub EDITDISPATCHLOADBUTTON_Click(sender As Object, e As EventArgs)

            With _cfg.Fields
                App.MainForm.OpenScreen(GetType(Screens.DispatchLoad.Details.Configuration),
                                        New Screens.DispatchLoad.Details.SpawnParameters With {.DispatchLoadID = _cfg.Fields.DispatchLoadID}, False)
            End With

        End Sub

        ''' <summary>
        ''' Goes through _cfg.BusinessLogic rather than calling AssignAll directly. The Boolean
        ''' result is dropped because AssignAll shows its own error messages and refreshes the
        ''' screen itself.
        ''' </summary>
        Sub Main_AssignAllButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                _cfg.BusinessLogic.AssignAll()

            End With

        End Sub

#End Region

#Region " Key Logic "

        ''' <summary>
        ''' Maps shortcut keys to the Save, Cancel and filter controls. F12 and F11 only move focus
        ''' to the Save and Cancel buttons, while Alt+S and Alt+C also run the click handlers.
        ''' Passing Nothing as sender and e works because none of the invoked handlers read them.
        ''' </summary>
        Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

            Try
                With _cfg
                    ' In VB, comparison binds tighter than And, so each Alt test reads as e.Alt
                    ' And (KeyCode = key). The ElseIf chain means only the first matching shortcut
                    ' runs.
                    If e.KeyCode = Keys.F12 Then

                        ' Focus only moves when the Main tab is showing, so the shortcut does
                        ' nothing on other tabs.
                        If .Fields.Tabs.SelectedTab = .Fields.MainTab.Name Then
                            _cfg.Fields.MainSaveButton.Select()
                        End If

                    ElseIf e.Alt And e.KeyCode = Keys.S Then

                        ' Checks the same permission that greys out the button, so the shortcut
                        ' cannot save while Save is Disabled or ReadOnly.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Available Then
                            If .Fields.Tabs.SelectedTab = .Fields.MainTab.Name Then
                                .Fields.MainSaveButton.Select()
                                ' Selecting the button first moves focus off the grid before the
                                ' save handler runs, the same as a real click would.
                                .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                            End If
                        End If

                    ElseIf e.KeyCode = Keys.F11 Then

                        If .Fields.Tabs.SelectedTab = .Fields.MainTab.Name Then
                            _cfg.Fields.MainCancelButton.Select()
                        End If

                    ElseIf e.Alt And e.KeyCode = Keys.C Then

                        ' Works like the Alt+S path: the Cancel button's permission and the Main
                        ' tab are both required before CancelButton_Click runs.
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Available Then
                            If .Fields.Tabs.SelectedTab = .Fields.MainTab.Name Then
                                .Fields.MainCancelButton.Select()
                                .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                            End If
                        End If

                    ElseIf e.KeyCode = Keys.F4 Then

                        ' A width of 0 for the expanded filter panel column means the panel is
                        ' collapsed. In that case the Expand button is highlighted; otherwise
                        ' Collapse is. Either way the button is only highlighted, not clicked.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If

                    ElseIf e.Alt And e.KeyCode = Keys.F Then

                        ' The Filter button's ModalPermissionType follows Filters_IsValid, so
                        ' Alt+F is ignored while the filters are invalid or the screen is dirty.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Available Then
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If

                    ElseIf e.Alt And e.KeyCode = Keys.L Then

                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Available Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If

                    End If
                End With

            Catch ex As ScreenDataException
                ' A ScreenDataException carries its parameter text and user-facing message into
                ' the abort; any other exception uses the plain overload.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Runs in Finally so the critical-error handling happens after either catch has
                ' flagged the screen for abort and close.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

#End Region

#Region " Refresh Logic "

        ''' <summary>
        ''' Initialises the grid on first use, then reloads it only when the screen is not yet
        ''' initialised, the grid is dirty, or the cached grid data is not valid. Otherwise the grid
        ''' keeps the rows it already has.
        ''' </summary>
        Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)

            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If

            If Not _cfg.IsInitialised OrElse
                _cfg.Fields.Grid.IsDirty OrElse
                Not Grid_DATA.IsValid Then

                _cfg.DataBinder.Refresh_Grid()
                ' After a reload the grid's dependency permission is opened up; the modal and
                ' state layers still decide the final permission.
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Available

            End If

        End Sub

#End Region

#Region " Grid "

        ''' <summary>
        ''' Stores the row's validity in the hidden ISVALID column, which Grid_IsValid later scans.
        ''' Permissions are then refreshed as a cell action. A Nothing row skips the validity write,
        ''' but the permission refresh still happens.
        ''' </summary>
        Sub Grid_GridChanged(sender As Object, row As WinForms.Controls.Grids.GridRow)

            If row IsNot Nothing Then
                row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
            End If

            Main_RefreshControlPermissions(UserInteractionType.GridCellClickButtonAction, _cfg.Fields.Grid.Name)

        End Sub

        ''' <summary>
        ''' Called on every cell edit. The row is validated and permissions are refreshed before
        ''' IsSelected is adjusted, so the refresh at the end is what sees the final selection.
        ''' </summary>
        Sub Grid_CellValueChanged(sender As Object, column As WinForms.Controls.Grids.GridColumn, row As WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                Grid_GridChanged(sender, row)

                ' Unticking IsSelected sets HASCHANGED to False (the grid has just set it True), so
                ' the unticked row stays out of the save.
                If column Is Fields.Grid_Columns.IsSelected Then
                    ' Unticking IsSelected clears HASCHANGED, so the row drops out of the changes
                    ' to save.
                    If row.Value(Fields.Grid_Columns.IsSelected) = False Then
                        'this column has just been de-selected. set hasChanged to false
                        'prevent flagging of grid.ishasChanged = false
                        row.Value(Fields.Grid_Columns.COLUMN_HASCHANGED) = False
                    End If
                Else
                    ' Editing any other column ticks IsSelected automatically, so an edited row is
                    ' always part of the selection.
                    row.Value(Fields.Grid_Columns.IsSelected) = True
                End If

                ' If no row is left with IsSelected = True, the grid is no longer dirty and
                ' permissions are refreshed a second time. For example, ticking one row and then
                ' unticking it locks the screen on the first edit; this branch unlocks it, as long
                ' as the data binder is not dirty either.
                If GeneralHelpers.IsEmpty(GeneralHelpers.Filter(.Grid.Data, Fields.Grid_Columns.IsSelected.ColumnName, True)) Then
                    .Grid.IsDirty = False
                    _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.GridCellClickButtonAction, .Grid.Name)
                End If

            End With

        End Sub

        ''' <summary>
        ''' Handles grid buttons by matching the button name. Only the edit dispatch pallet button
        ''' is handled; any other name does nothing.
        ''' </summary>
        Sub Grid_ButtonClick(sender As Object, buttonName As String, row As WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                Select Case buttonName

                    Case Fields.Grid_Columns.EditStockLocation_DispatchPalletButton.Name
                        ' Does nothing for rows with no DispatchPalletStockLocationID. Otherwise
                        ' it opens that stock location's dispatch pallet screen, passing the row's
                        ' ID as the spawn parameter.
                        If row.Value(Fields.Grid_Columns.DispatchPalletStockLocationID) IsNot Nothing Then _
                            App.MainForm.OpenScreen(GetType(Screens.StockLocation_DispatchPallet.Details.Configuration),
                                                    New Screens.StockLocation_DispatchPallet.Details.SpawnParameters With
                                                    {
                                                        .StockLocationID = row.Value(Fields.Grid_Columns.DispatchPalletStockLocationID)
                                                    },
                                                    False)

                End Select
            End With

        End Sub

        ''' <summary>
        ''' Only clicks on the error button column of a row whose error flag is set show a message.
        ''' Clicks on any other cell are ignored.
        ''' </summary>
        Friend Sub Grid_RowClick(sender As Object, column As WinForms.Controls.Grids.GridColumn, row As WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) _
                AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then
                    ' Shows the row's saved error text; when that text is empty, a fixed fallback
                    ' message is shown instead.
                    If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT))
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved")
                    End If
                End If

            End With

        End Sub

        ''' <summary>
        ''' Double-click opens the pallet screen when the edit button is Available. It also opens it
        ''' when the button is ReadOnly but is neither a data action nor modal, so opening the
        ''' screen just to view it is still allowed.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(sender As Object, row As WinForms.Controls.Grids.GridRow)

            With _cfg.Fields

                If Fields.Grid_Columns.EditStockLocation_DispatchPalletButton.ControlPermissions.CurrentPermissionType = PermissionType.Available OrElse
                (Fields.Grid_Columns.EditStockLocation_DispatchPalletButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso
                 Not Fields.Grid_Columns.EditStockLocation_DispatchPalletButton.IsDataAction AndAlso
                 Not Fields.Grid_Columns.EditStockLocation_DispatchPalletButton.ControlPermissions.IsModal) Then

                    ' This literal must equal EditStockLocation_DispatchPalletButton.Name,
                    ' otherwise the Select Case in Grid_ButtonClick matches nothing.
                    Grid_ButtonClick(sender, "GRID_EDITSTOCKLOCATION_DISPATCHPALLETBUTTON", row)

                End If
            End With

        End Sub

        ''' <summary>
        ''' Drops the cached grid data so the refresh has to fetch rows again. The flag marks that
        ''' results were explicitly requested for the current filters.
        ''' </summary>
        Sub FilterButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing

                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()

            End With

        End Sub

#End Region

#Region " Filters "

        ''' <summary>
        ''' Resets SpawnParameters to a fresh instance so filter values passed in when the screen
        ''' opened do not come back on refresh. The flag is cleared because the user is no longer
        ''' looking at requested results.
        ''' </summary>
        Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                _cfg.SpawnParameters = New SpawnParameters

                .DispatchOrderIDFilterComboBox.SelectedValue = Nothing
                .LocationIDFilterComboBox.SelectedValue = Nothing
                .StockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing
                .DispatchPalletStockLocationNameFilterTextBox.Value = Nothing

                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With

        End Sub

        ''' <summary>
        ''' After collapsing, focus goes to the first control in the content panel. This assumes
        ''' that panel is a TableLayoutPanel with at least one child; the CType cast or Controls(0)
        ''' would throw otherwise.
        ''' </summary>
        Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            'SELECT NEXT CONTROL
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)

        End Sub

        ''' <summary>
        ''' After expanding, focus goes to the first filter so the user can type straight away.
        ''' </summary>
        Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

#Region " Auto Populate: OnSelectedValueChanged "

#Region " Non-Auto-Populating Filters "

        ''' <summary>
        ''' Uses the same steps as every filter change handler: re-check filter validity for the
        ''' Filter button, drop cached grid data, and, once the screen is initialised, hide the
        ''' content panel until Filter is pressed again. RefreshState then sees no cache, so
        ''' HasNoGridData becomes true and Assign All is disabled until the user filters again.
        ''' </summary>
        Sub DispatchOrderIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields

                    'SET BUTTON PERMISSIONS
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'CLEAR CACHE ITEM FOR GRID
                    Grid_DATA.CacheItem = Nothing

                    ' During initialisation, filter values are set by the screen itself, so the
                    ' content panel is not hidden and the flag is not cleared.
                    If _cfg.IsInitialised Then
                        'USER IS ACTIVELY FILTERING
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)

                    End If

                    ' Rebuilds the state-level permissions from the now empty grid cache.
                    RefreshState()
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Like the other filter handlers, but it also rebuilds the dependent stock location combo
        ''' box from the chosen location.
        ''' </summary>
        Sub LocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields

                    'SET BUTTON PERMISSIONS
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'CLEAR DEPENDENT FILTERS
                    .StockLocationStockLocationIDFilterComboBox.SelectedValue = Nothing

                    'CACHE PARENT PRIMARY KEY TO 
                    If .LocationIDFilterComboBox.SelectedValue IsNot Nothing Then

                        'STOCKLOCATIONSTOCKLOCATIONID
                        FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM = APSV.DataLayer.StockLocation_StockLocationList.Get(False,
                                                                                                .LocationIDFilterComboBox.SelectedValue)
                        ' A failed fetch of the stock location list is raised as a
                        ' ScreenDataException, which the catch below turns into an abort and close
                        ' of the screen.
                        If Not FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM.Success Then
                            Throw New ScreenDataException(FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM)
                        End If
                        ' Events are suppressed while the dependent combo box is filled, so
                        ' loading its items does not run
                        ' StockLocationStockLocationIDFilterComboBox_SelectedValueChanged.
                        ' Suppression is switched back off straight after.
                        WFSV.IsSuppressEvents = True
                        .StockLocationStockLocationIDFilterComboBox.Initialize(FILTER_PANEL_DATA.StockLocationStockLocationID_CACHEITEM.Data,
                                                                           DAL.Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONID,
                                                                           DAL.Silos.StockLocation_StockLocationList.Fields.STOCKLOCATIONNAME)
                        WFSV.IsSuppressEvents = False
                        'SET PERMISSION STATES FOR DEPENDENT CONTROLS
                        .StockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Available

                    Else

                        ' With no location chosen, the dependent list is emptied and made
                        ' ReadOnly, so no stock location can be picked without a location.
                        .StockLocationStockLocationIDFilterComboBox.Clear()
                        .StockLocationStockLocationIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly

                    End If

                    'STORE CACHED P.K THAT IS AUTO POPULATED TO HELPER, IT WILL HANDLE IT FROM HERE
                    Helpers.FilterAutoPopulateHelper.LocationID = .LocationIDFilterComboBox.SelectedValue

                    'CLEAR CACHE ITEM FOR GRID
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'USER IS ACTIVELY FILTERING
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
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' No other filter depends on this combo box, so only the shared filter-change steps run.
        ''' </summary>
        Sub StockLocationStockLocationIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields

                    'SET BUTTON PERMISSIONS
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'CLEAR CACHE ITEM FOR GRID
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'USER IS ACTIVELY FILTERING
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
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Runs on every text change, so each keystroke clears the grid cache and hides results
        ''' until Filter is pressed again.
        ''' </summary>
        Sub DispatchPalletStockLocationNameFilterTextBox_TextChanged(sender As Object, e As EventArgs)

            Try
                With _cfg.Fields

                    'SET BUTTON PERMISSIONS
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'CLEAR CACHE ITEM FOR GRID
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        'USER IS ACTIVELY FILTERING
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
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

#End Region

#End Region

#End Region

#Region " Permissioning "

#Region " Control Level Permissioning "

        ''' <summary>
        ''' Combines the data binder's and the grid's dirty flags. The large block that locks or
        ''' unlocks the application runs only when that combined value differs from the one stored
        ''' on the previous call. Save and Cancel are recomputed on every call. For example, the
        ''' first edit turns isDirty True while currentIsDirty is False, so everything locks; later
        ''' edits find the values equal and skip the block.
        ''' </summary>
        Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType,
                                          Optional gridName As String = Nothing)

            ' A Static local in an instance method lives once per BusinessLogic instance and
            ' starts False, so a first call with a clean screen skips the lock block.
            Static currentIsDirty As Boolean

            With _cfg.Fields

                'STORE CURRENT DIRTY STATE
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                'THIS OVERRIDE IS REQUIRED BECAUSE THE OVERALL DATA OBJECT ISN'T CURRENTLY DIRTY IS VERY RARE CASES
                'OVERRIDE IS ONLY APPLIED ONCE, NOT AFTER CONTROL PERMISSIONS ARE RESET
                If _cfg.Fields.Grid.IsDirty Then
                    isDirty = True
                End If

                Dim isValid As Boolean = True
                If Not Grid_IsValid() Then
                    isValid = False
                End If

                'IF SYSTEM DIRTY STATE HAS CHANGED ONLY THEN APPLY RELEVANT PERMISSIONS
                If isDirty <> currentIsDirty Then

                    'WHEN A USER IS REQUIRED TO APPLY CHANGES THEN ALL OTHER CONTROLS BECOME UNAVAILABLE
                    currentIsDirty = isDirty
                    ' Makes the whole main form modal while there are unsaved changes.
                    App.MainForm.IsModal = isDirty

                    Dim dirtyPermissionType As PermissionType
                    Dim cancelButtonDirtyPermissionType As PermissionType

                    ' While dirty, inputs and menus become ReadOnly, but action buttons become
                    ' Disabled, so no filter, clear, edit load or assign-all action can run with
                    ' pending edits.
                    If isDirty Then
                        dirtyPermissionType = PermissionType.ReadOnly
                        cancelButtonDirtyPermissionType = PermissionType.Disabled
                    Else
                        dirtyPermissionType = PermissionType.Available
                        cancelButtonDirtyPermissionType = PermissionType.Available
                    End If
                    'SET ALL NON ACTIVE WINDOWS
                    App.MainForm.SetNonActiveWindows(dirtyPermissionType)
                    'SET BUTTON ON HEADER PANEL
                    App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = dirtyPermissionType
                    'SET BUTTON ON HEADER PANEL
                    App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = dirtyPermissionType

                    'FILTER CONTROLS
                    .DispatchOrderIDFilterComboBox.ControlPermissions.ModalPermissionType = dirtyPermissionType
                    .LocationIDFilterComboBox.ControlPermissions.ModalPermissionType = dirtyPermissionType
                    .StockLocationStockLocationIDFilterComboBox.ControlPermissions.ModalPermissionType = dirtyPermissionType
                    .DispatchPalletStockLocationNameFilterTextBox.ControlPermissions.ModalPermissionType = dirtyPermissionType

                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = cancelButtonDirtyPermissionType
                    .FilterPanelClearButton.ControlPermissions.ModalPermissionType = cancelButtonDirtyPermissionType
                    .EditDispatchLoadButton.ControlPermissions.ModalPermissionType = cancelButtonDirtyPermissionType
                    'NON FILTERABLE CONTROLS
                    Select Case userInteractionType
                        Case UserInteractionType.GridCellClickButtonAction

                        Case UserInteractionType.GridButtonClickNonAction
                            'MAKE GRID READ ONLY WHILE NOT IN EDIT MODE ON A ROW LEVEL
                            'GRAY OUT EVERYTHING ELSE AS WELL.
                            .Grid.ControlPermissions.ModalPermissionType = dirtyPermissionType

                        Case UserInteractionType.GridButtonUnmodal
                            .Grid.ControlPermissions.ModalPermissionType = dirtyPermissionType

                        Case Else
                            'MODAL CONTROLS DON'T FEATURE IN THE DISABLED CONTROL LIST.
                    End Select
                    .Main_AssignAllButton.ControlPermissions.ModalPermissionType = cancelButtonDirtyPermissionType
                    Fields.Grid_Columns.EditStockLocation_DispatchPalletButton.ControlPermissions.ModalPermissionType = dirtyPermissionType

                End If

                'CONTROL STATE THREE: IS VALID STATE:
                'IF CURRENT STATE IS DIRTY AND VALID OPERATIONS CAN BE ACTIONED
                If isDirty AndAlso isValid Then

                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Available

                Else
                    'INVALID STATE OR DATA PURITY
                    '------------------------------
                    'GRID NOT DIRTY
                    'NON NEW MODE
                    'VALID STATE ISSUES
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled

                End If

                'CONTROL STATE FOUR: CANCEL BUTTON
                'AVAILABLE WHEN CHANGES CAN BE CANCELLED OR THERE IS NO DISPATCH LOAD
                If isDirty OrElse .DispatchLoadID Is Nothing Then
                    .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Available
                Else
                    .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                'CONTROL STATE SIX: CHILDREN DEPENDENCY STATE, REFRESH ANY DEPENDANT CONTROLS
                .Grid.ApplyPermissionType()

            End With

        End Sub


        ''' <summary>
        ''' Treats a Disabled grid, or a grid with no data, as valid so it never blocks saving.
        ''' Otherwise any row whose ISVALID is explicitly False makes the grid invalid; a row with
        ''' ISVALID of Nothing is not counted, because Nothing = False yields Nothing, which Where
        ''' treats as false.
        ''' </summary>
        Function Grid_IsValid() As Boolean

            With _cfg.Fields

                'CONTROLS NOT INITIALISED IF ANY CHILD CONTROL IS UNINITIALISED
                'BY DEFAULT ALLOW SAVE UNLESS CHILDREN ARE IN AN INVALID STATE
                If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled _
                OrElse .Grid.Data Is Nothing Then
                    Return True
                End If

                Dim invalidRows As Boolean = (From row In .Grid.Data
                                              Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName) = False).Any()

                'DO NOT CALL GRID INVALID ON ROWS AS THIS WILL CHECK IF DATA IS SAVEABLE
                'WE ARE CHECKING GRID IS "VALID" FOR A HISTORY SAVE MESSAGE TO BE ISSUED.

                Dim hasNewRow As Boolean
                ' This current-row check runs only when no row is flagged and the grid is dirty.
                ' Because Grid_RowIsValid only rejects Nothing, a dirty grid with no current row
                ' counts as invalid.
                If Not invalidRows AndAlso .Grid.IsDirty Then
                    hasNewRow = (Not Grid_RowIsValid(.Grid.CurrentRow(True)))
                End If

                Return Not (invalidRows OrElse hasNewRow)
            End With

        End Function

        ''' <summary>
        ''' The only rule applied is that a row must exist; any row that is not Nothing is valid.
        ''' </summary>
        Function Grid_RowIsValid(row As Global.RalnoRo.WinForms.Controls.Grids.GridRow) As Boolean

            With _cfg.Fields

                If row Is Nothing Then
                    Return False
                End If

                Return True
            End With

        End Function

#End Region

#Region " Screen State Management "

        ''' <summary>
        ''' Builds the State from whether a DispatchLoadID exists and whether the grid cache is
        ''' missing or empty. An empty cached result counts the same as no cache.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields

                Return New State(.DispatchLoadID Is Nothing,
                                 .DispatchLoadID IsNot Nothing,
                                 Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))

            End With

        End Function

        ''' <summary>
        ''' Resets each control's permissions first so a Disabled from an earlier state cannot carry
        ''' over, then applies the new state's rules. Grids are deliberately left out.
        ''' </summary>
        Public Sub RefreshState()

            Try
                With _cfg.Fields

                    'GET DATA STATE
                    _currentState = GetState()

                    'RESET CONTROL PERMISSIONS
                    .MainTab.ControlPermissions.ResetState()
                    .EditDispatchLoadButton.ControlPermissions.ResetState()
                    .Main_AssignAllButton.ControlPermissions.ResetState()

                    'ADD BUTTON
                    If _currentState.Add Then
                        ' Without a dispatch load there is nothing for the edit button to open, so
                        ' it is disabled.
                        .EditDispatchLoadButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    ' For example, after any filter change the cache is Nothing, so Assign All
                    ' stays disabled until Filter reloads rows.
                    If _currentState.HasNoGridData Then
                        .Main_AssignAllButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
                    End If

                    'CONTROL PERMISSIONS
                    ' ... GRIDS SHOULD NOT BE REFRESHED AT THIS TIME
                    .EditDispatchLoadButton.ControlPermissions.ApplyPermissionType()
                    .Main_AssignAllButton.ControlPermissions.ApplyPermissionType()
                    .MainTab.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)

            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If

            End Try

        End Sub

#End Region

#End Region

#Region " Save & Cancel "

        ''' <summary>
        ''' Proceeds only when the Save button is Available, which also guards the Alt+S path. The
        ''' grid is saved through the data binder. Totals are recalculated after a partial success.
        ''' A full success refreshes the whole screen; otherwise only the grid is reloaded and the
        ''' error summary is shown.
        ''' </summary>
        Sub MainSaveButton_Click(sender As Object, e As EventArgs)

            Dim validationOK As Boolean = True
            Dim succeeded As Boolean = True
            Dim partialSuccess As Boolean = False

            With _cfg.Fields

                'IF SAVE BUTTON HAS "AVAILABLE" CONTROL PERMISSIONOR "FALSE" ONLY THEN USER HAS SOME PERMISSION TO SAVE
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Available Then

                    If validationOK Then

                        'PER GRID, SAVE ANY SUB FORMS TOO
                        If succeeded Then
                            succeeded = _cfg.DataBinder.Grid_Save()
                        End If

                        'SET FLAG FOR PARTIAL UPDATES
                        If .Grid.IsPartialSuccess Then
                            partialSuccess = True
                        End If

                        'SET ERROR MESSAGE
                        If .Grid.HasError Then
                            ' With ErrorCount 2, for example, the message starts "2 record(s)
                            ' could not be saved."
                            .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) " &
                                                                   "to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
                        Else
                            .Grid.SaveErrorMessage = Nothing
                        End If

                    End If

                    'AUTO CALC FIELDS
                    If partialSuccess Then
                        ' Runs only when the grid reports a partial success, so totals are
                        ' recalculated for the rows that were saved.
                        _cfg.BusinessLogic.PostSave()
                    End If

                    If validationOK And succeeded Then
                        'REFRESH ALL GRIDS AS SUCCESS SAVE
                        _cfg.Refresh()
                        'REFRESH SOME GRIDS ON A PARTIAL SUCCESS
                    ElseIf validationOK Then
                        ' Reloads just the grid rather than the whole screen, then shows the
                        ' summary if the grid still reports errors.
                        _cfg.DataBinder.Refresh_Grid()
                        If .Grid.HasError Then
                            MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage)
                        End If
                    End If
                End If

            End With

        End Sub

        ''' <summary>
        ''' On a screen with no dispatch load, Cancel clears the binder's dirty flag and refreshes
        ''' permissions before closing. That lets the modal lock lift, provided the grid is not
        ''' dirty either, before the screen disappears. On a screen with a dispatch load, it resets
        ''' the grid's counts and refreshes to throw away the edits.
        ''' </summary>
        Sub CancelButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields

                If .DispatchLoadID Is Nothing Then

                    _cfg.DataBinder.IsDirty = False

                    Main_RefreshControlPermissions(UserInteractionType.GridButtonUnmodal)

                    WinForms.Base.MainForm.CloseScreen(_cfg)
                Else
                    .Grid.ResetCounts()
                    _cfg.Refresh()

                End If

            End With

        End Sub

        ''' <summary>
        ''' When focus leaves an invalid grid whose current row is still a new row, that row is
        ''' deleted, so a half-entered row cannot keep the screen invalid.
        ''' </summary>
        Friend Sub Grid_Leave(sender As Object, e As EventArgs)

            With _cfg.Fields

                'DELETE RECORD ON ROW WHEN LEFT IN AN INVALID STATE AND CONTROL IS B1 TYPE
                'PER GRID BASIS, WE WANT THIS TO SIT ON ROW LEVEL NOT GRID LEVEL.
                'BENEFITS: CHILD GRID THAT ISN'T ON CURRENT TAB WILL VALIDATE CORRECTLY FOR PARENT IF CHILD HAS A BAD ROW.
                'THE OPPOSITE APPLIES: CHILD GRID HAS VALID ROW INTO A PARENT THAT IS CURRENTLY NOT BEING CURRENTLY FOCUSED ON.
                'IF GRID IS NOT VALID AND GRID HAS A ROW THAT IS STILL "NEW"
                If Not Grid_IsValid() AndAlso
                 .Grid.CurrentRow(False) IsNot Nothing AndAlso
                     .Grid.CurrentRow(False).IsNewRow Then

                    .Grid.DeleteCurrentRow()

                End If
            End With

        End Sub

#End Region

#Region " Methods & Functions "

        ''' <summary>
        ''' Runs the bulk assign procedure with the dispatch load ID and the four current filter
        ''' values, so it covers the rows matching those filters. If the assign fails, it logs
        ''' non-validation errors, shows the message, refreshes and returns False without
        ''' recalculating totals. Otherwise totals are recalculated, any failure there is reported,
        ''' and the screen is refreshed in both cases.
        ''' </summary>
        Friend Function AssignAll() As Boolean
            With _cfg.Fields
                Dim succeeded As Boolean = True
                Dim result As GALROREN.Common.DAL.Framework.ProcResult


                result = APSV.DataLayer.StockLocation_AssignAllDispatchPalletDispatchLoadID.Execute(.DispatchLoadID,
                                                                                                    .DispatchOrderIDFilterComboBox.SelectedValue,
                                                                                                    .DispatchPalletStockLocationNameFilterTextBox.Value,
                                                                                                    .LocationIDFilterComboBox.SelectedValue,
                                                                                                    .StockLocationStockLocationIDFilterComboBox.SelectedValue)

                If Not result.Success Then
                    succeeded = False
                    If result.IsNotValidation Then
                        MainForm.LogScreenProcResultError(result)
                    End If
                    MessageBoxHelper.ShowOK(result.UserErrorMessage)
                    _cfg.Refresh()
                    Return False
                End If


                ' The first argument is left out and True is passed as the second, the same call
                ' PostSave makes.
                result = APSV.DataLayer.DispatchOrder_CalcTotals.Execute(,
                                         True)

                If Not result.Success Then
                    succeeded = False
                    If result.IsNotValidation Then
                        MainForm.LogScreenProcResultError(result)
                    End If
                    MessageBoxHelper.ShowOK(result.UserErrorMessage)
                End If


                _cfg.Refresh()
                Return succeeded

            End With
        End Function

        ''' <summary>
        ''' Runs the same totals recalculation as AssignAll. A non-validation failure is logged, the
        ''' user message is shown, and False is returned.
        ''' </summary>
        Friend Function PostSave() As Boolean

            With _cfg.Fields

                Dim succeeded As Boolean = True
                Dim result As GALROREN.Common.DAL.Framework.ProcResult


                result = APSV.DataLayer.DispatchOrder_CalcTotals.Execute(,
                            True)

                If Not result.Success Then
                    succeeded = False
                    If result.IsNotValidation Then
                        MainForm.LogScreenProcResultError(result)
                    End If
                    MessageBoxHelper.ShowOK(result.UserErrorMessage)
                End If

                Return succeeded

            End With

        End Function
#End Region


    End Class


End Namespace
