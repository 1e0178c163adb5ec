' Handles the events of a screen made of a four-level cascading filter panel, a grid of selectable
' rows and a single new-owner combo box, and applies the screen's permission rules. Each filter
' change reloads the dependent child combos from the data layer, clears the cached grid data,
' hides the content panel and calls RefreshState. Grid edits and the new-owner combo feed
' Main_RefreshControlPermissions, which decides from the dirty and valid state whether Save and
' Cancel are enabled and whether the rest of the application is locked modal. Saving runs a custom
' pre-save hook, then DataBinder.Grid_Save, then either a full refresh or a grid-only refresh that
' shows the row errors. Failures in most handlers go through _cfg.SetAbortAndClose, followed by
' the main form's critical-error handling.
Imports GALROREN.Main.Screens.SalesOrderLine_UpdateOwnerClient.Details.GridDataBinder
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports GALROREN.Common.BLL
Imports GALROREN.Common.DAL.Silos
Imports GALROREN.Common.Enums
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.Structures
Imports GALROREN.Main.Constants
Imports GALROREN.Main.DAL
Imports GALROREN.Main.Structures
Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports Constants = RalnoRo.WinForms.Constants

Namespace SalesOrderLine_UpdateOwnerClient.Details

''' <summary>
''' Holds no grid or filter data of its own; it reads and writes everything through the
''' Configuration passed in, apart from the cached State snapshot.
''' </summary>
Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen context giving access to the controls (Fields), the data binder, the custom
    ''' methods and the screen-wide flags used by every handler here.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Last snapshot built by GetState. It is replaced on every RefreshState call and stays Nothing
    ''' until the first one.
    ''' </summary>
    Private _currentState As State

    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    Public Sub New(config As Configuration)

        _cfg = config

    End Sub

    ''' <summary>
    ''' Ticks IsSelected and HASCHANGED on every row, so the whole grid counts as changed. With an
    ''' empty or missing table nothing is touched and the grid keeps its dirty flag.
    ''' </summary>
    Public Sub Main_SelectAllButton_Click(sender As Object, e As EventArgs)

        Dim fields = _cfg.Fields

        MousePointerHelper.ShowUIHourGlass()

        If GeneralHelpers.IsNotEmpty(fields.Grid.Data) Then

            For Each row As DataRow In fields.Grid.Data.Rows

                row.SetField(Fields.Grid_Columns.IsSelected.ColumnName, True)
                row.SetField(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, True)

            Next

            ' After the loop every row has HASCHANGED set, so this test passes whenever the table
            ' holds at least one row. It marks the grid dirty so the Save and Cancel rules react.
            If GeneralHelpers.Filter(fields.Grid.Data, Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, True).Rows.Count > 0 Then
                fields.Grid.IsDirty = True
                _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Grid, fields.Grid.Name)
            End If

        End If

        ' The hourglass is hidden on both paths, including when the grid has no data.
        MousePointerHelper.HideUIHourGlass()

        fields = Nothing

    End Sub

    ''' <summary>
    ''' Keyboard shortcuts. F7 and F8 move focus backwards and forwards, F12 and F11 only focus Save
    ''' or Cancel, and Alt+S and Alt+C also run those handlers. F4 highlights the expand or collapse
    ''' filter button, and Alt+F and Alt+L run Filter and Clear.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)

        Try

            With _cfg

                ' A key that matches no branch is ignored. Only the first matching branch runs.
                If e.KeyCode = Keys.F7 Then

                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                ElseIf e.KeyCode = Keys.F8 Then

                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                ElseIf e.KeyCode = Keys.F12 Then

                    If .Fields.Tabs.SelectedTab = "Main" Then

                        _cfg.Fields.MainSaveButton.Select()

                    End If

                ElseIf e.Alt And e.KeyCode = Keys.S Then

                    ' Alt+S only invokes the save handler when the button is currently editable
                    ' and the Main tab is showing. MainSaveButton_Click checks the same permission
                    ' again itself.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit AndAlso .Fields.Tabs.SelectedTab = "Main" Then

                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)

                    End If


                ElseIf e.KeyCode = Keys.F11 Then

                    If .Fields.Tabs.SelectedTab = "Main" Then

                        _cfg.Fields.MainCancelButton.Select()

                    End If

                ElseIf e.Alt And e.KeyCode = Keys.C Then

                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit AndAlso .Fields.Tabs.SelectedTab = "Main" Then

                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)

                    End If

                ElseIf e.KeyCode = Keys.F4 Then

                    ' A zero-width expanded filter column means the panel is collapsed, so the
                    ' expand button is highlighted. Otherwise the collapse button is.
                    If App.MainForm.ScreenDock.GetColumnByLayoutPanel(RalnoRo.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then

                        _cfg.Fields.FilterPanelExpandButton.Highlight()

                    Else

                        _cfg.Fields.FilterPanelCollapseButton.Highlight()

                    End If


                ElseIf e.Alt And e.KeyCode = Keys.F Then

                    ' Alt+F respects the filter button's permission. It is ReadOnly while the
                    ' filters are invalid or the screen is dirty, as set in the combo handlers and
                    ' Main_RefreshControlPermissions.
                    If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then

                        .Fields.FilterPanelFilterButton.Select()
                        .BusinessLogic.FilterButton_Click(Nothing, Nothing)

                    End If

                ElseIf e.Alt And e.KeyCode = Keys.L Then

                    If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then

                        .Fields.FilterPanelClearButton.Select()
                        .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)

                    End If

                End If

            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

        Finally

            ' Whichever path led here, a pending abort flag hands the whole configuration to the
            ' main form's critical-error routine.
            If _cfg.IsAbortAndClose Then

                My.Forms.MainForm.ScreenCriticalError(_cfg)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' Prepares the grid when the Main tab is refreshed. The grid control is initialised only once;
    ''' its rows are rebuilt when the screen is not yet initialised, the grid has unsaved edits, or
    ''' the cached grid data reports itself invalid.
    ''' </summary>
    Public Sub RefreshGrids_MainTab(sender As Object, e As EventArgs)

        With _cfg

            If Not .Fields.Grid.IsInitialised Then

                .Fields.Grid.Initialise()

            End If

            If Not .IsInitialised OrElse .Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then

                .DataBinder.Refresh_Grid()

                ' Edit access is granted only after a reload, so the grid is not editable before
                ' its data has been bound.
                .Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Edit

            End If

        End With

    End Sub

    ''' <summary>
    ''' Any grid change re-stamps the changed row's COLUMN_ISVALID from Grid_RowIsValid, then
    ''' re-runs the screen permission rules. A Nothing row skips the stamp but still refreshes the
    ''' permissions.
    ''' </summary>
    Public Sub Grid_GridChanged(sender As Object, row As GridRow)

        If row IsNot Nothing Then

            row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)

        End If

        Main_RefreshControlPermissions(UserInteractionType.Grid, _cfg.Fields.Grid.Name)

    End Sub

    ''' <summary>
    ''' Keeps IsSelected and HASCHANGED consistent. Editing any other column auto-selects the row,
    ''' and unticking IsSelected clears HASCHANGED for that row.
    ''' </summary>
    Public Sub Grid_CellValueChanged(sender As Object, column As GridColumn, row As GridRow)

        Dim fields = _cfg.Fields

        ' Validity and permissions are refreshed first, with the grid's dirty state as it stood
        ' before this edit.
        Grid_GridChanged(sender, row)

        If column Is fields.Grid_Columns.IsSelected Then

            If row.Value(fields.Grid_Columns.IsSelected) = False Then

                row.Value(fields.Grid_Columns.COLUMN_HASCHANGED) = False

            End If

        Else

            ' Example: the user edits a value in an unticked row, so the row becomes selected and
            ' will be part of the save.
            row.Value(fields.Grid_Columns.IsSelected) = True

        End If

        ' When no row is left selected (for example the user unticks the last one), the grid is
        ' marked clean and the permission rules run again, which can switch Save and Cancel back
        ' to ReadOnly.
        If GeneralHelpers.IsEmpty(GeneralHelpers.Filter(fields.Grid.Data, fields.Grid_Columns.IsSelected.ColumnName, True)) Then

            fields.Grid.IsDirty = False
            _cfg.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Grid, fields.Grid.Name)

        End If

        fields = Nothing

    End Sub

    ''' <summary>
    ''' Clicking the error-button cell of a row whose error flag is set shows that row's stored save
    ''' error. Clicks on other cells, or on rows without the flag, do nothing.
    ''' </summary>
    Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)

        Dim fields = _cfg.Fields

        If column.Equals(fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CType(row.Value(fields.Grid_Columns.COLUMN_ERRORFLAG), Boolean) Then

            ' An empty error text falls back to a generic message, so the user still gets a
            ' dialog.
            If row.Value(fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then

                MessageBoxHelper.ShowOK(CType(row.Value(fields.Grid_Columns.COLUMN_ERRORTEXT), String), False)

            Else

                MessageBoxHelper.ShowOK("The error message could not be retrieved", False)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Clearing the cached grid data before the refresh makes the screen reload rows with the
    ''' current filter values instead of reusing the previous result.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object, e As EventArgs)

        Dim fields = _cfg.Fields

        Grid_DATA.CacheItem = Nothing
        ' Records that filtering was explicitly requested, so the refresh can act on it. The combo
        ' handlers reset it to False whenever a filter value changes.
        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()

    End Sub

    ''' <summary>
    ''' Resets the filters to an empty state. It discards the cached rows, replaces the spawn
    ''' parameters with a fresh instance, blanks all four filter combos and then refreshes the
    ''' screen.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)

        Dim fields = _cfg.Fields

        Grid_DATA.CacheItem = Nothing
        _cfg.SpawnParameters = New SpawnParameters
        ' Setting these values can raise the combos' SelectedValueChanged handlers. Those handlers
        ' re-cascade the child lists, clear the grid cache and hide the content panel.
        fields.OwnerClientIDFilterComboBox.SelectedValue = Nothing
        fields.AssetTypeIDFilterComboBox.SelectedValue = Nothing
        fields.AssetModelIDFilterComboBox.SelectedValue = Nothing
        fields.RepatAssetActionTextIDFilterComboBox.SelectedValue = Nothing
        ' Lowered after the combos are cleared, so the refresh runs as an unfiltered,
        ' not-yet-requested load.
        _cfg.IsFilterButtonClicked = False
        _cfg.Refresh()

    End Sub

    ''' <summary>
    ''' Collapses the filter panel, then moves focus to the first control inside the content panel
    ''' so the keyboard user lands on the data.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)

        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(RalnoRo.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)

    End Sub

    ''' <summary>
    ''' Expands the filter panel and places focus on the first filter control.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)

        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
        _cfg.SelectFirstFilter()

    End Sub

    ''' <summary>
    ''' Owner client is the root of the filter cascade. Changing it reloads asset types, asset
    ''' models and action texts from the data layer, clears the cached grid and hides the content
    ''' panel until Filter is pressed again.
    ''' </summary>
    Public Sub OwnerClientIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            Dim fields = _cfg.Fields

            ' The Filter button is enabled only while the data binder judges the current filter
            ' combination valid.
            If _cfg.DataBinder.Filters_IsValid Then

                fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Edit

            Else

                fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly

            End If

            'HACK1 - call 1 needed to reset child combo
            fields.AssetTypeIDFilterComboBox.SelectedValue = Nothing

            ' The asset type list is loaded only for a selected owner. With no owner the child is
            ' cleared and set to NoAccess, so it cannot be used on its own.
            If fields.OwnerClientIDFilterComboBox.SelectedValue IsNot Nothing Then

                'get data for child combo if parent combo selected value is valid
                FILTER_PANEL_DATA.AssetTypeID_CACHEITEM = APSV.DataLayer.AssetType_RepatAssetDecisionInProgress.Get(fields.OwnerClientIDFilterComboBox.SelectedValue)

                ' A failed data-layer call is raised as ScreenDataException, which the catch below
                ' turns into an abort-and-close of the screen.
                If Not FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Success Then

                    Throw New ScreenDataException(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM, False, False)

                End If

                ' The suppress-events flag is raised only while the child combo is filled, then
                ' lowered again.
                WFSV.IsSuppressEvents = True
                fields.AssetTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetTypeID_CACHEITEM.Data, AssetType_RepatAssetDecisionInProgress.Fields.ASSETTYPEID, AssetType_RepatAssetDecisionInProgress.Fields.ASSETTYPEFULLNAME)
                WFSV.IsSuppressEvents = False

                'control permissions now data is loaded
                fields.AssetTypeIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Edit

            Else

                'clear combos if parent combo selected value is invalid
                fields.AssetTypeIDFilterComboBox.Clear()
                fields.AssetTypeIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NoAccess

            End If

            'HACK2 - call 2 needed to reset child child combo
            fields.AssetModelIDFilterComboBox.SelectedValue = Nothing

            ' Asset models need both a type and an owner. Because the type combo was just reset
            ' above, this branch usually clears the model list.
            If fields.AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And fields.OwnerClientIDFilterComboBox.SelectedValue IsNot Nothing Then

                'get data for child child combo if parent combo selected value is valid
                FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.Get(fields.AssetTypeIDFilterComboBox.SelectedValue, fields.OwnerClientIDFilterComboBox.SelectedValue)

                If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then

                    Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM, False, False)

                End If


                WFSV.IsSuppressEvents = True
                fields.AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, AssetModel_RepatAssetDecisionInProgress.Fields.ASSETMODELID, AssetModel_RepatAssetDecisionInProgress.Fields.ASSETMODELFULLNAME)
                WFSV.IsSuppressEvents = False

                'control permissions now data is loaded
                fields.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Edit

            Else

                'clear combos if parent combo selected value is invalid
                fields.AssetModelIDFilterComboBox.Clear()
                fields.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NoAccess

            End If


            'HACK3 - call 3 needed to reset child child child combo
            fields.RepatAssetActionTextIDFilterComboBox.SelectedValue = Nothing

            ' Action texts depend only on the owner being set. Model and type are passed through
            ' as they are, including Nothing when they are not chosen.
            If fields.OwnerClientIDFilterComboBox.SelectedValue IsNot Nothing Then

                'get data for child child child combo if parent combo selected value is valid
                FILTER_PANEL_DATA.RepatAssetActionTextID_CACHEITEM = APSV.DataLayer.SalesOrderLine_RepatAssetActionText.Get(fields.OwnerClientIDFilterComboBox.SelectedValue, fields.AssetModelIDFilterComboBox.SelectedValue, fields.AssetTypeIDFilterComboBox.SelectedValue)

                If Not FILTER_PANEL_DATA.RepatAssetActionTextID_CACHEITEM.Success Then

                    Throw New ScreenDataException(FILTER_PANEL_DATA.RepatAssetActionTextID_CACHEITEM, False, False)

                End If

                WFSV.IsSuppressEvents = True
                fields.RepatAssetActionTextIDFilterComboBox.Initialize(FILTER_PANEL_DATA.RepatAssetActionTextID_CACHEITEM.Data, SalesOrderLine_RepatAssetActionText.Fields.REPATASSETACTIONTEXTID, SalesOrderLine_RepatAssetActionText.Fields.REPATASSETACTIONFULLTEXT)
                WFSV.IsSuppressEvents = False

                'control permissions now data is loaded
                fields.RepatAssetActionTextIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Edit

            Else

                'clear combos if parent combo selected value is invalid
                fields.RepatAssetActionTextIDFilterComboBox.Clear()
                fields.RepatAssetActionTextIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NoAccess

            End If

            ' Dropping the cache makes GetState report no grid data, which RefreshState uses to
            ' set Select All to ReadOnly.
            Grid_DATA.CacheItem = Nothing

            ' Once the screen is initialised, a filter change hides the current results and clears
            ' the filter-clicked flag, so old rows are never shown against new filter values.
            If _cfg.IsInitialised Then

                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)

            End If

            RefreshState()

            fields = Nothing

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

        Finally

            If _cfg.IsAbortAndClose Then

                My.Forms.MainForm.ScreenCriticalError(_cfg)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' Second level of the cascade. It leaves the owner untouched and reloads only asset models and
    ''' action texts, then clears the cache and hides the content panel the same way as the owner
    ''' handler.
    ''' </summary>
    Public Sub AssetTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            Dim fields = _cfg.Fields

            If _cfg.DataBinder.Filters_IsValid Then

                fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Edit

            Else

                fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly

            End If

            'HACK2 - call 2 needed to reset child child combo
            fields.AssetModelIDFilterComboBox.SelectedValue = Nothing

            ' Example: owner chosen but type cleared, so the models combo is emptied and set to
            ' NoAccess, while action texts below still reload for that owner with a Nothing type.
            If fields.AssetTypeIDFilterComboBox.SelectedValue IsNot Nothing And fields.OwnerClientIDFilterComboBox.SelectedValue IsNot Nothing Then

                'get data for child child combo if parent combo selected value is valid
                FILTER_PANEL_DATA.AssetModelID_CACHEITEM = APSV.DataLayer.AssetModel_RepatAssetDecisionInProgress.Get(fields.AssetTypeIDFilterComboBox.SelectedValue, fields.OwnerClientIDFilterComboBox.SelectedValue)

                If Not FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Success Then

                    Throw New ScreenDataException(FILTER_PANEL_DATA.AssetModelID_CACHEITEM, False, False)

                End If


                WFSV.IsSuppressEvents = True
                fields.AssetModelIDFilterComboBox.Initialize(FILTER_PANEL_DATA.AssetModelID_CACHEITEM.Data, AssetModel_RepatAssetDecisionInProgress.Fields.ASSETMODELID, AssetModel_RepatAssetDecisionInProgress.Fields.ASSETMODELFULLNAME)
                WFSV.IsSuppressEvents = False

                'control permissions now data is loaded
                fields.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Edit

            Else

                'clear combos if parent combo selected value is invalid
                fields.AssetModelIDFilterComboBox.Clear()
                fields.AssetModelIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NoAccess

            End If


            'HACK3 - call 3 needed to reset child child child combo
            fields.RepatAssetActionTextIDFilterComboBox.SelectedValue = Nothing

            ' Reloaded even when only the type changed, because the action-text query takes the
            ' type as one of its arguments.
            If fields.OwnerClientIDFilterComboBox.SelectedValue IsNot Nothing Then

                'get data for child child child combo if parent combo selected value is valid
                FILTER_PANEL_DATA.RepatAssetActionTextID_CACHEITEM = APSV.DataLayer.SalesOrderLine_RepatAssetActionText.Get(fields.OwnerClientIDFilterComboBox.SelectedValue, fields.AssetModelIDFilterComboBox.SelectedValue, fields.AssetTypeIDFilterComboBox.SelectedValue)

                If Not FILTER_PANEL_DATA.RepatAssetActionTextID_CACHEITEM.Success Then

                    Throw New ScreenDataException(FILTER_PANEL_DATA.RepatAssetActionTextID_CACHEITEM, False, False)

                End If

                WFSV.IsSuppressEvents = True
                fields.RepatAssetActionTextIDFilterComboBox.Initialize(FILTER_PANEL_DATA.RepatAssetActionTextID_CACHEITEM.Data, SalesOrderLine_RepatAssetActionText.Fields.REPATASSETACTIONTEXTID, SalesOrderLine_RepatAssetActionText.Fields.REPATASSETACTIONFULLTEXT)
                WFSV.IsSuppressEvents = False

                'control permissions now data is loaded
                fields.RepatAssetActionTextIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Edit

            Else

                'clear combos if parent combo selected value is invalid
                fields.RepatAssetActionTextIDFilterComboBox.Clear()
                fields.RepatAssetActionTextIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NoAccess

            End If

            Grid_DATA.CacheItem = Nothing

            If _cfg.IsInitialised Then

                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)

            End If

            RefreshState()

            fields = Nothing

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

        Finally

            If _cfg.IsAbortAndClose Then

                My.Forms.MainForm.ScreenCriticalError(_cfg)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' Third level. A new asset model only reloads the action-text list, because that query also
    ''' takes the model. Grid cache, content panel and state are then reset as in the other filter
    ''' handlers.
    ''' </summary>
    Public Sub AssetModelIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            Dim fields = _cfg.Fields

            If _cfg.DataBinder.Filters_IsValid Then

                fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Edit

            Else

                fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly

            End If


            'HACK3 - call 3 needed to reset child child child combo
            fields.RepatAssetActionTextIDFilterComboBox.SelectedValue = Nothing

            ' The owner is still the only condition for loading action texts, so the list can be
            ' refreshed with a Nothing model.
            If fields.OwnerClientIDFilterComboBox.SelectedValue IsNot Nothing Then

                'get data for child child child combo if parent combo selected value is valid
                FILTER_PANEL_DATA.RepatAssetActionTextID_CACHEITEM = APSV.DataLayer.SalesOrderLine_RepatAssetActionText.Get(fields.OwnerClientIDFilterComboBox.SelectedValue, fields.AssetModelIDFilterComboBox.SelectedValue, fields.AssetTypeIDFilterComboBox.SelectedValue)

                If Not FILTER_PANEL_DATA.RepatAssetActionTextID_CACHEITEM.Success Then

                    Throw New ScreenDataException(FILTER_PANEL_DATA.RepatAssetActionTextID_CACHEITEM, False, False)

                End If

                WFSV.IsSuppressEvents = True
                fields.RepatAssetActionTextIDFilterComboBox.Initialize(FILTER_PANEL_DATA.RepatAssetActionTextID_CACHEITEM.Data, SalesOrderLine_RepatAssetActionText.Fields.REPATASSETACTIONTEXTID, SalesOrderLine_RepatAssetActionText.Fields.REPATASSETACTIONFULLTEXT)
                WFSV.IsSuppressEvents = False

                'control permissions now data is loaded
                fields.RepatAssetActionTextIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Edit

            Else

                'clear combos if parent combo selected value is invalid
                fields.RepatAssetActionTextIDFilterComboBox.Clear()
                fields.RepatAssetActionTextIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.NoAccess

            End If

            Grid_DATA.CacheItem = Nothing

            If _cfg.IsInitialised Then

                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)

            End If

            RefreshState()

            fields = Nothing

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

        Finally

            If _cfg.IsAbortAndClose Then

                My.Forms.MainForm.ScreenCriticalError(_cfg)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' Leaf of the cascade. It has no children to reload, so it only updates the Filter button,
    ''' invalidates the cached rows, hides stale results and refreshes state.
    ''' </summary>
    Public Sub RepatAssetActionTextIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            Dim fields = _cfg.Fields

            If _cfg.DataBinder.Filters_IsValid Then

                fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Edit

            Else

                fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly

            End If

            Grid_DATA.CacheItem = Nothing

            If _cfg.IsInitialised Then

                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)

            End If

            RefreshState()

            fields = Nothing

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

        Finally

            If _cfg.IsAbortAndClose Then

                My.Forms.MainForm.ScreenCriticalError(_cfg)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' Picking the new owner client affects validity (Main_IsValid), so the permission rules
    ''' re-run. ComboBox is passed so that, when the dirty state flips, the grid is the control that
    ''' gets locked or released.
    ''' </summary>
    Public Sub NewOwnerClientIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)

        Try

            Dim fields = _cfg.Fields

            Main_RefreshControlPermissions(UserInteractionType.ComboBox, Nothing)

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

        Finally

            If _cfg.IsAbortAndClose Then

                My.Forms.MainForm.ScreenCriticalError(_cfg)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' Enables / disables various UI components based on a series of business rules and the state of the business data (i.e., characteristics of the data).
    ''' </summary>
    ''' <param name="userInteractionType">A value to determine how to change focus after updating control permissions based on the user's last interaction with a control and any change it made to the data.</param>
    ''' <param name="gridName">The name of the grid control to specifically set permissions on.</param>
    ''' <remarks></remarks>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

        ' Static local that keeps the previous dirty state between calls on this instance. It
        ' starts False, so the modal block below runs only when the dirty state actually changes.
        Static wasParentDirty As Boolean

        Dim fields = _cfg.Fields

        'Initialise variables to determine the state of the UI
        Dim isParentDirty As Boolean = _cfg.DataBinder.IsDirty

        ' The screen counts as dirty if either the data binder or the grid holds unsaved changes.
        If _cfg.Fields.Grid.IsDirty Then

            isParentDirty = True

        End If


        'Set various helper variables
        Dim isParentValid As Boolean = True

        ' Valid requires a new owner client to be chosen and the grid to pass Grid_IsValid. Either
        ' failure disables Save.
        If Not Main_IsValid() Then

            isParentValid = False

        End If

        If Not Grid_IsValid() Then

            isParentValid = False

        End If

        'Set variables to set the NonActiveWindows permission type based on the dirty state of the UI
        Dim permissionTypeForNonActiveWindows As PermissionType
        Dim permissionTypeForFilterButtons As PermissionType

        ' Example: on the first edit isParentDirty turns True while wasParentDirty is False, so
        ' the application becomes modal and every other window and menu gets NoAccess. Later calls
        ' while still dirty skip this block and leave those permissions as they are.
        If Not isParentDirty = wasParentDirty Then

            wasParentDirty = isParentDirty

            'Set the modal states based on the dirty state of the screen
            App.MainForm.IsModal = isParentDirty

            If isParentDirty Then

                permissionTypeForNonActiveWindows = PermissionType.NoAccess

                permissionTypeForFilterButtons = PermissionType.ReadOnly

            Else

                permissionTypeForNonActiveWindows = PermissionType.Edit

                permissionTypeForFilterButtons = PermissionType.Edit

            End If

            'Set modal state on steering controls on screen
            App.MainForm.SetNonActiveWindows(permissionTypeForNonActiveWindows)
            App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = permissionTypeForNonActiveWindows
            App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = permissionTypeForNonActiveWindows

            'Set modal state on relevant controls of the screen
            fields.OwnerClientIDFilterComboBox.ControlPermissions.ModalPermissionType = permissionTypeForNonActiveWindows
            fields.AssetTypeIDFilterComboBox.ControlPermissions.ModalPermissionType = permissionTypeForNonActiveWindows
            fields.AssetModelIDFilterComboBox.ControlPermissions.ModalPermissionType = permissionTypeForNonActiveWindows
            fields.RepatAssetActionTextIDFilterComboBox.ControlPermissions.ModalPermissionType = permissionTypeForNonActiveWindows

            'Set modal state on main tab buttons of the screen
            fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = permissionTypeForFilterButtons
            fields.FilterPanelClearButton.ControlPermissions.ModalPermissionType = permissionTypeForFilterButtons

            ' The control the user is not currently working with is the one that gets locked or
            ' released: Grid locks the new-owner combo, ComboBox locks the grid, and ComboBoxGrid
            ' does both.
            If userInteractionType = UserInteractionType.Grid Then

                fields.NewOwnerClientIDComboBox.ControlPermissions.ModalPermissionType = permissionTypeForNonActiveWindows

            ElseIf userInteractionType = UserInteractionType.ComboBox Then

                fields.Grid.ControlPermissions.ModalPermissionType = permissionTypeForNonActiveWindows

            ElseIf userInteractionType = UserInteractionType.ComboBoxGrid Then

                fields.Grid.ControlPermissions.ModalPermissionType = permissionTypeForNonActiveWindows
                fields.NewOwnerClientIDComboBox.ControlPermissions.ModalPermissionType = permissionTypeForNonActiveWindows

            End If

        End If

        'Enable / Disable Save Button based on dirty state of screen
        If isParentDirty AndAlso isParentValid Then

            ' Example: grid edited (dirty) but no new owner chosen (invalid), so Save stays
            ' ReadOnly while Cancel below is Edit.
            fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Edit

        Else

            'Set the save button modal permission to ReadOnly if parent dirty condition has not been met due to the parent not being dirty or the parent is dirty but not valid
            fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly

        End If


        'Cancel button
        If isParentDirty Then

            fields.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Edit

        Else

            fields.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.ReadOnly

        End If

        ' Pushes any modal permission change onto the grid control. Without this call the grid
        ' would keep showing its previous access level.
        fields.Grid.ApplyPermissionType()

        fields = Nothing

    End Sub

    ''' <summary>
    ''' True only when the new-owner combo holds a value. That combo is the only main-tab field this
    ''' check reads.
    ''' </summary>
    Public Function Main_IsValid() As Boolean

        If Not _cfg.Fields.NewOwnerClientIDComboBox.SelectedValue.HasValue Then

            Return False

        Else

            Return True

        End If

    End Function

    ''' <summary>
    ''' A read-only grid or one with no table always counts as valid. Otherwise any row whose
    ''' COLUMN_ISVALID is False makes the grid invalid.
    ''' </summary>
    Public Function Grid_IsValid() As Boolean

        Dim fields = _cfg.Fields
        Dim result As Boolean

        If fields.Grid.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly OrElse fields.Grid.Data Is Nothing Then

            result = True

        Else

            ' n is True when at least one row carries False in the validity column written by
            ' Grid_GridChanged.
            Dim n As Boolean = fields.Grid.Data.AsEnumerable().Any(Function(row As DataRow) CBool(Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName)))

            ' With no invalid rows but pending edits, the result depends on the current row.
            ' Example: five rows all flagged valid, grid dirty and no current row, so
            ' Grid_RowIsValid(Nothing) returns False and Save stays disabled.
            If Not n AndAlso fields.Grid.IsDirty Then

                result = Grid_RowIsValid(fields.Grid.CurrentRow(True))

            Else

                result = Not n

            End If

        End If

        Return result

    End Function

    ''' <summary>
    ''' Only checks that a row exists: any non-Nothing row is valid, and Nothing is invalid.
    ''' </summary>
    Public Function Grid_RowIsValid(row As GridRow) As Boolean

        Dim fields = _cfg.Fields

        If row Is Nothing Then

            Return False

        Else

            Return True

        End If

    End Function

    ''' <summary>
    ''' The state records only whether grid data is absent. A missing cache item and a cache item
    ''' with empty data both count as no grid data.
    ''' </summary>
    Protected Function GetState() As State

        Dim fields = _cfg.Fields


        Return New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))

    End Function

    ''' <summary>
    ''' Rebuilds the state snapshot and re-derives state-based permissions for the Main tab and the
    ''' Select All button.
    ''' </summary>
    Public Sub RefreshState()

        Try

            Dim fields = _cfg.Fields

            _currentState = GetState()

            ' Resetting before applying matters. Once data returns, the ReadOnly state set on an
            ' earlier call must be cleared, otherwise Select All would stay disabled.
            fields.MainTab.ControlPermissions.ResetState()

            fields.Main_SelectAllButton.ControlPermissions.ResetState()

            If _currentState.HasNoGridData Then

                'HACK1 S4:87746 - UI permitting filtering to be saved which then needed to show warning that filtering has to take place before data has been saved
                fields.Main_SelectAllButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly

            End If

            ' The button's permission is applied before the tab's, with the state flag already set
            ' or cleared above.
            fields.Main_SelectAllButton.ControlPermissions.ApplyPermissionType()

            fields.MainTab.ControlPermissions.ApplyPermissionType()

            fields = Nothing

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing)

        Catch ex As Exception

            _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing, Nothing)

        Finally

            If _cfg.IsAbortAndClose Then

                My.Forms.MainForm.ScreenCriticalError(_cfg)

            End If

        End Try

    End Sub

    ''' <summary>
    ''' Runs only when Save is editable. It runs the custom pre-save hook, saves the grid, then
    ''' either refreshes the whole screen or reloads just the grid and reports the failed rows.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

        Dim continueSave As Boolean = True
        Dim continueGrid As Boolean = True

        Dim fields = _cfg.Fields

        If fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Edit Then

            Try

                ' A failed hook result stops the save, showing its user message if it has one. A
                ' hook that throws is logged and also stops the save, so the grid is never written
                ' after a failed or faulty pre-save.
                _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)

                If Not _cfg.CustomMethodResult.Success Then

                    If _cfg.CustomMethodResult.HasMessage Then

                        'Either default CustomMethodResult to Success in Base or ensure you explicitly return a Success status from your CustomMethod
                        MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)

                    End If

                    Exit Sub

                End If

            Catch ex As Exception

                MainForm.LogCustomMethodException(ex)
                Exit Sub

            End Try

            If continueSave Then

                If continueGrid Then

                    ' Grid_Save's result decides the refresh path below: True means a full screen
                    ' refresh, False means a grid-only reload that keeps the error details.
                    continueGrid = _cfg.DataBinder.Grid_Save()

                End If

                Dim isGridPartialSuccess As Boolean = fields.Grid.IsPartialSuccess
                Dim isGridError As Boolean = fields.Grid.HasError

                If isGridError Then

                    ' Example: with an ErrorCount of 3 the message begins "3 record(s) could not
                    ' be saved.". It is kept on the grid for the dialog shown after the reload.
                    fields.Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", fields.Grid.ErrorCount)

                Else

                    fields.Grid.SaveErrorMessage = Nothing

                End If

            End If

            ' continueSave is never changed after its initialisation here, so the outcome depends
            ' on continueGrid alone.
            If continueSave And continueGrid Then

                _cfg.Refresh()

            ElseIf continueSave Then

                ' The grid alone is reloaded, and the stored error message is shown if the
                ' reloaded grid still reports errors.
                _cfg.DataBinder.Refresh_Grid()

                If fields.Grid.HasError Then

                    MessageBoxHelper.ShowOK(fields.Grid.SaveErrorMessage, False)

                End If

            End If

            fields = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Cancelling discards edits by running the full screen refresh. No rows are reverted
    ''' individually.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

        Dim fields = _cfg.Fields

        _cfg.Refresh()

    End Sub

    ''' <summary>
    ''' When focus leaves an invalid grid while the current row is the uncommitted new-entry row,
    ''' that row is deleted, so an empty new row does not keep the grid invalid. Existing rows are
    ''' never removed here.
    ''' </summary>
    Friend Sub Grid_Leave(sender As Object, e As EventArgs)

        Dim fields = _cfg.Fields

        If Not Grid_IsValid() Then
            If fields.Grid.CurrentRow(False) IsNot Nothing AndAlso fields.Grid.CurrentRow(False).IsNewRow Then
                fields.Grid.DeleteCurrentRow()
            End If
        End If

        fields = Nothing

    End Sub


End Class

End Namespace
